''' <summary>
''' Checks the tab-separated peptide tables that quantApplication builds from a ProteinHitStructure.
''' SetUp deletes the settings files and loads the quantitation definitions anew, so no file left by
''' another test is read. Peptide and Protein fill each printed field with fixed values. The tests
''' find the header row, split rows on tabs, and look columns up by header name. One test checks the
''' quantified-only filter of NakedPeptideTable.
''' </summary>
<TestFixture()> Public Class PeptideTableTests

    Private mApp As quantApplication

    <SetUp()> Public Sub LoadDefinitions()
        ' The files are deleted before the application is created, so loadQuantitationDefinitions
        ' never reads a stale file.
        DeleteSettingsFiles()
        mApp = New quantApplication
        mApp.loadQuantitationDefinitions("quantitationDefinitions.xml")
    End Sub

    Private Function Peptide(ByVal aSequence As String, ByVal aRatio As Double, ByVal aUseForQuantitation As Boolean) As PeptideHitStructure
        Dim pept As PeptideHitStructure
        pept.AASequence = aSequence
        pept.badPeakReason = "weak"
        pept.stableIsotopeRatio = aRatio
        pept.useForQuantitation = aUseForQuantitation
        pept.stableEvenHigherIsotopeRatio = 0.75
        pept.rank = 3
        pept.verified = True
        pept.calibratedMSCentroidMass = 1234.5
        Dim modCount As quantModCount
        modCount.quantModificationID = 5030
        modCount.count = 2
        pept.modHits = New ArrayList(New Object() {modCount})
        Return pept
    End Function

    ''' <summary>
    ''' The ParamArray keeps the peptides' order, and the table rows follow it.
    ''' </summary>
    Private Function Protein(ByVal ParamArray aPeptides() As PeptideHitStructure) As ProteinHitStructure
        Dim prot As ProteinHitStructure
        prot.accNum = "P12345"
        prot.protName = "Kinase"
        prot.MW = 12345.678
        prot.resultFilePath = "F001.dat"
        prot.pepts = New ArrayList(aPeptides)
        Return prot
    End Function

    <Test()> Public Sub PeptideTableWithHeaderHasTheHeaderOnceAndEachValueUnderItsHeader()
        Dim imported As PeptideHitStructure = Peptide("IMPORTEDK", 1.5, True)
        ' With importedAcc set, this row's first column shows the imported accession instead of
        ' the protein's accNum.
        imported.importedAcc = "Q99999"
        Dim prot As ProteinHitStructure = Protein(imported, Peptide("SAMPLER", 2.5, True))

        ' The calibration header and the quant-mode name must each appear once, even with two
        ' peptide rows.
        Dim table As String = quantApplication.PeptideTableWithHeader(1.5, 0.2, prot, False, "Arg13C6", mApp)
        Dim lines() As String = table.Split(New String() {vbCrLf}, StringSplitOptions.None)
        Assert.AreEqual(1, System.Text.RegularExpressions.Regex.Matches(table, "Calibration constants,").Count)
        Assert.AreEqual(1, System.Text.RegularExpressions.Regex.Matches(table, "Arg13C6").Count)

        ' The header row is the one holding "Sequence" followed by a tab. One data row per peptide
        ' follows directly, in order.
        Dim headerLine As Integer = Array.FindIndex(lines, Function(line) line.Contains("Sequence" & vbTab))
        Dim headers As New ArrayList(lines(headerLine).Split(CChar(vbTab)))
        Dim firstRow() As String = lines(headerLine + 1).Split(CChar(vbTab))
        Dim secondRow() As String = lines(headerLine + 2).Split(CChar(vbTab))
        Assert.AreEqual("Q99999", firstRow(0))
        Assert.AreEqual("P12345", secondRow(0))
        Assert.AreEqual("Kinase", secondRow(3))
        ' Only columns 0 and 3 are fixed positions. The others are found by header text, so
        ' reordering columns does not break these checks.
        Assert.AreEqual("SAMPLER", secondRow(headers.IndexOf("Sequence")))
        Assert.AreEqual("weak", secondRow(headers.IndexOf("Bad peak text")))
        ' The expected text is ToString of the same double, so it follows the culture the test
        ' runs under.
        Assert.AreEqual(0.75.ToString(), secondRow(headers.IndexOf("High ratio")))
        Assert.AreEqual("3", secondRow(headers.IndexOf("Peptide rank")))
        Assert.AreEqual("2 Arg6", secondRow(headers.IndexOf("Modifications")))
        Assert.AreEqual("TRUE", secondRow(headers.IndexOf("Checked")))
        Assert.AreEqual(1234.5.ToString(), secondRow(headers.IndexOf("Calibrated MS Centroid Mass")))
    End Sub

    <Test()> Public Sub OnlyQuantifiedLeavesOutPeptidesWithoutARatioOrNotForQuantitation()
        ' The first peptide is ratio 2 and flagged for quantitation, the second has ratio 0, and
        ' the third is flagged False.
        Dim prot As ProteinHitStructure = Protein(Peptide("QUANTK", 2.0, True), Peptide("NORATIOK", 0.0, True), Peptide("UNUSEDK", 2.0, False))
        Dim quantified As String = quantApplication.NakedPeptideTable(prot, True, mApp)
        StringAssert.Contains("QUANTK", quantified)
        StringAssert.DoesNotContain("NORATIOK", quantified)
        StringAssert.DoesNotContain("UNUSEDK", quantified)
        StringAssert.Contains("UNUSEDK", quantApplication.NakedPeptideTable(prot, False, mApp))
    End Sub

End Class
