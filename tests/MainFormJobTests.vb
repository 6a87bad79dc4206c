Imports System.ComponentModel
Imports System.Threading
Imports System.Xml.Linq
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Utils
Imports UiTestSupport

''' <summary>
''' One test per job of shared/JOBS.md, through the main form as Program.Main joins it, under the
''' DevExpress stand-in. Dialogs are answered as a user would answer them.
''' </summary>
Public Class MainFormJobTests
    Implements IDisposable

    Private ReadOnly _tmp As New TestInputs.TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    Private Shared Function Item(form As MainForm, name As String) As BarItem
        Return GetMember(Of BarItem)(form, name)
    End Function

    Private Shared Function Queue(form As MainForm) As IList(Of SourceQueueItem)
        Return GetMember(Of IList(Of SourceQueueItem))(form, "_sourceQueue")
    End Function

    Private Shared Function Footer(form As MainForm) As String
        Return Item(form, "bsiStatus").Caption
    End Function

    <Fact>
    Public Sub J1_Start_ProgramMainShowsMainFormWithMenusAndRestoredBounds()
        Dim statePath = FormLocationHelper.GetSettingsFilePath()
        Directory.CreateDirectory(Path.GetDirectoryName(statePath))
        File.WriteAllText(statePath, "<WindowState><Left>40</Left><Top>30</Top><LogicalWidth>900</LogicalWidth><LogicalHeight>700</LogicalHeight></WindowState>")
        Dim culture = String.Empty, menus As String() = Nothing, bounds As Rectangle
        Dim seen As EventHandler = Sub()
                                       Dim form = Application.OpenForms.OfType(Of MainForm)().FirstOrDefault()
                                       If form Is Nothing OrElse Not form.Visible OrElse menus IsNot Nothing Then Return
                                       culture = Thread.CurrentThread.CurrentUICulture.Name
                                       menus = FindControls(Of MenuStrip)(form).Single().Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray()
                                       bounds = form.Bounds
                                       form.Close()
                                   End Sub
        AddHandler Application.Idle, seen
        Try
            RunOnUiThread(Sub() Program.Main())
        Finally
            RemoveHandler Application.Idle, seen
            File.Delete(statePath)
        End Try

        Assert.Equal("ja-JP", culture)
        Assert.Equal({"ファイル(&F)", "抽出・操作(&E)", "表示(&V)", "ヘルプ(&H)"}, menus)
        Assert.Equal(New Rectangle(40, 30, 900, 700), bounds)
    End Sub

    Private Shared Function FindControls(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is T, {DirectCast(c, T)}, FindControls(Of T)(c)))
    End Function

    <Fact>
    Public Sub J2_AddSourceFiles_DropKeepsSupportedTopLevelFilesOnceAndCountsTheRest()
        Dim folder = _tmp.Combine("drop")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        For Each name In {"a.pdf", "B.DOCX", "c.pptx", "notes.txt", Path.Combine("sub", "d.pdf")}
            File.WriteAllText(Path.Combine(folder, name), "x")
        Next
        Dim singleFile = _tmp.Combine("single.PPTX")
        File.WriteAllText(singleFile, "x")

        WithMainForm(Sub(form)
                         Dim data As New DataObject(DataFormats.FileDrop, New String() {folder, Path.Combine(folder, "a.pdf"), singleFile})
                         CallPrivate(form, "HandleFileDragDrop", form, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
                         Pump(Function() Queue(form).Count > 0)

                         Assert.Equal({"a.pdf", "B.DOCX", "c.pptx", "single.PPTX"}, Queue(form).Select(Function(q) q.FileName).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray())
                         Assert.Equal("4 件の原稿ファイルを追加しました（合計 4 件）。「抽出を実行」を押してください。 ※未対応形式 1 件は除外", Footer(form))

                         ' Only unsupported files: a notice, and the queue stays as it was.
                         Dim captions = AnswerDialogs(form, Answer(DialogResult.OK))
                         CallPrivate(form, "AddSourcePaths", New Object() {New String() {Path.Combine(folder, "notes.txt"), Path.Combine(folder, "a.pdf")}})
                         Assert.Equal({"対応形式のご案内"}, captions)
                         Assert.Equal(4, Queue(form).Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J3_RemoveFile_DeleteKeyDropsFocusedRowAndKeepsResults()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Dim bundle = GetMember(Of ExtractedBundle)(form, "_currentBundle")
                         GetMember(Of GridView)(form, "gvSourceFiles").FocusedRowHandle = 1
                         Dim args As New KeyEventArgs(Keys.Delete)
                         CallPrivate(form, "gridSourceFiles_KeyDown", form, args)

                         Assert.True(args.Handled)
                         Assert.Equal({"report.docx", "paper.pdf"}, Queue(form).Select(Function(q) q.FileName).ToArray())
                         Assert.Same(bundle, GetMember(Of ExtractedBundle)(form, "_currentBundle"))
                         Assert.Equal(3, bundle.TotalDocumentCount)
                         Assert.Equal("選択ファイルを一覧から削除しました。", Footer(form))
                     End Sub)
    End Sub

    <Fact>
    Public Sub J4_Clear_EmptiesQueueResultsAndTargetCombo()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Item(form, "bbiClearFiles").PerformClick()

                         Dim combo = GetMember(Of ComboBoxEdit)(form, "cboTargetDocument")
                         Assert.Empty(Queue(form))
                         Assert.Null(GetMember(Of ExtractedBundle)(form, "_currentBundle"))
                         Assert.Equal({"（全ファイル統合）"}, combo.Properties.Items.Cast(Of Object)().ToArray())
                         Assert.Equal(0, combo.SelectedIndex)
                         Assert.Equal(String.Empty, GetMember(Of MemoEdit)(form, "txtPlainText").Text)
                         Assert.Equal(0, GetMember(Of GridControl)(form, "gridImages").RowCount)
                         Assert.Equal("ファイル一覧と抽出結果をクリアしました。", Footer(form))
                     End Sub)
    End Sub

    <Fact>
    Public Sub J5_Extract_FillsRowsTextHtmlAndImagesNumberedAcrossTheBatch()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        ' The same picture again in a second Word file counts as a duplicate, a 20 px one as small.
        Dim extra = _tmp.Combine("extra.docx")
        TestInputs.WriteDocx(extra, TestInputs.WordPara("Extra body.") & TestInputs.WordPicture("image1") & TestInputs.WordPicture("image2"),
                             media:=New Dictionary(Of String, Byte()) From {{"image1.png", TestInputs.MakePng(200, 150, Color.SeaGreen)}, {"image2.png", TestInputs.MakePng(20, 20)}})
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths.Concat({extra}).ToArray())

                         Assert.Equal({"完了（画像1）", "完了（画像1）", "完了（画像1）", "完了（画像0）"}, Queue(form).Select(Function(q) q.StatusText).ToArray())
                         Dim images = GetMember(Of BindingList(Of ExtractedImageItem))(form, "_imageBindingList")
                         Assert.Equal({"001", "002", "003"}, images.Select(Function(i) i.SequenceLabel).ToArray())
                         Assert.Equal({"report.docx", "slides.pptx", "paper.pdf"}, images.Select(Function(i) i.SourceFileName).ToArray())
                         Dim text = GetMember(Of MemoEdit)(form, "txtPlainText").Text
                         For Each expected In {"Word heading", "Word body text.", "Slide title", "Slide point", "PDF body line."}
                             Assert.Contains(expected, text)
                         Next
                         Assert.Contains("<h2>Word heading</h2>", GetMember(Of MemoEdit)(form, "txtCleanHtml").Text)
                         Assert.Equal(BarItemVisibility.Never, Item(form, "beiProgress").Visibility)
                         Assert.StartsWith("抽出完了：4/4 ファイル成功・有効画像 3枚（小除外 1 / 重複除外 1）", Footer(form))
                     End Sub)
    End Sub

End Class
