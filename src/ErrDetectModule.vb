Public Module errDetectModule
    Public Const ENUM_OFFSET_QUANTMODE As Integer = 101
    Public Const ENUM_OFFSET_RAWFILEMODE As Integer = 229


End Module
