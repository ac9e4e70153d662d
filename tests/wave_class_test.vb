''' <summary>
''' wave_class: the format check, the copy each part of a split is made by, and the other reads.
''' </summary>
<TestFixture>
Public Class wave_class_test

    ''' <summary>
    ''' A wave_class on fpath, set up as the form sets it before a split.
    ''' </summary>
    Private Function checkedwave(ByVal fpath As String) As wave_class
        ' The same setup the form does: the split methods read their source from Path & FileName
        ' and write their output beside it.
        Dim cls_filestr As New fileString_class
        Dim cls_wave As New wave_class
        cls_wave.Path = cls_filestr.getPathFromFullpath(fpath)
        cls_wave.FileName = cls_filestr.getFilenameFromFullpath(fpath)
        Assert.That(cls_wave.ChkWaveFileFormat(fpath), [Is].EqualTo(1))
        Return cls_wave
    End Function

    <Test>
    Public Sub ChkWaveFileFormat_accepts_16_byte_fmt()
        Dim cls_wave As New wave_class
        Assert.That(cls_wave.ChkWaveFileFormat(test_files.wavfile("plain.wav")), [Is].EqualTo(1))
        ' 44 = 12 (RIFF and WAVE) + 8 + 16 (fmt chunk) + 8 (data header).
        Assert.That(cls_wave.readStartPos, [Is].EqualTo(44))
        Assert.That(cls_wave.chunklength_data, [Is].EqualTo(1000))
    End Sub

    <Test>
    Public Sub ChkWaveFileFormat_skips_fact_chunk_after_18_byte_fmt()
        Dim cls_wave As New wave_class
        Assert.That(cls_wave.ChkWaveFileFormat(test_files.wavfile("fact.wav", fmtlen:=18, rate:=48000, fact:=True)), [Is].EqualTo(1))
        ' 58 = 12 + 8 + 18 (fmt chunk) + 12 (fact chunk) + 8 (data header).
        Assert.That(cls_wave.readStartPos, [Is].EqualTo(58))
        Assert.That(cls_wave.samplingrate, [Is].EqualTo(48000))
        Assert.That(cls_wave.chunklength_data, [Is].EqualTo(1000))
    End Sub

    ''' <summary>
    ''' In the 16-byte fmt layout, offset 8 is "WAVE", 12 is "fmt " and 36 is "data". Each wrong tag
    ''' has its own code.
    ''' </summary>
    <TestCase(8, "WAVX", -11)>
    <TestCase(12, "fmtX", -12)>
    <TestCase(36, "LIST", -18)>
    Public Sub ChkWaveFileFormat_refuses_wrong_tag(ByVal offset As Integer, ByVal tag As String, ByVal expected As Integer)
        Dim fpath As String = test_files.wavfile("tag" & offset & ".wav")
        test_files.patch(fpath, offset, Encoding.ASCII.GetBytes(tag))
        Assert.That(New wave_class().ChkWaveFileFormat(fpath), [Is].EqualTo(expected))
    End Sub

    ''' <summary>
    ''' The offsets are the fmt length, format code, channels, sample rate and bits per sample. A
    ''' 2-byte patch at 24 works because 44100 has a zero high half.
    ''' </summary>
    <TestCase(16, 20, -14)>
    <TestCase(20, 3, -14)>
    <TestCase(22, 1, -15)>
    <TestCase(24, 22050, -16)>
    <TestCase(34, 8, -17)>
    Public Sub ChkWaveFileFormat_refuses_wrong_field(ByVal offset As Integer, ByVal value As Short, ByVal expected As Integer)
        Dim fpath As String = test_files.wavfile("field" & offset & ".wav")
        test_files.patch(fpath, offset, BitConverter.GetBytes(value))
        Assert.That(New wave_class().ChkWaveFileFormat(fpath), [Is].EqualTo(expected))
    End Sub

    <Test>
    Public Sub ChkWaveFileFormat_reads_past_end_of_short_file_as_zero()
        Dim text As String = Path.Combine(test_files.dir, "ten.txt")
        File.WriteAllText(text, "not a wav!")
        ' A 10-byte file reads as zeros past its end, so the first tag check fails with -10.
        Assert.That(New wave_class().ChkWaveFileFormat(text), [Is].EqualTo(-10))
        Dim cut As String = test_files.wavfile("cut.wav")
        Using fs As New FileStream(cut, FileMode.Open)
            ' Cut to 30 bytes, every field from offset 30 on reads as zero. Checking stops at bits
            ' per sample (offset 34) with -17.
            fs.SetLength(30)
        End Using
        Assert.That(New wave_class().ChkWaveFileFormat(cut), [Is].EqualTo(-17))
    End Sub

    <Test>
    Public Sub makeSplitMusicData2_writes_inclusive_range_after_46_byte_header()
        Dim src As String = test_files.wavfile("split.wav")
        ' Another reader holding the source open, as a player does, leaves it readable.
        Using New FileStream(src, FileMode.Open, FileAccess.Read)
            ' 54..153 inclusive is 100 bytes: data bytes 10 through 109.
            Assert.That(checkedwave(src).makeSplitMusicData2(54, 153, "split_000.wav", New System.Windows.Forms.ProgressBar()), [Is].EqualTo(0))
        End Using
        Dim partpath As String = Path.Combine(test_files.dir, "split_000.wav")
        Dim part() As Byte = File.ReadAllBytes(partpath)
        ' 46 header bytes plus 100 data bytes. The RIFF size at 4 is 146 - 8 = 138.
        Assert.That(part.Length, [Is].EqualTo(146))
        Assert.That(BitConverter.ToInt32(part, 4), [Is].EqualTo(138))
        Assert.That(BitConverter.ToInt32(part, 24), [Is].EqualTo(44100))
        Assert.That(BitConverter.ToInt32(part, 28), [Is].EqualTo(176400))
        Assert.That(BitConverter.ToInt16(part, 32), [Is].EqualTo(4))
        Assert.That(BitConverter.ToInt16(part, 34), [Is].EqualTo(16))
        ' The part carries an 18-byte fmt chunk, so its data length sits at 42 and its data starts
        ' at 46.
        Assert.That(BitConverter.ToInt32(part, 42), [Is].EqualTo(100))
        Assert.That(part.Skip(46), [Is].EqualTo(File.ReadAllBytes(src).Skip(54).Take(100)))
        Dim cls_wave As New wave_class
        Assert.That(cls_wave.ChkWaveFileFormat(partpath), [Is].EqualTo(1))
        Assert.That(cls_wave.readStartPos, [Is].EqualTo(46))
    End Sub

    <Test>
    Public Sub makeSplitMusicData2_copies_range_longer_than_one_block()
        ' 16777216 is 2^24. One thousand bytes more makes the range need a second pass, which
        ' shows as Maximum = 2.
        Dim datalen As Integer = 16777216 + 1000
        Dim src As String = test_files.wavfile("long.wav", datalen:=datalen)
        Dim pb As New System.Windows.Forms.ProgressBar()
        ' The end position is the last data byte, included.
        Assert.That(checkedwave(src).makeSplitMusicData2(44, 44 + datalen - 1, "long_000.wav", pb), [Is].EqualTo(0))
        Dim part() As Byte = File.ReadAllBytes(Path.Combine(test_files.dir, "long_000.wav"))
        Assert.That(BitConverter.ToInt32(part, 42), [Is].EqualTo(datalen))
        Assert.That(part.Skip(46).SequenceEqual(File.ReadAllBytes(src).Skip(44)), [Is].True)
        Assert.That(pb.Maximum, [Is].EqualTo(2))
        Assert.That(pb.Value, [Is].EqualTo(2))
    End Sub

    <Test>
    Public Sub makeSplitMusicData2_leaves_copy_unfinished_after_setstop()
        Dim cls_wave As wave_class = checkedwave(test_files.wavfile("stop.wav"))
        ' With setstop set before the call, only the 46-byte header gets written.
        cls_wave.setstop = True
        cls_wave.makeSplitMusicData2(44, 1043, "stop_000.wav", New System.Windows.Forms.ProgressBar())
        Assert.That(New FileInfo(Path.Combine(test_files.dir, "stop_000.wav")).Length, [Is].EqualTo(46))
    End Sub

    ''' <summary>
    ''' One unit of lead-in (rate bytes) comes before the range only where it stays clear of the
    ''' header; three units follow it.
    ''' </summary>
    <TestCase(100, 200, 100, 100 + 3 * 44100)>
    <TestCase(50000, 50100, 50000 - 44100, 44100 + 100 + 3 * 44100)>
    Public Sub makeMusicData_writes_lead_in_and_range(ByVal stpos As Integer, ByVal edpos As Integer, ByVal readfrom As Integer, ByVal datalen As Integer)
        ' 300000 data bytes leave room for three units of 44100 after either range. Case one: 100
        ' + 132300 = 132400. Case two reads from 5900: 44100 + 100 + 132300 = 176500.
        Dim src As String = test_files.wavfile("music" & stpos & ".wav", datalen:=300000)
        Using New FileStream(src, FileMode.Open, FileAccess.Read)
            Assert.That(checkedwave(src).makeMusicData(stpos, edpos, "music" & stpos & "_cut.wav"), [Is].EqualTo(0))
        End Using
        Dim part() As Byte = File.ReadAllBytes(Path.Combine(test_files.dir, "music" & stpos & "_cut.wav"))
        Assert.That(part.Length, [Is].EqualTo(46 + datalen))
        ' The RIFF size is the file length minus 8: (46 + datalen) - 8.
        Assert.That(BitConverter.ToInt32(part, 4), [Is].EqualTo(datalen + 38))
        Assert.That(BitConverter.ToInt32(part, 42), [Is].EqualTo(datalen))
        Assert.That(part.Skip(46).Take(1000), [Is].EqualTo(File.ReadAllBytes(src).Skip(readfrom).Take(1000)))
    End Sub

    <Test>
    Public Sub ReadSilentData_and_ReadWaveData_read_known_bytes()
        Dim src As String = test_files.wavfile("read.wav")
        Dim cls_wave As wave_class = checkedwave(src)
        Using New FileStream(src, FileMode.Open, FileAccess.Read)
            ' openbin succeeds while another reader holds the file open for reading.
            Assert.That(cls_wave.openbin(), [Is].EqualTo(0))
        End Using
        ' Offsets 54 and 55 are data bytes 10 and 11 (0A, 0B), read as the little-endian Int16
        ' &H0B0A.
        Assert.That(cls_wave.ReadSilentData(54), [Is].EqualTo(&HB0AS))
        ' The second argument acts as the last index, not a count: 7 fills eight bytes, 0 through
        ' 7.
        cls_wave.ReadWaveData(44, 7)
        Assert.That(cls_wave.ReadBuf, [Is].EqualTo(New Byte() {0, 1, 2, 3, 4, 5, 6, 7}))
        Assert.That(cls_wave.closebin(), [Is].EqualTo(0))
    End Sub

    ''' <summary>
    ''' 2147483648 is 2^31, which is accepted; one byte more is refused.
    ''' </summary>
    <TestCase(2147483648L, True)>
    <TestCase(2147483649L, False)>
    Public Sub ChkFileSize_accepts_up_to_2GB(ByVal size As Long, ByVal expected As Boolean)
        Dim fpath As String = Path.Combine(test_files.dir, "size" & size & ".wav")
        Using fs As New FileStream(fpath, FileMode.Create)
            ' SetLength sets the size without writing any data.
            fs.SetLength(size)
        End Using
        Assert.That(New wave_class().ChkFileSize(fpath), [Is].EqualTo(expected))
    End Sub

End Class
