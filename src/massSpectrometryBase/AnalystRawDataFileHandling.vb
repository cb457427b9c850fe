' Reads spectra from a wiff raw file through the ExploreDataObjects objects, as one concrete
' rawDataFileHandling. openRawFile must run first: it gets the wiff file object, sets the spectrum
' range from the cycle count and loads a first spectrum into the shared spectrum-data object. The
' time and spectrum-number conversions query the wiff file object with period 0.
' derived_NewSpectrum reloads the spectrum-data object, and returnDataPoints, DataTitle and
' getANALYSTCOM_Data all read whatever spectrum that object last received.
Namespace massSpectrometryBase

    '**********************************************
    ' class AnalystRawDataFileHandling
    '
    '
    '**********************************************
    Public Class AnalystRawDataFileHandling
        Inherits rawDataFileHandling

        ''' <summary>
        ''' Holds the currently loaded spectrum; SetSpectrum in openRawFile and derived_NewSpectrum
        ''' replaces its contents, and returnDataPoints and DataTitle read from it.
        ''' </summary>
        Private mANALYSTCOM_Data As ExploreDataObjects.FMANSpecData
        ''' <summary>
        ''' Stays Nothing until openRawFile assigns it; the conversion methods assert that it
        ''' exists.
        ''' </summary>
        Private mANALYSTCOM_WiffFile As ExploreDataObjects.FMANWiffFile
        Private mANALYSTCOM_WFC As ExploreDataObjects.FMANWiffFileControl = _
                                        New ExploreDataObjects.FMANWiffFileControl
        ''' <summary>
        ''' One-based spectrum range, filled only by openRawFile and returned by getSpectrumRange.
        ''' </summary>
        Private mSpectrumRange As spectrumRangeStructure

        '*************************************************************
        '
        '*************************************************************
        Public Sub New()
            ' Only the spectrum-data object and file control are created here; the wiff file
            ' object is obtained per file in openRawFile.
            mANALYSTCOM_Data = New ExploreDataObjects.FMANSpecData
            mANALYSTCOM_WFC = New ExploreDataObjects.FMANWiffFileControl
        End Sub

        '*************************************************************
        '
        '*************************************************************
        Public Overrides Sub doCleanUp()
        End Sub

        '*************************************************************
        '
        '*************************************************************
        Protected Overrides Sub openRawFile(ByVal aFileSpec As fileSpecStruct)
            Dim experimentNumber As Integer
            Dim nNumCycles As Integer
            Dim periodNumber As Integer
            Dim time_secs As Single
            Dim startTick As Integer
            Dim endTick As Integer
            Dim deltaTick As Integer

            ' Paired with the decrement in closeRawFile, so the counter tracks how many opens have
            ' not yet been closed.
            mOpenRawCalls += 1
            ' Trace.Assert reports a missing file but does not stop execution, so the calls below
            ' still run with that path.
            System.Diagnostics.Trace.Assert(System.IO.File.Exists(aFileSpec.path), "PIL ASSERT. File does not exist, " & aFileSpec.path & ".")

            ' The spectrum-data object is pointed at the same path before the wiff file object is
            ' requested for the sample in mSampleNumberInRawFile.
            mANALYSTCOM_Data.WiffFileName = aFileSpec.path
            ' many operations rely on that the wiff file object is valid (e.g. when 'mass info button in data frame is pressed)
            mANALYSTCOM_WiffFile = mANALYSTCOM_WFC.GetWiffFileObject _
                                    (aFileSpec.path, mSampleNumberInRawFile)


            startTick = System.Environment.TickCount()

            ' Experiment 1 at period 0, cycle 0 gives the time used below to load the first
            ' spectrum.
            experimentNumber = 1
            time_secs = mANALYSTCOM_WiffFile.GetActualTimeFromPeriodAndCycle _
                                                (mSampleNumberInRawFile, 0, 0, experimentNumber)

            periodNumber = 0
            nNumCycles = mANALYSTCOM_WiffFile. _
                               GetActualNumberOfCycles(mSampleNumberInRawFile, periodNumber)

            ' Spectra are numbered from 1 up to the cycle count of period 0; for example 250
            ' cycles gives the range 1 to 250.
            mSpectrumRange.startSpectrum = 1
            mSpectrumRange.endSpectrum = nNumCycles

            endTick = System.Environment.TickCount()
            deltaTick = endTick - startTick

            ' The spectrum is loaded for the experiment in mExperimentInfo, not for experiment 1
            ' used above, with the same time passed as both start and end.
            experimentNumber = mExperimentInfo.experimentNumber
            mANALYSTCOM_Data.SetSpectrum(mSampleNumberInRawFile, _
                                         periodNumber, _
                                         experimentNumber, _
                                         time_secs, _
                                         time_secs)

        End Sub

        '*************************************************************
        '
        '*************************************************************
        Protected Overrides Sub closeRawFile(ByVal aFileSpec As fileSpecStruct)
            ' Only the open counter changes; the wiff file object and loaded spectrum are left as
            ' they are.
            mOpenRawCalls -= 1

        End Sub

        '*************************************************************
        '
        '*************************************************************
        Protected Overrides Function retentionTime2SpectrumNumber _
                                (ByVal aRetentionTime_Secs As Double) As Integer
            Dim anIntentTime As Integer
            Dim oneBasedSpectrumNumber As Integer
            Dim anErrorCode As Integer
            Dim periodNumber As Integer
            Dim cycleNumber As Integer
            Dim deltaSecs As Double
            Dim negDeltaSecs As Double
            Dim roundedSecs As Integer

            roundedSecs = CInt(aRetentionTime_Secs)
            negDeltaSecs = aRetentionTime_Secs - roundedSecs

            deltaSecs = System.Math.Abs(negDeltaSecs)
            anErrorCode = ePIL_GENERAL_FAILURE
            System.Diagnostics.Trace.Assert(Not mANALYSTCOM_WiffFile Is Nothing, _
                                     "PIL ASSERT. In retentionTime2SpectrumNumber(): mANALYSTCOM_WiffFile does not exist... .")

            periodNumber = 0
            ' The wiff file object turns the time, narrowed to Single, into a cycle and an intent
            ' number for period 0; the cycle number is not used, and the intent number becomes the
            ' result.
            mANALYSTCOM_WiffFile.GetActualPeriodAndCycleFromTime(mSampleNumberInRawFile, _
                                            periodNumber, _
                                            CSng(aRetentionTime_Secs), _
                                            cycleNumber, _
                                            anIntentTime)
            ' A non-positive intent number is only reported by the assert; it is still returned.
            System.Diagnostics.Trace.Assert(anIntentTime > 0, "PIL ASSERT. Bad value to return from " _
                              & "retentionTime2SpectrumNumber(), " & CStr(oneBasedSpectrumNumber) & ".")
            oneBasedSpectrumNumber = anIntentTime

            Return oneBasedSpectrumNumber
        End Function

        '*************************************************************
        '
        '*************************************************************
        Protected Overrides Function derived_SpectrumNumber2RetentionTime _
                       (ByVal aSpectrumNumber As Integer) As Double
            Dim aRetentionTime_Secs As Double
            System.Diagnostics.Trace.Assert(Not mANALYSTCOM_WiffFile Is Nothing, _
                "PIL ASSERT. In retentionTime2SpectrumNumber(): mANALYSTCOM_WiffFile does not exist... .")

            ' function description
            'GetActualTimeFromPeriodAndCycle
            'Converts a period's actual cycle and intent number into a time from the start of the experiment
            ' parameters
            'nSampleNumber			- Sample number for this interface
            'nPeriodNumber			- Period number
            'nCycleNumber			- The actual cycle number
            'nIntentNumber			- 1 based spectrum number
            ' returns
            'aRetentionTime_Secs		- The time in seconds from the start of the experiment of the spectrum
            ' 

            Const aPeriodNumber As Integer = 0
            Const aCycleNumber As Integer = 0
            ' Period 0 and cycle 0 are fixed and the spectrum number goes in as the intent number,
            ' the inverse of the lookup in retentionTime2SpectrumNumber.
            aRetentionTime_Secs = mANALYSTCOM_WiffFile.GetActualTimeFromPeriodAndCycle(mSampleNumberInRawFile, _
                                                                                       aPeriodNumber, _
                                                                                       aCycleNumber, _
                                                                                       aSpectrumNumber)
            Return aRetentionTime_Secs
        End Function

        '*************************************************************
        '
        '*************************************************************
        Public Overrides Function nextMSspectrum _
                            (ByVal aSpectrumNumber As Integer) As Integer
            ' Every spectrum counts as an MS spectrum here, so the next one is simply the
            ' following number; the result is not checked against mSpectrumRange.
            Return aSpectrumNumber + 1
        End Function

        '*************************************************************
        '
        '*************************************************************
        Public Overrides Function nextFragmentspectrum(ByVal aSpectrumNumber As Integer, _
                                                       ByRef anOutSupposedPrecursorMass As Double) As Integer
            System.Diagnostics.Trace.Assert(False, "Stop!", _
                                     "PIL ASSERT. Internal/development assert for stopping execution......")
        End Function

        '*************************************************************
        '
        '*************************************************************
        Public Overrides Function spectrumNumberForMSspectrum(ByVal aSpectrumNumber As Integer) As Integer
            ' Because every spectrum is an MS spectrum, the number maps to itself.
            Return aSpectrumNumber
        End Function

        '*************************************************************
        '
        '*************************************************************
        Public Overrides Function getSpectrumRange() As spectrumRangeStructure
            Dim aTmpRange As spectrumRangeStructure
            aTmpRange = mSpectrumRange
            Return aTmpRange

        End Function

        '*************************************************************
        '
        '*************************************************************
        Protected Overrides Function derived_NewSpectrum _
                         (ByVal aSpectrumNumber As Integer) As Double

            Const aPeriodNumber As Integer = 0
            Const aCycleNumber As Integer = 0

            Dim aRetentionTime_Secs As Single
            ' The time is computed the same way as in derived_SpectrumNumber2RetentionTime, but
            ' kept as Single and widened to Double on return.
            aRetentionTime_Secs = mANALYSTCOM_WiffFile.GetActualTimeFromPeriodAndCycle(mSampleNumberInRawFile, _
                                                                                       aPeriodNumber, _
                                                                                       aCycleNumber, _
                                                                                       aSpectrumNumber)

            ' This replaces the spectrum held by mANALYSTCOM_Data, so later returnDataPoints calls
            ' read this spectrum.
            mANALYSTCOM_Data.SetSpectrum(mSampleNumberInRawFile, _
                             aPeriodNumber, _
                             mExperimentInfo.experimentNumber, _
                             aRetentionTime_Secs, _
                             aRetentionTime_Secs)

            Return aRetentionTime_Secs

        End Function

        '*************************************************************
        '
        '*************************************************************
        Protected Overrides Sub returnDataPoints(ByVal aStartMass As Double, _
                                                 ByVal anEndMass As Double, _
                                                 ByRef anOutDatapoints As ArrayList, _
                                                 ByRef aDataPointsInfo As dataPointsInfoStructure)
            Dim asig As signalStructure
            ' The caller's list is emptied first, so it holds only points from this call.
            anOutDatapoints.Clear()

            Dim aNoData As Boolean
            aNoData = False
            ' Check if there is any data in the specified mass range
            Dim StartX As Double
            Dim EndX As Double
            mANALYSTCOM_Data.GetXValueRange(StartX, EndX)

            ' For example, if the loaded spectrum spans 100 to 1000 and 1200 to 1300 is requested,
            ' the start exceeds EndX, the loop is skipped, and the info fields end up zero.
            If (aStartMass > EndX) Or (anEndMass < StartX) Then
                aNoData = True
            End If

            Dim dStartMass As Double
            Dim dEndMass As Double
            Dim dStartTime As Double
            Dim dEndTime As Double
            dStartMass = mANALYSTCOM_Data.GetStartMass()
            dEndMass = mANALYSTCOM_Data.GetStopMass()
            dStartTime = mANALYSTCOM_Data.GetStartTime()
            dEndTime = mANALYSTCOM_Data.GetEndTime()

            Dim minY As Double
            Dim maxY As Double
            ' minY and maxY start at these fixed values and are updated only from points that pass
            ' the mass filter below.
            minY = 1000000
            maxY = -1000000
            If aNoData = False Then

                Dim nNumPoints As Integer
                Dim start_index As Integer
                Dim end_index As Integer

                ' Both ends use the ecGreatest closest-point rule to get index bounds; points
                ' reached this way may lie just outside the window, which the mass test in the
                ' loop removes.
                mANALYSTCOM_Data.GetClosestPointNumberForXValue(aStartMass, _
                                                                ExploreDataObjects.WhichClosestPointType.ecGreatest, _
                                                                start_index)
                mANALYSTCOM_Data.GetClosestPointNumberForXValue(anEndMass, _
                                                                ExploreDataObjects.WhichClosestPointType.ecGreatest, _
                                                                end_index)

                nNumPoints = end_index - start_index + 1
                Dim ind As Integer
                Dim datapoint_mass As Double
                Dim datapoint_intensity As Double
                For ind = start_index To end_index
                    mANALYSTCOM_Data.GetDataPoint(ind, datapoint_mass, datapoint_intensity)
                    ' Both bounds are inclusive; for a 400 to 500 window, a point at exactly 500
                    ' is kept and one at 500.2 is dropped.
                    If (datapoint_mass >= aStartMass) And (datapoint_mass <= anEndMass) Then

                        asig.Xsig = datapoint_mass
                        asig.Ysig = datapoint_intensity
                        anOutDatapoints.Add(asig)

                        ' get min -  and max intensities
                        If datapoint_intensity < minY Then
                            minY = datapoint_intensity
                        End If
                        If datapoint_intensity > maxY Then
                            maxY = datapoint_intensity
                        End If
                    End If
                Next
            End If
            ' Get minmax for X
            Dim nNumDatapoints As Integer
            Dim aMinX As Double
            Dim aMaxX As Double

            nNumDatapoints = anOutDatapoints.Count
            If nNumDatapoints > 0 Then
                ' The X extremes are taken from the first and last kept points, which are the true
                ' minimum and maximum only when point indices run in ascending mass order.
                asig = anOutDatapoints.Item(0)
                aMinX = asig.Xsig
                asig = anOutDatapoints.Item(nNumDatapoints - 1)
                aMaxX = asig.Xsig
                aDataPointsInfo.minX = aMinX
                aDataPointsInfo.maxX = aMaxX
                aDataPointsInfo.minY = minY
                aDataPointsInfo.maxY = maxY
            Else
                ' With no kept points, all four limits are zero rather than the start values of
                ' minY and maxY.
                aDataPointsInfo.minX = 0
                aDataPointsInfo.maxX = 0
                aDataPointsInfo.minY = 0
                aDataPointsInfo.maxY = 0
            End If

        End Sub

        '*************************************************************
        '
        '*************************************************************
        Public Overrides Function DataTitle() As String

            ' The title comes from the spectrum-data object rather than from the wiff file object.
            Return mANALYSTCOM_Data.DataTitle

        End Function

        '*************************************************************
        '
        '*************************************************************
        Public Function getANALYSTCOM_Data() As ExploreDataObjects.FMANSpecData
            ' Returns the same instance this class uses, so changes made through it affect what
            ' returnDataPoints and DataTitle see.
            Return mANALYSTCOM_Data
        End Function

    End Class  'end of class definitions
End Namespace
