' Validates the header of a 16-bit stereo linear PCM WAV file at 44.1 or 48 kHz, then reads
' samples from it or copies a byte range of its sample data into a new WAV file with a fixed
' 46-byte header. ChkWaveFileFormat (or the samplingrate setter) must run before the copy and read
' methods, because it fills the format fields, ONESECSAMPLES, ONESEC and the buffer mbuf that they
' use. makeMusicData, makeSplitMusicData2 and openbin all open the file named by Path concatenated
' with FileName. openbin and closebin bracket ReadSilentData and ReadWaveData, which share
' m_stream and m_binreader. Failures come back as negative codes or -1, with the exception message
' left in err_discription.
Option Strict On
Option Explicit On
Imports System.Text
Imports System.IO
Imports System.Math
Imports System.Windows.Forms

Public Class wave_class
#Region "Defined Area"
    'WaveFormフォーマットの定数領域

    Private Const BUFUNIT As Integer = 10 'バッファーリードする量を制御
    Private Const AFTERSEC As Double = 0.8
    Private Const PRISEC As Double = 0.2
    ''' <summary>
    ''' ONESECSAMPLES is the frame count per second, copied from the sampling rate. ONESEC is bytes
    ''' per second at 4 bytes a frame (two channels of 16 bits), e.g. 44100 gives 176400.
    ''' </summary>
    Private ONESECSAMPLES As Integer = 0
    Private ONESEC As Integer = 0

    ''' <summary>
    ''' Size of the header written by both copy methods: 12 bytes for RIFF/size/WAVE, 8 for the fmt
    ''' chunk header, 18 for its body and 8 for the data chunk header, so samples start at byte 46.
    ''' </summary>
    Private Const DATA_START_POS As Integer = 46

    Private m_wavehead As wavehead
    Private m_stream As System.IO.FileStream
    Private m_binreader As System.IO.BinaryReader
    Private m_binwriter As System.IO.BinaryWriter
    Private mbuf() As Byte

    ''' <summary>
    ''' Limit used by ChkFileSize, 2^31 bytes, kept as Double so it compares with the Double file
    ''' length without Integer overflow.
    ''' </summary>
    Private Const FIXED_2GB_SIZE As Double = 2.0 ^ 31 '2GBByte固定

    Private Const WAV_RIFF As String = "RIFF" '4BYTE 'Little Endian

    Private Const WAV_WAVE As String = "WAVE" '4BYTE
    Private Const WAV_FMT As String = "fmt " '4BYTE
    Private Const WAV_DATA As String = "data" '4BYTE
    Private Const WAV_FACT As String = "fact" '4BYTE 本来はDATA区にはあるべきものではない

    Private Const ZERO_SIZE As Integer = 0
    Private Const CHUNK_FMT_BYTE_16 As Integer = 16
    Private Const CHUNK_FMT_BYTE_18 As Integer = 18
    Private Const PCM_FORMATID As Integer = 1
    Private Const PCM_CH_MONO As Integer = 1
    Private Const PCM_CH_STEREO As Integer = 2
    Private Const PCM_SMPL_441 As Integer = 44100
    Private Const PCM_SMPL_480 As Integer = 48000
    Private Const PCM_BIT_16 As Integer = 16

    Private Const HEAD_PLUS_SIZE As Integer = 8

    'WaveFormチェック結果
    Private Const RET_WAV_NO_SET As Integer = -1
    Private Const RET_WAV_FALSE As Integer = 0
    Private Const RET_WAV_TRUE As Integer = 1

    ''' <summary>
    ''' ChkWaveFileFormat returns RET_WAV_TRUE or one of these negative codes, naming the first
    ''' check that failed; a fmt chunk size other than 16 or 18 is reported as RET_WAV_ERR_FORMATID.
    ''' </summary>
    Private Const RET_WAV_ERR_RIFF As Integer = -10
    Private Const RET_WAV_ERR_WAVE As Integer = -11
    Private Const RET_WAV_ERR_FMT As Integer = -12
    Private Const RET_WAV_ERR_FMT_BYTE As Integer = -13
    Private Const RET_WAV_ERR_FORMATID As Integer = -14
    Private Const RET_WAV_ERR_NOT_STEREO As Integer = -15
    Private Const RET_WAV_ERR_SAMPLE As Integer = -16
    Private Const RET_WAV_ERR_BIT As Integer = -17
    Private Const RET_WAV_ERR_DATA As Integer = -18
#End Region
    ''' <summary>
    ''' Header fields filled in by ChkWaveFileFormat in file order; each is left as it was when a
    ''' check fails and the method returns early.
    ''' </summary>
    Private w_FACT As String = Nothing 'FACT設定文字列
    Private w_WAVE As String = Nothing 'WAVE設定文字列
    Private w_DATA As String = Nothing 'DATA設定文字列
    Private w_RIFF As String = Nothing 'RIFF設定文字列
    Private w_FMT As String = Nothing 'FMT設定文字列
    Private w_CH As Integer = 0 'チャンネル設定数
    Private w_BIT As Integer = 0 'ビット数
    ''' <summary>
    ''' fmt_chunklength receives the RIFF size field at offset 4, while the fmt body size lives in
    ''' fmt_chunkbytelength.
    ''' </summary>
    Private fmt_chunklength As Integer = 0
    Private fact_chunklength As Integer = 0
    Private data_chunklength As Integer = 0
    Private w_FORMATID As Integer = 0
    Private fmt_chunkbytelength As Integer = 0
    Private w_samplingrate As Integer = 0
    Private w_blocksize As Integer = 0
    Private w_speed As Integer = 0
    Private w_exdatasize As Integer = 0
    ''' <summary>
    ''' Byte offset of the first sample, reset to 0 at the start of each check and set only once a
    ''' data chunk is found.
    ''' </summary>
    Private w_datastartpos As Integer = 0

    Private w_filename As String
    Private w_path As String
    Private err_str As String

    ''' <summary>
    ''' Polled between blocks by makeSplitMusicData2 so the UI can cancel a long copy.
    ''' </summary>
    Private w_stopflg As Boolean = False

#Region "Public Properties"
    ''' <summary>
    ''' Gives out mbuf itself, so the caller sees what ReadWaveData last read into it; setting
    ''' samplingrate or reading another size replaces the array.
    ''' </summary>
    Public Property ReadBuf() As Byte()
        Get
            Return mbuf
        End Get
        Set(ByVal value As Byte())
            mbuf = value
        End Set
    End Property

    Public Property err_discription() As String
        Get
            Return err_str
        End Get
        Set(ByVal value As String)
            err_str = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return w_filename
        End Get
        Set(ByVal value As String)
            w_filename = value
        End Set
    End Property
    Public Property Path() As String
        Get
            Return w_path
        End Get
        Set(ByVal value As String)
            w_path = value
        End Set
    End Property
    Public Property speed() As Integer
        Get
            Return w_speed
        End Get
        Set(ByVal tmp_speed As Integer)
            w_speed = tmp_speed
        End Set
    End Property

    ''' <summary>
    ''' Offset where sample data begins, e.g. 44 for a 16-byte fmt chunk directly followed by data.
    ''' </summary>
    Public Property readStartPos() As Integer
        Get
            Return w_datastartpos
        End Get
        Set(ByVal wPos As Integer)
            w_datastartpos = wPos
        End Set
    End Property

    Public Property blocksize() As Integer
        Get
            Return w_blocksize
        End Get
        Set(ByVal value As Integer)
            w_blocksize = value
        End Set
    End Property

    Public Property samplingrate() As Integer
        Get
            Return w_samplingrate
        End Get
        Set(ByVal sample_rate As Integer)
            w_samplingrate = sample_rate
            ONESECSAMPLES = w_samplingrate
            ONESEC = ONESECSAMPLES * 4
            ' ReDim takes an upper bound, so the buffer is one byte longer than ten seconds: 44100
            ' gives 1,764,001 bytes. Old contents are discarded.
            ReDim mbuf(ONESEC * BUFUNIT)
        End Set
    End Property

    Public Property channel() As Integer
        Get
            Return w_CH
        End Get
        Set(ByVal ch_no As Integer)
            w_CH = ch_no
        End Set
    End Property

    Public Property chunkbytelength_fmt() As Integer
        Get
            Return fmt_chunkbytelength
        End Get
        Set(ByVal Byte_Length As Integer)
            fmt_chunkbytelength = Byte_Length
        End Set
    End Property

    Public Property chunklength_fmt() As Integer
        Get
            Return fmt_chunklength
        End Get
        Set(ByVal chunk_length As Integer)
            fmt_chunklength = chunk_length
        End Set
    End Property
    Public Property chunklength_data() As Integer
        Get
            Return data_chunklength
        End Get
        Set(ByVal chunk_length As Integer)
            data_chunklength = chunk_length
        End Set
    End Property
    Public Property chunklength_fact() As Integer
        Get
            Return fact_chunklength
        End Get
        Set(ByVal chunk_length As Integer)
            fact_chunklength = chunk_length
        End Set
    End Property
    Public Property formatid() As Integer
        Get
            Return w_FORMATID
        End Get
        Set(ByVal format_id As Integer)
            w_FORMATID = format_id
        End Set
    End Property
    ''' <summary>
    ''' Setting True makes makeSplitMusicData2 stop at its next block check.
    ''' </summary>
    Public Property setstop() As Boolean
        Get
            Return w_stopflg
        End Get
        Set(ByVal value As Boolean)
            w_stopflg = value
        End Set
    End Property

#End Region

#Region "Public Function Area"
    Public Function ChkFactChunk() As Boolean

        ' w_DATA and w_FMT must have been read by ChkWaveFileFormat first; while they are Nothing,
        ' calling Equals on them throws.
        If w_DATA.Equals(WAV_FACT) = True Then
            Return True
        End If
        Return False
    End Function
    Public Function ChkDataChunk() As Boolean

        If w_DATA.Equals(WAV_DATA) = True Then
            Return True
        End If
        Return False
    End Function
    Public Function ChkFmtChunk() As Boolean
        If w_FMT.Equals(WAV_FMT) = True Then
            Return True
        End If

        Return False
    End Function
    Public Function Is16bit() As Boolean
        If w_BIT.Equals(PCM_BIT_16) = True Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' True only for exactly 44100 or 48000 Hz.
    ''' </summary>
    Public Function ChkSmplingRate() As Boolean
        If w_samplingrate.Equals(PCM_SMPL_441) = True Or w_samplingrate.Equals(PCM_SMPL_480) = True Then
            Return True
        End If
        Return False
    End Function
    Public Function IsStereo() As Boolean
        If w_CH.Equals(PCM_CH_STEREO) = True Then
            Return True
        End If
        Return False
    End Function
    Public Function IslinearPCM() As Boolean
        If w_FORMATID.Equals(PCM_FORMATID) = True Then
            Return True
        End If
        Return False
    End Function

    Public Function IsRiffFile() As Boolean
        ' Guards the case where no header has been read yet, so Equals is never called on Nothing.
        If w_RIFF Is Nothing Then Return False
        If w_RIFF.Equals(WAV_RIFF) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsWaveFile() As Boolean
        If w_WAVE Is Nothing Then Return False
        If w_WAVE.Equals(WAV_WAVE) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Walks the header at fixed offsets through fileIO_class, checking RIFF, WAVE, fmt, PCM
    ''' format, stereo, rate, 16 bits and the data chunk in that order, stopping at the first
    ''' failure.
    ''' </summary>
    Public Function ChkWaveFileFormat(ByVal path As String) As Integer
        Dim bGetRet As Integer = 0
        Dim ifdata As New fileIO_class
        Dim i As Integer, s_pos As Integer = 12
        Dim ary() As String
        Dim format18 As System.Boolean = True

        w_datastartpos = 0
        ' Rebuilds the directory from every component but the last, dropping empty ones and ending
        ' each with DS; the last component becomes the file name.
        ary = Split(path, DS)
        ifdata.Path = EM
        For i = 0 To UBound(ary) - 1
            If Not ary(i) = EM Then
                ifdata.Path += ary(i)
                ifdata.Path &= DS
            End If
        Next
        ifdata.FileName = ary(ary.GetUpperBound(0))
        ' Reads the 4-byte tag at offset 0 and decodes it with code page 932 (Shift-JIS); trimming
        ' drops padding before the comparison.
        w_RIFF = Encoding.GetEncoding(932).GetString(ifdata.ReadBinDataAs32tring(0)).Trim
        If IsRiffFile() = False Then
            bGetRet = RET_WAV_ERR_RIFF
            Return bGetRet
        End If
        fmt_chunklength = ifdata.ReadBinDataAs32(4)
        w_WAVE = Encoding.GetEncoding(932).GetString(ifdata.ReadBinDataAs32tring(8)).Trim
        If IsWaveFile() = False Then
            bGetRet = RET_WAV_ERR_WAVE
            Return bGetRet
        End If
        ' Not trimmed, because the expected tag "fmt " keeps its trailing space.
        w_FMT = Encoding.GetEncoding(932).GetString(ifdata.ReadBinDataAs32tring(s_pos))
        If ChkFmtChunk() = False Then
            bGetRet = RET_WAV_ERR_FMT
            Return bGetRet
        End If
        fmt_chunkbytelength = ifdata.ReadBinDataAs32(s_pos + 4)
        ' Only the 16-byte and 18-byte PCM fmt bodies are accepted; format18 decides whether the
        ' extra-size field is checked later.
        If fmt_chunkbytelength = CHUNK_FMT_BYTE_16 Then
            format18 = False
        ElseIf fmt_chunkbytelength = CHUNK_FMT_BYTE_18 Then
            format18 = True
        Else
            bGetRet = RET_WAV_ERR_FORMATID
            Return bGetRet
        End If
        w_FORMATID = ifdata.ReadBinDataAs16(s_pos + 8)
        If Not IslinearPCM() Then
            bGetRet = RET_WAV_ERR_FORMATID
            Return bGetRet
        End If
        w_CH = ifdata.ReadBinDataAs16(s_pos + 10)
        If Not IsStereo() Then
            bGetRet = RET_WAV_ERR_NOT_STEREO
            Return bGetRet
        End If
        w_samplingrate = ifdata.ReadBinDataAs32(s_pos + 12)
        If Not ChkSmplingRate() Then
            bGetRet = RET_WAV_ERR_SAMPLE
            Return bGetRet
        End If
        ' Same derivation as the samplingrate setter, so the read buffer matches the file's rate.
        ONESECSAMPLES = w_samplingrate
        ONESEC = ONESECSAMPLES * 4
        ReDim mbuf(ONESEC * BUFUNIT)

        ' speed holds the average-bytes-per-second field at offset 28, blocksize the block
        ' alignment at 32, and w_BIT the bits per sample at 34.
        w_speed = ifdata.ReadBinDataAs32(s_pos + 16)
        w_blocksize = ifdata.ReadBinDataAs16(s_pos + 20)
        w_BIT = ifdata.ReadBinDataAs16(s_pos + 22)
        If Not Is16bit() Then
            bGetRet = RET_WAV_ERR_BIT
            Return bGetRet
        End If
        ' An 18-byte fmt body ends with a 2-byte extra-data size at offset 36 that must be 0.
        If format18 Then
            w_exdatasize = ifdata.ReadBinDataAs16(s_pos + 24)
            If Not w_exdatasize = 0 Then
                bGetRet = RET_WAV_ERR_DATA
                Return bGetRet
            End If
        End If

        ' Skips the 8-byte fmt chunk header and its body: 12 + 8 + 16 = 36, or 38 for an 18-byte
        ' body.
        s_pos = s_pos + 8 + fmt_chunkbytelength
        w_DATA = Encoding.GetEncoding(932).GetString(ifdata.ReadBinDataAs32tring(s_pos))
        ' Stays an error unless a data chunk is found, either here or after a fact chunk.
        bGetRet = RET_WAV_ERR_DATA
        If ChkDataChunk() = True Then
            data_chunklength = ifdata.ReadBinDataAs32(s_pos + 4)
            fact_chunklength = 0
            w_FACT = EM
            ' Samples follow the 8-byte data chunk header, e.g. 36 + 8 = 44.
            w_datastartpos = s_pos + 8
            bGetRet = RET_WAV_TRUE
        End If
        ' Skips one fact chunk, which must be followed directly by data. With a 16-byte fmt and a
        ' 4-byte fact body at 36, the data header sits at 48 and samples at 56.
        If ChkFactChunk() = True Then
            w_FACT = w_DATA
            w_DATA = Nothing
            fact_chunklength = ifdata.ReadBinDataAs32(s_pos + 4)
            s_pos = s_pos + 8 + fact_chunklength
            w_DATA = Encoding.GetEncoding(932).GetString(ifdata.ReadBinDataAs32tring(s_pos))
            If ChkDataChunk() = False Then
                bGetRet = RET_WAV_ERR_DATA
                Return bGetRet
            End If
            data_chunklength = ifdata.ReadBinDataAs32(s_pos + 4)
            w_datastartpos = s_pos + 8
            bGetRet = RET_WAV_TRUE
        End If
        Return bGetRet
    End Function

    '試験コード
    Public Function makeMusicData(ByVal stpos As Integer, ByVal edpos As Integer, ByVal fname As String) As Long
        ' Copies the byte range from stpos to edpos plus surrounding audio into a new file fname
        ' in the same directory, behind a freshly built 46-byte header.
        Dim bytexch As Integer
        Dim bit_samples As Integer
        Dim blockalign As Short
        Dim ch As Short
        Dim riffchunklength As Integer
        Dim hchunklength As Integer
        Dim dchunklength As Integer
        Dim formattag As Short
        Dim samples As Integer, bardatasize As Integer
        Dim dnumber As Integer
        Dim readdata As Integer

        ' samples counts frames per second but is used as a byte count, so the lead-in of samples
        ' * dnumber bytes lasts a quarter second of stereo 16-bit audio, and the tail of samples *
        ' readdata bytes lasts three quarters.
        samples = ONESECSAMPLES
        dnumber = 1
        readdata = 3

        bardatasize = edpos - stpos
        ' Drops the lead-in when it would start inside the source header, i.e. when stpos is less
        ' than samples + 46.
        If stpos - samples * dnumber < DATA_START_POS Then dnumber = 0
        ' At 44100 Hz with stpos 1,000,000 and edpos 2,000,000 the size is 44100 + 1,000,000 +
        ' 132300 = 1,176,400 bytes, read from offset 955,900.
        bardatasize = samples * dnumber + bardatasize + samples * readdata
        '【WAVEヘッダー】
        '"RIFF"
        m_wavehead.tag = Encoding.GetEncoding(932).GetBytes(WAV_RIFF)
        'フォームタイプコード
        m_wavehead.formtypecode = Encoding.GetEncoding(932).GetBytes(WAV_WAVE)
        '"fmt "
        m_wavehead.tag2 = Encoding.GetEncoding(932).GetBytes(WAV_FMT)
        'fmtチャンクのバイト数
        hchunklength = CHUNK_FMT_BYTE_18
        ' Header values are turned into little-endian byte arrays by BitConverter on a
        ' little-endian machine, ready to be written at their fixed offsets.
        m_wavehead.chunklength2 = BitConverter.GetBytes(hchunklength)

        'フォーマットID リニアPCMならば1
        formattag = PCM_FORMATID
        m_wavehead.formattag = BitConverter.GetBytes(formattag)

        'チャンネル数 ステレオなら2
        ch = PCM_CH_STEREO
        m_wavehead.channels = BitConverter.GetBytes(ch)

        'サンプリング周期
        m_wavehead.samplingrate = BitConverter.GetBytes(ONESECSAMPLES)

        ' Average bytes per second is the frame rate times the 4-byte frame, e.g. 176400 at 44100
        ' Hz.
        bytexch = ONESECSAMPLES * 4 '1秒間の平均バイト数
        m_wavehead.avgbytes = BitConverter.GetBytes(bytexch)

        bit_samples = PCM_BIT_16
        ' Two channels times 16 bits divided by 8 gives a 4-byte block.
        blockalign = CType(ch * bit_samples / 8, Short) 'ブロックアライメント
        m_wavehead.blockalign = BitConverter.GetBytes(blockalign)

        ' bit_samples is an Integer, so 4 bytes go to offsets 34–37: the 16-bit sample size
        ' followed by a zero extra-data size, which fills the 18-byte fmt body.
        m_wavehead.bitsamples = BitConverter.GetBytes(bit_samples)

        '"data"
        m_wavehead.tag3 = Encoding.GetEncoding(932).GetBytes(WAV_DATA)

        dchunklength = bardatasize
        m_wavehead.chunklength3 = BitConverter.GetBytes(dchunklength)

        'ファイル全体のバイト数
        riffchunklength = dchunklength + 38
        ' The RIFF size excludes its own 8-byte tag and size field: 46 - 8 = 38 header bytes plus
        ' the sample data.
        m_wavehead.chunklength = BitConverter.GetBytes(riffchunklength)

        'Write Wavehead
        Dim temp_byte() As Byte
        ' ReDim makes bardatasize + 1 elements; only bardatasize bytes are read and written.
        ReDim temp_byte(bardatasize)
        Dim s_stream As FileStream = Nothing
        Dim d_stream As FileStream = Nothing
        Try
            s_stream = New FileStream(w_path & w_filename, FileMode.Open, FileAccess.Read)
            d_stream = New FileStream(w_path & fname, FileMode.Create)
            ' Reads start one lead-in before stpos, or at stpos when dnumber is 0.
            s_stream.Seek(CLng(stpos - samples * dnumber), SeekOrigin.Begin)
            s_stream.Read(temp_byte, 0, bardatasize)
            d_stream.Seek(0, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.tag, 0, m_wavehead.tag.Length)
            d_stream.Seek(4, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.chunklength, 0, m_wavehead.chunklength.Length)
            d_stream.Seek(8, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.formtypecode, 0, m_wavehead.formtypecode.Length)
            d_stream.Seek(12, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.tag2, 0, m_wavehead.tag2.Length)
            d_stream.Seek(16, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.chunklength2, 0, m_wavehead.chunklength2.Length)
            d_stream.Seek(20, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.formattag, 0, m_wavehead.formattag.Length)
            d_stream.Seek(22, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.channels, 0, m_wavehead.channels.Length)
            d_stream.Seek(24, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.samplingrate, 0, m_wavehead.samplingrate.Length)
            d_stream.Seek(28, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.avgbytes, 0, m_wavehead.avgbytes.Length)
            d_stream.Seek(32, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.blockalign, 0, m_wavehead.blockalign.Length)
            d_stream.Seek(34, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.bitsamples, 0, m_wavehead.bitsamples.Length)
            d_stream.Seek(38, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.tag3, 0, m_wavehead.tag3.Length)
            d_stream.Seek(42, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.chunklength3, 0, m_wavehead.chunklength3.Length)
            d_stream.Seek(DATA_START_POS, SeekOrigin.Begin)
            ' Length - 1 equals bardatasize, which matches the size written into the data chunk
            ' header.
            d_stream.Write(temp_byte, 0, temp_byte.Length - 1)
            s_stream.Close()
            d_stream.Close()
            makeMusicData = 0
        Catch ex As Exception
            If s_stream IsNot Nothing Then s_stream.Close()
            If d_stream IsNot Nothing Then d_stream.Close()
            err_str = ex.Message
            makeMusicData = -1
        End Try
    End Function
    ''' <summary>
    ''' Opens the file at Path &amp; FileName read-only for ReadSilentData and ReadWaveData. Path
    ''' must end with a separator, because the two are joined directly.
    ''' </summary>
    Public Function openbin() As Long
        Try
            m_stream = New FileStream(w_path & w_filename, FileMode.Open, FileAccess.Read)
            m_binreader = New BinaryReader(m_stream)
            openbin = 0
        Catch ex As Exception
            err_str = ex.Message
            openbin = -1
        End Try
    End Function

    ''' <summary>
    ''' The reader is closed before its stream. Calling this without a successful openbin throws
    ''' inside the Try and returns -1.
    ''' </summary>
    Public Function closebin() As Long
        Try
            m_binreader.Close()
            m_stream.Close()
            closebin = 0
        Catch ex As Exception
            err_str = ex.Message
            closebin = -1
        End Try
    End Function

    ''' <summary>
    ''' Returns the signed 16-bit sample at byte offset. On a failed seek or read it returns -1 and
    ''' sets err_discription, which a caller needs to tell that case apart from a real sample of -1.
    ''' </summary>
    Public Function ReadSilentData(ByVal offset As Long) As Short
        Try
            m_binreader.BaseStream.Seek(offset, SeekOrigin.Begin)
            Dim readbinsize As Short = m_binreader.ReadInt16
            Return (readbinsize)
        Catch ex As Exception
            err_str = ex.Message
            Return (-1)
        End Try
    End Function

    ''' <summary>
    ''' Reads mbuf.Length bytes from offset into mbuf, resizing mbuf to size + 1 bytes unless size
    ''' is the ten-second default. Needs openbin first. No value is assigned, so the Long result is
    ''' always 0; the data is read back through ReadBuf.
    ''' </summary>
    Public Function ReadWaveData(ByVal offset As Integer, ByVal size As Integer) As Long
        If size <> ONESEC * BUFUNIT Then ReDim mbuf(size)
        m_stream.Seek(offset, SeekOrigin.Begin)
        m_stream.Read(mbuf, 0, mbuf.Length)
    End Function

    ''' <summary>
    ''' Returns the file length as a Double.
    ''' </summary>
    Public Function GetFileSize(ByVal path As String) As Double
        Dim ifInfo As New FileInfo(path)

        Return ifInfo.Length
    End Function
    ''' <summary>
    ''' False only when the file is larger than 2^31 bytes; a file of exactly that size passes.
    ''' </summary>
    Public Function ChkFileSize(ByVal path As String) As Boolean
        If GetFileSize(path) > FIXED_2GB_SIZE Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Copies the inclusive byte range stpos to edpos into fname behind a 46-byte header, in 16 MiB
    ''' blocks, updating pb and checking setstop between blocks.
    ''' </summary>
    Public Function makeSplitMusicData2(ByVal stpos As Double, ByVal edpos As Double, ByVal fname As String, ByVal pb As System.Windows.Forms.ProgressBar) As Long
        Dim bytexch As Integer
        Dim bit_samples As Integer
        Dim blockalign As Short
        Dim ch As Short
        Dim riffchunklength As Integer
        Dim hchunklength As Integer
        Dim dchunklength As Integer
        Dim formattag As Short
        Dim readdata As Double
        Dim loopmax As Integer
        Dim loopcnt As Long, lefts As Long, leftdata As Long, blockno As Long, srcpos As Double, dstpos As Double

        ' Both ends are included, so stpos 100 to edpos 199 copies 100 bytes.
        readdata = edpos - stpos + 1

        '【WAVEヘッダー】
        '"RIFF"
        m_wavehead.tag = Encoding.GetEncoding(932).GetBytes(WAV_RIFF)

        m_wavehead.formtypecode = Encoding.GetEncoding(932).GetBytes(WAV_WAVE)
        '"fmt "
        m_wavehead.tag2 = Encoding.GetEncoding(932).GetBytes(WAV_FMT)
        'fmtチャンクのバイト数
        hchunklength = CHUNK_FMT_BYTE_18
        m_wavehead.chunklength2 = BitConverter.GetBytes(hchunklength)

        'フォーマットID リニアPCMならば1
        formattag = PCM_FORMATID
        m_wavehead.formattag = BitConverter.GetBytes(formattag)

        'チャンネル数 ステレオなら2
        ch = PCM_CH_STEREO
        m_wavehead.channels = BitConverter.GetBytes(ch)

        'サンプリング周期
        m_wavehead.samplingrate = BitConverter.GetBytes(ONESECSAMPLES)

        bytexch = ONESECSAMPLES * 4 '1秒間の平均バイト数
        m_wavehead.avgbytes = BitConverter.GetBytes(bytexch)

        bit_samples = PCM_BIT_16
        blockalign = CType(ch * bit_samples / 8, Short) 'ブロックアライメント
        m_wavehead.blockalign = BitConverter.GetBytes(blockalign)

        m_wavehead.bitsamples = BitConverter.GetBytes(bit_samples)

        '"data"
        m_wavehead.tag3 = Encoding.GetEncoding(932).GetBytes(WAV_DATA)

        ' CInt throws for ranges beyond Integer's range; that exception is raised before the Try,
        ' so it reaches the caller instead of becoming -1.
        dchunklength = CInt(readdata)
        m_wavehead.chunklength3 = BitConverter.GetBytes(dchunklength)

        'ファイル全体のバイト数
        riffchunklength = CInt(readdata + 38)
        m_wavehead.chunklength = BitConverter.GetBytes(riffchunklength)

        Dim s_stream As FileStream = Nothing
        Dim d_stream As FileStream = Nothing
        Try

            s_stream = New FileStream(w_path & w_filename, FileMode.Open, FileAccess.Read)
            d_stream = New FileStream(w_path & fname, FileMode.Create)
            d_stream.Seek(0, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.tag, 0, m_wavehead.tag.Length)
            d_stream.Seek(4, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.chunklength, 0, m_wavehead.chunklength.Length)
            d_stream.Seek(8, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.formtypecode, 0, m_wavehead.formtypecode.Length)
            d_stream.Seek(12, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.tag2, 0, m_wavehead.tag2.Length)
            d_stream.Seek(16, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.chunklength2, 0, m_wavehead.chunklength2.Length)
            d_stream.Seek(20, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.formattag, 0, m_wavehead.formattag.Length)
            d_stream.Seek(22, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.channels, 0, m_wavehead.channels.Length)
            d_stream.Seek(24, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.samplingrate, 0, m_wavehead.samplingrate.Length)
            d_stream.Seek(28, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.avgbytes, 0, m_wavehead.avgbytes.Length)
            d_stream.Seek(32, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.blockalign, 0, m_wavehead.blockalign.Length)
            d_stream.Seek(34, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.bitsamples, 0, m_wavehead.bitsamples.Length)
            d_stream.Seek(38, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.tag3, 0, m_wavehead.tag3.Length)
            d_stream.Seek(42, SeekOrigin.Begin)
            d_stream.Write(m_wavehead.chunklength3, 0, m_wavehead.chunklength3.Length)
            d_stream.Seek(DATA_START_POS, SeekOrigin.Begin)

            loopcnt = CLng(edpos - stpos + 1)
            ' Block size is 2^24 = 16,777,216 bytes. A 40,000,000-byte range gives loopmax 2 full
            ' blocks and leftdata 6,445,568.
            lefts = 16777216
            ' One byte larger than a block, because of the upper-bound rule; only lefts or
            ' leftdata bytes are used.
            Dim writedate(CInt(lefts)) As Byte
            loopmax = CInt(Fix(loopcnt / lefts))
            leftdata = loopcnt Mod lefts

            ' One progress step per full block plus one for the remainder, e.g. a maximum of 3 for
            ' the example above.
            pb.Maximum = loopmax + 1
            For blockno = 0 To loopmax - 1
                ' On cancel both streams are closed and the function exits with its default result
                ' 0, leaving a partly written output file.
                If w_stopflg Then
                    s_stream.Close()
                    d_stream.Close()
                    Exit Function
                End If
                ' Source and destination advance together, one block at a time, offset by stpos
                ' and by the 46-byte header.
                srcpos = lefts * blockno + stpos
                s_stream.Seek(CLng(srcpos), SeekOrigin.Begin)
                s_stream.Read(writedate, 0, CInt(lefts))
                dstpos = lefts * blockno + DATA_START_POS
                d_stream.Seek(CLng(dstpos), SeekOrigin.Begin)
                d_stream.Write(writedate, 0, CInt(lefts))
                ' Lets the form process events during the copy, which is how a handler can set
                ' setstop mid-copy.
                Application.DoEvents()
                pb.Value = CInt(blockno)
            Next
            ' Copies the final partial block, if any, after the full blocks.
            If leftdata <> 0 Then
                If w_stopflg Then
                    s_stream.Close()
                    d_stream.Close()
                    Exit Function
                End If
                srcpos = lefts * loopmax + stpos
                s_stream.Seek(CLng(srcpos), SeekOrigin.Begin)
                s_stream.Read(writedate, 0, CInt(leftdata))
                dstpos = lefts * loopmax + DATA_START_POS
                d_stream.Seek(CLng(dstpos), SeekOrigin.Begin)
                d_stream.Write(writedate, 0, CInt(leftdata))
                Application.DoEvents()
                ' After the loop blockno equals loopmax (or stays 0 when no full block ran), so
                ' this sets the bar to its maximum.
                pb.Value = CInt(blockno + 1)
            End If
            s_stream.Close()
            d_stream.Close()
            makeSplitMusicData2 = 0
        Catch ex As Exception
            If s_stream IsNot Nothing Then s_stream.Close()
            If d_stream IsNot Nothing Then d_stream.Close()
            err_str = ex.Message
            makeSplitMusicData2 = -1
        End Try
    End Function
#End Region
    ''' <summary>
    ''' One byte array per header field, each written at its fixed offset by the copy methods; it
    ''' holds only the bytes produced by Encoding and BitConverter.
    ''' </summary>
    Private Structure wavehead
#Region "Public Data"
        Public tag() As Byte
        Public chunklength() As Byte
        Public formtypecode() As Byte
        Public tag2() As Byte
        Public chunklength2() As Byte
        Public formattag() As Byte
        Public channels() As Byte
        Public samplingrate() As Byte
        Public avgbytes() As Byte
        Public blockalign() As Byte
        Public bitsamples() As Byte
        Public tag3() As Byte
        Public chunklength3() As Byte
#End Region
    End Structure


End Class
