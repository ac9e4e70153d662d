' Windows Forms window that splits one large linear PCM WAV file into numbered WAV files, each no
' larger than a chosen size of 2, 1.5 or 1 GiB. A file path arrives by drag and drop or in the
' FileName box, and both the drop handler and the start button check it in the same order: split
' size, existence, WAV format, file size, then free disk space. The start button then cuts the
' data region into inclusive byte ranges and hands each range to cls_wave.makeSplitMusicData2. The
' setstop flag on cls_wave is the shared stop signal: the cancel button and form close set it, and
' the split loop reads it after each file.
Imports briterix

''' <summary>
''' wav分割メイン(WAVファイル大容量対応版)
''' </summary>
Public Class wavecutter

    '強制終了
    Public FORMCLOSE As Boolean

    '始動ﾌﾗｸﾞ
    Public FUNCIT As Boolean = False

    '----------------------------------
    '各モジュールクラス
    '----------------------------------
    ''' <summary>
    ''' 各モジュールクラス
    ''' </summary>
    Dim cls_fio As New fileIO_class         'フォルダ操作クラス
    ''' <summary>
    ''' Holds the Path and FileName used for the format check and the split, and owns the setstop
    ''' flag that the cancel button, form close and split loop all share.
    ''' </summary>
    Dim cls_wave As New wave_class          'wave操作クラス
    Dim cls_filestr As New fileString_class 'ファイル/ディレクトリ解析処理
    
    '----------------------------------
    'モジュール定数(ファイルWAV)
    '----------------------------------
    ''' <summary>
    ''' データ開始位置
    ''' </summary>
    Private Const DATA_START_POS As Integer = 46

    '----------------------------------
    'モジュール定数(WAVファイルチェック結果)
    '----------------------------------
    ''' <summary>
    ''' WAVﾌﾗｸﾞ:無効
    ''' </summary>
    Private Const RET_WAV_NO_SET As Integer = -1

    ''' <summary>
    ''' WAVﾌﾗｸﾞ:無効
    ''' </summary>
    Private Const RET_WAV_FALSE As Integer = 0

    ''' <summary>
    ''' WAVﾌﾗｸﾞ:有効
    ''' </summary>
    Private Const RET_WAV_TRUE As Integer = 1

    ''' <summary>
    ''' ERROR : RIFFﾍｯﾀﾞが存在しません
    ''' </summary>
    Private Const RET_WAV_ERR_RIFF As Integer = -10

    ''' <summary>
    ''' ERROR : WAVEﾍｯﾀﾞが存在しません
    ''' </summary>
    Private Const RET_WAV_ERR_WAVE As Integer = -11

    ''' <summary>
    ''' ERROR : "fmt "ﾁｬﾝｸが宣言されていません
    ''' </summary>
    Private Const RET_WAV_ERR_FMT As Integer = -12

    ''' <summary>
    ''' ERROR : fmtﾁｬﾝｸの要求ﾊﾞｲﾄ数が満たされていません
    ''' </summary>
    Private Const RET_WAV_ERR_FMT_BYTE As Integer = -13

    ''' <summary>
    ''' ERROR : フォーマットIDが異なります
    ''' </summary>
    Private Const RET_WAV_ERR_FORMATID As Integer = -14

    ''' <summary>
    ''' ERROR : ステレオデータではありません
    ''' </summary>
    Private Const RET_WAV_ERR_NOT_STEREO As Integer = -15

    ''' <summary>
    ''' ERROR : サンプリングレートが異なります
    ''' </summary>
    Private Const RET_WAV_ERR_SAMPLE As Integer = -16

    ''' <summary>
    ''' ERROR : ビットレートが異なります
    ''' </summary>
    Private Const RET_WAV_ERR_BIT As Integer = -17

    ''' <summary>
    ''' ERROR : リニアPCMではありません
    ''' </summary>
    Private Const RET_WAV_ERR_DATA As Integer = -18

    '----------------------------------
    'フォーム終了処理
    '----------------------------------
    ''' <summary>
    ''' フォーム終了処理
    ''' </summary>
    Private Sub wavecutter_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        '処理中断へのセット
        cls_wave.setstop = True

        '強制終了
        FORMCLOSE = True

        'ガーベジコレクタの明示的呼び出し
        GC.Collect()

    End Sub

    '----------------------------------
    'フォームロード処理
    '----------------------------------
    Private Sub wavecutter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '強制終了初期化
        FORMCLOSE = False

        '処理中断解除
        cls_wave.setstop = False

        '初期状態
        RadioButton1.Checked = True
        ' Starting with RadioButton1 makes the default split size 2 GiB in both the start and drop
        ' handlers.
        RadioButton2.Checked = False
        RadioButton3.Checked = False

    End Sub

    '----------------------------------
    '終了ボタン:押下処理
    '----------------------------------
    Private Sub finish_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles finish_button.Click
        ' Closing raises FormClosed, which sets setstop so that a running split loop leaves after
        ' its current file.
        Close()
    End Sub

    '----------------------------------
    '分割開始ボタン:押下処理
    '----------------------------------
    Private Sub start_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles start_button.Click

        '計算用
        Dim cnt, rem_byte1, rem_byte2 As Long

        '分割ワークサイズ
        Dim splitSize As Double = 0

        'プログレスバー初期化
        initpb()

        '操作制限
        cutLimit()


        '----------------------------------------------------------------------
        '------------------　　　　　　　前件処理　　　　　　　　　------------
        '----------------------------------------------------------------------

        '設定分割ﾌｧｲﾙサイズ調査
        If RadioButton1.Checked Then
            ' 2147483648 is 2^31 bytes (2 GiB), 1610612736 is 1.5 GiB and 1073741824 is 1 GiB; if
            ' more than one button were checked, the later test would win.
            splitSize = 2147483648.0
        End If
        If RadioButton2.Checked Then
            splitSize = 1610612736.0
        End If
        If RadioButton3.Checked Then
            splitSize = 1073741824.0
        End If

        '設定分割ﾌｧｲﾙサイズ確認
        If splitSize = RET_WAV_FALSE Then
            ' splitSize is still 0, equal to RET_WAV_FALSE, only when no size button is checked;
            ' every early exit calls cutAntiLimit, pairing the cutLimit call made at the start.
            MsgBox("ERR_003 : 分割ｻｲｽﾞを選択して下さい．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            Exit Sub
        End If

        '選択ﾌｧｲﾙ確認
        If FileName.Text = EM Then
            MsgBox("ERR_006 : 分割WAVﾌｧｲﾙを指定して下さい．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            Exit Sub
        End If

        '選択ﾌｧｲﾙ存在確認    
        Dim tmp_fm As String = FileName.Text.Trim()

        '解析クラスにデータセット
        cls_fio.Path = cls_filestr.getPathFromFullpath(tmp_fm)
        ' cls_fio and cls_wave each get the same folder and name, because the existence and size
        ' checks use cls_fio while the format check and split use cls_wave.
        cls_fio.FileName = cls_filestr.getFilenameFromFullpath(tmp_fm)
        cls_wave.Path = cls_filestr.getPathFromFullpath(tmp_fm)
        cls_wave.FileName = cls_filestr.getFilenameFromFullpath(tmp_fm)

        If cls_fio.IsFileExist = False Then
            MsgBox("ERR_007 : 指定ﾌｨｱﾙが存在しません．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            Exit Sub
        End If

        '----------------------------------------------------------------------
        '------------------　　　　　　　分割処理　　　　　　　　　------------
        '----------------------------------------------------------------------

        'Wav形式チェック
        Dim ret As Integer = cls_wave.ChkWaveFileFormat(tmp_fm)

        ' Any code other than RET_WAV_TRUE stops here, and waveErrMsg turns the code into its
        ' message.
        If ret <> RET_WAV_TRUE Then
            '処理失敗
            waveErrMsg(ret)
            cutAntiLimit()
            Exit Sub
        End If

        ' Double holds byte counts far beyond the Integer range, so files over 2 GiB can be
        ' compared with splitSize.
        Dim originalFilesize As Double
        Dim orgBaseName As String
        Dim orgSubName As String

        '全サイズ取得
        originalFilesize = cls_fio.GetFileSize

        ' The whole file, header included, must be strictly larger than the split size; a file of
        ' exactly 2 GiB with the 2 GiB option is refused.
        If originalFilesize <= splitSize Then
            MsgBox("ERR_004 : このﾌｧｲﾙは分割ｻｲｽﾞを超えていません．分割の必要がありません．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            Exit Sub
        End If

        'ﾃﾞｨｽｸ容量チェック
        '現在のﾃﾞｨｽｸ空き容量と比較
        If cls_fio.getCurrentDiskFreeSize() < originalFilesize Then
            ' The pieces together hold about as many bytes as the original, so the free space must
            ' be at least the original file size.
            MsgBox("ERR_005 : ﾃﾞｨｽｸの空き容量がありません．分割できません．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            Exit Sub
        End If


        '-----------------------------------------------
        '実処理
        '-----------------------------------------------
        'その他各種設定
        cancel_button.Focus()

        '処理中断解除
        cls_wave.setstop = False

        '分割ﾌｧｲﾙ名用:ﾌｧｲﾙ名本体と拡張子
        orgBaseName = cls_filestr.getFilenameCore(cls_fio.FileName.Trim)
        ' The base name and extension are kept apart so the piece number can go between them.
        orgSubName = cls_filestr.getFilenameSub(cls_fio.FileName.Trim)

        '分割割当計算処理
        rem_byte1 = CLng(originalFilesize - cls_wave.readStartPos)       '全体ﾌｧｲﾙサイズ(分割開始位置を基準とした,分割後化目データサイズのみサイズ設定)
        ' Piece count is the data byte count divided by splitSize, rounded up; e.g. 4,500,000,000
        ' data bytes / 2,147,483,648 = 2.09, so cnt is 3.
        cnt = Fix(rem_byte1 / splitSize)
        rem_byte2 = (rem_byte1 Mod splitSize)
        If rem_byte2 <> 0 Then
            cnt = cnt + 1       '切り上げ
        End If

        'ヘッダー分加算
        rem_byte1 = CLng(rem_byte1 + (cnt * DATA_START_POS))

        '分割ﾌｧｲﾙ 全体数再計算
        cnt = Fix(rem_byte1 / splitSize)
        ' Count again after adding 46 header bytes per piece, because the headers can push the
        ' total past a boundary; e.g. 6,442,450,900 data bytes give cnt 3 at first, the added 138
        ' bytes reach 6,442,451,038, which is above 3 × 2,147,483,648 = 6,442,450,944, so cnt
        ' becomes 4.
        rem_byte2 = (rem_byte1 Mod splitSize)
        If rem_byte2 <> 0 Then
            cnt = cnt + 1       '切り上げ
        End If

        '処理割当用各配列用意
        Dim s_pos(cnt) As Double
        ' s_pos and e_pos hold inclusive start and end byte offsets in the source file, one pair
        ' per piece at indexes 0 to cnt - 1.
        Dim e_pos(cnt) As Double
        Dim b As Integer
        For b = 0 To cnt - 1
            If b = 0 Then
                'サイズ0-->スタート時間を開始ポジションにする
                s_pos(b) = cls_wave.readStartPos
                ' Each range is splitSize - 46 bytes long, so the piece plus its 46-byte header
                ' stays at splitSize; with 2 GiB that is 2,147,483,602 data bytes, from
                ' readStartPos to readStartPos + 2,147,483,601.
                e_pos(b) = cls_wave.readStartPos + splitSize - DATA_START_POS - 1

            Else
                ' Each later piece starts one byte after the previous end, so the ranges are
                ' contiguous and do not overlap.
                s_pos(b) = e_pos(b - 1) + 1
                If b = cnt - 1 Then
                    ' The final piece runs to the last byte of the file and takes whatever
                    ' remains, which may be shorter than a full piece.
                    e_pos(b) = originalFilesize - 1
                Else
                    e_pos(b) = s_pos(b) + splitSize - DATA_START_POS - 1
                End If
            End If

        Next


        Dim current_filename As String
        '分割ﾌｧｲﾙ準備処理
        For b = 0 To cnt - 1
            ' Pieces are named base_000.ext, base_001.ext and so on; the three-digit pad keeps
            ' them in order when sorted by name.
            current_filename = orgBaseName & "_" & Format(b, "000") & "." & orgSubName

            ' Refresh paints the label at once, since the loop keeps the UI thread busy until
            ' every piece is written.
            Label2.Text = current_filename
            Label2.Text &= " 作成中..."     '作成中ﾌｧｲﾙ表示
            Label2.Refresh()

            '-------------------------------------
            '分割ﾌｧｲﾙ生成処理（大容量対応版)
            '-------------------------------------
            Dim splitRet As Long = cls_wave.makeSplitMusicData2(s_pos(b), e_pos(b), current_filename, ProgressBar1)

            '分割処理結果失敗確認
            If splitRet <> RET_WAV_FALSE Then
                ' makeSplitMusicData2 reports success as 0; any other value aborts the remaining
                ' pieces, clears the stop flag and resets the label, progress bar and controls.
                cls_wave.setstop = False
                MsgBox("ERR_008 : 分割失敗しました．", MsgBoxStyle.Critical, "エラー")
                Label2.Text = EM
                Label2.Refresh()
                initpb()
                cutAntiLimit()
                Exit Sub
            Else

                '----------------------
                '処理中断対応
                If cls_wave.setstop = True Then
                    ' setstop is read after each piece finishes, so a stop request ends the loop
                    ' before the next piece is started.
                    Exit For
                End If
                '----------------------
            End If

        Next

        'メッセージ表示
        ' After a cancel the loop is left with Exit For, and the user is told the split stopped.
        If cls_wave.setstop = True Then
            MsgBox("分割を中断しました．", MsgBoxStyle.Exclamation, "中断")
        Else
            MsgBox("分割完了しました．", MsgBoxStyle.Information, "完了")
        End If

        '処理中断解除
        cls_wave.setstop = False
        ' Clearing setstop here lets the next split start without an old stop request.
        Label2.Text = EM
        Label2.Refresh()
        initpb()
        cutAntiLimit()

    End Sub

    '----------------------------------
    '中断ボタン:押下処理
    '----------------------------------
    Private Sub cancel_button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_button.Click

        '処理中断へのセット
        cls_wave.setstop = True
        ' Sets only the flag; the split loop reads it after the current piece and then reports the
        ' stop.
        cutLimit()

    End Sub

    '----------------------------------
    'ドラッグ＆ドロップ（分割ﾌｧｲﾙファイル上にドロップされた時に発生）
    '----------------------------------
    Private Sub FileName_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileName.DragDrop

        'ドロップされたﾃﾞｰﾀを取得する
        Dim s As Object = e.Data.GetData(DataFormats.FileDrop)

        '分割ワークサイズ
        Dim splitSize As Double

        ' Only the first dropped path is used, and any other dropped files are ignored.
        Dim ListRowFileName As String = s(0).ToString.Trim

        splitSize = 0

        ' The path is shown before validation; each failed check below clears FileName again so a
        ' rejected file is not left for the start button.
        FileName.Text = ListRowFileName
        FileName.Refresh()

        '設定分割ﾌｧｲﾙサイズ調査
        If RadioButton1.Checked Then
            ' Same size selection as in start_button_Click, which performs all these checks again
            ' before splitting.
            splitSize = 2147483648.0
        End If
        If RadioButton2.Checked Then
            splitSize = 1610612736.0
        End If
        If RadioButton3.Checked Then
            splitSize = 1073741824.0
        End If

        '設定分割ﾌｧｲﾙサイズ確認
        If splitSize = RET_WAV_FALSE Then
            MsgBox("ERR_003 : 分割ｻｲｽﾞを選択して下さい．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            FileName.Text = EM
            FileName.Refresh()
            Exit Sub
        End If

        '存在チェック
        '解析クラスにデータセット
        cls_fio.Path = cls_filestr.getPathFromFullpath(ListRowFileName)
        ' Same setup as in start_button_Click, so both cls_fio and cls_wave point to the dropped
        ' file.
        cls_fio.FileName = cls_filestr.getFilenameFromFullpath(ListRowFileName)
        cls_wave.Path = cls_filestr.getPathFromFullpath(ListRowFileName)
        cls_wave.FileName = cls_filestr.getFilenameFromFullpath(ListRowFileName)

        If cls_fio.IsFileExist = False Then
            MsgBox("ERR_007 : 指定ﾌｨｱﾙが存在しません．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            FileName.Text = EM
            FileName.Refresh()
            Exit Sub
        End If

        '----------------------------------------------------------------------
        '------------------　　　　　　　分割可能チェック　　　　------------
        '----------------------------------------------------------------------

        'Wav形式チェック
        Dim ret As Integer = cls_wave.ChkWaveFileFormat(ListRowFileName)
        ' A failed format check shows its message through waveErrMsg and empties the box.
        If ret <> RET_WAV_TRUE Then
            '処理失敗
            waveErrMsg(ret)
            cutAntiLimit()
            FileName.Text = EM
            FileName.Refresh()
            Exit Sub
        End If

        Dim originalFilesize As Double

        '全サイズ取得
        originalFilesize = cls_fio.GetFileSize

        ' A file that does not exceed the split size is refused at drop time, as in the start
        ' handler.
        If originalFilesize <= splitSize Then
            MsgBox("ERR_004 : このﾌｧｲﾙは分割ｻｲｽﾞを超えていません．分割の必要がありません．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            FileName.Text = EM
            FileName.Refresh()
            Exit Sub
        End If

        'ﾃﾞｨｽｸ容量チェック
        '現在のﾃﾞｨｽｸ空き容量と比較
        If cls_fio.getCurrentDiskFreeSize() < originalFilesize Then
            ' The free-space check is repeated here so that a file which cannot be split is
            ' refused as soon as it is dropped.
            MsgBox("ERR_005 : ﾃﾞｨｽｸの空き容量がありません．分割できません．", MsgBoxStyle.Critical, "エラー")
            cutAntiLimit()
            FileName.Text = EM
            FileName.Refresh()
            Exit Sub
        End If

    End Sub

    '----------------------------------
    'ドラッグ移動（マウスがコントロール上に入ったときに発生）
    '----------------------------------
    Private Sub FileName_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileName.DragEnter

        '受け入れ可能なファイル形式かをチェック
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Only file-drop data gets the Copy effect; other data leaves Effect unchanged and the
            ' drop is not accepted.
            e.Effect = DragDropEffects.Copy
        End If

    End Sub

    '----------------------------------
    'エラーメッセージ
    '----------------------------------
    Private Sub waveErrMsg(ByVal ret As Integer)

        ' Maps each check code to its message; RET_WAV_NO_SET, RET_WAV_FALSE and any unlisted code
        ' all give the general ERR_002 message.
        Select Case ret

            Case RET_WAV_NO_SET
                MsgBox("ERR_002 : ﾌｫｰﾏｯﾄが異なります．ﾘﾆｱPCM(Windows RIFF)のみｻﾎﾟｰﾄです．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_FALSE
                MsgBox("ERR_002 : ﾌｫｰﾏｯﾄが異なります．ﾘﾆｱPCM(Windows RIFF)のみｻﾎﾟｰﾄです．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_RIFF
                MsgBox("ERR_100 : RIFFヘッダが存在しません．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_WAVE
                MsgBox("ERR_101 : WAVEヘッダが存在しません．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_FMT
                MsgBox("ERR_102 : fmtチャンクが宣言されていません．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_DATA
                MsgBox("ERR_106 : リニアPCMではありません．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_FORMATID
                MsgBox("ERR_103 : フォーマットIDが異なります．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_NOT_STEREO
                MsgBox("ERR_104 : ステレオデータではありません．", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_SAMPLE
                MsgBox("ERR_105 : サンプリングレートが異なります．(44.1kHz・48kHzのみ対応)", MsgBoxStyle.Critical, "エラー")

            Case RET_WAV_ERR_BIT
                MsgBox("ERR_105 : ビットレートが異なります．(16bitのみ対応)", MsgBoxStyle.Critical, "エラー")

            ' The success code shows nothing.
            Case RET_WAV_TRUE
                Exit Sub

            Case Else
                MsgBox("ERR_002 : ﾌｫｰﾏｯﾄが異なります．ﾘﾆｱPCM(Windows RIFF)のみｻﾎﾟｰﾄです．", MsgBoxStyle.Critical, "エラー")


        End Select

    End Sub

    '----------------------------------
    'バージョン情報
    '----------------------------------
    Private Sub mnVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnVersion.Click
        My.Forms.AboutBox1.ShowDialog()
    End Sub

End Class
