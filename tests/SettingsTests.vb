''' <summary>
''' Checks that the four settings files are written on first start, read back on later starts, and
''' rewritten by the options and correlation dialogs. It also checks the help text and the
''' quantitation-mode names. SetUp deletes the files before each test, so every new frmMainForm
''' starts with none on disk. Tests edit the XML directly or press OK in a shown dialog. They then
''' check the main form's status bar or reload through a new quantApplication. CountMessageBoxes
''' runs each step that raises modal message boxes and counts them.
''' </summary>
<TestFixture()> Public Class SettingsTests

    <SetUp()> Public Sub DeleteSettings()
        DeleteSettingsFiles()
    End Sub

    ''' <summary>
    ''' The main form's status bar lists quantitation mode, raw file mode and scores A, B, C, which
    ''' the tests use as its visible state.
    ''' </summary>
    Private Function StatusText(ByVal aMainForm As frmMainForm) As String
        Return aMainForm.StatusBar1.Text
    End Function

    ''' <summary>
    ''' The application comes back ByRef so the caller holds the same instance the dialog edits.
    ''' Options are loaded from disk, so the dialog starts from saved values.
    ''' </summary>
    Private Function OptionsDialog(ByVal aMainForm As frmMainForm, ByRef anOutApplication As quantApplication) As frmOptions
        anOutApplication = New quantApplication
        anOutApplication.loadQuantitationDefinitions("quantitationDefinitions.xml")
        Dim options As OptionsStruct2
        anOutApplication.loadOptions("options.xml", options)
        Dim dialog As New frmOptions(options, aMainForm, anOutApplication)
        dialog.Show()
        Return dialog
    End Function

    <Test()> Public Sub StartWritesTheFourSettingsFilesAndASecondStartReadsThem()
        ' Constructing the main form alone is enough to create all four files, with "Arg13C6 and
        ' Arg13C65N4C10" as the starting mode.
        Dim firstStart As New frmMainForm
        For Each fileName As String In SettingsFiles
            Assert.That(System.IO.File.Exists(SettingsPath(fileName)), fileName)
        Next
        StringAssert.Contains("Arg13C6 and Arg13C65N4C10", StatusText(firstStart))

        ' Only scoreA is edited on disk, from 33 to 41. The second start must show the file's
        ' value, while B and C stay at 25 and 20.
        Dim options As String = System.IO.File.ReadAllText(SettingsPath("options.xml")).Replace("<scoreA>33</scoreA>", "<scoreA>41</scoreA>")
        System.IO.File.WriteAllText(SettingsPath("options.xml"), options)
        Dim secondStart As New frmMainForm
        StringAssert.Contains("Scores A, B, C: 41, 25, 20", StatusText(secondStart))
    End Sub

    <Test()> Public Sub OptionsOkSavesTheNewValuesToFileAndMainWindow()
        Dim mainForm As New frmMainForm
        Dim app As quantApplication = Nothing
        Dim dialog As frmOptions = OptionsDialog(mainForm, app)
        dialog.txtScoreA.Text = "50"
        ' Index 2 is "Lys13C6" in the quantStrings order, and it is saved as code 3003 below.
        dialog.cbxQuantMode.SelectedIndex = 2
        dialog.cbxRawFileMode.SelectedIndex = 1
        dialog.btnOK.PerformClick()

        StringAssert.Contains("Quantitation mode: Lys13C6    Raw files: Finnegan    Scores A, B, C: 50, 25, 20", StatusText(mainForm))
        Dim saved As OptionsStruct2
        Dim reloaded As New quantApplication
        reloaded.loadQuantitationDefinitions("quantitationDefinitions.xml")
        reloaded.loadOptions("options.xml", saved)
        Assert.AreEqual(50, saved.scoreA)
        Assert.AreEqual(3003, saved.quantModeCode)
        Assert.AreEqual(rawFileModeEnum.enumFinnegan, saved.rawFileMode)
        ' The saved file's checkSum is pinned at 8893 for these values, so any change in what is
        ' saved changes it.
        Assert.AreEqual(8893, saved.checkSum)
    End Sub

    <Test()> Public Sub OptionsOkWithScoresOutOfOrderOrANonNumberKeepsTheOldOptions()
        Dim mainForm As New frmMainForm
        Dim app As quantApplication = Nothing
        ' The first set rises from A to C, unlike the default 33, 25, 20, and the second has a
        ' non-number for B.
        For Each scores As String() In New String()() {New String() {"20", "25", "33"}, New String() {"33", "x", "20"}}
            Dim dialog As frmOptions = OptionsDialog(mainForm, app)
            dialog.txtScoreA.Text = scores(0)
            dialog.txtScoreB.Text = scores(1)
            dialog.txtScoreC.Text = scores(2)
            ' Each bad input must raise exactly one message box and leave the dialog open, without
            ' saving.
            Assert.AreEqual(1, CountMessageBoxes(Sub() dialog.btnOK.PerformClick()))
            Assert.That(dialog.Visible, "The dialog stays open.")
            dialog.Close()
        Next
        ' After both rejected attempts, the status bar and the file still hold 33 for A.
        StringAssert.Contains("Scores A, B, C: 33, 25, 20", StatusText(mainForm))
        StringAssert.Contains("<scoreA>33</scoreA>", System.IO.File.ReadAllText(SettingsPath("options.xml")))
    End Sub

    <Test()> Public Sub CorrelationSettingsOkSavesMinutesAsSeconds()
        Dim mainForm As New frmMainForm
        Dim app As New quantApplication
        Dim settings As correlationSettingsStructure
        app.loadCorrSettings("correlationSettings.xml", settings)
        Dim dialog As New frmCorrelationSettings(settings, mainForm)
        dialog.Show()
        ' The dialog shows this field in minutes. Entering 2.5 is saved as 2.5 × 60 = 150 seconds.
        Assert.AreEqual("2.1", dialog.txtInsertionStartRetentionTimeMinutes.Text)
        dialog.txtInsertionStartRetentionTimeMinutes.Text = "2.5"
        ' The left window is entered in seconds and saved unchanged as 45.
        dialog.txtLeftRetentionTimeSeconds.Text = "45"
        dialog.btnOK.PerformClick()

        Dim reloaded As New quantApplication
        reloaded.loadCorrSettings("correlationSettings.xml", settings)
        Assert.AreEqual(150.0, settings.startLCtimeForInsertion_Secs)
        Assert.AreEqual(45.0, settings.leftLCwindowSecs)
        ' Fields the dialog did not touch keep the values that were loaded.
        Assert.AreEqual(534456.0, settings.endLCtimeForInsertion_Secs)
        Assert.IsTrue(settings.doNotInsertNewPeptides)
    End Sub

    <Test()> Public Sub AnUnreadableMiscSettingsFileIsReplacedWithTheDefaultsWhenSaved()
        ' Replacing the file with non-XML text makes loadMiscSettings raise two message boxes.
        System.IO.File.WriteAllText(SettingsPath("miscSettings.xml"), "not a settings file")
        Dim app As New quantApplication
        Assert.AreEqual(2, CountMessageBoxes(Sub() app.loadMiscSettings("miscSettings.xml")))
        ' Persisting after the failed load writes a full settings file, including the XIC
        ' mass-window element.
        app.PersistMiscSettings()
        StringAssert.Contains("<absoluteMassWindowForXIC>", System.IO.File.ReadAllText(SettingsPath("miscSettings.xml")))
    End Sub

    <Test()> Public Sub HelpShowsTheHelpText()
        Dim help As New frmHelpMSQuant
        help.Show()
        StringAssert.Contains("Settings -> Options...", help.txtHelpBox.Text)
        StringAssert.Contains("File -> Open raw file...", help.txtHelpBox.Text)
        help.Close()
    End Sub

    <Test()> Public Sub QuantStringsAndQuantModeStringFollowTheGuiIndexOrder()
        Dim app As New quantApplication
        app.loadQuantitationDefinitions("quantitationDefinitions.xml")
        ' The names come in the combo box's index order, ten of them, and quantModeString maps a
        ' saved code to one of them.
        Dim names As ArrayList = frmOptions.quantStrings(app)
        Assert.AreEqual(New String() {"Arg13C6", "Arg13C6 and Arg13C65N4C10", "Lys13C6", "LysD4 and Lys13C615N2", "Arg13C6 and Lys13C6", "HysTag", "HysTagAmide", "Acetyl K + R Triple(0,6,10)", "LysD4", "No isotope"}, names.ToArray())
        Assert.AreEqual("No isotope", frmOptions.quantModeString(3100, app))
        Assert.AreEqual("Arg13C6 and Arg13C65N4C10", frmOptions.quantModeString(3002, app))
    End Sub

    <Test()> Public Sub ASettingsFileThatLacksAFieldKeepsThatFieldsDefault()
        Dim first As New quantApplication
        Dim settings As correlationSettingsStructure
        first.loadCorrSettings("correlationSettings.xml", settings)
        settings.leftLCwindowSecs = 12
        settings.rightLCwindowSecs = 34
        ' newCorrelationSettings writes the file, and then the rightLCwindowSecs element is cut
        ' out of it.
        first.newCorrelationSettings(settings)
        Dim text As String = System.IO.File.ReadAllText(SettingsPath("correlationSettings.xml"))
        text = System.Text.RegularExpressions.Regex.Replace(text, "<rightLCwindowSecs>.*</rightLCwindowSecs>", "")
        System.IO.File.WriteAllText(SettingsPath("correlationSettings.xml"), text)

        Dim second As New quantApplication
        ' The same structure, still holding 34, is passed in again. The missing field still comes
        ' back as 90, so the loader resets it rather than keeping the caller's value.
        second.loadCorrSettings("correlationSettings.xml", settings)
        Assert.AreEqual(12.0, settings.leftLCwindowSecs)
        Assert.AreEqual(90.0, settings.rightLCwindowSecs)
    End Sub

End Class
