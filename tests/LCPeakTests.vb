''' <summary>
''' Checks the LC peak finding and the channel arithmetic of FindLCpeaks against quantitation modes
''' loaded from quantitationDefinitions.xml. Peak tests prepare a SAMPLER peptide for a mode, write
''' a small text raw file with the peak scans they need, and open it as a Finnegan file. They start
''' the search with initLCPeakFind and call doChunkLCPeakFind until it reports no more work, then
''' read the profile, maximum, centroid and cycle range back through GetLCprofileResult. Other tests
''' call preparePeptideForQuantitation and coreLowerAndHigherMZ directly with fixed numbers.
''' </summary>
<TestFixture()> Public Class LCPeakTests

    Private Const MEASURED_MZ As Double = 500.0
    Private mModes As QuantitationModes

    ''' <summary>
    ''' Runs before every test, so each test reads the definitions file afresh into mModes.
    ''' </summary>
    <SetUp()> Public Sub LoadDefinitions()
        DeleteSettingsFiles()
        Dim app As New quantApplication
        app.loadQuantitationDefinitions("quantitationDefinitions.xml")
        mModes = app.getQuantitationModesObject
    End Sub

    ''' <summary>
    ''' Searches the modes in GUI order and throws when the ID is absent, so a definitions file
    ''' without mode 3001 or 3002 makes the tests fail at once.
    ''' </summary>
    Private Function ModeWithID(ByVal anID As Integer) As quantitationModeStructure
        For Each mode As quantitationModeStructure In mModes.getQuantSpecificationList_GUIIndexOrder
            If mode.uniqueID = anID Then Return mode
        Next
        Throw New ArgumentException("No quantitation mode " & anID)
    End Function

    ''' <summary>
    ''' Charge 2 at m/z 500 gives a neutral mass of 2 * (500 - PROTON_MASS). Setting
    ''' calibratedMeasuredMass to that same value makes the calibrated mass equal to the Mascot
    ''' mass. Each ID passed in becomes one quantModCount with a count of 1.
    ''' </summary>
    Private Function Peptide(ByVal ParamArray aModHits() As Integer) As PeptideHitStructure
        Dim pept As PeptideHitStructure
        pept.AASequence = "SAMPLER"
        pept.charge = 2
        pept.measuredMZ = MEASURED_MZ
        pept.MascotCalculatedMW = 2 * (MEASURED_MZ - PROTON_MASS)
        pept.calibratedMeasuredMass = pept.MascotCalculatedMW
        pept.MSMSretentionTimeMinutes = 1.0
        pept.rawFileID = 1
        pept.badPeakReason = ""
        pept.modHits = New ArrayList
        For Each modificationID As Integer In aModHits
            Dim modCount As quantModCount
            modCount.quantModificationID = modificationID
            modCount.count = 1
            pept.modHits.Add(modCount)
        Next
        Return pept
    End Function

    ''' <summary>
    ''' Runs the LC peak finding of an Arg13C6 peptide at m/z 500 (charge 2) on a raw file with an
    ''' MS scan every 5 seconds from 5 to 115 s: each scan has the unlabelled point (m/z, intensity
    ''' from aPeaks, else 500.01 and 10) and its labelled partner at half the intensity.
    ''' </summary>
    Private Function FindLCPeak(ByVal aPeaks As Dictionary(Of Integer, Double()), ByRef anOutStartCycle As Integer, ByRef anOutEndCycle As Integer) As PeptideHitStructure
        ' The steps run in this order because preparePeptideForQuantitation needs the derived
        ' quantValues, and it fills higherMZuncalib, which the raw text below writes as the
        ' labelled point.
        Dim quantMode As quantitationModeStructure = ModeWithID(3001)
        Dim quantValues As quantValuesStructure
        FindLCpeaks.derivedValuesFromQuantitationMode(quantMode, mModes, quantValues)
        Dim counter As FindLCpeaks.multModCounterStructure
        Dim pept As PeptideHitStructure = Peptide()
        pept = FindLCpeaks.preparePeptideForQuantitation(pept, quantValues, quantMode, mModes, counter)
        Dim classification As QuantModeClassificationStruct = FindLCpeaks.doQuantModeClassification(quantMode)

        Dim rawText As New System.Text.StringBuilder
        Dim lastScan As Integer = 0
        ' 5 to 115 s in steps of 5 gives 23 scans, and lastScan ends at 23. Scan k is at 5k
        ' seconds, so 60 s is scan 12. A point taken from aPeaks must stay below higherMZuncalib,
        ' because the format lists each scan's points in ascending m/z.
        For time As Integer = 5 To 115 Step 5
            Dim point() As Double = New Double() {500.01, 10.0}
            If aPeaks.ContainsKey(time) Then point = aPeaks(time)
            rawText.AppendFormat(System.Globalization.CultureInfo.InvariantCulture, "scan {0} ms{3}{1} {2}{3}{4} {5}{3}", time, point(0), point(1), vbLf, pept.higherMZuncalib, point(1) / 2)
            lastScan += 1
        Next
        Dim prot As ProteinHitStructure
        prot.pepts = New ArrayList(New Object() {pept})
        ' The Finnegan reader reports these second-based times in minutes, because RTFromScanNum
        ' divides by 60.
        Dim rawFile As rawDataFileHandling = OpenRawFile(rawFileModeEnum.enumFinnegan, WriteRawFile("lcpeak.raw", rawText.ToString()))

        Dim finder As New FindLCpeaks
        ' Scans 1 to lastScan cover the whole file.
        finder.initLCPeakFind(1, lastScan, pept, rawFile, prot, 0, 0.0, 1.0, 0.2, 0.0, classification)
        ' The loop exits only when a chunk call returns False, so all the work is done before the
        ' result is read.
        Do While finder.doChunkLCPeakFind()
        Loop
        finder.GetLCprofileResult(pept, anOutStartCycle, anOutEndCycle)
        Return pept
    End Function

    ''' <summary>
    ''' The result has one profile point per scan (23). The centroid of 60.5 is the
    ''' intensity-weighted mean of the three peak scans alone: (55*4000 + 60*10000 + 65*6000) /
    ''' 20000 = 1,210,000 / 20,000. Those scans are numbers 11 to 13, which gives the start and end
    ''' cycles.
    ''' </summary>
    <Test()> Public Sub TheLCCentroidAndMaximumTimeFallOnThePeak()
        Dim peaks As New Dictionary(Of Integer, Double())
        peaks(55) = New Double() {MEASURED_MZ, 4000}
        peaks(60) = New Double() {MEASURED_MZ, 10000}
        peaks(65) = New Double() {MEASURED_MZ, 6000}
        Dim startCycle, endCycle As Integer
        Dim pept As PeptideHitStructure = FindLCPeak(peaks, startCycle, endCycle)

        Assert.AreEqual(23, pept.lowerLCpeakProfile.Count)
        Assert.AreEqual(60.0, pept.LCMaxTimeSeconds)
        Assert.AreEqual(10000.0, pept.LCMaxIntensity)
        Assert.AreEqual(60.5, pept.LCpeakDetectionTimeCentroidSeconds, 0.01)
        Assert.AreEqual(New Integer() {11, 13}, New Integer() {startCycle, endCycle})
        ' The peak points lie at exactly m/z 500, so the neutral mass at the maximum equals
        ' MascotCalculatedMW.
        Assert.AreEqual(pept.MascotCalculatedMW, pept.neutralMScentroidForLCMax, 0.000001)
    End Sub

    <Test()> Public Sub AGoodLCPeakIsChosenOverAWeakOneWithASmallerMassError()
        Dim peaks As New Dictionary(Of Integer, Double())
        ' The strong peak is 5 ppm off, the weak one (a tenth of it) is exact; the background is 20 ppm off.
        peaks(35) = New Double() {500.0025, 2000}
        peaks(40) = New Double() {500.0025, 10000}
        peaks(45) = New Double() {500.0025, 2000}
        peaks(85) = New Double() {MEASURED_MZ, 300}
        peaks(90) = New Double() {MEASURED_MZ, 1000}
        peaks(95) = New Double() {MEASURED_MZ, 300}
        Dim startCycle, endCycle As Integer
        Dim pept As PeptideHitStructure = FindLCPeak(peaks, startCycle, endCycle)
        Assert.AreEqual(40.0, pept.LCMaxTimeSeconds)
        ' Both asserts fall on the strong peak. Its centroid is exactly 40 because the flanks are
        ' equal: (35*2000 + 40*10000 + 45*2000) / 14000 = 560000 / 14000.
        Assert.AreEqual(40.0, pept.LCpeakDetectionTimeCentroidSeconds, 0.000001)
    End Sub

    ''' <summary>
    ''' Scan 1 is a fragment (ms2) scan at 5 s and scan 2 an MS scan at 10 s. The range 1 to 1
    ''' therefore holds no MS scan, so the first chunk call already returns False and the profile
    ''' has no points. The peptide is not prepared for a mode here.
    ''' </summary>
    <Test()> Public Sub ACycleRangeWithoutAnMSScanLeavesTheProfileEmpty()
        Dim pept As PeptideHitStructure = Peptide()
        Dim prot As ProteinHitStructure
        prot.pepts = New ArrayList(New Object() {pept})
        Dim rawFile As rawDataFileHandling = OpenRawFile(rawFileModeEnum.enumFinnegan, WriteRawFile("nomsscan.raw", "scan 5 ms2 500" & vbLf & "150 1" & vbLf & "scan 10 ms" & vbLf & "500 10" & vbLf))
        Dim finder As New FindLCpeaks
        finder.initLCPeakFind(1, 1, pept, rawFile, prot, 0, 0.0, 1.0, 0.2, 0.0, FindLCpeaks.doQuantModeClassification(ModeWithID(3001)))
        Assert.IsFalse(finder.doChunkLCPeakFind())
        Dim startCycle, endCycle As Integer
        finder.GetLCprofileResult(pept, startCycle, endCycle)
        Assert.AreEqual(0, pept.lowerLCpeakProfile.Count)
    End Sub

    <Test()> Public Sub APeptideWithBothLabelsIsInvalidated()
        Dim quantMode As quantitationModeStructure = ModeWithID(3002)
        Dim quantValues As quantValuesStructure
        FindLCpeaks.derivedValuesFromQuantitationMode(quantMode, mModes, quantValues)
        Dim counter As FindLCpeaks.multModCounterStructure

        ' With mod 5031 alone, the measured m/z becomes the even-higher channel, and the lowest
        ' channel lies 10.008268828 / 2 below it at charge 2.
        Dim heaviest As PeptideHitStructure = FindLCpeaks.preparePeptideForQuantitation(Peptide(5031), quantValues, quantMode, mModes, counter)
        Assert.AreEqual("SAMPLER", heaviest.AASequence)
        Assert.AreEqual(MEASURED_MZ - 10.008268828 / 2, heaviest.lowerMZuncalib, 0.000001)
        Assert.AreEqual(MEASURED_MZ, heaviest.evenHigherMZuncalib)

        ' The same counter is passed to both calls, so totalPeptides counts both peptides. A
        ' peptide that carries both mods gets its sequence replaced by ZZZZZZ.
        Dim bothLabels As PeptideHitStructure = FindLCpeaks.preparePeptideForQuantitation(Peptide(5030, 5031), quantValues, quantMode, mModes, counter)
        Assert.AreEqual("ZZZZZZ", bothLabels.AASequence)
        Assert.AreEqual(2, counter.totalPeptides)
    End Sub

    <Test()> Public Sub CoreLowerAndHigherMZPlacesTheMeasuredMZInItsChannel()
        Dim lower, higher, evenHigher As Double
        Dim differentMods As Integer
        ' With offsets 2 and 4, the second argument picks the channel that holds the measured m/z:
        ' 0 the lowest (500, 502, 504), 1 the middle (498, 500, 502) and -1 the highest (496, 498,
        ' 500).
        FindLCpeaks.coreLowerAndHigherMZ(500.0, 0, 2.0, 4.0, lower, higher, evenHigher, differentMods)
        Assert.AreEqual(New Double() {500.0, 502.0, 504.0}, New Double() {lower, higher, evenHigher})
        FindLCpeaks.coreLowerAndHigherMZ(500.0, 1, 2.0, 4.0, lower, higher, evenHigher, differentMods)
        Assert.AreEqual(New Double() {498.0, 500.0, 502.0}, New Double() {lower, higher, evenHigher})
        FindLCpeaks.coreLowerAndHigherMZ(500.0, -1, 2.0, 4.0, lower, higher, evenHigher, differentMods)
        Assert.AreEqual(New Double() {496.0, 498.0, 500.0}, New Double() {lower, higher, evenHigher})
        ' A negative second offset: two channels, and no third one.
        FindLCpeaks.coreLowerAndHigherMZ(500.0, 1, 2.0, -1.0, lower, higher, evenHigher, differentMods)
        Assert.AreEqual(New Double() {498.0, 500.0}, New Double() {lower, higher})
        Assert.Less(evenHigher, 0.0)
    End Sub

End Class
