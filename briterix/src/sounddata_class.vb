' Recognises WAV and MP3 files by their first bytes, and reads or writes the 128-byte ID3v1 tag
' kept at the end of an MP3. The SongName, Artist, Album, Comment and Year properties hold the
' tag's text fields. GetID3Tag fills four of them from a file. SetID3Tag writes the current
' values, with the year taken from its argument, into a tag that either replaces the old one or is
' appended. SetID3Tag calls ChkID3Tag first to decide which. Each method that opens a file catches
' exceptions, stores the message in err_discription and returns a failure value instead of
' throwing.
Option Explicit On

Public Class sounddata_class

    ''' <summary>
    ''' Result codes of chkFileType. FT_ERR is also the failure result of SetID3Tag and GetID3Tag.
    ''' </summary>
    Private Const FT_ERR As Integer = -1
    Private Const FT_NOP As Integer = 0
    Private Const FT_WAV As Integer = 1
    Private Const FT_MP3 As Integer = 2

    Private Const TAGID As String = "TAG"
    ''' <summary>
    ''' The tag is the file's last 128 bytes: TAGID (3), title 30, artist 30, album 30, year 4,
    ''' comment 30 and one final byte, which add up to 128.
    ''' </summary>
    Private Const TAG_SIZE As Integer = 128
    ''' <summary>
    ''' Holds the identifier last decoded by ChkID3Tag or GetID3Tag, trimmed, whether or not it
    ''' matched TAGID.
    ''' </summary>
    Private w_tagid As String
    Private err_str As String

    ''' <summary>
    ''' Set by chkFileType to the length of the file it opened, whatever type is then returned.
    ''' </summary>
    Private w_fsize As Double
    Private w_songname As String
    Private w_artist As String
    Private w_album As String
    Private w_comment As String
    Private w_year As String

    Public Property Year() As String
        Get
            Return w_year
        End Get
        Set(ByVal Value As String)
            w_year = Value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return w_comment
        End Get
        Set(ByVal Value As String)
            w_comment = Value
        End Set
    End Property

    Public Property Album() As String
        Get
            Return w_album
        End Get
        Set(ByVal Value As String)
            w_album = Value
        End Set
    End Property

    Public Property Artist() As String
        Get
            Return w_artist
        End Get
        Set(ByVal Value As String)
            w_artist = Value
        End Set
    End Property

    Public Property SongName() As String
        Get
            Return w_songname
        End Get
        Set(ByVal Value As String)
            w_songname = Value
        End Set
    End Property

    Public Property err_discription() As String
        Get
            Return err_str
        End Get
        Set(ByVal Value As String)
            err_str = Value
        End Set
    End Property

    Public Property StreamSize() As Double
        Get
            Return w_fsize
        End Get
        Set(ByVal Value As Double)
            w_fsize = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns FT_WAV or FT_MP3 from the first four bytes. It returns FT_NOP when nothing matches
    ''' or the file is too short, and FT_ERR with err_discription set when opening or reading
    ''' throws.
    ''' </summary>
    Public Function chkFileType(ByVal path As String) As Integer

        Dim v1, v3 As Byte
        Dim wRet As Integer = 0
        Dim br As System.IO.BinaryReader
        Dim fs As System.IO.FileStream

        Dim buf() As Byte

        fs = Nothing
        ReDim buf(3)

        Try

            fs = New System.IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
            br = New IO.BinaryReader(fs)

            w_fsize = fs.Length                         ' get file stream size

            ' Files of 3 bytes or fewer are not read and return FT_NOP.
            If w_fsize > 3 Then

                buf = br.ReadBytes(4)                   ' get first 4 bytes

                ' An MP3 frame header starts with &HFF and a high nibble of &HF0 in the second
                ' byte; v3 is bits 2-1 of that byte, 1 for Layer III. For example, &HFB and &HF3
                ' both give v3 = 1 and are accepted. A file that starts with an ID3v2 tag ("ID3")
                ' is an MP3 too.
                v1 = buf(1) And &HF0                    ' check wav and mp3 id
                v3 = (buf(1) And &H6) >> 1
    
                ' The four-byte signature that selects FT_WAV is tested first, so a file matching
                ' it is never classified as MP3.
                If (buf(0) = &H52) And (buf(1) = &H49) And (buf(2) = &H46) And (buf(3) = &H46) Then
                    wRet = FT_WAV
                ElseIf (buf(0) = &HFF) And (v1 = &HF0) And (v3 = &H1) Then
                    wRet = FT_MP3
                ElseIf (buf(0) = &H49) And (buf(1) = &H44) And (buf(2) = &H33) Then
                    wRet = FT_MP3
                End If
            End If

            br.Close()
            fs.Close()
            fs = Nothing

        Catch ex As Exception

            If fs IsNot Nothing Then
                fs.Close()
            End If

            err_str = ex.Message
            wRet = FT_ERR
        End Try

        chkFileType = wRet

    End Function

    ''' <summary>
    ''' Returns 0 on success or FT_ERR with err_discription set. The whole file is read into
    ''' fr_byte, the tag is placed in that buffer, and the buffer is written back over the file.
    ''' </summary>
    Public Function SetID3Tag(ByVal path As String, ByVal m_year As String) As Long

        Dim tag_ex As Boolean
        Dim fi_size As Double
        Dim i As Double
        Dim wsize As Integer
        Dim j As Integer

        Dim tagbuf() As Byte
        Dim wsongname() As Byte
        Dim wartist() As Byte
        Dim walbum() As Byte
        Dim wcomment() As Byte
        Dim wreserved() As Byte
        Dim wreserved2() As Byte
        Dim wtagtype() As Byte
        Dim wyear() As Byte
        Dim fr_byte() As Byte
        Dim tagid() As Byte
        Dim upstr() As Byte
        Dim tailstr() As Byte
        Dim midstr() As Byte

        Dim fr As System.IO.FileStream = Nothing
        Dim fw As System.IO.FileStream = Nothing
        Dim bw As System.IO.BinaryWriter = Nothing
        Dim br As System.IO.BinaryReader = Nothing

        ReDim tagbuf(TAG_SIZE - 1)
        ReDim wsongname(29)
        ReDim wartist(29)
        ReDim walbum(29)
        ReDim wcomment(29)
        ReDim wyear(3)
        ReDim tagid(2)
        ReDim wtagtype(0)
        ReDim upstr(29)
        ReDim tailstr(29)
        ReDim midstr(29)
        ReDim wreserved2(29)
        ReDim wreserved(3)

        Try
            ' Decides whether the last 128 bytes are replaced or 128 new bytes are appended. A
            ' file under 256 bytes, or an exception inside ChkID3Tag, counts as having no tag.
            tag_ex = ChkID3Tag(path)

            fr = New IO.FileStream(path, IO.FileMode.Open)           ' read to fr_byte
            br = New IO.BinaryReader(fr)
            fi_size = fr.Length

            If tag_ex = True Then
                ' With a tag, only the bytes before it are read, and wsize points at the old tag's
                ' start. For example, a 1128-byte file has bytes 0-999 read, and the new tag goes
                ' at 1000.
                ReDim fr_byte(fi_size)
                For i = 0 To fi_size - (tagbuf.Length + 1)
                    fr_byte(i) = br.ReadByte()
                Next
                wsize = fi_size - tagbuf.Length
            Else
                ' Without a tag, the buffer has room for the whole file plus 128 bytes, and the
                ' tag starts at offset fi_size.
                ReDim fr_byte(fi_size + tagbuf.Length)
                For i = 0 To fi_size - 1
                    fr_byte(i) = br.ReadByte()
                Next
                wsize = fi_size
            End If
            br.Close()
            br = Nothing

            fr.Close()                          ' close original file 
            fr = Nothing

            ' The zeroed bytes pad every field whose text is shorter than its slot.
            For i = 0 To tagbuf.Length - 1      ' create write'tag
                tagbuf(i) = 0
            Next

            For i = 0 To wsongname.Length - 1
                wsongname(i) = 0
                upstr(i) = 0
            Next
            For i = 0 To wartist.Length - 1
                wartist(i) = 0
                tailstr(i) = 0
            Next

            For i = 0 To walbum.Length - 1
                walbum(i) = 0
                midstr(i) = 0
            Next
            For i = 0 To wcomment.Length - 1
                wcomment(i) = 0
                wreserved2(i) = 0
            Next
            For i = 0 To wyear.Length - 1
                wyear(i) = 0
                wreserved(i) = 0
            Next

            ' Stored as the tag's last byte, at offset 127 within the tag.
            wtagtype(0) = 13

            tagid = System.Text.Encoding.GetEncoding(932).GetBytes(sounddata_class.TAGID)
            ' A property that was never set is Nothing, and GetBytes then throws, which ends in
            ' FT_ERR.
            wreserved = System.Text.Encoding.GetEncoding(932).GetBytes(m_year)

            upstr = System.Text.Encoding.GetEncoding(932).GetBytes(w_songname)
            tailstr = System.Text.Encoding.GetEncoding(932).GetBytes(w_artist)
            midstr = System.Text.Encoding.GetEncoding(932).GetBytes(w_album)
            wreserved2 = System.Text.Encoding.GetEncoding(932).GetBytes(w_comment)

            ' A field whose code page 932 bytes exceed its slot (30, or 4 for the year) throws an
            ' out-of-range error in these loops. This happens before the file is opened for
            ' writing, so the file stays unchanged.
            For i = 0 To upstr.Length - 1
                wsongname(i) = upstr(i)
            Next
            For i = 0 To tailstr.Length - 1
                wartist(i) = tailstr(i)
            Next
            For i = 0 To midstr.Length - 1
                walbum(i) = midstr(i)
            Next
            For i = 0 To wreserved2.Length - 1
                wcomment(i) = wreserved2(i)
            Next
            For i = 0 To wreserved.Length - 1
                wyear(i) = wreserved(i)
            Next

            ' Each field is laid down in turn. After each For loop, i is one past the last index
            ' written, so wsize = i moves to the next field. For a 1000-byte file without a tag:
            ' TAG at 1000-1002, title 1003-1032, artist 1033-1062, album 1063-1092, year
            ' 1093-1096, comment 1097-1126 and the final byte at 1127.
            j = 0                               'create TAG
            For i = wsize To wsize + tagid.Length - 1
                fr_byte(i) = tagid(j)
                j += 1
            Next
            wsize = i

            j = 0
            For i = wsize To wsize + wsongname.Length - 1
                fr_byte(i) = wsongname(j)
                j += 1
            Next
            wsize = i

            j = 0
            For i = wsize To wsize + wartist.Length - 1
                fr_byte(i) = wartist(j)
                j += 1
            Next
            wsize = i

            j = 0
            For i = wsize To wsize + walbum.Length - 1
                fr_byte(i) = walbum(j)
                j += 1
            Next
            wsize = i

            j = 0
            For i = wsize To wsize + wyear.Length - 1           'write Year
                fr_byte(i) = wyear(j)
                j += 1
            Next

            wsize = i

            j = 0
            For i = wsize To wsize + wcomment.Length - 1        ' write comment
                fr_byte(i) = wcomment(j)
                j += 1
            Next
            wsize = i
            fr_byte(wsize) = wtagtype(0)                        'write tagtype

            ' FileMode.Open writes fr_byte over the file without truncating it first, so a failed
            ' write leaves the audio data as it was.
            fw = New IO.FileStream(path, IO.FileMode.Open)      ' write
            bw = New IO.BinaryWriter(fw)
           
            ' With a tag, exactly fi_size bytes are written, so the length is kept. Without one,
            ' fi_size + 128 bytes are written and the file grows by the tag.
            If tag_ex = True Then                                          ' if tag not append to last of file
                For i = 0 To fi_size - 1
                    fw.WriteByte(fr_byte(i))
                Next

            Else                                                   ' if tag append to last of file
                For i = 0 To fi_size + TAG_SIZE - 1
                    fw.WriteByte(fr_byte(i))
                Next
            End If

            'write data and close
            bw.Close()                                             'close
            bw = Nothing

            fw.Close()
            fw = Nothing


        Catch ex As Exception
            If br IsNot Nothing Then
                br.Close()
                br = Nothing
            End If

            If bw IsNot Nothing Then
                ' Closing flushes what a failed write left behind, which fails again and would
                ' throw from here; the first error is the one kept.
                Try
                    bw.Close()
                Catch
                End Try
                bw = Nothing
            End If

            If fr IsNot Nothing Then
                fr.Close()
                fr = Nothing
            End If

            If fw IsNot Nothing Then
                fw.Close()
                fw = Nothing
            End If

            err_str = ex.Message
            SetID3Tag = FT_ERR
            Exit Function
        End Try

        Return (0)

    End Function

    ''' <summary>
    ''' Reads the last 128 bytes of the file at path. When they start with TAGID, it fills SongName,
    ''' Artist, Album and Comment and returns 0. It returns -2 when the identifier differs, and
    ''' FT_ERR with err_discription set on an exception.
    ''' </summary>
    Public Function GetID3Tag(ByVal path As String) As Long
        Dim i As Double
        Dim fi As Byte
        Dim fi_size As Double
        Dim tagbuf() As Byte
        Dim wsongname() As Byte
        Dim wartist() As Byte
        Dim walbum() As Byte
        Dim wcomment() As Byte
        Dim wreserved() As Byte

        Dim fr As System.IO.FileStream = Nothing
        Dim br As System.IO.BinaryReader = Nothing

        ReDim tagbuf(TAG_SIZE - 1)
        ReDim wsongname(29)
        ReDim wartist(29)
        ReDim walbum(29)
        ReDim wcomment(29)
        ReDim wreserved(2)

        Try
            fr = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
            br = New IO.BinaryReader(fr)
            fi_size = fr.Length

            ' Reads and discards fi_size - 128 bytes so the reader sits at the tag's first byte.
            ' For example, a 1128-byte file discards bytes 0-999 and the tag is bytes 1000-1127.
            For i = 0 To fi_size - (tagbuf.Length + 1)
                fi = br.ReadByte()
            Next

            ' In a file shorter than 128 bytes, nothing is skipped and ReadBytes returns fewer
            ' bytes, so an index below can throw and end in FT_ERR.
            tagbuf = br.ReadBytes(TAG_SIZE)

            For i = 0 To wreserved.Length - 1
                wreserved(i) = tagbuf(i)
            Next

            w_tagid = System.Text.Encoding.GetEncoding(932).GetString(wreserved)
            w_tagid = w_tagid.Trim()

            ' On a mismatch the four properties keep their earlier values, because the return
            ' comes before any of them is assigned.
            If w_tagid <> TAGID Then
                br.Close()
                br = Nothing
                fr.Close()
                fr = Nothing
                Return (-2)
            End If

            ' Zero padding becomes spaces so that Trim removes it. Title, artist and album start
            ' at tag offsets 3, 33 and 63, matching the layout SetID3Tag writes.
            For i = 3 To wsongname.Length + 2       ' for 8 bit 0 to cord
                If tagbuf(i) = 0 Then tagbuf(i) = &H20
                wsongname(i - 3) = tagbuf(i)
            Next
            w_songname = System.Text.Encoding.GetEncoding(932).GetString(wsongname)
            w_songname = w_songname.Trim()

            For i = 33 To wartist.Length + 32
                If tagbuf(i) = 0 Then tagbuf(i) = &H20
                wartist(i - 33) = tagbuf(i)
            Next
            w_artist = System.Text.Encoding.GetEncoding(932).GetString(wartist)
            w_artist = w_artist.Trim()

            For i = 63 To walbum.Length + 62
                If tagbuf(i) = 0 Then tagbuf(i) = &H20
                walbum(i - 63) = tagbuf(i)
            Next
            w_album = System.Text.Encoding.GetEncoding(932).GetString(walbum)
            w_album = w_album.Trim()

            ' Comment starts at 97 because offsets 93-96 hold the year, which this method does not
            ' read into Year.
            For i = 97 To wcomment.Length + 96
                If tagbuf(i) = 0 Then tagbuf(i) = &H20
                wcomment(i - 97) = tagbuf(i)
            Next
            w_comment = System.Text.Encoding.GetEncoding(932).GetString(wcomment)
            w_comment = w_comment.Trim()

            br.Close()                          ' close original file 
            br = Nothing
            fr.Close()
            fr = Nothing

        Catch ex As Exception

            If br IsNot Nothing Then
                br.Close()
                br = Nothing
            End If
            If fr IsNot Nothing Then
                fr.Close()
                fr = Nothing
            End If

            err_str = ex.Message
            Return (FT_ERR)
        End Try

        Return 0

    End Function

    ''' <summary>
    ''' Returns True only when the last 128 bytes start with TAGID. An exception leaves blnRet False
    ''' and sets err_discription, so a failure looks the same as a missing tag.
    ''' </summary>
    Public Function ChkID3Tag(ByVal path As String) As Boolean

        Dim blnRet As Boolean = False
        Dim cnt As Double
        Dim i As Double
        Dim fi As Byte

        Dim tagbuf() As Byte
        Dim wreserved() As Byte

        Dim fr As System.IO.FileStream = Nothing
        Dim br As System.IO.BinaryReader = Nothing

        ReDim tagbuf(TAG_SIZE - 1)
        ReDim wreserved(2)

        Try
            fr = New IO.FileStream(path, IO.FileMode.Open, IO.FileAccess.Read)
            br = New IO.BinaryReader(fr)

            cnt = fr.Length
            ' Files under 256 bytes return False without being read. For example, a 255-byte file
            ' gives 127 < 128 and exits here.
            If (cnt - TAG_SIZE) < TAG_SIZE Then
                ChkID3Tag = False
                br.Close()
                br = Nothing
                fr.Close()
                fr = Nothing
                Exit Function
            End If

            ' Positions the reader at length - 128 in the same way as GetID3Tag, so a 1128-byte
            ' file skips 1000 bytes.
            For i = 0 To cnt - (tagbuf.Length + 1)
                fi = br.ReadByte()
            Next

            tagbuf = br.ReadBytes(TAG_SIZE)

            For i = 0 To wreserved.Length - 1
                wreserved(i) = tagbuf(i)
            Next

            w_tagid = System.Text.Encoding.GetEncoding(932).GetString(wreserved)
            w_tagid = w_tagid.Trim()

            If w_tagid.Equals(TAGID) = True Then
                blnRet = True
            End If

            br.Close()                          ' close original file 
            br = Nothing
            fr.Close()
            fr = Nothing

        Catch ex As Exception

            If br IsNot Nothing Then
                br.Close()
                br = Nothing
            End If

            If fr IsNot Nothing Then
                fr.Close()
                fr = Nothing
            End If

            err_str = ex.Message
        End Try

        Return (blnRet)

    End Function
End Class
