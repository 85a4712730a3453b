Public Class Probe
    <Fact>
    Public Sub Look()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            OfflineTests.Calculate(form, dialogs, WriteWav(48000, 16, 1.0, 0.01, 0.1, 0.03))
            Dim t = Environment.TickCount
            Do While Environment.TickCount - t < 6000
                Application.DoEvents() : Threading.Thread.Sleep(20)
            Loop
            form.Close()
        End Using
    End Sub
End Class
