' Helpers that switch the wavecutter form between an idle state and a busy cutting state, and
' drive its progress bar; cutLimit and cutAntiLimit set each control to opposite Enabled values.
Imports System.Windows.Forms.Form

Module sub_module

    Public Sub cutLimit()

        ' This is the form's default instance, so every helper here acts on that one shared form.
        Dim v As wavecutter = wavecutter

        v.FileName.Enabled = False

        v.RadioButton1.Enabled = False
        v.RadioButton2.Enabled = False
        v.RadioButton3.Enabled = False

        v.start_button.Enabled = False
        v.cancel_button.Enabled = True

    End Sub

    Public Sub cutAntiLimit()
        Dim v As wavecutter = wavecutter

        v.FileName.Enabled = True

        v.RadioButton1.Enabled = True
        v.RadioButton2.Enabled = True
        v.RadioButton3.Enabled = True

        v.start_button.Enabled = True
        v.cancel_button.Enabled = False
    End Sub

    Public Sub initpb()
        Dim v As wavecutter = wavecutter
        v.ProgressBar1.Minimum = 0
        ' With Minimum and Maximum both 0, the bar has no range until setpb gives it one.
        v.ProgressBar1.Maximum = 0
        v.ProgressBar1.Refresh()
    End Sub

    ''' <summary>
    ''' Arguments come as max then min, the reverse of the order in which they are applied.
    ''' </summary>
    Public Sub setpb(ByVal max As Integer, ByVal min As Integer, ByVal stepcnt As Integer)
        Dim v As wavecutter = wavecutter
        v.ProgressBar1.Minimum = min
        v.ProgressBar1.Maximum = max
        v.ProgressBar1.Step = stepcnt
        v.ProgressBar1.Refresh()
    End Sub

    Public Sub dosteppb()
        Dim v As wavecutter = wavecutter

        v.ProgressBar1.PerformStep()
        ' Lets the form repaint and handle clicks while the calling loop keeps running.
        Application.DoEvents()
    End Sub

End Module
