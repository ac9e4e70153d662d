''' <summary>
''' wavecutter's split, started from the start button of the form the program opens. Each message
''' box is closed as it appears, and its caption kept.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class wavecutter_test

    <Test>
    Public Sub failed_split_gives_controls_back()
        Dim src As String = test_files.wavfile("huge.wav")
        Using fs As New FileStream(src, FileMode.Open)
            fs.SetLength(1073741824L + 1000L)
        End Using
        ' A folder under the first part's name makes that part fail.
        Directory.CreateDirectory(Path.Combine(test_files.dir, "huge_000.wav"))
        Dim form As Global.wavecutter.wavecutter = Global.wavecutter.My.MyProject.Forms.wavecutter
        Dim captions As New List(Of String)
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    For Each box As Form In Application.OpenForms.OfType(Of Form)().Where(Function(f) f IsNot form).ToList()
                                        captions.Add(box.Text)
                                        box.Close()
                                    Next
                                End Sub
        form.Show()
        form.FileName.Text = src
        form.RadioButton3.Checked = True
        closer.Start()
        form.start_button.PerformClick()
        closer.Stop()
        Assert.That(captions, [Is].EqualTo({"エラー"}))
        Assert.That(form.start_button.Enabled, [Is].True)
        Assert.That(form.FileName.Enabled, [Is].True)
        form.Close()
    End Sub

End Class
