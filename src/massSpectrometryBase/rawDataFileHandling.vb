' Abstract base for reading spectra from raw mass-spectrometry files. Subclasses supply file
' opening, the mapping between retention time and spectrum number, and data-point extraction. The
' base keeps a tag-to-path table, tracks the open file and the selected spectrum, and checks every
' result with Trace.Assert. Callers register files with AddRawFileRef, select a spectrum with
' newSpectrumByRetentionTime or newSpectrumBySpectrumNumber, then call DataPoints with a tag,
' which opens that file if it differs from the current one before asking the subclass for points.
' spectraRange turns a retention-time window into first and last spectrum numbers, and a separate
' comparer orders peptide records by sequence, charge and mass.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Math

#If DEBUG Then
Imports nunit.framework
#End If

Namespace massSpectrometryBase
Public MustInherit Class rawDataFileHandling
    ''' <summary>
    ''' Maps each file tag (Integer) to its path (String). It stays Nothing until the first
    ''' AddRawFileRef, which is why rawFiles checks for Nothing and reports 0.
    ''' </summary>
    Private mRawFileList As Hashtable
    ''' <summary>
    ''' -1 means no spectrum has been selected yet. DataPoints asserts this is non-negative, so one
    ''' of the newSpectrum methods must run before any data is read.
    ''' </summary>
    Private mCurrentSpectrumNumber As Integer = -1
    ''' <summary>
    ''' Tag of the file last opened by newCurrentFile; -1 until then. newCurrentFile compares
    ''' against it to skip reopening, and maxYValueInMassRange asserts it is positive.
    ''' </summary>
    Private mTag As Integer = -1
    ''' <summary>
    ''' Protected so derived readers can use it; the only writer here is setSampleNumberInRawFile,
    ''' and it defaults to 1.
    ''' </summary>
    Protected mSampleNumberInRawFile As Integer = 1
    Protected mOpenRawCalls As Integer = 0
    'The mExperimentInfo variable is neccessary in the mechanism for running over non msn spectra. (aka paris-lyon.mechanims) 
    Protected mExperimentInfo As spectrumSpecificationStructure
    ''' <summary>
    ''' Tag and path of the file being opened, filled by newCurrentFile just before openRawFile is
    ''' called.
    ''' </summary>
    Protected mReadOnly_CurrentFile As fileSpecStruct

    Public MustOverride Sub doCleanUp()
    Public MustOverride Function DataTitle() As String
    Protected MustOverride Sub openRawFile(ByVal aFileSpec As fileSpecStruct)
    Protected MustOverride Sub closeRawFile(ByVal aFileSpec As fileSpecStruct)

    Protected MustOverride Function retentionTime2SpectrumNumber(ByVal aRetentionTime_Secs As Double) As Integer
    Protected MustOverride Function derived_SpectrumNumber2RetentionTime(ByVal aSpectrumNumber As Integer) As Double
    ''' <summary>
    ''' Must load the given spectrum and return its retention time in seconds; newSpectrumCommon
    ''' asserts the value is positive.
    ''' </summary>
    Protected MustOverride Function derived_NewSpectrum(ByVal aSpectrumNumber As Integer) As Double
    Public MustOverride Function nextMSspectrum(ByVal aSpectrumNumber As Integer) As Integer
    Public MustOverride Function nextFragmentspectrum(ByVal aSpectrumNumber As Integer, ByRef anOutSupposedPrecursorMass As Double) As Integer
    Public MustOverride Function spectrumNumberForMSspectrum(ByVal aSpectrumNumber As Integer) As Integer
    Public MustOverride Function getSpectrumRange() As spectrumRangeStructure

    ''' <summary>
    ''' Must fill the list with signalStructure items and set maxY in the info. DataPoints then
    ''' checks that maxY is non-negative unless the list is empty, and that the first and last
    ''' masses lie strictly inside the requested range.
    ''' </summary>
    Protected MustOverride Sub returnDataPoints(ByVal aStartMass As Double, ByVal anEndMass As Double, ByRef anOutDatapoints As ArrayList, ByRef aDataPointsInfo As dataPointsInfoStructure)

    ''' <summary>
    ''' A duplicate tag raises an assert and the path already stored for that tag is kept.
    ''' </summary>
    Public Overridable Sub AddRawFileRef(ByVal aFileSpec As fileSpecStruct)
        If mRawFileList Is Nothing Then
            mRawFileList = New Hashtable
        End If
        If mRawFileList.Contains(aFileSpec.tag) Then
            Trace.Assert(False, "PIL ASSERT. Non-unique key, " & aFileSpec.tag & ", for path " & aFileSpec.path & ".")
        Else
            mRawFileList.Add(aFileSpec.tag, aFileSpec.path)
        End If
    End Sub

    ''' <summary>
    ''' Linear scan over the map. If several entries share the tag, the last one wins; if none
    ''' matches, the result is Nothing. The array is passed ByRef but is not modified.
    ''' </summary>
    Shared Function getFullRawFilePath(ByRef aRawFilesMap() As fileSpecStruct, ByVal aRawFileID As Integer) As String
        Dim i As Integer
        Dim rawFiles As Integer = aRawFilesMap.Length
        Dim runTagInSpecList As Integer
        Dim result As String
        For i = 0 To rawFiles - 1 Step 1
            runTagInSpecList = aRawFilesMap(i).tag
            If aRawFileID = runTagInSpecList Then
                result = aRawFilesMap(i).path
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Does nothing when aTag equals the current tag, so repeated DataPoints calls on one file open
    ''' it only once. mTag is updated only after openRawFile returns, so if opening throws, the next
    ''' call retries.
    ''' </summary>
    Public Sub newCurrentFile(ByVal aTag As Integer)
        Dim nativeRunFile As fileSpecStruct
        If aTag <> mTag Then
            'New file to open.
            If mRawFileList.Contains(aTag) Then
                nativeRunFile.tag = aTag
                nativeRunFile.path = CType(mRawFileList.Item(aTag), String)
                mReadOnly_CurrentFile = nativeRunFile
                Trace.Assert(System.IO.File.Exists(nativeRunFile.path), "PIL ASSERT. File does not exist, " & nativeRunFile.path & ".")
            Else
                Trace.Assert(False, "PIL ASSERT. Key is not in hash. Key=" & aTag & ".")
            End If

            openRawFile(nativeRunFile)
            mTag = aTag
        Else
            'Keep current file open.
        End If
    End Sub

    Public Function SpectrumNumber2RetentionTime(ByVal aSpectrumNumber As Integer) As Double
        Return derived_SpectrumNumber2RetentionTime(aSpectrumNumber)
    End Function

    ''' <summary>
    ''' Checks the experiment number against the spectrum type: MS spectra require 0, and fragment
    ''' spectra require 1 to 10 inclusive.
    ''' </summary>
    Private Function newSpectrumCommon(ByVal aSpectrumNumber As Integer, ByVal aSpectrumSpecification As spectrumSpecificationStructure) As Double
        Dim retentionTime_Secs As Double
        Select Case aSpectrumSpecification.spectrumType
            Case spectrumTypeEnum.eIsMSspectrum
                Trace.Assert(aSpectrumSpecification.experimentNumber = 0, "PIL ASSERT. Unexpected experiment number for a MS spectrum: " & aSpectrumSpecification.experimentNumber & "")

            Case spectrumTypeEnum.eIsFragmentSpectrum
                Trace.Assert(1 <= aSpectrumSpecification.experimentNumber AndAlso aSpectrumSpecification.experimentNumber <= 10, "PIL ASSERT. Unexpected experiment number for a MS-MS spectrum: " & aSpectrumSpecification.experimentNumber & "")

            Case Else
                Trace.Assert(False, "Select Case never fall-through. spectrumType is neither MS nor MS-MS.")
        End Select
        ' Stored before derived_NewSpectrum runs so the subclass sees the new specification and
        ' spectrum number while loading.
        mExperimentInfo = aSpectrumSpecification
        mCurrentSpectrumNumber = aSpectrumNumber
        retentionTime_Secs = derived_NewSpectrum(aSpectrumNumber)
        Trace.Assert(retentionTime_Secs > 0.0, "PIL ASSERT. retentionTime_Secs > 0.0.")
        Return retentionTime_Secs
    End Function

    'Returns the number (sequence number # in the Xcalibur file) of the new spectrum.
    'Note that all new spectra are the closest spectrum with a retention time <= aStartRetentionTime_Seconds, that is, a spectrum
    'which was acquired in or before the time window represented by the "argument" retention time.
    Public Function newSpectrumByRetentionTime(ByVal aStartRetentionTime_Seconds As Double, ByVal aDummy As String, ByVal aSpectrumSpecification As spectrumSpecificationStructure) As Integer
        Dim retentionTime_Secs As Double
        ' The subclass resolves the time to a spectrum number. The retention time returned by
        ' newSpectrumCommon is not passed on; callers get the number instead.
        Dim spectrumNumber As Integer = retentionTime2SpectrumNumber(aStartRetentionTime_Seconds)
        retentionTime_Secs = newSpectrumCommon(spectrumNumber, aSpectrumSpecification)
        Trace.Assert(spectrumNumber > 0, "PIL ASSERT. spectrumNumber > 0.")
        Return spectrumNumber
    End Function

    'Overload, for MS.
    Public Function newSpectrumByRetentionTime(ByVal aStartRetentionTime_Seconds As Double, ByVal aDummy As String) As Integer
        ' Experiment number 0 is the only value newSpectrumCommon accepts for an MS spectrum.
        Dim spectrumSpecification As spectrumSpecificationStructure
        spectrumSpecification.experimentNumber = 0
        spectrumSpecification.spectrumType = spectrumTypeEnum.eIsMSspectrum
        Return newSpectrumByRetentionTime(aStartRetentionTime_Seconds, aDummy, spectrumSpecification)
    End Function

    ''' <summary>
    ''' Unlike the retention-time overloads, this returns the spectrum's retention time in seconds
    ''' rather than its number.
    ''' </summary>
    Public Function newSpectrumBySpectrumNumber(ByVal aSpectrumNumber As Integer) As Double
        Dim spectrumSpecification As spectrumSpecificationStructure
        spectrumSpecification.experimentNumber = 0
        spectrumSpecification.spectrumType = spectrumTypeEnum.eIsMSspectrum
        Return newSpectrumCommon(aSpectrumNumber, spectrumSpecification)
    End Function

    Public Function currentSpectrumNumber() As Integer
        Trace.Assert(False, "Stop!", "PIL ASSERT. Internal/development assert for stopping execution......")
        Return -17
    End Function

    Public Sub spectrumInfo(ByRef aSpectrumInfo As spectrumInfoStructure)
        Trace.Assert(False, "Stop!", "PIL ASSERT. Internal/development assert for stopping execution......")
    End Sub

    Public Sub setLCtimeWindow(ByRef aSpectrumInfo As spectrumInfoStructure)
        Trace.Assert(False, "Stop!", "PIL ASSERT. Internal/development assert for stopping execution......")
    End Sub

    Public Sub spectraRange_External(ByVal aRetentionTimeRange As retentionTimeRangeStructure, ByRef anOutStartSpectrum As spectrumSpecStructure, ByRef anOutEndSpectrum As spectrumSpecStructure)
        Dim spectraDescription As setEnum = Nothing
        ' spectraRange leaves the description at eEmptySet even after it substitutes a
        ' neighbouring spectrum. The assert below therefore fires whenever the window held no
        ' spectrum, although both outputs are still filled.
        Me.spectraRange(aRetentionTimeRange, anOutStartSpectrum, anOutEndSpectrum, spectraDescription)

        Trace.Assert(spectraDescription <> setEnum.eEmptySet, "PIL ASSERT. <message>.")
    End Sub

    Public Sub spectraRange_Internal(ByVal aRetentionTime_secs As Double, ByVal aPreTimeOffset_secs As Double, ByVal aPostTimeOffSet_secs As Double, ByRef anOutStartSpectrum As spectrumSpecStructure, ByRef anOutEndSpectrum As spectrumSpecStructure)
        Dim rangeAroundRetentionTime As retentionTimeRangeStructure
        ' The window is [rt - pre, rt + post]; for example rt 600, pre 30 and post 60 give 570 to
        ' 660 seconds.
        rangeAroundRetentionTime.startTime_secs = aRetentionTime_secs - aPreTimeOffset_secs
        rangeAroundRetentionTime.endTime_secs = aRetentionTime_secs + aPostTimeOffSet_secs

        Dim spectraDescription As setEnum
        ' The set description is discarded here, so an empty window quietly falls back to the
        ' nearest neighbouring spectrum.
        Me.spectraRange(rangeAroundRetentionTime, anOutStartSpectrum, anOutEndSpectrum, spectraDescription)
    End Sub

    'get the maximum Y value in specified mass range.
    Public Function maxYValueInMassRange(ByVal aStartMass As Double, ByVal anEndMass As Double) As Double
        Dim dataPointsInfo As dataPointsInfoStructure
        Dim numberOfDatapoints As Integer
        Dim datapoints As ArrayList
        Dim maxY As Double
        ' Reads from the currently open file and the currently selected spectrum, so both must
        ' already have been set by earlier calls.
        Trace.Assert(mTag > 0, "PIL ASSERT. mTag > 0. In maxYValueInMassRange().")
        Call Me.DataPoints(aStartMass, anEndMass, mTag, datapoints, dataPointsInfo)
        maxY = dataPointsInfo.maxY
        numberOfDatapoints = datapoints.Count
        Trace.Assert(maxY > 0.0 Or numberOfDatapoints = 0, "PIL ASSERT. Unexpected max Y. In maxYValueInMassRange().")
        Return maxY
    End Function

    Public Sub DataPoints(ByVal aStartMass As Double, ByVal anEndMass As Double, ByVal aTag As Integer, ByVal aStartRetentionTime_Seconds As Double _
                         , ByRef anOutDatapoints As ArrayList, ByRef aDataPointsInfo As dataPointsInfoStructure)
        ' After the assert, this selects the MS spectrum at the given time and then delegates to
        ' the tag-based overload.
        Trace.Assert(False, "Stop!", "PIL ASSERT. Internal/development assert for stopping execution......")
        newSpectrumByRetentionTime(aStartRetentionTime_Seconds, "a")
        Call Me.DataPoints(aStartMass, anEndMass, aTag, anOutDatapoints, aDataPointsInfo)
    End Sub

    Public Sub DataPoints(ByVal aStartMass As Double, ByVal anEndMass As Double, ByVal aTag As Integer _
                         , ByRef anOutDatapoints As ArrayList, ByRef aDataPointsInfo As dataPointsInfoStructure)
        ' Order matters: check that a spectrum is selected, switch to the file for aTag, then hand
        ' a fresh list to the subclass.
        Trace.Assert(mCurrentSpectrumNumber >= 0, "PIL ASSERT. (Internal) client error: spectrum not set!.")
        newCurrentFile(aTag)

        anOutDatapoints = New ArrayList
        returnDataPoints(aStartMass, anEndMass, anOutDatapoints, aDataPointsInfo)
        Trace.Assert(aDataPointsInfo.maxY >= 0.0 Or anOutDatapoints.Count = 0, "PIL ASSERT. dataPointsInfo.maxY >= 0.0. Value is " & aDataPointsInfo.maxY & ". In DataPoints().")
        Dim datapoints As Integer = anOutDatapoints.Count
        If datapoints > 0 Then
            Dim first As signalStructure = CType(anOutDatapoints.Item(0), signalStructure)
            Dim last As signalStructure = CType(anOutDatapoints.Item(datapoints - 1), signalStructure)

            ' The bounds are exclusive. With a range of 500 to 600, a first point at exactly 500.0
            ' trips this assert.
            Trace.Assert(first.Xsig > aStartMass, "PIL ASSERT. Mass of returned datapoint (" & first.Xsig & ") outside mass range, [" & aStartMass & "-" & anEndMass & "].")
            Trace.Assert(last.Xsig < anEndMass, "PIL ASSERT. Mass of returned datapoint (" & last.Xsig & ") outside mass range, [" & aStartMass & "-" & anEndMass & "].")
        End If
    End Sub

    Public Function rawFiles() As Integer
        Dim result As Integer = 0
        If mRawFileList Is Nothing Then
        Else
            result = mRawFileList.Count
        End If
        Return result
    End Function

    ''' <summary>
    ''' Both walks stop on the first spectrum outside the window and then step back by one. Example
    ''' with spectrum n at n seconds and a middle lookup returning 10: for a window of 10.3 to 10.7,
    ''' the downward walk stops at 10, giving a start of 11. The upward walk stops at 11, giving an
    ''' end of 10. The window is empty, so the neighbour fallback applies.
    ''' </summary>
    Private Sub spectraRange(ByVal aRetentionTimeRange As retentionTimeRangeStructure, ByRef anOutStartSpectrum As spectrumSpecStructure, ByRef anOutEndSpectrum As spectrumSpecStructure, ByRef aSpectrumSetDescription As setEnum)
        Dim range As spectrumRangeStructure = getSpectrumRange()

        '===Identify the spectras within specified m_StartTime-m_EndTime.=======================
        Dim middleTime_secs As Double = 0.5 * (aRetentionTimeRange.endTime_secs + aRetentionTimeRange.startTime_secs)
        ' The midpoint of the window must be above 0.01 seconds.
        Trace.Assert(middleTime_secs > 0.01, "PIL ASSERT. middleTime_secs>0.01. In spectraRange()")
        Dim middleSpectrumNumber As Integer = Me.retentionTime2SpectrumNumber(middleTime_secs)
        Dim startSpectrumNumber_working As Integer
        Dim endSpectrumNumber_working As Integer

        ' Starting one past the middle ensures the middle spectrum itself is tested against the
        ' window start.
        startSpectrumNumber_working = middleSpectrumNumber + 1
        ' The walk ends on the first spectrum earlier than the window start, or at 0, so adding 1
        ' gives the first spectrum inside the window.
        Do While Me.derived_SpectrumNumber2RetentionTime(startSpectrumNumber_working) >= aRetentionTimeRange.startTime_secs AndAlso startSpectrumNumber_working > 0
            startSpectrumNumber_working = startSpectrumNumber_working - 1
        Loop
        anOutStartSpectrum.spectrumNumber = startSpectrumNumber_working + 1

        ' Mirrors the downward walk. It steps up from one before the middle until a spectrum lies
        ' after the window end or it is one past range.endSpectrum, so subtracting 1 gives the
        ' last spectrum inside it.
        endSpectrumNumber_working = middleSpectrumNumber - 1
        Do While Me.derived_SpectrumNumber2RetentionTime(endSpectrumNumber_working) <= aRetentionTimeRange.endTime_secs AndAlso endSpectrumNumber_working <= range.endSpectrum
            endSpectrumNumber_working = endSpectrumNumber_working + 1
        Loop
        anOutEndSpectrum.spectrumNumber = endSpectrumNumber_working - 1

        aSpectrumSetDescription = setEnum.eIllegalSetDescription
        ' An end greater than the start means several spectra, equal means exactly one, and an end
        ' below the start means no spectrum fell inside the window.
        If anOutEndSpectrum.spectrumNumber > anOutStartSpectrum.spectrumNumber Then
            aSpectrumSetDescription = setEnum.eSeveralItemsInSet
        Else
            If anOutEndSpectrum.spectrumNumber = anOutStartSpectrum.spectrumNumber Then
                aSpectrumSetDescription = setEnum.eExactlyOneItemInSet
            Else
                aSpectrumSetDescription = setEnum.eEmptySet
            End If
        End If

        If aSpectrumSetDescription = setEnum.eEmptySet Then

            'The retentionTimeRange fell between two spectra. 
            'Chose the first spectrum before or after the time window specificed by 'aRetentionTimeRange'.
            Dim closestLeftSpectrumNumber As Integer = startSpectrumNumber_working
            ' The left candidate is where the downward walk stopped, the last spectrum before the
            ' window start. The right candidate is where the upward walk stopped, the first
            ' spectrum after the window end.
            Dim leftDistance As Double = aRetentionTimeRange.startTime_secs - Me.derived_SpectrumNumber2RetentionTime(closestLeftSpectrumNumber)
            Trace.Assert(leftDistance >= 0, "PIL ASSERT. leftDistance >=0.")

            Dim closestRightSpectrumNumber As Integer = endSpectrumNumber_working
            Dim rightDistance As Double = Me.derived_SpectrumNumber2RetentionTime(closestRightSpectrumNumber) - aRetentionTimeRange.endTime_secs

            ' Ties go to the right neighbour. In the 10.3 to 10.7 example both distances are 0.3,
            ' so spectrum 11 is chosen for both start and end.
            If leftDistance < rightDistance Then
                'use left neighbour spectrum.
                anOutStartSpectrum.spectrumNumber = closestLeftSpectrumNumber
                anOutEndSpectrum.spectrumNumber = closestLeftSpectrumNumber
            Else
                'use right neighbour spectrum.
                anOutStartSpectrum.spectrumNumber = closestRightSpectrumNumber
                anOutEndSpectrum.spectrumNumber = closestRightSpectrumNumber
            End If
        End If

        ' Retention times are looked up from the final numbers, so they also reflect any neighbour
        ' substitution.
        anOutStartSpectrum.retentionTime_secs = Me.derived_SpectrumNumber2RetentionTime(anOutStartSpectrum.spectrumNumber)
        anOutEndSpectrum.retentionTime_secs = Me.derived_SpectrumNumber2RetentionTime(anOutEndSpectrum.spectrumNumber)
    End Sub
    Public Sub setSampleNumberInRawFile(ByVal aSampleNumberInRawFile As Integer)
        mSampleNumberInRawFile = aSampleNumberInRawFile
    End Sub

    Public Function getCurrentRawFileTag() As Integer
        Return mTag
    End Function
End Class

''' <summary>
''' Orders peptideCorrStruct items by AAsequence, then charge, then mass, each ascending; items
''' equal on all three compare as 0.
''' </summary>
Friend Class SortBySequenceComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim xCast As peptideCorrStruct
        Dim yCast As peptideCorrStruct
        Try
            ' An argument that is not a peptideCorrStruct makes CType throw, and the catch
            ' rethrows that exception unchanged to the sort.
            xCast = CType(x, peptideCorrStruct)
            yCast = CType(y, peptideCorrStruct)
        Catch except As Exception
            Throw except
        End Try
        Dim result As Integer
        result = 0
        If xCast.AAsequence < yCast.AAsequence Then
            'sort sequence data.
            result = -1
        Else
            If xCast.AAsequence > yCast.AAsequence Then
                'sort sequence data.
                result = +1
            Else
                'Sort charge state
                If xCast.charge < yCast.charge Then
                    result = -1
                Else
                    If xCast.charge > yCast.charge Then
                        result = +1
                    Else
                        'Sort mass. Smallest masses first.
                        If xCast.mass < yCast.mass Then
                            result = -1
                        Else
                            ' If either mass is NaN, both comparisons are false and the result
                            ' stays 0.
                            If xCast.mass > yCast.mass Then
                                result = +1
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

End Class

End Namespace
