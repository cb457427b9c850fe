' A form that shows part of a signal in a spectrum display control and lets the user zoom with the
' mouse. setZoomRange must run first: it sets the visible mass window and the outer limits for
' zooming, and it turns on mouse-move handling. updateData stores the signal, copies the samples
' whose Xsig lies in the window into the plot, and shows their largest Ysig. On mouse-up the
' window is halved or doubled around the clicked point, and updateData is called again with the
' stored signal. Holding only Ctrl switches between the zoom-in and zoom-out cursors.
Imports XCALIBURFILESLib
Imports XCALIBURDISPLAYSLib

Public Class frmFinneganSpectra

    Public Sub New(ByRef aRawFile As massSpectrometryBase.rawDataFileHandling)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        mRawFile = aRawFile

        AxXSpecDisplay1.MassDPs = 5

        ' This plot is the one that updateData fills on every redraw.
        mSpecPlot = AxXSpecDisplay1.Add(0)

        Dim aAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' The cursors load from embedded resources by manifest name, so renaming the .cur
        ' resources breaks this step.
        mZoomInCursor = New Cursor(aAssembly.GetManifestResourceStream("ZoomIn.cur"))
        mZoomOutCursor = New Cursor(aAssembly.GetManifestResourceStream("ZoomOut.cur"))

    End Sub

#Region " Spectrum display properties and code. "
    Private mRawFile As massSpectrometryBase.rawDataFileHandling
    Private mSpecPlot As XSpecPlot
    Private mSignal As ArrayList
    ''' <summary>
    ''' Stays True until setZoomRange runs, and mouse moves are ignored while it is True.
    ''' </summary>
    Private mStartingUp As Boolean = True

    Private mZoomInCursor As Cursor
    Private mZoomOutCursor As Cursor
    ''' <summary>
    ''' Set by zoomCursorSet and read on mouse-up to choose between halving and doubling the range.
    ''' </summary>
    Private mToZoomIn As Boolean = True

    Private mStartMass, mEndMass As Double
    ''' <summary>
    ''' These are the outer limits that zooming out cannot pass.
    ''' </summary>
    Private mInitialStartMass, mInitialEndMass As Double

    Private Sub btnXYZ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MsgBox("Clicked XYZ..... Bye.")
    End Sub

    Private Sub btnTest1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTest1.Click
        AxXSpecDisplay1.NoDataText = "No fuel left for the MSQuant'ers"

        Dim anInitialPlotIndex As Integer = AxXSpecDisplay1.ActivePlot

        Dim aTypeString As String
        Dim aType As System.Type

        aType = AxXSpecDisplay1.GetType()
        aTypeString = aType.ToString()

        Dim aPlot As Object
        aPlot = AxXSpecDisplay1.Add(0)
        Dim aSpecPlot As XSpecPlot = CType(aPlot, XSpecPlot)

        Dim aFile As massSpectrometryBase.betterFinneganRawDataFileHandling = CType(mRawFile, massSpectrometryBase.betterFinneganRawDataFileHandling)
        Dim aSpectrum As XSpectrum = New XSpectrum

        Dim aData(,) As Double = New Double(9, 3) {}
        aData(0, 0) = 135.0909090936184
        aData(0, 1) = 135.1818181872368
        aData(0, 2) = 135.27272728085518
        aData(0, 3) = 135.36363637447357
        aData(1, 0) = 0.7082377076148987
        aData(1, 1) = 0.09703763574361801
        aData(1, 2) = 0.6082377076148987
        aData(1, 3) = 0.5082377076148987
        aSpectrum.Data = aData

        aSpecPlot.Spectrum = aSpectrum

        Dim tempType As Type
        Dim aTypeXString As String
        Dim aClassGUID As Guid
        Dim aName As String

        tempType = aPlot.GetType()
        aTypeXString = tempType.ToString()
        aClassGUID = tempType.GUID
        aName = aPlot.GetType.Name


        Dim anActivePlotIndex As Integer
        anActivePlotIndex = AxXSpecDisplay1.ActivePlot

        Dim speechHandle As Type = Type.GetTypeFromProgID("SAPI.SpVoice")

    End Sub

    ''' <summary>Load a frmFinneganSpectra with a signal.</summary>
    ''' 
    Public Sub updateData(ByRef aSignal As ArrayList)
        mSignal = aSignal

        ' Find indices that bounds the mass-range (and ignore the outliers.)

        Dim aNumberSamples As Integer
        aNumberSamples = mSignal.Count

        Dim lastSampleIndex As Integer = aNumberSamples - 1

        Dim aSignalStruct1 As massSpectrometryBase.signalStructure
        Dim anXsigValue As Double
        Dim i As Integer
        Dim startIndex, endIndex As Integer
        Dim startFound As Boolean = False

        ' With no sample inside the range, endIndex stays one below startIndex and none is plotted.
        startIndex = 0
        endIndex = -1
        ' This scan assumes the samples are sorted by ascending Xsig, because it stops at the
        ' first sample past mEndMass. For example, with Xsig 100, 101, 102, 103 and a window of
        ' 100.5 to 102.5, startIndex is 1 and endIndex is 2.
        For i = 0 To lastSampleIndex
            aSignalStruct1 = CType(mSignal.Item(i), massSpectrometryBase.signalStructure)  ' Array of type signalStructure[]

            anXsigValue = aSignalStruct1.Xsig

            If anXsigValue >= mStartMass Then
                If Not startFound Then
                    startIndex = i
                    ' If the first sample at or above mStartMass already lies past mEndMass,
                    ' endIndex stays at startIndex - 1 and the selection is empty.
                    endIndex = i - 1
                    startFound = True
                End If
                If anXsigValue <= mEndMass Then
                    endIndex = i
                Else
                    ' As soon as the X (RT) is over the mark, then quit. 
                    Exit For
                End If
            End If
        Next i

        Trace.Assert(endIndex >= startIndex - 1, "PIL ASSERT. endIndex >= startIndex - 1, in updateData()/frmFinneganSpectra.vb.")

        Dim totalNumberOfSamplesOverDefinedInterval As Integer
        ' An empty selection gives 0 here, and the plot then holds only the two edge points.
        totalNumberOfSamplesOverDefinedInterval = endIndex - startIndex + 1


        ' Allocate this array to store "N+2" values, because by definition 
        ' they always start and end in vector elements 0 and N+1. 
        Dim aSubSampledSignal(,) As Double
        ' In the example above, 2 samples give 4 columns (xdim = 3): column 0 is 100.5, columns 1
        ' and 2 are the samples, and column 3 is 102.5.
        Dim subSampledSignalNumberOfValidElements As Integer = totalNumberOfSamplesOverDefinedInterval + 2

        Dim xdim As Integer = subSampledSignalNumberOfValidElements - 1
        ' Only rows 0 (x) and 1 (y) are filled, and the other rows keep their default zeros.
        ReDim aSubSampledSignal(9, xdim)

        aSubSampledSignal(0, 0) = mStartMass
        ' Near-zero edge points pin the first and last plotted x values to the window bounds.
        aSubSampledSignal(1, 0) = 1.0E-09
        aSubSampledSignal(0, xdim) = mEndMass
        aSubSampledSignal(1, xdim) = 1.0E-09


        Dim j As Integer = 1

        ' If no sample is selected, yMax keeps this value and the label shows it.
        Dim yMax As Double = -1.0E+9

        Dim aSignalStruct2 As massSpectrometryBase.signalStructure

        For i = startIndex To endIndex

            aSignalStruct2 = CType(mSignal.Item(i), massSpectrometryBase.signalStructure)  ' Array of type signalStructure[]

            Dim ySig As Double = aSignalStruct2.Ysig
            If ySig > yMax Then
                yMax = ySig
            End If

            aSubSampledSignal(0, j) = aSignalStruct2.Xsig
            aSubSampledSignal(1, j) = ySig

            j = j + 1
        Next i


        Dim aSpectrum As XSpectrum = New XSpectrumClass()

        aSpectrum.Data = aSubSampledSignal

        mSpecPlot.Spectrum = aSpectrum


        ' Set the maximum Y-value: 
        lblMaxValue.Text = "Maximum: " & yMax.ToString("0.0")

        ' Draw the plot in our window:
        AxXSpecDisplay1.Refresh()

    End Sub

    Public Sub setZoomRange(ByVal aStartMass As Double, ByVal anEndMass As Double)

        If mStartingUp Then
            mStartingUp = False
        End If

        mStartMass = aStartMass
        mEndMass = anEndMass

        ' The zoom-out limits are 10 mass units beyond each end of the requested window.
        mInitialStartMass = aStartMass - 10
        mInitialEndMass = anEndMass + 10

    End Sub

    Public Sub setSpectrumTitle(ByVal aTitle As String)
        Me.Text = aTitle
    End Sub

#End Region

    Private Sub frmFinneganSpectra_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' The comparison is True only when Ctrl is the sole modifier held, so Ctrl+Shift still
        ' gives the zoom-in cursor.
        zoomCursorSet((Control.ModifierKeys = Keys.Control))

    End Sub

    Private Sub zoomCursorSet(ByVal aZoomOut As Boolean)
        If aZoomOut Then
            Cursor.Current = mZoomOutCursor
            mToZoomIn = False
        Else
            Cursor.Current = mZoomInCursor
            mToZoomIn = True
        End If
    End Sub

    Private Sub AxXSpecDisplay1_MouseMoveEvent(ByVal sender As Object, ByVal anEvent As AxXCALIBURDISPLAYSLib._IXSpecDisplayEvents_MouseMoveEvent) Handles AxXSpecDisplay1.MouseMoveEvent
        If mStartingUp Then
            Exit Sub
        End If

        zoomCursorSet((Control.ModifierKeys = Keys.Control))
    End Sub

    Private Sub AxXSpecDisplay1_MouseUpEvent(ByVal sender As Object, ByVal anEvent As AxXCALIBURDISPLAYSLib._IXSpecDisplayEvents_MouseUpEvent) Handles AxXSpecDisplay1.MouseUpEvent

        Dim aRange As Double = mEndMass - mStartMass
        Dim aWidth As Double = Me.AxXSpecDisplay1.Size.Width

        ' The pixel x is mapped linearly onto the current window. For example, with the window at
        ' 100 to 200, a width of 500 and a click at x = 250, the center is 150.
        Dim aCenter As Double = anEvent.x / aWidth * aRange + mStartMass

        ' Zoom in:
        '   => Decrease the interval that we look at. 
        ' Zoom out:
        '   => Increase the interval that we look at. 

        Dim aNewRange As Double

        If mToZoomIn Then
            ' In the example above, zooming in gives a range of 50 and a window of 125 to 175.
            aNewRange = 0.5 * aRange
        Else
            aNewRange = 2.0 * aRange
        End If


        Dim aHalfNewRange As Double = 0.5 * aNewRange
        Dim aNewStartMass As Double = aCenter - aHalfNewRange
        Dim aNewEndMass As Double = aCenter + aHalfNewRange

        ' Make sure that the interval does not go outside the initial interval: 
        If aNewStartMass < mInitialStartMass Then
            aNewStartMass = mInitialStartMass
        End If

        If aNewEndMass > mInitialEndMass Then
            aNewEndMass = mInitialEndMass
        End If

        mStartMass = aNewStartMass
        mEndMass = aNewEndMass

        ' Re-draw the plot:
        Me.updateData(mSignal)


    End Sub


    Private Sub chkLines_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLines.CheckedChanged
        If chkLines.Checked Then
            AxXSpecDisplay1.Plotting = XSpecPlottingStyles.xpsLines
        Else
            AxXSpecDisplay1.Plotting = XSpecPlottingStyles.xpsSpikes
        End If
        ' The display is refreshed so the new plotting style shows at once.
        AxXSpecDisplay1.Refresh()
    End Sub


End Class
