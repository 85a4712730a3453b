' Stand-in for the audio analyzer's remote control (Upx.Application). The analyzer is a device
' that can't be had here. This class answers the program's commands from its own state and from
' the signal at its input 1: the WAV file named by the environment variable UPX_INPUT1 (a sample
' of 1.0 is 1 V; silence when it is unset). A recording is written as soon as it starts, as a
' 32-bit WAV scaled to the picked voltage range, and runs for its record length in real time.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO

Namespace Global.Upx

    Public Class Application
        ' The voltage ranges the analyzer picks from, and the level scale of each.
        Private Shared ReadOnly Ranges() As String = {"0.018", "0.03", "0.06", "0.1", "0.18", "0.3", "0.6", "1", "1.8", "3", "6", "10", "18", "30", "60", "100"}
        Private Shared ReadOnly RangeScales() As Double = {179.3481, 100.456, 56.68059, 31.74781, 17.93803, 10.04741, 5.64233, 3.16037, 1.78566, 1.00018, 0.562685, 0.317926, 0.178076, 0.09988, 0.056434, 0.03161}
        ' Adjustment data of the analog input, and the reference of the full-scale count.
        Private Const Adjustment As Double = 1.37
        Private Const AdjustmentReference As Double = 6.1224
        Private Const FullScaleCount As Double = 2147483392.0

        Private _connected As Boolean
        Private ReadOnly _errors As New Queue(Of String)
        Private _answer As String = String.Empty
        Private _range As Integer = Ranges.Length - 1
        Private _recordFile As String
        Private _recordLength As Double
        Private _recordingEnds As DateTime
        Private _overload As Boolean

        Public Property Timeout As Integer

        Public ReadOnly Property ErrorString As String
            Get
                Return If(_connected, String.Empty, "Analyzer not connected.")
            End Get
        End Property

        Public Sub InitTCP(ByVal host As String)
            _connected = True
        End Sub

        Public Sub Close()
            _connected = False
        End Sub

        ''' <summary>The answer to the last query written.</summary>
        Public Function Read() As String
            Return _answer
        End Function

        Public Sub Write(ByVal command As String)
            If Not _connected Then Throw New InvalidOperationException(ErrorString)
            For Each part As String In command.Split(";"c)
                Execute(part.Trim())
            Next
        End Sub

        Private Sub Execute(ByVal command As String)
            Dim space As Integer = command.IndexOf(" "c)
            Dim header As String = If(space < 0, command, command.Substring(0, space)).ToUpperInvariant()
            Dim argument As String = If(space < 0, String.Empty, command.Substring(space + 1).Trim().Trim("'"c))
            Select Case header
                Case "SYST:ERR?"
                    _answer = If(_errors.Count = 0, "0,""No error""", _errors.Dequeue())
                Case "*CLS"
                    _errors.Clear()
                    _overload = False
                Case "*RST"
                    _range = Ranges.Length - 1
                    _recordFile = Nothing
                Case "STAT:OPER:COND?"
                    ' Measuring and analyzing (&H18) while a recording runs.
                    _answer = If(DateTime.Now < _recordingEnds, "24", "0")
                Case "STAT:XQUE:EVEN?"
                    _answer = If(_overload, "12", "0")
                Case "INPUT:FILTER?", "SENSE:FILTER?", "SENSE:FILTER2?", "SENSE:FILTER3?"
                    _answer = "OFF"
                Case "SENSE:VOLTAGE:RANGE:VALUE"
                    ' The smallest range that holds the value asked for.
                    Dim wanted As Double = Double.Parse(argument, CultureInfo.InvariantCulture)
                    _range = 0
                    Do While _range < Ranges.Length - 1 AndAlso Double.Parse(Ranges(_range), CultureInfo.InvariantCulture) < wanted
                        _range += 1
                    Loop
                Case "SENSE:VOLTAGE:RANGE1:VALUE?"
                    _answer = Ranges(_range)
                Case "DIAGNOSTIC:ADJUSTMENT:FDATA?"
                    _answer = Adjustment.ToString(CultureInfo.InvariantCulture)
                Case "SENS:DATA1?"
                    _answer = InputLevel().ToString("0.000", CultureInfo.InvariantCulture)
                Case "SENSE:FUNCTION:RECORD:FILE"
                    _recordFile = argument
                Case "SENSE:FUNCTION:RECORD:LENGTH"
                    _recordLength = Double.Parse(argument, CultureInfo.InvariantCulture)
                Case "INIT:CONT"
                    If argument = "RST" AndAlso _recordFile IsNot Nothing Then Record()
                Case "INIT:FORCE"
                    _recordingEnds = DateTime.Now
                Case "MMEMORY:LOAD:STATE", "MMEM:LOAD:STAT"
                    ' A setup is a text file of commands.
                    If File.Exists(argument) Then
                        For Each line As String In File.ReadAllLines(argument)
                            If line.Trim() <> String.Empty Then Execute(line.Trim())
                        Next
                    Else
                        _errors.Enqueue("-256,""File name not found""")
                    End If
            End Select
        End Sub

        ''' <summary>RMS level of the input signal in dBV.</summary>
        Private Function InputLevel() As Double
            Dim rate As Integer
            Dim samples() As Double = ReadInput(rate)
            Dim sum As Double = 0
            For Each sample As Double In samples
                sum += sample * sample
            Next
            Return 20 * Math.Log10(Math.Max(Math.Sqrt(sum / samples.Length), 0.0000000001))
        End Function

        ''' <summary>
        ''' Writes the input signal, repeated to the record length, with the count that the picked
        ''' range gives one volt; past full scale it clips and reports an overload.
        ''' </summary>
        Private Sub Record()
            Dim rate As Integer
            Dim samples() As Double = ReadInput(rate)
            Dim count As Integer = CInt(_recordLength * rate)
            Dim countsPerVolt As Double = Adjustment * RangeScales(_range) * FullScaleCount / AdjustmentReference
            Using writer As New BinaryWriter(File.Create(_recordFile))
                writer.Write("RIFF".ToCharArray())
                writer.Write(36 + 4 * count)
                writer.Write("WAVEfmt ".ToCharArray())
                writer.Write(16)
                writer.Write(CShort(1))
                writer.Write(CShort(1))
                writer.Write(rate)
                writer.Write(4 * rate)
                writer.Write(CShort(4))
                writer.Write(CShort(32))
                writer.Write("data".ToCharArray())
                writer.Write(4 * count)
                For i As Integer = 0 To count - 1
                    Dim value As Double = samples(i Mod samples.Length) * countsPerVolt
                    If Math.Abs(value) > FullScaleCount Then
                        _overload = True
                        value = Math.Sign(value) * FullScaleCount
                    End If
                    writer.Write(CInt(value))
                Next
            End Using
            _recordingEnds = DateTime.Now.AddSeconds(_recordLength)
        End Sub

        ''' <summary>The first channel of the input WAV (8-bit to 32-bit PCM), 1.0 being full scale.</summary>
        Private Shared Function ReadInput(ByRef rate As Integer) As Double()
            Dim path As String = Environment.GetEnvironmentVariable("UPX_INPUT1")
            rate = 48000
            If String.IsNullOrEmpty(path) OrElse Not File.Exists(path) Then Return New Double() {0}
            Using reader As New BinaryReader(File.OpenRead(path))
                Dim channels, bits As Integer
                reader.BaseStream.Position = 12
                Do
                    Dim id As New String(reader.ReadChars(4))
                    Dim size As Integer = reader.ReadInt32()
                    Dim chunkEnd As Long = reader.BaseStream.Position + size
                    If id = "fmt " Then
                        reader.ReadInt16()
                        channels = reader.ReadInt16()
                        rate = reader.ReadInt32()
                        reader.ReadInt32()
                        reader.ReadInt16()
                        bits = reader.ReadInt16()
                    ElseIf id = "data" Then
                        Dim frameSize As Integer = channels * bits \ 8
                        Dim samples(Math.Max(1, size \ frameSize) - 1) As Double
                        For i As Integer = 0 To size \ frameSize - 1
                            Dim frame() As Byte = reader.ReadBytes(frameSize)
                            Dim value As Long = If(bits = 8, frame(0) - 128, CLng(frame(bits \ 8 - 1) And &H7F) - If(frame(bits \ 8 - 1) >= 128, 128, 0))
                            For b As Integer = bits \ 8 - 2 To 0 Step -1
                                value = value * 256 + frame(b)
                            Next
                            samples(i) = value / 2 ^ (bits - 1)
                        Next
                        Return samples
                    End If
                    reader.BaseStream.Position = chunkEnd + (size And 1)
                Loop
            End Using
        End Function
    End Class

End Namespace
