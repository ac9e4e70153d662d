''' <summary>
''' sounddata_class: file type and ID3v1 tags.
''' </summary>
<TestFixture>
Public Class sounddata_class_test

    <Test>
    Public Sub SetID3Tag_appends_then_replaces_tag()
        Dim fpath As String = Path.Combine(test_files.dir, "song.mp3")
        ' 200 zero bytes have no "TAG" 128 bytes from the end, so the first read reports -2.
        File.WriteAllBytes(fpath, New Byte(199) {})
        Dim reader As New sounddata_class
        Assert.That(reader.GetID3Tag(fpath), [Is].EqualTo(-2))
        Dim cls_sound As New sounddata_class
        cls_sound.SongName = "Song"
        cls_sound.Artist = "アーティスト"
        cls_sound.Album = "Album"
        cls_sound.Comment = "Comment"
        Assert.That(cls_sound.SetID3Tag(fpath, "2026"), [Is].EqualTo(0))
        ' 200 bytes plus one appended 128-byte ID3v1 tag.
        Assert.That(New FileInfo(fpath).Length, [Is].EqualTo(328))
        Assert.That(reader.GetID3Tag(fpath), [Is].EqualTo(0))
        ' The non-ASCII artist name must survive the 30-byte field unchanged.
        Assert.That({reader.SongName, reader.Artist, reader.Album, reader.Comment}, [Is].EqualTo({"Song", "アーティスト", "Album", "Comment"}))
        cls_sound.SongName = "Other"
        Assert.That(cls_sound.SetID3Tag(fpath, "2027"), [Is].EqualTo(0))
        ' An existing tag is overwritten in place, so the length stays at 328.
        Assert.That(New FileInfo(fpath).Length, [Is].EqualTo(328))
        Assert.That(reader.GetID3Tag(fpath), [Is].EqualTo(0))
        Assert.That(reader.SongName, [Is].EqualTo("Other"))
        ' The ID3v1 year starts 93 bytes into the tag: 3 for "TAG", then 30 each for title, artist
        ' and album.
        Assert.That(Encoding.ASCII.GetString(File.ReadAllBytes(fpath), 200 + 93, 4), [Is].EqualTo("2027"))
    End Sub

    ''' <summary>
    ''' 52 49 46 46 is "RIFF" and 49 44 33 is "ID3". FF FB and FF F3 are MPEG frame syncs, but a
    ''' three-byte file still gives 0.
    ''' </summary>
    <TestCase(New Byte() {&H52, &H49, &H46, &H46}, 1)>
    <TestCase(New Byte() {&HFF, &HFB, &H90, &H0}, 2)>
    <TestCase(New Byte() {&HFF, &HF3, &H90, &H0}, 2)>
    <TestCase(New Byte() {&H49, &H44, &H33, &H3}, 2)>
    <TestCase(New Byte() {&HFF, &HFB, &H90}, 0)>
    Public Sub chkFileType_tells_type_from_first_bytes(ByVal head() As Byte, ByVal expected As Integer)
        ' The hex of the header bytes names the file, so each case writes its own file.
        Dim fpath As String = Path.Combine(test_files.dir, BitConverter.ToString(head) & ".bin")
        File.WriteAllBytes(fpath, head)
        Dim cls_sound As New sounddata_class
        Assert.That(cls_sound.chkFileType(fpath), [Is].EqualTo(expected))
        Assert.That(cls_sound.StreamSize, [Is].EqualTo(head.Length))
    End Sub

    ''' <summary>
    ''' A file that another program holds open for reading, as a player does, can be read but not
    ''' written.
    ''' </summary>
    <Test>
    Public Sub reads_type_and_tag_of_file_held_open_for_reading()
        Dim fpath As String = Path.Combine(test_files.dir, "held.mp3")
        Dim song(299) As Byte
        song(0) = &HFF
        song(1) = &HFB
        ' The tag starts at 300 - 128 = 172, with the title "Held" right after "TAG".
        Encoding.ASCII.GetBytes("TAGHeld").CopyTo(song, 300 - 128)
        File.WriteAllBytes(fpath, song)
        Dim cls_sound As New sounddata_class
        ' The holder shares the file for reading only. Each of the three calls below must open it
        ' for reading alone, or the open fails.
        Using New FileStream(fpath, FileMode.Open, FileAccess.Read)
            Assert.That(cls_sound.chkFileType(fpath), [Is].EqualTo(2))
            Assert.That(cls_sound.ChkID3Tag(fpath), [Is].True)
            Assert.That(cls_sound.GetID3Tag(fpath), [Is].EqualTo(0))
        End Using
        ' SongName was filled during GetID3Tag and is read after the holder is released.
        Assert.That(cls_sound.SongName, [Is].EqualTo("Held"))
    End Sub

    <Test>
    Public Sub chkFileType_gives_minus_1_for_missing_file()
        Assert.That(New sounddata_class().chkFileType(Path.Combine(test_files.dir, "missing.mp3")), [Is].EqualTo(-1))
    End Sub

End Class
