<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives Form1 as a user does: drops through the list's own events, clicks with PerformClick and
''' pumps messages until the worker has finished, then reads the files.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Encoding for code page 932; the test files are written in it so that the conversion has
    ''' legacy Japanese bytes to read.
    ''' </summary>
    Private Shared ReadOnly sjis As System.Text.Encoding = System.Text.Encoding.GetEncoding(932)

    ''' <summary>
    ''' Each test instance gets its own random folder under the temp path, so files from different
    ''' tests never collide; Dispose removes it with everything inside.
    ''' </summary>
    Private ReadOnly dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Private ReadOnly form As Form1

    Public Sub New()
        ' The WinForms context is installed before Form1 is built so that work the form posts back
        ' to this thread runs when Convert pumps messages.
        System.Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        form = New Form1()
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(dir, True)
    End Sub

    Private Sub Raise(ByVal method As String, ByVal e As EventArgs)
        ' Calls Control's protected On* method by reflection on the file list, so the list's own
        ' handlers run just as with real input, without a message loop.
        GetType(Control).GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form.FileListBox, {e})
    End Sub

    Private Sub Click(ByVal button As MouseButtons)
        ' Aims one pixel inside the selected item's rectangle so the press lands on that item;
        ' SelectedIndex must be valid or GetItemRectangle throws.
        Dim item As Drawing.Rectangle = form.FileListBox.GetItemRectangle(form.FileListBox.SelectedIndex)
        Raise("OnMouseDown", New MouseEventArgs(button, 1, item.X + 1, item.Y + 1, 0))
    End Sub

    Private Function Drag(ByVal data As IDataObject) As DragEventArgs
        ' Copy is the only allowed effect and Effect starts as None, so the drop is raised only
        ' when the enter handler accepted; the caller reads the returned Effect.
        Dim e As New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        Raise("OnDragEnter", e)
        If e.Effect = DragDropEffects.Copy Then Raise("OnDragDrop", e)
        Return e
    End Function

    Private Function SjisFile(ByVal name As String, ByVal text As String) As String
        Dim fname As String = Path.Combine(dir, name)
        File.WriteAllText(fname, text, sjis)
        Return fname
    End Function

    ''' <summary>
    ''' Checks the option, clicks Start, and expects Start to go disabled at once; then pumps
    ''' messages every 10 ms until it is enabled again, giving up after 30 seconds so a stuck run
    ''' fails the final assert instead of hanging.
    ''' </summary>
    Private Sub Convert(ByVal choice As RadioButton)
        choice.Checked = True
        form.StartButton.PerformClick()
        Assert.False(form.StartButton.Enabled)
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until form.StartButton.Enabled OrElse deadline < Now
            Application.DoEvents()
            System.Threading.Thread.Sleep(10)
        Loop
        Assert.True(form.StartButton.Enabled AndAlso form.ClearButton.Enabled AndAlso form.FileListBox.Enabled AndAlso form.OptionsPanel.Enabled)
    End Sub

    Private Function ConvertOne(ByVal choice As RadioButton, ByVal text As String) As String
        Dim fname As String = SjisFile("one.txt", text)
        Drag(New DataObject(DataFormats.FileDrop, {fname}))
        Convert(choice)
        ' Read back as UTF-8 because the file is expected to be rewritten in place.
        Return File.ReadAllText(fname, System.Text.Encoding.UTF8)
    End Function

    <Fact>
    Public Sub StartMakesForm1TheMainForm()
        Dim app As New Global.ConvJpnToCn.My.MyApplication()
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim baseType As Type = GetType(Microsoft.VisualBasic.ApplicationServices.WindowsFormsApplicationBase)
        ' Runs the generated application's protected main-form hook and reads the protected
        ' MainForm without starting the application.
        baseType.GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Assert.IsType(Of Form1)(baseType.GetProperty("MainForm", flags).GetValue(app))
    End Sub

    <Fact>
    Public Sub DropAddsFilesAndFoldersCheckedAndRefusesOtherData()
        Dim loose As String = SjisFile("loose.txt", "a")
        Dim folder As String = Directory.CreateDirectory(Path.Combine(dir, "folder")).FullName
        Dim inner As String = Path.Combine(Directory.CreateDirectory(Path.Combine(folder, "sub")).FullName, "inner.txt")
        File.WriteAllText(inner, "b")
        Dim outer As String = Path.Combine(folder, "outer.txt")
        File.WriteAllText(outer, "c")

        ' The missing path adds nothing; the folder's own file comes before the one in its
        ' subfolder, and all three entries end up checked.
        Assert.Equal(DragDropEffects.Copy, Drag(New DataObject(DataFormats.FileDrop, {loose, folder, Path.Combine(dir, "missing")})).Effect)
        Assert.Equal({loose, outer, inner}, form.FileListBox.Items.Cast(Of String)())
        Assert.Equal(3, form.FileListBox.CheckedItems.Count)

        Assert.Equal(DragDropEffects.None, Drag(New DataObject(DataFormats.Text, loose)).Effect)
        Assert.Equal(3, form.FileListBox.Items.Count)
    End Sub

    <Fact>
    Public Sub DeleteKeyAndRightClickRemoveTheSelectedEntryAndClearEmptiesTheList()
        form.FileListBox.Items.AddRange({"a", "b", "c", "d"})

        form.FileListBox.SelectedIndex = 1
        ' Space and a left click must leave the list alone; only Delete and a right click remove
        ' an entry.
        Raise("OnKeyDown", New KeyEventArgs(Keys.Space))
        Click(MouseButtons.Left)
        Assert.Equal(4, form.FileListBox.Items.Count)

        Raise("OnKeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal({"a", "c", "d"}, form.FileListBox.Items.Cast(Of String)())

        form.FileListBox.SelectedIndex = 2
        ' After the delete the list is a, c, d, so index 2 is d.
        Click(MouseButtons.Right)
        Assert.Equal({"a", "c"}, form.FileListBox.Items.Cast(Of String)())

        form.ClearButton.PerformClick()
        Assert.Equal(0, form.FileListBox.Items.Count)
    End Sub

    <Fact>
    Public Sub AutoRewritesCheckedFilesAndReportsProgressToTheEnd()
        Dim text As String = "ｶﾞｷﾞ･†♪漢字"
        Dim first As String = SjisFile("first.txt", text)
        Dim gone As String = SjisFile("gone.txt", text)
        Dim second As String = SjisFile("second.txt", text)
        Dim unchecked As String = SjisFile("unchecked.txt", text)
        Drag(New DataObject(DataFormats.FileDrop, {first, gone, second, unchecked}))
        ' The fourth entry is unchecked and the second file is deleted after the drop, leaving one
        ' stale entry and one skipped entry.
        form.FileListBox.SetItemChecked(3, False)
        File.Delete(gone)
        Dim before As Byte() = File.ReadAllBytes(unchecked)
        Dim progress As New List(Of Integer)
        AddHandler form.Converter.ProgressChanged, Sub(sender, e) progress.Add(e.ProgressPercentage)

        Convert(form.NoChangeRadio)

        Assert.Equal("カ゛キ゛···漢字", File.ReadAllText(first, System.Text.Encoding.UTF8))
        Assert.Equal("カ゛キ゛···漢字", File.ReadAllText(second, System.Text.Encoding.UTF8))
        Assert.Equal(before, File.ReadAllBytes(unchecked))
        ' Exactly two reports are expected: the deleted entry and the unchecked file add none.
        Assert.Equal({50, 100}, progress)
    End Sub

    <Fact>
    Public Sub AFileThatCannotBeOpenedStopsTheRunAndShowsTheError()
        Dim locked As String = SjisFile("locked.txt", "ｶﾅ")
        Drag(New DataObject(DataFormats.FileDrop, {locked}))
        Dim shown As New List(Of String)
        ' Every 50 ms, any open form other than Form1 is recorded by caption and closed, so an
        ' error window cannot stall Convert's loop.
        Dim closer As New Timer() With {.Interval = 50}
        AddHandler closer.Tick, Sub(sender, e)
                                    For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                        shown.Add(box.Text)
                                        box.Close()
                                    Next
                                End Sub
        closer.Start()

        ' Holding the file with FileShare.None makes the form's own open fail during the run.
        Using File.Open(locked, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            Convert(form.NoChangeRadio)
        End Using

        closer.Dispose()
        Assert.Equal({form.Text}, shown)
        ' The locked file must keep its original bytes.
        Assert.Equal(sjis.GetBytes("ｶﾅ"), File.ReadAllBytes(locked))
    End Sub

    <Fact>
    Public Sub SimplifiedOptionConvertsToSimplifiedChinese()
        ' Kana passes through unchanged while the kanji become simplified.
        Assert.Equal("汉语国际カナ", ConvertOne(form.SimplifiedRadio, "漢語國際ｶﾅ"))
    End Sub

    <Fact>
    Public Sub TraditionalOptionConvertsToTraditionalChinese()
        Assert.Equal("國會", ConvertOne(form.TraditionalRadio, "国会"))
    End Sub

End Class
