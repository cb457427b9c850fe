' Stand-in: the one reader of the plain text raw-file format that the Analyst (ExploreDataObjects)
' and Finnegan (XCALIBURFILESLib) stand-ins share. The vendor libraries read binary .wiff and
' .raw files through Windows COM, which is not to be had here.
'
' The format: an optional "title <text>" line; each "scan <seconds> ms" or
' "scan <seconds> ms2 <precursor m/z>" line opens the next scan (numbered 1, 2, ... in file
' order); the lines after it are its points, "<m/z> <intensity>", in ascending m/z. Lines that
' start with "#" are comments. Numbers use the invariant culture.
Imports System.Globalization

Friend Class StandInScan
    Public RetentionTimeSecs As Double
    Public MsOrder As Integer
    Public PrecursorMZ As Double
    Public MZ As New List(Of Double)
    Public Intensity As New List(Of Double)
End Class

Friend Class StandInRawFile
    Public ReadOnly Title As String
    Public ReadOnly Scans As New List(Of StandInScan)

    Public Sub New(ByVal aPath As String)
        Dim curScan As StandInScan = Nothing
        For Each rawLine As String In System.IO.File.ReadAllLines(aPath)
            Dim line As String = rawLine.Trim()
            If line = "" OrElse line.StartsWith("#") Then Continue For
            Dim parts() As String = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            Select Case parts(0)
                Case "title"
                    Title = line.Substring(5).Trim()
                Case "scan"
                    curScan = New StandInScan
                    curScan.RetentionTimeSecs = Number(parts(1))
                    If parts(2) = "ms2" Then
                        curScan.MsOrder = 2
                        curScan.PrecursorMZ = Number(parts(3))
                    Else
                        curScan.MsOrder = 1
                    End If
                    Scans.Add(curScan)
                Case Else
                    If curScan Is Nothing Then
                        Throw New System.IO.InvalidDataException("A point before the first scan line in " & aPath & ": " & line)
                    End If
                    curScan.MZ.Add(Number(parts(0)))
                    curScan.Intensity.Add(Number(parts(1)))
            End Select
        Next
    End Sub

    Private Shared Function Number(ByVal aText As String) As Double
        Return Double.Parse(aText, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The time of scan n (1-based): 0 before the first scan, +infinity after the last.</summary>
    Public Function ScanTimeSecs(ByVal aScanNumber As Integer) As Double
        If aScanNumber < 1 Then Return 0.0
        If aScanNumber > Scans.Count Then Return Double.PositiveInfinity
        Return Scans(aScanNumber - 1).RetentionTimeSecs
    End Function

    ''' <summary>The last scan whose time is at or before the time; the first scan when the time is before all.</summary>
    Public Function ScanAtOrBefore(ByVal aTimeSecs As Double) As Integer
        Dim toReturn As Integer = 1
        For i As Integer = 1 To Scans.Count
            If Scans(i - 1).RetentionTimeSecs <= aTimeSecs Then toReturn = i
        Next
        Return toReturn
    End Function
End Class
