' Stand-in for the Finnegan raw-file library XCALIBURFILESLib (a Windows COM library), with only
' the XRawfile members that betterFinneganRawDataFileHandling calls, shaped as that interface is.
' It reads the plain text raw-file format through StandInRawFile. Retention times are in minutes,
' and the scan filter text holds " ms " for an MS scan and " ms2 " for a fragment scan.
Namespace XCALIBURFILESLib

    Public Class XRawfile
        Private mFile As StandInRawFile

        Public Sub Open(ByVal szFileName As String)
            mFile = New StandInRawFile(szFileName)
        End Sub

        Public Sub Close()
            mFile = Nothing
        End Sub

        ''' <summary>The file holds one mass spectrometer controller, so nothing changes here.</summary>
        Public Sub SetCurrentController(ByVal nControllerType As Integer, ByVal nControllerNumber As Integer)
        End Sub

        Public Sub GetFirstSpectrumNumber(ByRef pnFirstSpectrum As Integer)
            pnFirstSpectrum = 1
        End Sub

        Public Sub GetLastSpectrumNumber(ByRef pnLastSpectrum As Integer)
            pnLastSpectrum = mFile.Scans.Count
        End Sub

        Public Sub RTFromScanNum(ByVal nScanNumber As Integer, ByRef pdRT As Double)
            pdRT = mFile.ScanTimeSecs(nScanNumber) / 60.0
        End Sub

        ''' <summary>The last scan at or before the time in minutes (the first when the time is before all).</summary>
        Public Sub ScanNumFromRT(ByVal dRT As Double, ByRef pnScanNumber As Integer)
            pnScanNumber = mFile.ScanAtOrBefore(dRT * 60.0)
        End Sub

        Public Sub GetFilterForScanNum(ByVal nScanNumber As Integer, ByRef pbstrFilter As String)
            Dim scan As StandInScan = mFile.Scans(nScanNumber - 1)
            If scan.MsOrder = 2 Then
                pbstrFilter = "+ c Full ms2 " & scan.PrecursorMZ.ToString("0.0000", System.Globalization.CultureInfo.InvariantCulture) & "@cid35.00"
            Else
                pbstrFilter = "+ p Full ms "
            End If
        End Sub

        Public Sub GetPrecursorMassForScanNum(ByVal nScanNumber As Integer, ByVal nMSOrder As Integer, ByRef pdPrecursorMass As Double)
            pdPrecursorMass = mFile.Scans(nScanNumber - 1).PrecursorMZ
        End Sub

        ''' <summary>
        ''' pvarMassList gets a Double(1, n - 1): row 0 the m/z, row 1 the intensity of the scan's
        ''' n points. The filter, cut-off, peak-count and centroid arguments are not used.
        ''' </summary>
        Public Sub GetMassListFromScanNum(ByRef pnScanNumber As Integer, ByVal bstrFilter As String, ByVal nIntensityCutoffType As Integer, _
                                          ByVal nIntensityCutoffValue As Integer, ByVal nMaxNumberOfPeaks As Integer, ByVal bCentroidResult As Integer, _
                                          ByRef pdCentroidPeakWidth As Double, ByRef pvarMassList As Object, ByRef pvarPeakFlags As Object, ByRef pnArraySize As Integer)
            Dim scan As StandInScan = mFile.Scans(pnScanNumber - 1)
            pnArraySize = scan.MZ.Count
            Dim massList(1, Math.Max(pnArraySize - 1, 0)) As Double
            For i As Integer = 0 To pnArraySize - 1
                massList(0, i) = scan.MZ(i)
                massList(1, i) = scan.Intensity(i)
            Next
            pvarMassList = massList
            pvarPeakFlags = Nothing
        End Sub
    End Class

End Namespace
