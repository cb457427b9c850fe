''' <summary>
''' What the tests share: the settings files beside App.exe, stand-in raw files, and closing the
''' message boxes that a path opens.
''' </summary>
Public Module TestHelpers

    Public ReadOnly SettingsFiles() As String = {"quantitationDefinitions.xml", "options.xml", "correlationSettings.xml", "miscSettings.xml"}

    Public Function SettingsPath(ByVal aFileName As String) As String
        Return System.IO.Path.Combine(quantApplication.appPath(), aFileName)
    End Function

    Public Sub DeleteSettingsFiles()
        For Each fileName As String In SettingsFiles
            System.IO.File.Delete(SettingsPath(fileName))
        Next
    End Sub

    ''' <summary>Runs the action and closes each message box it opens; returns how many opened.</summary>
    Public Function CountMessageBoxes(ByVal anAction As Action) As Integer
        Dim count As Integer = 0
        Dim closer As New Timer
        closer.Interval = 100
        AddHandler closer.Tick, Sub()
                                    For Each openForm As Form In New ArrayList(Application.OpenForms)
                                        If openForm.GetType().FullName.Contains("MessageBox") Then
                                            count += 1
                                            openForm.Close()
                                        End If
                                    Next
                                End Sub
        closer.Start()
        anAction()
        closer.Stop()
        Return count
    End Function

    ''' <summary>Writes a stand-in raw file (the text format of both raw-file stand-ins).</summary>
    Public Function WriteRawFile(ByVal aFileName As String, ByVal aText As String) As String
        Dim path As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), aFileName)
        System.IO.File.WriteAllText(path, aText)
        Return path
    End Function

    Public Function OpenRawFile(ByVal aType As rawFileModeEnum, ByVal aPath As String) As rawDataFileHandling
        Dim rawFiles(0) As fileSpecStruct
        rawFiles(0).tag = 1
        rawFiles(0).path = aPath
        Dim rawFile As rawDataFileHandling = Nothing
        quantApplication.createAndInitRawFileObject(aType, rawFiles, rawFile, 1)
        Return rawFile
    End Function

End Module
