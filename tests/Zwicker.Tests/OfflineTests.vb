Public Class OfflineTests

    ''' <summary>Chooses the WAV file with Button4 and calculates with Button1.</summary>
    Friend Shared Sub Calculate(ByVal form As Form, ByVal dialogs As Dialogs, ByVal wav As String)
        dialogs.Add(wav)
        Click(form, "Button4")
        Click(form, "Button1")
    End Sub

    Friend Shared Function Number(ByVal form As Form, ByVal textBox As String) As Double
        Return Val(Control(Of TextBox)(form, textBox).Text)
    End Function

    <Fact>
    Public Sub ChoosingAWavFileShowsItsDurationRateAndBlockSizes()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            dialogs.Add(WriteWav(44100, 24, 2.0, 0.1))
            Click(form, "Button4")
            Assert.Equal(2.0, Number(form, "TextBox12"), 3)
            Assert.Equal("44100", Control(Of TextBox)(form, "TextBox4").Text)
            Dim blockSizes As ComboBox = Control(Of ComboBox)(form, "comboBox_blockSize")
            Assert.Equal({441.0, 2205.0, 4410.0, 22050.0, 44100.0}, blockSizes.Items.Cast(Of Double)())
            Assert.Equal(4410.0, blockSizes.SelectedItem)
            Assert.True(Control(Of Button)(form, "Button1").Enabled)
            form.Close()
            Assert.Equal({"Zwicker audio file"}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub OfflineLoudnessRisesWithTheLevelAndIsPlotted()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            ' Full scale is 100 dB SPL: a tone at 0.1 of full scale is 80 dB, at 0.316 it is 90 dB.
            Calculate(form, dialogs, WriteWav(48000, 16, 2.0, 0.1))
            Dim soft As Double = Number(form, "TextBox1")
            Assert.Equal(80.0, Number(form, "TextBox13"), 0)
            Assert.EndsWith(" phon", Control(Of TextBox)(form, "TextBox13").Text)
            Dim curve As NationalInstruments.UI.WindowsForms.WaveformGraph = Control(Of NationalInstruments.UI.WindowsForms.WaveformGraph)(form, "WaveformGraph1")
            Assert.Equal("Loudness N/sone", curve.YAxes(0).Caption)
            Assert.Equal(2.0, curve.XAxes(0).Range.Maximum, 1)
            Assert.Equal(1.02 * soft, curve.YAxes(0).Range.Maximum, 0)
            Assert.True(Control(Of NationalInstruments.UI.WindowsForms.IntensityGraph)(form, "IntensityGraph1").Plots(0).ColorScale.Range.Maximum > 0)
            Assert.True(Control(Of Button)(form, "Button14").Enabled)

            Calculate(form, dialogs, WriteWav(48000, 16, 2.0, 0.316))
            Assert.Equal(90.0, Number(form, "TextBox13"), 0)
            Assert.True(Number(form, "TextBox1") > 1.8 * soft)
            form.Close()
            Assert.Equal(2, dialogs.Seen.Count)
        End Using
    End Sub

End Class
