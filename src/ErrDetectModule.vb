''' <summary>
''' Defines integer constants that set enum starting values, plus a general failure code of -1.
''' </summary>
Public Module errDetectModule
    Public Const ENUM_OFFSET_QUANTMODE As Integer = 101
    Public Const ENUM_OFFSET_RAWFILEMODE As Integer = 229
    Public Const ePIL_GENERAL_FAILURE As Integer = -1

    Public Enum rawFileModeEnum
        ''' <summary>
        ''' Starting at 229 makes enumFinnegan 230, since each later member counts up by one.
        ''' </summary>
        enumAnalyst = ENUM_OFFSET_RAWFILEMODE
        enumFinnegan
    End Enum


End Module
