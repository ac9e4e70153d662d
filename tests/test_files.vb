''' <summary>
''' Runs the tests with the file system root as working directory, as wavecutter is started, and
''' writes their files into one temporary folder.
''' </summary>
<SetUpFixture>
Public Class test_files

    Public Shared dir As String

    <OneTimeSetUp>
    Public Sub start()
        Environment.CurrentDirectory = "/"
        dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
    End Sub

    <OneTimeTearDown>
    Public Sub finish()
        Directory.Delete(dir, True)
    End Sub

    ''' <summary>
    ''' Writes a 16-bit stereo PCM WAV file whose data byte i is i Mod 251, and returns its full path.
    ''' An 18-byte fmt chunk ends with a zero extra size; fact puts a fact chunk before data.
    ''' </summary>
    Public Shared Function wavfile(ByVal name As String, Optional ByVal fmtlen As Integer = 16, Optional ByVal rate As Integer = 44100, Optional ByVal fact As Boolean = False, Optional ByVal datalen As Integer = 1000) As String
        Dim fpath As String = Path.Combine(dir, name)
        Dim data(datalen - 1) As Byte
        For i As Integer = 0 To datalen - 1
            data(i) = CByte(i Mod 251)
        Next
        Using bw As New BinaryWriter(File.Create(fpath))
            bw.Write(Encoding.ASCII.GetBytes("RIFF"))
            bw.Write(4 + 8 + fmtlen + If(fact, 12, 0) + 8 + datalen)
            bw.Write(Encoding.ASCII.GetBytes("WAVEfmt "))
            bw.Write(fmtlen)
            bw.Write(CShort(1))
            bw.Write(CShort(2))
            bw.Write(rate)
            bw.Write(rate * 4)
            bw.Write(CShort(4))
            bw.Write(CShort(16))
            If fmtlen = 18 Then bw.Write(CShort(0))
            If fact Then
                bw.Write(Encoding.ASCII.GetBytes("fact"))
                bw.Write(4)
                bw.Write(datalen \ 4)
            End If
            bw.Write(Encoding.ASCII.GetBytes("data"))
            bw.Write(datalen)
            bw.Write(data)
        End Using
        Return fpath
    End Function

    ''' <summary>
    ''' Overwrites the file's bytes at offset.
    ''' </summary>
    Public Shared Sub patch(ByVal fpath As String, ByVal offset As Integer, ByVal bytes() As Byte)
        Using fs As New FileStream(fpath, FileMode.Open)
            fs.Seek(offset, SeekOrigin.Begin)
            fs.Write(bytes, 0, bytes.Length)
        End Using
    End Sub

End Class
