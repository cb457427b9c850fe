' Stand-in for the Finnegan spectrum display control: the ActiveX library XCALIBURDISPLAYSLib and
' its Windows Forms wrapper AxXCALIBURDISPLAYSLib, with only the members that frmFinneganSpectra
' and its designer use. AxXSpecDisplay is a plain UserControl: it paints each plot's spectrum over
' its whole width, from the lowest to the highest m/z of the data, as spikes or joined lines, and
' raises MouseMoveEvent and MouseUpEvent with the pixel x and y of the mouse.
Namespace XCALIBURDISPLAYSLib

    Public Enum XSpecPlottingStyles
        xpsSpikes
        xpsLines
    End Enum

    Public Class XSpectrum
        ''' <summary>A Double(,): row 0 the m/z, row 1 the intensity.</summary>
        Public Property Data As Object
    End Class

    Public Class XSpectrumClass
        Inherits XSpectrum
    End Class

    Public Class XSpecPlot
        Public Property Spectrum As XSpectrum
    End Class

End Namespace

Namespace AxXCALIBURDISPLAYSLib

    Public Class _IXSpecDisplayEvents_MouseMoveEvent
        Public x As Integer
        Public y As Integer
        Public Sub New(ByVal anX As Integer, ByVal aY As Integer)
            x = anX
            y = aY
        End Sub
    End Class

    Public Class _IXSpecDisplayEvents_MouseUpEvent
        Public x As Integer
        Public y As Integer
        Public Sub New(ByVal anX As Integer, ByVal aY As Integer)
            x = anX
            y = aY
        End Sub
    End Class

    Public Class AxXSpecDisplay
        Inherits UserControl
        Implements System.ComponentModel.ISupportInitialize

        Private mPlots As New List(Of XCALIBURDISPLAYSLib.XSpecPlot)

        Public Event MouseMoveEvent(ByVal sender As Object, ByVal e As _IXSpecDisplayEvents_MouseMoveEvent)
        Public Event MouseUpEvent(ByVal sender As Object, ByVal e As _IXSpecDisplayEvents_MouseUpEvent)

        ''' <summary>
        ''' This stub only stores OcxState and never uses it. An AxHost wrapper, by contrast, uses
        ''' it to restore the persisted state of the ActiveX control that the designer saved.
        ''' </summary>
        Public Property OcxState As AxHost.State
        Public Property MassDPs As Integer
        Public Property NoDataText As String = ""
        Public Property ActivePlot As Integer
        Public Property Plotting As XCALIBURDISPLAYSLib.XSpecPlottingStyles = XCALIBURDISPLAYSLib.XSpecPlottingStyles.xpsSpikes

        Public Sub New()
            BackColor = Color.White
            DoubleBuffered = True
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>Creates a plot, makes it the active one and returns it.</summary>
        Public Function Add(ByVal anIndex As Integer) As XCALIBURDISPLAYSLib.XSpecPlot
            Dim plot As New XCALIBURDISPLAYSLib.XSpecPlot
            mPlots.Add(plot)
            ActivePlot = mPlots.Count - 1
            Return plot
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            RaiseEvent MouseMoveEvent(Me, New _IXSpecDisplayEvents_MouseMoveEvent(e.X, e.Y))
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            RaiseEvent MouseUpEvent(Me, New _IXSpecDisplayEvents_MouseUpEvent(e.X, e.Y))
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim anyData As Boolean = False
            For Each plot As XCALIBURDISPLAYSLib.XSpecPlot In mPlots
                If plot.Spectrum Is Nothing OrElse plot.Spectrum.Data Is Nothing Then Continue For
                Dim data(,) As Double = CType(plot.Spectrum.Data, Double(,))
                Dim n As Integer = data.GetLength(1)
                If n = 0 Then Continue For
                anyData = True
                Dim minX As Double = Double.MaxValue, maxX As Double = Double.MinValue, maxY As Double = 0.0
                For i As Integer = 0 To n - 1
                    minX = Math.Min(minX, data(0, i))
                    maxX = Math.Max(maxX, data(0, i))
                    maxY = Math.Max(maxY, data(1, i))
                Next
                Dim xSpan As Double = If(maxX > minX, maxX - minX, 1.0)
                If maxY <= 0.0 Then maxY = 1.0
                Dim bottom As Single = Height - 1
                Dim points(n - 1) As PointF
                For i As Integer = 0 To n - 1
                    points(i) = New PointF(CSng((data(0, i) - minX) / xSpan * (Width - 1)), CSng(bottom - data(1, i) / maxY * (Height - 2)))
                Next
                If Plotting = XCALIBURDISPLAYSLib.XSpecPlottingStyles.xpsLines Then
                    If n > 1 Then e.Graphics.DrawLines(Pens.Blue, points)
                Else
                    For Each point As PointF In points
                        e.Graphics.DrawLine(Pens.Blue, point.X, bottom, point.X, point.Y)
                    Next
                End If
            Next
            If Not anyData Then
                e.Graphics.DrawString(NoDataText, Font, Brushes.Black, 2, 2)
            End If
        End Sub
    End Class

End Namespace
