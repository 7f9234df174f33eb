''' <summary>
''' Rewrites text files in place. Files and folders dropped on the checked list are added as checked
''' entries, and folders are searched recursively. On Start, the worker reads each checked file that
''' still exists as code page 932, maps half-width kana to full-width, and replaces a few symbols
''' with a middle dot. It can also convert the text to Simplified or Traditional Chinese with
''' StrConv, then writes it back over the file as UTF-8. The UI thread fills fileList and
''' chineseConversion and disables the controls before RunWorkerAsync, so DoWork reads settings that
''' cannot change mid-run, and RunWorkerCompleted re-enables the controls.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' ファイルリスト
    ''' </summary>
    Private fileList As New ArrayList()

    ''' <summary>
    ''' 簡体・繁体変換の選択 (0 なし、1 簡体、2 繁体)
    ''' </summary>
    Private chineseConversion As Integer = 0

    ''' <summary>
    ''' 全角変換リスト
    ''' </summary>
    Private halfWidthKana As Char() = {
    ChrW(&HFF61), ChrW(&HFF62), ChrW(&HFF63), ChrW(&HFF64), ChrW(&HFF65), ChrW(&HFF66), ChrW(&HFF67), ChrW(&HFF68),
    ChrW(&HFF69), ChrW(&HFF6A), ChrW(&HFF6B), ChrW(&HFF6C), ChrW(&HFF6D), ChrW(&HFF6E), ChrW(&HFF6F), ChrW(&HFF70),
    ChrW(&HFF71), ChrW(&HFF72), ChrW(&HFF73), ChrW(&HFF74), ChrW(&HFF75), ChrW(&HFF76), ChrW(&HFF77), ChrW(&HFF78),
    ChrW(&HFF79), ChrW(&HFF7A), ChrW(&HFF7B), ChrW(&HFF7C), ChrW(&HFF7D), ChrW(&HFF7E), ChrW(&HFF7F), ChrW(&HFF80),
    ChrW(&HFF81), ChrW(&HFF82), ChrW(&HFF83), ChrW(&HFF84), ChrW(&HFF85), ChrW(&HFF86), ChrW(&HFF87), ChrW(&HFF88),
    ChrW(&HFF89), ChrW(&HFF8A), ChrW(&HFF8B), ChrW(&HFF8C), ChrW(&HFF8D), ChrW(&HFF8E), ChrW(&HFF8F), ChrW(&HFF90),
    ChrW(&HFF91), ChrW(&HFF92), ChrW(&HFF93), ChrW(&HFF94), ChrW(&HFF95), ChrW(&HFF96), ChrW(&HFF97), ChrW(&HFF98),
    ChrW(&HFF99), ChrW(&HFF9A), ChrW(&HFF9B), ChrW(&HFF9C), ChrW(&HFF9D), ChrW(&HFF9E), ChrW(&HFF9F)}

    ''' <summary>
    ''' [&HFF65] to [&H30FB] 半角to全角用文字コード比較テーブル
    ''' </summary>
    Private fullWidthKana As Char() = {
    ChrW(&H3002), ChrW(&H300C), ChrW(&H300D), ChrW(&H3001), ChrW(&H30FB), ChrW(&H30F2), ChrW(&H30A1), ChrW(&H30A3),
    ChrW(&H30A5), ChrW(&H30A7), ChrW(&H30A9), ChrW(&H30E3), ChrW(&H30E5), ChrW(&H30E7), ChrW(&H30C3), ChrW(&H30FC),
    ChrW(&H30A2), ChrW(&H30A4), ChrW(&H30A6), ChrW(&H30A8), ChrW(&H30AA), ChrW(&H30AB), ChrW(&H30AD), ChrW(&H30AF),
    ChrW(&H30B1), ChrW(&H30B3), ChrW(&H30B5), ChrW(&H30B7), ChrW(&H30B9), ChrW(&H30BB), ChrW(&H30BD), ChrW(&H30BF),
    ChrW(&H30C1), ChrW(&H30C4), ChrW(&H30C6), ChrW(&H30C8), ChrW(&H30CA), ChrW(&H30CB), ChrW(&H30CC), ChrW(&H30CD),
    ChrW(&H30CE), ChrW(&H30CF), ChrW(&H30D2), ChrW(&H30D5), ChrW(&H30D8), ChrW(&H30DB), ChrW(&H30DE), ChrW(&H30DF),
    ChrW(&H30E0), ChrW(&H30E1), ChrW(&H30E2), ChrW(&H30E4), ChrW(&H30E6), ChrW(&H30E8), ChrW(&H30E9), ChrW(&H30EA),
    ChrW(&H30EB), ChrW(&H30EC), ChrW(&H30ED), ChrW(&H30EF), ChrW(&H30F3), ChrW(&H309B), ChrW(&H309C)}

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' ファイル一覧を取得する
    ''' </summary>
    ''' <param name="fpath">パス</param>
    ''' <param name="listbox">CheckedListBox</param>
    Private Sub getFileList(ByVal fpath As String, ByRef listbox As System.Windows.Forms.CheckedListBox)

        ' 指定フォルダ以下すべてのファイル名を取得する
        Dim items As String()
        ' Only GetFiles is guarded, so a folder whose file list cannot be read returns before its
        ' subfolders are visited, and nothing below it is listed.
        Try
            items = System.IO.Directory.GetFiles(fpath)
        Catch ex As System.UnauthorizedAccessException
            ' 読めないフォルダは飛ばす
            Return
        End Try

        ' Items.Add does not look for an existing entry, so dropping the same folder twice lists
        ' each of its files twice.
        If 0 < items.Length Then
            For i As Integer = LBound(items) To UBound(items)
                listbox.Items.Add(items(i), True)
            Next
        End If

        ' The search is depth-first: a folder's own files are added before the files of any of its
        ' subfolders.
        Dim directorys As String() = System.IO.Directory.GetDirectories(fpath)

        If 0 < directorys.Length Then
            For i As Integer = LBound(directorys) To UBound(directorys)
                getFileList(directorys(i), listbox)
            Next
        End If

    End Sub

    ''' <summary>
    ''' ドラッグ中のデータにファイルが含まれていれば、マウスカーソルを [ドロップ可] にする
    ''' </summary>
    Private Sub FileListBox_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileListBox.DragEnter

        ' For data that is not a file drop, Effect keeps its default of None, so the cursor shows
        ' no drop and DragDrop is not raised.
        Dim data As Object = e.Data.GetData(DataFormats.FileDrop)

        If data IsNot Nothing Then
            e.Effect = DragDropEffects.Copy
        End If

    End Sub

    ''' <summary>
    ''' CheckedListBox にドロップされた文字列を追加する
    ''' </summary>
    Private Sub FileListBox_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileListBox.DragDrop

        ' FileDrop data holds the full paths of the dropped files and folders, one per element.
        Dim sa As String() = e.Data.GetData(DataFormats.FileDrop)

        For i As Integer = LBound(sa) To UBound(sa)

            ' A dropped file is added as one checked entry, while a folder is expanded through
            ' getFileList into the same list.
            If System.IO.File.Exists(sa(i)) Then
                ' ファイルの場合

                FileListBox.Items.Add(sa(i), True)

            ElseIf System.IO.Directory.Exists(sa(i)) Then
                ' フォルダの場合は再帰処理してファイルリストを作る
                Me.getFileList(sa(i), Me.FileListBox)
            Else
                ' ファイルでもフォルダでもない場合はなにもしない

            End If

        Next i

    End Sub

    ''' <summary>
    ''' CheckedListBox 上で押されたキーがDeleteキーだった場合
    ''' CheckedListBoxで現在選択されているアイテムを削除する
    ''' </summary>
    Private Sub FileListBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FileListBox.KeyDown

        ' SelectedIndex is -1 when nothing is selected, which this guard skips; only the one
        ' selected entry is removed.
        If e.KeyCode = Keys.Delete AndAlso 0 <= FileListBox.SelectedIndex Then

            FileListBox.Items.RemoveAt(FileListBox.SelectedIndex)

        End If

    End Sub

    ''' <summary>
    ''' CheckedListBox 上で右クリックされた場合
    ''' CheckedListBoxで現在選択されているアイテムを削除する
    ''' </summary>
    Private Sub FileListBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FileListBox.MouseDown

        ' Removes whichever entry SelectedIndex holds when the button goes down, with the same -1
        ' guard as the Delete key.
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso 0 <= FileListBox.SelectedIndex Then

            FileListBox.Items.RemoveAt(FileListBox.SelectedIndex)

        End If

    End Sub

    ''' <summary>
    ''' コントロールの無効、有効化
    ''' </summary>
    Private Sub setControlEnabled(ByVal enabled As Boolean)

        ' Called with False before the worker starts and with True in RunWorkerCompleted, so the
        ' list and options stay fixed while DoWork reads fileList and chineseConversion.
        Me.FileListBox.Enabled = enabled
        Me.StartButton.Enabled = enabled
        Me.ClearButton.Enabled = enabled
        Me.OptionsPanel.Enabled = enabled

    End Sub

    ''' <summary>
    ''' CheckedListBox からCheckedされたファイル一覧を ArrayList に作る
    ''' </summary>
    ''' <param name="listbox">CheckedListBox</param>
    ''' <param name="list">作成するリスト</param>
    Public Sub makeFileList(ByRef listbox As System.Windows.Forms.CheckedListBox, ByRef list As System.Collections.ArrayList)

        ' Cleared first so the list holds only this run's files; unchecked entries, and paths that
        ' no longer exist as files, are left out without notice.
        list.Clear()

        Dim fname As String

        For i As Integer = 0 To listbox.Items.Count - 1

            If listbox.GetItemChecked(i) Then

                fname = listbox.Items(i).ToString
                If System.IO.File.Exists(fname) Then

                    list.Add(fname)

                End If

            End If

        Next i

    End Sub

    Private Sub StartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartButton.Click

        ' RunWorkerAsync throws InvalidOperationException if called while the worker is running,
        ' so a click during a run does nothing.
        If Me.Converter.IsBusy Then
            ' 処理中
        Else

            If 0 <= Me.FileListBox.Items.Count Then

                setControlEnabled(False)

                ' The radio choice is copied into a field on the UI thread because DoWork runs on
                ' another thread and reads the field, not the controls; if no radio is checked the
                ' previous value is kept.
                If Me.NoChangeRadio.Checked Then

                    ' 簡体・繁体変換なし

                    Me.chineseConversion = 0

                ElseIf Me.SimplifiedRadio.Checked Then

                    ' UnicodeChineseSimpleList

                    Me.chineseConversion = 1

                ElseIf Me.TraditionalRadio.Checked Then

                    ' UnicodeChineseTradList

                    Me.chineseConversion = 2

                End If

                ' fileList must be complete before RunWorkerAsync, since DoWork reads it from the
                ' worker thread.
                makeFileList(Me.FileListBox, Me.fileList)

                Me.Converter.RunWorkerAsync()

            End If

        End If

    End Sub

    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click

        Me.FileListBox.Items.Clear()

    End Sub

    Private Sub Converter_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles Converter.DoWork

        ' With no files (for example all entries unchecked) the loop is skipped and no progress is
        ' reported, but RunWorkerCompleted still fires and re-enables the controls.
        Dim fileCount As Integer = Me.fileList.Count

        If 0 < fileCount Then

            Dim fname As String = String.Empty
            Dim fstream As System.IO.FileStream = Nothing
            Dim fswrite As System.IO.FileStream = Nothing
            Dim srfile As System.IO.StreamReader = Nothing
            Dim buf As String = String.Empty

            For i As Integer = 0 To fileCount - 1

                fname = CStr(Me.fileList.Item(i))

                Dim fi As New System.IO.FileInfo(fname)

                ' ファイルを開く
                fstream = fi.Open(IO.FileMode.Open, IO.FileAccess.Read, System.IO.FileShare.Read)

                ' 読み込み用TextReaderの作成 SJIS
                srfile = New System.IO.StreamReader(fstream, System.Text.Encoding.GetEncoding(932))

                ' The whole file is held in memory, and the reader and stream are disposed before
                ' the same file is reopened for writing below.
                Dim sb As New System.Text.StringBuilder(srfile.ReadToEnd())

                ' 閉じる
                srfile.Dispose()
                fstream.Dispose()

                buf = sb.ToString

                ' まず半角カナを全角カナに変換
                For j As Integer = 0 To Me.halfWidthKana.Count - 1

                    ' halfWidthKana(j) becomes fullWidthKana(j), so both arrays must stay the same
                    ' length (63) and order. Each character is replaced on its own, so a voiced mark
                    ' is not merged: "ｶﾞ" becomes "カ゛". The ・ and symbol replacements below must
                    ' run after this loop, because half-width ･ only becomes ・ here.
                    buf = buf.Replace(halfWidthKana(j), fullWidthKana(j))

                Next

                ' 半角カナを全角カナに変換した後しか正しく変換できない文字

                ' 全角の・を · に変換
                buf = buf.Replace(Convert.ToChar(&H30FB), Convert.ToChar(&HB7))

                ' † を · に変換
                buf = buf.Replace(Convert.ToChar(&H2020), Convert.ToChar(&HB7))

                ' ♪ を · に変換
                buf = buf.Replace(Convert.ToChar(&H266A), Convert.ToChar(&HB7))

                ' ♥ を · に変換
                buf = buf.Replace(Convert.ToChar(&H2665), Convert.ToChar(&HB7))

                ' 0 keeps the kana-converted text as it is; 1 and 2 pass it through StrConv to
                ' Simplified or Traditional characters.
                If 0 = Me.chineseConversion Then
                    ' 簡体・繁体変換なし

                    sb = New System.Text.StringBuilder(buf)

                ElseIf 1 = Me.chineseConversion Then
                    ' UnicodeChineseSimpleList

                    sb = New System.Text.StringBuilder(StrConv(buf, VbStrConv.SimplifiedChinese))

                ElseIf 2 = Me.chineseConversion Then
                    ' UnicodeChineseTradList

                    sb = New System.Text.StringBuilder(StrConv(buf, VbStrConv.TraditionalChinese))

                End If

                ' FileMode.Create truncates the existing file, so the converted text replaces the
                ' original and no copy of the old contents is kept.
                fswrite = fi.Open(System.IO.FileMode.Create, System.IO.FileAccess.ReadWrite)
                ' Reads use code page 932 but writes use UTF-8, which holds the kana and both
                ' Chinese scripts whatever the system code page is.
                Using sw As New System.IO.StreamWriter(fswrite, System.Text.Encoding.UTF8)
                    ' Encoding.UTF8 writes a byte order mark before the text, so every rewritten
                    ' file starts with one.
                    sw.Write(sb)
                End Using
                ' Disposing the StreamWriter has already closed fswrite; this call has no further
                ' effect.
                fswrite.Dispose()

                ' The share done with this file counted: with 4 files it reports 25, 50, 75 and 100.
                Me.Converter.ReportProgress(CInt((i + 1) / fileCount * 100))

            Next

        End If

    End Sub

    Private Sub Converter_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles Converter.ProgressChanged

        ' ProgressChanged is raised on the UI thread, so the bar can be set here directly; values
        ' go from 0 to 100.
        Me.ProgressBar.Value = e.ProgressPercentage

    End Sub

    Private Sub Converter_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles Converter.RunWorkerCompleted

        ' Resets the bar to 0 for the next run.
        Me.ProgressBar.Value = 0

        ' makeFileList clears the list at the next Start as well; clearing it here keeps no paths
        ' from a finished run.
        Me.fileList.Clear()

        setControlEnabled(True)

        ' A file that could not be read or written ends the run; the files after it are left as
        ' they are.
        If e.Error IsNot Nothing Then
            ' e.Error is the exception thrown in DoWork; only its message is shown, and the list
            ' entries stay so the run can be started again.
            MessageBox.Show(e.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub

End Class
