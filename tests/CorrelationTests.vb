''' <summary>
''' Checks retentionTimeCorrelator on made-up hits whose times follow known linear maps between
''' three raw files. Correlate builds one protein from those hits, passes it to
''' updateWithPeptidesFromOneProtein and then calls ParsingCompleted with three file specs. The
''' tests read the A and B constants back from the text of getCorrelationReport. They also read, per
''' raw file, the calibrated time at which peptidesToBeAdded places a peptide missing from that
''' file. This checks that each file gets its own map and that missing peptides are added at the
''' mapped time.
''' </summary>
<TestFixture()> Public Class CorrelationTests

    ''' <summary>
    ''' Reference times (seconds) of peptides seen in raw file 1; file 2's times are 1.1 t + 20 and
    ''' file 3's 0.9 t - 10. SIXTHPEPK is seen in file 1 only.
    ''' </summary>
    Private ReadOnly mReferenceTimes As New Dictionary(Of String, Double) From {
        {"FIRSTPEPK", 600}, {"SECONDPEPK", 900}, {"THIRDPEPK", 1200}, {"FOURTHPEPK", 1500}, {"FIFTHPEPK", 1800}, {"SIXTHPEPK", 2100}}

    ''' <summary>
    ''' The m/z depends only on the sequence length (FIRSTPEPK, 9 letters, gives 490), so a peptide
    ''' has the same masses in every file. Only the raw file ID and the time differ, and the time is
    ''' stored in minutes.
    ''' </summary>
    Private Function Hit(ByVal aSequence As String, ByVal aRawFileID As Integer, ByVal aTimeSecs As Double) As PeptideHitStructure
        Dim pept As PeptideHitStructure
        pept.AASequence = aSequence
        pept.rawFileID = aRawFileID
        pept.charge = 2
        pept.MascotScore = 40
        pept.lowerMZuncalib = 400.0 + 10 * aSequence.Length
        pept.measuredMZ = pept.lowerMZuncalib
        pept.measuredMW = (pept.lowerMZuncalib - PROTON_MASS) * 2
        pept.calculatedMassNoMods = pept.measuredMW
        pept.MSMSretentionTimeMinutes = aTimeSecs / 60.0
        pept.badPeakReason = ""
        pept.modHits = New ArrayList
        Return pept
    End Function

    ''' <summary>Correlates the hits; an outlier, OUTLIERK, is seen 100 s late in file 2 and not in file 3.</summary>
    Private Function Correlate(ByVal anWithOutlier As Boolean) As retentionTimeCorrelator
        Dim prot As ProteinHitStructure
        prot.pepts = New ArrayList
        ' File 1 holds all six peptides, file 2 lacks SIXTHPEPK, and file 3 lacks SIXTHPEPK and
        ' FIFTHPEPK. For example, SECONDPEPK at 900 s becomes 1010 s in file 2 and 800 s in file
        ' 3.
        For Each peptide As KeyValuePair(Of String, Double) In mReferenceTimes
            prot.pepts.Add(Hit(peptide.Key, 1, peptide.Value))
            If peptide.Key <> "SIXTHPEPK" Then prot.pepts.Add(Hit(peptide.Key, 2, 1.1 * peptide.Value + 20))
            If peptide.Key <> "SIXTHPEPK" AndAlso peptide.Key <> "FIFTHPEPK" Then prot.pepts.Add(Hit(peptide.Key, 3, 0.9 * peptide.Value - 10))
        Next
        ' OUTLIERK at 1350 s maps to 1505 s in file 2 but is placed at 1605 s.
        If anWithOutlier Then
            prot.pepts.Add(Hit("OUTLIERK", 1, 1350))
            prot.pepts.Add(Hit("OUTLIERK", 2, 1.1 * 1350 + 20 + 100))
        End If

        Dim correlator As New retentionTimeCorrelator
        correlator.updateWithPeptidesFromOneProtein(prot, 0, 20.0)
        ' The tags 1 to 3 match the rawFileID values given to the hits. The paths are only names.
        Dim rawFiles(2) As fileSpecStruct
        For i As Integer = 0 To 2
            rawFiles(i).tag = i + 1
            rawFiles(i).path = "run" & (i + 1) & ".raw"
        Next
        correlator.ParsingCompleted(rawFiles)
        Return correlator
    End Function

    Private Function FinalCalibrations(ByVal aReport As String) As List(Of Double())
        Dim toReturn As New List(Of Double())
        ' Each match yields one file's constants, A and B, taken from the tab-separated report
        ' text.
        For Each found As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(aReport, "Final calibration constants:A: \t([^\t]+)\tB: \t([^\t]+)\t")
            toReturn.Add(New Double() {Double.Parse(found.Groups(1).Value), Double.Parse(found.Groups(2).Value)})
        Next
        Return toReturn
    End Function

    Private Function Added(ByVal aCorrelator As retentionTimeCorrelator, ByVal aSequence As String) As Dictionary(Of Integer, Double)
        Dim toReturn As New Dictionary(Of Integer, Double)
        For Each toAdd As peptideToBeAddedInfoStruct In aCorrelator.peptidesToBeAdded()
            If toAdd.pepSequence = aSequence Then toReturn.Add(toAdd.PDBA_rawFileID, toAdd.calibratedRetentionTimeSecs)
        Next
        Return toReturn
    End Function

    ''' <summary>
    ''' Exists makes the check independent of the order in which the report lists the files. A must
    ''' match within 1e-6 and B within 1e-4 s.
    ''' </summary>
    Private Sub AssertCalibration(ByVal aCalibrations As List(Of Double()), ByVal anA As Double, ByVal aB As Double)
        Assert.That(aCalibrations.Exists(Function(c) Math.Abs(c(0) - anA) < 0.000001 AndAlso Math.Abs(c(1) - aB) < 0.0001), "No calibration A = " & anA & ", B = " & aB)
    End Sub

    <Test()> Public Sub TheCalibrationGivesTheMapAndAPeptideOfOneFileIsAddedToTheOthersAtTheMappedTime()
        Dim correlator As retentionTimeCorrelator = Correlate(False)
        Dim calibrations As List(Of Double()) = FinalCalibrations(correlator.getCorrelationReport())
        ' Three calibrations are expected, one per file. File 1 gets the identity (A 1, B 0)
        ' because it is the reference.
        Assert.AreEqual(3, calibrations.Count)
        AssertCalibration(calibrations, 1.0, 0.0)
        AssertCalibration(calibrations, 1.1, 20.0)
        AssertCalibration(calibrations, 0.9, -10.0)

        ' SIXTHPEPK, seen only in file 1, is expected in files 2 and 3 at 1.1 * 2100 + 20 = 2330 s
        ' and 0.9 * 2100 - 10 = 1880 s. FIFTHPEPK is expected only in file 3, at 1610 s. FIRSTPEPK
        ' is in every file, so nothing is added for it.
        Dim sixth As Dictionary(Of Integer, Double) = Added(correlator, "SIXTHPEPK")
        Assert.AreEqual(New Integer() {2, 3}, sixth.Keys.OrderBy(Function(k) k).ToArray())
        Assert.AreEqual(1.1 * 2100 + 20, sixth(2), 0.0001)
        Assert.AreEqual(0.9 * 2100 - 10, sixth(3), 0.0001)
        Assert.AreEqual(0.9 * 1800 - 10, Added(correlator, "FIFTHPEPK")(3), 0.0001)
        Assert.AreEqual(0, Added(correlator, "FIRSTPEPK").Count)
    End Sub

    ''' <summary>
    ''' Even with the 100 s outlier, file 2 must still calibrate to A 1.1 and B 20. OUTLIERK gets no
    ''' added entries, while SIXTHPEPK is still added to both other files.
    ''' </summary>
    <Test()> Public Sub AnOutlierIsLeftOutOfTheCalibrationAndNotAdded()
        Dim correlator As retentionTimeCorrelator = Correlate(True)
        AssertCalibration(FinalCalibrations(correlator.getCorrelationReport()), 1.1, 20.0)
        Assert.AreEqual(0, Added(correlator, "OUTLIERK").Count)
        Assert.AreEqual(2, Added(correlator, "SIXTHPEPK").Count)
    End Sub

End Class
