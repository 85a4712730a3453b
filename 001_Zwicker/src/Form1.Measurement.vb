' Measurement code for the main form: calibrating a microphone through commands sent to an
' analyzer, recording a sound to a wave file, and computing loudness from that file block by block
' with the Zwicker routines, followed by percentile values and diagrams. MeasureLoudnessOnline
' records the sound and then calls MeasureLoudnessOffline, which fills the shared m_ arrays and
' the two result collections that the diagram code reads. The Zwicker routines need a fixed order:
' init_Zwicker first, then calc_Zwicker once per block, then exit_Zwicker in the Finally. The
' compress and find helpers prepare curves and intensity data for the graphs.
Imports NationalInstruments.UI.WindowsForms
Imports NationalInstruments.UI
Imports Zwicker
Imports System.Threading

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Declaration"

    ''' <summary>
    ''' Base folder whose Data subfolder holds the reference copies that CheckFileIntegrity compares
    ''' against the working directory.
    ''' </summary>
    Private ProgramDirectory As String
    ''' <summary>
    ''' Opened by MeasureLoudnessOnline, read by MeasureLoudnessOffline, and closed in that method's
    ''' Finally, so it has to be open before the offline calculation starts.
    ''' </summary>
    Private WaveReader As WaveFileReader

    ''' <summary>
    ''' One m_Result per processed block, in block order, keyed "Index1", "Index2" and so on;
    ''' Collection indexes start at 1. m_SpecificList gets one entry per block alongside it, and
    ''' both are cleared after an aborted or failed calculation.
    ''' </summary>
    Private m_ResultList As Collection
    Private m_SpecificList As Collection

    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents IntensityGraph1 As NationalInstruments.UI.WindowsForms.IntensityGraph
    Friend WithEvents WaveformGraph1 As NationalInstruments.UI.WindowsForms.WaveformGraph
    ''' <summary>
    ''' TextBox1 and TextBox13 show the loudness and loudness-level percentiles, and SaveFileDialog1
    ''' is reused as the save dialog for calibration files.
    ''' </summary>
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog


#Region "Loudness Calculation Tool"

    ''' <summary>
    ''' Sample rate of the input signal, taken from the wave header; dividing it by
    ''' m_sampleRateZwicker gives m_sampleDownFactor.
    ''' </summary>
    Private m_sampleRateFilterBank As Double
    ''' <summary>
    ''' Number of input samples handed to calc_Zwicker per call, and the size of m_samplesToProcess.
    ''' </summary>
    Private m_blockSizeFilterBank As Int32
    ''' <summary>
    ''' Selected SPL range in dB; together with the calibration value it sets the analyzer's input
    ''' voltage range.
    ''' </summary>
    Private m_SPL As Int32
    Private m_recordLength As Double
    Private WithEvents comboBox_blockSize As ComboBox
    Private m_samplesInWavFile As Int32
    ''' <summary>
    ''' Input samples per model output value, e.g. 48000 / 500 = 96.
    ''' </summary>
    Private m_sampleDownFactor As Double
    ''' <summary>
    ''' Model values per full block, rounded by CType: 4000 / 96 = 41.67 gives 42. This is the upper
    ''' bound per block when the totals are sized for the percentile.
    ''' </summary>
    Private m_blockSizeZwicker As Int32
    ''' <summary>
    ''' Passed unchanged to calc_Zwicker as the field-type argument.
    ''' </summary>
    Private m_fieldType As Char
    ''' <summary>
    ''' Output rate of the loudness model; it is also passed to init_Zwicker.
    ''' </summary>
    Private Const m_sampleRateZwicker As Double = 500
    ''' <summary>
    ''' Sample count of the current block; it equals m_blockSizeFilterBank except for a shorter last
    ''' block.
    ''' </summary>
    Private m_numberOfSamples As Int32
    Private m_sampleStorage(), m_samplesToProcess() As Double
    Private m_resultLoudness() As Double
    ''' <summary>
    ''' 21 rows by m_blockSizeZwicker columns, overwritten by each calc_Zwicker call.
    ''' </summary>
    Private m_resultSpecific(,) As Double
    Private m_resultVolumeLevel() As Double

#End Region

    ''' <summary>
    ''' Compares every file in ProgramDirectory\Data with the same-named file in WorkingDirectory
    ''' and skips settings.sup. A pair counts as damaged when the lengths or last-write times
    ''' differ. A file present in only one folder is never reported.
    ''' </summary>
    Private Sub CheckFileIntegrity()
        Dim SavedFile As System.IO.FileInfo
        Dim DataFile As System.IO.FileInfo
        Dim Filename As String

        Dim DirInfo1 As New System.IO.DirectoryInfo(ProgramDirectory & "\Data")
        Dim DirInfo2 As New System.IO.DirectoryInfo(WorkingDirectory)
        Dim DataFiles() As System.IO.FileInfo = DirInfo1.GetFiles
        Dim SavedFiles() As System.IO.FileInfo = DirInfo2.GetFiles

        For Each DataFile In DataFiles
            For Each SavedFile In SavedFiles
                ' "And" evaluates both sides, which is harmless here because both are plain string
                ' comparisons.
                If DataFile.Name = SavedFile.Name And Not SavedFile.Name = "settings.sup" Then
                    If SavedFile.Length <> DataFile.Length Or
                        SavedFile.LastWriteTime <> DataFile.LastWriteTime Then
                        Dim RepairDlg As New RepairFile
                        RepairDlg.FileName = DataFile.Name
                        ' Yes restores this file, or every data file when ApplyToAll is set.
                        If RepairDlg.ShowDialog() = DialogResult.Yes Then
                            ' A Yes that applies to all copies the whole Data folder except
                            ' settings.sup. It then returns at once, so no further pairs are
                            ' checked.
                            If RepairDlg.ApplyToAll Then
                                For Each Filename In System.IO.Directory.GetFiles(ProgramDirectory & "\Data")
                                    If Not System.IO.Path.GetFileName(Filename) = "settings.sup" Then
                                        Dim NewFilename As String = WorkingDirectory & "\" &
                                            Filename.Substring(Filename.LastIndexOf(System.IO.Path.DirectorySeparatorChar) + 1)
                                        System.IO.File.Copy(Filename, NewFilename, True)
                                    End If
                                Next
                                Exit Sub
                            End If
                            ' The third argument lets the copy overwrite the differing working
                            ' file.
                            System.IO.File.Copy(ProgramDirectory & "\Data\" & DataFile.Name,
                                WorkingDirectory & "\" & SavedFile.Name, True)
                        Else
                            ' A No that applies to all stops the whole check; a plain No only
                            ' skips this file.
                            If RepairDlg.ApplyToAll Then Exit Sub
                        End If
                        RepairDlg = Nothing
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Asks for the calibrator level (0 to 150 dB, default 94) and, for a selective measurement, a
    ''' frequency. It loads a stored analyzer setup and takes readings until ten of them agree. The
    ''' result is saved as a calibration file, the difference between the measured average and the
    ''' entered SPL becomes _CalibrationDevice.CalValue, and the sensitivity is shown in mV/Pa.
    ''' </summary>
    Private Sub MicCalibration()
        Dim LevelMin30ms As Double
        Dim LevelMax30ms As Double
        Dim LevelAverage, CalibrationSPL, CalibrationFrequency, CalibrationSensitivity As Double
        Dim i, K As Int32

        Dim buffer As String
        Dim ArrayOfValues(9) As Double
        Dim CalibrationOK As Boolean = False
        Dim CalibrationFile As String
        Dim Usage As Byte = 0
        Dim MeasuredValue As String
        Dim SelectiveMeasurement As Boolean
        Dim timenow As Int32


        Try
            Dim CalibrationLevelDlg As New ValueEntry

            CalibrationLevelDlg.Text = "Calibration SPL in dBspl"
            CalibrationLevelDlg.MaxValue = 150
            CalibrationLevelDlg.MinValue = 0
            CalibrationLevelDlg.Value = 94
            If CalibrationLevelDlg.ShowDialog() = DialogResult.OK Then
                CalibrationSPL = CalibrationLevelDlg.Value
            Else
                Exit Sub
            End If

            CalibrationLevelDlg.Close()
            CalibrationLevelDlg.Dispose()
            CalibrationLevelDlg = Nothing

            ' CheckBox5 decides whether the frequency dialog and the frequency-selective settings
            ' below are used.
            SelectiveMeasurement = CheckBox5.Checked

            If SelectiveMeasurement Then
                Dim CalibrationFrequencyDlg As New ValueEntry

                CalibrationFrequencyDlg.Text = "Calibration Frequency [Hz]"
                CalibrationFrequencyDlg.MaxValue = 20000
                CalibrationFrequencyDlg.MinValue = 0
                CalibrationFrequencyDlg.Value = 1000
                If CalibrationFrequencyDlg.ShowDialog() = DialogResult.OK Then
                    CalibrationFrequency = CalibrationFrequencyDlg.Value
                Else
                    Exit Sub
                End If

                CalibrationFrequencyDlg.Close()
                CalibrationFrequencyDlg.Dispose()
                CalibrationFrequencyDlg = Nothing
            End If

            MessageBox.Show("Connect microphone to Analyzer input 1." & _
                 vbCrLf & "Insert microphone into calibrator and switch on calibrator.")

            ' Optional countdown whose length comes from NumericUpDown2. Start is called only
            ' after the dialog has closed.
            If CheckBox4.Checked Then
                Dim newcount As New CountDown

                newcount.Count = CType(NumericUpDown2.Value, Int32)
                newcount.ShowDialog()
                newcount.Start()

                newcount = Nothing
            End If


            Measurebox.MeasurementText = "Microphone output voltage..."
            Measurebox.Show()
            Delay(10)
            ' *CLS clears the instrument's status registers, and *WAI in the next command holds
            ' later commands until loading the setup has finished.
            UPVCommand("*CLS")
            ' This check follows every instrument command so that an abort requested during a slow
            ' call ends the measurement before the next command is sent.
            If _BreakMeasurement Then EndMeasuring() : Exit Sub
            UPVCommand("MMEMory:LOAD:STATe '" & WorkingDirectory & "\Setups\MicCal.SET';*WAI")
            If _BreakMeasurement Then EndMeasuring() : Exit Sub
            ClearErrorQueue()

            ' Makes the reading frequency-selective at the entered frequency, with the notch, the
            ' second filter and the settling mode switched off. InvariantCulture keeps a decimal
            ' point in the frequency whatever the user's locale.
            If SelectiveMeasurement Then
                UPVCommand("SENSe:FUNCtion RMSS")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:BANDwidth:MODE PPCT3")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:FUNCtion:APERture:MODE AUTo")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:FREQuency:SELect FIX")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:FREQuency " & CalibrationFrequency.ToString(Globalization.CultureInfo.InvariantCulture) & " HZ")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:NOTCh OFF")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:FILTer2 OFF")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                UPVCommand("SENSe:FUNCtion:SETTling:MODE OFF")
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
            End If


            buffer = "INPut:CHANnel CH1"
            UPVCommand(buffer)
            If _BreakMeasurement Then EndMeasuring() : Exit Sub

            buffer = "SENS:DATA1?"

            ' Start time for the 10 000 ms limit checked at the end of the Do loop.
            timenow = System.Environment.TickCount

            ' Fills the ten-slot window with a first set of readings before any stability check.
            For i = 0 To 9
                UPVStartSingle()
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                MeasuredValue = UPVQuery(buffer)
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                ArrayOfValues(i) = Val(MeasuredValue)
            Next i

            ' Ring buffer: after the For loop i is 10, so the first pass writes slot 1 (11 - 10),
            ' and later passes overwrite the oldest reading in turn.
            Do
                i += 1
                If i > 9 Then i -= 10
                UPVStartSingle()
                MeasuredValue = UPVQuery(buffer)
                If _BreakMeasurement Then EndMeasuring() : Exit Sub
                ArrayOfValues(i) = Val(MeasuredValue)
                ' The extremes are reset on every pass because the window changes with each new
                ' reading.
                LevelMax30ms = -1000
                LevelMin30ms = 1000
                LevelAverage = 0


                For K = 0 To 9
                    If ArrayOfValues(K) > LevelMax30ms Then LevelMax30ms = ArrayOfValues(K)
                    If ArrayOfValues(K) < LevelMin30ms Then LevelMin30ms = ArrayOfValues(K)
                    LevelAverage += ArrayOfValues(K)
                Next
                LevelAverage /= 10
                ' Accepted when the mean of the ten readings lies strictly between -60 and 200 and
                ' their spread is below 0.2. For example, readings from -26.05 to -25.90 give a
                ' spread of 0.15 and pass.
                CalibrationOK = ((LevelAverage > -60) And (LevelAverage < 200)) And ((LevelMax30ms - LevelMin30ms) < 0.2)
            Loop Until System.Environment.TickCount > timenow + 10000 Or CalibrationOK

            Measurebox.Hide()

            If CalibrationOK Then
                EnableStartButton()
                Dim CalibrationFileDlg As SaveFileDialog = SaveFileDialog1
                With CalibrationFileDlg
                    .Title = "Save microphone calibration as"
                    .FileName = "MicCal.icl"
                    .Filter = "Microphone calibration files (*.icl)|*.icl"
                    .InitialDirectory = WorkingDirectory
                    If .ShowDialog() = DialogResult.OK Then
                        TextBox2.Text = .FileName
                        CalibrationFile = .FileName
                        ' Offset in dB between the reading and the sound level, e.g. an average of
                        ' -26 with 94 dB entered gives -120. It is set only when the file dialog
                        ' is confirmed.
                        _CalibrationDevice.CalValue = LevelAverage - CalibrationSPL
                        'Write Microphone Calibration file
                        FileOpen(4, CalibrationFile, OpenMode.Binary)
                        ' The file gets three parts in this order: the header text, the usage byte
                        ' (0), and the Double offset.
                        buffer = "RS_UPV_CL"
                        FilePut(4, buffer)
                        FilePut(4, Usage)
                        FilePut(4, LevelAverage - CalibrationSPL)
                        FileClose(4)

                        ' With an offset of -120: (-120 + 93.98) / 20 = -1.301, and 1000 ×
                        ' 10^-1.301 ≈ 50 mV/Pa.
                        CalibrationSensitivity = 1000 * 10 ^ ((LevelAverage - CalibrationSPL +
                            93.98) / 20)
                        MessageBox.Show(CalibrationSensitivity.ToString("0.00") & " mV/Pa")
                        TextBox11.Text = CalibrationSensitivity.ToString("0.00") & " mV/Pa"

                    End If
                End With
            Else
                ' A spread above 0.2 is reported as unstable. Any other failure, such as a mean
                ' out of range when the 10 s limit is reached, is reported as too small.
                If LevelMax30ms - LevelMin30ms > 0.2 Then
                    MessageBox.Show("Level instable. Please check connections and function of calibrator" &
                        " and re-try.")
                Else
                    MessageBox.Show("Level too small. Please check connections and function of calibrator" &
                        " and re-try.")
                End If
            End If

        Catch ex As Exception
            Measurebox.Hide()
            ' Closes file number 4 in case the exception happened while the calibration file was
            ' open.
            FileClose(4)
            MessageBox.Show("Error during calibration.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Shrinks a curve by CompressionFactor and keeps the largest Y of each group so that peaks
    ''' stay visible. Each group's X is taken near its middle, at M·i + Round(M/2). The final slot
    ''' takes the last X and the largest Y from the leftover points.
    ''' </summary>
    Private Function Compress(Uncompressed As Curve, CompressionFactor As Int32) As Curve
        Dim i, K, CompressedSize As Int32

        ' Math.Round rounds halves to even. For 1000 points and M = 4, 250 + 0.5 = 250.5 rounds to
        ' 250. Groups 0 to 248 then cover points 0 to 995, and the last slot covers 996 to 999.
        CompressedSize = CType(Math.Round(Uncompressed.XArray.Length / CompressionFactor + 0.5), Int32)

        ' Set before the Try so the returned Curve holds arrays even if a later step throws.
        Compress.XArray = New Double(0) {}
        Compress.YArray = New Double(0) {}

        Try
            ReDim Compress.XArray(CompressedSize - 1)
            ReDim Compress.YArray(CompressedSize - 1)

            'Copy every Mth element (M = CompressionFactor), consider maxima
            For i = 0 To CompressedSize - 2
                'Take every Mth element
                Compress.XArray(i) = Uncompressed.XArray(CType(CompressionFactor * i + Math.Round(CompressionFactor / 2), Integer))
                Compress.YArray(i) = Uncompressed.YArray(CompressionFactor * i)

                'Now compare to next M points, only copy maximum values
                For K = 1 To CompressionFactor - 1
                    If Uncompressed.YArray(CompressionFactor * i + K) > Compress.YArray(i) Then
                        Compress.YArray(i) = Uncompressed.YArray(CompressionFactor * i + K)
                    End If
                Next
            Next

            'Take last point from uncompressed array
            Compress.XArray(CompressedSize - 1) = Uncompressed.XArray(Uncompressed.XArray.Length - 1)
            ' Starts the last slot at its group's first point, or at the final point if that is
            ' beyond the end. The loop below then raises it to the maximum of the remaining
            ' points.
            Compress.YArray(CompressedSize - 1) = Uncompressed.YArray(Math.Min((CompressedSize - 1) * CompressionFactor, Uncompressed.YArray.Length - 1))

            If Uncompressed.YArray.Length - 1 > (CompressedSize - 1) * CompressionFactor Then
                For i = (CompressedSize - 1) * CompressionFactor + 1 To Uncompressed.YArray.Length - 1
                    If Uncompressed.YArray(i) > Compress.YArray(CompressedSize - 1) Then
                        Compress.YArray(CompressedSize - 1) = Uncompressed.YArray(i)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("Error in curve compression", Text, MessageBoxButtons.OK,
                MessageBoxIcon.Stop)
        End Try

    End Function

    ''' <summary>
    ''' Same peak-keeping reduction as Compress, applied to every row of a 2-D array along its
    ''' second dimension. The result is transposed, with compressed columns first and rows second.
    ''' On an exception it returns the partly filled array.
    ''' </summary>
    Private Function CompressX(Uncompressed(,) As Double, XCompressionFactor As Int32) As Double(,)
        Dim i, K, L, CompressedSize As Int32
        Dim Compressed(,) As Double

        ' Uses the upper bound, not the length. With 1000 columns and factor 4: 999 / 4 + 0.5 =
        ' 250.25 gives 250, and the last slot covers columns 996 to 999.
        CompressedSize = CType(Math.Round(Uncompressed.GetUpperBound(1) / XCompressionFactor + 0.5), Int32)
        ReDim Compressed(0 To CompressedSize - 1, 0 To Uncompressed.GetUpperBound(0))

        Try
            For i = 0 To Uncompressed.GetUpperBound(0)
                'Copy every Mth element (M = CompressionFactor), consider maxima
                For K = 0 To CompressedSize - 2
                    'Take every Mth element in first data row
                    Compressed(K, i) = Uncompressed(i, XCompressionFactor * K)

                    'Now compare to next M points, only copy maximum values
                    For L = 1 To XCompressionFactor - 1
                        If Uncompressed(i, XCompressionFactor * K + L) > Compressed(K, i) Then
                            Compressed(K, i) = Uncompressed(i, XCompressionFactor * K + L)
                        End If
                    Next
                Next
                'Take last point from uncompressed array
                Compressed(CompressedSize - 1, i) = Uncompressed(i, (CompressedSize - 1) * XCompressionFactor)

                If Uncompressed.GetUpperBound(1) > (CompressedSize - 1) * XCompressionFactor Then
                    For L = (CompressedSize - 1) * XCompressionFactor + 1 To Uncompressed.GetUpperBound(1)
                        If Uncompressed(i, L) > Compressed(CompressedSize - 1, i) Then
                            Compressed(CompressedSize - 1, i) = Uncompressed(i, L)
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("Error in curve compression", Text, MessageBoxButtons.OK,
                MessageBoxIcon.Stop)
        End Try
        Return Compressed
    End Function

    ''' <summary>
    ''' Joins the absolute values, each multiplied by Factor, into one comma-separated string. For
    ''' example, {-0.5, 2} with Factor 2 gives "1,4.00000E+00".
    ''' </summary>
    Private Function Assemble(ValueArray() As Double, Factor As Double) As String
        Dim i, LastIndex As Int32
        Dim result As String = String.Empty

        LastIndex = ValueArray.Length - 1
        Try
            ' The first value uses default formatting, the rest scientific notation with five
            ' decimals, each with a decimal point, as the commas separate the values. An empty
            ' array makes this return String.Empty.
            result = (Math.Abs(ValueArray(0)) * Factor).ToString(Globalization.CultureInfo.InvariantCulture)
            For i = 1 To LastIndex
                If i < ValueArray.Length Then
                    result &= "," & (Math.Abs(ValueArray(i)) * Factor).ToString("0.00000E+00", Globalization.CultureInfo.InvariantCulture)
                End If
            Next i
            Return result
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Scales the waveform graph to the curve: X from 0 to the last X, and Y from 0 to 2 % above
    ''' the peak. The curve is drawn from its first X with a fixed step of X(1) - X(0). It needs at
    ''' least two points and assumes even spacing.
    ''' </summary>
    Private Sub SendCurve(Trace As Curve)
        Dim YMax As Double

        YMax = FindMax(Trace.YArray)
        With WaveformGraph1
            .XAxes(0).Range =
                New Range(0, Trace.XArray(Trace.XArray.Length - 1))
            .YAxes(0).Range = New Range(0, 1.02 * YMax)
        End With
        WaveformGraph1.PlotY(Trace.YArray, Trace.XArray(0),
            Trace.XArray(1) - Trace.XArray(0))

    End Sub

    ''' <summary>
    ''' Scales the intensity graph's colors from 0 to 2 % above the largest value. Each
    ''' first-dimension index is spread over 0 to XAxisMax, e.g. upper bound 100 with XAxisMax 10
    ''' gives 0.1 per step. Rows start at 0.5 with a step of 1. DoEvents first lets pending window
    ''' messages be handled.
    ''' </summary>
    Private Sub SendPlot(Plot(,) As Double, XAxisMax As Double)
        Dim ZMax As Double

        ZMax = FindMax(Plot)
        Application.DoEvents()
        IntensityGraph1.Plots(0).ColorScale.Range = New Range(0, 1.02 * ZMax)
        IntensityGraph1.XAxes(0).Range = New Range(0, XAxisMax)
        IntensityGraph1.Plots(0).Plot(Plot, 0, XAxisMax / Plot.GetUpperBound(0), 0.5, 1)

    End Sub


    ''' <summary>
    ''' Starts from the first element, so an empty array throws instead of returning a value.
    ''' </summary>
    Private Function FindMax(array() As Double) As Double

        Dim i As Int32

        FindMax = array(0)
        For i = 0 To array.Length - 1
            If array(i) > FindMax Then FindMax = array(i)
        Next

    End Function

    ''' <summary>
    ''' Starts from -1E20, which is what an empty array returns.
    ''' </summary>
    Private Function FindMax(array(,) As Double) As Double

        Dim i, K As Int32

        FindMax = -1.0E+20

        For i = 0 To array.GetUpperBound(0)
            For K = 0 To array.GetUpperBound(1)
                If array(i, K) > FindMax Then FindMax = array(i, K)
            Next
        Next

    End Function


    Private Function FindMin(array() As Double) As Double
        Dim i As Int32

        FindMin = array(0)
        For i = 0 To array.Length - 1
            If array(i) < FindMin Then FindMin = array(i)
        Next

    End Function

    ''' <summary>
    ''' Insertion sort into a new array, largest first. Each value goes before the first stored
    ''' value smaller than it, or at the end, so equal values keep their input order. For example,
    ''' {1, 3, 2} becomes {3, 2, 1}. At least one value is required.
    ''' </summary>
    Private Function Sort(Values() As Double) As Double()
        Dim i, K, L As Int32
        Dim SortedArray(Values.Length - 1) As Double

        SortedArray(0) = Values(0)
        For i = 1 To Values.Length - 1 Step 1
            For K = 0 To i - 1
                If SortedArray(K) < Values(i) Then
                    For L = i - 1 To K Step -1
                        SortedArray(L + 1) = SortedArray(L)
                        SortedArray(K) = Values(i)
                    Next
                    Exit For
                Else
                    SortedArray(i) = Values(i)
                End If
            Next
        Next
        Return SortedArray
    End Function

    Private Function Percentile(Values() As Double, Pct As Double) As Double
        Dim Slot As Int32

        ' If an abort is flagged during the sort, the function returns 0, the default Double.
        Form1.Mergesort.sort(Values)        'Values wird sortiert und ist Funktionswert
        If _BreakMeasurement Then Exit Function
        ' The index is the count times (1 - Pct/100), less 0.5, rounded half to even and capped at
        ' the last index. For example, 1000 values with Pct 5 give 949.5, which rounds to 950. Pct
        ' 0 gives the last value and Pct 100 gives the first.
        Slot = Math.Min(CInt(Math.Round(Values.Length * (1.0 - Pct / 100) - 0.5)), Values.Length - 1)      'erster Wert < Pct% - 1
        Return Values(Slot)

    End Function


    'gleichzeitig messen und auswerten
    Private Sub MeasureLoudnessOnline()
        ' Records RecordLength seconds into Recording.wav in the working directory and sets the
        ' full-scale level m_FS. It then opens the file and runs the offline calculation. Errors
        ' here set _BreakMeasurement, which makes MeasureLoudnessOffline stop after its setup and
        ' clear the results.
        Dim FileName As String
        Dim RangeAbsolute, PlotYScale As Double

        FileName = WorkingDirectory & "\Recording.wav"

        ' Input range from the SPL range and the calibration offset, e.g. m_SPL 100 with CalValue
        ' -120 gives 10^(-20/20) = 0.1.
        RangeAbsolute = 10 ^ ((m_SPL + _CalibrationDevice.CalValue) / 20)

        ' The whole recording and calculation runs only when no analyzer error is pending.
        If ((UPV.ErrorString = String.Empty)) Then
            Try
                UPVCommand("MMEM:LOAD:STAT '" & WorkingDirectory & "/Setups/REC.set'")
                UPVCommand("SENSe:VOLTage:RANGe:VALue " & RangeAbsolute.ToString(Globalization.CultureInfo.InvariantCulture))
                UPVCommand("SENSe:FUNCtion:RECord:LENGth " & m_recordLength.ToString(Globalization.CultureInfo.InvariantCulture))
                UPVCommand("SENSe:FUNCtion:RECord:FILE '" & FileName & "'")
                ' The manual trigger means recording starts with UPVStartRestart below and not on
                ' a signal event.
                UPVCommand("SENSe:FUNCtion:RECord:TRIGger:SOURce MANual")
                Measurebox.MeasurementDuration = m_recordLength
                Measurebox.MeasurementText = "Capturing sound..."
                Measurebox.Show()
                Application.DoEvents()
                Measurebox.StartProgressBar()
                UPVStartRestart()

                ' An overload during recording aborts the measurement before any calculation is
                ' done.
                If _Overload Then
                    MessageBox.Show("Select higher SPL range and try again!", "Overrange Error",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Stop)
                    _BreakMeasurement = True
                    EndMeasuring()
                    Exit Sub
                End If

                Measurebox.MeasurementText = "Calculating loudness..."
                Measurebox.Show()
                Application.DoEvents()

                ' Full scale in dB relative to the sound level: the level of RangeFactor(1) × 2^31
                ' minus the calibration offset. For example, a product of 1 with CalValue -120
                ' gives 120. This is the value handed to init_Zwicker.
                PlotYScale = 20 * Math.Log10(RangeFactor(1) * 2 ^ 31) - _CalibrationDevice.CalValue
                m_FS = PlotYScale

            Catch ex As Exception
                Measurebox.Hide()
                FileClose()
                _BreakMeasurement = True
                EnablePrinting(False)
                MessageBox.Show("Error during measurement.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            Try
                ' The header's duration and sample rate define how many samples the offline
                ' calculation expects.
                WaveReader.OpenFile(FileName)
                m_fileLength = WaveReader.Header.DurationInSeconds
                m_sampleRateFilterBank = WaveReader.Header.SamplesPerSecond
                comboBox_blockSize.SelectedIndex = 2
                Application.DoEvents()

            Catch ex As Exception
                _BreakMeasurement = True
                EnablePrinting(False)
                MessageBox.Show("Audio test file can not be opened.", "Open File Error",
                    MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

            ' Called even after a failure above; the pending _BreakMeasurement then makes it end
            ' early and clear the results.
            MeasureLoudnessOffline()

            ' Shows the full scale minus 3 dB only when blocks were computed, e.g. m_FS 120 shows
            ' 117.00 dBSPL.
            If Not m_ResultList.Count = 0 Then
                Label26.Text = "Full Scale: " & vbCrLf & (m_FS - 3).ToString("0.00") & " dBSPL"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits the open wave file into blocks of m_blockSizeFilterBank samples. Each block goes to
    ''' calc_Zwicker, and one m_Result plus one m_SpecificLoudness are stored per block. All block
    ''' results are then joined to take the loudness and loudness-level percentiles and draw the
    ''' diagrams. It uses m_fileLength, m_sampleRateFilterBank, m_blockSizeFilterBank, m_FS and
    ''' m_fieldType, all set before the call.
    ''' </summary>
    Private Sub MeasureLoudnessOffline()
        Dim WaveBlock() As Double
        Dim i As Int32
        Dim FileOK As Boolean
        Dim FileBlockSize As Int32
        Dim FilePosition As Int32

        Dim Result As m_Result
        Dim spectrum As m_SpecificLoudness

        Dim ResultCounter As Int32 = 0
        Dim Readingtoend As Boolean = False

        Try
            Measurebox.MeasurementText = "Calculating loudness..."
            Measurebox.Show()
            Application.DoEvents()


            ' Expected sample count from the header: duration times sample rate.
            m_samplesInWavFile = CType(m_fileLength * m_sampleRateFilterBank, Int32)
            m_sampleDownFactor = m_sampleRateFilterBank / m_sampleRateZwicker '500 = sample rate
            m_blockSizeZwicker = CType(m_blockSizeFilterBank / m_sampleDownFactor, Int32)

            ReDim m_sampleStorage(0 To m_samplesInWavFile - 1)
            ReDim m_samplesToProcess(0 To m_blockSizeFilterBank - 1)
            ReDim m_resultLoudness(0 To m_blockSizeZwicker - 1)
            ReDim m_resultVolumeLevel(0 To m_blockSizeZwicker - 1)
            ' 21 specific-loudness rows, each holding one full block of model values.
            ReDim m_resultSpecific(0 To 20, 0 To m_blockSizeZwicker - 1)

            Try
                Environment.CurrentDirectory = WorkingDirectory

                ' Must run before any calc_Zwicker call; the Finally always calls exit_Zwicker to
                ' match it.
                init_Zwicker(m_sampleRateFilterBank, m_sampleRateZwicker, m_FS, m_blockSizeFilterBank)

                Delay(500)
                If _BreakMeasurement Then Exit Sub


                If Readingtoend = False Then
                    ' The count is reset before the read, and the code then treats it as the
                    ' number of samples returned; zero is reported as an empty file.
                    m_samplesInWavFile = 0
                    If _BreakMeasurement Then Exit Sub
                    'Read file to end

                    If WaveReader.IsOpen Then
                        m_sampleStorage = WaveReader.GetMonoSamples(m_samplesInWavFile)

                        If m_samplesInWavFile = 0 Then
                            MessageBox.Show("Empty Wave File!", "File Error",
                                MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Else
                            ' Trims the storage to the samples actually read.
                            ReDim Preserve m_sampleStorage(m_samplesInWavFile - 1)

                            For i = 0 To m_samplesInWavFile - 1 Step m_blockSizeFilterBank
                                m_numberOfSamples = m_blockSizeFilterBank

                                ' Only the last block can be short. For example, 10 000 samples in
                                ' blocks of 4000 give 4000, 4000 and 10 000 Mod 4000 = 2000. Slots
                                ' past the count keep older samples, but only the count is passed
                                ' on.
                                If (m_samplesInWavFile - i) < m_blockSizeFilterBank Then
                                    m_numberOfSamples = m_samplesInWavFile Mod m_blockSizeFilterBank
                                End If

                                For FilePosition = i To m_numberOfSamples + i - 1
                                    m_samplesToProcess(FilePosition - i) = m_sampleStorage(FilePosition)
                                Next

                                If _BreakMeasurement Then Exit Sub

                                ' Offset 0 and the block's own count restrict the model to the
                                ' valid part of the buffer.
                                calc_Zwicker(m_samplesToProcess, 0, m_numberOfSamples, m_fieldType,
                                    m_resultLoudness, m_resultVolumeLevel, m_resultSpecific)
                                ' Trims the outputs to this block's model values, as many as the
                                ' wrapper copies back, e.g. 4000/96 ≈ 41.67 gives 41 values.
                                ReDim Preserve m_resultLoudness(Fix(m_numberOfSamples / m_sampleDownFactor) - 1)
                                ReDim Preserve m_resultVolumeLevel(Fix(m_numberOfSamples / m_sampleDownFactor) - 1)


                                ResultCounter += 1
                                ' The counter grows with each block, so the collection keys are
                                ' always unique.
                                Result = New m_Result(m_resultLoudness, m_resultVolumeLevel)
                                spectrum = New m_SpecificLoudness(m_resultSpecific)

                                If _BreakMeasurement Then Exit Sub

                                m_ResultList.Add(Result, Key:="Index" & ResultCounter.ToString)
                                m_SpecificList.Add(spectrum)

                            Next
                        End If
                    Else
                        MessageBox.Show("File was not opened correctly! " & System.Environment.NewLine &
                                        "Try opening it again. Then start the measurement again.",
                                        "File Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    End If
                Else
                    FileBlockSize = m_blockSizeFilterBank
                    ReDim WaveBlock(FileBlockSize - 1)
                    FilePosition = 0
                    FileOK = False

                    If WaveReader.IsOpen Then
                        Do
                            If _BreakMeasurement Then Exit Sub
                            WaveBlock = WaveReader.GetMonoSamplesBlock(FilePosition, FileBlockSize, FileOK)
                            If FilePosition = 0 Then
                                MessageBox.Show("Empty Wave File!", "File Error",
                                     MessageBoxButtons.OK, MessageBoxIcon.Hand)
                                FileOK = True
                            Else
                                If FilePosition Mod FileBlockSize > 0 Then
                                    ReDim Preserve WaveBlock(FilePosition Mod FileBlockSize - 1)
                                    FileBlockSize = WaveBlock.Length
                                End If
                                If _BreakMeasurement Then Exit Sub

                                calc_Zwicker(WaveBlock, 0, FileBlockSize, m_fieldType,
                                     m_resultLoudness, m_resultVolumeLevel, m_resultSpecific)

                                ResultCounter += 1
                                ReDim Preserve m_resultLoudness(Fix(FileBlockSize / m_sampleDownFactor) - 1)
                                ReDim Preserve m_resultVolumeLevel(Fix(FileBlockSize / m_sampleDownFactor) - 1)

                                Result = New m_Result(m_resultLoudness, m_resultVolumeLevel)
                                spectrum = New m_SpecificLoudness(m_resultSpecific)

                                If _BreakMeasurement Then Exit Sub

                                m_ResultList.Add(Result, Key:="Index" & ResultCounter.ToString)
                                m_SpecificList.Add(spectrum)

                            End If
                        Loop Until FileOK
                        FileOK = False
                    Else
                        MessageBox.Show("File was not opened correctly! " & System.Environment.NewLine &
                                        "Try opening it again. Then start the measurement again.",
                                        "File Error", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    End If
                End If

                Measurebox.MeasurementText = "Calculating percentile..."
                Measurebox.Show()
                Application.DoEvents()

                'END OF Reading audio file to end
                Dim ResultIndex As Int32

                ResultIndex = 0

                ' Sized for full blocks of m_blockSizeZwicker values, e.g. 3 blocks × 42 = 126.
                ' Actual blocks hold Fix(count / factor) values, e.g. 41 + 41 + 20 = 102, so the
                ' arrays are trimmed to ResultIndex afterwards.
                Dim resultloudnessTotal() As Double = New Double((m_ResultList.Count * m_blockSizeZwicker) - 1) {}
                Dim resultvolumeTotal() As Double = New Double((m_ResultList.Count * m_blockSizeZwicker) - 1) {}

                ' Collection items start at index 1.
                For i = 1 To m_ResultList.Count
                    Result = CType(m_ResultList.Item(i), m_Result)
                    For FilePosition = 0 To Result.ResultLoudness.Length - 1
                        resultloudnessTotal(ResultIndex) = Result.ResultLoudness(FilePosition)
                        resultvolumeTotal(ResultIndex) = Result.ResultVolume(FilePosition)
                        ResultIndex += 1
                    Next FilePosition
                Next i

                ReDim Preserve resultloudnessTotal(ResultIndex - 1)
                ReDim Preserve resultvolumeTotal(ResultIndex - 1)
                ' NumericUpDown1 supplies the percentage for both values. The loudness is shown in
                ' sone with two decimals and the loudness level in phon with one.
                TextBox1.Text = Percentile(resultloudnessTotal, CType(NumericUpDown1.Value, Double)).ToString("0.00") & " sone"
                TextBox13.Text = Percentile(resultvolumeTotal, CType(NumericUpDown1.Value, Double)).ToString("0.0") & " phon"
                CreateDiagramm()
                CreateSpecificDiagram()
                EnablePrinting(True)

            Catch ex As Exception
                ' Any error in the calculation discards all block results and disables printing
                ' without showing a message.
                m_ResultList.Clear()
                m_SpecificList.Clear()
                EnablePrinting(False)
            End Try

        Finally
            ' Runs on every exit, including the early Exit Sub on abort. It closes the file and
            ' the Zwicker routines and discards the results if aborted. Resetting
            ' _BreakMeasurement lets the next measurement start normally.
            WaveReader.CloseFile()
            exit_Zwicker()
            Measurebox.Hide()
            If _BreakMeasurement Then
                m_ResultList.Clear()
                m_SpecificList.Clear()
            End If
            _BreakMeasurement = False
        End Try
    End Sub

    Private Sub AppendIntensityPlot(Data(,) As Double, Count As Int32)

    End Sub

#End Region


End Class
