''' <summary>
''' Shows the seconds left of Count, counting down from when it is shown, and closes itself at
''' zero.
''' </summary>
Public Class CountDown

    Private SecondsLeft As Integer

    Public Property Count As Integer

    Public Sub Start()
        SecondsLeft = Count
        SecondsLabel.Text = SecondsLeft.ToString()
        Timer1.Start()
    End Sub

    Private Sub CountDown_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Start()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' A closed dialog has nothing left to count.
        If Not Visible Then
            Timer1.Stop()
            Return
        End If
        SecondsLeft -= 1
        SecondsLabel.Text = SecondsLeft.ToString()
        If SecondsLeft <= 0 Then
            Timer1.Stop()
            Close()
        End If
    End Sub

End Class
