Imports _Zwicker
Imports Zwicker

Public Class RuleTests

    <Fact>
    Public Sub TheWaveReaderRejectsFilesThatAreNotRiffWaveWithFormat()
        ' Each header is padded to 44 bytes, the size of a full header. They have a wrong RIFF
        ' tag, a wrong WAVE tag, and a data chunk where the fmt chunk belongs.
        For Each header As String In {"RIFX" & New String(" "c, 40), "RIFF    WAVX" & New String(" "c, 32), "RIFF    WAVEdata" & New String(" "c, 28)}
            Dim file As String = NewPath("bad.wav")
            System.IO.File.WriteAllText(file, header)
            ' Any exception type passes; only its message is fixed.
            Dim thrown As Exception = Assert.ThrowsAny(Of Exception)(Function() New WaveFileReader().OpenFile(file))
            Assert.Equal("File is not a valid wave file", thrown.Message)
        Next
    End Sub

    <Fact>
    Public Sub TheWaveReaderDecodesSignedSamplesWholeOrInBlocks()
        ' Eight 24-bit samples of a 1 kHz tone at 8 kHz, amplitude 0.5, then a chunk of text.
        Dim file As String = WriteWav(8000, 24, 0.001, 0.5)
        ' A LIST chunk after the samples must not be read as samples.
        Using writer As New BinaryWriter(System.IO.File.Open(file, FileMode.Append))
            writer.Write("LIST".ToCharArray())
            writer.Write(4)
            writer.Write("INFO".ToCharArray())
        End Using
        Dim reader As New WaveFileReader
        reader.OpenFile(file)
        Dim count As Integer = 0
        Dim samples() As Double = reader.GetMonoSamples(count)
        ' 0.001 s at 8 kHz is 8 samples, and sample i is 0.5·sin(πi/4). So sample 1 is 0.5 ×
        ' 0.7071 = 0.3536 and sample 6 is −0.5.
        Assert.Equal(8, count)
        Assert.Equal(-0.5, samples(6), 4)
        Assert.Equal(0.3536, samples(1), 4)

        reader.Reset()
        Dim endOfFile As Boolean = False
        count = 0
        ' count adds up over the blocks: five samples, then the remaining three with endOfFile
        ' set, so rest(1) is sample 6.
        reader.GetMonoSamplesBlock(count, 5, endOfFile)
        Assert.False(endOfFile)
        Dim rest() As Double = reader.GetMonoSamplesBlock(count, 5, endOfFile)
        Assert.True(endOfFile)
        Assert.Equal(8, count)
        Assert.Equal(-0.5, rest(1), 4)

        ' 8-bit samples are unsigned.
        reader.OpenFile(WriteWav(8000, 8, 0.001, 0.5))
        ' The flag is set back by hand for the new file.
        endOfFile = False
        rest = reader.GetMonoSamplesBlock(count, 8, endOfFile)
        Assert.True(endOfFile)
        ' Sample 1 is written as CLng(0.5 × 0.7071 × 127) + 128 = 173, which read back around the
        ' midpoint 128 is about 0.35.
        Assert.Equal(0.35, rest(1), 2)

        ' 32-bit samples in floating point.
        file = WriteWav(8000, 32, 0.001, 0.5)
        Dim bytes() As Byte = System.IO.File.ReadAllBytes(file)
        ' Offset 20 is the format tag of the fmt chunk, and 3 marks IEEE floating point.
        bytes(20) = 3
        ' From byte 44, where the data starts, each 32-bit integer is replaced by itself divided
        ' by 2^31 as a Single.
        For i As Integer = 44 To bytes.Length - 4 Step 4
            BitConverter.GetBytes(CSng(BitConverter.ToInt32(bytes, i) / 2 ^ 31)).CopyTo(bytes, i)
        Next
        System.IO.File.WriteAllBytes(file, bytes)
        reader.OpenFile(file)
        Assert.Equal(0.3536, reader.GetMonoSamples(count)(1), 4)
        reader.CloseFile()
    End Sub

    <Fact>
    Public Sub MergesortOrdersAndPercentileTakesTheValueExceededByPct()
        Dim values() As Double = {5, 3, 9, 1, 7, 3}
        ' Sorts in place, ascending, keeping duplicates.
        Form1.Mergesort.sort(values)
        Assert.Equal({1.0, 3, 3, 5, 7, 9}, values)

        Using form As New Form1
            Dim series() As Double = Enumerable.Range(1, 1000).Select(Function(v) CDbl(1001 - v)).ToArray()
            ' The series runs from 1000 down to 1. The top 5%, 50 values, are 951 to 1000, and the
            ' lowest of them is returned; likewise 501 for 50%.
            Assert.Equal(951.0, CDbl(CallMember(form, "Percentile", series, 5.0)))
            Assert.Equal(501.0, CDbl(CallMember(form, "Percentile", series, 50.0)))
        End Using
    End Sub

    <Fact>
    Public Sub CompressionKeepsThePeakOfEachGroup()
        Using form As New Form1
            Dim curve As Form1.Curve
            curve.XArray = Enumerable.Range(0, 3000).Select(Function(v) v * 0.002).ToArray()
            curve.YArray = New Double(2999) {}
            curve.YArray(1501) = 7
            ' A factor of 3 turns 3000 points into 1000. The peak at 1501 falls in group 500
            ' (points 1500 to 1502), while its neighbouring groups stay 0.
            Dim compressed As Form1.Curve = CType(CallMember(form, "Compress", curve, CByte(3)), Form1.Curve)
            Assert.Equal(1000, compressed.YArray.Length)
            Assert.Equal(7.0, compressed.YArray(500))
            Assert.Equal(0.0, compressed.YArray(499) + compressed.YArray(501))
            ' Each group takes the x of its last point.
            Assert.Equal(curve.XArray(1502), compressed.XArray(500))

            Dim bands(20, 2999) As Double
            bands(8, 1501) = 7
            ' CompressX also swaps the axes from band by time to time by band, so 21 × 3000
            ' becomes 1000 × 21.
            Dim picture(,) As Double = CType(CallMember(form, "CompressX", bands, CByte(3)), Double(,))
            Assert.Equal({1000, 21}, {picture.GetLength(0), picture.GetLength(1)})
            Assert.Equal(7.0, picture(500, 8))
            Assert.Equal(0.0, picture(500, 7) + picture(499, 8))
        End Using
    End Sub

    ''' <summary>
    ''' Keeps each exception the wrapper reports and drops its messages.
    ''' </summary>
    Private Class Collector
        Implements I_Zwicker_Wrapper_Callbacks
        Public ReadOnly Errors As New List(Of Exception)

        Public Sub exceptionOccured(ByVal exception As Exception) Implements I_Zwicker_Wrapper_Callbacks.exceptionOccured
            Errors.Add(exception)
        End Sub

        Public Sub messageOutput(ByVal message As String) Implements I_Zwicker_Wrapper_Callbacks.messageOutput
        End Sub
    End Class

    <Fact>
    Public Sub ALoudnessSetupThatFailsGoesToTheRegisteredHandler()
        Dim handler As New Collector
        ' The handler is set for the whole module, so it is cleared in Finally for the other
        ' tests.
        Zwicker_Dll_Module.setupCallbackHandler(handler)
        Try
            ' An output rate above the input rate can't be set up.
            Zwicker_Dll_Module.init_Zwicker(500, 48000, 100, 4800)
        Finally
            Zwicker_Dll_Module.setupCallbackHandler(Nothing)
        End Try
        ' Exactly one error is reported, of the wrapper's exception type.
        Assert.IsType(Of exceptionHandler.ZwickerExceptions)(Assert.Single(handler.Errors))
    End Sub

End Class
