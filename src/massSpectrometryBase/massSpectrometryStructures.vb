''' <summary>
''' The settings, raw-file, signal, quantitation and correlation structures of the
''' massSpectrometryBase classes.
''' </summary>
Namespace massSpectrometryBase

    ''' <summary>
    ''' Loaded by quantApplication.loadCorrSettings, edited in frmCorrelationSettings and handed
    ''' back through frmMainForm.setCorrSettings to quantApplication.newCorrelationSettings.
    ''' </summary>
    Public Structure correlationSettingsStructure
        Dim doNotInsertNewPeptides As Boolean
        Dim insertPeptidesInLCTimeRange As Boolean
        Dim startLCtimeForInsertion_Secs As Double
        Dim endLCtimeForInsertion_Secs As Double
        Dim leftLCwindowSecs As Double
        Dim rightLCwindowSecs As Double
    End Structure

    Public Structure miscSettingsStructure2
        Dim useAbsoluteMassWindowForXIC As Boolean
        Dim absoluteMassWindowForXIC As Double
        Dim MSpeakThresholdPercentageForXIC As Double
    End Structure

    ''' <summary>
    ''' The main window opens a single file with tag 1 and passes the same tag to DataPoints when it
    ''' reads that file's points.
    ''' </summary>
    Public Structure fileSpecStruct
        Dim tag As Integer
        Dim path As String
    End Structure

    Public Enum spectrumTypeEnum
        eIsMSspectrum
        eIsFragmentSpectrum
    End Enum

    Public Structure spectrumSpecificationStructure
        Dim experimentNumber As Integer
        Dim spectrumType As spectrumTypeEnum
    End Structure

    ''' <summary>
    ''' Both ends are inclusive: the Finnegan reader fills them with the first and last scan
    ''' numbers, and its searches report "none found" as endSpectrum + 1.
    ''' </summary>
    Public Structure spectrumRangeStructure
        Dim startSpectrum As Integer
        Dim endSpectrum As Integer
    End Structure

    Public Structure spectrumSpecStructure
        Dim spectrumNumber As Integer
        Dim retentionTime_secs As Double
    End Structure

    Public Structure spectrumInfoStructure
        Dim spectrumNumber As Integer
    End Structure

    Public Structure retentionTimeRangeStructure
        Dim startTime_secs As Double
        Dim endTime_secs As Double
    End Structure

    ''' <summary>
    ''' For returned points, minX and maxX are the first and last m/z, and minY and maxY the lowest
    ''' and highest intensity; all four are 0 when no point is returned. The main window zooms its
    ''' spectrum to minX through maxX.
    ''' </summary>
    Public Structure dataPointsInfoStructure
        Dim minX As Double
        Dim maxX As Double
        Dim minY As Double
        Dim maxY As Double
    End Structure

    Public Enum setEnum
        eIllegalSetDescription
        eEmptySet
        eExactlyOneItemInSet
        eSeveralItemsInSet
    End Enum

    Public Structure quantResultStructure
        Dim intensity As Double
        Dim centroidMZ As Double
        Dim maxSignal As Double
        Dim peakArea As Double
        Dim validResult As Boolean
        Dim calibratedNeutralMass As Double
    End Structure

    ''' <summary>
    ''' One point of a spectrum (m/z, intensity) or of an LC profile (time, intensity, with the
    ''' neutral mass in tagValue and the spectrum number in tagValue2).
    ''' </summary>
    Public Structure signalStructure
        ''' <summary>
        ''' The Finnegan reader sets only Xsig and Ysig and leaves tagValue, tagValue2 and
        ''' quantResult at their defaults; findSignalPeak reads only Xsig and Ysig.
        ''' </summary>
        Dim Xsig As Double
        Dim Ysig As Double
        Dim tagValue As Double
        Dim tagValue2 As Integer
        ''' <summary>
        ''' A nested structure, so it is copied along with each signalStructure and boxed with it in
        ''' an ArrayList.
        ''' </summary>
        Dim quantResult As quantResultStructure
    End Structure

    Public Enum isotopesUsedForQuantEnum
        eNoIsotopeForQuant
        eSingleIsotopeForQuant
        eTwoIsotopesForQuant
    End Enum

    Public Structure QuantModeClassificationStruct
        Dim isotopesUsedForQuant As isotopesUsedForQuantEnum
    End Structure

    Public Structure quantValuesStructure
        Dim AAfilter As String
        Dim diff1fromBase As Double
        Dim diff2fromBase As Double
    End Structure

    Public Structure simpleModificationSpecification
        Dim AA As String
        Dim diffFromBase As Double
    End Structure

    Public Structure peptideCorrStruct
        Dim AAsequence As String
        Dim peptIndex As Integer
        Dim corr_rawFileId As Integer
        Dim useForCorrelation As Boolean
        Dim charge As Integer
        Dim mass As Double
    End Structure

    Public Structure statsStruct
        Dim peptides As Integer
        Dim uniquePeptides As Integer
        Dim rawFiles As Integer
        Dim peptidesToBeAdded As Integer
        Dim duplicatesNotInserted As Integer
        Dim massesResetToWildType As Integer
        Dim addedWithAResetMass As Integer
        Dim negativeRetentionTimes As Integer
        Dim pointsUsedForCorreltation_SomeRawFile_Initial As Integer
        Dim pointsUsedForCorreltation_SomeRawFile_AfterOutLierRemoval As Integer
        Dim pointsUsedForCorreltation_SomeRawFile_Final As Integer
    End Structure

    Public Structure retCorrDataPointStruct
        Dim xRetentionTimeSecs As Double
        Dim yRetentionTimeSecs As Double
        Dim isOutLier As Boolean
    End Structure

    Public Structure mapCoordinatesStruct
        Dim uniquePeptideIndex As Integer
        Dim rawFileIDindex As Integer
        Dim useForCorrelation As Boolean
    End Structure

    Public Structure coorMapcolumnDescriptorStruct
        Dim proteinIndex As Integer
        Dim peptideUsedForCorrelation As Boolean
    End Structure

    ''' <summary>
    ''' A copy of this structure shares its modHits list; resetModFields, given that field, puts a
    ''' new empty list in it instead of clearing the shared one.
    ''' </summary>
    Public Structure peptideToBeAddedInfoStruct
        Dim proteinIndex As Integer
        Dim PDBA_rawFileID As Integer
        Dim pepSequence As String
        Dim calibratedRetentionTimeSecs As Double
        Dim measuredMCR As Double
        Dim measuredMass As Double
        Dim calculatedMass As Double
        Dim charge As Integer
        Dim goodMSpeak As Boolean
        Dim badPeakReason As String
        ''' <summary>quantModCount items.</summary>
        Dim modHits As ArrayList
        Dim peptVerified As Boolean
    End Structure

    ''' <summary>Maps a reference time x to a file time y = A*x + B, in seconds.</summary>
    Public Structure retentionTimeCalibrationStruct
        ''' <summary>
        ''' The same form as the fit of MascotResultParser.linearRegression: with A = 1.02 and B =
        ''' -15, a reference time of 600 s maps to 612 - 15 = 597 s.
        ''' </summary>
        Dim A As Double
        Dim B As Double
    End Structure

End Namespace
