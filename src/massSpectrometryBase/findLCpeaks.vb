' Tracks the extracted-ion intensity of one peptide across successive MS spectra and then picks
' the LC peak that best matches it. initLCPeakFind stores the peptide, the raw-data handler and
' the quantitation settings, and clears three intensity profiles (lower, higher and even-higher
' m/z). The caller then calls doChunkLCPeakFind repeatedly. Each call adds one point per MS
' spectrum until the chunker's time is up, and returns True while work remains. After the last
' chunk, the lower profile is split recursively into peak candidates, one is chosen by mass error
' and intensity, and GetLCprofileResult hands back the peptide and the cycle window. The shared
' routines also prepare each peptide's target m/z values from its label modifications.
Option Explicit On 

Imports System.Collections
Imports MSXMLhandler
Imports MolecularSharedStructures


Namespace massSpectrometryBase


    ''' <summary>
    ''' Holds per-peptide state between the chunked calls, so one instance must be driven through
    ''' initLCPeakFind, then doChunkLCPeakFind until it returns False, then GetLCprofileResult.
    ''' </summary>
    Public Class FindLCpeaks

#Region "Module variables"

        ''' <summary>
        ''' Created anew in each initLCPeakFind and queried for the current spectrum number, time-up
        ''' and job-finished status.
        ''' </summary>
        Dim mChunkerLCPeakFind As ALLEZAPutility.ALLEZAPchunker

        ''' <summary>
        ''' The peptide being profiled, whose three LC profile lists are filled point by point and
        ''' whose LC result fields are written when the job finishes.
        ''' </summary>
        Dim mPept As MolecularSharedStructures.PeptideHitStructure

        Dim mRawDataFileHandling As rawDataFileHandling
        ''' <summary>
        ''' Spectrum number of the next MS spectrum to process; chunker numbers that differ from it
        ''' are skipped, so only MS spectra produce profile points.
        ''' </summary>
        Dim mNextMScycle As Integer

        Dim mProt As MolecularSharedStructures.ProteinHitStructure
        Dim mCurrPepIdx As Integer

        ''' <summary>
        ''' mA and mB are passed unchanged to CalcParametersForCurrentMS, which applies them as
        ''' value = mA + mB * x to m/z values.
        ''' </summary>
        Dim mA As Double
        Dim mB As Double
        ''' <summary>
        ''' Half-width of the m/z window integrated around each target m/z.
        ''' </summary>
        Dim mDeltaMass As Double
        ''' <summary>
        ''' Constant background subtracted from every raw point before it is summed and integrated.
        ''' </summary>
        Dim mFixBackground As Double

        Dim mQuantModeClassification As QuantModeClassificationStruct

        ''' <summary>
        ''' Spectrum numbers (tagValue2) of the chosen peak's window start and end, set only when
        ''' the lower profile has at least one point.
        ''' </summary>
        Dim mLCwindowStartCycle As Integer
        Dim mLCwindowEndCycle As Integer


        ''' <summary>
        ''' Peak candidates collected by findTheLCPeaks over the whole recursion and consumed by
        ''' findBestLCpeak; rebuilt for each finished job.
        ''' </summary>
        Dim mLCPeakCandidates As ArrayList
        ''' <summary>
        ''' Keeps counting across peptides handled by the same instance, because only initLCPeakFind
        ''' resets the other state.
        ''' </summary>
        Dim mDumpFileCounter As Integer = 0
        ''' <summary>
        ''' Accumulates dump text during the recursion; doChunkLCPeakFind writes it out only if
        ''' something was appended.
        ''' </summary>
        Dim mStr As String
        ''' <summary>
        ''' Filled once per finished job before the recursion, so findTheLCPeaks can read the
        ''' profile-wide maximum at every level.
        ''' </summary>
        Dim mLCProfileProperties As LCProfileDescriptorStructure

#End Region

        ''' <summary>
        ''' Running tallies that preparePeptideForQuantitation increments for each peptide it is
        ''' given.
        ''' </summary>
        Public Structure multModCounterStructure
            Dim totalPeptides As Integer
            Dim peptidesWithModificationForQuantMode As Integer
            Dim nonMatchingAAsToModificationCountFromMascot As Integer
        End Structure

        Private Structure LCProfileDescriptorStructure
            Dim maxSignal As signalStructure
        End Structure

        ''' <summary>
        ''' One peak candidate. Window start/end and LCMaxIndex are indices into the lower profile
        ''' list, not spectrum numbers.
        ''' </summary>
        Private Structure LCPeakInfoStructure
            Dim maxIntensity As Double
            Dim calibratedNeutralMass As Double
            Dim absRelError_PPM As Double
            Dim peakToBackgroundRatio As Double
            Dim LCpeakTimeCentroid As Double
            Dim LCpeakWindowStart As Integer
            Dim LCpeakWindowEnd As Integer
            Dim LCMaxTime As Double
            Dim LCMaxIndex As Integer
        End Structure

        ''' <summary>
        ''' The start cycle is mapped to an MS spectrum number before it seeds both the chunker and
        ''' mNextMScycle. This keeps the first compared index aligned with an MS spectrum.
        ''' </summary>
        Public Sub initLCPeakFind(ByVal aStartCycle As Integer, ByVal anEndCycle As Integer, ByRef anOutPept As MolecularSharedStructures.PeptideHitStructure, ByRef aRawDataFileHandling As rawDataFileHandling, ByRef aInProt As MolecularSharedStructures.ProteinHitStructure, ByVal aPepIndex As Integer, ByVal anA As Double, ByVal aB As Double, ByVal aDeltaMass As Double, ByVal aFixBackground As Double, ByVal aQuantModeClassification As QuantModeClassificationStruct)

            mPept = anOutPept
            mRawDataFileHandling = aRawDataFileHandling
            mProt = aInProt
            mCurrPepIdx = aPepIndex
            mA = anA
            mB = aB
            mDeltaMass = aDeltaMass
            mFixBackground = aFixBackground
            mQuantModeClassification = aQuantModeClassification

            Dim lActualStartCycle As Integer = mRawDataFileHandling.spectrumNumberForMSspectrum(aStartCycle)

            mNextMScycle = lActualStartCycle

            ' A new chunker per call means a restart discards any progress from an earlier
            ' peptide.
            mChunkerLCPeakFind = New ALLEZAPutility.ALLEZAPchunker
            Dim lTimeSliceSec As Double = 2.0 'Second.
            ' Only this slice value reaches Init; the earlier assignment is overwritten.
            lTimeSliceSec = 0.8 '2006.01.04. Changed from 2.0 second as the scan rate is much higher than that
            mChunkerLCPeakFind.Init(lActualStartCycle, anEndCycle, lTimeSliceSec)

            ' Lists are created only if missing and then cleared, so profiles from an earlier run
            ' of the same peptide do not leak into this one.
            If mPept.lowerLCpeakProfile Is Nothing Then mPept.lowerLCpeakProfile = New ArrayList
            If mPept.higherLCpeakProfile Is Nothing Then mPept.higherLCpeakProfile = New ArrayList
            If mPept.evenHigherLCpeakProfile Is Nothing Then mPept.evenHigherLCpeakProfile = New ArrayList

            mPept.lowerLCpeakProfile.Clear()
            mPept.higherLCpeakProfile.Clear()
            mPept.evenHigherLCpeakProfile.Clear()
        End Sub

        ''' <summary>
        ''' Each call processes spectra until the chunker reports time up. When the job is finished,
        ''' the same call also runs the peak search and stores the results in mPept. It returns True
        ''' while more chunks are needed.
        ''' </summary>
        Public Function doChunkLCPeakFind() As Boolean
            'Returns true if still work to do.

            Dim lNewStuffToDo As Boolean = True

            Dim lMSChromIndex As Integer

            Do While Not (mChunkerLCPeakFind.timeIsUp())

                lMSChromIndex = mChunkerLCPeakFind.currentNumber()

                ' The next MS spectrum number is fetched before the current spectrum is loaded, so
                ' the following loop iteration knows which number to act on next.
                If lMSChromIndex = mNextMScycle Then

                    'Action the MS scan.
                    mNextMScycle = mRawDataFileHandling.nextMSspectrum(lMSChromIndex)

                    'Note that new spectrum is laoded.
                    Dim lSummedCycleRetentionTime As Double = mRawDataFileHandling.newSpectrumBySpectrumNumber(lMSChromIndex)


                    ' The three results come from one CalcParametersForCurrentMS call on the
                    ' spectrum just loaded; lValidResult combines the channels required by the
                    ' quantitation mode.
                    Dim lCurrLowerAndHigher As quantResultStructure
                    Dim lCurrHigher As quantResultStructure
                    Dim lCurrEvenHigher As quantResultStructure
                    Dim lValidResult As Boolean

                    'Update the light and heavy chromatogram traces.
                    CalcParametersForCurrentMS(mPept.rawFileID, mProt, mCurrPepIdx, mA, mB, mDeltaMass, mRawDataFileHandling, mFixBackground, mQuantModeClassification, lCurrLowerAndHigher, lCurrHigher, lCurrEvenHigher, lValidResult)

                    ' Because lNewStuffToDo starts True and is not changed, every processed MS
                    ' spectrum adds one point to each of the three profiles. The same index
                    ' therefore refers to the same spectrum in all three lists.
                    If lNewStuffToDo Or lValidResult Then

                        If Not lValidResult Then
                            'Default value in case of either: (1) chromatogram signal failed, or (2) a crash in the MS processing.
                            lCurrLowerAndHigher.intensity = 0.001
                            lCurrHigher.intensity = 0.001
                            lCurrEvenHigher.intensity = 0.001
                        End If


                        Dim lNewSignal As signalStructure

                        ' Each profile point holds retention time as X, integrated intensity as Y,
                        ' calibrated neutral mass in tagValue and the spectrum number in
                        ' tagValue2; later steps read the mass and the spectrum number back by
                        ' index.
                        lNewSignal.Xsig = lSummedCycleRetentionTime
                        lNewSignal.Ysig = lCurrLowerAndHigher.intensity
                        lNewSignal.tagValue = lCurrLowerAndHigher.calibratedNeutralMass

                        lNewSignal.tagValue2 = lMSChromIndex
                        lNewSignal.quantResult = lCurrLowerAndHigher
                        mPept.lowerLCpeakProfile.Add(lNewSignal)

                        lNewSignal.Xsig = lSummedCycleRetentionTime
                        lNewSignal.Ysig = lCurrHigher.intensity
                        lNewSignal.tagValue = lCurrHigher.calibratedNeutralMass

                        'Add the spectrum number.
                        lNewSignal.tagValue2 = lMSChromIndex
                        lNewSignal.quantResult = lCurrHigher
                        mPept.higherLCpeakProfile.Add(lNewSignal)

                        lNewSignal.Xsig = lSummedCycleRetentionTime
                        lNewSignal.Ysig = lCurrEvenHigher.intensity
                        lNewSignal.tagValue = lCurrEvenHigher.calibratedNeutralMass

                        'Add the spectrum number.
                        lNewSignal.tagValue2 = lMSChromIndex
                        lNewSignal.quantResult = lCurrEvenHigher
                        mPept.evenHigherLCpeakProfile.Add(lNewSignal)

                    End If

                End If

            Loop

            ' The result is computed only once the chunker reports completion. Earlier calls skip
            ' the peak analysis and just return True.
            Dim lJobNotFinished As Boolean = Not (mChunkerLCPeakFind.jobFinished())


            If lJobNotFinished = False Then

                Dim lNumberOfLCpoints As Integer = mPept.lowerLCpeakProfile.Count

                Dim lResultX As Double

                Dim lResultMaxX As Double
                Dim lResultMaxY As Double
                Dim lResultMaxIndex As Integer

                Dim lCentroidMScycleLowerBound As Integer
                Dim lCentroidMScycleUpperBound As Integer

                Dim lTimeDifference As Double 'Time difference between the detected LC event and the MS2 value from Mascot.
                Dim lTimeDifferenceAbsolute As Double 'Absolute time difference between the detected LC event and the MS2 value from Mascot.

                ' Peaks are sought only in a profile of two or more points.
                If lNumberOfLCpoints > 1 Then
                    ' The profile maximum must be known before findTheLCPeaks, which uses it to
                    ' decide whether to append dump text.
                    findLCProfileProperties(mPept.lowerLCpeakProfile, mLCProfileProperties)

                    mLCPeakCandidates = New ArrayList
                    mStr = ""
                    ' Searches the whole lower profile (inclusive end index) at level 0; only the
                    ' lower profile is used for peak detection.
                    Call findTheLCPeaks(mPept.lowerLCpeakProfile, 0, mPept.lowerLCpeakProfile.Count - 1, 0)

                    If mStr.Length > 0 Then
                        ALLEZAPutility.FENRENORInputOutput.pushToFile("C:\_LCpeakDump_" & mPept.AASequence & "_" & mPept.charge & "_" & mPept.rawFileID & ".txt", mStr)
                    End If

                    ' Returns the chosen candidate's time centroid, its window start/end indices,
                    ' and the time, intensity and index of its maximum.
                    Call findBestLCpeak(lResultX, lCentroidMScycleLowerBound, lCentroidMScycleUpperBound, lResultMaxX, lResultMaxY, lResultMaxIndex)

                    Trace.Assert(mPept.MSMSretentionTimeMinutes > 0.0, "FENRENOR ASSERT: mPept.MSMSretentionTimeMinutes > 0.0")

                    ' MSMS retention time is in minutes, so it is scaled by 60 to compare with the
                    ' profile's seconds; e.g. 25 min gives 1500 s.
                    lTimeDifference = lResultX - mPept.MSMSretentionTimeMinutes * 60 'seconds
                    lTimeDifferenceAbsolute = Math.Abs(lTimeDifference)

                End If

                ' With fewer than two points these outputs keep their default zero, because the
                ' peak search was skipped.
                mPept.LCpeakDetectionTimeCentroidSeconds = lResultX
                mPept.LCMaxTimeSeconds = lResultMaxX
                mPept.LCMaxIntensity = lResultMaxY

                Dim lMaxIntensityNeutralMass As Double

                ' With no points there is no maximum to read, so a fixed neutral mass is stored
                ' instead of indexing an empty list.
                If lNumberOfLCpoints = 0 Then
                    lMaxIntensityNeutralMass = 17.7
                Else
                    ' With exactly one point lResultMaxIndex is still 0, so that single point
                    ' supplies the mass.
                    Dim lTempSig As signalStructure = mPept.lowerLCpeakProfile.Item(lResultMaxIndex)
                    lMaxIntensityNeutralMass = lTempSig.tagValue
                End If

                mPept.neutralMScentroidForLCMax = lMaxIntensityNeutralMass
                ' With no LC point there is no peak whose cycles could be read.
                If lNumberOfLCpoints > 0 Then
                    Dim lTempSignal As signalStructure

                    'Need the index for the cycle for the lower end of the LC pepak centroid.
                    lTempSignal = mPept.lowerLCpeakProfile.Item(lCentroidMScycleLowerBound)
                    Dim lCycLowerPeakLimit As Integer = lTempSignal.tagValue2

                    'Need the index for the cycle for the higher end of the LC pepak centroid.
                    lTempSignal = mPept.lowerLCpeakProfile.Item(lCentroidMScycleUpperBound)
                    Dim lCycUpperPeakLimit As Integer = lTempSignal.tagValue2

                    ' Converts the chosen window's list indices into spectrum numbers; for a
                    ' one-point profile both bounds are index 0 and come from that point.
                    mLCwindowStartCycle = lCycLowerPeakLimit
                    mLCwindowEndCycle = lCycUpperPeakLimit

                    'Take the value for the cycle from the LC profile, as we want to remember
                    'the scan that has the max intensity.
                    lTempSignal = mPept.lowerLCpeakProfile.Item(lResultMaxIndex)
                    Dim lCycleWithLCMaxInt As Integer = lTempSignal.tagValue2

                    mPept.LCMaxCycle = lCycleWithLCMaxInt
                End If

            End If


            Return lJobNotFinished
        End Function

        ''' <summary>
        ''' Recursive split search. It finds one peak in the index range [anStartIndex, anEndIndex]
        ''' and records it as a candidate. It then searches the ranges left and right of that peak's
        ''' window. Example: range 0..9 with a window 3..5 leads to searches of 0..2 and 6..9.
        ''' </summary>
        Private Sub findTheLCPeaks(ByRef anInSignal As ArrayList, ByVal anStartIndex As Integer, ByVal anEndIndex As Integer, ByVal aSearchLevel As Integer)
            'NB: anEndIndex is inclusive, so the number of points covered is anEndIndex-anStartIndex+1.

            Dim lLength As Integer = anEndIndex - anStartIndex + 1

            ' Ranges of one point, and empty ranges where the end is below the start, stop the
            ' recursion.
            If lLength <= 1 Then
                'Just need most basic bits and this will recurse no more.
            Else
                'More than one point, so are a valid target for finding a peak.
                Dim lRawSignal As signalStructure
                Dim lSignalBackground As Double
                Dim lBackgroundLength As Integer
                Dim lBackgroundLengthAverage As Double


                Dim lPeakProfileFlag As Boolean

                lPeakProfileFlag = False
                ' Dumping needs three things: the profile maximum above 210000, level 0 only, and
                ' a peptide mass error above 7.5 ppm in size.
                If mLCProfileProperties.maxSignal.Ysig > 210000 Then
                    lPeakProfileFlag = True
                End If

                If aSearchLevel > 0 Then
                    lPeakProfileFlag = False
                Else
                    ' Parts per million relative to the calculated mass; e.g. 1500.015 vs 1500.000
                    ' gives 10 ppm, which exceeds 7.5 and leaves the flag set.
                    Dim lDeltaMass As Double = mPept.calibratedMeasuredMass - mPept.MascotCalculatedMW
                    Dim lDeltaMassRelative As Double = 1000000.0 * lDeltaMass / mPept.MascotCalculatedMW
                    If Math.Abs(lDeltaMassRelative) <= 7.5 Then
                        lPeakProfileFlag = False
                    End If

                End If

                If lPeakProfileFlag Then
                    'Dump all the data into a file.
                    Dim lLengthX As Integer = anInSignal.Count
                    Dim lDumpString As String
                    lDumpString = "LC profile (lower) dump " & mDumpFileCounter & "." & vbCrLf & lLengthX & " points" & vbCrLf
                    lDumpString &= "Level: " & vbTab & CStr(aSearchLevel)
                    lDumpString &= vbCrLf & "Sequence: " & vbTab & mPept.AASequence
                    lDumpString &= vbCrLf & "Calibrated measured MCR: " & vbTab & mPept.calibratedMeasuredMZ
                    lDumpString &= vbCrLf & "Charge: " & vbTab & mPept.charge

                    lDumpString &= vbCrLf & vbCrLf
                    lDumpString &= "Index" & vbTab & "Cycle" & vbTab & "LC time [secs]" & vbTab & "LC signal" & vbTab & "Calibrated neutral MS centroid mass" & vbTab & vbCrLf
                    Dim lPointCounter As Integer = 0

                    For Each lSigObj As Object In anInSignal

                        lRawSignal = lSigObj

                        ' Only points inside the current range are written, although the header
                        ' reports the length of the whole profile.
                        If lPointCounter >= anStartIndex AndAlso lPointCounter <= anEndIndex Then
                            lDumpString &= lPointCounter & vbTab & lRawSignal.tagValue2 & vbTab & lRawSignal.Xsig & vbTab & lRawSignal.Ysig & vbTab & lRawSignal.tagValue & vbTab & vbCrLf
                        End If

                        lPointCounter += 1

                    Next

                    lDumpString &= "END_OF_DUMP" & vbCrLf & "============================================" & vbCrLf
                    mStr &= lDumpString
                    mDumpFileCounter += 1
                End If


                Dim lPeakXcentroid As Double
                Dim lPeakWindowStart As Integer
                Dim lPeakWindowEnd As Integer
                Dim lStartOfLoweredPeakPosition As Integer

                Dim lMaxX As Double
                Dim lMaxY As Double
                Dim lMaxIndex As Integer

                ' Locates the peak within the inclusive range. It returns the time centroid, the
                ' window indices, the maximum point and its index, and the background level used
                ' for the ratio below.
                signalModule.signal.findSignalPeak(anInSignal, anStartIndex, anEndIndex, lPeakXcentroid, lBackgroundLengthAverage, lBackgroundLength, lStartOfLoweredPeakPosition, lPeakWindowStart, lPeakWindowEnd, lMaxX, lMaxY, lMaxIndex, lSignalBackground)

                Dim lCurrentLCpeakProperties As LCPeakInfoStructure

                Dim lNeutralMass As Double
                Dim lRelError As Double
                Dim lAbsRelError As Double

                ' The mass error is taken at the peak's maximum point, using the calibrated
                ' neutral mass stored in tagValue.
                lRawSignal = CType(anInSignal.Item(lMaxIndex), signalStructure)
                lNeutralMass = lRawSignal.tagValue
                lRelError = 1000000.0 * (lNeutralMass - mPept.MascotCalculatedMW) / mPept.MascotCalculatedMW

                lAbsRelError = Math.Abs(lRelError)

                Dim lDenominator As Double
                Dim lSignalToBackgroundRatio As Double
                lDenominator = lSignalBackground
                ' A floor of 1.0 keeps the ratio finite for zero or tiny backgrounds; a background
                ' of 0.2 gives a ratio equal to the maximum intensity.
                If lDenominator < 1.0 Then
                    lDenominator = 1.0
                End If
                lSignalToBackgroundRatio = lMaxY / lDenominator

                lCurrentLCpeakProperties.maxIntensity = lMaxY
                lCurrentLCpeakProperties.calibratedNeutralMass = lNeutralMass
                lCurrentLCpeakProperties.absRelError_PPM = lAbsRelError

                lCurrentLCpeakProperties.peakToBackgroundRatio = lSignalToBackgroundRatio

                lCurrentLCpeakProperties.LCpeakTimeCentroid = lPeakXcentroid
                lCurrentLCpeakProperties.LCpeakWindowStart = lPeakWindowStart
                lCurrentLCpeakProperties.LCpeakWindowEnd = lPeakWindowEnd

                lCurrentLCpeakProperties.LCMaxTime = lMaxX
                lCurrentLCpeakProperties.LCMaxIndex = lMaxIndex

                ' Every range of two or more points contributes one candidate, whatever its
                ' quality; findBestLCpeak filters later.
                mLCPeakCandidates.Add(lCurrentLCpeakProperties)

                Dim lStartIndexY As Integer
                Dim lEndIndexY As Integer

                lStartIndexY = anStartIndex
                ' The left range ends just before the peak window, so the recorded peak's points
                ' are not searched again.
                lEndIndexY = lPeakWindowStart - 1
                findTheLCPeaks(anInSignal, lStartIndexY, lEndIndexY, aSearchLevel + 1)

                Dim lStartIndexW As Integer
                Dim lEndIndexW As Integer

                lStartIndexW = lPeakWindowEnd + 1
                lEndIndexW = anEndIndex
                findTheLCPeaks(anInSignal, lStartIndexW, lEndIndexW, aSearchLevel + 1)

            End If
        End Sub

        ''' <summary>
        ''' Picks one candidate from mLCPeakCandidates by mass error, peak-to-background ratio and
        ''' intensity relative to the strongest candidate, and returns its fields through the ByRef
        ''' outputs.
        ''' </summary>
        Private Sub findBestLCpeak(ByRef anOutSignalPeakXCentroid As Double, ByRef anOutSignalPeakWindowStart As Integer, ByRef anOutSignalPeakWindowEnd As Integer, ByRef anOutSignalMaxX As Double, ByRef anOutSignalMaxY As Double, ByRef anOutSignalMaxIndex As Integer)

            ' SortByRelError puts candidates in descending absolute ppm error. With the strict
            ' less-than test below, each candidate with a distinct error then becomes the new
            ' running minimum. As a result the last good candidate seen is the lowest-error good
            ' one.
            mLCPeakCandidates.Sort(New SortByRelError)

            Dim lNumberOfCandidates As Integer = mLCPeakCandidates.Count

            Trace.Assert(lNumberOfCandidates > 0, "FENRENOR ASSERT. No LC peaks!.")

            Dim lCurrLCpeakInfo As LCPeakInfoStructure
            ' The largest maxIntensity among all candidates, used as the denominator of each
            ' candidate's intensity fraction.
            Dim lMaxIntensityFound As Double = -1000000000.0
            Dim lCurrIntensity As Double
            For Each lCurrLCpeakInfo In mLCPeakCandidates
                lCurrIntensity = lCurrLCpeakInfo.maxIntensity
                If lCurrIntensity > lMaxIntensityFound Then
                    lMaxIntensityFound = lCurrIntensity
                End If
            Next

            Dim lMinRelError As Double
            Dim lGoodPeakWasDetected As Boolean

            Dim lBestPeakCounter As Integer
            Dim lBestPeakCounterNoIntensityCheck As Integer

            Dim lCurrPeakCounter As Integer
            Dim lCurrRelError As Double
            Dim lCurrIntensityFraction As Double

            lGoodPeakWasDetected = False

            '20060222. New code begin.
            lMinRelError = 1000000000.0

            lBestPeakCounter = 0
            lBestPeakCounterNoIntensityCheck = 0

            lCurrPeakCounter = 0
            For Each lCurrLCpeakInfo In mLCPeakCandidates
                lCurrRelError = lCurrLCpeakInfo.absRelError_PPM
                lCurrIntensityFraction = lCurrLCpeakInfo.maxIntensity / lMaxIntensityFound

                ' Example in sorted order: errors 8, 5 and 3 ppm; ratios 5, 4 and 2; fractions
                ' 1.0, 0.5 and 0.9. The 8 and 5 ppm peaks pass both tests, and 3 ppm fails the
                ' ratio, so the 5 ppm peak is chosen. Equal errors keep only the first one seen.
                If lCurrRelError < lMinRelError Then
                    'A possible candidate.
                    lMinRelError = lCurrRelError
                    lBestPeakCounterNoIntensityCheck = lCurrPeakCounter

                    'Is the peak good enough to consider?
                    If lCurrLCpeakInfo.peakToBackgroundRatio > 3.0 Then
                        If lCurrIntensityFraction > 0.2 Then
                            lGoodPeakWasDetected = True
                            lBestPeakCounter = lCurrPeakCounter
                        End If
                    End If
                End If

                lCurrPeakCounter += 1
            Next

            ' If no candidate passed both quality tests, the lowest-error candidate is used
            ' regardless of ratio and intensity.
            If lGoodPeakWasDetected = False Then

                lBestPeakCounter = lBestPeakCounterNoIntensityCheck

            End If

            Dim lBestLCpeakInfo As LCPeakInfoStructure

            lBestLCpeakInfo = CType(mLCPeakCandidates.Item(lBestPeakCounter), LCPeakInfoStructure)

            anOutSignalPeakXCentroid = lBestLCpeakInfo.LCpeakTimeCentroid
            anOutSignalPeakWindowStart = lBestLCpeakInfo.LCpeakWindowStart
            anOutSignalPeakWindowEnd = lBestLCpeakInfo.LCpeakWindowEnd

            anOutSignalMaxX = lBestLCpeakInfo.LCMaxTime
            anOutSignalMaxY = lBestLCpeakInfo.maxIntensity
            anOutSignalMaxIndex = lBestLCpeakInfo.LCMaxIndex

        End Sub

        ''' <summary>
        ''' Returns the values stored by the finished doChunkLCPeakFind; the window cycles keep
        ''' earlier values if the last profile had no points.
        ''' </summary>
        Public Sub GetLCprofileResult(ByRef anOutPept As MolecularSharedStructures.PeptideHitStructure, ByRef aLCwindowStartCycle As Integer, ByRef aLCwindowEndCycle As Integer)
            anOutPept = mPept
            aLCwindowStartCycle = mLCwindowStartCycle
            aLCwindowEndCycle = mLCwindowEndCycle
        End Sub

        ''' <summary>
        ''' Reads the peptide's three uncalibrated target m/z values and maps each through anA + aB
        ''' * x.
        ''' </summary>
        Public Shared Sub GetLowerAndHigherMZ(ByRef aInProt As MolecularSharedStructures.ProteinHitStructure, ByVal aPepIndex As Integer, ByVal anA As Double, ByVal aB As Double, ByRef aLowerMZ As Double, ByRef aHigherMZ As Double, ByRef aEvenHigherMZ As Double)
            Dim lPept As MolecularSharedStructures.PeptideHitStructure = aInProt.pepts.Item(aPepIndex)

            aLowerMZ = lPept.lowerMZuncalib
            aHigherMZ = lPept.higherMZuncalib
            aEvenHigherMZ = lPept.evenHigherMZuncalib
            Trace.Assert(aHigherMZ > 40.0, "FENRENOR ASSERT: aHigherMZ>40.0. Value: " & aHigherMZ)

            ' The even-higher value may be the large negative value set by coreLowerAndHigherMZ;
            ' with a positive aB it stays negative, which CalcParametersForCurrentMS tests.
            aLowerMZ = anA + aB * aLowerMZ
            aHigherMZ = anA + aB * aHigherMZ
            aEvenHigherMZ = anA + aB * aEvenHigherMZ
        End Sub


        ''' <summary>
        ''' Sums the background-corrected intensity of the raw points within aMZ ± aDeltaMass in the
        ''' current spectrum. It also returns the intensity-weighted m/z of the points above half
        ''' maximum, the maximum signal and a trapezoidal area.
        ''' </summary>
        Private Shared Sub GetIntegratedPeakIntensityAtMass(ByVal aRawFileRef As Integer, ByVal aMZ As Double, ByVal aDeltaMass As Double, ByRef anInRawDataFileHandling As rawDataFileHandling, ByVal aFixBackground As Double, ByRef anOutIntensity As Double, ByRef anOutMass As Double, ByRef anOutMaxSignal As Double, ByRef anOutPeakArea As Double, ByRef anOutAnyResult As Boolean)
            'NB. Background signal is subtracted before integrating the peak area.
            Trace.Assert(aRawFileRef > 0, "FENRENOR ASSERT. Bad raw file ID, " & aRawFileRef & ".")
            Trace.Assert(aMZ > 10.0, "FENRENOR ASSERT. aMZ > 10.0. In GetIntegratedPeakIntensityAtMass().")

            Dim lMinmass As Double = aMZ - aDeltaMass
            Dim lMaxMass As Double = aMZ + aDeltaMass
            Dim lListOfUsedPoints As ArrayList
            lListOfUsedPoints = New ArrayList
            Dim lDataPointsInfo As dataPointsInfoStructure
            ' Fills lListOfUsedPoints with the points in the m/z window and reports their maximum
            ' in lDataPointsInfo.maxY.
            anInRawDataFileHandling.DataPoints(lMinmass, lMaxMass, aRawFileRef, lListOfUsedPoints, lDataPointsInfo)

            Dim lNumberOfMSpointsInSummedMS As Integer = lListOfUsedPoints.Count

            ' A window with no points gives no result. The sums stay zero, and the returned mass
            ' falls back to aMZ.
            anOutAnyResult = lNumberOfMSpointsInSummedMS > 0

            Trace.Assert(lDataPointsInfo.maxY >= 0.0, "FENRENOR ASSERT. dataPointsInfo.maxY >= 0.0. Value is " & lDataPointsInfo.maxY & ". In GetIntegratedPeakIntensityAtMass().")
            Dim lMaxSignal As Double = lDataPointsInfo.maxY

            Dim lCurrXsig As Double
            Dim lCurrYsig As Double

            Dim lIntegratedResult As Double = 0.0

            Dim lBackground As Double
            lBackground = aFixBackground

            Dim lIntegrationSignal As Double = 0.0

            Dim lIntegratedCentroidPosIntensity As Double = 0.0
            Dim lCurrCentroidPos As Double = 0.0


            Dim lOldXsig As Double
            Dim lOldYsigCorrected As Double

            Dim lCurrYsigCorrected As Double
            Dim lCurrYsig_x_tWeight As Double

            Dim lFirstLoopIteration As Boolean = True
            Dim lCurrPartOfArea As Double
            Dim lNumberOfPointsForIntegration As Integer
            Dim lMSCount As Integer

            ' Example trace with points (500.00, 100), (500.01, 300) and (500.02, 200), background
            ' 50 and maximum 300. Corrected values 50, 250 and 150 give an intensity of 450.
            ' Weights 0, 150 and 50 give a centroid of 500.0125. The area is 1.5 + 2.0 = 3.5.
            lNumberOfPointsForIntegration = lNumberOfMSpointsInSummedMS - 1

            For lMSCount = 0 To lNumberOfPointsForIntegration
                Dim lCurrRawSignal As signalStructure = CType(lListOfUsedPoints.Item(lMSCount), signalStructure)

                lCurrXsig = lCurrRawSignal.Xsig
                lCurrYsig = lCurrRawSignal.Ysig

                ' Points below the background contribute zero instead of a negative amount.
                lCurrYsigCorrected = Math.Max(lCurrYsig - lBackground, 0.0)
                lIntegrationSignal += lCurrYsigCorrected


                ' Only points above half the window maximum weight the centroid, so low shoulder
                ' points do not pull it away from the apex.
                lCurrYsig_x_tWeight = Math.Max(lCurrYsig - 0.5 * lMaxSignal, 0.0)
                lIntegratedCentroidPosIntensity += lCurrYsig_x_tWeight

                lCurrCentroidPos += lCurrYsig_x_tWeight * lCurrXsig

                If lFirstLoopIteration Then
                    lFirstLoopIteration = False
                Else
                    ' The trapezoid needs a previous point, so the first point only seeds lOldXsig
                    ' and lOldYsigCorrected.
                    lCurrPartOfArea = 0.5 * (lCurrXsig - lOldXsig) * (lOldYsigCorrected + lCurrYsigCorrected)
                    lIntegratedResult += lCurrPartOfArea
                End If


                lOldXsig = lCurrXsig
                lOldYsigCorrected = lCurrYsigCorrected

            Next

            anOutMaxSignal = lMaxSignal
            anOutIntensity = lIntegrationSignal

            If lIntegratedCentroidPosIntensity > 0.0 Then
                anOutMass = lCurrCentroidPos / lIntegratedCentroidPosIntensity
            Else
                anOutMass = aMZ
            End If

            anOutPeakArea = lIntegratedResult

        End Sub

        ''' <summary>
        ''' Maps the number of label modifications (0, 1 or 2) to the number of isotopes used; other
        ''' counts trigger the assertion and leave the default enum value.
        ''' </summary>
        Public Shared Function doQuantModeClassification(ByRef aInQuantitationMode As quantitationModeStructure) As QuantModeClassificationStruct

            Dim lNumberOfIsotopesUsed As isotopesUsedForQuantEnum

            Select Case aInQuantitationMode.numberOfMods
                Case 0 'Integer.
                    lNumberOfIsotopesUsed = isotopesUsedForQuantEnum.eNoIsotopeForQuant
                Case 1
                    lNumberOfIsotopesUsed = isotopesUsedForQuantEnum.eSingleIsotopeForQuant
                Case 2
                    lNumberOfIsotopesUsed = isotopesUsedForQuantEnum.eTwoIsotopesForQuant
                Case Else
                    Trace.Assert(False, "Select Case never fall-through")
            End Select

            Dim lClass As QuantModeClassificationStruct

            lClass.isotopesUsedForQuant = lNumberOfIsotopesUsed

            Return lClass
        End Function

        ''' <summary>
        ''' True when two modifications are used, which is the case that fills all three channels
        ''' (lower, higher, even higher).
        ''' </summary>
        Public Shared Function isTripleQuant(ByRef aInQuantitationMode As quantitationModeStructure) As Boolean
            Return (doQuantModeClassification(aInQuantitationMode).isotopesUsedForQuant = isotopesUsedForQuantEnum.eTwoIsotopesForQuant)
        End Function


        ''' <summary>
        ''' Integrates the three target m/z windows in the loaded spectrum, combines their validity
        ''' according to the quantitation mode, and converts each centroid to a neutral mass.
        ''' </summary>
        Public Shared Sub CalcParametersForCurrentMS(ByVal aRawFileRef As Integer, ByRef aInProt As MolecularSharedStructures.ProteinHitStructure, ByVal aPepIndex As Integer, ByVal anA As Double, ByVal aB As Double, ByVal aDeltaMass As Double, ByRef anInRawDataFileHandling As rawDataFileHandling, ByVal aFixBackground As Double, ByVal aQuantModeClassification As QuantModeClassificationStruct, ByRef aLowerQuantResult As quantResultStructure, ByRef aHigherQuantResult As quantResultStructure, ByRef anEvenHigherQuantResult As quantResultStructure, ByRef aValidResult As Boolean)
            Dim lLowerMZ As Double
            Dim lHigherMZ As Double
            Dim lEvenHigherMZ As Double

            GetLowerAndHigherMZ(aInProt, aPepIndex, anA, aB, lLowerMZ, lHigherMZ, lEvenHigherMZ)

            GetIntegratedPeakIntensityAtMass(aRawFileRef, lLowerMZ, aDeltaMass, anInRawDataFileHandling, aFixBackground, aLowerQuantResult.intensity, aLowerQuantResult.centroidMZ, aLowerQuantResult.maxSignal, aLowerQuantResult.peakArea, aLowerQuantResult.validResult)
            GetIntegratedPeakIntensityAtMass(aRawFileRef, lHigherMZ, aDeltaMass, anInRawDataFileHandling, aFixBackground, aHigherQuantResult.intensity, aHigherQuantResult.centroidMZ, aHigherQuantResult.maxSignal, aHigherQuantResult.peakArea, aHigherQuantResult.validResult)

            ' A negative even-higher m/z means there is no third channel, so the higher m/z is
            ' integrated again; this keeps the call above the m/z assertion and gives a positive
            ' centroid.
            Dim lEvenHigherMZcopy As Double = lEvenHigherMZ
            If lEvenHigherMZcopy < 0.0 Then
                lEvenHigherMZcopy = lHigherMZ
            End If

            GetIntegratedPeakIntensityAtMass(aRawFileRef, lEvenHigherMZcopy, aDeltaMass, anInRawDataFileHandling, aFixBackground, anEvenHigherQuantResult.intensity, anEvenHigherQuantResult.centroidMZ, anEvenHigherQuantResult.maxSignal, anEvenHigherQuantResult.peakArea, anEvenHigherQuantResult.validResult)

            ' Only the channels the mode uses decide validity; e.g. with one isotope the
            ' even-higher result is ignored.
            Select Case aQuantModeClassification.isotopesUsedForQuant
                Case isotopesUsedForQuantEnum.eNoIsotopeForQuant 'Integer.

                    aValidResult = aLowerQuantResult.validResult
                Case isotopesUsedForQuantEnum.eSingleIsotopeForQuant
                    aValidResult = aLowerQuantResult.validResult And aHigherQuantResult.validResult
                Case isotopesUsedForQuantEnum.eTwoIsotopesForQuant
                    aValidResult = aLowerQuantResult.validResult And aHigherQuantResult.validResult And anEvenHigherQuantResult.validResult
                Case Else
                    Trace.Assert(False, "Select Case never fall-through")
            End Select


            Dim lPept As MolecularSharedStructures.PeptideHitStructure = aInProt.pepts.Item(aPepIndex)

            ' Peptides with an MSMS retention time under 10 seconds (about 0.167 min) are always
            ' marked invalid.
            If lPept.MSMSretentionTimeMinutes * 60.0 < 10.0 Then
                aValidResult = False
            End If

            Dim lMProton As Double = lPept.charge * PROTON_MASS

            Trace.Assert(aLowerQuantResult.centroidMZ > 0.0, "FENRENOR ASSERT. aLowerQuantResult.centroidMZ > 0.0. Value: " & aLowerQuantResult.centroidMZ)
            Trace.Assert(aHigherQuantResult.centroidMZ > 0.0, "FENRENOR ASSERT. aHigherQuantResult.centroidMZ > 0.0. Value: " & aHigherQuantResult.centroidMZ)
            Trace.Assert(anEvenHigherQuantResult.centroidMZ > 0.0, "FENRENOR ASSERT. anEvenHigherQuantResult.centroidMZ > 0.0. Value: " & anEvenHigherQuantResult.centroidMZ)

            ' Neutral mass = charge * (anA + aB * centroid) - charge * PROTON_MASS; e.g. with anA
            ' 0, aB 1, charge 2 and centroid 500.5, that is 1001.0 - 2 * PROTON_MASS.
            aLowerQuantResult.calibratedNeutralMass = lPept.charge * (anA + aB * aLowerQuantResult.centroidMZ) - lMProton
            aHigherQuantResult.calibratedNeutralMass = lPept.charge * (anA + aB * aHigherQuantResult.centroidMZ) - lMProton

            anEvenHigherQuantResult.calibratedNeutralMass = lPept.charge * (anA + aB * anEvenHigherQuantResult.centroidMZ) - lMProton

        End Sub

        ''' <summary>
        ''' Places the measured m/z into one of the label channels and derives the others from
        ''' per-charge offsets. A negative aMZ_Diff2 selects the two-channel layout. In the
        ''' three-channel layout, the sign of aModCount picks which channel the measured peak
        ''' belongs to.
        ''' </summary>
        Public Shared Sub coreLowerAndHigherMZ(ByVal aMeasuredMZ As Double, ByVal aModCount As Integer, ByVal aMZ_Diff1 As Double, ByVal aMZ_Diff2 As Double, ByRef aLowerMZ As Double, ByRef aHigherMZ As Double, ByRef aEvenHigherMZ As Double, ByRef aDifferentMods As Integer)

            ' Large negative value meaning there is no even-higher channel; overwritten only in
            ' the three-channel branch.
            aEvenHigherMZ = -1.0E+29

            ' Example with measured 600 and aMZ_Diff1 2. With aModCount 0 the channels are 600 and
            ' 602. With a positive count they are 598 and 600, and aDifferentMods is incremented.
            If aMZ_Diff2 < 0.0 Then
                'Single offset from the original peak.
                If aModCount = 0 Then
                    'No modifications at all.
                    aLowerMZ = aMeasuredMZ
                    aHigherMZ = aMeasuredMZ + aMZ_Diff1
                Else
                    'Generally labelled with 1>0 number of modifications.
                    aLowerMZ = aMeasuredMZ - aMZ_Diff1
                    aHigherMZ = aMeasuredMZ
                    aDifferentMods += 1
                End If
            Else
                'a "double" or "double offset" from the original peak.
                Dim lMZ_Diff3 As Double
                ' Offset between the second and third channels; e.g. aMZ_Diff1 2 and aMZ_Diff2 4
                ' give 2.
                lMZ_Diff3 = aMZ_Diff2 - aMZ_Diff1
                ' With measured 600, aMZ_Diff1 2 and aMZ_Diff2 4, a negative count gives 596, 598
                ' and 600. A zero count gives 600, 602 and 604. A positive count gives 598, 600
                ' and 602.
                If aModCount < 0 Then
                    aLowerMZ = aMeasuredMZ - aMZ_Diff2
                    aHigherMZ = aMeasuredMZ - lMZ_Diff3
                    aEvenHigherMZ = aMeasuredMZ
                Else
                    If aModCount = 0 Then
                        'No modifications at all.
                        aLowerMZ = aMeasuredMZ
                        aHigherMZ = aMeasuredMZ + aMZ_Diff1
                        aEvenHigherMZ = aMeasuredMZ + aMZ_Diff2
                    Else
                        'Generally labelled with 1>0 number of modifications.
                        aLowerMZ = aMeasuredMZ - aMZ_Diff1
                        aHigherMZ = aMeasuredMZ
                        aEvenHigherMZ = aMeasuredMZ + lMZ_Diff3
                        aDifferentMods += 1
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the residue filter and mass offsets from the selected quantitation modifications.
        ''' Later steps use diff2fromBase staying at -1 to mean that there is no third channel.
        ''' </summary>
        Public Shared Sub derivedValuesFromQuantitationMode(ByRef aInQuantitationMode As quantitationModeStructure, ByRef aQuantitationModes As QuantitationModes, ByRef aQuantValues As quantValuesStructure)
            Trace.Assert(True, "FENRENOR ASSERT. 6 C12-C13 differences not close to 6 Da! ", "")
            Trace.Assert(True, "FENRENOR ASSERT. Bad value for 4 hydrogen-deuterium differences (about 4 Da expected):" & FOUR_DEUTERIUM_HYDROGEN_DIFF.ToString & "Da.", "")

            Dim lAAfilter As String

            aQuantValues.AAfilter = "<bad>"
            aQuantValues.diff1fromBase = -1.0
            aQuantValues.diff2fromBase = -1.0

            ' A mod count of 0 gives an empty filter and zero offset. A count of 1 takes the
            ' offset from the first modification only. A count of 2 uses both offsets but only the
            ' first modification's residue.
            Select Case aInQuantitationMode.numberOfMods
                Case 0 'Integer.

                    aQuantValues.AAfilter = ""
                    aQuantValues.diff1fromBase = 0.0
                Case 1

                    Dim lFirstModIndex As Integer = aInQuantitationMode.firstModID
                    Dim lFirstQuantModification As quantModificationStructure = aQuantitationModes.getQuantModification(lFirstModIndex)
                    lAAfilter = lFirstQuantModification.AA

                    ' In the one-modification mode, a positive secondModID adds that
                    ' modification's residue to the filter, but not its mass offset.
                    Dim lSecondModIndex As Integer = aInQuantitationMode.secondModID
                    If lSecondModIndex > 0 Then
                        Dim lSecondQuantModification As quantModificationStructure = aQuantitationModes.getQuantModification(lSecondModIndex)
                        lAAfilter &= lSecondQuantModification.AA
                    End If

                    aQuantValues.AAfilter = lAAfilter
                    aQuantValues.diff1fromBase = lFirstQuantModification.massDiffFromBase

                Case 2
                    Dim lFirstModIndex As Integer = aInQuantitationMode.firstModID
                    Dim lFirstQuantModification As quantModificationStructure = aQuantitationModes.getQuantModification(lFirstModIndex)
                    Dim lSecondModIndex As Integer = aInQuantitationMode.secondModID
                    Dim lSecondQuantModification As quantModificationStructure = aQuantitationModes.getQuantModification(lSecondModIndex)

                    aQuantValues.AAfilter = lFirstQuantModification.AA
                    aQuantValues.diff1fromBase = lFirstQuantModification.massDiffFromBase
                    aQuantValues.diff2fromBase = lSecondQuantModification.massDiffFromBase
                Case Else
                    Trace.Assert(False, "FENRENOR ASSERT. Select Case never fall-through")
            End Select

            Trace.Assert(aQuantValues.AAfilter <> "<bad>", "FENRENOR ASSERT. aQuantValues.AAfilter <> <bad>")
            Trace.Assert(aQuantValues.diff1fromBase > -0.0001, "FENRENOR ASSERT. aQuantValues.diff1fromBase > -0.0001")
        End Sub

        ''' <summary>
        ''' Overwrites the peptide's sequence, masses, score and retention time with fixed values.
        ''' The m/z fields derived later are not reset.
        ''' </summary>
        Private Shared Sub invalidatePeptide(ByRef anInOutPept As MolecularSharedStructures.PeptideHitStructure)
            anInOutPept.AASequence = "ZZZZZZ"
            anInOutPept.calibratedMeasuredMass = 10.0
            anInOutPept.calculatedMassNoMods = 11.0
            anInOutPept.calibratedMeasuredMZ = 12.0
            anInOutPept.MascotCalculatedMW = 13.0
            anInOutPept.MascotScore = 14
            anInOutPept.measuredMW = 15.0
            anInOutPept.measuredMZ = 16.0
            anInOutPept.MSMSretentionTimeMinutes = 0.17
        End Sub
        ''' <summary>
        ''' Returns the count from the first entry with the given modification ID, or 0 when no
        ''' entry matches.
        ''' </summary>
        Private Shared Function findCountForModification(ByRef aInPepModList As ArrayList, ByVal aQuantModificationID As Integer) As Integer
            Dim lCurrQuantModCount As MolecularSharedStructures.quantModCount
            Dim lCount As Integer = 0
            For Each lCurrQuantModCount In aInPepModList
                If lCurrQuantModCount.quantModificationID = aQuantModificationID Then
                    lCount = lCurrQuantModCount.count
                    Exit For
                End If
            Next
            Trace.Assert(lCount >= 0, "FENRENOR ASSERT. Negative return value in findCountForModification.")
            Return lCount
        End Function

        ''' <summary>
        ''' Counts how many of the peptide's residues match the filter and works out the label state
        ''' from the peptide's modification hits. It then stores the three uncalibrated target m/z
        ''' values, updates the tallies, and may invalidate the peptide. The same peptide is also
        ''' returned.
        ''' </summary>
        Public Shared Function preparePeptideForQuantitation(ByRef anInOutPept As MolecularSharedStructures.PeptideHitStructure, ByRef anInQuantValues As quantValuesStructure, ByRef anInQuantModeStruct As quantitationModeStructure, ByRef anInQuantitationModes As QuantitationModes, ByRef anInOutMultModCounter As multModCounterStructure) As MolecularSharedStructures.PeptideHitStructure
            Dim charLabel As String
            Dim lLength As Integer
            Dim ipos As Integer

            Dim lCountTable As New Hashtable
            Dim lCurrCount As Integer
            Dim lCurrKey As String

            ' Builds a residue-to-count table keyed by one-character strings; e.g. "AKRK" gives
            ' A=1, K=2, R=1.
            lLength = anInOutPept.AASequence.Length - 1
            For ipos = 0 To lLength
                charLabel = anInOutPept.AASequence.Chars(ipos)
                If lCountTable.Contains(charLabel) Then
                    'Code is not necessary, but nice for the cases >=2.
                    lCurrCount = lCountTable.Item(charLabel)
                    lCountTable.Item(charLabel) = lCurrCount + 1
                Else
                    lCountTable.Add(charLabel, 1)
                End If
            Next

            Dim lNumberOfRelevantPeptideAAs As Integer
            lNumberOfRelevantPeptideAAs = 0

            Dim lLengthAAfilters As Integer = anInQuantValues.AAfilter.Length - 1
            For iposfilter As Integer = 0 To lLengthAAfilters
                lCurrKey = anInQuantValues.AAfilter.Chars(iposfilter)
                ' A filter residue absent from the peptide reads Nothing from the Hashtable, which
                ' converts to 0; a filter of "KR" on "AKRK" gives 3.
                lCurrCount = lCountTable.Item(lCurrKey)
                lNumberOfRelevantPeptideAAs += lCurrCount
            Next

            anInOutPept.AAsMatchingTheFilter = lNumberOfRelevantPeptideAAs

            Dim lModCount As Integer = 0
            Dim lAdjustMZuncalibFlag As Integer = 0
            Dim lPepModList As ArrayList
            lPepModList = anInOutPept.modHits

            If lPepModList Is Nothing Then

            Else

                ' With no modification list the count stays 0, which places the measured m/z in
                ' the lowest channel.
                Select Case anInQuantModeStruct.numberOfMods

                    Case 0 'Integer.
                    Case 1
                        'Add the modifications.
                        Dim lFirstModIndex As Integer = anInQuantModeStruct.firstModID
                        Dim lFirstQuantModification As quantModificationStructure = anInQuantitationModes.getQuantModification(lFirstModIndex)

                        lModCount = findCountForModification(lPepModList, lFirstModIndex)

                        Dim lSecondModIndex As Integer = anInQuantModeStruct.secondModID
                        If (anInQuantModeStruct.secondModID) > 0 Then
                            Dim lSecondModCount As Integer = findCountForModification(lPepModList, lSecondModIndex)

                            lModCount += lSecondModCount
                        End If

                        If lModCount > 0 Then
                            lAdjustMZuncalibFlag = 1
                        End If

                    Case 2
                        'Add the additional modifications.
                        Dim lSecondModIndex As Integer = anInQuantModeStruct.secondModID

                        ' In the two-modification mode, second-modification hits make the count
                        ' negative so coreLowerAndHigherMZ treats the measured peak as the highest
                        ' channel. First-modification hits then replace it with a positive count.
                        lModCount = findCountForModification(lPepModList, lSecondModIndex)
                        If lModCount > 0 Then
                            lAdjustMZuncalibFlag = 1
                            lModCount = -lModCount
                        End If

                        Dim lFirstModIndex As Integer = anInQuantModeStruct.firstModID
                        Dim lFirstModCount As Integer

                        lFirstModCount = findCountForModification(lPepModList, lFirstModIndex)

                        ' If both modifications are present, the peptide is invalidated before the
                        ' first-modification count is kept.
                        If lFirstModCount > 0 Then
                            If Not lModCount = 0 Then
                                invalidatePeptide(anInOutPept)
                            End If
                            lAdjustMZuncalibFlag = 1
                            lModCount = lFirstModCount
                        End If

                    Case Else
                        Trace.Assert(False, "FENRENOR ASSERT. Select Case never fall-through")
                End Select

            End If

            Dim lDiff1 As Double
            ' Offsets scale with the number of matching residues and divide by charge to convert
            ' mass to m/z; e.g. 4.0 Da at charge 2 with 3 residues gives 6.0. A diff2fromBase of
            ' -1 stays negative whenever residues match.
            lDiff1 = anInQuantValues.diff1fromBase / anInOutPept.charge * lNumberOfRelevantPeptideAAs
            Dim lDiff2 As Double
            lDiff2 = anInQuantValues.diff2fromBase / anInOutPept.charge * lNumberOfRelevantPeptideAAs

            Dim lLowerMZ As Double
            Dim lHigherMZ As Double
            Dim lEvenHigherMZ As Double
            Dim lDifferentMods As Integer
            coreLowerAndHigherMZ(anInOutPept.measuredMZ, lModCount, lDiff1, lDiff2, lLowerMZ, lHigherMZ, lEvenHigherMZ, lDifferentMods)

            anInOutPept.lowerMZuncalib = lLowerMZ
            anInOutPept.higherMZuncalib = lHigherMZ
            anInOutPept.evenHigherMZuncalib = lEvenHigherMZ


            ' The sign only chose the channel; the tallies use the magnitude.
            Dim lNonZeroModCount As Integer = Math.Abs(lModCount)

            anInOutMultModCounter.totalPeptides += 1
            If lNonZeroModCount > 0 Then

                anInOutMultModCounter.peptidesWithModificationForQuantMode += 1

                ' A peptide whose labelled-modification count differs from its number of matching
                ' residues is counted and invalidated; e.g. 3 matching residues but only 2
                ' labelled.
                Dim lTestsForNonMatchingAAs As Boolean = (lNonZeroModCount = lNumberOfRelevantPeptideAAs)
                Dim lWriteNearestIntFlag As Boolean = False
                If Not lTestsForNonMatchingAAs Then
                    If Not anInQuantModeStruct.numberOfMods = 0 Then
                        lWriteNearestIntFlag = True
                    End If
                End If

                If lWriteNearestIntFlag Then
                    anInOutMultModCounter.nonMatchingAAsToModificationCountFromMascot += 1
                    invalidatePeptide(anInOutPept)
                End If

            End If

            Return anInOutPept
        End Function


        ''' <summary>
        ''' Keeps the first point with the highest Ysig; an empty list leaves the descriptor
        ''' unchanged.
        ''' </summary>
        Private Shared Sub findLCProfileProperties(ByRef anInSignal As ArrayList, ByRef anOutLCProfileDescriptor As LCProfileDescriptorStructure)

            Dim lCurrMaxValue As Double = -1000000000.0 'Large and negative.

            Dim lCurrSignal As signalStructure

            For Each lCurrSignal In anInSignal
                If lCurrSignal.Ysig > lCurrMaxValue Then
                    lCurrMaxValue = lCurrSignal.Ysig
                    anOutLCProfileDescriptor.maxSignal = lCurrSignal
                End If
            Next

        End Sub


        ''' <summary>
        ''' Orders peak candidates by descending absRelError_PPM, returning 0 for equal errors.
        ''' </summary>
        Public Class SortByRelError
            Implements IComparer

            ' Compare: Implements IComparer.Compare()
            ' Sorts two pieces of data by comparing an attribute.

            Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim lPointA As LCPeakInfoStructure
                Dim lPointB As LCPeakInfoStructure
                Try
                    lPointA = CType(x, Global.massSpectrometryBase.FindLCpeaks.LCPeakInfoStructure)
                    lPointB = CType(y, Global.massSpectrometryBase.FindLCpeaks.LCPeakInfoStructure)
                Catch e As Exception
                    Throw e
                End Try

                Dim lResult As Integer
                lResult = 0
                ' Returning 1 when A has the smaller error places A after B, giving the descending
                ' order that findBestLCpeak relies on.
                If lPointA.absRelError_PPM < lPointB.absRelError_PPM Then
                    lResult = 1
                Else
                    If lPointA.absRelError_PPM > lPointB.absRelError_PPM Then
                        lResult = -1
                    End If
                End If

                Return lResult
            End Function

        End Class

    End Class
End Namespace
