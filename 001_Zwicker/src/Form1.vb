' Connects to analyzer firmware through the Upx.Application object over TCP, sends commands and
' queries that are each followed by an error-queue check, and polls status registers while a
' measurement runs. It also works out an input scaling factor from filter settings, the voltage
' range and cached calibration values, and saves and restores form settings, a calibration file
' and a version file. InitiateUpx must succeed first, because UPVCommand and EndSweep only talk to
' the firmware when _UPVConnected is set. EndSweep and the two start routines share
' _BreakMeasurement to stop polling early. LoadSettings must read lines in exactly the order
' SaveSettings writes them.
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Runtime.InteropServices


Imports NationalInstruments.UI
Imports NationalInstruments.UI.WindowsForms


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "Declaration"
    Private UPV As Upx.Application
    ''' <summary>
    ''' Sentinel used as an out-of-range marker instead of Double.NaN; CalRange and RangeFactor
    ''' return it for invalid input or failure, and CalRange treats any cached value above 1.0E+37
    ''' as not yet read.
    ''' </summary>
    Const NaN As Double = 1.0E+38

    Private _CalibrationDevice As CalibrationData
    ''' <summary>
    ''' Channel selector carried in ReadCalibration; the file format written by StringPut/StringGet
    ''' is a length prefix followed by the characters.
    ''' </summary>
    Private EqualizationFileName() As String

    Private WorkingDirectory As String
    Private SignalDirectory As String
    Private SaveDirectory As String
    Private SetupFileName As String
    Private Version As String

    ''' <summary>
    ''' Set by UPVStartSingle and UPVStartRestart when the error queue is not empty after a run;
    ''' nothing here clears it again.
    ''' </summary>
    Private _UPVError As Boolean
    Private _UPVErrorMessage As String
    Private _UPVConnected As Boolean
    ''' <summary>
    ''' Polling loops exit as soon as this turns True; EndSweep sets it and each start routine
    ''' resets it before polling.
    ''' </summary>
    Private _BreakMeasurement As Boolean

    ''' <summary>
    ''' Cache of two calibration values, index 0 for channel 1 and index 1 for channel 2, filled
    ''' lazily by the CalRange property.
    ''' </summary>
    Private _CalRange() As Double
    ''' <summary>
    ''' True when the last status poll in UPVStartRestart saw both overload bits set.
    ''' </summary>
    Private _Overload As Boolean

    Private WithEvents Measurebox As Measuring

    Friend WithEvents NumericUpDown3 As System.Windows.Forms.NumericUpDown

    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents RadioButton_phon As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_sone As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents NumericUpDown4 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown5 As System.Windows.Forms.NumericUpDown
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
#End Region

#Region "UPV Firmware Control Functions"
    'Control of UPV Firmware
    Private Function InitiateUpx() As Boolean
        Dim FCount As Integer
        Dim FirmWareStatus As String
        Dim Conect As Boolean = False

        FCount = 0
        Try
            ' The firmware runs on the same machine, so the connection always goes to localhost; a
            ' failure here throws and lands in the Catch below.
            UPV.InitTCP("localhost")
            UPV.Timeout = 60001

            ' Polls the error queue until it reports a reply starting with "0", giving up after
            ' more than 10000 tries so a busy firmware cannot hang start-up forever.
            Do
                UPV.Write("SYST:ERR?")
                FirmWareStatus = UPV.Read()
                If FirmWareStatus.StartsWith("0") Then Conect = True
                FCount = FCount + 1
            Loop Until Conect Or FCount > 10000

            Conect = True
            _UPVConnected = True
        Catch ex As Exception ' Error connecting to the instrument. Shut down the sample.
            MessageBox.Show("Connection to UPV Firmware could not be established." & vbNewLine & "Check whether UPV firmware is running and try again!", "Connect UPV", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            _UPVConnected = False
            ' Closing the form ends the program path when the firmware cannot be reached, so
            ' callers only continue on a live connection.
            Close()
        End Try
        Return (Conect)
    End Function

    Private Sub CloseUpx()
        UPV.Close()
        _UPVConnected = False
    End Sub

    ''' <summary>
    ''' Sends one command and then drains a single error-queue entry; any reply not starting with
    ''' "0" is shown at once, so each command is checked on its own.
    ''' </summary>
    Private Sub UPVCommand(ByVal CommandString As String)
        Dim ErrorString As String

        If _UPVConnected Then
            'Send command
            UPV.Write(CommandString)

            UPV.Write("Syst:Err?")
            ' Read can return an empty string before the firmware answers, so reading repeats
            ' until text arrives.
            Do
                ErrorString = UPV.Read()
            Loop While ErrorString = String.Empty
            If Not ErrorString.StartsWith("0") Then
                MessageBox.Show("UPV Error" & vbCrLf & ErrorString, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End If
        Else
            MessageBox.Show("UPV Firmware not connected!", "Firmware Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Unlike UPVCommand this does not check _UPVConnected; it resends the query each time an empty
    ''' reply is read, then checks the error queue the same way and returns the first non-empty
    ''' answer.
    ''' </summary>
    Private Function UPVQuery(ByVal QueryString As String) As String
        Dim ReadString As String
        Dim ErrorString As String

        UPV.Write(QueryString)
        Do
            ReadString = UPV.Read()
            If ReadString = String.Empty Then
                UPV.Write(QueryString)
            End If
        Loop While ReadString = String.Empty

        UPV.Write("Syst:Err?")
        Do
            ErrorString = UPV.Read()
        Loop While ErrorString = String.Empty
        If Not ErrorString.StartsWith("0") Then
            MessageBox.Show("UPV Error" & vbCrLf & ErrorString, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        End If

        UPVQuery = ReadString
    End Function

    'Start Measuring and Data Aquisition for INIT:CONT OFF
    Private Sub UPVStartSingle()
        Dim ErrorString As String
        Dim StatOper As String
        ' Starts with both status bits set so the loop cannot end on the first poll; it holds the
        ' previous poll's value.
        Dim ProcessSweep As Integer = &H18 'States of UPV: measuring is on, analyzing is on

        _BreakMeasurement = False

        ' *CLS clears old status and error state so the polling below only sees events from this
        ' run.
        UPV.Write("*CLS")
        UPV.Write("INIT:CONT OFF")
        'Waiting for instrument in measuring mode
        Do
            'Delay for 200
            Snooze(200)

            If StatOper <> String.Empty Then
                ProcessSweep = CInt(Val(StatOper))
            End If

            'Waiting for instrument Sweep and Trigger Waiting
            UPV.Write("STAT:OPER:COND?")
            StatOper = UPV.Read()
        Loop Until (CLng(Val(StatOper)) And &H18) = 0 And (ProcessSweep And &H18) = 0 Or _BreakMeasurement

        'Test for errors reatin after measuring
        UPV.Write("Syst:Err?")
        Do
            ErrorString = UPV.Read()
        Loop While ErrorString = String.Empty
        ' The error is stored rather than shown so the caller can decide how to report it after
        ' the run.
        If Not ErrorString.StartsWith("0") Then
            _UPVError = True
            _UPVErrorMessage = ErrorString
        End If
    End Sub

    'Start Measuring and Data Aquisition for INIT:CONT RST;*OPC
    Private Sub UPVStartRestart()
        Dim ErrorString As String
        Dim StatOper As String = String.Empty
        Dim StatXque As String

        Dim ProcessSweep As Integer = &H18 'States of UPV: measuring is on, analyzing is on

        _BreakMeasurement = False

        UPV.Write("*CLS")
        ' *ESE 1 and *OPC make the operation-complete event visible in the status system for this
        ' restart-style run.
        UPV.Write("*ESE 1")
        UPV.Write("INIT:CONT RST;*OPC")
        'Waiting for instrument in measuring mode
        Do
            'Delay for 200
            Snooze(200)

            If StatOper <> String.Empty Then
                ProcessSweep = CInt(Val(StatOper))
            End If

            'Waiting for instrument Sweep and Trigger Waiting
            UPV.Write("STAT:OPER:COND?")
            StatOper = UPV.Read()

            'Proof for overload
            UPV.Write("STAT:XQUE:EVEN?")
            StatXque = UPV.Read()
            Dim XQue As Integer = CInt(Val(StatXque))
            ' Overload needs both bits 4 and 8 of the event register. Example: a reply of 13 gives
            ' 13 And 12 = 12, so overload; a reply of 4 gives 4, so not.
            _Overload = (XQue And 12) = 12
        Loop Until (CLng(Val(StatOper)) And &H18) = 0 And (ProcessSweep And &H18) = 0 Or _BreakMeasurement Or _Overload


        'Test for errors retain after measuring
        UPV.Write("Syst:Err?")
        Do
            ErrorString = UPV.Read()
        Loop While ErrorString = String.Empty
        If Not ErrorString.StartsWith("0") Then
            _UPVError = True
            _UPVErrorMessage = ErrorString
        End If
    End Sub

    ''' <summary>
    ''' Reads error-queue entries until one starts with "0", leaving the queue empty before new
    ''' commands are sent.
    ''' </summary>
    Private Sub ClearErrorQueue()
        Dim ErrorString As String

        Do
            UPV.Write("SYST:ERR?")
            ErrorString = UPV.Read()
        Loop Until ErrorString.StartsWith("0")
    End Sub

    'Provides content of CalRange-Array
    Private ReadOnly Property CalRange(ByVal Channel As Byte) As Double
        Get
            Dim Answer As String

            ' Only channels 1 and 2 are valid; any other value returns the NaN sentinel without
            ' touching the firmware.
            If Channel > 0 And Channel < 3 Then
                ' The first request for either channel reads both values from diagnostic addresses
                ' 8 and 9 and caches them, so later calls need no firmware traffic.
                If _CalRange(Channel - 1) > 1.0E+37 Then
                    UPVCommand("DIAGnostic:PASSword '1.4142'")
                    UPVCommand("DIAGnostic:ADJustment AANLr0")
                    UPVCommand("DIAGnostic:ADJustment:ADDRess 8")
                    Answer = UPVQuery("DIAGnostic:ADJustment:FDATa?")
                    _CalRange(0) = Val(Answer)
                    UPVCommand("DIAGnostic:ADJustment:ADDRess 9")
                    Answer = UPVQuery("DIAGnostic:ADJustment:FDATa?")
                    _CalRange(1) = Val(Answer)
                End If
                Return (_CalRange(Channel - 1))
            Else
                Return (NaN)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Builds a scaling factor from the number of active filters, the range factor for the
    ''' channel's current voltage range, and the cached calibration value. Any exception leaves the
    ''' NaN sentinel as the result.
    ''' </summary>
    Private Function RangeFactor(ByVal Channel As Byte) As Single
        Dim Answer As String
        Dim RF As Single = NaN
        Dim RangeValue As Single
        Dim UPVValue As Integer
        Dim FilterCount As Integer = 0
        ' Each filter whose query reply is not "OFF" raises FilterCount, which shifts the
        ' full-scale value in UPVValue below; four queries give a count from 0 to 4.
        Answer = UPVQuery("INPut:FILTer?")
        If Answer <> "OFF" Then
            FilterCount = FilterCount + 1
        End If
        Answer = UPVQuery("SENSe:FILTer?")
        If Answer <> "OFF" Then
            FilterCount = FilterCount + 1
        End If
        Answer = UPVQuery("SENSe:FILTer2?")
        If Answer <> "OFF" Then
            FilterCount = FilterCount + 1
        End If
        Answer = UPVQuery("SENSe:FILTer3?")
        If Answer <> "OFF" Then
            FilterCount = FilterCount + 1
        End If
        Answer = UPVQuery("SENSe:VOLTage:RANGe" & Channel.ToString() & ":VALue?")
        Try
            ' Maps the range reply text to a fixed factor; the match is on the exact string, so a
            ' reply in any other format leaves RangeValue at 0.
            Select Case Answer
                Case "0.018"
                    RangeValue = 179.3481
                Case "0.03"
                    RangeValue = 100.456
                Case "0.06"
                    RangeValue = 56.68059
                Case "0.1"
                    RangeValue = 31.74781
                Case "0.18"
                    RangeValue = 17.93803
                Case "0.3"
                    RangeValue = 10.04741
                Case "0.6"
                    RangeValue = 5.64233
                Case "1"
                    RangeValue = 3.16037
                Case "1.8"
                    RangeValue = 1.78566
                Case "3"
                    RangeValue = 1.00018
                Case "6"
                    RangeValue = 0.562685
                Case "10"
                    RangeValue = 0.317926
                Case "18"
                    RangeValue = 0.178076
                Case "30"
                    RangeValue = 0.09988
                Case "60"
                    RangeValue = 0.056434
                Case "100"
                    RangeValue = 0.03161
            End Select
            ' The product stays within Integer for every FilterCount from 0 to 4. Example: 0
            ' filters give (2^23-1)*2^8 = 2147483392; 1 filter gives (2^24-1)*2^7 = 2147483520; 4
            ' filters give 2147483632.
            UPVValue = CInt((2 ^ (23 + FilterCount) - 1) * 2 ^ (8 - FilterCount))
            ' The 2^FilterCount factor undoes the shift in UPVValue. If anything here throws, RF
            ' keeps its start value NaN.
            RF = CSng((2 ^ FilterCount) * (6.1224 / CalRange(Channel)) / RangeValue / UPVValue)
        Catch ex As Exception

        End Try

        Return (RF)
    End Function

    Private Sub EndSweep()
        If _UPVConnected Then
            ' The stop command is only sent when connected, but the break flag is set either way
            ' so any local polling loop still ends.
            UPV.Write("INIT:FORCE STOP")
        End If

        _BreakMeasurement = True
    End Sub

    ''' <summary>
    ''' Busy-waits while pumping messages so the form stays responsive; the wait ends once more than
    ''' DelayTime milliseconds have passed.
    ''' </summary>
    Private Sub Delay(ByVal DelayTime As Long)
        Dim LastTick As Long

        LastTick = Environment.TickCount
        Do
            Application.DoEvents()
        Loop Until Environment.TickCount - LastTick > DelayTime
    End Sub

    ''' <summary>
    ''' Like Delay but sleeps 50 ms per pass, so the wait is rounded up to steps of about 50 ms and
    ''' uses little CPU; a DelayTime of 200 takes about five passes.
    ''' </summary>
    Private Shared Sub Snooze(ByVal DelayTime As Long)
        Dim LastTick As Long

        LastTick = Environment.TickCount
        Do
            Thread.Sleep(50)
            Application.DoEvents()
        Loop Until Environment.TickCount - LastTick > DelayTime
    End Sub

    Private Function Average(ByVal Values() As Double) As Double
        Dim value As Double = 0.0
        For i As Integer = 0 To Values.Length - 1
            value += Values(i)
        Next
        ' An empty array gives 0.0 / 0, which is Double.NaN rather than an exception.
        Return (value / Values.Length)
    End Function

    Private Sub EndMeasuring()
        EndSweep()
        Measurebox.Hide()
        ' Reset after EndSweep so the flag does not stay set once the measuring box is hidden.
        _BreakMeasurement = False
    End Sub

#End Region

#Region "File Control"
    'Read and write files
    Private Function StringGet(ByVal FileNum As Integer) As String
        Dim Temp As String
        Dim StringLength As Integer

        FileGet(FileNum, StringLength)
        ' Space makes Temp as long as the stored string, so FileGet fills exactly that many
        ' characters; a length of 0 or less returns an empty string.
        Temp = Space(StringLength)
        If StringLength > 0 Then
            FileGet(FileNum, Temp)
        Else
            Temp = String.Empty
        End If
        StringGet = Temp
    End Function

    Private Sub StringPut(ByVal FileNum As Integer, ByVal Outstring As String)
        Dim x As Integer
        x = Outstring.Length
        FilePut(FileNum, x)
        FilePut(FileNum, Outstring)
    End Sub

    ''' <summary>
    ''' Reads a binary calibration file: a 9-character header, a usage byte and the calibration
    ''' value. Files with any other header are ignored, and errors only close the file.
    ''' </summary>
    Private Sub ReadCalibration(ByVal PathName As String, ByVal Channel As Byte)
        Dim CalibrationFile As String
        Dim CalibrationTimeStamp(1) As DateTime

        ' FileGet on a string reads as many characters as the string holds, so the header buffer
        ' must be 9 characters long.
        CalibrationFile = Space(9)
        Try
            If File.Exists(PathName) Then
                FileOpen(2, PathName, OpenMode.Binary, OpenAccess.Read)
                FileGet(2, CalibrationFile)

                If CalibrationFile = "RS_UPV_CL" Then
                    Dim Temp As Byte
                    FileGet(2, Temp)
                    _CalibrationDevice.Usage = Temp
                    FileGet(2, _CalibrationDevice.CalValue)
                    _CalibrationDevice.EqualizationFileName = String.Empty
                    ' Shows the sensitivity as 1000 * 10^((CalValue + 93.98) / 20). Example:
                    ' CalValue -93.98 gives "1000.00 mV/Pa"; -113.98 gives "100.00 mV/Pa".
                    TextBox11.Text = (1000 * 10 ^ ((_CalibrationDevice.CalValue + 93.98) / 20)).ToString("0.00 mV/Pa")
                End If
                FileClose(2)
            End If
        Catch ex As Exception
            FileClose(2)
        End Try

    End Sub

    ''' <summary>
    ''' Restores controls line by line from the setup file; the order must match SaveSettings. Files
    ''' without the header line are skipped, and the EOF checks let shorter files load without the
    ''' later lines.
    ''' </summary>
    Private Sub LoadSettings()
        Dim SetupVersion As String
        Dim Temp As String

        Try
            If File.Exists(SetupFileName) Then
                FileOpen(1, SetupFileName, OpenMode.Input)
                'Klartext des Files lesen
                SetupVersion = LineInput(1)
                If SetupVersion = "UPV_Zwicker-Loudness_SETUP" Then
                    'Tab1
                    Temp = LineInput(1)
                    CheckBox5.Checked = Val(Temp) = 1
                    Temp = LineInput(1)
                    CheckBox4.Checked = Val(Temp) = 1
                    Temp = LineInput(1)
                    NumericUpDown2.Value = CDec(Val(Temp))
                    'Tab 3
                    TextBox2.Text = LineInput(1)
                    ' Loads the calibration file named in the settings right away so the
                    ' sensitivity display matches the restored path.
                    ReadCalibration(TextBox2.Text, 1)
                    Temp = LineInput(1)
                    radioButton_free.Checked = Val(Temp) = 1
                    radioButton_diffuse.Checked = Val(Temp) = 0
                    Temp = LineInput(1)
                    NumericUpDown4.Value = CDec(Val(Temp))
                    Temp = LineInput(1)
                    NumericUpDown5.Value = CDec(Val(Temp))
                    Temp = LineInput(1)
                    NumericUpDown3.Value = CDec(Val(Temp))
                    Temp = LineInput(1)
                    NumericUpDown1.Value = CDec(Val(Temp))
                    'Tab 2
                    Temp = LineInput(1)
                    RadioButton_sone.Checked = Val(Temp) = 1
                    RadioButton_phon.Checked = Val(Temp) = 0
                    TextBox5.Text = LineInput(1)
                    TextBox10.Text = LineInput(1)
                    TextBox6.Text = LineInput(1)
                    TextBox7.Text = LineInput(1)
                    TextBox8.Text = LineInput(1)
                    TextBox9.Text = LineInput(1)
                    Temp = LineInput(1)
                    CheckBox2.Checked = Val(Temp) = 1
                    Temp = LineInput(1)
                    CheckBox3.Checked = Val(Temp) = 1
                    SignalDirectory = LineInput(1)
                    SaveDirectory = LineInput(1)
                    'Tab 4
                    If Not EOF(1) Then
                        Temp = LineInput(1)

                        Try

                            ' A saved tab index outside the current tab range throws; the empty
                            ' Catch keeps the default tab and lets loading go on.
                            TabControl1.SelectedIndex = CInt(Val(Temp))
                        Catch ex As Exception

                        End Try

                        Temp = LineInput(1)

                        Try

                            TabControl2.SelectedIndex = CInt(Val(Temp))
                        Catch ex As Exception

                        End Try

                        Temp = LineInput(1)
                        CheckBox1.Checked = Val(Temp) = 1
                        Temp = LineInput(1)
                        CheckBox6.Checked = Val(Temp) = 1

                        If Not EOF(1) Then
                            Temp = LineInput(1)
                            CheckBox7.Checked = Val(Temp) = 1

                        End If
                    End If
                End If
                FileClose(1)
            End If
        Catch ex As Exception
            ' FileClose with no argument closes every open file, so the handle is released
            ' wherever the read failed.
            FileClose()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the setup file from scratch: a header line, then one line per control in the order
    ''' LoadSettings expects, with check states as "1" or "0".
    ''' </summary>
    Private Sub SaveSettings()
        Try
            If File.Exists(SetupFileName) Then File.Delete(SetupFileName)

            FileOpen(2, SetupFileName, OpenMode.Output)
            PrintLine(2, "UPV_Zwicker-Loudness_SETUP") 'Version

            'Tab 1
            If CheckBox5.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            If CheckBox4.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            PrintLine(2, NumericUpDown2.Value.ToString())
            'Tab 3
            PrintLine(2, TextBox2.Text)
            If radioButton_free.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            PrintLine(2, NumericUpDown4.Value.ToString())
            PrintLine(2, NumericUpDown5.Value.ToString())
            PrintLine(2, NumericUpDown3.Value.ToString())
            PrintLine(2, NumericUpDown1.Value.ToString())
            'Tab 2
            If RadioButton_sone.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            PrintLine(2, TextBox5.Text)
            PrintLine(2, TextBox10.Text)
            PrintLine(2, TextBox6.Text)
            PrintLine(2, TextBox7.Text)
            PrintLine(2, TextBox8.Text)
            PrintLine(2, TextBox9.Text)
            If CheckBox2.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            If CheckBox3.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            PrintLine(2, SignalDirectory)
            PrintLine(2, SaveDirectory)
            'Tab 4
            PrintLine(2, TabControl1.SelectedIndex.ToString())
            PrintLine(2, TabControl2.SelectedIndex.ToString())
            If CheckBox1.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            If CheckBox6.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            If CheckBox7.Checked Then
                PrintLine(2, "1")
            Else
                PrintLine(2, "0")
            End If
            FileClose(2)
        Catch ex As Exception
            FileClose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the second line of Version.Inf only when the first line is the expected marker; a
    ''' missing file or a different marker returns an empty string.
    ''' </summary>
    Private Function ReadVersionFile() As String
        Dim VersionFile As String

        ReadVersionFile = String.Empty
        Try
            If File.Exists(WorkingDirectory & "\Version.Inf") Then
                FileOpen(4, WorkingDirectory & "\Version.Inf", OpenMode.Input)
                'Lesen des Klartexts
                VersionFile = LineInput(4)
                If VersionFile = "UPV_Zwicker-Loudness_VER" Then
                    'Lesen der Version mit Klartext
                    ReadVersionFile = LineInput(4)
                End If
                FileClose(4)
            End If
        Catch ex As Exception
            FileClose(4)
            MessageBox.Show("Error while reading version file.", "Input and Output Calibration for PESQ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Function

    ''' <summary>
    ''' Replaces Version.Inf with the marker line followed by the current Version value, the same
    ''' layout ReadVersionFile expects.
    ''' </summary>
    Private Sub WriteVersionFile()
        Try
            If File.Exists(WorkingDirectory & "\Version.Inf") Then File.Delete(WorkingDirectory & "\Version.Inf")

            FileOpen(4, WorkingDirectory & "\Version.Inf", OpenMode.Output)
            PrintLine(4, "UPV_Zwicker-Loudness_VER")
            PrintLine(4, Version)
            FileClose(4)
        Catch ex As Exception
            MessageBox.Show("Error while writing version file.", "Input and Output Calibration for PESQ", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub


#End Region

End Class
