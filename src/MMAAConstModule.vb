''' <summary>
''' Holds the shared mass constants, in daltons. These are residue masses per amino acid, isotope
''' and small-group masses, ion-type offsets, and the mass differences for the labels and
''' modifications used by the calculators. Several are sums, differences or multiples of others, so
''' those relations must be kept whenever a base value changes.
''' </summary>
Public Module MMAAConstModule

    Public Const ALA_MONO_MASS As Double = 71.03711
    Public Const ARG_MONO_MASS_NORMAL As Double = 156.10111
    Public Const ASN_MONO_MASS As Double = 114.04293
    Public Const ASP_MONO_MASS As Double = 115.02694
    ''' <summary>
    ''' Unmodified Cys. CYS_CARBAMIDOMETHYL_MONO_MASS exceeds it by 57.02147, and the calculators
    ''' use the carbamidomethyl value by default.
    ''' </summary>
    Public Const CYS_MONO_MASS_NORMAL As Double = 103.00919
    Public Const GLU_MONO_MASS As Double = 129.04259
    Public Const GLN_MONO_MASS As Double = 128.05858
    Public Const GLY_MONO_MASS As Double = 57.02146
    Public Const HIS_MONO_MASS As Double = 137.05891
    Public Const ILE_MONO_MASS As Double = 113.08406
    ''' <summary>
    ''' Equal to ILE_MONO_MASS, so mass alone cannot tell L from I.
    ''' </summary>
    Public Const LEU_MONO_MASS_NORMAL As Double = 113.08406
    Public Const LYS_MONO_MASS As Double = 128.09496
    Public Const MET_MONO_MASS_NORMAL As Double = 131.04049
    Public Const PHE_MONO_MASS As Double = 147.06841
    Public Const PRO_MONO_MASS As Double = 97.05276
    Public Const SER_MONO_MASS As Double = 87.03203
    Public Const THR_MONO_MASS As Double = 101.04768
    Public Const TRP_MONO_MASS As Double = 186.07931
    Public Const TYR_MONO_MASS As Double = 163.06333
    Public Const VAL_MONO_MASS As Double = 99.06841
    Public Const HYDROGEN_MASS As Double = 1.007825035
    Public Const PROTON_MASS As Double = 1.0072627
    Public Const DEUTERIUM_MASS As Double = 2.014101779
    Public Const C13_MASS As Double = 13.003354826
    Public Const OXYGEN_16_MASS As Double = 15.99491463
    Public Const N_MASS_MONO As Double = 14.003074002
    Public Const CO_MASS_MONO As Double = 27.9949146
    Public Const N15_MASS As Double = 15.00010897
    Public Const NORMAL_N_TERMINUS_MONO As Double = 1.007825035
    Public Const NORMAL_C_TERMINUS_MONO As Double = 17.00274
    ''' <summary>
    ''' Equals N_MASS_MONO + 2 × HYDROGEN_MASS: 14.003074002 + 2.01565007 = 16.018724072.
    ''' </summary>
    Public Const C_TERMINUS_AMIDE As Double = 16.018724072
    Public Const H2O_MASS_MONO As Double = 18.010565035
    ''' <summary>
    ''' Equals PROTON_MASS − CO_MASS_MONO: 1.0072627 − 27.9949146 = −26.9876519.
    ''' </summary>
    Public Const A_ION_OFFSET As Double = -26.987651900000003
    Public Const B_ION_OFFSET As Double = 1.0072627
    ''' <summary>
    ''' Equals H2O_MASS_MONO + PROTON_MASS: 18.010565035 + 1.0072627 = 19.017827735.
    ''' </summary>
    Public Const Y_ION_OFFSET As Double = 19.017827734999997
    Public Const INTERNAL_ION_OFFSET As Double = 1.0072627
    ''' <summary>
    ''' Equals Y_ION_OFFSET + HYDROGEN_MASS: 19.017827735 + 1.007825035 = 20.02565277.
    ''' </summary>
    Public Const PEELING_ION_OFFSET As Double = 20.02565277
    Public Const MASS_OFFSET As Double = 1.000456
    ''' <summary>
    ''' DEUTERIUM_MASS − HYDROGEN_MASS. FOUR_DEUTERIUM_HYDROGEN_DIFF is 4× this value and LEUD3_DIFF
    ''' is 3× it.
    ''' </summary>
    Public Const DEUTERIUM_HYDROGEN_DIFF As Double = 1.0062767440000002
    Public Const FOUR_DEUTERIUM_HYDROGEN_DIFF As Double = 4.025106976000001
    ''' <summary>
    ''' C13_MASS − 13. SIX_C12_C13_DIFF is 6× this value; MASS_6C13_4N14_DIFF and
    ''' MASS_6C13_2N14_DIFF add FOUR_ and TWO_N14_N15_DIFF to it.
    ''' </summary>
    Public Const C12_C13_DIFF As Double = 1.0033548260000007
    Public Const SIX_C12_C13_DIFF As Double = 6.020128956000004
    ''' <summary>
    ''' N15_MASS − N_MASS_MONO = 0.997034968. The FOUR_ and TWO_ constants below are multiples of
    ''' it.
    ''' </summary>
    Public Const N14_N15_DIFF As Double = 0.9970349679999995
    Public Const FOUR_N14_N15_DIFF As Double = 3.988139871999998
    Public Const TWO_N14_N15_DIFF As Double = 1.994069935999999
    Public Const MASS_6C13_4N14_DIFF As Double = 10.008268828000002
    Public Const MASS_6C13_2N14_DIFF As Double = 8.014198892000003
    Public Const MASS_LYSACETYLE_MASS_DIFF As Double = 42.04695021
    Public Const LEUD3_DIFF As Double = 3.018830232000001
    ''' <summary>
    ''' LEU_MONO_MASS_NORMAL + LEUD3_DIFF. Likewise, ARG_C6_MONO_MASS is Arg + SIX_C12_C13_DIFF, and
    ''' MET_OX_MONO_MASS is Met + MET_OX_MONO_DIFF, which equals OXYGEN_16_MASS.
    ''' </summary>
    Public Const LEU_D3_MONO_MASS As Double = 116.102890232
    Public Const ARG_C6_MONO_MASS As Double = 162.121238956
    Public Const MET_OX_MONO_DIFF As Double = 15.99491463
    Public Const MET_OX_MONO_MASS As Double = 147.03540463000002
    Public Const CYS_CARBAMIDOMETHYL_MONO_MASS As Double = 160.03066
    ''' <summary>
    ''' The four Cys constants below are whole residue masses, not differences. AAMassCalculator
    ''' assigns them directly, while effectiveMasses adds the carbamidomethyl mass to the D0 and D4
    ''' values.
    ''' </summary>
    Public Const CYS_HYS_ALA_D0 As Double = 293.05040496500004 'Comp object C(13)H(21)N(3)O(6)S (mono = 293.05040496500004),avg = 293.26816 , Nom = 293, mz = 586.105386135
    Public Const CYS_HYS_ALA_D4 As Double = 297.07551194100006 'Comp object C(13)H(17)D(4)N(3)O(6)S (mono = 297.075511941),  avg = 297.2910976, Nom = 297, mz = 594.157696023
    Public Const CYS_HYS_ALA_AMIDE_D0 As Double = 292.066389037 'Comp object C(13)H(20)N(4)O(5)S (mono = 292.06638903700),  avg = 292.27738, Nom = 292, mz = 584.140052216
    Public Const CYS_HYS_ALA_AMIDE_D4 As Double = 296.09149601300004 'Comp object C(13)H(16)D(4)N(4)O(5)S (mono = 296.091496013), avg = 296.30218976, Nom = 296, mz = 592.18236201
    'End Cys modifications.
End Module
