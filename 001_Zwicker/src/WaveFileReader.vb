Imports System
Imports System.IO
Imports System.Windows.Forms

Public Class WaveFile

    Public Structure HeaderData
        Public FormatStructure As String         ' Should be 'RIFF'
        Public FileSize As Integer               ' filsize()
        Public FileSizeNoHeader As Integer       ' cksize() = filesize -8. The size of the previous field + 
        Public RiffType As String                ' ' Should be 'WAVE'
        Public FmtChunk As String                ' "fmt "
        Public FmtChunkSize As Integer           ' Should be 16 for uncompressed wave
        Public FormatTag As Integer              ' Format category
        Public FormatTagString As String         ' Format category as string
        Public Channels As Short                 ' Number of channels of sound, 1 or 2
        Public SamplesPerSecond As Integer       ' Sampling rate
        Public BytesPerSecond As Integer         ' Bytes per second
        Public BlockAlignment As Integer         ' Bytes per capture over all channels
        Public BitsPerSample As Integer          ' bits per sample or resolution, 8, 16..
        Public DurationInSeconds As Double
        'cb size or extra information
        Public ExtensionSize As Short
        Public ValidBits As Short
        Public ChannelMask As Integer
    End Structure


    Public Enum formatTagString
        Unknown = 0             '0x0000
        PCM = 1                 '0x0001: /* */ pcm_u8, pcm_s16 // PCM unsigned 8-bit and signed 16-bit
        ADPCM = 2               '0x0002
        IEEEfloat = 3           '0x0003
        VSELP = 4               '0x0004
        IbmCVSD = 5             '0x0005
        aLaw = 6                '0x0006: /* ITU-T G.711 */ pcmalaw
        uLaw = 7                '0x0007: /* ITU-T G.711 */ muLaw
        DTS = 8                 '0x0008
        DRM = 9                 '0x0009
        OkiADPCM = 10
        ImaADPCM = 11
        MediaspaceADPCM = 12
        SierraADPCM = 13
        G723ADPcm = 14
        DIGISTD = 15
        DIGIFIX = 16
        DolbyAC2 = 30
        GSM610 = 31
        RockwellADPCM = 59      '0x003b
        RockwellDIGITALK = 60   '0x003c
        G721ADPCM = 40
        G728CELP = 41
        MPEG = 50
        RT24 = 52
        PAC = 53
        MP3 = 55
        G726ADPCM = 64
        G722ADPCM = 65
        IBMuLaw = 101
        IBMaLaw = 102
        IbmADPCM = 103
        Development = &HFFFF
    End Enum

    Public Structure ExtraInfo
        Public FileSize As Integer     ' Including the tag
        Public TagLocation As Integer  ' Start point of the tag
        Public IsTagPresent As Boolean
    End Structure

    Public Structure StereoSample
        Public LeftChannel As Double
        Public RightChannel As Double
    End Structure

End Class

Public Class WaveFileReader
    'Based on:
    'Title: Microsoft guide to RIFF file formats, sample code 3-27
    'URL: http://www.microsoft.com/whdc/device/audio/multimedia/rifffile.mspx
    
    'Management variables
    Private _FileToRead As String
    Private fs As IO.FileStream
    Private br As IO.BinaryReader
    Private bw As IO.BinaryWriter
    'Variables read from the header
    Private _Header As WaveFile.HeaderData
    Private _ExtraData As WaveFile.ExtraInfo
    'Global management variables
    Private ChunkEnd As Long   'end of Data Chunk expressed in bytes minus the Data ID tag and the size info
    Private SampleCount As Long   '  SampleCount = _Header.SamplesPerSecond * _Header.DurationInSeconds
    'Samplescale
    Private Fs8 As Double = 2 ^ 7 'double is 64 bit
    Private Fs16 As Double = 2 ^ 15 'double is 64 bit
    Private Fs24 As Double = 2 ^ 23 'double is 64 bit
    Private Fs32 As Double = 2 ^ 31 'double is 64 bit

#Region "Constructor"

    Sub New()
    End Sub

#End Region

#Region "Properties"

    Private _SampleRate As Integer
    Public Property SampleRateOfFile() As Integer
        Get
            Return _SampleRate
        End Get
        Set(ByVal Value As Integer)
            _SampleRate = Value
        End Set
    End Property

    Private _IsOpen As Boolean
    Public Property IsOpen() As Boolean
        Get
            Return _IsOpen
        End Get
        Set(ByVal Value As Boolean)
            _IsOpen = Value
        End Set
    End Property

#End Region

#Region "Read Header functions"

    Private Sub ReadHeader()
        ' readheader sets the header information from the selected wav file and the binary reader position to the start of the data chunk

        Dim IntegerVar As Integer                ' New ints are added to the first 2 fields of the header
        Dim ShortIntegerVar As Int16             ' New int are added to all other header fields
        Dim StringVar As String                  ' New strings are added to the third and fourth field of the header

        'Initialise object information
        StringVar = Nothing
        ' the first 12 bits

        StringVar = New String(br.ReadChars(4))
        _Header.FormatStructure = StringVar
        If StringVar <> "RIFF" Then
            Throw New Exception("File is not a valid wave file")
        End If

        If fs.Length < 4 Then
            Throw New Exception("Unexpected end of file")
        End If

        fs.Position = 4
        IntegerVar = br.ReadInt32()
        _Header.FileSize = IntegerVar + 8                   ' FilesizeOn Disk = Size read + 8???
        _Header.FileSizeNoHeader = IntegerVar

        If fs.Length < 8 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 8

        StringVar = New String(br.ReadChars(4))
        If StringVar <> "WAVE" Then
            Throw New Exception("File is not a valid wave file")
        End If
        _Header.RiffType = StringVar                        '  first 12 bytes in wave file

        ' format header, 16 bytes
        If fs.Length < 12 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 12
        StringVar = New String(br.ReadChars(4))
        _Header.FmtChunk = StringVar

        If Not StringVar.StartsWith("fmt") Then      'the space can be dropped
            Throw New Exception("File is not a valid wave file")
        End If

        If fs.Length < 16 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 16
        IntegerVar = br.ReadInt32()                          ' header size for a calculation
        _Header.FmtChunkSize = IntegerVar                  'Standard = 16

        If fs.Length < 20 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 20
        ShortIntegerVar = br.ReadInt16()
        _Header.FormatTag = ShortIntegerVar
        _Header.FormatTagString = ShortIntegerVar.ToString

        If fs.Length < 22 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 22
        ShortIntegerVar = br.ReadInt16()
        _Header.Channels = ShortIntegerVar

        If fs.Length < 24 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 24
        IntegerVar = br.ReadInt32()
        _Header.SamplesPerSecond = IntegerVar
        SampleRateOfFile = _Header.SamplesPerSecond

        If fs.Length < 28 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 28
        IntegerVar = br.ReadInt32()
        _Header.BytesPerSecond = IntegerVar


        If fs.Length < 32 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 32
        ShortIntegerVar = br.ReadInt16()
        _Header.BlockAlignment = ShortIntegerVar


        If fs.Length < 34 Then
            Throw New Exception("Unexpected end of file")
        End If
        fs.Position = 34
        ShortIntegerVar = br.ReadInt16()
        _Header.BitsPerSample = ShortIntegerVar


        _Header.DurationInSeconds = (8 * (_Header.FileSize - 34)) / (_Header.SamplesPerSecond * _Header.BitsPerSample * _Header.Channels)

        If _Header.FmtChunkSize > 16 Then
            If fs.Length < 36 Then
                Throw New Exception("Unexpected end of file")
            End If
            fs.Position = 36
            ShortIntegerVar = br.ReadInt16()
            _Header.ExtensionSize = ShortIntegerVar

            If _Header.FmtChunkSize = 40 Then
                If fs.Length < 38 Then
                    Throw New Exception("Unexpected end of file")
                End If
                fs.Position = 38
                ShortIntegerVar = br.ReadInt16()
                _Header.ValidBits = ShortIntegerVar


                If fs.Length < 40 Then
                    Throw New Exception("Unexpected end of file")
                End If
                fs.Position = 40
                IntegerVar = br.ReadInt32()
                _Header.ChannelMask = IntegerVar
                If fs.Length < 44 Then
                    Throw New Exception("Unexpected end of file")
                End If
                fs.Position = 20 + _Header.FmtChunkSize
            End If
        End If


        IntegerVar = Nothing
        ShortIntegerVar = Nothing
        StringVar = Nothing
        'File is Open
    End Sub

    Private Function OpenNextDataChunk() As Boolean
        'assume that the binary reader is positioned at the start of a riff chunk, find the data chunk

        Dim IntegerVar As Integer                ' New ints are added to the first 2 fields of the header
        Dim ChunkSize As Integer
        Dim StringVar As String                  ' New strings are added to the third and fourth field of the header
        Dim IsDataCheck As Boolean = False

        'Initialise object information

        StringVar = New String(br.ReadChars(4))
        IntegerVar = br.ReadInt32()
        ChunkSize = IntegerVar

        If StringVar = "data" Then
            'record the position of the end of the data chunk; a cut-off file ends at its length

            ChunkEnd = Math.Min(fs.Position + ChunkSize, fs.Length)
            IsDataCheck = True
        Else
            'jump the stream to the next chunk start
            If fs.Length < fs.Position + ChunkSize Then
                Throw New Exception("Unexpected end of file")
            End If
            ' A chunk of odd size is followed by a pad byte.
            fs.Position += ChunkSize + (ChunkSize And 1)

        End If
        OpenNextDataChunk = IsDataCheck
    End Function

    Public Function OpenFile(ByVal FileName As String) As Boolean

        Dim FileExists As Boolean
        Dim FileAttr As FileAttributes

        FileExists = IO.File.Exists(FileName)

        If FileExists = False Then
            MessageBox.Show("Wave file '" & FileName & "' not found!", "Wave File Reader", MessageBoxButtons.OK, MessageBoxIcon.Error)
            IsOpen = False
            Return IsOpen
        End If

        FileAttr = IO.File.GetAttributes(FileName)
        FileAttr = FileAttr And Not FileAttributes.ReadOnly

        IO.File.SetAttributes(FileName, FileAttr)

        CloseFile()
        fs = New FileStream(FileName, FileMode.Open)
        br = New BinaryReader(fs)
        fs.Position = 0

        Try
            ReadHeader()

            SampleCount = CInt(Math.Round(_Header.SamplesPerSecond * _Header.DurationInSeconds))
            If SampleCount < 0 Then
                SampleCount = 0
            ElseIf SampleCount > fs.Length Then
                SampleCount = fs.Length
            End If

            'find the next data chunk
            Dim bResult As Boolean
            Do
                bResult = OpenNextDataChunk()
            Loop While bResult = False
        Catch
            ' A file that can't be read is not kept open.
            fs.Close()
            Throw
        End Try

        IsOpen = True
        Return IsOpen
    End Function

    Public Sub CloseFile()
        If IsOpen Then
            fs.Close()
            br = Nothing
            fs = Nothing
            SampleRateOfFile = Nothing
            IsOpen = False
        End If
    End Sub

    Public ReadOnly Property Header() As WaveFile.HeaderData
        Get
            Header = _Header
        End Get
    End Property

    Public ReadOnly Property ExtraData() As WaveFile.ExtraInfo
        Get
            ExtraData = _ExtraData
        End Get
    End Property

#End Region

#Region "Read samples functions"

    Public ReadOnly Property IsStereo() As Boolean
        Get
            IsStereo = (_Header.Channels = 2)
        End Get
    End Property

    Public ReadOnly Property IsMono() As Boolean
        Get
            IsMono = (_Header.Channels = 1)
        End Get
    End Property

    Public Function GetMonoSamples(ByRef LoopCount As Integer) As Double()
        'return mono samples in a double array
        Dim SampleData() As Double
        Dim SampleIndex As Integer
        ReDim SampleData(SampleCount - 1)

        For SampleIndex = 0 To SampleCount - 1

            If fs.Position < ChunkEnd - 1 Then         'end of the data chunk - 1

                LoopCount += 1

                Select Case _Header.BitsPerSample
                    Case 32
                        If _Header.FormatTag = WaveFile.formatTagString.IEEEfloat Then
                            SampleData(SampleIndex) = br.ReadSingle
                        Else
                            SampleData(SampleIndex) = (br.ReadInt32) / Fs32
                        End If
                    Case 24
                        Dim intvar As Integer
                        intvar = br.ReadByte
                        intvar = intvar + 256 * br.ReadByte
                        intvar = intvar + 65536 * br.ReadByte
                        If intvar And 8388608 Then
                            intvar = (intvar And 8388607) - 8388608
                        End If
                        SampleData(SampleIndex) = (intvar / Fs24)
                    Case 16
                        SampleData(SampleIndex) = (br.ReadInt16) / Fs16
                    Case 8
                        ' 8-bit samples are unsigned, with silence at 128.
                        SampleData(SampleIndex) = (br.ReadByte - 128) / Fs8
                End Select

            End If
        Next
        Return SampleData
    End Function

    Public Function GetMonoSamplesBlock(ByRef LoopCount As Integer, ByVal BlockLength As Integer, ByRef EndOfFile As Boolean) As Double()
        'return mono samples in a double array of block length
        Dim SampleData() As Double
        Dim SampleIndex As Integer
        ReDim SampleData(BlockLength - 1)

        For SampleIndex = 0 To BlockLength - 1

            If fs.Position < ChunkEnd - 1 Then

                LoopCount += 1

                Select Case _Header.BitsPerSample
                    Case 32
                        If _Header.FormatTag = WaveFile.formatTagString.IEEEfloat Then
                            SampleData(SampleIndex) = br.ReadSingle
                        Else
                            SampleData(SampleIndex) = (br.ReadInt32) / Fs32
                        End If
                    Case 24
                        Dim intvar As Integer
                        intvar = br.ReadByte
                        intvar = intvar + 256 * br.ReadByte
                        intvar = intvar + 65536 * br.ReadByte
                        If intvar And 8388608 Then
                            intvar = (intvar And 8388607) - 8388608
                        End If
                        SampleData(SampleIndex) = (intvar / Fs24)
                    Case 16
                        SampleData(SampleIndex) = (br.ReadInt16) / Fs16
                    Case 8
                        ' 8-bit samples are unsigned, with silence at 128.
                        SampleData(SampleIndex) = (br.ReadByte - 128) / Fs8
                End Select

            Else
                'no more samples
                EndOfFile = True
                Exit For

            End If

        Next

        If SampleIndex = BlockLength And fs.Position = ChunkEnd Then
            'OK, reached end of file exactly on the last sample of the requested block
            EndOfFile = True
        End If

        Return SampleData
    End Function

    Public Function Get16BitMonoSample() As Int16
        'return 1 sample as a signed 16 bit integer
        Dim IntVar As Integer
        Dim DblVar As Double
        Dim ShortIntVar As Int16

        Select Case _Header.BitsPerSample
            Case 32
                DblVar = (br.ReadInt32) / Fs32
                ShortIntVar = CShort(Math.Floor(DblVar * Fs16))
            Case 24
                IntVar = br.ReadByte
                IntVar = IntVar + 256 * br.ReadByte
                IntVar = IntVar + 65536 * br.ReadByte
                If IntVar And 8388608 Then
                    IntVar = (IntVar And 8388607) - 8388608
                End If
                DblVar = (IntVar) / Fs24
                ShortIntVar = CShort(Math.Floor(DblVar * Fs16))
            Case 16
                ShortIntVar = br.ReadInt16
        End Select

        Get16BitMonoSample = ShortIntVar
    End Function

    Public Function GetStereoSample() As WaveFile.StereoSample
        'not yet implemented
        Dim Sample As WaveFile.StereoSample
        GetStereoSample = Sample
    End Function

    Public ReadOnly Property FileEnd() As Boolean
        Get
            FileEnd = ((fs.Length - fs.Position < 16))
        End Get
    End Property

    Public Sub SkipSamples(ByVal SampleCount As Long)
        'move the file stream ahead by a number of samples
        If fs.Position + SampleCount * _Header.Channels * CInt(_Header.BitsPerSample / 8) < fs.Length Then
            fs.Position += SampleCount * _Header.Channels * CInt(_Header.BitsPerSample / 8)
        Else
            fs.Position = fs.Length
        End If
    End Sub

    Public Sub Reset()
        'move the file pointer to the start of the wav file
        Dim bResult As Boolean
        fs.Position = 0
        ReadHeader()
        Do
            bResult = OpenNextDataChunk()
        Loop While bResult = False
    End Sub

#End Region

End Class
