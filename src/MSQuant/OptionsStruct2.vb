Namespace MSQuant
''' <summary>
''' The user's options, kept by quantApplication and edited in frmOptions.
''' </summary>
Public Structure OptionsStruct2
    ''' <summary>
    ''' The main window's status bar shows scoreA, scoreB and scoreC in that order, after the
    ''' quantitation mode and the raw file type.
    ''' </summary>
    Dim scoreA As Integer
    Dim scoreB As Integer
    Dim scoreC As Integer
    Dim dontShowIPI As Boolean
    Dim dontShowMosquito As Boolean
    Dim dontShowProtWithNoPeptInABC As Boolean
    Dim inclBoldRedPepts As Boolean
    Dim inclLightRedPepts As Boolean
    Dim inclRedPeptsIfCheckedOnly As Boolean
    Dim inclBoldBlackPeptsIfChecked As Boolean
    Dim inclBoldBlackPepts As Boolean
    Dim inclPeptsInParens As Boolean
    Dim protDefaultValidation As Integer
    Dim peptDefaultValidation As Integer
    Dim quantModeCode As Integer
    ''' <summary>
    ''' Only enumFinnegan selects Finnegan (.raw) files in the main window; any other value selects
    ''' Analyst (.wiff) files, in the status bar and in the open-file filter.
    ''' </summary>
    Dim rawFileMode As rawFileModeEnum
    Dim checkSum As Integer
End Structure
End Namespace
