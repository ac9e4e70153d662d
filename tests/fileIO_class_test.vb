''' <summary>
''' fileIO_class as the form uses it before a split, on the path the form gives it.
''' </summary>
<TestFixture>
Public Class fileIO_class_test

    <Test>
    Public Sub finds_file_by_form_path()
        Dim src As String = test_files.wavfile("io.wav")
        Dim cls_filestr As New fileString_class
        Dim cls_fio As New fileIO_class
        cls_fio.Path = cls_filestr.getPathFromFullpath(src)
        cls_fio.FileName = cls_filestr.getFilenameFromFullpath(src)
        Assert.That(cls_fio.IsFileExist, [Is].True)
        Assert.That(cls_fio.GetFileSize, [Is].EqualTo(1044))
        Assert.That(cls_fio.getCurrentDiskFreeSize(), [Is].GreaterThan(0))
        cls_fio.FileName = "missing.wav"
        Assert.That(cls_fio.IsFileExist, [Is].False)
    End Sub

End Class
