Namespace massSpectrometryBase

    '**********************************************
    ' class betterFinneganRawDataFileHandling
    '
    ' Finnegan raw files through the XRawfile library. Its retention times are in minutes; this
    ' class hands out seconds, as rawDataFileHandling expects.
    '**********************************************
    Public Class betterFinneganRawDataFileHandling
        Inherits rawDataFileHandling

        ''' <summary>
        ''' The open file, or Nothing when none is open; doCleanUp and openRawFile use it as the
        ''' open flag, and closeRawFile needs it set.
        ''' </summary>
        Private mRawFile As XCALIBURFILESLib.XRawfile
        Private mFileName As String
        ''' <summary>
        ''' First and last scan numbers of the open file, both inclusive; the next-spectrum searches
        ''' stop once they pass endSpectrum.
        ''' </summary>
        Private mSpectrumRange As spectrumRangeStructure
        ''' <summary>
        ''' The mass list of the spectrum loaded last by derived_NewSpectrum: row 0 the m/z, row 1
        ''' the intensity.
        ''' </summary>
        Private mMassList(,) As Double
        ''' <summary>
        ''' Number of valid points in mMassList; reset to 0 on each open, so returnDataPoints gives
        ''' no points until derived_NewSpectrum loads a spectrum from the new file.
        ''' </summary>
        Private mMassListSize As Integer
        ''' <summary>
        ''' The spectrum DataTitle describes; 0 before any spectrum is loaded.
        ''' </summary>
        Private mLoadedSpectrumNumber As Integer

        Public Overrides Sub doCleanUp()
            If Not mRawFile Is Nothing Then
                closeRawFile(mReadOnly_CurrentFile)
            End If
        End Sub

        ''' <summary>
        ''' Opening again first closes the current file, so mOpenRawCalls, raised here and lowered
        ''' in closeRawFile, stays at 1 while a file is open.
        ''' </summary>
        Protected Overrides Sub openRawFile(ByVal aFileSpec As fileSpecStruct)
            If Not mRawFile Is Nothing Then
                closeRawFile(aFileSpec)
            End If
            mOpenRawCalls += 1
            System.Diagnostics.Trace.Assert(System.IO.File.Exists(aFileSpec.path), "PIL ASSERT. File does not exist, " & aFileSpec.path & ".")

            mRawFile = New XCALIBURFILESLib.XRawfile
            mRawFile.Open(aFileSpec.path)
            mFileName = System.IO.Path.GetFileName(aFileSpec.path)
            Const massSpectrometerController As Integer = 0
            mRawFile.SetCurrentController(massSpectrometerController, 1)

            mRawFile.GetFirstSpectrumNumber(mSpectrumRange.startSpectrum)
            mRawFile.GetLastSpectrumNumber(mSpectrumRange.endSpectrum)
            mMassListSize = 0
        End Sub

        ''' <summary>
        ''' Ignores its argument and closes whatever file is open.
        ''' </summary>
        Protected Overrides Sub closeRawFile(ByVal aFileSpec As fileSpecStruct)
            mRawFile.Close()
            mRawFile = Nothing
            mOpenRawCalls -= 1
        End Sub

        ''' <summary>The last spectrum at or before the time.</summary>
        Protected Overrides Function retentionTime2SpectrumNumber(ByVal aRetentionTime_Secs As Double) As Integer
            ' The library takes minutes: 90 s becomes 1.5 min.
            Dim spectrumNumber As Integer
            mRawFile.ScanNumFromRT(aRetentionTime_Secs / 60.0, spectrumNumber)
            Return spectrumNumber
        End Function

        Protected Overrides Function derived_SpectrumNumber2RetentionTime(ByVal aSpectrumNumber As Integer) As Double
            Dim retentionTime_Minutes As Double
            mRawFile.RTFromScanNum(aSpectrumNumber, retentionTime_Minutes)
            ' Back to seconds: 1.5 min gives 90 s.
            Return 60.0 * retentionTime_Minutes
        End Function

        ''' <summary>Loads the spectrum's mass list and returns its retention time in seconds.</summary>
        Protected Overrides Function derived_NewSpectrum(ByVal aSpectrumNumber As Integer) As Double
            Dim peakWidth As Double
            Dim massList As Object = Nothing
            Dim peakFlags As Object = Nothing
            ' Recorded before the load so DataTitle names this spectrum.
            mLoadedSpectrumNumber = aSpectrumNumber
            ' mMassListSize receives the number of points, which bounds the reads in
            ' returnDataPoints.
            mRawFile.GetMassListFromScanNum(aSpectrumNumber, "", 0, 0, 0, 0, peakWidth, massList, peakFlags, mMassListSize)
            ' The library hands the list back as an Object; the cast expects a two-dimensional
            ' Double array.
            mMassList = CType(massList, Double(,))
            Return derived_SpectrumNumber2RetentionTime(aSpectrumNumber)
        End Function

        ''' <summary>
        ''' Only an MS2 filter counts as a fragment spectrum: a filter holding " ms3 " and no " ms2
        ''' " is taken as an MS spectrum, and the spaces make "ms2" match only as a word of its own.
        ''' </summary>
        Private Function isFragmentSpectrum(ByVal aSpectrumNumber As Integer) As Boolean
            Dim filter As String = ""
            mRawFile.GetFilterForScanNum(aSpectrumNumber, filter)
            Return filter.IndexOf(" ms2 ") >= 0
        End Function

        ''' <summary>The next MS spectrum after the number; one past the last spectrum when there is none.</summary>
        Public Overrides Function nextMSspectrum(ByVal aSpectrumNumber As Integer) As Integer
            ' Starts after the given number, so that number is never returned: with scans 10 MS,
            ' 11 and 12 MS2, 13 MS, the call with 10 checks 11 and 12 and returns 13; were 12 the
            ' last scan, it would return 13 = endSpectrum + 1.
            Dim spectrumNumber As Integer = aSpectrumNumber + 1
            Do While spectrumNumber <= mSpectrumRange.endSpectrum AndAlso isFragmentSpectrum(spectrumNumber)
                spectrumNumber += 1
            Loop
            Return spectrumNumber
        End Function

        ''' <summary>The next fragment spectrum after the number, with its precursor m/z; one past the last spectrum when there is none.</summary>
        Public Overrides Function nextFragmentspectrum(ByVal aSpectrumNumber As Integer, ByRef anOutSupposedPrecursorMass As Double) As Integer
            Dim spectrumNumber As Integer = aSpectrumNumber + 1
            Do While spectrumNumber <= mSpectrumRange.endSpectrum AndAlso Not isFragmentSpectrum(spectrumNumber)
                spectrumNumber += 1
            Loop
            ' Stays 0 when no fragment spectrum follows.
            anOutSupposedPrecursorMass = 0.0
            If spectrumNumber <= mSpectrumRange.endSpectrum Then
                Const fragmentMSOrder As Integer = 2
                mRawFile.GetPrecursorMassForScanNum(spectrumNumber, fragmentMSOrder, anOutSupposedPrecursorMass)
            End If
            Return spectrumNumber
        End Function

        ''' <summary>
        ''' A fragment spectrum maps forward to the next MS spectrum, which can be endSpectrum + 1;
        ''' an MS spectrum maps to itself.
        ''' </summary>
        Public Overrides Function spectrumNumberForMSspectrum(ByVal aSpectrumNumber As Integer) As Integer
            If isFragmentSpectrum(aSpectrumNumber) Then
                Return nextMSspectrum(aSpectrumNumber)
            End If
            Return aSpectrumNumber
        End Function

        Public Overrides Function getSpectrumRange() As spectrumRangeStructure
            Return mSpectrumRange
        End Function

        ''' <summary>
        ''' The loaded spectrum's points from aStartMass to anEndMass (both inclusive), in ascending
        ''' m/z, with their limits; all limits are 0 when there is no point.
        ''' </summary>
        Protected Overrides Sub returnDataPoints(ByVal aStartMass As Double, ByVal anEndMass As Double, ByRef anOutDatapoints As ArrayList, ByRef aDataPointsInfo As dataPointsInfoStructure)
            ' The caller's list is reused: it must already exist, and its old items are dropped.
            anOutDatapoints.Clear()
            Dim asig As signalStructure
            Dim minY As Double = Double.MaxValue
            Dim maxY As Double = Double.MinValue
            ' Only the first mMassListSize columns hold points of the loaded spectrum.
            For ind As Integer = 0 To mMassListSize - 1
                Dim datapoint_mass As Double = mMassList(0, ind)
                Dim datapoint_intensity As Double = mMassList(1, ind)
                If datapoint_mass >= aStartMass And datapoint_mass <= anEndMass Then
                    asig.Xsig = datapoint_mass
                    asig.Ysig = datapoint_intensity
                    ' Add boxes a copy, so reusing asig for the next point leaves this one
                    ' unchanged.
                    anOutDatapoints.Add(asig)
                    minY = Math.Min(minY, datapoint_intensity)
                    maxY = Math.Max(maxY, datapoint_intensity)
                End If
            Next

            Dim nNumDatapoints As Integer = anOutDatapoints.Count
            If nNumDatapoints > 0 Then
                ' The m/z limits come from the first and last kept points, relying on the
                ' ascending order: kept 400.1, 500.2 and 650.3 give minX 400.1 and maxX 650.3.
                aDataPointsInfo.minX = CType(anOutDatapoints.Item(0), signalStructure).Xsig
                aDataPointsInfo.maxX = CType(anOutDatapoints.Item(nNumDatapoints - 1), signalStructure).Xsig
                aDataPointsInfo.minY = minY
                aDataPointsInfo.maxY = maxY
            Else
                ' No point in range, or no spectrum loaded since the file was opened.
                aDataPointsInfo.minX = 0
                aDataPointsInfo.maxX = 0
                aDataPointsInfo.minY = 0
                aDataPointsInfo.maxY = 0
            End If
        End Sub

        ''' <summary>The file name with the loaded spectrum's number, time and filter.</summary>
        Public Overrides Function DataTitle() As String
            Dim filter As String = ""
            mRawFile.GetFilterForScanNum(mLoadedSpectrumNumber, filter)
            ' Time in seconds with two decimals: a scan at 1.5 min shows as 90.00 s.
            Return mFileName & ", scan " & mLoadedSpectrumNumber & ", " & derived_SpectrumNumber2RetentionTime(mLoadedSpectrumNumber).ToString("0.00") & " s, " & filter
        End Function

    End Class
End Namespace
