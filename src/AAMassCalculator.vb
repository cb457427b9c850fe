''' <summary>
''' Adds up residue masses for an amino-acid string using a lookup table indexed by character code.
''' The Met, Cys, Leu and Arg entries can each be switched to a preset modified mass. The
''' constructor fills the table with the default masses from MMAAConstModule, then sets all four
''' modification properties to normal. Each property setter stores the chosen option and also
''' overwrites its letter's table entry, so the table always matches the current settings. CalcMW
''' then reads the entry for every character and returns the sum.
''' </summary>
Public Class AAMassCalculator
    ''' <summary>
    ''' The table is indexed directly by character code, so it holds codes 0 to 128. CalcMW throws
    ''' IndexOutOfRangeException for any character above code 128.
    ''' </summary>
    Private Const MAX_AMMINO_ACID_NUMBER = 128  ' this class uses arrays with indexes from 65 to 89

    ''' <summary>
    ''' Letters that are never assigned (B, J, O, U, X, Z), and every lower-case or other code, stay
    ''' 0.0, so CalcMW adds nothing for them.
    ''' </summary>
    Private mMassArray(MAX_AMMINO_ACID_NUMBER) As Double
    Private mMetMod As MetModEnum
    Private mCysMod As CysModEnum
    Private mLeuMod As LeuModEnum
    Private mArgMod As ArgModEnum

    Public Enum ArgModEnum
        normal = 0
        Arg13C6
    End Enum

    Public Enum LeuModEnum
        normal = 0
        LeuD3
    End Enum

    Public Enum MetModEnum
        normal = 0
        MethOx
    End Enum

    Public Enum CysModEnum
        normal = 0
        HysAlaD0
        HysAlaD4
        HysAlaAmideD0
        HysAlaAmideD4
    End Enum

#Region "Constructors"
    ''' <summary>
    ''' SetAAMassTable must run first. The property setters then rewrite the M, C, L and R entries,
    ''' so the enum fields and the table both start in the normal state.
    ''' </summary>
    Public Sub New()
        Call Me.SetAAMassTable()

        Me.MetMod = MetModEnum.normal
        Me.CysMod = CysModEnum.normal
        Me.LeuMod = LeuModEnum.normal
        Me.ArgMod = ArgModEnum.normal
    End Sub


#End Region

    Public Property MetMod() As MetModEnum
        Get
            Return mMetMod
        End Get
        Set(ByVal Value As MetModEnum)
            ' The field is stored before the Select. An out-of-range value is therefore kept, even
            ' though the table entry is left unchanged and the assertion fires.
            mMetMod = Value
            Select Case Value
                Case MetModEnum.normal
                    mMassArray(Asc("M")) = MET_MONO_MASS_NORMAL
                Case MetModEnum.MethOx
                    ' Example: 131.04049 + 15.99491463 = 147.03540463, the same value as
                    ' MET_OX_MONO_MASS.
                    mMassArray(Asc("M")) = MET_MONO_MASS_NORMAL + MET_OX_MONO_DIFF

                Case Else
                    Trace.Assert(False, "Used an unknown Met modification. Select Case never fall-through.")
            End Select
        End Set
    End Property


    Public Property CysMod() As CysModEnum
        Get
            Return mCysMod
        End Get
        Set(ByVal Value As CysModEnum)
            mCysMod = Value
            Select Case Value
                Case CysModEnum.normal
                    ' The normal setting uses the carbamidomethyl mass 160.03066, not
                    ' CYS_MONO_MASS_NORMAL. Each other option replaces the Cys entry with a whole
                    ' residue mass rather than adding a difference.
                    mMassArray(Asc("C")) = CYS_CARBAMIDOMETHYL_MONO_MASS
                Case CysModEnum.HysAlaD0
                    mMassArray(Asc("C")) = CYS_HYS_ALA_D0   ' 293.055 Comp object C(13)H(21)N(3)O(6)S (mono = 293.05040496500), 
                Case CysModEnum.HysAlaD4
                    mMassArray(Asc("C")) = CYS_HYS_ALA_D4   ' 297.0765 Comp object C(13)H(17)D(4)N(3)O(6)S (mono = 297.075511941)
                Case CysModEnum.HysAlaAmideD0
                    mMassArray(Asc("C")) = CYS_HYS_ALA_AMIDE_D0
                Case CysModEnum.HysAlaAmideD4
                    mMassArray(Asc("C")) = CYS_HYS_ALA_AMIDE_D4 '  296.09149601300

                Case Else
                    Trace.Assert(False, "Used an unknown Cys modification. Select Case never fall-through.")
            End Select
        End Set
    End Property

    Public Property LeuMod() As LeuModEnum
        Get
            Return mLeuMod
        End Get
        Set(ByVal Value As LeuModEnum)
            mLeuMod = Value
            Select Case Value
                Case LeuModEnum.normal
                    mMassArray(Asc("L")) = LEU_MONO_MASS_NORMAL
                Case LeuModEnum.LeuD3
                    ' Example: 113.08406 + 3.018830232 = 116.102890232, equal to LEU_D3_MONO_MASS.
                    mMassArray(Asc("L")) = LEU_MONO_MASS_NORMAL + LEUD3_DIFF

                Case Else
                    Trace.Assert(False, "Used an unknown Leu modification. Select Case never fall-through.")
            End Select
        End Set
    End Property

    Public Property ArgMod() As ArgModEnum
        Get
            Return mArgMod
        End Get
        Set(ByVal Value As ArgModEnum)
            mArgMod = Value
            Select Case Value
                Case ArgModEnum.normal
                    mMassArray(Asc("R")) = ARG_MONO_MASS_NORMAL
                Case ArgModEnum.Arg13C6
                    ' Example: 156.10111 + 6 × 1.003354826 = 162.121238956, equal to
                    ' ARG_C6_MONO_MASS.
                    mMassArray(Asc("R")) = ARG_MONO_MASS_NORMAL + 6 * C12_C13_DIFF

                Case Else
                    Trace.Assert(False, "Used an unknown Arg modification. Select Case never fall-through.")
            End Select
        End Set
    End Property


#Region "Private Methods"
    Private Sub SetAAMassTable()
        mMassArray(Asc("A")) = ALA_MONO_MASS
        mMassArray(Asc("C")) = CYS_CARBAMIDOMETHYL_MONO_MASS
        mMassArray(Asc("D")) = ASP_MONO_MASS
        mMassArray(Asc("E")) = GLU_MONO_MASS
        mMassArray(Asc("F")) = PHE_MONO_MASS
        mMassArray(Asc("G")) = GLY_MONO_MASS
        mMassArray(Asc("H")) = HIS_MONO_MASS
        mMassArray(Asc("I")) = ILE_MONO_MASS
        mMassArray(Asc("K")) = LYS_MONO_MASS
        mMassArray(Asc("L")) = LEU_MONO_MASS_NORMAL
        mMassArray(Asc("M")) = MET_MONO_MASS_NORMAL
        mMassArray(Asc("N")) = ASN_MONO_MASS
        mMassArray(Asc("P")) = PRO_MONO_MASS
        mMassArray(Asc("Q")) = GLN_MONO_MASS
        mMassArray(Asc("R")) = ARG_MONO_MASS_NORMAL
        mMassArray(Asc("S")) = SER_MONO_MASS
        mMassArray(Asc("T")) = THR_MONO_MASS
        mMassArray(Asc("V")) = VAL_MONO_MASS
        mMassArray(Asc("W")) = TRP_MONO_MASS
        mMassArray(Asc("Y")) = TYR_MONO_MASS

        ' Checks that the letter B was left at zero by the array's default initialisation.
        Trace.Assert(mMassArray(Asc("B")) = 0.0)
    End Sub
#End Region

    ''' <summary>
    ''' Sums the table entry for each character, looked up by AscW code. No water or terminal mass
    ''' is added, and an empty string gives 0. Example: "GA" gives 57.02146 + 71.03711 = 128.05857.
    ''' The string is passed ByRef but never modified.
    ''' </summary>
    Public Function CalcMW(ByRef aSeq As String) As Double
        Dim lres As Double
        Dim k As Integer
        For k = 0 To aSeq.Length - 1
            lres += mMassArray(AscW(aSeq.Chars(k)))
        Next
        Return lres
    End Function

End Class
