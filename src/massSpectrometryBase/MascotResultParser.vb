Namespace massSpectrometryBase
''' <summary>
''' The shared helpers of the result parsing that the correlation and the peptide table use.
''' </summary>
Public Class MascotResultParser

    ''' <summary>
    ''' Least squares fit of y = A*x + B. yErrors(i) is y(i) - (A*x(i) + B), r the correlation
    ''' coefficient, and varX and varY the variances of x and y.
    ''' </summary>
    Public Shared Sub linearRegression(ByVal x() As Double, ByVal y() As Double, ByRef A As Double, ByRef B As Double, _
                                       ByRef yErrors() As Double, ByRef r As Double, ByRef varX As Double, ByRef varY As Double)
        Dim n As Integer = x.Length
        Trace.Assert(n >= 2 AndAlso y.Length = n, "FENRENOR ASSERT. linearRegression needs two or more x, y pairs.")
        Dim meanX As Double = 0.0
        Dim meanY As Double = 0.0
        Dim i As Integer
        For i = 0 To n - 1
            meanX += x(i)
            meanY += y(i)
        Next
        meanX /= n
        meanY /= n

        Dim sxx As Double = 0.0
        Dim syy As Double = 0.0
        Dim sxy As Double = 0.0
        For i = 0 To n - 1
            sxx += (x(i) - meanX) * (x(i) - meanX)
            syy += (y(i) - meanY) * (y(i) - meanY)
            sxy += (x(i) - meanX) * (y(i) - meanY)
        Next
        varX = sxx / n
        varY = syy / n

        A = sxy / sxx
        B = meanY - A * meanX
        If sxx > 0.0 AndAlso syy > 0.0 Then
            r = sxy / Math.Sqrt(sxx * syy)
        Else
            r = 0.0
        End If

        ReDim yErrors(n - 1)
        For i = 0 To n - 1
            yErrors(i) = y(i) - (A * x(i) + B)
        Next
    End Sub

    ''' <summary>
    ''' The peptide's quantitation modifications, for example "2 Arg6, 1 Lys4": the count and the
    ''' formatted name of each modHits entry with a count above 0; "" when there is none.
    ''' </summary>
    Public Shared Function formatMods(ByVal aPeptide As MolecularSharedStructures.PeptideHitStructure, ByVal aQuantitationModes As QuantitationModes) As String
        Dim toReturn As String = ""
        If Not aPeptide.modHits Is Nothing Then
            For Each modCount As MolecularSharedStructures.quantModCount In aPeptide.modHits
                If modCount.count > 0 Then
                    If toReturn <> "" Then
                        toReturn &= ", "
                    End If
                    toReturn &= modCount.count & " " & aQuantitationModes.getQuantModification(modCount.quantModificationID).formattedString
                End If
            Next
        End If
        Return toReturn
    End Function

    ''' <summary>
    ''' Gives an inserted clone wild-type (unlabelled) modifications: a new, empty list, so the
    ''' list of the hit it was cloned from stays as it is.
    ''' </summary>
    Public Shared Sub resetModFields(ByRef aModHits As ArrayList)
        aModHits = New ArrayList
    End Sub

End Class
End Namespace
