''' <summary>
''' The library's example: runs one briterix job on the files named and prints what comes back.
''' Like wavecutter, start it with the file system root as working directory and absolute paths.
''' </summary>
Module example

    ''' <summary>
    ''' Number of bytes run_wav shows in hex, taken from the start of ReadBuf after one ReadWaveData
    ''' call at the data start.
    ''' </summary>
    Private Const SHOWBYTES As Integer = 16

    ''' <summary>
    ''' One helper shared by chkwave and run_name; they call only its name and path splitters on it.
    ''' </summary>
    Dim cls_filestr As New fileString_class

    ''' <summary>
    ''' Each command needs an exact argument count, the command word included, as in "cut /a.wav 44
    ''' 1043 out.wav". Any other count falls through to the usage line. The return value is the exit
    ''' code: 0 on success, 1 on bad usage or any failed step.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        ' With no arguments, the empty string matches no Case, so args(0) is never read on an
        ' empty array.
        Select Case If(args.Length > 0, args(0), EM)
            Case "wav"
                If args.Length = 2 Then Return run_wav(args(1))
            Case "cut"
                ' START and END are passed on unchanged as makeMusicData's positions, which the
                ' tests treat as byte offsets in the file, not data offsets.
                If args.Length = 5 Then Return run_cut(args(1), CInt(args(2)), CInt(args(3)), args(4))
            Case "tag"
                If args.Length = 2 Then Return run_tag(args(1))
            Case "settag"
                If args.Length = 7 Then Return run_settag(args(1), args(2), args(3), args(4), args(5), args(6))
            Case "name"
                If args.Length = 2 Then Return run_name(args(1))
        End Select
        ' Reached both for an unknown command and for a known one with the wrong number of
        ' arguments.
        Console.WriteLine("usage: example wav FILE | cut FILE START END OUT | tag FILE | settag FILE SONG ARTIST ALBUM COMMENT YEAR | name PATH")
        Return 1
    End Function

    ''' <summary>
    ''' Sets Path and FileName from fname as the form does, then checks the format.
    ''' </summary>
    Private Function chkwave(ByVal cls_wave As wave_class, ByVal fname As String) As Boolean
        ' fileIO_class joins Path and FileName with no separator between them. getPathFromFullpath
        ' therefore keeps the trailing separator, as its test checks.
        cls_wave.Path = cls_filestr.getPathFromFullpath(fname)
        cls_wave.FileName = cls_filestr.getFilenameFromFullpath(fname)
        Dim ret As Integer = cls_wave.ChkWaveFileFormat(fname)
        Console.WriteLine("ChkWaveFileFormat: " & ret)
        ' Only 1 counts as valid. The tests show the failures as negative codes, from -10 to -18,
        ' one for each header field that is checked.
        Return ret = 1
    End Function

    ''' <summary>
    ''' Prints a call's result, with its err_discription when it failed; returns the exit code.
    ''' </summary>
    Private Function result(ByVal fn As String, ByVal ret As Long, ByVal err As String) As Integer
        ' A 0 result prints just "fn: 0". Any other result also prints the message. ret is Long so
        ' that both Integer and Long results fit.
        Console.WriteLine(fn & ": " & ret & If(ret = 0, EM, " " & err))
        ' Every nonzero result, positive or negative, becomes exit code 1.
        Return If(ret = 0, 0, 1)
    End Function

    Private Function run_wav(ByVal fname As String) As Integer
        Dim cls_wave As New wave_class
        ' samplingrate, readStartPos and the other fields printed below are filled by
        ' ChkWaveFileFormat, so the check must come first.
        If Not chkwave(cls_wave, fname) Then Return 1
        Console.WriteLine("samplingrate: " & cls_wave.samplingrate)
        Console.WriteLine("channel: " & cls_wave.channel)
        Console.WriteLine("blocksize: " & cls_wave.blocksize)
        Console.WriteLine("readStartPos: " & cls_wave.readStartPos)
        Console.WriteLine("chunklength_data: " & cls_wave.chunklength_data)
        ' The tests show ChkFileSize accepting sizes up to 2147483648 bytes and refusing one byte
        ' more.
        Console.WriteLine("GetFileSize: " & cls_wave.GetFileSize(fname) & " ChkFileSize: " & cls_wave.ChkFileSize(fname))
        ' The reads below need the open that openbin makes, and closebin must follow them. On
        ' failure the method returns here with nothing left to close.
        If result("openbin", cls_wave.openbin(), cls_wave.err_discription) <> 0 Then Return 1
        ' readStartPos is the first data byte: 44 for a 16-byte fmt chunk, and 58 for an 18-byte
        ' one followed by a fact chunk.
        Console.WriteLine("ReadSilentData: " & cls_wave.ReadSilentData(cls_wave.readStartPos))
        cls_wave.ReadWaveData(cls_wave.readStartPos, SHOWBYTES)
        Console.WriteLine("ReadWaveData: " & BitConverter.ToString(cls_wave.ReadBuf, 0, SHOWBYTES))
        Return result("closebin", cls_wave.closebin(), cls_wave.err_discription)
    End Function

    Private Function run_cut(ByVal fname As String, ByVal stpos As Integer, ByVal edpos As Integer, ByVal outname As String) As Integer
        Dim cls_wave As New wave_class
        If Not chkwave(cls_wave, fname) Then Return 1
        ' The tests show a bare OUT name written into the source file's folder, the Path that
        ' chkwave set.
        Return result("makeMusicData", cls_wave.makeMusicData(stpos, edpos, outname), cls_wave.err_discription)
    End Function

    Private Function run_tag(ByVal fname As String) As Integer
        Dim cls_sound As New sounddata_class
        ' Per the tests: 1 for a RIFF header, 2 for an MPEG frame sync or "ID3", 0 for anything
        ' else, and -1 for a missing file. StreamSize is the file length.
        Dim ret As Integer = cls_sound.chkFileType(fname)
        Console.WriteLine("chkFileType: " & ret & If(ret < 0, " " & cls_sound.err_discription, " StreamSize: " & cls_sound.StreamSize))
        Console.WriteLine("ChkID3Tag: " & cls_sound.ChkID3Tag(fname))
        ' GetID3Tag gives -2 for a file with no tag. The fields are then not printed.
        If result("GetID3Tag", cls_sound.GetID3Tag(fname), cls_sound.err_discription) <> 0 Then Return 1
        Console.WriteLine("SongName: " & cls_sound.SongName)
        Console.WriteLine("Artist: " & cls_sound.Artist)
        Console.WriteLine("Album: " & cls_sound.Album)
        Console.WriteLine("Comment: " & cls_sound.Comment)
        Return 0
    End Function

    Private Function run_settag(ByVal fname As String, ByVal song As String, ByVal artist As String, ByVal album As String, ByVal comment As String, ByVal year As String) As Integer
        Dim cls_sound As New sounddata_class
        ' The tag text travels on the object's properties; only the year goes in as an argument to
        ' SetID3Tag.
        cls_sound.SongName = song
        cls_sound.Artist = artist
        cls_sound.Album = album
        cls_sound.Comment = comment
        If result("SetID3Tag", cls_sound.SetID3Tag(fname, year), cls_sound.err_discription) <> 0 Then Return 1
        ' A fresh sounddata_class inside run_tag reads the file again, so what is printed is what
        ' was written, not these properties.
        Return run_tag(fname)
    End Function

    Private Function run_name(ByVal fpath As String) As Integer
        ' folder keeps its trailing separator, which decFileName and decFilePathName expect when
        ' they join it to a name.
        Dim folder As String = cls_filestr.getPathFromFullpath(fpath)
        Dim fname As String = cls_filestr.getFilenameFromFullpath(fpath)
        Console.WriteLine("getFilenameCore: " & cls_filestr.getFilenameCore(fpath))
        Console.WriteLine("getFilenameSub: " & cls_filestr.getFilenameSub(fpath))
        Console.WriteLine("getFilenameFromFullpath: " & fname)
        Console.WriteLine("getPathFromFullpath: " & folder)
        ' decFileName returns a name not yet used in folder. With x.mp3 and x_0.mp3 present, it
        ' gives x_1.mp3.
        Console.WriteLine("decFileName: " & cls_filestr.decFileName(folder, fname))
        Console.WriteLine("decFilePathName: " & cls_filestr.decFilePathName(folder, fname))
        Return 0
    End Function

End Module
