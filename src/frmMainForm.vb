Imports MSQuant

''' <summary>
''' The main window and start of the program. It holds the one quantApplication, with the options
''' and settings it loaded, and opens the dialogs and spectrum windows from its menu.
''' </summary>
Public Class frmMainForm

    Private mApplication As quantApplication
    Private mOptions As OptionsStruct2

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The files go beside App.exe; quantApplication writes the defaults on the first run.
        mApplication = New quantApplication
        mApplication.loadQuantitationDefinitions("quantitationDefinitions.xml")
        mApplication.loadOptions("options.xml", mOptions)
        Dim corrSettings As massSpectrometryBase.correlationSettingsStructure
        mApplication.loadCorrSettings("correlationSettings.xml", corrSettings)
        mApplication.loadMiscSettings("miscSettings.xml")
        showOptions()
    End Sub

    ''' <summary>
    ''' Called by frmOptions on OK: keeps the options and saves them.
    ''' </summary>
    Public Sub setOptions(ByVal anOptions As OptionsStruct2)
        mOptions = anOptions
        mApplication.newOptions(mOptions)
        showOptions()
    End Sub

    ''' <summary>
    ''' Called by frmCorrelationSettings on OK: saves the settings.
    ''' </summary>
    Public Sub setCorrSettings(ByVal aSettings As massSpectrometryBase.correlationSettingsStructure)
        mApplication.newCorrelationSettings(aSettings)
    End Sub

    Private Sub showOptions()
        Dim rawFileType As String = "Analyst"
        If mOptions.rawFileMode = rawFileModeEnum.enumFinnegan Then
            rawFileType = "Finnegan"
        End If
        StatusBar1.Text = "Quantitation mode: " & frmOptions.quantModeString(mOptions.quantModeCode, mApplication) & _
                          "    Raw files: " & rawFileType & _
                          "    Scores A, B, C: " & mOptions.scoreA & ", " & mOptions.scoreB & ", " & mOptions.scoreC
    End Sub

    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        Dim optionsForm As New frmOptions(mOptions, Me, mApplication)
        optionsForm.ShowDialog(Me)
    End Sub

    Private Sub mnuCorrelationSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCorrelationSettings.Click
        Dim settingsForm As New frmCorrelationSettings(mApplication.getCorrSettings, Me)
        settingsForm.ShowDialog(Me)
    End Sub

    Private Sub mnuHelpText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpText.Click
        Dim helpForm As New frmHelpMSQuant
        helpForm.Show()
    End Sub

    ''' <summary>
    ''' Asks for a raw file of the type chosen in Options and a retention time in seconds, and
    ''' shows the spectrum at or before that time.
    ''' </summary>
    Private Sub mnuOpenRawFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenRawFile.Click
        Dim fileDialog As New OpenFileDialog
        If mOptions.rawFileMode = rawFileModeEnum.enumFinnegan Then
            fileDialog.Filter = "Finnegan raw files (*.raw)|*.raw"
        Else
            fileDialog.Filter = "Analyst raw files (*.wiff)|*.wiff"
        End If
        If fileDialog.ShowDialog(Me) <> DialogResult.OK Then
            Exit Sub
        End If

        Dim retentionTimeText As String = InputBox("Retention time [secs]:", "Open raw file", "0")
        If Not IsNumeric(retentionTimeText) Then
            MsgBox("The retention time needs to be a number")
            Exit Sub
        End If

        Dim rawFiles(0) As massSpectrometryBase.fileSpecStruct
        rawFiles(0).tag = 1
        rawFiles(0).path = fileDialog.FileName
        Dim rawFile As massSpectrometryBase.rawDataFileHandling = Nothing
        quantApplication.createAndInitRawFileObject(mOptions.rawFileMode, rawFiles, rawFile, 1)
        rawFile.newSpectrumByRetentionTime(CDbl(retentionTimeText), "")

        ' A mass range that holds every m/z.
        Dim points As ArrayList = Nothing
        Dim pointsInfo As massSpectrometryBase.dataPointsInfoStructure
        rawFile.DataPoints(0.0, Double.MaxValue, rawFiles(0).tag, points, pointsInfo)

        Dim spectrumForm As New frmFinneganSpectra(rawFile)
        spectrumForm.setZoomRange(pointsInfo.minX, pointsInfo.maxX)
        spectrumForm.setSpectrumTitle(rawFile.DataTitle)
        spectrumForm.updateData(points)
        spectrumForm.Show()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

End Class
