Imports System.ComponentModel
Imports System.Threading
Imports System.Xml.Linq
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTab
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Utils

''' <summary>
''' One test per job of shared/JOBS.md, through the main form as Program.Main joins it, under the
''' DevExpress stand-in. Dialogs are answered as a user would answer them.
''' </summary>
Public Class MainFormJobTests
    Implements IDisposable

    ''' <summary>
    ''' Temporary folder for every input and export a test writes. xUnit creates a new instance per
    ''' test and disposes it afterwards, so each test starts with an empty folder.
    ''' </summary>
    Private ReadOnly _tmp As New TestInputs.TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    ''' <summary>
    ''' Reads MainForm's private _sourceQueue field by name. Renaming that field breaks every
    ''' assertion that inspects the queue.
    ''' </summary>
    Private Shared Function Queue(form As MainForm) As IList(Of SourceQueueItem)
        Return GetMember(Of IList(Of SourceQueueItem))(form, "_sourceQueue")
    End Function

    <Fact>
    Public Sub J1_Start_ProgramMainShowsMainFormWithMenusAndRestoredBounds()
        ' Writes a saved window state before start-up so the test can check that Left, Top,
        ' LogicalWidth and LogicalHeight are applied. The Finally block deletes it again.
        Dim statePath = FormLocationHelper.GetSettingsFilePath()
        Directory.CreateDirectory(Path.GetDirectoryName(statePath))
        File.WriteAllText(statePath, "<WindowState><Left>40</Left><Top>30</Top><LogicalWidth>900</LogicalWidth><LogicalHeight>700</LogicalHeight></WindowState>")
        ' Filled in by the Idle handler on the form's thread and read only after Program.Main has
        ' returned.
        Dim culture = String.Empty, menus As String() = Nothing, bounds As Rectangle
        ' Runs on every Application.Idle. It waits for a visible MainForm and records the UI
        ' culture, the top-level menu texts and the bounds once; the menus check stops it from
        ' repeating. Closing the form is what lets the call to Program.Main return.
        Dim seen As EventHandler = Sub()
                                       Dim form = Application.OpenForms.OfType(Of MainForm)().FirstOrDefault()
                                       If form Is Nothing OrElse Not form.Visible OrElse menus IsNot Nothing Then Return
                                       culture = Thread.CurrentThread.CurrentUICulture.Name
                                       ' Single() demands exactly one MenuStrip anywhere in the
                                       ' control tree, so adding or removing a strip fails the
                                       ' test here.
                                       menus = FindControls(Of MenuStrip)(form).Single().Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text).ToArray()
                                       bounds = form.Bounds
                                       form.Close()
                                   End Sub
        ' Attached before Program.Main starts because Idle only fires while the message loop runs.
        ' It is detached in Finally so it cannot react to forms opened by later tests.
        AddHandler Application.Idle, seen
        Try
            ' Goes through the real entry point, so culture setup and bounds restoring happen
            ' exactly as at start-up.
            RunOnUiThread(Sub() Program.Main())
        Finally
            RemoveHandler Application.Idle, seen
            File.Delete(statePath)
        End Try

        Assert.Equal("ja-JP", culture)
        Assert.Equal({"ファイル(&F)", "抽出・操作(&E)", "表示(&V)", "ヘルプ(&H)"}, menus)
        ' The bounds match the stored values one for one: 40, 30, 900 and 700.
        Assert.Equal(New Rectangle(40, 30, 900, 700), bounds)
    End Sub

    ''' <summary>
    ''' Depth-first search. A control of type T is returned without looking inside it; any other
    ''' control is searched recursively, so a T nested inside another T is not reported.
    ''' </summary>
    Private Shared Function FindControls(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is T, {DirectCast(c, T)}, FindControls(Of T)(c)))
    End Function

    <Fact>
    Public Sub J2_AddSourceFiles_DropKeepsSupportedTopLevelFilesOnceAndCountsTheRest()
        ' The drop folder holds three supported files at top level in mixed case, an unsupported
        ' notes.txt, and a pdf inside a subfolder.
        Dim folder = _tmp.Combine("drop")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        For Each name In {"a.pdf", "B.DOCX", "c.pptx", "notes.txt", Path.Combine("sub", "d.pdf")}
            File.WriteAllText(Path.Combine(folder, name), "x")
        Next
        Dim singleFile = _tmp.Combine("single.PPTX")
        File.WriteAllText(singleFile, "x")

        WithMainForm(Sub(form)
                         ' The drop lists the folder, a file already inside it (a.pdf) and a
                         ' separate file. This shows that a.pdf is queued once and that nothing
                         ' from sub is picked up.
                         Dim data As New DataObject(DataFormats.FileDrop, New String() {folder, Path.Combine(folder, "a.pdf"), singleFile})
                         CallPrivate(form, "HandleFileDragDrop", form, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
                         ' The assertions wait until the drop has put at least one entry in the
                         ' queue.
                         Pump(Function() Queue(form).Count > 0)

                         ' Sorting ignores case, but the expected names keep their case (B.DOCX,
                         ' single.PPTX). So extension matching ignores case, and sub/d.pdf is
                         ' excluded.
                         Assert.Equal({"a.pdf", "B.DOCX", "c.pptx", "single.PPTX"}, Queue(form).Select(Function(q) q.FileName).OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase).ToArray())
                         ' Worked count: 4 files added, 4 in total, and 1 excluded for unsupported
                         ' format (notes.txt). The repeated a.pdf and sub/d.pdf appear in neither
                         ' number.
                         Assert.Equal("4 件の原稿ファイルを追加しました（合計 4 件）。「抽出を実行」を押してください。 ※未対応形式 1 件は除外", Footer(form))

                         ' Only unsupported files: a notice, and the queue stays as it was.
                         Dim captions = AnswerDialogs(form, Answer(DialogResult.OK))
                         ' The String() is wrapped in an Object() so it reaches AddSourcePaths as
                         ' its single argument rather than being spread into several arguments.
                         CallPrivate(form, "AddSourcePaths", New Object() {New String() {Path.Combine(folder, "notes.txt"), Path.Combine(folder, "a.pdf")}})
                         Assert.Equal({"対応形式のご案内"}, captions)
                         ' Count stays at 4: notes.txt is rejected and a.pdf is already queued.
                         Assert.Equal(4, Queue(form).Count)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J3_RemoveFile_DeleteKeyDropsFocusedRowAndKeepsResults()
        ' The assertions below show the sample files are report.docx, slides.pptx and paper.pdf,
        ' queued in that order.
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Dim bundle = GetMember(Of ExtractedBundle)(form, "_currentBundle")
                         ' Row handle 1 is the second row, slides.pptx, so the remaining rows are
                         ' report.docx and paper.pdf.
                         GetMember(Of GridView)(form, "gvSourceFiles").FocusedRowHandle = 1
                         Dim args As New KeyEventArgs(Keys.Delete)
                         CallPrivate(form, "gridSourceFiles_KeyDown", form, args)

                         ' Handled must be set so the grid does not process the Delete key a
                         ' second time.
                         Assert.True(args.Handled)
                         Assert.Equal({"report.docx", "paper.pdf"}, Queue(form).Select(Function(q) q.FileName).ToArray())
                         ' Removing a row leaves the extraction result alone: it is the same
                         ' instance and still counts 3 documents, including the removed one.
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
                         ' Clicked through the bar item, so the same handler runs as for the menu
                         ' command.
                         Item(form, "bbiClearFiles").PerformClick()

                         Dim combo = GetMember(Of ComboBoxEdit)(form, "cboTargetDocument")
                         Assert.Empty(Queue(form))
                         Assert.Null(GetMember(Of ExtractedBundle)(form, "_currentBundle"))
                         ' After clearing, only the combined entry is left and it is selected, so
                         ' choosing a document starts again from the whole batch.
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
        ' The media map gives image1 as a 200×150 PNG and image2 as a 20×20 PNG. Both are
        ' referenced from the document body.
        TestInputs.WriteDocx(extra, TestInputs.WordPara("Extra body.") & TestInputs.WordPicture("image1") & TestInputs.WordPicture("image2"),
                             media:=New Dictionary(Of String, Byte()) From {{"image1.png", TestInputs.MakePng(200, 150, Color.SeaGreen)}, {"image2.png", TestInputs.MakePng(20, 20)}})
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths.Concat({extra}).ToArray())

                         ' The first three rows each keep one image. The extra file shows 画像0
                         ' because both its pictures were discarded.
                         Assert.Equal({"完了（画像1）", "完了（画像1）", "完了（画像1）", "完了（画像0）"}, Queue(form).Select(Function(q) q.StatusText).ToArray())
                         ' The image list binds the grid, so its order and labels are what the
                         ' user sees.
                         Dim images = GetMember(Of BindingList(Of ExtractedImageItem))(form, "_imageBindingList")
                         ' Labels are zero-padded to three digits and run across the whole batch,
                         ' not per file: 001 to 003 over three source files.
                         Assert.Equal({"001", "002", "003"}, images.Select(Function(i) i.SequenceLabel).ToArray())
                         Assert.Equal({"report.docx", "slides.pptx", "paper.pdf"}, images.Select(Function(i) i.SourceFileName).ToArray())
                         Dim text = GetMember(Of MemoEdit)(form, "txtPlainText").Text
                         For Each expected In {"Word heading", "Word body text.", "Slide title", "Slide point", "PDF body line."}
                             Assert.Contains(expected, text)
                         Next
                         Assert.Contains("<h2>Word heading</h2>", GetMember(Of MemoEdit)(form, "txtCleanHtml").Text)
                         ' The progress item is hidden again once the run has finished.
                         Assert.Equal(BarItemVisibility.Never, Item(form, "beiProgress").Visibility)
                         ' Worked tally: 4 of 4 files succeed. Five pictures were seen; removing 1
                         ' small and 1 duplicate leaves 3. StartsWith is used because the footer
                         ' text continues after this.
                         Assert.StartsWith("抽出完了：4/4 ファイル成功・有効画像 3枚（小除外 1 / 重複除外 1）", Footer(form))
                     End Sub)
    End Sub

    <Fact>
    Public Sub J6_Cancel_StopsTheRunAndMarksUnfinishedRowsCancelled()
        ' A first document of a few hundred pages keeps the run going past the click on キャンセル.
        Dim builder As New UglyToad.PdfPig.Writer.PdfDocumentBuilder()
        ' Helvetica is one of the Standard 14 fonts, so PdfPig can write text without embedding a
        ' font file.
        Dim font = builder.AddStandard14Font(UglyToad.PdfPig.Fonts.Standard14Fonts.Standard14Font.Helvetica)
        For pageNo = 1 To 300
            builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4).AddText($"Page {pageNo} of a long document.", 11, New UglyToad.PdfPig.Core.PdfPoint(50, 700), font)
        Next
        Dim longPdf = _tmp.Combine("long.pdf")
        File.WriteAllBytes(longPdf, builder.Build())
        ' The long PDF goes first, so it is the file being processed when cancel is clicked.
        Dim paths = {longPdf}.Concat(WriteSampleDocuments(_tmp.Path)).ToArray()
        WithMainForm(Sub(form)
                         CallPrivate(form, "AddSourcePaths", New Object() {paths})
                         Item(form, "bbiExtract").PerformClick()
                         ' Cancel is already enabled when the extract click returns, so extraction
                         ' keeps running after the click handler has finished.
                         Assert.True(Item(form, "bbiCancel").Enabled)
                         Item(form, "bbiCancel").PerformClick()
                         ' Waits until the form leaves its busy state, which means the cancelled
                         ' run has fully unwound.
                         Pump(Function() Not GetMember(Of Boolean)(form, "_isBusy"))

                         ' Every row shows キャンセル, including the sample files that were never
                         ' reached.
                         Assert.All(Queue(form), Sub(q) Assert.Equal("キャンセル", q.StatusText))
                         ' A cancelled run keeps no partial result.
                         Assert.Null(GetMember(Of ExtractedBundle)(form, "_currentBundle"))
                         Assert.False(Item(form, "bbiCancel").Enabled)
                         Assert.Equal("抽出処理をキャンセルしました。", Footer(form))
                     End Sub)
    End Sub

    <Fact>
    Public Sub J7_ChooseShownDocument_CombinedOneFileOrTheErrorText()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        Dim broken = _tmp.Combine("broken.pdf")
        ' Plain text with a .pdf name makes the PDF reader fail on this file, giving one error row
        ' while the others succeed.
        File.WriteAllText(broken, "not a pdf")
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths.Concat({broken}).ToArray())
                         Dim combo = GetMember(Of ComboBoxEdit)(form, "cboTargetDocument")
                         Dim text = GetMember(Of MemoEdit)(form, "txtPlainText")
                         ' The combined entry comes first, then one entry per file in queue order
                         ' with its image count. The failed file is tagged [エラー] instead of a
                         ' count.
                         Assert.Equal({"（全ファイル統合）", "report.docx（画像1枚）", "slides.pptx（画像1枚）", "paper.pdf（画像1枚）", "broken.pdf [エラー]"},
                                      combo.Properties.Items.Cast(Of Object)().ToArray())
                         ' The combined view is selected by default, so text from the second file
                         ' is visible.
                         Assert.Contains("Slide point", text.Text)
                         Assert.Equal("エラー", Queue(form)(3).StatusText)

                         ' Index 1 is report.docx. Both the plain text and the HTML switch to that
                         ' file alone.
                         combo.SelectedIndex = 1
                         Assert.Contains("Word body text.", text.Text)
                         Assert.DoesNotContain("Slide point", text.Text)
                         Assert.DoesNotContain("Slide point", GetMember(Of MemoEdit)(form, "txtCleanHtml").Text)

                         ' Index 4 is broken.pdf. The text box shows an error header, the reading
                         ' failure and a pointer to the log, and the HTML box is emptied.
                         combo.SelectedIndex = 4
                         Assert.StartsWith("【抽出エラー】" & Environment.NewLine & "PDF ファイルとして読み取れませんでした。", text.Text)
                         Assert.EndsWith("詳しい原因は「表示」→「抽出ログを表示...」で確認できます。", text.Text)
                         Assert.Equal(String.Empty, GetMember(Of MemoEdit)(form, "txtCleanHtml").Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J8_ViewOutputs_TabsFromTheViewMenuAndImagePreviewWithPlannedSize()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Dim tabs = GetMember(Of XtraTabControl)(form, "tabPreview")
                         ' Each View menu item selects its own tab page. Plain text comes last, so
                         ' the double-click check below starts from a different tab.
                         For Each pair In {("bbiTabCleanHtml", "tpCleanHtml"), ("bbiTabHtmlPreview", "tpHtmlPreview"), ("bbiTabImagePreview", "tpImagePreview"), ("bbiTabPlainText", "tpPlainText")}
                             Item(form, pair.Item1).PerformClick()
                             Assert.Same(GetMember(Of XtraTabPage)(form, pair.Item2), tabs.SelectedTabPage)
                         Next

                         ' The planned export size follows the options: 160×120 fits under 100 px as 100×75.
                         GetMember(Of ExtractOptions)(form, "_options").MaxExportWidthPx = 100
                         ' Row 1 is the slides.pptx picture, 160×120. Scale is 100/160 = 0.625,
                         ' and 120 × 0.625 = 75, so the plan is 100×75 in the same JPG format.
                         GetMember(Of GridView)(form, "gvImages").FocusedRowHandle = 1
                         Assert.Equal("No.002  image2.jpg  （slides.pptx / スライド1）", GetMember(Of LabelControl)(form, "lblImageMetaTitle").Text)
                         Assert.StartsWith("元サイズ: 160×120 (JPG, ", GetMember(Of LabelControl)(form, "lblImageMetaDetail").Text)
                         Assert.EndsWith("→  書き出し予定: 100×75 (JPG)", GetMember(Of LabelControl)(form, "lblImageMetaDetail").Text)
                         ' The preview shows the original pixels, not the planned export size.
                         Assert.Equal(New Size(160, 120), GetMember(Of PictureEdit)(form, "picPreview").Image.Size)

                         ' Double-clicking an image row switches from the plain text tab to the
                         ' image preview.
                         CallPrivate(form, "gvImages_DoubleClick", form, EventArgs.Empty)
                         Assert.Same(GetMember(Of XtraTabPage)(form, "tpImagePreview"), tabs.SelectedTabPage)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J9_ChooseImages_MenusChangeSelectionAndSummaryCount()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Dim images = GetMember(Of BindingList(Of ExtractedImageItem))(form, "_imageBindingList")
                         Dim summary = GetMember(Of LabelControl)(form, "lblSummaryStats")
                         ' Builds one 0/1 flag per image in list order, so "011" means the first
                         ' image is unselected and the other two are selected.
                         Dim selected = Function() String.Concat(images.Select(Function(i) If(i.IsSelected, "1", "0")))

                         Item(form, "bbiUnselectAllImages").PerformClick()
                         Assert.Equal("000", selected())
                         Assert.Contains("出力画像: 0/3枚", summary.Text)

                         GetMember(Of GridView)(form, "gvImages").FocusedRowHandle = 0
                         ' Toggle flips only the focused row 0; invert then flips every row,
                         ' turning 100 into 011.
                         Item(form, "bbiImgToggleSelect").PerformClick()
                         Assert.Equal("100", selected())
                         Assert.Contains("出力画像: 1/3枚", summary.Text)
                         Item(form, "bbiImgInvertSelection").PerformClick()
                         Assert.Equal("011", selected())
                         Assert.Equal("抽出画像の出力選択状態を反転しました。", Footer(form))
                         Item(form, "bbiSelectAllImages").PerformClick()
                         Assert.Equal("111", selected())
                         Assert.Contains("出力画像: 3/3枚", summary.Text)
                     End Sub)
    End Sub

    ''' <summary>
    ''' Finds the button by its exact text. Single fails if there is no match or more than one.
    ''' </summary>
    Private Shared Sub ClickDialogButton(dialog As Form, text As String)
        dialog.Controls.OfType(Of Button)().Single(Function(b) b.Text = text).PerformClick()
    End Sub

    <Fact>
    Public Sub J10_SaveOneImage_WritesTheFileChosenInTheSaveDialogWithTheSettings()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        Dim target = _tmp.Combine("saved.png")
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         GetMember(Of ExtractOptions)(form, "_options").MaxExportWidthPx = 100
                         GetMember(Of GridView)(form, "gvImages").FocusedRowHandle = 0
                         Dim suggested = String.Empty
                         ' The handler reads the proposed name from the file dialog's combo box
                         ' (the one starting with img_), replaces it with the full target path,
                         ' and presses Save.
                         AnswerDialogs(form, Sub(dialog)
                                                 Dim nameBox = dialog.Controls.OfType(Of ComboBox)().Single(Function(c) c.Text.StartsWith("img_"))
                                                 suggested = nameBox.Text
                                                 nameBox.Text = target
                                                 ClickDialogButton(dialog, "Save")
                                             End Sub)
                         Item(form, "bbiSaveSelectedImage").PerformClick()

                         ' The proposed name is img_ followed by the row's sequence label and a
                         ' png extension.
                         Assert.Equal("img_001.png", suggested)
                         ' Row 0 is the report.docx picture. With a 100 px limit it is saved as
                         ' 100×75, keeping its 4:3 ratio, and written as PNG.
                         Assert.Equal((New Size(100, 75), "png"), TestInputs.Describe(File.ReadAllBytes(target)))
                         Assert.Equal("画像を保存しました: saved.png (100×75)", Footer(form))
                     End Sub)
    End Sub

    <Fact>
    Public Sub J11_J12_ExportWebAssets_ThenIntoANewSubfolderAndOpenTheLastFolder()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Dim images = GetMember(Of BindingList(Of ExtractedImageItem))(form, "_imageBindingList")
                         ' The slides picture is unselected, so only two of the three images are
                         ' exported.
                         images(1).IsSelected = False
                         Dim lastFolder = Item(form, "bbiOpenLastExportDir")
                         ' Disabled until an export has happened.
                         Assert.False(lastFolder.Enabled)

                         ' The folder dialog opens at the first file's folder; the completion dialog is answered No.
                         Dim captions = AnswerDialogs(form, Sub(d) ClickDialogButton(d, "OK"), Answer(DialogResult.No))
                         Item(form, "bbiExportHpAssets").PerformClick()
                         ' Waits until the form is no longer busy and both dialogs have been
                         ' answered.
                         Pump(Function() Not GetMember(Of Boolean)(form, "_isBusy") AndAlso captions.Count = 2)
                         ' Outputs go straight into the chosen folder. The two written files are
                         ' numbered 001 and 002 over the exported images, even though the second
                         ' one was labelled 003.
                         Assert.Equal({"img_001.png", "img_002.jpg"}, Directory.GetFiles(_tmp.Combine("images")).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n).ToArray())
                         Assert.Contains("Slide point", File.ReadAllText(_tmp.Combine("text.txt")))
                         Assert.Contains("<h2>Word heading</h2>", File.ReadAllText(_tmp.Combine("content.html")))
                         Assert.Equal("書き出し完了", captions(1))

                         ' Outputs exist now: after confirmation the export goes to a new subfolder, which is then opened.
                         captions = AnswerDialogs(form, Sub(d) ClickDialogButton(d, "OK"), Answer(DialogResult.OK), Answer(DialogResult.Yes))
                         Item(form, "bbiExportHpAssets").PerformClick()
                         Pump(Function() Not GetMember(Of Boolean)(form, "_isBusy") AndAlso captions.Count = 3)
                         ' Single requires exactly one new subfolder whose name starts with HP素材_.
                         Dim subfolder = Directory.GetDirectories(_tmp.Path, "HP素材_*").Single()
                         Assert.Equal("書き出し先の確認", captions(1))
                         Assert.Equal(2, Directory.GetFiles(Path.Combine(subfolder, "images")).Length)
                         ' Waits until the opened-folder log names the new subfolder, which shows
                         ' that answering Yes opened it.
                         Pump(Function() ReadOpenedLog().Contains(subfolder))

                         ' J12: the last export folder opens while it exists.
                         Assert.True(lastFolder.Enabled)
                         ' The log is cleared so the next match can only come from the menu click.
                         File.Delete(OpenedLogPath)
                         lastFolder.PerformClick()
                         Pump(Function() ReadOpenedLog().Contains(subfolder))
                         Directory.Delete(subfolder, True)
                         ' Enablement is recomputed here because deleting the folder by itself
                         ' does not update the menu. With the folder gone, the item turns off.
                         CallPrivate(form, "UpdateControlStates")
                         Assert.False(lastFolder.Enabled)
                     End Sub)
    End Sub

End Class
