''' <summary>
''' Progress dialog that stays on top. Callers fill in the text properties and call
''' StartProgressBar, and they must handle BreakMeasurement themselves, since the form does not
''' close on Cancel.
''' </summary>
Public Class Measuring
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Private _SequenceControl As Boolean = False
    Private _MeasurementDuration As Double
    Private StartInstance As Int64

    ''' <summary>
    ''' Break measurement click-Event
    ''' </summary>
    Public Event BreakMeasurement()
    ''' <summary>
    ''' Gets or sets the info text
    ''' </summary>
    ''' <value>Info Text</value>
    ''' <returns>Info Text</returns>
    ''' <remarks>Info Text</remarks>
    Public Property InfoText() As String
        Get
            Return Me.InfoLabel.Text
        End Get
        Set(ByVal Value As String)
            ' InfoLabel overlaps the measurement and iteration labels, so those two are hidden
            ' whenever an info text is set. An empty string hides all three.
            Me.InfoLabel.Text = Value
            Me.MeasurementLabel.Visible = False
            Me.IterationLabel.Visible = False
            Me.InfoLabel.Visible = Value <> String.Empty
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the measurement text
    ''' </summary>
    ''' <value>Measurement Text</value>
    ''' <returns>Measurement text</returns>
    Public Property MeasurementText() As String
        Get
            Return Me.MeasurementLabel.Text
        End Get
        Set(ByVal Value As String)
            ' The measurement and iteration labels do not overlap each other and can be shown
            ' together, but both replace the info text.
            Me.MeasurementLabel.Text = Value
            Me.InfoLabel.Visible = False
            Me.MeasurementLabel.Visible = Value <> String.Empty
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the iteration text
    ''' </summary>
    ''' <value>Iteration Text</value>
    ''' <returns>Iteration Text</returns>
    ''' <remarks>The iteration text is displayed beneath the main info text</remarks>
    Public Property IterationText() As String
        Get
            Return Me.IterationLabel.Text
        End Get
        Set(ByVal Value As String)
            Me.IterationLabel.Text = Value
            Me.InfoLabel.Visible = False 'iteration is an additional info
            Me.IterationLabel.Visible = Value <> String.Empty
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the measurement duration (in sec.)
    ''' </summary>
    ''' <value>Measurement duration</value>
    ''' <returns>Measurement duration</returns>
    ''' <remarks>The measurement duration is necessary to compute the progress</remarks>
    Public Property MeasurementDuration() As Double
        Get
            Return Me._MeasurementDuration
        End Get
        Set(ByVal Value As Double)
            Me._MeasurementDuration = Value
        End Set
    End Property
    ''' <summary>
    ''' Start the progress bar
    ''' </summary>
    Public Sub StartProgressBar()
        ' MeasurementDuration must be set before this call, because every tick divides by it.
        Me.Timer1.Start()
        Me.StartInstance = Environment.TickCount
        Me.ProgressBar1.Value = 0
        Me.ProgressBar1.Visible = True
    End Sub
    ''' <summary>
    ''' Break measurement - user event
    ''' </summary>
    ''' <param name="sender">event sender</param>
    ''' <param name="e">event parameters</param>
    Private Sub BreakButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BreakButton.Click
        RaiseEvent BreakMeasurement()
    End Sub
    ''' <summary>
    ''' Timer event - Refresh progress bar value
    ''' </summary>
    ''' <param name="sender">event sender</param>
    ''' <param name="e">event parameters</param>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Me.Visible = True Then ' Window visible ?
            ' Converts elapsed milliseconds into a percentage of the duration in seconds. For
            ' example, with a duration of 5 s and 2500 ms elapsed, 2500 / 50 = 50.
            Dim i As Integer = CInt((Environment.TickCount - Me.StartInstance) / (10 * _MeasurementDuration))
            ' The bar keeps its default maximum of 100. Once the full duration has passed, the bar
            ' resets, hides and stops.
            If i < 100 Then
                Me.ProgressBar1.Value = i
                Application.DoEvents()
            Else
                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Visible = False
                Me.Timer1.Stop()
            End If
        Else
            ' The timer stops once the form is hidden, so a closed dialog stops updating.
            Me.Timer1.Stop() ' Window closed
        End If
    End Sub

End Class
