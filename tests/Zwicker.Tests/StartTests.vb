''' <summary>
''' Checks what starting and exiting the program do to its working folder and settings, and how the
''' window lays itself out. Each test makes a fresh temporary folder and starts the form on it
''' through Start, which points the working directory and settings file there before the form shows.
''' Prompts raised at start are answered through a Dialogs object, whose Seen list is checked at the
''' end. StartAndEdit gives a folder already filled by a first start, with one file then changed, to
''' test the checks a later start makes.
''' </summary>
Public Class StartTests

    ''' <summary>Starts and ends the program once, then edits the working file; returns its text.</summary>
    Private Shared Function StartAndEdit(ByVal file As String) As String
        ' The first start fills the folder, and closing it at once leaves the files ready for the
        ' edit.
        Start(Path.GetDirectoryName(file)).Close()
        Dim original As String = System.IO.File.ReadAllText(file)
        System.IO.File.WriteAllText(file, "edited")
        Return original
    End Function

    <Fact>
    Public Sub FirstStartFillsTheWorkingFolderAndShowsTheWindow()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(folder)
            Assert.True(form.Visible)
            Assert.True(File.Exists(Path.Combine(folder, "Setup.txt")))
            Assert.True(File.Exists(Path.Combine(folder, "Setups", "REC.set")))
            Assert.True(Directory.Exists(Path.Combine(folder, "Profiles")))
            ' Version.Inf holds a name line and a version line, which a later start compares.
            Assert.Equal({"UPV_Zwicker-Loudness_VER", "1.0.0.0"}, File.ReadAllLines(Path.Combine(folder, "Version.Inf")))
            Assert.Equal("Version 1.0.0.0", Control(Of Label)(form, "Label16").Text)
            ' The start reports the analyzer as connected without showing any message box.
            Assert.True(CBool(GetMember(form, "_UPVConnected")))
            form.Close()
            Assert.Empty(dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub ExitSavesTheSettingsAndTheNextStartRestoresThem()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(folder)
            Control(Of NumericUpDown)(form, "NumericUpDown1").Value = 10
            Control(Of NumericUpDown)(form, "NumericUpDown4").Value = 100
            Control(Of RadioButton)(form, "radioButton_diffuse").Checked = True
            Control(Of RadioButton)(form, "RadioButton_phon").Checked = True
            Control(Of TextBox)(form, "TextBox5").Text = "Operator A"
            Control(Of CheckBox)(form, "CheckBox1").Checked = True
            Control(Of CheckBox)(form, "CheckBox7").Checked = False
            Control(Of TabControl)(form, "TabControl1").SelectedIndex = 2
            Dim analyzer As Upx.Application = CType(GetMember(form, "UPV"), Upx.Application)
            ' Button12 ends the program: the window hides, and the analyzer is left with a
            ' non-empty ErrorString.
            Click(form, "Button12")
            Assert.False(form.Visible)
            Assert.NotEqual(String.Empty, analyzer.ErrorString)

            ' A second start on the same folder reads the saved settings back.
            form = Start(folder)
            Assert.Equal(10D, Control(Of NumericUpDown)(form, "NumericUpDown1").Value)
            Assert.Equal(100D, Control(Of NumericUpDown)(form, "NumericUpDown4").Value)
            Assert.True(Control(Of RadioButton)(form, "radioButton_diffuse").Checked)
            ' The free-field button is unchecked, so only the saved choice is checked.
            Assert.False(Control(Of RadioButton)(form, "radioButton_free").Checked)
            Assert.True(Control(Of RadioButton)(form, "RadioButton_phon").Checked)
            Assert.Equal("Operator A", Control(Of TextBox)(form, "TextBox5").Text)
            Assert.True(Control(Of CheckBox)(form, "CheckBox1").Checked)
            Assert.False(Control(Of CheckBox)(form, "CheckBox7").Checked)
            Assert.Equal(2, Control(Of TabControl)(form, "TabControl1").SelectedIndex)
            form.Close()
            Assert.Empty(dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub SettingsOfAnotherFormatAreIgnored()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Start(folder).Close()
            ' The first line names another format, so none of the file's other lines may be
            ' applied.
            File.WriteAllLines(Path.Combine(folder, "settings.sup"), {"OTHER_SETUP", "1", "1", "30"})
            Dim form As Form = Start(folder)
            ' Both controls keep the values a first start gives them: unchecked and 5.
            Assert.False(Control(Of CheckBox)(form, "CheckBox5").Checked)
            Assert.Equal(5D, Control(Of NumericUpDown)(form, "NumericUpDown2").Value)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AnOlderWorkingFolderIsUpdatedWhenTheUserAgrees()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Dim setup As String = Path.Combine(folder, "Setup.txt")
            Dim original As String = StartAndEdit(setup)
            ' An older version number and a missing Setups folder make the start offer an update,
            ' which "Yes" accepts.
            File.WriteAllLines(Path.Combine(folder, "Version.Inf"), {"UPV_Zwicker-Loudness_VER", "0.9"})
            Directory.Delete(Path.Combine(folder, "Setups"), True)
            dialogs.Add("Yes")
            Start(folder).Close()
            Assert.True(File.Exists(Path.Combine(folder, "Setups", "REC.set")))
            Assert.Equal({"Old version of working directory detected. Do you want to update (recommended)?"}, dialogs.Seen)
            ' The update also puts the edited Setup.txt back and writes the new version.
            Assert.Equal(original, File.ReadAllText(setup))
            Assert.Equal("1.0.0.0", File.ReadAllLines(Path.Combine(folder, "Version.Inf"))(1))
        End Using
    End Sub

    <Fact>
    Public Sub AModifiedWorkingFileIsRestoredWhenTheUserAgrees()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Dim setup As String = Path.Combine(folder, "Setup.txt")
            Dim original As String = StartAndEdit(setup)
            ' The start finds Setup.txt changed and asks; "No" keeps the edit.
            dialogs.Add("No")
            Start(folder).Close()
            Assert.Equal("edited", File.ReadAllText(setup))
            dialogs.Add("Yes")
            ' The same question comes again on the next start, and "Yes" restores the file.
            Start(folder).Close()
            Assert.Equal({"Modified File", "Modified File"}, dialogs.Seen)
            Assert.Equal(original, File.ReadAllText(setup))
        End Using
    End Sub

    <Fact>
    Public Sub SetupShowsTheSetupTextOrSaysItIsMissing()
        Dim folder As String = NewPath()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(folder)
            ' Button16 shows the working folder's Setup.txt in a message box.
            Click(form, "Button16")
            File.Delete(Path.Combine(folder, "Setup.txt"))
            Click(form, "Button16")
            form.Close()
            ' The first message equals the program's own Data copy with its line ends turned into
            ' CRLF; after the delete only "File not found." is shown.
            Assert.Equal({File.ReadAllText(Path.Combine(GetMember(form, "ProgramDirectory").ToString(), "Data", "Setup.txt")).Replace(vbLf, vbCrLf), "File not found."}, dialogs.Seen)
        End Using
    End Sub

    <Fact>
    Public Sub ResizingTheWindowResizesTheGraphs()
        Using dialogs As New Dialogs()
            Dim form As Form = Start(NewPath())
            Dim curve As Control = Control(Of Control)(form, "WaveformGraph1")
            Dim picture As Control = Control(Of Control)(form, "IntensityGraph1")
            ' Growing the form by 200 × 100 lays out the results tab and both graphs again.
            form.Size = New Drawing.Size(form.Width + 200, form.Height + 100)
            Dim results As TabControl = Control(Of TabControl)(form, "TabControl2")
            ' The results tab is 385 narrower than the form and each graph 20 narrower than the
            ' tab. The curve takes half of the tab's height after 170 is taken off, with the
            ' picture below it.
            Assert.Equal(form.Width - 385, results.Width)
            Assert.Equal(results.Width - 20, curve.Width)
            Assert.Equal(results.Width - 20, picture.Width)
            Assert.Equal(CInt((results.Height - 170) / 2), curve.Height)
            Assert.True(picture.Top > curve.Bottom)
            form.Close()
        End Using
    End Sub

End Class
