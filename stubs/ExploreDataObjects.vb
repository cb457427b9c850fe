' Stand-in for the Analyst data library ExploreDataObjects (a Windows COM library), with only the
' members that AnalystRawDataFileHandling calls. It reads the plain text raw-file format through
' StandInRawFile; period, cycle and sample numbers are taken and not used, as the file holds one
' sample of one period.
Namespace ExploreDataObjects

    Public Enum WhichClosestPointType
        ecGreatest
    End Enum

    Public Class FMANWiffFileControl
        Public Function GetWiffFileObject(ByVal aPath As String, ByVal aSampleNumber As Integer) As FMANWiffFile
            Return New FMANWiffFile(New StandInRawFile(aPath))
        End Function
    End Class

    Public Class FMANWiffFile
        Private mFile As StandInRawFile

        Friend Sub New(ByVal aFile As StandInRawFile)
            mFile = aFile
        End Sub

        Public Function GetActualNumberOfCycles(ByVal aSampleNumber As Integer, ByVal aPeriodNumber As Integer) As Integer
            Return mFile.Scans.Count
        End Function

        ''' <summary>The time in seconds of scan aIntentNumber (1-based).</summary>
        Public Function GetActualTimeFromPeriodAndCycle(ByVal aSampleNumber As Integer, ByVal aPeriodNumber As Integer, ByVal aCycleNumber As Integer, ByVal aIntentNumber As Integer) As Single
            Return CSng(mFile.ScanTimeSecs(aIntentNumber))
        End Function

        ''' <summary>anOutIntentNumber: the last scan at or before the time (the first when the time is before all).</summary>
        Public Sub GetActualPeriodAndCycleFromTime(ByVal aSampleNumber As Integer, ByVal aPeriodNumber As Integer, ByVal aTimeSecs As Single, ByRef anOutCycleNumber As Integer, ByRef anOutIntentNumber As Integer)
            anOutCycleNumber = 0
            anOutIntentNumber = mFile.ScanAtOrBefore(aTimeSecs)
        End Sub
    End Class

    ''' <summary>
    ''' The points of the scans loaded by SetSpectrum, in ascending m/z.
    ''' </summary>
    Public Class FMANSpecData
        Private mWiffFileName As String
        Private mFile As StandInRawFile
        Private mStartTime As Single
        Private mEndTime As Single
        Private mMZ As New List(Of Double)
        Private mIntensity As New List(Of Double)

        Public Property WiffFileName() As String
            Get
                Return mWiffFileName
            End Get
            Set(ByVal Value As String)
                mWiffFileName = Value
                mFile = New StandInRawFile(Value)
            End Set
        End Property

        ''' <summary>Loads the scans with a time from aStartTime to anEndTime, both inclusive.</summary>
        Public Sub SetSpectrum(ByVal aSampleNumber As Integer, ByVal aPeriodNumber As Integer, ByVal anExperimentNumber As Integer, ByVal aStartTime As Single, ByVal anEndTime As Single)
            mStartTime = aStartTime
            mEndTime = anEndTime
            Dim points As New List(Of KeyValuePair(Of Double, Double))
            For Each scan As StandInScan In mFile.Scans
                Dim scanTime As Single = CSng(scan.RetentionTimeSecs)
                If scanTime >= aStartTime AndAlso scanTime <= anEndTime Then
                    For i As Integer = 0 To scan.MZ.Count - 1
                        points.Add(New KeyValuePair(Of Double, Double)(scan.MZ(i), scan.Intensity(i)))
                    Next
                End If
            Next
            points.Sort(Function(a, b) a.Key.CompareTo(b.Key))
            mMZ.Clear()
            mIntensity.Clear()
            For Each point As KeyValuePair(Of Double, Double) In points
                mMZ.Add(point.Key)
                mIntensity.Add(point.Value)
            Next
        End Sub

        Public Sub GetXValueRange(ByRef anOutStartX As Double, ByRef anOutEndX As Double)
            anOutStartX = GetStartMass()
            anOutEndX = GetStopMass()
        End Sub

        Public Function GetStartMass() As Double
            If mMZ.Count = 0 Then Return 0.0
            Return mMZ(0)
        End Function

        Public Function GetStopMass() As Double
            If mMZ.Count = 0 Then Return 0.0
            Return mMZ(mMZ.Count - 1)
        End Function

        Public Function GetStartTime() As Double
            Return mStartTime
        End Function

        Public Function GetEndTime() As Double
            Return mEndTime
        End Function

        ''' <summary>The first point at or above aX; the last point when none is.</summary>
        Public Sub GetClosestPointNumberForXValue(ByVal aX As Double, ByVal aWhich As WhichClosestPointType, ByRef anOutPointNumber As Integer)
            anOutPointNumber = mMZ.Count - 1
            For i As Integer = 0 To mMZ.Count - 1
                If mMZ(i) >= aX Then
                    anOutPointNumber = i
                    Exit For
                End If
            Next
        End Sub

        Public Sub GetDataPoint(ByVal aPointNumber As Integer, ByRef anOutX As Double, ByRef anOutY As Double)
            anOutX = mMZ(aPointNumber)
            anOutY = mIntensity(aPointNumber)
        End Sub

        ''' <summary>The file's title line (else its file name) with the loaded time.</summary>
        Public ReadOnly Property DataTitle() As String
            Get
                Dim name As String = mFile.Title
                If name Is Nothing Then name = System.IO.Path.GetFileName(mWiffFileName)
                Return name & ", " & mStartTime.ToString(System.Globalization.CultureInfo.InvariantCulture) & " s"
            End Get
        End Property
    End Class

End Namespace
