Imports massSpectrometryBase

Namespace signalModule

Public Class signal

    ''' <summary>
    ''' Finds the peak of the signalStructure points anStartIndex to anEndIndex (both inclusive).
    ''' The maximum is the first point with the highest Ysig; the background is the mean of the
    ''' lower half of the range's intensities. The peak window grows from the maximum to each
    ''' side while the signal keeps falling and stays above the background, so it never leaves
    ''' the range and always holds the maximum. The centroid is the mean Xsig of the window,
    ''' weighted by Ysig less the background.
    ''' </summary>
    Public Shared Sub findSignalPeak(ByRef anInSignal As ArrayList, ByVal aStartIndex As Integer, ByVal anEndIndex As Integer, _
                                     ByRef anOutPeakXcentroid As Double, ByRef anOutBackgroundLengthAverage As Double, _
                                     ByRef anOutBackgroundLength As Integer, ByRef anOutStartOfLoweredPeakPosition As Integer, _
                                     ByRef anOutPeakWindowStart As Integer, ByRef anOutPeakWindowEnd As Integer, _
                                     ByRef anOutMaxX As Double, ByRef anOutMaxY As Double, ByRef anOutMaxIndex As Integer, _
                                     ByRef anOutSignalBackground As Double)
        Trace.Assert(aStartIndex <= anEndIndex, "FENRENOR ASSERT. Empty range in findSignalPeak().")

        Dim numberOfPoints As Integer = anEndIndex - aStartIndex + 1
        Dim intensities(numberOfPoints - 1) As Double
        Dim i As Integer

        anOutMaxIndex = aStartIndex
        anOutMaxY = Double.MinValue
        For i = aStartIndex To anEndIndex
            Dim curSig As signalStructure = CType(anInSignal.Item(i), signalStructure)
            intensities(i - aStartIndex) = curSig.Ysig
            If curSig.Ysig > anOutMaxY Then
                anOutMaxY = curSig.Ysig
                anOutMaxX = curSig.Xsig
                anOutMaxIndex = i
            End If
        Next

        ' Background: the mean of the lower half of the intensities (at least one point).
        Array.Sort(intensities)
        anOutBackgroundLength = Math.Max(numberOfPoints \ 2, 1)
        Dim backgroundSum As Double = 0.0
        For i = 0 To anOutBackgroundLength - 1
            backgroundSum += intensities(i)
        Next
        anOutSignalBackground = backgroundSum / anOutBackgroundLength
        anOutBackgroundLengthAverage = anOutSignalBackground

        anOutPeakWindowStart = anOutMaxIndex
        Do While anOutPeakWindowStart > aStartIndex
            Dim inner As Double = CType(anInSignal.Item(anOutPeakWindowStart), signalStructure).Ysig
            Dim outer As Double = CType(anInSignal.Item(anOutPeakWindowStart - 1), signalStructure).Ysig
            If outer <= inner AndAlso outer > anOutSignalBackground Then
                anOutPeakWindowStart -= 1
            Else
                Exit Do
            End If
        Loop
        anOutPeakWindowEnd = anOutMaxIndex
        Do While anOutPeakWindowEnd < anEndIndex
            Dim inner As Double = CType(anInSignal.Item(anOutPeakWindowEnd), signalStructure).Ysig
            Dim outer As Double = CType(anInSignal.Item(anOutPeakWindowEnd + 1), signalStructure).Ysig
            If outer <= inner AndAlso outer > anOutSignalBackground Then
                anOutPeakWindowEnd += 1
            Else
                Exit Do
            End If
        Loop
        anOutStartOfLoweredPeakPosition = anOutPeakWindowStart

        Dim weightSum As Double = 0.0
        Dim weightedXSum As Double = 0.0
        For i = anOutPeakWindowStart To anOutPeakWindowEnd
            Dim curSig As signalStructure = CType(anInSignal.Item(i), signalStructure)
            Dim weight As Double = Math.Max(curSig.Ysig - anOutSignalBackground, 0.0)
            weightSum += weight
            weightedXSum += weight * curSig.Xsig
        Next
        If weightSum > 0.0 Then
            anOutPeakXcentroid = weightedXSum / weightSum
        Else
            anOutPeakXcentroid = anOutMaxX
        End If
    End Sub

End Class

End Namespace
