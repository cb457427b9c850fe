''' <summary>
''' Checks rawDataFileHandling on small text raw files in both file modes, and the zoom and maximum
''' label of frmFinneganSpectra. RAW_TEXT holds four scans, each followed by m/z and intensity
''' pairs. WriteRawFile puts it in the temp folder and OpenRawFile opens it through
''' createAndInitRawFileObject. The tests cover lookup by time, data points in a mass range,
''' stepping between MS and fragment scans, and retention-window selection. The window tests
''' simulate clicks by calling the display control's protected OnMouseUp through reflection.
''' </summary>
<TestFixture()> Public Class RawFileTests

    ''' <summary>
    ''' The scans number from 1 in file order: 1 at 10 s (MS), 2 at 20 s (fragment, precursor 450),
    ''' 3 at 30 s and 4 at 40 s (MS).
    ''' </summary>
    Private Const RAW_TEXT As String = _
        "title Sample 7" & vbLf & _
        "scan 10 ms" & vbLf & "400.0 100" & vbLf & "500.0 200" & vbLf & _
        "scan 20 ms2 450.0" & vbLf & "150.0 50" & vbLf & _
        "scan 30 ms" & vbLf & "400.0 300" & vbLf & "450.0 900" & vbLf & "500.0 600" & vbLf & _
        "scan 40 ms" & vbLf & "400.0 700" & vbLf

    ''' <summary>
    ''' Both modes must give the same spectrum and points; only the title text differs.
    ''' </summary>
    <TestCase(rawFileModeEnum.enumAnalyst, "sample.wiff")>
    <TestCase(rawFileModeEnum.enumFinnegan, "sample.raw")>
    Public Sub ARawFileGivesTheSpectrumAtOrBeforeATimeAndItsPointsInAMassRange(ByVal aType As rawFileModeEnum, ByVal aFileName As String)
        Dim rawFile As rawDataFileHandling = OpenRawFile(aType, WriteRawFile(aFileName, RAW_TEXT))
        ' 35 s lies between scans 3 (30 s) and 4 (40 s), and the earlier one, 3, is chosen.
        Assert.AreEqual(3, rawFile.newSpectrumByRetentionTime(35.0, ""))

        Dim points As ArrayList = Nothing
        Dim info As dataPointsInfoStructure
        ' The 420–520 range keeps 450/900 and 500/600 of scan 3 and drops 400/300. info holds min
        ' and max of X and Y over the kept points only.
        rawFile.DataPoints(420.0, 520.0, 1, points, info)
        Assert.AreEqual(2, points.Count)
        Dim first As signalStructure = CType(points(0), signalStructure)
        Assert.AreEqual(450.0, first.Xsig)
        Assert.AreEqual(900.0, first.Ysig)
        Assert.AreEqual(New Double() {450.0, 500.0, 600.0, 900.0}, New Double() {info.minX, info.maxX, info.minY, info.maxY})
        ' Analyst mode shows the file's title line, while Finnegan mode builds "file name, scan
        ' n".
        StringAssert.Contains(IIf(aType = rawFileModeEnum.enumAnalyst, "Sample 7", "sample.raw, scan 3"), rawFile.DataTitle)
    End Sub

    <Test()> Public Sub AFinneganFileSkipsFragmentSpectraForTheNextMSSpectrum()
        Dim rawFile As rawDataFileHandling = OpenRawFile(rawFileModeEnum.enumFinnegan, WriteRawFile("skip.raw", RAW_TEXT))
        ' Scan 2 is a fragment scan, so the next MS scan after 1 is 3. Asking for MS spectrum 2
        ' moves on to 3, and 3 is already MS.
        Assert.AreEqual(3, rawFile.nextMSspectrum(1))
        Assert.AreEqual(3, rawFile.spectrumNumberForMSspectrum(2))
        Assert.AreEqual(3, rawFile.spectrumNumberForMSspectrum(3))
        Dim precursor As Double
        ' The fragment scan's precursor comes back through the ByRef argument.
        Assert.AreEqual(2, rawFile.nextFragmentspectrum(1, precursor))
        Assert.AreEqual(450.0, precursor)
    End Sub

    <Test()> Public Sub SpectraRangeTakesTheNearerNeighbourWhenTheWindowFallsBetweenTwoSpectra()
        Dim rawFile As rawDataFileHandling = OpenRawFile(rawFileModeEnum.enumAnalyst, WriteRawFile("range.wiff", RAW_TEXT))
        Dim startSpectrum, endSpectrum As spectrumSpecStructure
        ' The window 22–26 s holds no scan. 20 s is 4 away and 30 s is 6 away, so scan 2 is both
        ' start and end.
        rawFile.spectraRange_Internal(24.0, 2.0, 2.0, startSpectrum, endSpectrum)
        Assert.AreEqual(New Integer() {2, 2}, New Integer() {startSpectrum.spectrumNumber, endSpectrum.spectrumNumber})
        Assert.AreEqual(20.0, startSpectrum.retentionTime_secs)
        ' For 25–29 s, 30 s is 3 away and 20 s is 7 away, so scan 3 is chosen.
        rawFile.spectraRange_Internal(27.0, 2.0, 2.0, startSpectrum, endSpectrum)
        Assert.AreEqual(New Integer() {3, 3}, New Integer() {startSpectrum.spectrumNumber, endSpectrum.spectrumNumber})
        ' The window 15–35 s holds both scans 2 and 3, so they become start and end.
        rawFile.spectraRange_Internal(25.0, 10.0, 10.0, startSpectrum, endSpectrum)
        Assert.AreEqual(New Integer() {2, 3}, New Integer() {startSpectrum.spectrumNumber, endSpectrum.spectrumNumber})
    End Sub

    <Test()> Public Sub MaxYValueInMassRangeIsTheHighestPointInTheRange()
        Dim rawFile As rawDataFileHandling = OpenRawFile(rawFileModeEnum.enumFinnegan, WriteRawFile("maxy.raw", RAW_TEXT))
        rawFile.newSpectrumByRetentionTime(30.0, "")
        ' Scan 3 gives 900 for 420–520 and 300 for 390–420 (only 400/300). No point lies in
        ' 600–700, so 0 is returned.
        Assert.AreEqual(900.0, rawFile.maxYValueInMassRange(420.0, 520.0))
        Assert.AreEqual(300.0, rawFile.maxYValueInMassRange(390.0, 420.0))
        Assert.AreEqual(0.0, rawFile.maxYValueInMassRange(600.0, 700.0))
    End Sub

    ''' <summary>
    ''' The point at 385 has the largest intensity, 5000, and lies outside the 400–500 zoom. A
    ''' maximum of 5000 would show that an out-of-range point was counted.
    ''' </summary>
    Private Function Signal() As ArrayList
        Dim toReturn As New ArrayList
        For Each point As Double() In New Double()() {New Double() {385, 5000}, New Double() {400, 1000}, New Double() {440, 200}, New Double() {460, 300}, New Double() {500, 900}}
            Dim sig As signalStructure
            sig.Xsig = point(0)
            sig.Ysig = point(1)
            toReturn.Add(sig)
        Next
        Return toReturn
    End Function

    Private Function SpectrumWindow() As frmFinneganSpectra
        Dim window As New frmFinneganSpectra(OpenRawFile(rawFileModeEnum.enumFinnegan, WriteRawFile("window.raw", RAW_TEXT)))
        ' The zoom range is set before updateData, so the first maximum already honours it.
        window.setZoomRange(400.0, 500.0)
        window.updateData(Signal())
        window.Show()
        Return window
    End Function

    Private Sub ClickAt(ByVal aWindow As frmFinneganSpectra, ByVal anX As Integer)
        ' OnMouseUp is protected on Control, so reflection is the way to raise a left click at x =
        ' anX, y = 10 on the display.
        Dim onMouseUp As System.Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseUp", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        onMouseUp.Invoke(aWindow.AxXSpecDisplay1, New Object() {New MouseEventArgs(MouseButtons.Left, 1, anX, 10, 0)})
    End Sub

    <Test()> Public Sub TheSpectrumWindowShowsTheMaximumAndAClickInTheMiddleZoomsToHalfTheRange()
        Dim window As frmFinneganSpectra = SpectrumWindow()
        ' Within 400–500 the largest point is 400/1000.
        Assert.AreEqual("Maximum: 1000.0", window.lblMaxValue.Text)
        ' A click at mid-width centres on 450 and halves the 100 range, giving 425–475.
        ClickAt(window, window.AxXSpecDisplay1.Width \ 2)
        ' 425 to 475 holds only the point at 440 (200) and 460 (300).
        Assert.AreEqual("Maximum: 300.0", window.lblMaxValue.Text)
        window.Close()
    End Sub

    <Test()> Public Sub AZoomIsClampedToTheZoomRangeWidenedBy10()
        Dim window As frmFinneganSpectra = SpectrumWindow()
        ' A click at x = 0 centres on 400. The range 375–425 is clamped to 390–425, since 400
        ' minus 10 is 390.
        ClickAt(window, 0)
        ' 375 to 425 is clamped to 390 to 425, which leaves out the point at 385 (5000).
        Assert.AreEqual("Maximum: 1000.0", window.lblMaxValue.Text)
        window.Close()
    End Sub

    <Test()> Public Sub AZoomRangeWithoutSamplesPlotsNone()
        Dim window As frmFinneganSpectra = SpectrumWindow()
        ' The first sample above 470 (500) lies past 480; all samples lie below 600.
        For Each range As Double() In New Double()() {New Double() {470, 480}, New Double() {600, 700}}
            ' Both ranges hold no sample, and the label shows -1000000000.0 instead of a point's
            ' intensity.
            window.setZoomRange(range(0), range(1))
            window.updateData(Signal())
            Assert.AreEqual("Maximum: -1000000000.0", window.lblMaxValue.Text)
        Next
        ' An empty point list leaves the same label.
        window.updateData(New ArrayList)
        Assert.AreEqual("Maximum: -1000000000.0", window.lblMaxValue.Text)
        window.Close()
    End Sub

End Class
