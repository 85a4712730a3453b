Public Class StartTests

    <Fact>
    Public Sub FirstStartFillsTheWorkingFolderAndShowsTheWindow()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(folder)
            Assert.True(form.Visible)
            Assert.True(File.Exists(Path.Combine(folder, "Setup.txt")))
            Assert.True(File.Exists(Path.Combine(folder, "Setups", "REC.set")))
            Assert.True(Directory.Exists(Path.Combine(folder, "Profiles")))
            Assert.Equal({"UPV_Zwicker-Loudness_VER", "1.0.0.0"}, File.ReadAllLines(Path.Combine(folder, "Version.Inf")))
            Assert.Equal("Version 1.0.0.0", Control(Of Label)(form, "Label16").Text)
            Assert.True(CBool(GetMember(form, "_UPVConnected")))
            form.Close()
            Assert.Empty(dialogs.Seen)
        End Using
    End Sub

End Class
