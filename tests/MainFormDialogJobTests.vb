Imports System.Xml.Linq
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Utils

''' <summary>
''' The jobs J13 to J19 of shared/JOBS.md (copy, open, settings, log, about, web links, exit),
''' through the main form as Program.Main joins it, under the DevExpress stand-in. Dialogs are
''' answered as a user would answer them; what the program hands to the browser or file manager
''' is read from the recording xdg-open.
''' </summary>
Public Class MainFormDialogJobTests
    Implements IDisposable

    ''' <summary>
    ''' Each test writes its sample documents into its own temporary folder.
    ''' </summary>
    Private ReadOnly _tmp As New TestInputs.TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    ''' <summary>Runs the click and returns the lines xdg-open got from it, once it got the expected one.</summary>
    Private Shared Function OpenedBy(expected As String, click As Action) As String()
        ' Only log text written after this point counts, because lines are read from the recorded
        ' length onward each time they are evaluated.
        Dim before = ReadOpenedLog().Length
        Dim lines = Function() ReadOpenedLog().Substring(before).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        click()
        Try
            ' Waits up to ten seconds for the expected line. A timeout is swallowed so the
            ' caller's assertion shows what was actually opened. Since every new line is returned,
            ' a one-element comparison also proves nothing else was opened.
            Pump(Function() lines().Contains(expected), 10000)
        Catch ex As TimeoutException
        End Try
        Return lines()
    End Function

    <Fact>
    Public Sub J13_Copy_TextHtmlSelectionImageInfoAndPathReachClipboardWithFooter()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         Dim plain = GetMember(Of MemoEdit)(form, "txtPlainText")
                         Dim html = GetMember(Of MemoEdit)(form, "txtCleanHtml")

                         ' Each command is invoked through its bar item, as a menu click would be.
                         Item(form, "bbiCopyText").PerformClick()
                         Assert.Equal(plain.Text, Clipboard.GetText())
                         Assert.Equal($"整形済みテキストをクリップボードへコピーしました（{plain.Text.Length:N0}文字）。", Footer(form))

                         Item(form, "bbiCopyHtml").PerformClick()
                         Assert.Equal(html.Text, Clipboard.GetText())
                         Assert.StartsWith("クリーンHTMLをクリップボードへコピーしました", Footer(form))

                         ' Context menus: a selection is copied as it is; select all selects the whole text.
                         plain.Select(0, 4)
                         Item(form, "bbiCopySelectedPlainText").PerformClick()
                         Assert.Equal(plain.Text.Substring(0, 4), Clipboard.GetText())
                         Assert.Equal("選択したテキストをクリップボードへコピーしました。", Footer(form))
                         Item(form, "bbiSelectAllCleanHtml").PerformClick()
                         Assert.Equal(html.Text, html.SelectedText)
                         Item(form, "bbiCopySelectedCleanHtml").PerformClick()
                         Assert.Equal(html.Text, Clipboard.GetText())
                         Assert.Equal("選択したHTMLコードをクリップボードへコピーしました。", Footer(form))

                         ' Image menu: the picture itself, then its details. Mono's clipboard keeps the
                         ' picture object, which the program disposes after the copy as Windows allows,
                         ' so only the footer can be read back here.
                         GetMember(Of GridView)(form, "gvImages").FocusedRowHandle = 1
                         ' Row handle 1 is the second item in the image list, shown as No.002, and
                         ' its 160 × 120 size appears both in the footer and in the copied
                         ' details.
                         Item(form, "bbiImgCopyToClipboard").PerformClick()
                         Assert.Equal("画像 No.002（160×120）をクリップボードへコピーしました。", Footer(form))
                         Item(form, "bbiImgCopyInfo").PerformClick()
                         Assert.StartsWith("No.002 | image2.jpg | 抽出元: slides.pptx (", Clipboard.GetText())
                         Assert.Contains("| 解像度: 160×120 |", Clipboard.GetText())
                         Assert.Equal("画像 No.002 の詳細情報をコピーしました。", Footer(form))

                         ' File-list menu: the focused file's full path.
                         GetMember(Of GridView)(form, "gvSourceFiles").FocusedRowHandle = 2
                         ' Row handle 2 is the third source file, so the clipboard gets paths(2)
                         ' in full and the footer gets only its file name.
                         Item(form, "bbiSrcCopyPath").PerformClick()
                         Assert.Equal(paths(2), Clipboard.GetText())
                         Assert.Equal("ファイルパスをコピーしました: paper.pdf", Footer(form))
                     End Sub)
    End Sub

    <Fact>
    Public Sub J14_OpenFileOrPlace_FileMenuOpensFileOrFolderAndImageMenuShowsSourceFolder()
        ' The file command hands the document's own path over, while the folder commands hand over
        ' the containing folder, which here is the temporary folder.
        Dim paths = WriteSampleDocuments(_tmp.Path)
        WithMainForm(Sub(form)
                         QueueAndExtract(form, paths)
                         GetMember(Of GridView)(form, "gvSourceFiles").FocusedRowHandle = 0
                         Assert.Equal({paths(0)}, OpenedBy(paths(0), Sub() Item(form, "bbiSrcOpenFile").PerformClick()))
                         ' Explorer's "/select," goes through the stand-in explorer.exe, which opens the folder.
                         Assert.Equal({_tmp.Path}, OpenedBy(_tmp.Path, Sub() Item(form, "bbiSrcOpenFolder").PerformClick()))

                         ' The third image comes from paths(2), which lies in the temporary
                         ' folder.
                         GetMember(Of GridView)(form, "gvImages").FocusedRowHandle = 2
                         Assert.Equal({_tmp.Path}, OpenedBy(_tmp.Path, Sub() Item(form, "bbiImgOpenSourceFolder").PerformClick()))
                         ' A source file moved away since extraction: its folder is opened directly.
                         File.Delete(paths(2))
                         ' Deleting the source file does not change what is opened: the same
                         ' folder is still handed over.
                         Assert.Equal({_tmp.Path}, OpenedBy(_tmp.Path, Sub() Item(form, "bbiImgOpenSourceFolder").PerformClick()))
                     End Sub)
    End Sub

    ''' <summary>A settings dialog handler that sets the controls as the user would and presses OK.</summary>
    Private Shared Function ChangeSettings(change As Action(Of Form)) As Action(Of Form)
        Return Sub(dialog)
                   change(dialog)
                   GetMember(Of SimpleButton)(dialog, "btnOk").PerformClick()
               End Sub
    End Function

    Private Shared Sub SetCheck(dialog As Form, name As String, value As Boolean)
        GetMember(Of CheckEdit)(dialog, name).Checked = value
    End Sub

    <Fact>
    Public Sub J15_Settings_OkAppliesOptionsRebuildsTextAtOnceAndFooterNamesWhatChanged()
        Dim docx = _tmp.Combine("jp.docx")
        TestInputs.WriteDocx(docx, TestInputs.WordPara("日本語 テキスト") & TestInputs.WordPicture("image1"),
                             media:=New Dictionary(Of String, Byte()) From {{"image1.png", TestInputs.MakePng(600, 300)}})
        WithMainForm(Sub(form)
                         Dim settings = Item(form, "bbiSettings")
                         Dim plain = GetMember(Of MemoEdit)(form, "txtPlainText")
                         ' Reads the field again on each call, so an assertion sees the options as
                         ' they stand after the latest dialog.
                         Dim options = Function() GetMember(Of ExtractOptions)(form, "_options")

                         ' No result yet: the option is kept for the next run.
                         Dim captions = AnswerDialogs(form, ChangeSettings(Sub(d) SetCheck(d, "chkNormalizeSpaces", False)))
                         ' Before any extraction there is nothing to rebuild, so the footer gives
                         ' the plain message. The single caption shows that exactly one dialog
                         ' opened.
                         settings.PerformClick()
                         Assert.Equal({"詳細設定 - PDF・Word Web素材抽出スタジオ by WELDALIA"}, captions)
                         Assert.False(options().NormalizeJapaneseSpaces)
                         Assert.Equal("詳細設定を反映しました。", Footer(form))

                         ' With space normalization off, the space between the two words survives
                         ' extraction.
                         QueueAndExtract(form, {docx})
                         Assert.Contains("日本語 テキスト", plain.Text)

                         ' Reset to defaults turns space normalisation back on: the shown text is rebuilt at once.
                         AnswerDialogs(form, ChangeSettings(Sub(d) GetMember(Of SimpleButton)(d, "btnResetDefaults").PerformClick()))
                         ' Reset to defaults turns normalization back on, and the preview loses
                         ' the space without a new extraction.
                         settings.PerformClick()
                         Assert.True(options().NormalizeJapaneseSpaces)
                         Assert.Contains("日本語テキスト", plain.Text)
                         Assert.Equal("文章整形オプションの変更をプレビューへ即時反映しました。", Footer(form))

                         ' An image filter alone waits for the next run.
                         AnswerDialogs(form, ChangeSettings(Sub(d) SetCheck(d, "chkExcludeDuplicates", False)))
                         ' A change to the duplicate filter alone produces the message that defers
                         ' it to the next extraction.
                         settings.PerformClick()
                         Assert.Equal("詳細設定を反映しました（画像フィルタの変更は次回の「抽出を実行」から適用されます）。", Footer(form))

                         ' Both kinds together.
                         AnswerDialogs(form, ChangeSettings(Sub(d)
                                                                SetCheck(d, "chkExcludeDuplicates", True)
                                                                SetCheck(d, "chkNormalizeSpaces", False)
                                                            End Sub))
                         ' A text change and a filter change together produce the combined
                         ' message, and the preview again keeps the space.
                         settings.PerformClick()
                         Assert.Contains("日本語 テキスト", plain.Text)
                         Assert.Equal("文章整形の変更をプレビューへ反映しました（画像フィルタ変更は次回の「抽出を実行」から適用）。", Footer(form))

                         ' Neither: an export width still shows at once in the focused image's planned size.
                         AnswerDialogs(form, ChangeSettings(Sub(d) GetMember(Of SpinEdit)(d, "spnMaxExportWidth").Value = 300))
                         ' The focused image is 600 × 300, so a maximum width of 300 gives a
                         ' planned size of 300 × 150 (halving both sides).
                         settings.PerformClick()
                         Assert.Equal(300, options().MaxExportWidthPx)
                         Assert.Contains("書き出し予定: 300×150", GetMember(Of LabelControl)(form, "lblImageMetaDetail").Text)
                         Assert.Equal("詳細設定を反映しました。", Footer(form))

                         ' Cancel keeps everything.
                         AnswerDialogs(form, Sub(d)
                                                 SetCheck(d, "chkNormalizeSpaces", True)
                                                 GetMember(Of SimpleButton)(d, "btnCancel").PerformClick()
                                             End Sub)
                         ' The checkbox was ticked but the dialog was cancelled, so the options
                         ' stay off and the preview keeps the space.
                         settings.PerformClick()
                         Assert.False(options().NormalizeJapaneseSpaces)
                         Assert.Contains("日本語 テキスト", plain.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J16_ExtractionLog_ShowsSummaryAndWarningOfLastRunAndCopiesIt()
        Dim paths = WriteSampleDocuments(_tmp.Path)
        ' A text file under a .pdf name gives one failed source among two.
        Dim broken = _tmp.Combine("broken.pdf")
        File.WriteAllText(broken, "plain text, not a PDF")
        WithMainForm(Sub(form)
                         QueueAndExtract(form, {paths(0), broken})
                         ' Filled in inside the dialog handler while the dialog is open, then
                         ' checked after it closes.
                         Dim summary = String.Empty, log = String.Empty, copied = String.Empty, afterCopy = String.Empty
                         Dim captions = AnswerDialogs(form, Sub(dialog)
                                                                summary = GetMember(Of LabelControl)(dialog, "lblSummary").Text
                                                                log = GetMember(Of MemoEdit)(dialog, "txtLogs").Text
                                                                GetMember(Of SimpleButton)(dialog, "btnCopyLog").PerformClick()
                                                                copied = Clipboard.GetText()
                                                                afterCopy = GetMember(Of LabelControl)(dialog, "lblSummary").Text
                                                                dialog.DialogResult = DialogResult.OK
                                                            End Sub)
                         ' The menu caption already counts the warning before the dialog opens.
                         Assert.Equal("抽出ログを表示... (1件の警告)", Item(form, "bbiShowExtractionLog").Caption)
                         Item(form, "bbiShowExtractionLog").PerformClick()

                         Assert.Equal({"抽出ログ - PDF・Word Web素材抽出スタジオ by WELDALIA"}, captions)
                         Assert.Equal("警告・スキップ・エラー：1 件", summary)
                         Assert.Contains("対象ファイル数: 2（成功: 1 / エラー: 1）", log)
                         Assert.Contains("・broken.pdf: PDF ファイルとして読み取れませんでした。", log)
                         Assert.Equal(log, copied)
                         ' After the copy, the summary label is replaced with a confirmation.
                         Assert.Equal("抽出ログをクリップボードへコピーしました", afterCopy)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J17_About_ShowsAssemblyVersionAndButtonsOpenVendorPages()
        ' Set inside the About dialog's handler and checked after the form is gone.
        Dim version = String.Empty, site As String() = Nothing, latest As String() = Nothing
        WithMainForm(Sub(form)
                         AnswerDialogs(form, Sub(dialog)
                                                 version = GetMember(Of LabelControl)(dialog, "lblVersion").Text
                                                 ' Both buttons are pressed while the dialog is still
                                                 ' open, and each must open exactly its own page.
                                                 site = OpenedBy("https://vendor-site.example/", Sub() GetMember(Of SimpleButton)(dialog, "btnOpenSite").PerformClick())
                                                 latest = OpenedBy("https://vendor-site.example/freesoft/", Sub() GetMember(Of SimpleButton)(dialog, "btnCheckLatest").PerformClick())
                                                 dialog.DialogResult = DialogResult.OK
                                             End Sub)
                         Item(form, "bbiAbout").PerformClick()
                     End Sub)
        Dim assemblyVersion = GetType(AboutDialog).Assembly.GetName().Version
        Assert.Equal(New Version(1, 0, 0, 0), assemblyVersion)
        Assert.Equal("バージョン 1.0.0", version)
        Assert.Equal({"https://vendor-site.example/"}, site)
        Assert.Equal({"https://vendor-site.example/freesoft/"}, latest)
    End Sub

    <Fact>
    Public Sub J18_WebLinks_MenuToolbarAndCreditLinkOpenTheirPages()
        WithMainForm(Sub(form)
                         Dim manual = "https://vendor-site.example/help/doc-asset-extractor.html"
                         Dim latest = "https://vendor-site.example/freesoft/"
                         ' Each pair is a bar item name and the page it must open, so menu and
                         ' toolbar entries are checked alike.
                         For Each pair In {("bbiOpenManual", manual), ("bbiToolbarManual", manual), ("bbiCheckLatest", latest), ("bbiToolbarCheckLatest", latest)}
                             Assert.Equal({pair.Item2}, OpenedBy(pair.Item2, Sub() Item(form, pair.Item1).PerformClick()))
                         Next

                         ' The credit link and the vendor site item open the page the link's tip names.
                         Dim credit = Item(form, "bbiDalrilinCredit")
                         ' The link's tooltip lists the page address as its second item, and both
                         ' the menu item and the status-strip link must open that address.
                         Dim tipUrl = credit.SuperTip.Items(1)
                         Assert.Equal({tipUrl}, OpenedBy(tipUrl, Sub() Item(form, "bbiOpenDalrilinSite").PerformClick()))
                         ' The status strip is found inside the bottom dock control, and the link
                         ' is found by its caption.
                         Dim status = GetMember(Of BarDockControl)(form, "barDockControlBottom").Controls.OfType(Of StatusStrip)().Single()
                         Dim link = status.Items.Cast(Of ToolStripItem)().Single(Function(t) t.Text = credit.Caption)
                         Assert.Equal({tipUrl}, OpenedBy(tipUrl, Sub() link.PerformClick()))

                         ' The mouse over the link shows the hand cursor, and the arrow once it leaves.
                         Dim center = status.PointToScreen(New Point(link.Bounds.X + link.Bounds.Width \ 2, link.Bounds.Y + link.Bounds.Height \ 2))
                         ' The real mouse pointer is moved, so the cursor change comes from the
                         ' strip's own mouse handling, given up to five seconds.
                         Cursor.Position = center
                         Pump(Function() status.Cursor Is Cursors.Hand, 5000)
                         ' A further move within the link keeps it.
                         Cursor.Position = center + New Size(5, 0)
                         ' A fixed 300 ms wait gives the further move time to be handled, so a
                         ' cursor wrongly reset on that move would show.
                         Dim watch = Stopwatch.StartNew()
                         Pump(Function() watch.ElapsedMilliseconds > 300)
                         Assert.Same(Cursors.Hand, status.Cursor)
                         ' A point a tenth of the way across the strip, where the test expects no
                         ' link, must bring back the default cursor.
                         Cursor.Position = status.PointToScreen(New Point(status.Width \ 10, status.Height \ 2))
                         Pump(Function() status.Cursor Is Cursors.Default, 5000)
                     End Sub)
    End Sub

    <Fact>
    Public Sub J19_Exit_SavesWindowBoundsAndClosesTheForm()
        Dim statePath = FormLocationHelper.GetSettingsFilePath()
        ' The state file is deleted before and after the run, so this test neither reads an
        ' earlier run's state nor leaves its own for others.
        If File.Exists(statePath) Then File.Delete(statePath)
        Dim closed As MainForm = Nothing
        Try
            WithMainForm(Sub(form)
                             form.Bounds = New Rectangle(70, 60, 820, 640)
                             Item(form, "bbiExit").PerformClick()
                             ' Closing runs through the message loop, so the test pumps until the
                             ' form is disposed.
                             Pump(Function() form.IsDisposed)
                             closed = form
                         End Sub)
            Dim root = XDocument.Load(statePath).Root
            ' All four saved values equal the bounds set just before Exit.
            Assert.Equal({"70", "60", "820", "640"}, {"Left", "Top", "LogicalWidth", "LogicalHeight"}.Select(Function(n) root.Element(n).Value).ToArray())
            ' The closed form must no longer be among the application's open forms.
            Assert.DoesNotContain(closed, Application.OpenForms.Cast(Of Form)())
        Finally
            If File.Exists(statePath) Then File.Delete(statePath)
        End Try
    End Sub

End Class
