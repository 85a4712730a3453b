Imports NationalInstruments.UI
Imports NationalInstruments.UI.WindowsForms

''' <summary>
''' A chart off the screen for the printed report: its Hardcopy is the picture of what was plotted
''' last, ChartWidth wide and 380 high, which stays under the 410 that RPT_PrintPage keeps for a
''' chart. The program uses the forms' default instances.
''' </summary>
Public MustInherit Class HiddenChart
    Inherits System.Windows.Forms.Form

    Protected ReadOnly Graph As System.Windows.Forms.Control

    Protected Sub New(ByVal Graph As System.Windows.Forms.Control)
        Me.Graph = Graph
        Graph.Height = 380
        Controls.Add(Graph)
    End Sub

    Public WriteOnly Property ChartWidth As Integer
        Set(ByVal Value As Integer)
            Graph.Width = Value
        End Set
    End Property

    Public ReadOnly Property Hardcopy As Image
        Get
            Dim Picture As New Bitmap(Graph.Width, Graph.Height)
            Graph.DrawToBitmap(Picture, New Rectangle(0, 0, Graph.Width, Graph.Height))
            Return Picture
        End Get
    End Property
End Class

''' <summary>The loudness or loudness level curve of the report.</summary>
Public Class HiddenWaveformChart
    Inherits HiddenChart

    Public Sub New()
        MyBase.New(New WaveformGraph)
        CType(Graph, WaveformGraph).XAxes(0).Caption = "Time/s"
    End Sub

    Public WriteOnly Property YCaption As String
        Set(ByVal Value As String)
            CType(Graph, WaveformGraph).YAxes(0).Caption = Value
        End Set
    End Property

    ''' <summary>Plots the curve from 0 to its last X, and from 0 to 2% above its peak.</summary>
    Public Sub PlotY(ByVal Trace As Form1.Curve)
        With CType(Graph, WaveformGraph)
            .XAxes(0).Range = New Range(0, Trace.XArray(Trace.XArray.Length - 1))
            .YAxes(0).Range = New Range(0, 1.02 * Trace.YArray.Max())
            .PlotY(Trace.YArray, Trace.XArray(0), Trace.XArray(1) - Trace.XArray(0))
        End With
    End Sub
End Class

''' <summary>The specific loudness picture of the report.</summary>
Public Class HiddenIntensityChart
    Inherits HiddenChart

    Public Sub New()
        MyBase.New(New IntensityGraph)
        CType(Graph, IntensityGraph).XAxes(0).Caption = "Time/s"
    End Sub

    ''' <summary>The value shown in the top colour.</summary>
    Public WriteOnly Property ZRange As Double
        Set(ByVal Value As Double)
            CType(Graph, IntensityGraph).Plots(0).ColorScale.Range = New Range(0, Value)
        End Set
    End Property

    ''' <summary>Plots Data(time, band) with its last column at XMax and the bands at 0.5, 1.5, ...</summary>
    Public Sub Plot(ByVal Data(,) As Double, ByVal XMax As Double)
        With CType(Graph, IntensityGraph)
            .XAxes(0).Range = New Range(0, XMax)
            .Plots(0).Plot(Data, 0, XMax / Data.GetUpperBound(0), 0.5, 1)
        End With
    End Sub
End Class
