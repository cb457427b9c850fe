Public Module MMConstModule

    Public Const MIN_AA_TO_COUNT_PEPT As Integer = 5 ' if a pepide is shorter than this -- we don't care for it
    ''' <summary>
    ''' These are inclusive bounds. numObsTrypPepts compares them against the neutral mass including
    ''' water.
    ''' </summary>
    Public Const SMALLEST_OBSERVABLE_PEPTIDE_MASS As Double = 800.0
    Public Const LARGEST_OBSERVABLE_PEPTIDE_MASS As Double = 2400.0
    ' Hitup is only interested in double charge peptides of at least 800 daltons
    ' and smaller than 2400 (I am being generous here). 
    Public Const MAX_NUM_FRAGMENTS_FROM_DAT_FILES As Integer = 1000
    ''' <summary>
    ''' Caps both the y and b ladders at 100 entries. Output arrays passed to those methods need at
    ''' least that many slots.
    ''' </summary>
    Public Const MAX_Y_IONS_TO_DISPLAY As Integer = 100
    Public Const MAX_NUM_CALC_FRAGMENTS As Integer = 500
    Public Const MASS_DISTR_WIDTH_CO As Double = 0.05 ' for mass calibration
    Public Const MASS_DISTR_WIDTH_C1 As Double = 0.0002 ' for mass calibration
    Public Const NUM_SEGMENTS As Integer = 6 ' When using NAME as a key in mass calibration.

    Public Enum missedCleavEnum
        mmNoMissedCleavage
        mmOneMissedCleavage
    End Enum

    Public Enum enzymeEnum
        mmTrypsin
    End Enum

End Module
