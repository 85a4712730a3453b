' Stand-in for the National Instruments graph controls (NationalInstruments.UI and
' NationalInstruments.UI.WindowsForms), which can't be had here. It holds only the members that
' the program calls; each control draws what it was given within its ranges.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Namespace Global.NationalInstruments.UI

    Public Class Range
        Public Sub New(ByVal minimum As Double, ByVal maximum As Double)
            Me.Minimum = minimum
            Me.Maximum = maximum
        End Sub

        Public ReadOnly Property Minimum As Double
        Public ReadOnly Property Maximum As Double

        ''' <summary>Where a value lies in the range: 0 at Minimum, 1 at Maximum.</summary>
        Friend Function Fraction(ByVal value As Double) As Double
            If Maximum = Minimum Then Return 0
            Return (value - Minimum) / (Maximum - Minimum)
        End Function
    End Class

    Public Class Scale
        Public Property Range As New Range(0, 10)
    End Class

    Public Class Axis
        Inherits Scale
        Public Property Caption As String = String.Empty
    End Class

    Public Class XAxis
        Inherits Axis
    End Class

    Public Class YAxis
        Inherits Axis
    End Class

    Public Class IntensityAxis
        Inherits Axis
    End Class

End Namespace

Namespace Global.NationalInstruments.UI.WindowsForms

    ''' <summary>
    ''' Draws the plot frame, the range limits and captions of both axes; the plot itself goes
    ''' inside PlotArea.
    ''' </summary>
    Public MustInherit Class GraphBase
        Inherits Control

        Protected Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Protected ReadOnly Property PlotArea As Rectangle
            Get
                Return New Rectangle(60, 10, Math.Max(1, Width - 75), Math.Max(1, Height - 50))
            End Get
        End Property

        Protected Sub DrawFrame(ByVal g As Graphics, ByVal x As Axis, ByVal yRange As Range, ByVal yCaption As String)
            Dim area As Rectangle = PlotArea
            Using brush As New SolidBrush(ForeColor)
                g.DrawString(x.Range.Minimum.ToString("G4"), Font, brush, area.Left, area.Bottom + 2)
                Dim maxText As String = x.Range.Maximum.ToString("G4")
                g.DrawString(maxText, Font, brush, area.Right - g.MeasureString(maxText, Font).Width, area.Bottom + 2)
                g.DrawString(x.Caption, Font, brush, area.Left + area.Width \ 2 - g.MeasureString(x.Caption, Font).Width / 2, area.Bottom + 18)
                maxText = yRange.Maximum.ToString("G4")
                g.DrawString(maxText, Font, brush, area.Left - g.MeasureString(maxText, Font).Width, area.Top)
                Dim minText As String = yRange.Minimum.ToString("G4")
                g.DrawString(minText, Font, brush, area.Left - g.MeasureString(minText, Font).Width, area.Bottom - Font.Height)
                Dim state As GraphicsState = g.Save()
                g.TranslateTransform(2, area.Top + area.Height \ 2 + g.MeasureString(yCaption, Font).Width / 2)
                g.RotateTransform(-90)
                g.DrawString(yCaption, Font, brush, 0, 0)
                g.Restore(state)
            End Using
            g.DrawRectangle(Pens.Gray, area)
        End Sub
    End Class

    Public Class XYGraph
        Inherits GraphBase

        Public ReadOnly Property XAxes As New List(Of XAxis) From {New XAxis}
        Public ReadOnly Property YAxes As New List(Of YAxis) From {New YAxis}
    End Class

    Public Class WaveformGraph
        Inherits XYGraph

        Private _data() As Double = New Double() {}
        Private _start, _increment As Double

        ''' <summary>Plots data against evenly spaced X values: start, start + increment, ...</summary>
        Public Sub PlotY(ByVal data() As Double, ByVal start As Double, ByVal increment As Double)
            _data = CType(data.Clone(), Double())
            _start = start
            _increment = increment
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim area As Rectangle = PlotArea
            DrawFrame(e.Graphics, XAxes(0), YAxes(0).Range, YAxes(0).Caption)
            If _data.Length < 2 Then Return
            Dim points(_data.Length - 1) As PointF
            For i As Integer = 0 To _data.Length - 1
                Dim xFraction As Double = XAxes(0).Range.Fraction(_start + i * _increment)
                Dim yFraction As Double = YAxes(0).Range.Fraction(_data(i))
                points(i) = New PointF(CSng(area.Left + area.Width * xFraction), CSng(area.Bottom - area.Height * yFraction))
            Next
            Dim state As GraphicsState = e.Graphics.Save()
            e.Graphics.SetClip(area)
            e.Graphics.DrawLines(Pens.Blue, points)
            e.Graphics.Restore(state)
        End Sub
    End Class

    Public Class IntensityGraph
        Inherits GraphBase

        Public Sub New()
            Plots = New List(Of IntensityPlot) From {New IntensityPlot(Me)}
        End Sub

        Public ReadOnly Property XAxes As New List(Of IntensityAxis) From {New IntensityAxis}
        Public ReadOnly Property Plots As List(Of IntensityPlot)

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim plot As IntensityPlot = Plots(0)
            Dim area As Rectangle = PlotArea
            DrawFrame(e.Graphics, XAxes(0), plot.YRange, String.Empty)
            If plot.Data Is Nothing Then Return
            Dim xRange As Range = XAxes(0).Range
            Dim state As GraphicsState = e.Graphics.Save()
            e.Graphics.SetClip(area)
            For i As Integer = 0 To plot.Data.GetUpperBound(0)
                Dim left As Double = area.Left + area.Width * xRange.Fraction(plot.XStart + (i - 0.5) * plot.XIncrement)
                Dim right As Double = area.Left + area.Width * xRange.Fraction(plot.XStart + (i + 0.5) * plot.XIncrement)
                For j As Integer = 0 To plot.Data.GetUpperBound(1)
                    Dim top As Double = area.Bottom - area.Height * plot.YRange.Fraction(plot.YStart + (j + 0.5) * plot.YIncrement)
                    Dim bottom As Double = area.Bottom - area.Height * plot.YRange.Fraction(plot.YStart + (j - 0.5) * plot.YIncrement)
                    Using brush As New SolidBrush(plot.ColorOf(plot.Data(i, j)))
                        e.Graphics.FillRectangle(brush, CSng(left), CSng(top), CSng(Math.Max(1, right - left)), CSng(Math.Max(1, bottom - top)))
                    End Using
                Next
            Next
            e.Graphics.Restore(state)
        End Sub
    End Class

    ''' <summary>
    ''' One matrix of values: the first index runs along X, the second along Y; ColorScale maps a
    ''' value from blue (Minimum) to red (Maximum).
    ''' </summary>
    Public Class IntensityPlot
        Private ReadOnly _graph As IntensityGraph

        Friend Sub New(ByVal graph As IntensityGraph)
            _graph = graph
        End Sub

        Public Property ColorScale As New Scale
        Friend Property Data As Double(,)
        Friend Property XStart As Double
        Friend Property XIncrement As Double
        Friend Property YStart As Double
        Friend Property YIncrement As Double

        Friend ReadOnly Property YRange As Range
            Get
                If Data Is Nothing Then Return New Range(0, 1)
                Return New Range(YStart - YIncrement / 2, YStart + (Data.GetUpperBound(1) + 0.5) * YIncrement)
            End Get
        End Property

        Public Sub Plot(ByVal data(,) As Double, ByVal xStart As Double, ByVal xIncrement As Double, ByVal yStart As Double, ByVal yIncrement As Double)
            Me.Data = CType(data.Clone(), Double(,))
            Me.XStart = xStart
            Me.XIncrement = xIncrement
            Me.YStart = yStart
            Me.YIncrement = yIncrement
            _graph.Invalidate()
        End Sub

        Friend Function ColorOf(ByVal value As Double) As Color
            Dim f As Double = Math.Min(1, Math.Max(0, ColorScale.Range.Fraction(value)))
            Return Color.FromArgb(CInt(255 * f), 0, CInt(255 * (1 - f)))
        End Function
    End Class

End Namespace
