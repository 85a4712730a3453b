Public Class AnalyzerTests
    Implements IDisposable

    ''' <summary>The signal at the analyzer's input 1: a 1 kHz tone of 0.1 V peak.</summary>
    Private Shared ReadOnly Tone As String = WriteWav(48000, 16, 1.0, 0.1)

    ''' <summary>Its RMS level in dBV.</summary>
    Private Shared ReadOnly ToneLevel As Double = 20 * Math.Log10(0.1 * 32767 / 32768 / Math.Sqrt(2))

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts with the 0.1 V tone at the
    ''' input.
    ''' </summary>
    Public Sub New()
        Environment.SetEnvironmentVariable("UPX_INPUT1", Tone)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("UPX_INPUT1", Nothing)
    End Sub

    ''' <summary>The sensitivity of a microphone that gives the tone's RMS level at 94 dB SPL.</summary>
    Private Shared Function ExpectedSensitivity() As String
        ' Uses the same relation as the loading test, where a CalValue of -113.98 gives
        ' 10^(-20/20) V/Pa = 100.00 mV/Pa. With ToneLevel of about -23.01 dBV, this comes to about
        ' 70.5 mV/Pa.
        Return (1000 * 10 ^ ((ToneLevel - 94 + 93.98) / 20)).ToString("0.00") & " mV/Pa"
    End Function

    ''' <summary>A calibration file as calibration writes it: header, usage byte, CalValue.</summary>
    Friend Shared Function CalibrationFile(ByVal calValue As Double) As String
        ' The layout is the nine ASCII header characters, one zero byte, then CalValue as an
        ' 8-byte Double.
        Dim file As String = NewPath("MicCal.icl")
        Using writer As New BinaryWriter(System.IO.File.Create(file))
            writer.Write("RS_UPV_CL".ToCharArray())
            writer.Write(CByte(0))
            writer.Write(calValue)
        End Using
        Return file
    End Function

    <Fact>
    Public Sub CalibrationAtASetFrequencyCountsDownSavesTheFileAndShowsTheSensitivity()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            Control(Of CheckBox)(form, "CheckBox5").Checked = True
            Control(Of CheckBox)(form, "CheckBox4").Checked = True
            Control(Of NumericUpDown)(form, "NumericUpDown2").Value = 1
            Dim file As String = NewPath("MicCal.icl")
            ' The six answers pair in order with the six texts expected below. The empty answer is
            ' taken by the countdown box.
            dialogs.Add("94", "1000", "OK", "", file, "OK")
            Click(form, "Button3")
            Assert.Equal({"Calibration SPL in dBspl", "Calibration Frequency [Hz]", "Connect microphone to Analyzer input 1." & vbCrLf & "Insert microphone into calibrator and switch on calibrator.",
                          "Calibration starts in", "Save microphone calibration as", ExpectedSensitivity()}, dialogs.Seen)
            Assert.Equal(ExpectedSensitivity(), Control(Of TextBox)(form, "TextBox11").Text)
            Assert.Equal(file, Control(Of TextBox)(form, "TextBox2").Text)
            Assert.True(Control(Of Button)(form, "Button7").Enabled)
            ' The file reads back to the same sensitivity.
            Control(Of TextBox)(form, "TextBox11").Text = String.Empty
            ' The file is read back through the form's own private routine. The field is cleared
            ' first, so the assertion proves the text came from the file.
            CallMember(form, "ReadCalibration", file, CByte(1))
            Assert.Equal(ExpectedSensitivity(), Control(Of TextBox)(form, "TextBox11").Text)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub LoadingACalibrationFileShowsItsSensitivityAndEnablesStart()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' Start stays disabled until a calibration has been loaded or made.
            Assert.False(Control(Of Button)(form, "Button7").Enabled)
            dialogs.Add(CalibrationFile(-113.98))
            Click(form, "Button2")
            Assert.Equal("100.00 mV/Pa", Control(Of TextBox)(form, "TextBox11").Text)
            Assert.True(Control(Of Button)(form, "Button7").Enabled)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OnlineMeasurementOfACalibratedToneGivesItsLevel()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' Calibrated as 94 dB SPL, the tone is recorded in the 110 dB SPL range.
            dialogs.Add(CalibrationFile(ToneLevel - 94))
            Click(form, "Button2")
            Control(Of NumericUpDown)(form, "NumericUpDown4").Value = 110
            Control(Of NumericUpDown)(form, "NumericUpDown5").Value = 1
            dialogs.Add("OK")
            Click(form, "Button7")
            ' A precision of 0 compares the two values rounded to whole decimal units.
            Assert.Equal(94.0, OfflineTests.Number(form, "TextBox13"), 0)
            Assert.StartsWith("Full Scale: ", Control(Of Label)(form, "Label26").Text)
            Assert.Equal("Connect calibrated measurement microphone to analyzer input 1.", dialogs.Seen.Last())
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationStopsOnCancelAndReportsASilentInput()
        Using dialogs As New Dialogs("Cancel")
            Dim form As Form = Start(NewPath())
            ' The constructor's "Cancel" answers the first prompt, so the run stops there. The
            ' second run below gets fresh answers.
            Click(form, "Button3")
            Assert.Equal({"Calibration SPL in dBspl"}, dialogs.Seen)
            Environment.SetEnvironmentVariable("UPX_INPUT1", WriteWav(48000, 16, 1.0, 0))
            dialogs.Add("94", "OK", "OK")
            Click(form, "Button3")
            Assert.StartsWith("Level too small.", dialogs.Seen.Last())
            Assert.Equal(String.Empty, Control(Of TextBox)(form, "TextBox11").Text)
            Assert.False(Control(Of Button)(form, "Button7").Enabled)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OnlineMeasurementReportsAnOverloadAndCanBeCancelled()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            dialogs.Add(CalibrationFile(ToneLevel - 94))
            Click(form, "Button2")
            Control(Of CheckBox)(form, "CheckBox7").Checked = False
            ' The 94 dB SPL tone is past the 80 dB SPL range.
            Control(Of NumericUpDown)(form, "NumericUpDown4").Value = 80
            Click(form, "Button7")
            Assert.Equal("Select higher SPL range and try again!", dialogs.Seen.Last())
            Assert.Equal(String.Empty, Control(Of TextBox)(form, "TextBox13").Text)
            ' The same where the decimal separator is a comma.
            WithCommaDecimals(Sub() Click(form, "Button7"))
            Assert.Equal(2, dialogs.Seen.Where(Function(text) text = "Select higher SPL range and try again!").Count())
            Assert.Equal(String.Empty, Control(Of TextBox)(form, "TextBox13").Text)

            ' Cancel in the progress box half a second into a 20 s recording.
            Control(Of NumericUpDown)(form, "NumericUpDown4").Value = 110
            Control(Of NumericUpDown)(form, "NumericUpDown5").Value = 20
            ' After 500 ms the tick presses BreakButton on the progress form the program holds in
            ' Measurebox.
            Dim cancel As New Timer With {.Interval = 500}
            AddHandler cancel.Tick, Sub()
                                        cancel.Stop()
                                        Control(Of Button)(CType(GetMember(form, "Measurebox"), Form), "BreakButton").PerformClick()
                                    End Sub
            cancel.Start()
            Dim started As Integer = Environment.TickCount
            Click(form, "Button7")
            ' The run must end well before the 20 s recording would, and it must leave no result
            ' in m_ResultList.
            Assert.True(Environment.TickCount - started < 10000)
            Assert.Equal(0, CType(GetMember(form, "m_ResultList"), Collection).Count)
            form.Close()
        End Using
    End Sub

End Class
