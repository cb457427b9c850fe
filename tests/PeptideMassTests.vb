''' <summary>
''' Checks the peptide-mass helpers of MMaaSequence against sums of the shared residue-mass
''' constants. It covers whole-peptide and protonated masses, y and b ion ladders, tryptic splitting
''' with missed-cleavage and M-to-B variants, residue lookup from a mass gap, labelled masses from
''' AAMassCalculator, and the display text of a MascotWiffAss pair. Masses are compared with a
''' tolerance of 1e-9.
''' </summary>
<TestFixture()> Public Class PeptideMassTests

    Private Const MODS As String = "Carbamidomethyl (C)"

    <Test()> Public Sub PeptideMassesLaddersAndTrypticSplit()
        Dim gg As String = "GG"
        Assert.AreEqual(132.053485035, MMaaSequence.monoMass(gg, MODS), 0.000000001)
        ' For charge 2 the test adds 2 × 1.0072627 to the neutral mass and divides by the charge:
        ' (132.053485035 + 2.0145254) / 2 ≈ 67.0340052.
        Assert.AreEqual((132.053485035 + 2 * 1.0072627) / 2, MMaaSequence.monoMZProtonated(gg, 2, MODS), 0.000000001)

        Dim peptide As String = "PEPTIDE"
        ' The array's upper bound is MAX_Y_IONS_TO_DISPLAY, and both ladder calls below reuse it
        ' and lastIndex.
        Dim ions(MAX_Y_IONS_TO_DISPLAY) As Double
        Dim lastIndex As Integer
        ' yIonArray builds from the C-terminal end. ions(0) is E alone and ions(1) is E + D, and a
        ' 7-residue peptide yields indices 0 to 5.
        MMaaSequence.yIonArray(peptide, ions, lastIndex, MODS, New ArrayList)
        Assert.AreEqual(5, lastIndex)
        Assert.AreEqual(Y_ION_OFFSET + GLU_MONO_MASS, ions(0), 0.000000001)
        Assert.AreEqual(Y_ION_OFFSET + GLU_MONO_MASS + ASP_MONO_MASS, ions(1), 0.000000001)
        ' bIonArray builds from the N-terminal end. ions(1) is the proton plus P and E, with no
        ' Y_ION_OFFSET.
        MMaaSequence.bIonArray(peptide, ions, lastIndex, MODS, New ArrayList)
        Assert.AreEqual(5, lastIndex)
        Assert.AreEqual(PROTON_MASS + PRO_MONO_MASS + GLU_MONO_MASS, ions(1), 0.000000001)
        ' A peptide longer than the ladder still starts its y ions at the C-terminal residue.
        Dim longPeptide As String = New String("G"c, MAX_Y_IONS_TO_DISPLAY + 5) & "AR"
        MMaaSequence.yIonArray(longPeptide, ions, lastIndex, MODS, New ArrayList)
        ' The ladder stops at MAX_Y_IONS_TO_DISPLAY - 1 even though the peptide has MAX + 7
        ' residues.
        Assert.AreEqual(MAX_Y_IONS_TO_DISPLAY - 1, lastIndex)
        Assert.AreEqual(Y_ION_OFFSET + ARG_MONO_MASS_NORMAL, ions(0), 0.000000001)
        Assert.AreEqual(Y_ION_OFFSET + ARG_MONO_MASS_NORMAL + ALA_MONO_MASS, ions(1), 0.000000001)

        Dim protein As String = "MSSKAMR"
        Dim pieces As ArrayList = MMaaSequence.SplitToPeptArrayList(protein)
        MMaaSequence.AddOneMissedCleavagePepts(pieces)
        MMaaSequence.AddMetOxPepts(pieces)
        ' The peptides are cut after K and R, then the one-missed-cleavage join is appended. Then
        ' comes one B-for-M variant per peptide with one M, and three variants (first, second,
        ' both) for the two-M join.
        Assert.AreEqual(New String() {"MSSK", "AMR", "MSSKAMR", "BSSK", "ABR", "BSSKAMR", "MSSKABR", "BSSKABR"}, pieces.ToArray())

        ' AAAAAAAAAAK (856 Da) and AAAAAAAAAAR (884 Da) are observable, GK is too small.
        Assert.AreEqual(2, New MMaaSequence("aaaaaaaaaakgkaaaaaaaaaar").numObsTrypPepts())
    End Sub

    <Test()> Public Sub AResidueIsFoundFromAMassDifferenceWithinTheAccuracy()
        ' The gap of exactly GLN_MONO_MASS falls within the 0.01 accuracy, so Q is returned.
        Assert.AreEqual("Q"c, MMaaSequence.GetAAFromMasses(1000.0, 1000.0 + GLN_MONO_MASS, 0.01, MODS))
        ' The mass is 0.2 away from Ala, which is outside 0.01, so the no-match character "0"
        ' comes back.
        Assert.AreEqual("0"c, MMaaSequence.GetAAFromMass(ALA_MONO_MASS + 0.2, 0.01, MODS))
    End Sub

    <Test()> Public Sub CalcMWUsesTheLabelledResidueMasses()
        Dim calculator As New AAMassCalculator
        Dim sequence As String = "RLMC"
        ' CalcMW takes no modification text. The expected value is the bare residue sum, with
        ' carbamidomethyl Cys as its default.
        Assert.AreEqual(ARG_MONO_MASS_NORMAL + LEU_MONO_MASS_NORMAL + MET_MONO_MASS_NORMAL + CYS_CARBAMIDOMETHYL_MONO_MASS, calculator.CalcMW(sequence), 0.000000001)
        calculator.ArgMod = AAMassCalculator.ArgModEnum.Arg13C6
        calculator.LeuMod = AAMassCalculator.LeuModEnum.LeuD3
        calculator.MetMod = AAMassCalculator.MetModEnum.MethOx
        calculator.CysMod = AAMassCalculator.CysModEnum.HysAlaD4
        ' Each of the four enum properties swaps in its own labelled mass for that residue alone.
        Assert.AreEqual(ARG_C6_MONO_MASS + LEU_D3_MONO_MASS + MET_OX_MONO_MASS + CYS_HYS_ALA_D4, calculator.CalcMW(sequence), 0.000000001)
    End Sub

    <Test()> Public Sub AResultAndRawFilePairListsItsResultFileMarkedWhenLinked()
        Dim pair As New MascotWiffAss("F001.dat", "sample.wiff")
        Assert.AreEqual("F001.dat", pair.ToString())
        pair.isAss = True
        ' Setting isAss prefixes "<asso.> " to the result-file name.
        Assert.AreEqual("<asso.> F001.dat", pair.ToString())
    End Sub

End Class
