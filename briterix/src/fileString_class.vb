' Splits file names and paths into their parts and picks file names that do not collide with
' existing files. getFilenameCore and getFilenameSub break a name at its dots into the part before
' the last dot and the suffix. decFileName and decFilePathName use those two parts to build
' numbered candidates such as core_0.sub. getFilenameFromFullpath and getPathFromFullpath break a
' full path at DS, and the directory part ends with DS, which suits the path argument of the
' decFile methods because they concatenate it directly with the name.
Option Explicit On
Imports System.String

Public Class fileString_class

    Private err_str As String

    Public Property err_discription() As String
        Get
            Return err_str
        End Get
        Set(ByVal Value As String)
            err_str = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins every dot-separated piece except the last, skipping pieces equal to EM, so "a.b.mp3"
    ''' gives "a.b". A name with no dot has no piece before the suffix, so it returns cl1's starting
    ''' value.
    ''' </summary>
    Public Function getFilenameCore(ByVal fname As String) As String
        Dim mline As Array
        Dim i As Integer
        Dim cl1 As String = EM

        mline = fname.Split(".")            ' 分解

        For i = 0 To mline.GetUpperBound(0) - 1
            If mline(i).ToString <> EM Then
                cl1 += mline(i) + "."
            End If
        Next

        If cl1.EndsWith(".") Then
            cl1 = cl1.Substring(0, cl1.Length - 1)
        End If

        Return cl1                              ' file名分離

    End Function

    ''' <summary>
    ''' A name without a dot comes back whole, as its own suffix.
    ''' </summary>
    Public Function getFilenameSub(ByVal fname As String) As String
        Dim mline As Array

        mline = fname.Split(".")            ' 分解

        Return mline(mline.GetUpperBound(0))    ' サフィックス

    End Function

    Public Function decFileName(ByVal path As String, ByVal fname As String) As String
        Dim wCore As String = EM
        Dim wSub As String = EM
        Dim wRetFilePath As String
        Dim efn As String
        Dim cnt As Integer
        wSub = getFilenameSub(fname)                     ' サフィックスを取得
        wCore = getFilenameCore(fname)                   ' ファイル名を取得

        wRetFilePath = path + fname
        efn = fname
        cnt = 0
        ' Tries fname first, then core_0.sub, core_1.sub and so on. If a.mp3 and a_0.mp3 exist,
        ' the loop stops at a_1.mp3 and returns that name without the path.
        Do While IO.File.Exists(wRetFilePath)
            wRetFilePath = path + wCore + "_" + Format(cnt) + "." + wSub
            efn = wCore + "_" + Format(cnt) + "." + wSub
            cnt += 1
        Loop
        Return (efn)

    End Function

    Public Function decFilePathName(ByVal path As String, ByVal fname As String) As String
        Dim wCore As String = EM
        Dim wSub As String = EM
        Dim wRetFilePath As String
        Dim cnt As Integer

        wSub = getFilenameSub(fname)                     ' サフィックスを取得
        wCore = getFilenameCore(fname)                   ' ファイル名を取得

        wRetFilePath = path + fname
        cnt = 0
        ' Same search as decFileName, but the result is path plus name.
        Do While IO.File.Exists(wRetFilePath)
            wRetFilePath = path + wCore + "_" + Format(cnt) + "." + wSub
            cnt += 1
        Loop
        Return (wRetFilePath)

    End Function

    Public Function getFilenameFromFullpath(ByVal path As String) As String
        Dim tmp As Array
        Dim ret As String = EM

        getFilenameFromFullpath = EM

        ' An input equal to EM is returned unchanged.
        If path = EM Then Return path

        tmp = Strings.Split(path.Trim(), DS)

        ret = tmp(tmp.GetUpperBound(0))
        getFilenameFromFullpath = ret

    End Function

    Public Function getPathFromFullpath(ByVal path As String) As String
        Dim tmp As Array
        Dim wRet As String = EM
        Dim i As Integer

        getPathFromFullpath = EM

        If path = EM Then Return path

        tmp = Strings.Split(path.Trim(), DS)

        ' Stops before the last piece, which is the file name. Each kept piece is followed by DS,
        ' so the result ends with DS.
        For i = 0 To UBound(tmp) - 1
            If tmp(i) <> EM Then
                wRet += tmp(i)
                wRet += DS
            End If
        Next

        getPathFromFullpath = wRet

    End Function

End Class
