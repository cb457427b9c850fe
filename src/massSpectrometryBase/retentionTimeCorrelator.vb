' Aligns MS/MS retention times across raw files and proposes copies of identified peptides, with
' predicted retention times, for the files that lack them. updateWithPeptidesFromOneProtein is
' called once per protein. It groups hits into peptide columns, keeps the best hit per raw file in
' the main lists, and puts different-charge runner-ups in the extra lists. ParsingCompleted must
' then run once. It builds the file-by-column maps, takes the raw file with the most correlation
' hits as reference, and fits a linear model of each file's times against it with two rounds of
' outlier removal. It then fills mPeptidesToBeAdded, which peptidesToBeAdded and
' getCorrelationReport read afterwards.
Option Strict On
Imports ALLEZAPutility.FENRENORInputOutput

Namespace massSpectrometryBase
Public NotInheritable Class retentionTimeCorrelator

    ''' <summary>
    ''' Step in daltons used to turn the difference between a copy's m/z-derived mass and its
    ''' unmodified mass into the integer bin that forms part of its duplicate key in
    ''' insertNewPeptides.
    ''' </summary>
    Dim PEPTIDE_UNIT_DISTANCE As Double = 1.0004509921828022
    ''' <summary>
    ''' Marks an empty map cell. It must differ from -1 minus any list index, so each hit list must
    ''' stay below 2,299,999 entries.
    ''' </summary>
    Dim NOPEPTIDE_CODE As Integer = -2300000
    ''' <summary>
    ''' A dense raw file index, not a raw file ID. Its point counts are copied into the summary as
    ''' the sample correlation pair.
    ''' </summary>
    Dim FILEID_FOR_SAMPLECORR As Integer = 1

    ''' <summary>
    ''' Best hit per raw file for each peptide column, in insertion order. It is parallel to
    ''' mPeptideList_mapCoordinates, which holds each hit's file index, column and correlation flag.
    ''' </summary>
    Private mPeptideList As ArrayList
    Private mPeptideList_mapCoordinates As ArrayList
    ''' <summary>
    ''' Number of main columns opened so far, and so the index of the next one.
    ''' </summary>
    Private mUniquePeptideIndexCounter As Integer
    ''' <summary>
    ''' Indexed by dense file index and column. fillIn2Dmap describes the cell encoding.
    ''' </summary>
    Private m2D_array(,) As Integer
    ''' <summary>
    ''' One coorMapcolumnDescriptorStruct per main column, carrying the protein index that is handed
    ''' on to the copies.
    ''' </summary>
    Private mProteinIndex_array As ArrayList
    ''' <summary>
    ''' Runner-up hits of another charge, each in its own column. These lists mirror the main ones
    ''' and are always mapped as not used for correlation.
    ''' </summary>
    Private mExtraPeptidesList As ArrayList
    Private mExtraPeptidesList_mapCoordinates As ArrayList
    Private mExtraPeptidesIndexCounter As Integer
    Private mExtra2D_array(,) As Integer
    Private mProteinIndex_ExtraArray As ArrayList
    ''' <summary>
    ''' Maps raw file ID to a dense file index, assigned in the order the IDs are first seen. The
    ''' reverse table maps back for report paths and for the IDs of copies.
    ''' </summary>
    Private mRawFile2IndexHash As Hashtable
    Private mRawFile2IndexHash_Reverse As Hashtable
    Private mCurrentRawFileIndex As Integer
    ''' <summary>
    ''' Stays -1 until ParsingCompleted picks the file with the most correlation hits.
    ''' </summary>
    Private mReferenceRawFileIndex As Integer

    ''' <summary>
    ''' One A, B pair per dense file index in file order, modelling a file's seconds as A times
    ''' reference seconds plus B. insertNewPeptides indexes this list by file index.
    ''' </summary>
    Private mRetentionTimeCalibrations As ArrayList

    ''' <summary>
    ''' peptideToBeAddedInfoStruct entries produced by ParsingCompleted.
    ''' </summary>
    Private mPeptidesToBeAdded As ArrayList

    Private mStats As statsStruct

    ''' <summary>
    ''' Report text. Per-file fit sections are appended to it, and the summary is later inserted at
    ''' its front.
    ''' </summary>
    Private mCorrReport As System.Text.StringBuilder

    ''' <summary>
    ''' Starts every list, table and counter empty. The reference index starts at -1.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mPeptideList = New ArrayList
        mPeptideList_mapCoordinates = New ArrayList
        mUniquePeptideIndexCounter = 0
        mProteinIndex_array = New ArrayList
        mExtraPeptidesList = New ArrayList
        mExtraPeptidesList_mapCoordinates = New ArrayList
        mExtraPeptidesIndexCounter = 0
        mProteinIndex_ExtraArray = New ArrayList
        mRawFile2IndexHash = New Hashtable
        mRawFile2IndexHash_Reverse = New Hashtable
        mCurrentRawFileIndex = 0

        mReferenceRawFileIndex = -1
        mRetentionTimeCalibrations = New ArrayList
        mPeptidesToBeAdded = New ArrayList
        mCorrReport = New System.Text.StringBuilder(3000)
        With mStats
            .duplicatesNotInserted = 0
            .massesResetToWildType = 0
            .addedWithAResetMass = 0
            .negativeRetentionTimes = 0
        End With

    End Sub

    ''' <summary>
    ''' Copies the x and y seconds of the points not flagged as outliers into new arrays, in list
    ''' order. Each array position therefore matches a point's rank among unflagged points, which
    ''' markOutLiers relies on. If every point is flagged, both arrays end with length zero, which
    ''' callers treat as fewer than two points.
    ''' </summary>
    Private Shared Sub extractXYarrays(ByRef aInCoorPointList As ArrayList, ByRef anOutXarray() As Double,
                                       ByRef anOutYarray() As Double)
        Dim n As Integer = aInCoorPointList.Count - 1
        ReDim anOutXarray(n)
        ReDim anOutYarray(n)
        Dim curCorPoint As retCorrDataPointStruct
        Dim j As Integer = 0
        Dim i As Integer
        For i = 0 To n
            curCorPoint = CType(aInCoorPointList.Item(i), retCorrDataPointStruct)
            If curCorPoint.isOutLier = False Then
                anOutXarray(j) = curCorPoint.xRetentionTimeSecs
                anOutYarray(j) = curCorPoint.yRetentionTimeSecs
                j += 1
            End If
        Next
        Dim lastInd As Integer = j - 1
        ReDim Preserve anOutXarray(lastInd)
        ReDim Preserve anOutYarray(lastInd)
    End Sub

    ''' <summary>
    ''' Flags each unflagged point whose residual magnitude is at least the limit; points already
    ''' flagged stay flagged. anInYErrors is read as one residual per unflagged point in list order,
    ''' so counter advances only on those points. Example: with limit 40, unflagged residuals 5, -41
    ''' and 12 flag only the second unflagged point.
    ''' </summary>
    Private Shared Sub markOutLiers(ByRef anInYErrors() As Double, ByRef aInOutCoorPointList As ArrayList,
                                    ByVal anOutLierLimit As Double)
        Dim counter As Integer = 0
        Dim n As Integer = aInOutCoorPointList.Count - 1
        Dim ind As Integer
        For ind = 0 To n
            Dim curCorPoint As retCorrDataPointStruct
            curCorPoint = CType(aInOutCoorPointList.Item(ind), retCorrDataPointStruct)
            If curCorPoint.isOutLier = False Then
                Dim curYerr As Double = anInYErrors(counter)
                Dim curYerrAbs As Double = Math.Abs(curYerr)
                If curYerrAbs >= anOutLierLimit Then
                    curCorPoint.isOutLier = True
                    ' The list holds boxed structures, so the changed copy must be stored back for
                    ' the flag to take effect.
                    aInOutCoorPointList.Item(ind) = curCorPoint
                End If
                counter += 1
            End If
        Next
        ' Every residual must be consumed by exactly the unflagged points.
        Dim lastInd As Integer = anInYErrors.Length
        Trace.Assert(lastInd = counter, "FENRENOR ASSERT. <message>.")
    End Sub

    ''' <summary>
    ''' Builds a file-by-column array from the parallel hit and coordinate lists and marks each
    ''' unwritten cell with NOPEPTIDE_CODE. The array is sized by the given last indexes, so every
    ''' coordinate must lie within them. When the last peptide index is -1, the column dimension is
    ''' empty.
    ''' </summary>
    Private Sub fillIn2Dmap(ByRef anInPeptideList_mapCoordinates As ArrayList,
                            ByRef anInPeptideList As ArrayList, ByVal aLastFileIDindex As Integer,
                            ByVal aLastPeptideindex As Integer, ByRef anOut_m2D_array(,) As Integer)
        ReDim anOut_m2D_array(aLastFileIDindex, aLastPeptideindex)
        Dim refCoor As mapCoordinatesStruct
        Dim i As Integer
        For i = 0 To anInPeptideList.Count - 1
            Dim curCoor As mapCoordinatesStruct
            curCoor = CType(anInPeptideList_mapCoordinates.Item(i), mapCoordinatesStruct)
            Dim curPept As MolecularSharedStructures.PeptideHitStructure
            curPept = CType(anInPeptideList.Item(i), MolecularSharedStructures.PeptideHitStructure)
            Trace.Assert(curPept.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")
            ' The first entry's coordinate is remembered because the value stored for that entry
            ' can be 0.
            If i = 0 Then
                refCoor = curCoor
            End If
            Dim cx As Integer = i
            If curCoor.useForCorrelation = False Then
                ' Example: list index 4, not used for correlation, is stored as -5, and index 0
                ' becomes -1.
                cx = -cx - 1
            End If
            ' The cell stores the hit's list index, or -1 minus it when the hit is not used for
            ' correlation, so a cell >= 0 is a correlation hit. Index 0 cannot be told apart from
            ' an unwritten cell, which is why the first entry's coordinate is exempted below. If
            ' two hits share a coordinate, the later one is kept.
            anOut_m2D_array(curCoor.rawFileIDindex, curCoor.uniquePeptideIndex) = cx

        Next
        'Now make sure no cell is zero (no peptide at this coordinate)
        Dim curPepIndex As Integer
        For curPepIndex = 0 To aLastPeptideindex
            Dim curFileIndex As Integer
            For curFileIndex = 0 To aLastFileIDindex
                Dim cx As Integer = anOut_m2D_array(curFileIndex, curPepIndex)
                If Not (curPepIndex = refCoor.uniquePeptideIndex AndAlso curFileIndex = refCoor.rawFileIDindex) Then
                    If cx = 0 Then
                        anOut_m2D_array(curFileIndex, curPepIndex) = NOPEPTIDE_CODE

                    End If
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Proposes copies of the hit at (aFileID, aPeptIndex) for every other file of that column. A
    ''' target file is skipped when it already holds a hit of the same charge whose m/z-derived mass
    ''' lies within 0.2 Da of the source's. Otherwise the copy is keyed by sequence, raw file ID,
    ''' charge and mass bin, and a key already present in anInOutAlreadyInsertedHash blocks it.
    ''' Accepted copies get a retention time mapped through the reference file and are appended to
    ''' anInOutPeptidesToBeAdded.
    ''' </summary>
    Private Sub insertNewPeptides(ByRef aIn2D_array(,) As Integer, ByVal aFileID As Integer,
                                  ByVal aPeptIndex As Integer, ByRef anInPeptideList As ArrayList,
                                  ByVal aLastFileIDindex As Integer, ByVal aProteinIndex As Integer,
                                  ByRef anInRetentionTimeCalibrations As ArrayList,
                                  ByRef anInOutAlreadyInsertedHash As Hashtable,
                                  ByRef anInOutPeptidesToBeAdded As ArrayList)
        ' Uses the same cell encoding as fillIn2Dmap: NOPEPTIDE_CODE, a correlation index, or -1
        ' minus an index.
        Dim pepX As Integer = aIn2D_array(aFileID, aPeptIndex)
        Dim unit_distance As Double = PEPTIDE_UNIT_DISTANCE
        Dim half_unit_distance As Double = 0.5 * unit_distance
        ' A file with no hit in this column has nothing to copy from.
        If pepX = NOPEPTIDE_CODE Then
            Exit Sub
        End If
        ' The sign only marks correlation use; -1 minus a negative cell is the list index.
        If pepX < 0 Then pepX = -pepX - 1
        Dim pepToClone As MolecularSharedStructures.PeptideHitStructure
        pepToClone = CType(anInPeptideList.Item(pepX), MolecularSharedStructures.PeptideHitStructure)
        Trace.Assert(pepToClone.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")
        Dim curFileIndex As Integer
        For curFileIndex = 0 To aLastFileIDindex
            If curFileIndex = aFileID Then Continue For
            ' Neutral mass from the uncalibrated m/z, computed as m/z minus the proton mass, times
            ' the charge.
            Dim forName_lowerMZuncalib As Double = (pepToClone.lowerMZuncalib - PROTON_MASS) * pepToClone.charge
            Dim forName_baseMass As Double = pepToClone.calculatedMassNoMods
            Dim removeModificationsIfTheyWereChanged As Boolean = False
            Dim shallInsert As Boolean = True
            ' The same column in the target file.
            Dim cloneFromX As Integer = aIn2D_array(curFileIndex, aPeptIndex)
            If cloneFromX <> NOPEPTIDE_CODE Then
                If cloneFromX < 0 Then cloneFromX = -cloneFromX - 1
                Dim toClonePepCloneFrom As MolecularSharedStructures.PeptideHitStructure
                toClonePepCloneFrom = CType(anInPeptideList.Item(cloneFromX), MolecularSharedStructures.PeptideHitStructure)
                Dim toCloneFrom_lowerMZuncalib As Double = (toClonePepCloneFrom.lowerMZuncalib - PROTON_MASS) *
                                                           pepToClone.charge

                Trace.Assert(pepToClone.lowerMZuncalib > 10, "FENRENOR ASSERT. pepToClone.lowerMZuncalib has not been set.")
                'base mass from measured mass:
                Dim diffIso As Double, diffIsoAbs As Double
                ' measuredMW is compared with the m/z-derived mass. A gap above 0.2 Da means the
                ' copy's modification fields are reset later. This check runs only when the target
                ' file holds a hit, and it counts once per such target.
                diffIso = pepToClone.measuredMW - forName_lowerMZuncalib
                diffIsoAbs = Math.Abs(diffIso)
                If diffIsoAbs > 0.2 Then
                    removeModificationsIfTheyWereChanged = True
                    mStats.massesResetToWildType += 1
                End If
                Trace.Assert(diffIsoAbs < 100, "FENRENOR ASSERT. diffIsoAbs < 100.0.")


                Dim forTest_PeptChargePrimary As Integer = pepToClone.charge
                Dim forTest_PeptMH_Primary As Double = forName_lowerMZuncalib
                Trace.Assert(toClonePepCloneFrom.badPeakReason IsNot Nothing, "FENRENOR ASSERT. badPeakReason is Nothing....")
                Dim forTest_PeptChargeSecondary As Integer = toClonePepCloneFrom.charge
                Dim forTest_PeptMH_Secondary As Double = toCloneFrom_lowerMZuncalib

                ' A target hit of the same charge within 0.2 Da means the peptide is already
                ' there. A different charge, or a larger mass gap, lets the copy go ahead.
                Dim chargesEq As Boolean = (forTest_PeptChargePrimary = forTest_PeptChargeSecondary)
                Dim diffAbsMplusH As Double = Math.Abs(forTest_PeptMH_Secondary - forTest_PeptMH_Primary)
                Dim MplusHareWithinTol As Boolean = (diffAbsMplusH < 0.2)
                If chargesEq AndAlso MplusHareWithinTol Then
                    shallInsert = False
                End If
            End If
            ' Raw file ID of the target file, used in the duplicate key and in the output record.
            Dim rawFileIDcur As Integer = CType(mRawFile2IndexHash_Reverse.Item(curFileIndex), Integer)
            If shallInsert Then
                ' Adding half a unit and later subtracting 0.5 after the division cancel out. The
                ' bin is therefore the mass difference in units, rounded to the nearest integer by
                ' CType, plus 100. Example: a mass 2.0009 Da above the unmodified mass is about
                ' 2.0 units, giving bin 102, and no difference gives 100.
                Dim diffIsoNoModsItem As Double = forName_lowerMZuncalib - forName_baseMass + half_unit_distance
                Dim diffIsoNoModsIndex As Integer = CType((diffIsoNoModsItem / unit_distance - 0.5), Integer) + 100
                Trace.Assert(diffIsoNoModsIndex > 0,
                             "FENRENOR ASSERT. Bad mass values, base mass: " & forName_baseMass &
                             " Da, measured (wild): " & forName_lowerMZuncalib & " Da.")
                Dim iName As String = diffIsoNoModsIndex.ToString()
                Dim pepName As String = (pepToClone.AASequence & "_" & rawFileIDcur & "_" &
                                        pepToClone.charge & "_" & iName)
                ' The table is shared by every call during one ParsingCompleted. A given sequence,
                ' file, charge and bin is therefore proposed only once, whichever source column or
                ' list produces it.
                If anInOutAlreadyInsertedHash.ContainsKey(pepName) Then
                    shallInsert = False
                    mStats.duplicatesNotInserted += 1
                Else
                    anInOutAlreadyInsertedHash.Add(pepName, 1)
                End If
            End If 'If ShallInsert Then

            If shallInsert Then
                Dim ptToBeAddedStru As peptideToBeAddedInfoStruct
                ptToBeAddedStru.proteinIndex = aProteinIndex
                Dim calibRetTmeSecs As Double
                ' The value is in seconds, minutes times 60.
                Dim retTimeMin As Double = 60.0 * pepToClone.MSMSretentionTimeMinutes
                Dim calibrationCurFile As retentionTimeCalibrationStruct
                ' Both lookups need one calibration per file index, in file order.
                calibrationCurFile = CType(anInRetentionTimeCalibrations.Item(aFileID), retentionTimeCalibrationStruct)
                Dim calibrationRefFile As retentionTimeCalibrationStruct
                calibrationRefFile = CType(anInRetentionTimeCalibrations.Item(curFileIndex), retentionTimeCalibrationStruct)
                ' Inverts the source file's model to get reference seconds, then applies the
                ' target file's model. Example: source A 1.1, B 20 and 350 s give 300 reference
                ' seconds; target A 0.9, B -10 then give 260 s.
                Dim yInCurCoor As Double = (retTimeMin - calibrationCurFile.B) / calibrationCurFile.A
                calibRetTmeSecs = calibrationRefFile.A * yInCurCoor + calibrationRefFile.B

                ' Predictions below 0.5 s are replaced by 9.9 s and counted.
                If calibRetTmeSecs < 0.5 Then
                    calibRetTmeSecs = 9.9
                    mStats.negativeRetentionTimes += 1
                End If

                ptToBeAddedStru.calibratedRetentionTimeSecs = calibRetTmeSecs

                ptToBeAddedStru.PDBA_rawFileID = rawFileIDcur
                ptToBeAddedStru.pepSequence = pepToClone.AASequence
                ptToBeAddedStru.measuredMCR = pepToClone.measuredMZ
                ' Stores the m/z-derived neutral mass, not measuredMW.
                ptToBeAddedStru.measuredMass = forName_lowerMZuncalib
                ptToBeAddedStru.calculatedMass = pepToClone.MascotCalculatedMW
                ptToBeAddedStru.charge = pepToClone.charge
                ptToBeAddedStru.goodMSpeak = pepToClone.goodMSpeak
                ptToBeAddedStru.badPeakReason = pepToClone.badPeakReason
                ptToBeAddedStru.modHits = pepToClone.modHits

                ' Modifications are cleared only when the earlier check found measuredMW more than
                ' 0.2 Da away from the m/z-derived mass.
                If removeModificationsIfTheyWereChanged Then
                    mStats.addedWithAResetMass += 1
                    MascotResultParser.resetModFields(ptToBeAddedStru.modHits)
                End If
                ptToBeAddedStru.peptVerified = pepToClone.verified
                anInOutPeptidesToBeAdded.Add(ptToBeAddedStru)
            End If
        Next 'For curFileIndex = 0 To aLastFileIDindex
    End Sub


    ''' <summary>
    ''' Runs once, after every protein has been passed in. It builds both maps, counts for each file
    ''' the columns that hold a correlation hit, and takes the highest count as reference. For each
    ''' file in index order, it pairs the file's correlation hits with the reference's hits in the
    ''' same columns, fits, flags residuals of 40 s or more, and refits. It then flags again using
    ''' the second fit's varY and fits a third time. Copies are made only if every file got a
    ''' calibration, and the summary is then prepended to the report.
    ''' </summary>
    Public Sub ParsingCompleted(ByRef aRawFilesMap() As fileSpecStruct)

        Dim peptAmount As Integer = mPeptideList.Count
        mStats.peptides = peptAmount

        ' Dense file indexes run from 0 to count-1.
        Dim numOfRawFiles As Integer = mRawFile2IndexHash.Count
        Dim numOfPeptPerFile As Integer = mUniquePeptideIndexCounter
        mStats.uniquePeptides = numOfPeptPerFile
        mStats.rawFiles = numOfRawFiles
        Dim lastFileIDindex As Integer = numOfRawFiles - 1
        Dim lastPeptideIndex As Integer = numOfPeptPerFile - 1
        Dim curFile As Integer
        Dim curPept As Integer

        fillIn2Dmap(mPeptideList_mapCoordinates, mPeptideList, lastFileIDindex,
                    lastPeptideIndex, m2D_array)
        ' Extra columns use their own counter, separate from the main columns.
        fillIn2Dmap(mExtraPeptidesList_mapCoordinates, mExtraPeptidesList, lastFileIDindex,
                    mExtraPeptidesIndexCounter - 1, mExtra2D_array)

        ' Set for the file-column cells whose point was flagged by the 40 s pass. A column with
        ' any such cell gets no copies.
        Dim shallCorrelate(lastFileIDindex, lastPeptideIndex) As Boolean

        Dim maxCorMinScore As Double = 1000000000.0
        Dim minCorMaxScore As Double = -1000000000.0

        Dim arrayOpeptsPresent As New ArrayList()
        For curFile = 0 To lastFileIDindex
            arrayOpeptsPresent.Add(0)
        Next

        ' A cell >= 0 holds a hit used for correlation, so only those hits count towards a file's
        ' total and a column's presence.
        For curPept = 0 To lastPeptideIndex
            Dim present As Integer = 0 'raw files in which the peptide is present
            For curFile = 0 To lastFileIDindex
                Dim curX_ind As Integer = m2D_array(curFile, curPept)
                If curX_ind >= 0 Then
                    arrayOpeptsPresent(curFile) = CType(arrayOpeptsPresent(curFile), Integer) + 1
                    Dim curPepHit As MolecularSharedStructures.PeptideHitStructure
                    curPepHit = CType(mPeptideList.Item(curX_ind), MolecularSharedStructures.PeptideHitStructure)
                    Trace.Assert(curPepHit.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")

                    Dim curScore As Double = curPepHit.MascotScore
                    If curScore < maxCorMinScore Then maxCorMinScore = curScore
                    If curScore > minCorMaxScore Then minCorMaxScore = curScore
                    present += 1
                End If
            Next
            ' A column is marked as used for correlation when at least two files hold a
            ' correlation hit in it.
            Dim isAtLeast2PeptidesPresentForProtein As Boolean = False
            If present >= 2 Then isAtLeast2PeptidesPresentForProtein = True
            Dim curProtColumnDescriptor As coorMapcolumnDescriptorStruct
            curProtColumnDescriptor = CType(mProteinIndex_array(curPept), coorMapcolumnDescriptorStruct)
            curProtColumnDescriptor.peptideUsedForCorrelation = isAtLeast2PeptidesPresentForProtein
            mProteinIndex_array(curPept) = curProtColumnDescriptor
        Next

        ' The strict greater-than keeps the lowest file index on ties. With no files, the
        ' reference stays -1.
        Dim refFileNumOfUniqPeptides As Integer = -1
        For curFile = 0 To lastFileIDindex
            Dim curRefFileNumOfUniqPeptides As Integer
            curRefFileNumOfUniqPeptides = CType(arrayOpeptsPresent(curFile), Integer)
            If curRefFileNumOfUniqPeptides > refFileNumOfUniqPeptides Then
                refFileNumOfUniqPeptides = curRefFileNumOfUniqPeptides
                mReferenceRawFileIndex = curFile
            End If
        Next
        Dim xyFilledOK As Boolean = True
        Dim xyReportString As String = "===================================" & LINEEND
        Dim fileID0 As Integer = CType(mRawFile2IndexHash_Reverse.Item(mReferenceRawFileIndex), Integer)
        Dim fullRaFilePath0 As String = rawDataFileHandling.getFullRawFilePath(aRawFilesMap, fileID0)

        ' The arrays are resized per file by ReDim and again by extractXYarrays.
        Dim xData(numOfPeptPerFile) As Double, yData(numOfPeptPerFile) As Double
        Dim yErrs() As Double
        Dim xDataFinal() As Double, yDataFinal() As Double

        For curFile = 0 To lastFileIDindex
            ReDim xData(numOfPeptPerFile)
            ReDim yData(numOfPeptPerFile)
            Dim pointsK As Integer = 0

            Dim corrDataPoints As New ArrayList
            Dim corrDataPoints_FullSet As New ArrayList

            Dim curFileID As Integer = CType(mRawFile2IndexHash_Reverse.Item(curFile), Integer)
            Dim fullRaFilePath As String = rawDataFileHandling.getFullRawFilePath(aRawFilesMap, curFileID)

            mCorrReport.Append("Current raw file: " & vbTab & fullRaFilePath & LINEEND & _
                               "  Reference raw file: " & vbTab & fullRaFilePath0 & LINEEND)
            ' Points are collected in column order. The flag loop further down walks the columns
            ' in the same order, so it can pair each flag with its column.
            For curPept = 0 To lastPeptideIndex
                Dim curX_ind As Integer = m2D_array(curFile, curPept)
                If curX_ind >= 0 Then
                    Dim curPeptHit As MolecularSharedStructures.PeptideHitStructure
                    curPeptHit = CType(mPeptideList.Item(curX_ind), MolecularSharedStructures.PeptideHitStructure)
                    Trace.Assert(curPeptHit.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")

                    Dim retTimeMin As Double = 60.0 * curPeptHit.MSMSretentionTimeMinutes
                    Dim xInd As Integer = m2D_array(mReferenceRawFileIndex, curPept)
                    If xInd >= 0 Then
                        Dim refPeptide As MolecularSharedStructures.PeptideHitStructure
                        refPeptide = _
                    CType(mPeptideList.Item(xInd), MolecularSharedStructures.PeptideHitStructure)
                        Trace.Assert(refPeptide.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")

                        Dim retTimeMinRef As Double = 60.0 * refPeptide.MSMSretentionTimeMinutes
                        'X series in corr plot belong to reference file:
                        Dim corrDataPoint As retCorrDataPointStruct
                        ' x is the reference file's seconds and y the current file's. For the
                        ' reference file itself, both come from the same hit.
                        corrDataPoint.xRetentionTimeSecs = retTimeMinRef
                        corrDataPoint.yRetentionTimeSecs = retTimeMin
                        corrDataPoint.isOutLier = False
                        corrDataPoints.Add(corrDataPoint)
                        If curFile = FILEID_FOR_SAMPLECORR Then
                            xyReportString &= corrDataPoint.xRetentionTimeSecs & vbTab & _
                                              corrDataPoint.yRetentionTimeSecs & vbTab & _
                                              refPeptide.AASequence & vbTab & refPeptide.MascotScore & vbTab & _
                                              LINEEND
                        End If
                        pointsK += 1
                    End If
                End If 'curpeptindex >= 0
            Next 'curPept
            Dim nCurFileToRef_matches As Integer = corrDataPoints.Count
            ' xyFilledOK is never set back to True. Once one file shares fewer than two columns
            ' with the reference, no later file is fitted and no copies are made.
            If nCurFileToRef_matches < 2 Then xyFilledOK = False
            If xyFilledOK Then
                extractXYarrays(corrDataPoints, xData, yData)

                Dim curA As Double, curB As Double, r As Double, varX As Double, varY As Double
                Dim curA2 As Double, curB2 As Double
                Dim finalA As Double, finalB As Double

                ' First fit on all points. yErrs then goes to markOutLiers as one residual per
                ' point.
                MascotResultParser.linearRegression(xData, yData, curA, curB, yErrs, r, varX, varY)

                If curFile = FILEID_FOR_SAMPLECORR Then
                    mStats.pointsUsedForCorreltation_SomeRawFile_Initial = xData.Length
                End If

                Dim outlierTestCountNum As Integer = 0

                Dim xyReportStringText As String = "===================================" & LINEEND
                ' Flags the points whose first-fit residual is 40 s or more.
                markOutLiers(yErrs, corrDataPoints, 40)
                ' The copy is taken right after the 40 s pass. markOutLiers stores new boxed items
                ' into corrDataPoints only, so the copy keeps the first-pass flags that the column
                ' loop below reads.
                corrDataPoints_FullSet = CType(corrDataPoints.Clone, ArrayList)

                extractXYarrays(corrDataPoints, xDataFinal, yDataFinal)

                Dim pointsRemaining As Integer = xDataFinal.Length
                ' Fewer than two points left after the 40 s pass stops fitting for this and all
                ' later files.
                If pointsRemaining < 2 Then xyFilledOK = False

                If xyFilledOK Then
                    MascotResultParser.linearRegression(xDataFinal, yDataFinal, curA2, curB2, yErrs, r, varX, varY)
                    If curFile = FILEID_FOR_SAMPLECORR Then
                        mStats.pointsUsedForCorreltation_SomeRawFile_AfterOutLierRemoval = xDataFinal.Length
                    End If
                End If

                If xyFilledOK Then
                    ' The limit is the varY of the second fit, slightly enlarged; a varY of zero
                    ' still gives a limit of 0.001.
                    Dim threshForOutliers As Double = 1.001 * varY + 0.001
                    ' yErrs now belongs to the second fit over the remaining points, which matches
                    ' the order in which markOutLiers walks the unflagged points.
                    markOutLiers(yErrs, corrDataPoints, threshForOutliers)
                    extractXYarrays(corrDataPoints, xDataFinal, yDataFinal)

                    Dim pointsRemaining2 As Integer = xDataFinal.Length
                    If pointsRemaining2 < 2 Then xyFilledOK = False

                    If xyFilledOK Then
                        ' Final fit. Only its A and B are stored.
                        MascotResultParser.linearRegression(xDataFinal, yDataFinal, finalA, finalB, yErrs, r, varX, varY)
                    End If

                    If xyFilledOK Then
                        Dim linCalib As retentionTimeCalibrationStruct
                        linCalib.A = finalA
                        linCalib.B = finalB
                        ' Added once per file, in file index order, for as long as fitting
                        ' succeeds. This is what lets insertNewPeptides index the list by file
                        ' index.
                        mRetentionTimeCalibrations.Add(linCalib)
                        mCorrReport.Append("Final calibration constants:" _
                                           & "A: " & vbTab & linCalib.A _
                                           & vbTab & "B: " & vbTab & linCalib.B & vbTab & LINEEND)

                        dumpXandYandYerrors("Values for final fitting", xDataFinal, finalA, finalB, yDataFinal, mCorrReport)
                        ' Applies the final constants to the first extraction, taken before any
                        ' point was flagged.
                        dumpXandYandYerrors("Final fitting applied to original data", xData, finalA, finalB, yData,
                                            mCorrReport)

                        If curFile = FILEID_FOR_SAMPLECORR Then
                            mStats.pointsUsedForCorreltation_SomeRawFile_Final = xDataFinal.Length
                        End If

                        Dim nCorrPoints As Integer = corrDataPoints.Count
                        Dim corrDataPointInd As Integer = 0
                        Dim numOfDeletedPoints As Integer = 0
                        Dim outlierPeptInd As Integer = 0
                        ' Walks the columns exactly as the collection loop did, so
                        ' corrDataPointInd moves with the same points.
                        For outlierPeptInd = 0 To lastPeptideIndex
                            Dim curX_ind As Integer = m2D_array(curFile, outlierPeptInd)
                            If curX_ind >= 0 Then
                                Dim xInd As Integer = m2D_array(mReferenceRawFileIndex, outlierPeptInd)
                                If xInd >= 0 Then
                                    Dim corrDataPoint As retCorrDataPointStruct
                                    corrDataPoint = _
                              CType(corrDataPoints_FullSet.Item(corrDataPointInd), _
                              retCorrDataPointStruct)
                                    Dim isOutLier As Boolean = corrDataPoint.isOutLier
                                    ' shallCorrelate is set for points flagged as outliers. A
                                    ' column with any such flag gets no clones below.
                                    If isOutLier Then
                                        shallCorrelate(curFile, outlierPeptInd) = True
                                        numOfDeletedPoints += 1
                                    End If
                                    corrDataPointInd += 1

                                End If
                            End If
                        Next
                        Trace.Assert(corrDataPointInd = nCorrPoints, "FENRENOR ASSERT. ind = xyLen.")

                    End If
                End If

            End If 'if xyFilledOK
            mCorrReport.Append("===================" & LINEEND & LINEEND)
        Next 'curFile

        ' True here only when every file produced a calibration.
        If xyFilledOK Then
            Dim alreadyInsertedHash As New Hashtable
            For curPept = 0 To lastPeptideIndex
                Dim numOfTrues As Integer = 0
                For curFile = 0 To lastFileIDindex
                    If shallCorrelate(curFile, curPept) Then
                        numOfTrues += 1
                    End If
                Next

                ' Only columns with no first-pass outlier in any file are copied. Each file
                ' holding a hit in such a column serves in turn as the source for the other files.
                If numOfTrues = 0 Then
                    For curFile = 0 To lastFileIDindex
                        Dim curPeptMapInfo As coorMapcolumnDescriptorStruct
                        curPeptMapInfo = CType(mProteinIndex_array(curPept), coorMapcolumnDescriptorStruct)
                        Dim curProtIndex As Integer = curPeptMapInfo.proteinIndex
                        insertNewPeptides(m2D_array, curFile, curPept, mPeptideList, _
                            lastFileIDindex, curProtIndex, mRetentionTimeCalibrations, alreadyInsertedHash, mPeptidesToBeAdded)
                    Next
                End If
            Next

            ' Extra columns are copied without the outlier filter. Each holds a single hit, so
            ' only its own file acts as source and every other file is a target.
            For curPept = 0 To mExtraPeptidesIndexCounter - 1
                For curFile = 0 To lastFileIDindex
                    Dim curPeptMapInfo As coorMapcolumnDescriptorStruct
                    curPeptMapInfo = CType(mProteinIndex_ExtraArray(curPept), coorMapcolumnDescriptorStruct)
                    Dim curProtIndex As Integer = curPeptMapInfo.proteinIndex

                    insertNewPeptides(mExtra2D_array, curFile, curPept, mExtraPeptidesList, lastFileIDindex, _
                                        curProtIndex, mRetentionTimeCalibrations, alreadyInsertedHash, mPeptidesToBeAdded)
                Next
            Next

        End If 'if xyFilledOK


        ' The summary is built even when no copies were made, with the counters left at whatever
        ' the passes reached.
        mStats.peptidesToBeAdded = mPeptidesToBeAdded.Count
        Dim correlationPairIDString As String = "Correlation pair number " & FILEID_FOR_SAMPLECORR
        Dim statsString As String = _
        "Summary:" & LINEEND _
            & "Raw files:" & vbTab & mStats.rawFiles & LINEEND _
            & "New peptides added:" & vbTab & mStats.peptidesToBeAdded & LINEEND _
            & "Duplicates not inserted: " & vbTab & mStats.duplicatesNotInserted & LINEEND _
            & "Peptides used in correlation and insertion:" & vbTab & mStats.peptides & LINEEND _
            & "Unique peptides used in correlation and insertion:" & vbTab & _
               mStats.uniquePeptides & LINEEND & correlationPairIDString _
            & ", initial points:" & vbTab & mStats.pointsUsedForCorreltation_SomeRawFile_Initial & _
               LINEEND & correlationPairIDString _
            & ", points after outlier removal:" & _
               vbTab & mStats.pointsUsedForCorreltation_SomeRawFile_AfterOutLierRemoval & LINEEND & _
               correlationPairIDString _
            & ", points for final correlation:" & _
               vbTab & mStats.pointsUsedForCorreltation_SomeRawFile_Final & LINEEND _
            & "Peptide masses reset to wild type mass:" & vbTab & _
               mStats.massesResetToWildType & LINEEND _
            & "Peptide added where masses and mods were reset:" & vbTab & mStats.addedWithAResetMass & _
               LINEEND _
            & "Negative predicted retention times reset to 9.9 secs:" & vbTab & _
               mStats.negativeRetentionTimes _
               & LINEEND & LINEEND
        ' The summary goes in front of the per-file sections already appended.
        mCorrReport.Insert(0, statsString, 1)

    End Sub

    ''' <summary>
    ''' Returns the internal list itself, so later changes by the caller show up in this object.
    ''' </summary>
    Public Function peptidesToBeAdded() As ArrayList
        Return mPeptidesToBeAdded
    End Function

    ''' <summary>
    ''' Groups one protein's hits that score above the preselection threshold into peptide columns
    ''' and appends them to the main and extra lists. Hits scoring above 30 are used for
    ''' correlation. After sorting with SortBySequenceComparer, adjacent entries that share the
    ''' sequence and lie within 10 Da of the group's first entry form one group. Each group keeps
    ''' its best-scoring hit per raw file in a main column. For each file it also keeps the best
    ''' runner-up of each other charge, each in an extra column. New raw file IDs get the next dense
    ''' file index.
    ''' </summary>
    Public Sub updateWithPeptidesFromOneProtein(ByRef aProtHitStru As MolecularSharedStructures.ProteinHitStructure, _
                                                ByVal aProteinIndex As Integer, ByVal aPreselectedPeptidesScoreThreshold As Double)

        Dim lastInsertedPeptide As peptideCorrStruct
        Dim prevScore As Double
        Dim lastInsertedEntry As New peptideCorrStruct
        Dim minScoreForCorrelation As Double = 30.0
        Dim numOfPeptidesAdded As Integer = 0
        prevScore = 1000000000.0
        Dim peptCorrList As New ArrayList()
        Dim pepInd As Integer
        For pepInd = 0 To aProtHitStru.pepts.Count - 1
            Dim pepHit As MolecularSharedStructures.PeptideHitStructure
            pepHit = CType(aProtHitStru.pepts.Item(pepInd), MolecularSharedStructures.PeptideHitStructure)
            Trace.Assert(pepHit.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")

            If pepHit.MascotScore > aPreselectedPeptidesScoreThreshold Then
                Dim peptCorrStru As peptideCorrStruct
                peptCorrStru.AAsequence = pepHit.AASequence
                peptCorrStru.peptIndex = pepInd
                peptCorrStru.corr_rawFileId = pepHit.rawFileID
                peptCorrStru.useForCorrelation = (pepHit.MascotScore > minScoreForCorrelation)
                peptCorrStru.charge = pepHit.charge
                peptCorrStru.mass = pepHit.measuredMW
                peptCorrList.Add(peptCorrStru)
            End If
        Next
        ' This entry's sequence matches no real hit, so it gives the loop one final differing
        ' entry, which triggers processing of the group before it. The group it starts is never
        ' processed, because the loop ends.
        lastInsertedEntry.AAsequence = "ZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZZ"
        lastInsertedEntry.peptIndex = -10000
        lastInsertedEntry.corr_rawFileId = -29000
        peptCorrList.Add(lastInsertedEntry)
        peptCorrList.Sort(New SortBySequenceComparer)
        ' An empty sequence and a zero mass make the first real entry start a group. The pass that
        ' this entry triggers covers the empty range 0 to -1.
        lastInsertedPeptide.AAsequence = ""
        Dim n As Integer = 0
        Dim m As Integer = 0
        Dim peptIndex As Integer
        Dim lastPeptIndex As Integer = peptCorrList.Count - 1
        For peptIndex = 0 To lastPeptIndex
            Dim curPeptCoStru As peptideCorrStruct
            curPeptCoStru = CType(peptCorrList.Item(peptIndex), peptideCorrStruct)
            Dim diff As Double = curPeptCoStru.mass - lastInsertedPeptide.mass
            Dim diffAbs As Double = Math.Abs(diff)
            Dim isoTolerated As Boolean = diffAbs < 10
            ' Each entry is compared with the group's first entry, not with its neighbour.
            If curPeptCoStru.AAsequence = lastInsertedPeptide.AAsequence AndAlso _
                 isoTolerated = True Then

                m += 1
            Else
                Dim rawFileIDbestPep As New Hashtable
                Dim modArrayHash As New Hashtable
                Dim modInstances As New ArrayList
                ' The group spans entries n to m-1, which ends just before peptIndex.
                Dim endSpectrum As Integer = m - 1
                For spectrumInd As Integer = n To endSpectrum
                    Dim curPeptAndFile As peptideCorrStruct
                    curPeptAndFile = CType(peptCorrList.Item(spectrumInd), peptideCorrStruct)
                    Dim curRawFileId As Integer = curPeptAndFile.corr_rawFileId
                    Dim curPepHit As MolecularSharedStructures.PeptideHitStructure
                    Dim rawFileIdForMap As Integer = curRawFileId
                    ' Registers raw file IDs seen for the first time, so every hit placed in the
                    ' map has a dense file index.
                    If Not mRawFile2IndexHash.Contains(rawFileIdForMap) Then
                        mRawFile2IndexHash.Add(key:=rawFileIdForMap, value:=mCurrentRawFileIndex)
                        mRawFile2IndexHash_Reverse.Add(key:=mCurrentRawFileIndex, value:=rawFileIdForMap)
                        mCurrentRawFileIndex += 1
                    End If
                    If rawFileIDbestPep.Contains(curRawFileId) Then

                        Dim prevPeptAndFile As peptideCorrStruct

                        prevPeptAndFile = CType(rawFileIDbestPep.Item(curRawFileId), peptideCorrStruct)
                        curPepHit = CType(aProtHitStru.pepts.Item(prevPeptAndFile.peptIndex), MolecularSharedStructures.PeptideHitStructure)

                        Dim prevScore1 As Double = curPepHit.MascotScore

                        curPepHit = CType(aProtHitStru.pepts.Item(curPeptAndFile.peptIndex), MolecularSharedStructures.PeptideHitStructure)

                        Dim curScore1 As Double = curPepHit.MascotScore
                        ' On a tie, the earlier best stays. The losing entry goes to modInstances
                        ' either way.
                        If curScore1 > prevScore1 Then
                            modInstances.Add(prevPeptAndFile)
                            rawFileIDbestPep.Item(curRawFileId) = curPeptAndFile
                        Else
                            modInstances.Add(curPeptAndFile)
                        End If
                    Else
                        rawFileIDbestPep.Add(key:=curRawFileId, value:=curPeptAndFile)

                    End If
                Next 'spectrumInd

                Dim bestPepEnumerator As IDictionaryEnumerator = rawFileIDbestPep.GetEnumerator()
                While bestPepEnumerator.MoveNext()
                    Dim curPeptideCharge As peptideCorrStruct
                    curPeptideCharge = CType(bestPepEnumerator.Value, peptideCorrStruct)
                    Dim curCharge As Integer = curPeptideCharge.charge
                    Dim curID As Integer = curPeptideCharge.corr_rawFileId
                    ' Runner-ups of this file with the same charge as its best hit are dropped.
                    ' For each other charge, only the highest-scoring one is kept, keyed by raw
                    ' file ID and charge.
                    For Each calibCompChargeSecondary As peptideCorrStruct In modInstances
                        If calibCompChargeSecondary.corr_rawFileId = curID AndAlso calibCompChargeSecondary.charge <> curCharge Then
                            Dim keyChargeId As String = calibCompChargeSecondary.corr_rawFileId & "_" & calibCompChargeSecondary.charge
                            If modArrayHash.Contains(keyChargeId) Then
                                Dim prevBestPeptAndCharge As peptideCorrStruct
                                prevBestPeptAndCharge = CType(modArrayHash.Item(keyChargeId), peptideCorrStruct)
                                Dim scorePepHit As MolecularSharedStructures.PeptideHitStructure
                                scorePepHit = CType(aProtHitStru.pepts.Item(prevBestPeptAndCharge.peptIndex), MolecularSharedStructures.PeptideHitStructure)
                                Dim prevScore2 As Double = scorePepHit.MascotScore
                                scorePepHit = CType(aProtHitStru.pepts.Item(calibCompChargeSecondary.peptIndex), MolecularSharedStructures.PeptideHitStructure)
                                Dim curScore2 As Double = scorePepHit.MascotScore
                                If curScore2 > prevScore2 Then
                                    modArrayHash.Item(keyChargeId) = calibCompChargeSecondary
                                End If

                            Else
                                modArrayHash.Add(keyChargeId, calibCompChargeSecondary)
                            End If
                        End If
                    Next

                    Dim curPeptIndex As Integer = curPeptideCharge.peptIndex
                    Dim curPeptHit As MolecularSharedStructures.PeptideHitStructure
                    curPeptHit = _
                                           CType(aProtHitStru.pepts.Item(curPeptIndex), _
                                                 MolecularSharedStructures.PeptideHitStructure)
                    Trace.Assert(curPeptHit.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")
                    ' The best hit of each file goes into the current column,
                    ' mUniquePeptideIndexCounter, keeping its score-based correlation flag.
                    mPeptideList.Add(curPeptHit)
                    Dim curMapCoor As mapCoordinatesStruct
                    curMapCoor.uniquePeptideIndex = mUniquePeptideIndexCounter
                    curMapCoor.rawFileIDindex = CType(mRawFile2IndexHash.Item(curPeptideCharge.corr_rawFileId), Integer)
                    curMapCoor.useForCorrelation = curPeptideCharge.useForCorrelation
                    mPeptideList_mapCoordinates.Add(curMapCoor)
                    numOfPeptidesAdded += 1
                    If curPeptHit.MascotScore < prevScore Then
                        prevScore = curPeptHit.MascotScore
                    End If

                End While


                ' numOfPeptidesAdded counts over the whole call, so it is zero only before any
                ' group has been processed. After that, every processed group opens exactly one
                ' column, and the counter advances only after its hits were placed.
                If numOfPeptidesAdded > 0 Then
                    Dim curProtColumnDescriptor As coorMapcolumnDescriptorStruct
                    curProtColumnDescriptor.proteinIndex = aProteinIndex
                    mProteinIndex_array.Add(curProtColumnDescriptor)
                    mUniquePeptideIndexCounter += 1

                End If

                'also populate extra unique peptide list

                Dim epID As Integer
                Dim extraPeptideInfoStru As coorMapcolumnDescriptorStruct

                Dim extraEnumerator As IDictionaryEnumerator = modArrayHash.GetEnumerator()
                While extraEnumerator.MoveNext()

                    Dim extraPepAndFile As peptideCorrStruct
                    extraPepAndFile = CType(extraEnumerator.Value, peptideCorrStruct)
                    epID = extraPepAndFile.peptIndex

                    Dim curPepHit As MolecularSharedStructures.PeptideHitStructure
                    curPepHit = _
                                               CType(aProtHitStru.pepts.Item(epID), _
                                                     MolecularSharedStructures.PeptideHitStructure)
                    Trace.Assert(curPepHit.badPeakReason IsNot Nothing, "FENRENOR ASSERT. .badPeakReason is Nothing....")
                    mExtraPeptidesList.Add(curPepHit)
                    Dim curMapCoor As mapCoordinatesStruct
                    ' Each extra hit gets its own column holding only its one file. Because
                    ' useForCorrelation is False, it is stored as -1 minus its index in
                    ' mExtra2D_array.
                    curMapCoor.uniquePeptideIndex = mExtraPeptidesIndexCounter
                    ' The file index was registered in the loop above, because runner-ups come
                    ' from the same group entries.
                    curMapCoor.rawFileIDindex = CType(mRawFile2IndexHash.Item(extraPepAndFile.corr_rawFileId), Integer)
                    curMapCoor.useForCorrelation = False
                    Trace.Assert(curMapCoor.useForCorrelation = False, "FENRENOR ASSERT. Extra peptide was unexpectedly used for correlation....")
                    mExtraPeptidesList_mapCoordinates.Add(curMapCoor)

                    ' Each extra column gets its own descriptor, which keeps the extra descriptor
                    ' list aligned with the extra column counter.
                    extraPeptideInfoStru.proteinIndex = aProteinIndex
                    mProteinIndex_ExtraArray.Add(extraPeptideInfoStru)

                    mExtraPeptidesIndexCounter += 1


                End While
                ' The current entry starts the next group.
                n = peptIndex
                m = n + 1
                lastInsertedPeptide = curPeptCoStru
            End If


        Next 'For peptIndex = 0

        ' The two main lists must stay parallel, because fillIn2Dmap reads them by the same index.
        Trace.Assert(mPeptideList.Count = mPeptideList_mapCoordinates.Count, "FENRENOR ASSERT. <message>.")

    End Sub

    ''' <summary>
    ''' Writes a headline and then one row per point: x, y, x again, and the residual y minus (A
    ''' times x plus B). Example: x 300, y 335, A 1.1 and B 0 give residual 5. Rows go to
    ''' mCorrReport.
    ''' </summary>
    Private Sub dumpXandYandYerrors(ByRef aHeadline As String, _
                                 ByRef aXVals() As Double, ByVal anA As Double, _
                                 ByVal aB As Double, ByRef anYVals() As Double, _
                                 ByRef anInOutStringBuffer As System.Text.StringBuilder)
        Dim yErr As Double
        mCorrReport.Append(aHeadline & LINEEND)
        mCorrReport.Append("X" & vbTab & "Y" & vbTab & "X" & vbTab & "yErrors" & LINEEND)
        Dim i As Integer
        Dim n As Integer = aXVals.Length - 1
        For i = 0 To n
            Dim curX As Double = aXVals(i)
            Dim cy As Double = anYVals(i)
            Dim yfit As Double = anA * curX + aB
            yErr = cy - yfit
            mCorrReport.Append(curX & vbTab & cy & _
                               vbTab & curX & vbTab & yErr & LINEEND)
        Next

    End Sub

    ''' <summary>
    ''' Inserts a note at the very start of the report. When called after ParsingCompleted, the note
    ''' lands ahead of the summary.
    ''' </summary>
    Public Sub PeptidesNotActuallyInserted()
        mCorrReport.Insert(0, "Note: peptides were actually NOT inserted. Repeat: NOT inserted." & vbCrLf & "See above." & vbCrLf & vbCrLf & vbCrLf)

    End Sub

    ''' <summary>
    ''' Returns the report as built so far, including any inserted summary or note.
    ''' </summary>
    Public Function getCorrelationReport() As String
        Return mCorrReport.ToString()
    End Function


End Class
End Namespace
