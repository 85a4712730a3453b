''' <summary>
''' Drives the program's offline loudness calculation through its own buttons, using generated tones
''' of known level, and checks the shown results, plots, exports and error messages. Each test
''' starts the form on a fresh temporary working folder inside a Dialogs object. It queues the WAV
''' path as the answer for the file dialog, then raises Click on the buttons by name. Calculate and
''' CancelNextRun are shared with ReportTests. CancelNextRun must wrap the step that starts a run,
''' because its handler acts only when the progress box becomes visible. Results are read back
''' through Number, which takes the leading number of a text box.
''' </summary>
Public Class OfflineTests

    ''' <summary>Chooses the WAV file with Button4 and calculates with Button1.</summary>
    Friend Shared Sub Calculate(ByVal form As Form, ByVal dialogs As Dialogs, ByVal wav As String)
        ' The path is queued before the click because the file dialog opens modally inside Click,
        ' and the Dialogs timer answers it from that queue.
        dialogs.Add(wav)
        Click(form, "Button4")
        Click(form, "Button1")
    End Sub

    ''' <summary>Does the step, pressing Cancel as soon as the progress box shows.</summary>
    Friend Shared Sub CancelNextRun(ByVal form As Form, ByVal [step] As Action)
        ' The handler stays on the form's progress box for the length of the step, and pressing
        ' BreakButton as the box appears cancels that run.
        Dim box As Form = CType(GetMember(form, "Measurebox"), Form)
        Dim cancel As EventHandler = Sub() If box.Visible Then Control(Of Button)(box, "BreakButton").PerformClick()
        AddHandler box.VisibleChanged, cancel
        Try
            [step]()
        Finally
            ' Removed in Finally, so later runs on the same form aren't cancelled, even after a
            ' failing step.
            RemoveHandler box.VisibleChanged, cancel
        End Try
    End Sub

    ''' <summary>
    ''' Val reads only the leading number, so a unit such as " phon" is ignored, the decimal point
    ''' doesn't depend on the culture, and "---" gives 0.
    ''' </summary>
    Friend Shared Function Number(ByVal form As Form, ByVal textBox As String) As Double
        Return Val(Control(Of TextBox)(form, textBox).Text)
    End Function

    <Fact>
    Public Sub ChoosingAWavFileShowsItsDurationRateAndBlockSizes()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' Two seconds at 44100 Hz are 88200 samples, so the duration box shows 2.0 and the
            ' rate box shows 44100.
            dialogs.Add(WriteWav(44100, 24, 2.0, 0.1))
            Click(form, "Button4")
            Assert.Equal(2.0, Number(form, "TextBox12"), 3)
            Assert.Equal("44100", Control(Of TextBox)(form, "TextBox4").Text)
            Dim blockSizes As ComboBox = Control(Of ComboBox)(form, "comboBox_blockSize")
            ' The offered block sizes are 0.01, 0.05, 0.1, 0.5 and 1 second of samples at this
            ' rate, and 0.1 s (4410) is selected.
            Assert.Equal({441.0, 2205.0, 4410.0, 22050.0, 44100.0}, blockSizes.Items.Cast(Of Double)())
            Assert.Equal(4410.0, blockSizes.SelectedItem)
            Assert.True(Control(Of Button)(form, "Button1").Enabled)
            form.Close()
            ' Only the file dialog's title is seen, so loading the file raised no message.
            Assert.Equal({"Zwicker audio file"}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub OfflineLoudnessRisesWithTheLevelAndIsPlotted()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' Full scale is 100 dB SPL: a tone at 0.1 of full scale is 80 dB, at 0.316 it is 90 dB.
            Calculate(form, dialogs, WriteWav(48000, 16, 2.0, 0.1))
            ' The sone value of the 80 dB tone is kept as the reference for the louder tone and
            ' for the axis.
            Dim soft As Double = Number(form, "TextBox1")
            Assert.Equal(80.0, Number(form, "TextBox13"), 0)
            Assert.EndsWith(" phon", Control(Of TextBox)(form, "TextBox13").Text)
            Dim curve As NationalInstruments.UI.WindowsForms.WaveformGraph = Control(Of NationalInstruments.UI.WindowsForms.WaveformGraph)(form, "WaveformGraph1")
            Assert.Equal("Loudness N/sone", curve.YAxes(0).Caption)
            Assert.Equal(2.0, curve.XAxes(0).Range.Maximum, 1)
            ' The y axis ends 2% above the shown loudness, checked to whole sone.
            Assert.Equal(1.02 * soft, curve.YAxes(0).Range.Maximum, 0)
            Dim picture As NationalInstruments.UI.WindowsForms.IntensityGraph = Control(Of NationalInstruments.UI.WindowsForms.IntensityGraph)(form, "IntensityGraph1")
            Assert.True(picture.Plots(0).ColorScale.Range.Maximum > 0)
            ' Two seconds are twenty whole blocks: the picture ends with the recording.
            Assert.Equal(2.0, picture.XAxes(0).Range.Maximum, 1)
            Assert.True(Control(Of Button)(form, "Button14").Enabled)

            ' The same form is reused, so the new file's result replaces the previous one.
            Calculate(form, dialogs, WriteWav(48000, 16, 2.0, 0.316))
            Assert.Equal(90.0, Number(form, "TextBox13"), 0)
            ' Ten phon more roughly doubles the sone value, and 1.8 leaves room below 2.
            Assert.True(Number(form, "TextBox1") > 1.8 * soft)
            ' 8-bit; its last block of 4000 samples gives 41 values, 541 in all.
            Calculate(form, dialogs, WriteWav(48000, 8, 52000 / 48000, 0.1))
            ' 52000 samples at 48 kHz are ten whole 4800-sample blocks plus 4000 samples. At 500
            ' values a second (96 samples each), these give 500 + 41 values, so the curve ends at
            ' 541 × 0.002 = 1.082 s.
            Assert.Equal(80.0, Number(form, "TextBox13"), 0)
            Assert.Equal(1.082, curve.XAxes(0).Range.Maximum, 3)

            ' A recording of almost nine minutes is plotted too.
            Calculate(form, dialogs, WriteWav(8000, 16, 530, 0.1))
            ' 530 s at 8 kHz give 265000 values at 500 a second, and the x axis still reaches the
            ' full length.
            Assert.Equal(530.0, curve.XAxes(0).Range.Maximum, 0)
            form.Close()
            ' Four file dialogs were seen and no message box.
            Assert.Equal(4, dialogs.Seen.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingWithAutomaticStartCalculatesAtOnce()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' With this box checked, choosing the file runs the calculation without Button1, so 80
            ' phon is shown right after the file dialog.
            Control(Of CheckBox)(form, "StartAutomaticallyCheckBox").Checked = True
            dialogs.Add(WriteWav(44100, 24, 1.0, 0.1))
            Click(form, "Button4")
            Assert.Equal(80.0, Number(form, "TextBox13"), 0)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheCurveSwitchesBetweenSoneAndPhon()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            Calculate(form, dialogs, WriteWav(48000, 16, 1.0, 0.1))
            ' The same result is redrawn in phon, with the axis ending 2% above 80.
            Control(Of RadioButton)(form, "RadioButton_phon").Checked = True
            Dim curve As NationalInstruments.UI.WindowsForms.WaveformGraph = Control(Of NationalInstruments.UI.WindowsForms.WaveformGraph)(form, "WaveformGraph1")
            Assert.Equal("Loudness level LN/Phon", curve.YAxes(0).Caption)
            Assert.Equal(1.02 * 80, curve.YAxes(0).Range.Maximum, 0)
            Control(Of RadioButton)(form, "RadioButton_sone").Checked = True
            Assert.Equal("Loudness N/sone", curve.YAxes(0).Caption)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ANewPercentileRecomputesBothResults()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' One second at 60 dB, then one at 80 dB.
            Calculate(form, dialogs, WriteWav(48000, 16, 1.0, 0.01, 0.1))
            ' With the starting percentile, the result is that of the louder second.
            Assert.Equal(80.0, Number(form, "TextBox13"), 0)
            Dim loud As Double = Number(form, "TextBox1")
            ' Changing the percentile recalculates both text boxes. The value exceeded 90% of the
            ' time lies in the quiet second, at 60 phon, and 20 phon less is well under a third of
            ' the sone value.
            Control(Of NumericUpDown)(form, "NumericUpDown1").Value = 90
            Assert.Equal(60.0, Number(form, "TextBox13"), 0)
            Assert.True(Number(form, "TextBox1") < loud / 3)

            ' A refresh cancelled in its progress box shows "---"; the next change runs again.
            CancelNextRun(form, Sub() Control(Of NumericUpDown)(form, "NumericUpDown1").Value = 50)
            Assert.Equal("---", Control(Of TextBox)(form, "TextBox1").Text)
            ' A cancelled refresh doesn't block the next one: at 10% the louder second is reported
            ' again.
            Control(Of NumericUpDown)(form, "NumericUpDown1").Value = 10
            Assert.Equal(80.0, Number(form, "TextBox13"), 0)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesOneRowPerValueAsTextOrCsv()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' Before any calculation, export only shows a message.
            Click(form, "Button5")
            Assert.Equal({"No Measurement executed!"}, dialogs.Seen)
            Calculate(form, dialogs, WriteWav(48000, 16, 1.0, 0.1))

            Dim text As String = NewPath("LoudnessData.txt")
            ' Without "|n" the dialog's file type is left as it is, and the file written is
            ' tab-separated.
            dialogs.Add(text)
            Click(form, "Button5")
            Dim lines() As String = File.ReadAllLines(text)
            Assert.Equal("Timestamp [s]" & vbTab & "Loudness level [phon]" & vbTab & "Loudness [sone]", lines(0))
            ' One second at 500 values a second.
            Assert.Equal(501, lines.Length)
            ' Row 500 is the last value, at 1.000 s with three decimals.
            Dim last() As String = lines(500).Split(vbTab(0))
            Assert.Equal("1.000", last(0))
            Assert.Equal(80.0, CDbl(last(1)), 0)

            ' Written where the decimal separator is a comma.
            Control(Of CheckBox)(form, "CheckBox1").Checked = True
            Dim csv As String = NewPath("LoudnessData.csv")
            ' "|2" picks the second entry of the dialog's first combo box, the CSV type.
            dialogs.Add(csv & "|2")
            WithCommaDecimals(Sub() Click(form, "Button5"))
            lines = File.ReadAllLines(csv)
            ' Under de-DE the file still separates fields with commas and writes numbers with a
            ' point, as the header's last entry "20.5" shows.
            Assert.Equal(25, lines(0).Split(","c).Length)
            Assert.Equal("20.5", lines(0).Split(","c).Last())
            Assert.Equal(501, lines.Length)
            Dim row() As String = lines(250).Split(","c)
            Assert.Equal(25, row.Length)
            ' The bands add up to the loudness.
            Assert.Equal(CDbl(row(2)), row.Skip(4).Sum(Function(v) CDbl(v)), 2)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnEmptyWavOrAFileThatIsNoWavIsReported()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' With no amplitudes, the data chunk holds zero bytes.
            Calculate(form, dialogs, WriteWav(48000, 16, 0))
            Assert.Equal("Empty Wave File!", dialogs.Seen.Last())
            Dim text As String = NewPath("notes.wav")
            File.WriteAllText(text, "not a wave file")
            dialogs.Add(text)
            Click(form, "Button4")
            ' A text file makes the reader fail at its header.
            Assert.Equal("Audio test file can not be opened.", dialogs.Seen.Last())
            ' The file is not held open, and a start on it ends with the same message.
            File.WriteAllText(text, "still not a wave file")
            ' Button1 uses the chosen file without asking again, so the five entries are two file
            ' dialogs and three messages.
            Click(form, "Button1")
            Assert.Equal(5, dialogs.Seen.Count)
            Assert.Equal("Audio test file can not be opened.", dialogs.Seen.Last())
            form.Close()
        End Using
    End Sub

End Class
