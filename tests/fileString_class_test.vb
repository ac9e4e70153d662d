''' <summary>
''' fileString_class: file-name and path helpers.
''' </summary>
<TestFixture>
Public Class fileString_class_test

    ''' <summary>
    ''' The split is at the last dot. A name with no dot has an empty core, and the whole name
    ''' becomes the suffix.
    ''' </summary>
    <TestCase("a.b.c.mp3", "a.b.c", "mp3")>
    <TestCase("README", "", "README")>
    Public Sub name_helpers_split_at_last_dot(ByVal fname As String, ByVal core As String, ByVal suffix As String)
        Dim cls_filestr As New fileString_class
        Assert.That(cls_filestr.getFilenameCore(fname), [Is].EqualTo(core))
        Assert.That(cls_filestr.getFilenameSub(fname), [Is].EqualTo(suffix))
    End Sub

    <Test>
    Public Sub path_helpers_split_at_last_separator()
        ' The folder name "d.x" holds a dot, so a split made at a dot instead of the last
        ' separator would fail here.
        Dim fpath As String = Path.Combine(Directory.CreateDirectory(Path.Combine(test_files.dir, "d.x")).FullName, "a.b.mp3")
        File.WriteAllText(fpath, EM)
        Dim cls_filestr As New fileString_class
        Assert.That(cls_filestr.getFilenameFromFullpath(fpath), [Is].EqualTo("a.b.mp3"))
        ' The folder part keeps its trailing separator, so plain concatenation rebuilds the full
        ' path.
        Assert.That(File.Exists(cls_filestr.getPathFromFullpath(fpath) & "a.b.mp3"), [Is].True)
    End Sub

    <Test>
    Public Sub decFileName_skips_names_in_use()
        ' DS is added because decFileName joins the folder and name directly.
        Dim folder As String = test_files.dir & DS
        File.WriteAllText(folder & "x.mp3", EM)
        File.WriteAllText(folder & "x_0.mp3", EM)
        Dim cls_filestr As New fileString_class
        ' Both x.mp3 and x_0.mp3 are taken, so the counter moves on to 1.
        Assert.That(cls_filestr.decFileName(folder, "x.mp3"), [Is].EqualTo("x_1.mp3"))
        Assert.That(cls_filestr.decFilePathName(folder, "x.mp3"), [Is].EqualTo(folder & "x_1.mp3"))
    End Sub

End Class
