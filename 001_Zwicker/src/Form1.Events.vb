' Event handlers and helpers for the main form of a loudness measurement tool. Loading prepares a
' working folder from the program's Data folder, connects to the analyzer, restores saved settings
' and calibration, and only then shows the form. Button handlers start online measurement or
' offline evaluation of a WAV file, load calibration files, and print the report. Text and
' combo-box handlers keep sample rate, block size and file length fields in step. Nested helper
' types hold copied result arrays, a recursive merge sort, and calibration and curve records.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.IO
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports NationalInstruments.UI
Imports NationalInstruments.UI.WindowsForms


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Member Variables"

    ''' <summary>
    ''' Per-index values edited through NumericUpDown1; on closing, the current spinner value is
    ''' written back to the entry at PreviousIndex before settings are saved.
    ''' </summary>
    Private Limit() As Double
    Private ResultValue() As Double
    ''' <summary>
    ''' A value of -1 means no entry is selected, and the closing handler then skips the write-back
    ''' into Limit.
    ''' </summary>
    Private PreviousIndex As Integer

#End Region

    Friend WithEvents StartAutomaticallyCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button7 As System.Windows.Forms.Button

    ''' <summary>
    ''' Keeps the form hidden until the working folder, the analyzer connection and the saved
    ''' settings are all ready; any failure on the way closes the form instead.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim SourceFiles() As String
        Dim DestFile As String
        Dim AlwaysWrite As Boolean = True

        Visible = False

        ' 2.0E+32 lies above the 1.0E+32 limit tested in EnableStartButton, so Start stays
        ' disabled until a calibration replaces this value.
        _CalibrationDevice.CalValue = 2.0E+32 'Deactivate start output


        'Check if directory exists
        If Directory.Exists(WorkingDirectory) = False Then
            ' First run: the working folder is created and filled from Data, Data\Setups and
            ' Data\Profiles. If Data itself is absent, the user is told and the form closes.
            If Directory.Exists(ProgramDirectory + "\Data") Then
                Directory.CreateDirectory(WorkingDirectory)
                SourceFiles = Directory.GetFiles(ProgramDirectory + "\Data")
                For Each tmpFile As String In SourceFiles
                    ' Substring from LastIndexOf keeps the leading separator. For example,
                    ' "...\Data\a.txt" becomes WorkingDirectory & "\a.txt". The folder was just
                    ' created, so copying without overwrite cannot collide here.
                    DestFile = WorkingDirectory & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar))
                    File.Copy(tmpFile, DestFile)
                Next


                ' The version file is written right after the top-level copy, so the next start
                ' takes the up-to-date path.
                Call WriteVersionFile()
                If Directory.Exists(ProgramDirectory + "\Data\Setups") Then
                    SourceFiles = Directory.GetFiles(ProgramDirectory + "\Data\Setups")
                    Directory.CreateDirectory(WorkingDirectory + "\Setups")
                    For Each tmpFile As String In SourceFiles
                        DestFile = WorkingDirectory & "\Setups" & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar))
                        File.Copy(tmpFile, DestFile)
                    Next
                End If
                If Directory.Exists(ProgramDirectory + "\Data\Profiles") Then
                    SourceFiles = Directory.GetFiles(ProgramDirectory + "\Data\Profiles")
                    Directory.CreateDirectory(WorkingDirectory + "\Profiles")
                    For Each tmpFile As String In SourceFiles
                        DestFile = WorkingDirectory & "\Profiles" & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar))
                        File.Copy(tmpFile, DestFile)
                    Next
                End If

            Else
                MessageBox.Show("Directory '" + WorkingDirectory + "' is not existing." + vbCrLf + _
                                "Please create this directory and copy the setup files" + vbCrLf + _
                                "of this application note to this directory!")
                Close()
                Return

            End If
        Else
            ' AlwaysWrite stays True when Version.Inf is missing or holds a different version, and
            ' that triggers the update prompt.
            If (File.Exists(WorkingDirectory & "\Version.Inf")) Then
                If (ReadVersionFile() = Version) Then
                    AlwaysWrite = False
                End If
            End If

            If AlwaysWrite Then
                If MessageBox.Show("Old version of working directory detected. Do you want to update (recommended)?", "Zwicker Loudness", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' On Yes, every file is copied with overwrite enabled, so user edits of
                    ' shipped files in the working folder are replaced.
                    For Each tmpFile As String In Directory.GetFiles(ProgramDirectory + "\Data")
                        ' Unlike the first-run copy, this path adds its own separator and takes
                        ' the name after it, e.g. "...\Data\a.txt" becomes WorkingDirectory &
                        ' "\a.txt".
                        DestFile = WorkingDirectory & "\" & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar) + 1)
                        File.Copy(tmpFile, DestFile, True)
                    Next

                    If Directory.Exists(ProgramDirectory + "\Data\Setups") Then
                        Directory.CreateDirectory(WorkingDirectory + "\Setups")
                        For Each tmpFile As String In Directory.GetFiles(ProgramDirectory + "\Data\Setups")
                            DestFile = WorkingDirectory & "\Setups\" & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar) + 1)
                            File.Copy(tmpFile, DestFile, True)
                        Next
                    End If

                    If Directory.Exists(ProgramDirectory + "\Data\Profiles") Then
                        Directory.CreateDirectory(WorkingDirectory + "\Profiles")
                        For Each tmpFile As String In Directory.GetFiles(ProgramDirectory + "\Data\Profiles")
                            DestFile = WorkingDirectory & "\Profiles\" & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar) + 1)
                            File.Copy(tmpFile, DestFile, True)
                        Next
                    End If

                    Call WriteVersionFile()
                Else

                    ' On No, only top-level Data files missing from the working folder are copied;
                    ' Setups and Profiles are left alone, and the version file is not rewritten,
                    ' so the prompt appears again next start.
                    For Each tmpFile As String In Directory.GetFiles(ProgramDirectory + "\Data")
                        DestFile = WorkingDirectory & "\" & tmpFile.Substring(tmpFile.LastIndexOf(Path.DirectorySeparatorChar) + 1)
                        If Not File.Exists(DestFile) Then
                            File.Copy(tmpFile, DestFile)
                        End If
                    Next
                End If
            Else
                ' The working folder is current: offer to restore files modified in it.
                CheckFileIntegrity()
            End If
        End If
        ' The analyzer is reset with the IEEE 488.2 *RST command, then given the go-to-local
        ' command, before the saved settings are applied.
        If InitiateUpx() Then
            UPVCommand("*RST")
            UPV.Write("*GTL")
            ResultValue(0) = 1.0E-32
            ResultValue(1) = 1.0E-32

            If File.Exists(SetupFileName) Then
                LoadSettings()
                ' TextBox2 holds the channel-1 calibration file path restored by LoadSettings.
                ' EnableStartButton runs afterwards, so it sees whatever calibration value this
                ' read leaves.
                If File.Exists(TextBox2.Text) Then
                    ReadCalibration(TextBox2.Text, 1)
                End If
            End If
            EnableStartButton()
            Label16.Text = "Version " & Version
            Visible = True
        Else
            Close()
            Return
        End If

        Label26.Text = String.Empty
    End Sub


    ''' <summary>
    ''' Shutdown order: measurement window, pending limit value, settings file, then the analyzer
    ''' output is switched off before the connection closes, and finally any open WAV file.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Measurebox.Close()
        Measurebox.Dispose()
        If PreviousIndex <> -1 Then Limit(PreviousIndex) = NumericUpDown1.Value
        SaveSettings()
        If _UPVConnected Then
            UPVCommand("OUTPut:CHANnel OFF")
            CloseUpx()

        End If
        WaveReader.CloseFile()

    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        MicCalibration()

        EnableStartButton()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With OpenFileDialog1
            .Title = "Channel 1 mic calibration file"
            .Filter = "Microphone calibration files (*.icl)|*.icl"
            .InitialDirectory = WorkingDirectory
            If .ShowDialog() = DialogResult.OK Then
                TextBox2.Text = .FileName
                ReadCalibration(TextBox2.Text, 1)
                EnableStartButton()
            End If
        End With
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        RPT.PageSetup()

    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' PagePoint is reset before each run, so a repeated preview or print starts with it at
        ' zero.
        PagePoint = 0

        Try
            RPT.PrintPreview()
        Catch ex As Exception
            MessageBox.Show("Error in print preview")
        End Try
    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PagePoint = 0
        Try
            RPT.Print()
        Catch ex As Exception
            MessageBox.Show("Error in print")
        End Try
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        StartOfflineEvaluation()

    End Sub

    ''' <summary>
    ''' The local SetupFileName hides the member of the same name used in Form1_Load, so this always
    ''' shows Setup.txt from the working folder.
    ''' </summary>
    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim SetupFileName As String = String.Concat(WorkingDirectory, "\Setup.txt")
        Dim buffer As String = String.Empty
        If File.Exists(SetupFileName) Then
            ' Uses the legacy file-number API. FileClose with no arguments closes every file
            ' opened through FileOpen, not only number 1.
            FileOpen(1, SetupFileName, OpenMode.Input)
            While Not EOF(1)
                buffer &= LineInput(1) & vbCrLf
            End While
            MessageBox.Show(buffer)
            FileClose()
        Else
            MessageBox.Show("File not found.", "Setup?", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub


    Private Sub EnableStartButton()
        ' Start is enabled only when the calibration value is below 1.0E+32, i.e. after a
        ' calibration has replaced the 2.0E+32 placeholder set on load.
        Button7.Enabled = _CalibrationDevice.CalValue < 1.0E+32
    End Sub

    Private Sub EnablePrinting(ByVal Enable As Boolean)

        Button14.Enabled = Enable
        Button15.Enabled = Enable
    End Sub

    Private Sub Measurebox_BreakMeasurement()
        ' The flag is set before EndSweep, so code that checks _BreakMeasurement sees the abort
        ' while the sweep ends.
        _BreakMeasurement = True
        EndSweep()
    End Sub


    ''' <summary>
    ''' Updated from TextBox12 as a duration in seconds.
    ''' </summary>
    Public Property m_fileLength As Double
    ''' <summary>
    ''' Updated from TextBox4 whenever that text changes.
    ''' </summary>
    Public Property m_GUI_sampleRate As Double
    ''' <summary>
    ''' Updated from NumericUpDown3.
    ''' </summary>
    Public Property m_FS As Double

    Private WithEvents radioButton_diffuse As RadioButton, radioButton_free As RadioButton



    ''' <summary>
    ''' Clears the previous results, then copies recording length, filter-bank rate, level and field
    ''' type from the controls before starting the online measurement.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        m_ResultList.Clear()
        m_SpecificList.Clear()

        'Set some parameters according to the measuring setup 
        'Filename
        m_nameOfFile = "Recording.wav"

        'duration of measurement 
        m_recordLength = NumericUpDown5.Value

        'SampleRate and blockSize for filterbank
        comboBox_blockSize.SelectedIndex = 2
        ' Index 2 is the item at one tenth of the sample rate in the list built by
        ' adjustBlockSizeComboBox; for 48000 Hz that is 4800.
        m_sampleRateFilterBank = Convert.ToDouble(comboBox_blockSize.SelectedItem)

        'SPL
        m_SPL = NumericUpDown4.Value

        'Fieldtype
        If radioButton_free.Checked = True Then
            ' If neither radio button is checked, m_fieldType keeps its earlier value.
            m_fieldType = "F"c
        ElseIf radioButton_diffuse.Checked = True Then
            m_fieldType = "D"c
        End If

        If CheckBox7.Checked = True Then
            MessageBox.Show("Connect calibrated measurement microphone to analyzer input 1.")
        End If

        MeasureLoudnessOnline()

    End Sub

    ''' <summary>
    ''' Opens the chosen WAV file only long enough to read its header into the duration and
    ''' sample-rate boxes, then closes it again.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If WaveReader.IsOpen Then
            WaveReader.CloseFile()
        End If

        With OpenFileDialog1
            .Title = "Zwicker audio file"
            .Filter = "Zwicker audio files (*.wav)|*.wav"
            .InitialDirectory = SignalDirectory
            If .ShowDialog = DialogResult.OK Then
                TextBox3.Text = .FileName
                ' Drops the file name to remember the folder for the next dialog, e.g.
                ' "C:\Audio\test.wav" gives "C:\Audio".
                SignalDirectory = .FileName.Remove(.FileName.LastIndexOf(Path.DirectorySeparatorChar))
                With WaveReader
                    Try
                        .OpenFile(OpenFileDialog1.FileName)
                        TextBox12.Text = .Header.DurationInSeconds.ToString("0.0000")
                        TextBox4.Text = Convert.ToInt32(.Header.SamplesPerSecond)
                        comboBox_blockSize.SelectedIndex = 2
                        Button1.Enabled = True
                        Application.DoEvents()
                        .CloseFile()
                    Catch ex As Exception

                        MessageBox.Show("Audio test file can not be opened.", "Open File Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        ' No automatic start on a file that can't be opened.
                        Exit Sub

                    End Try
                End With

                ' Automatic start happens only after the header was read without error, because
                ' the Catch branch leaves the sub first.
                If StartAutomaticallyCheckBox.Checked = True Then
                    StartOfflineEvaluation()
                End If

            End If
        End With
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Printing to the measurement file needs at least one entry in m_ResultList.
        If m_ResultList.Count > 0 Then
            PrintInMeasFile()
        Else
            MessageBox.Show("No Measurement executed!", "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

#Region "Adjust block"
    Private Sub adjustBlockSizeComboBox()

        Dim maxBlockSize As Double = Convert.ToDouble(TextBox4.Text)


        comboBox_blockSize.Items.Clear()
        comboBox_blockSize.Items.Add(maxBlockSize / 100)
        comboBox_blockSize.Items.Add(maxBlockSize / 20)
        comboBox_blockSize.Items.Add(maxBlockSize / 10)
        comboBox_blockSize.Items.Add(maxBlockSize / 2)
        comboBox_blockSize.Items.Add(maxBlockSize)

        comboBox_blockSize.SelectedIndex = 2

    End Sub

    Private Sub comboBox_blockSize_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The selected item is a Double from the list above; CInt rounds it to the nearest
        ' integer, with halves going to the even value.
        m_blockSizeFilterBank = CInt(Convert.ToDouble(comboBox_blockSize.SelectedItem))
    End Sub

#End Region

    Private Sub NumericUpDown3_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_FS = CDbl(NumericUpDown3.Value)
    End Sub

    Private Sub TextBox4_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_GUI_sampleRate = Convert.ToDouble(TextBox4.Text)
        adjustBlockSizeComboBox()
    End Sub

    Private Sub TextBox12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_fileLength = Convert.ToDouble(TextBox12.Text)
    End Sub

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The spinner is disabled while UpdatePercentiles runs, so the user cannot change the
        ' value again in the middle of a recalculation.
        NumericUpDown1.Enabled = False
        UpdatePercentiles()
        NumericUpDown1.Enabled = True
    End Sub

    Private Sub RadioButton_sone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CreateDiagramm()
    End Sub


    Private Sub Form1_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' When the form is minimized its size is tiny, and the offsets below would give negative
        ' sizes, so layout is skipped.
        If WindowState = FormWindowState.Minimized Then Return

        ' Fixed margins: for a 1200 x 800 form the tab control becomes 815 x 728 and Button12 sits
        ' at (1097, 740).
        TabControl2.Size = New Size(Width - 385, Height - 72)
        Button12.Location = New Point(Width - 103, Height - 60)
        Label16.Location = New Point(367, Height - 57)
    End Sub

    Private Sub TabControl2_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tab height minus 170 is split into two equal graph heights, with the intensity graph
        ' below the waveform. For a height of 570 each graph is 200 high and the intensity graph
        ' starts at y 335.
        IntensityGraph1.Location = New Point(6, 135 + CInt((TabControl2.Height - 170) / 2))
        WaveformGraph1.Size = New Size(TabControl2.Width - 20, CInt((TabControl2.Height - 170) / 2))
        IntensityGraph1.Size = New Size(TabControl2.Width - 20, CInt((TabControl2.Height - 170) / 2))
    End Sub

    ''' <summary>
    ''' Holds one result: loudness and volume arrays.
    ''' </summary>
    Private Class m_Result

        Private m_ResultLoudness() As Double
        Private m_ResultVolume() As Double

        ''' <summary>
        ''' The constructor copies each element, so later changes to the caller's arrays do not
        ''' reach the stored result. The array setters, by contrast, store the given array itself.
        ''' </summary>
        Sub New(ByVal Loudness() As Double, ByVal Volume() As Double)
            ReDim m_ResultLoudness(Loudness.Length - 1)
            ReDim m_ResultVolume(Volume.Length - 1)
            Dim index As Integer
            For index = 0 To Loudness.Length - 1
                m_ResultLoudness(index) = Loudness(index)
            Next
            For index = 0 To Volume.Length - 1
                m_ResultVolume(index) = Volume(index)
            Next
        End Sub

        ReadOnly Property ResultLoudness(ByVal index As Integer) As Double
            Get
                Return m_ResultLoudness(index)
            End Get
        End Property

        ''' <summary>
        ''' The default indexer reads loudness, so result(i) equals ResultLoudness(i).
        ''' </summary>
        Default ReadOnly Property Item(ByVal index As Integer) As Double
            Get
                Return m_ResultLoudness(index)
            End Get
        End Property

        Property ResultLoudness() As Double()
            Get
                Return m_ResultLoudness
            End Get
            Set(ByVal Value As Double())
                m_ResultLoudness = Value
            End Set
        End Property

        ReadOnly Property ResultVolume(ByVal index As Integer) As Double
            Get
                Return m_ResultVolume(index)
            End Get
        End Property

        Property ResultVolume() As Double()
            Get
                Return m_ResultVolume
            End Get
            Set(ByVal Value As Double())
                m_ResultVolume = Value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds one copied two-dimensional specific-loudness matrix.
    ''' </summary>
    Private Class m_SpecificLoudness

        Private m_resultSpecific(,) As Double
        Sub New(ByVal SpecificLoudness(,) As Double)
            Dim index1 As Integer
            Dim index2 As Integer
            ' The copy gets the same upper bounds on both axes as the source matrix.
            ReDim m_resultSpecific(SpecificLoudness.GetUpperBound(0), SpecificLoudness.GetUpperBound(1))
            For index1 = 0 To SpecificLoudness.GetUpperBound(0)
                For index2 = 0 To SpecificLoudness.GetUpperBound(1)
                    m_resultSpecific(index1, index2) = SpecificLoudness(index1, index2)
                Next
            Next
        End Sub

        Property SpecificLoudness() As Double(,)
            Get
                Return m_resultSpecific
            End Get
            Set(ByVal Value As Double(,))
                m_resultSpecific = Value
            End Set
        End Property

        ''' <summary>
        ''' Index arguments are Object and compared late-bound. An index above the upper bound on
        ''' either axis returns NaN instead of raising an exception.
        ''' </summary>
        ReadOnly Property SpecificLoudness(ByVal Index1 As Object, ByVal Index2 As Object) As Double
            Get
                If (Index1 <= m_resultSpecific.GetUpperBound(0) And Index2 <= m_resultSpecific.GetUpperBound(1)) Then
                    Return m_resultSpecific(Index1, Index2)
                Else
                    Return Double.NaN
                End If
            End Get
        End Property

        Default ReadOnly Property Item(ByVal Index1 As Object, ByVal Index2 As Object) As Double
            Get
                Return SpecificLoudness(Index1, Index2)
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Recursive top-down merge sort on an array of Double.
    ''' </summary>
    Public Class Mergesort

        ''' <summary>
        ''' ByRef lets the caller's variable be replaced by the newly merged array, so the result is
        ''' a new array, not an in-place reordering. Arrays of length 0 or 1 are left as they are.
        ''' </summary>
        Public Shared Sub sort(ByRef array() As Double)

            Dim lowerPartBoundaryIndex As Integer
            If (array.Length > 1) Then

                ' Length / 2 is a Double, and assigning it to Integer rounds halves to even:
                ' length 3 gives 2 left items, length 5 gives 2, and length 7 gives 4.
                lowerPartBoundaryIndex = (array.Length / 2)

                Dim leftArray(lowerPartBoundaryIndex - 1) As Double
                Dim index As Integer
                For index = 0 To leftArray.Length - 1
                    leftArray(index) = array(index)
                Next
                Dim rightArray(array.Length - lowerPartBoundaryIndex - 1) As Double
                For index = lowerPartBoundaryIndex To array.Length - 1
                    rightArray(index - lowerPartBoundaryIndex) = array(index)
                Next

                sort(leftArray)
                sort(rightArray)
                array = merge(leftArray, rightArray)
            End If
        End Sub


        ''' <summary>
        ''' Merges two sorted arrays into a new one sized to hold both. The two trailing loops copy
        ''' whichever side still has items after the other runs out.
        ''' </summary>
        Private Shared Function merge(ByRef links() As Double, ByRef rechts() As Double) As Double()

            Dim ergArray((links.Length + rechts.Length - 1)) As Double
            Dim linksIndex As Integer = 0
            Dim rechtsIndex As Integer = 0
            Dim ergIndex As Integer = 0
            While (linksIndex < links.Length AndAlso rechtsIndex < rechts.Length)
                ' On equal values the right-hand item is taken first.
                If (links(linksIndex) < rechts(rechtsIndex)) Then
                    ergArray(ergIndex) = links(linksIndex)
                    linksIndex += 1
                Else
                    ergArray(ergIndex) = rechts(rechtsIndex)
                    rechtsIndex += 1
                End If
                ergIndex += 1
            End While

            While (linksIndex < links.Length)
                ergArray(ergIndex) = links(linksIndex)
                linksIndex += 1
                ergIndex += 1
            End While

            While (rechtsIndex < rechts.Length)
                ergArray(ergIndex) = rechts(rechtsIndex)
                rechtsIndex += 1
                ergIndex += 1
            End While

            Return ergArray

        End Function
    End Class


    ''' <summary>
    ''' Calibration record. The placeholder CalValue of 2.0E+32 set on load marks a channel that is
    ''' not yet calibrated.
    ''' </summary>
    Private Structure CalibrationData
        Dim Usage As Byte
        Dim CalValue As Double ' convertion value
        Dim TargetLevel As Double
        Dim CalLowerFrequency As Double
        Dim CalUpperFrequency As Double
        Dim EqualizationFileName As String
    End Structure

    ''' <summary>
    ''' A curve as parallel X and Y arrays, where point i is (XArray(i), YArray(i)).
    ''' </summary>
    Structure Curve
        Dim XArray() As Double
        Dim YArray() As Double
    End Structure

End Class
