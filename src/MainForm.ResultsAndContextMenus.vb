' Handles the form's side of extraction results. It swaps in a new result bundle, binds its images
' to the image grid and fills the document selector. It then renders the plain-text, clean-HTML
' and styled previews for whichever document is chosen. It also applies settings changes and runs
' the right-click menus for the source-file grid, the image grid, the image preview and the
' plain-text box. The methods share _currentBundle, _imageBindingList, _currentPreviewImage and
' _options. The _isUpdatingUi flag stops the selector's change handler from reacting while its
' items are rebuilt, and many actions do nothing while _isBusy is set. Order matters in two
' places: the preview bitmap and the grid binding are released before the old bundle is disposed,
' and text boxes are filled before the summary label counts their characters.
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services


Partial Public Class MainForm
    Inherits XtraForm

    ''' <summary>
    ''' Ignored while busy. Compares the old and new options to decide what to do: text-cleanup
    ''' changes rebuild the current bundle's outputs at once, while image-filter changes are only
    ''' reported, because they take effect at the next extraction.
    ''' </summary>
    Private Sub ExecuteOpenSettings()
        If _isBusy Then Return
        Using dlg As New SettingsDialog(_options)
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            
            ' Keeps the previous options because _options is replaced further down, and the
            ' comparisons below need both sets.
            Dim oldOptions = _options
            Dim newOptions = dlg.ResultOptions.Clone()
            
            ' 変更された項目を特定してプレビュー更新 (文章整形系)
            Dim needsRebuild As Boolean = (
                oldOptions.JoinBrokenPdfLines <> newOptions.JoinBrokenPdfLines OrElse
                oldOptions.NormalizeJapaneseSpaces <> newOptions.NormalizeJapaneseSpaces OrElse
                oldOptions.RemovePageNumberLines <> newOptions.RemovePageNumberLines OrElse
                oldOptions.AutoDetectPdfHeadings <> newOptions.AutoDetectPdfHeadings
            )
            ' 画像抽出フィルタ変更の検出
            Dim imageFilterChanged As Boolean = (
                oldOptions.SkipSmallImages <> newOptions.SkipSmallImages OrElse
                oldOptions.MinImageDimensionPx <> newOptions.MinImageDimensionPx OrElse
                oldOptions.ExcludeDuplicateImages <> newOptions.ExcludeDuplicateImages
            )
            
            ' Assigned before the rebuild and the meta-label refresh, because both read _options
            ' and must see the new values.
            _options = newOptions
            
            If _currentBundle IsNot Nothing Then
                If needsRebuild Then
                    ' オプションに基づいて出力テキストを再生成
                    _textCleanup.RebuildBundleOutputs(_currentBundle, _options)
                    ' Re-reads the rebuilt text for the document currently picked in the selector,
                    ' so the preview matches the new cleanup settings.
                    RefreshPreviewOutputs()
                End If
                
                ' Runs whatever changed, because the export size and extension shown in the meta
                ' labels depend on the resize and format options.
                Dim item = GetFocusedImageItem()
                If item IsNot Nothing Then UpdateImageMetaLabels(item)
                
                ' Picks one of four status messages. For example, toggling only SkipSmallImages
                ' takes the second branch, which says the filter applies from the next extraction
                ' run.
                If imageFilterChanged AndAlso needsRebuild Then
                    SetFooterStatus("文章整形の変更をプレビューへ反映しました（画像フィルタ変更は次回の「抽出を実行」から適用）。")
                ElseIf imageFilterChanged Then
                    SetFooterStatus("詳細設定を反映しました（画像フィルタの変更は次回の「抽出を実行」から適用されます）。")
                ElseIf needsRebuild Then
                    SetFooterStatus("文章整形オプションの変更をプレビューへ即時反映しました。")
                Else
                    SetFooterStatus("詳細設定を反映しました。")
                End If
            Else
                SetFooterStatus("詳細設定を反映しました。")
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Shows the log text and warning count cached by UpdateExtractionLogData; after
    ''' ClearExtractedResult these are an empty string and zero.
    ''' </summary>
    Private Sub bbiShowExtractionLog_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiShowExtractionLog.ItemClick
        Using dlg As New ExtractionLogDialog(_latestLogText, _latestWarningCount)
            dlg.ShowDialog(Me)
        End Using
    End Sub


    Private Sub bbiCancel_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCancel.ItemClick
        ExecuteCancel()
    End Sub

    ''' <summary>
    ''' Acts only when a token source exists and has not already been cancelled. The button is
    ''' disabled first, so further clicks cannot send the request again.
    ''' </summary>
    Private Sub ExecuteCancel()
        If _cts IsNot Nothing AndAlso Not _cts.IsCancellationRequested Then
            bbiCancel.Enabled = False
            SetFooterStatus("キャンセル要求を送信中...")
            _cts.Cancel()
        End If
    End Sub

    ''' <summary>
    ''' Progress callback. It is ignored for a null report or once the form is disposed, and the
    ''' percent is clamped to 0–100, so 130 shows as 100 and -5 as 0.
    ''' </summary>
    Private Sub OnProgressReported(info As ExtractionProgressInfo)
        If info Is Nothing OrElse IsDisposed Then Return
        ShowStatusProgress(Math.Max(0, Math.Min(100, info.Percent)))
        SetFooterStatus(info.StatusMessage)
    End Sub

    Private Sub ShowStatusProgress(percent As Integer)
        beiProgress.Visibility = BarItemVisibility.Always
        beiProgress.EditValue = percent
    End Sub

    ''' <summary>
    ''' Resets the bar to zero and hides it; ShowStatusProgress makes it visible again.
    ''' </summary>
    Private Sub HideStatusProgress()
        beiProgress.EditValue = 0
        beiProgress.Visibility = BarItemVisibility.Never
    End Sub

    ''' <summary>
    ''' The form owns _currentBundle and disposes it here. The picture box and the image grid are
    ''' detached first, so nothing on screen still points at the outgoing bundle's data. Passing
    ''' Nothing simply clears the current result.
    ''' </summary>
    Private Sub ReplaceCurrentBundle(newBundle As ExtractedBundle)
        ReleasePreviewImage()
        gridImages.DataSource = Nothing

        If _currentBundle IsNot Nothing Then
            _currentBundle.Dispose()
            _currentBundle = Nothing
        End If

        _currentBundle = newBundle
    End Sub

    ''' <summary>
    ''' 抽出結果をクリアして空の状態に戻します。
    ''' </summary>
    Private Sub ClearExtractedResult()
        ' Disposes any current bundle. An empty binding list is then bound, so later Count checks
        ' on _imageBindingList still have a list to read.
        ReplaceCurrentBundle(Nothing)

        _imageBindingList = New BindingList(Of ExtractedImageItem)()
        gridImages.DataSource = _imageBindingList

        txtPlainText.Text = String.Empty
        txtCleanHtml.Text = String.Empty

        ' ログ関連のクリア
        _latestLogText = String.Empty
        _latestWarningCount = 0
        bbiShowExtractionLog.Caption = "抽出ログを表示..."

        RenderHtmlPreview(String.Empty)

        bsiImageCount.Caption = "0枚"
        bsiImageCount.Hint = "抽出画像: 0枚（極小除外: 0枚 / 重複除外: 0枚）"
        lblSummaryStats.Text = "ファイル: 0 / 出力画像: 0枚 / 文字数: 0"

        lblImageMetaTitle.Text = "画像が選択されていません"
        lblImageMetaDetail.Text = "左ペインの抽出画像一覧から画像をクリックするとサイズや書き出し予定を表示します。"

        ' The flag makes cboTargetDocument_SelectedIndexChanged ignore the index change below, and
        ' the Finally block resets it even if rebuilding the items throws.
        _isUpdatingUi = True
        Try
            cboTargetDocument.Properties.Items.Clear()
            ' Index 0 is always the combined entry, so document n in the bundle sits at combo
            ' index n+1.
            cboTargetDocument.Properties.Items.Add("（全ファイル統合）")
            cboTargetDocument.SelectedIndex = 0
        Finally
            _isUpdatingUi = False
        End Try
    End Sub

    ''' <summary>
    ''' Matches queue items to results by path, ignoring case. If two documents share a path, the
    ''' later one wins, and queue items with no matching document keep their current status.
    ''' </summary>
    Private Sub UpdateQueueStatusesFromBundle(bundle As ExtractedBundle)
        ' SourceFilePath をキーにドキュメント結果を索引化
        Dim docMap As New Dictionary(Of String, ExtractedDocumentResult)(StringComparer.OrdinalIgnoreCase)
        For Each doc In bundle.Documents
            docMap(doc.SourceFilePath) = doc
        Next

        For Each item As SourceQueueItem In _sourceQueue
            Dim doc As ExtractedDocumentResult = Nothing
            If docMap.TryGetValue(item.FilePath, doc) Then
                If doc.HasError Then
                    item.StatusText = "エラー"
                    item.ExtractedImageCount = 0
                    item.ExtractedCharCount = 0
                Else
                    ' 抽出された画像数を表示
                    item.StatusText = $"完了（画像{doc.Images.Count}）"
                    item.ExtractedImageCount = doc.Images.Count
                    item.ExtractedCharCount = doc.ExtractedCharCount
                End If
            End If
        Next

        ' The item properties were set directly, so the source grid is told to re-read its rows.
        gvSourceFiles.RefreshData()
    End Sub

    ''' <summary>
    ''' Items are added in bundle.Documents order, which is what lets RefreshPreviewOutputs turn a
    ''' combo index back into a document. Failed documents get an error tag, and the rest get their
    ''' image count.
    ''' </summary>
    Private Sub PopulateTargetDocumentSelector(bundle As ExtractedBundle)
        _isUpdatingUi = True
        Try
            cboTargetDocument.Properties.Items.Clear()
            cboTargetDocument.Properties.Items.Add("（全ファイル統合）")

            For Each doc In bundle.Documents
                Dim statusLabel As String = If(doc.HasError, " [エラー]", $"（画像{doc.Images.Count}枚）")
                cboTargetDocument.Properties.Items.Add(doc.SourceFileName & statusLabel)
            Next

            cboTargetDocument.SelectedIndex = 0
        Finally
            _isUpdatingUi = False
        End Try
    End Sub

    ''' <summary>
    ''' Binds a new list built from bundle.Images. The tooltip shows how many images were left out
    ''' as too small or as duplicates. The first image is focused and previewed, or the preview is
    ''' cleared when there are none.
    ''' </summary>
    Private Sub BindExtractedImages(bundle As ExtractedBundle)
        _imageBindingList = New BindingList(Of ExtractedImageItem)(bundle.Images)
        gridImages.DataSource = _imageBindingList
        gvImages.RefreshData()

        bsiImageCount.Caption = $"{bundle.Images.Count}枚"
        bsiImageCount.Hint = $"抽出画像: {bundle.Images.Count}枚（極小除外: {bundle.SkippedSmallImageCount}枚 / 重複除外: {bundle.SkippedDuplicateImageCount}枚）"

        If _imageBindingList.Count > 0 Then
            gvImages.FocusedRowHandle = 0
            ShowImagePreview(_imageBindingList(0))
        Else
            ShowImagePreview(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Skipped while the selector is being rebuilt or when no bundle is loaded.
    ''' </summary>
    Private Sub cboTargetDocument_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboTargetDocument.SelectedIndexChanged
        If _isUpdatingUi Then Return
        If _currentBundle Is Nothing Then Return
        RefreshPreviewOutputs()
    End Sub

    ''' <summary>
    ''' Index 0 (or an index out of range) shows the combined output; any other index shows
    ''' Documents(index - 1), so selecting index 2 shows the second document. A failed document
    ''' shows its error message in the text box, plus a pointer to the log when ErrorDetail is
    ''' present, and empty HTML.
    ''' </summary>
    Private Sub RefreshPreviewOutputs()
        If _currentBundle Is Nothing Then
            txtPlainText.Text = String.Empty
            txtCleanHtml.Text = String.Empty
            RenderHtmlPreview(String.Empty)
            Return
        End If


        Dim selectedIndex = cboTargetDocument.SelectedIndex
        Dim newPlainText As String
        Dim newCleanHtml As String

        If selectedIndex <= 0 OrElse selectedIndex > _currentBundle.Documents.Count Then
            newPlainText = _currentBundle.CombinedPlainText
            newCleanHtml = _currentBundle.CombinedCleanHtml
        Else
            Dim selectedDoc = _currentBundle.Documents(selectedIndex - 1)
            If selectedDoc.HasError Then
                newPlainText = "【抽出エラー】" & Environment.NewLine & selectedDoc.ErrorMessage
                If Not String.IsNullOrWhiteSpace(selectedDoc.ErrorDetail) Then
                    newPlainText &= Environment.NewLine & "詳しい原因は「表示」→「抽出ログを表示...」で確認できます。"
                End If
                newCleanHtml = String.Empty
            Else
                newPlainText = selectedDoc.CleanedPlainText
                newCleanHtml = selectedDoc.CleanHtml
            End If
        End If

        ' 2重改行防止のため、一度 \r\n および \n を \n に統一してから環境デフォルト値に変換する
        txtPlainText.Text = newPlainText.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine)
        ' Applies the same normalisation to the HTML. For example, "a\r\nb" first becomes "a\nb"
        ' and then "a" + NewLine + "b"; converting \n alone would have produced "a\r\r\nb".
        txtCleanHtml.Text = newCleanHtml.Replace(vbCrLf, vbLf).Replace(vbLf, Environment.NewLine)

        ' The styled preview is built from the HTML as it was before line-ending normalisation.
        ' The summary is updated after the text box is filled because it counts the characters in
        ' txtPlainText.
        RenderHtmlPreview(newCleanHtml)
        UpdateSummaryStatsLabel()
        UpdateControlStates()
    End Sub

    ''' <summary>
    ''' Any exception from building or assigning the styled HTML is swallowed, and the browser keeps
    ''' whatever it showed before.
    ''' </summary>
    Private Sub RenderHtmlPreview(cleanHtml As String)
        Try
            webHtmlPreview.DocumentText = TextCleanupService.BuildStyledPreviewHtml(cleanHtml)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the cached log text and caches the warning count. The error count is derived as total
    ''' minus successes, so 5 files with 3 successes reports 2 errors. The menu caption includes the
    ''' warning count only when there are warnings.
    ''' </summary>
    Private Sub UpdateExtractionLogData(bundle As ExtractedBundle)
        Dim log As New StringBuilder()
        log.AppendLine("=== 抽出サマリー ===")
        log.AppendLine($"対象ファイル数: {bundle.TotalDocumentCount}（成功: {bundle.SuccessDocumentCount} / エラー: {bundle.TotalDocumentCount - bundle.SuccessDocumentCount}）")
        log.AppendLine($"有効抽出画像: {bundle.Images.Count} 枚")
        log.AppendLine($"極小サイズ除外: {bundle.SkippedSmallImageCount} 枚 / 重複画像除外: {bundle.SkippedDuplicateImageCount} 枚 / 非対応形式除外: {bundle.SkippedUnsupportedImageCount} 枚")
        log.AppendLine($"整形後総文字数: {bundle.TotalCharCount:N0} 文字")

        _latestWarningCount = bundle.Warnings.Count

        If bundle.Warnings.Count > 0 Then
            log.AppendLine()
            log.AppendLine("=== 警告・スキップ・エラー詳細 ===")
            For Each w In bundle.Warnings
                log.AppendLine("・" & w)
            Next
            bbiShowExtractionLog.Caption = $"抽出ログを表示... ({bundle.Warnings.Count}件の警告)"
        Else
            log.AppendLine()
            log.AppendLine("警告やエラーはありませんでした。")
            bbiShowExtractionLog.Caption = "抽出ログを表示..."
        End If

        _latestLogText = log.ToString()
    End Sub

    ''' <summary>
    ''' Counts the characters shown in the plain-text box with CR and LF removed, so line breaks do
    ''' not count: "ab" + NewLine + "c" gives 3. Images are shown as selected/total.
    ''' </summary>
    Private Sub UpdateSummaryStatsLabel()
        If _currentBundle Is Nothing Then
            lblSummaryStats.Text = "ファイル: 0 / 出力画像: 0枚 / 文字数: 0"
            Return
        End If

        Dim charCount = txtPlainText.Text.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty).Length
        lblSummaryStats.Text = $"ファイル: {_currentBundle.SuccessDocumentCount} / 出力画像: {_currentBundle.SelectedImageCount}/{_currentBundle.Images.Count}枚 / {charCount:N0}文字"
    End Sub

    ''' <summary>
    ''' Returns Nothing when no row is focused or the focused row is not an ExtractedImageItem.
    ''' </summary>
    Private Function GetFocusedImageItem() As ExtractedImageItem
        Return TryCast(gvImages.GetFocusedRow(), ExtractedImageItem)
    End Function

    Private Sub gvImages_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs) Handles gvImages.FocusedRowChanged
        Dim item = GetFocusedImageItem()
        ShowImagePreview(item)
        UpdateControlStates()
    End Sub

    Private Sub gvImages_DoubleClick(sender As Object, e As EventArgs) Handles gvImages.DoubleClick
        Dim item = GetFocusedImageItem()
        If item IsNot Nothing Then
            ShowImagePreview(item)
            tabPreview.SelectedTabPage = tpImagePreview
        End If
    End Sub

    ''' <summary>
    ''' PostEditor commits the check box's new value to the item first; otherwise the summary would
    ''' still count the selection as it was before the click.
    ''' </summary>
    Private Sub repCheckSelect_EditValueChanged(sender As Object, e As EventArgs) Handles repCheckSelect.EditValueChanged
        gvImages.PostEditor()
        UpdateSummaryStatsLabel()
    End Sub

    Private Sub bbiSelectAllImages_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSelectAllImages.ItemClick
        ExecuteSelectAllImages(True)
    End Sub

    Private Sub bbiUnselectAllImages_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiUnselectAllImages.ItemClick
        ExecuteSelectAllImages(False)
    End Sub

    ''' <summary>
    ''' Does nothing while busy or when the list is empty. The grid is refreshed because the items'
    ''' flags were changed directly.
    ''' </summary>
    Private Sub ExecuteSelectAllImages(isSelected As Boolean)
        If _isBusy Then Return
        If _imageBindingList.Count = 0 Then Return

        For Each item In _imageBindingList
            item.IsSelected = isSelected
        Next

        gvImages.RefreshData()
        UpdateSummaryStatsLabel()
    End Sub

    ''' <summary>
    ''' Frees the previous bitmap before creating a new one. If decoding the raw bytes throws, the
    ''' picture is left blank but the meta labels are still filled in.
    ''' </summary>
    Private Sub ShowImagePreview(item As ExtractedImageItem)
        ReleasePreviewImage()

        If item Is Nothing Then
            lblImageMetaTitle.Text = "画像が選択されていません"
            lblImageMetaDetail.Text = "左ペインの抽出画像一覧から画像をクリックするとサイズや書き出し予定を表示します。"
            Return
        End If

        Try
            _currentPreviewImage = _imageProcessor.CreatePreviewImage(item.RawBytes)
            picPreview.Image = _currentPreviewImage
        Catch
            picPreview.Image = Nothing
        End Try
        UpdateImageMetaLabels(item)
    End Sub

    ''' <summary>
    ''' The export size is scaled only when resizing is on, the limit is at least 64 px and the
    ''' image is wider than the limit. For example, 2000×1500 with a limit of 800 becomes 800×600.
    ''' Math.Max keeps the height at least 1: 5000×2 scales to 0.32, which CInt rounds to 0, so it
    ''' shows 1.
    ''' </summary>
    Private Sub UpdateImageMetaLabels(item As ExtractedImageItem)
        Dim opts = _options
        lblImageMetaTitle.Text = $"No.{item.SequenceLabel}  {item.OriginalFileName}  （{item.SourceFileName} / {item.LocationLabel}）"

        Dim exportW = item.Width
        Dim exportH = item.Height
        If opts.ResizeOnExport AndAlso opts.MaxExportWidthPx >= 64 AndAlso item.Width > opts.MaxExportWidthPx Then
            exportW = opts.MaxExportWidthPx
            exportH = Math.Max(1, CInt(item.Height * (CDbl(exportW) / CDbl(item.Width))))
        End If

        Dim destExt = _imageProcessor.GetExportExtension(item, opts).ToUpperInvariant()
        Dim detailText = $"元サイズ: {item.Width}×{item.Height} ({item.FormatDisplay}, {item.FileSizeDisplay})  →  書き出し予定: {exportW}×{exportH} ({destExt})"
        If Not String.IsNullOrWhiteSpace(item.Notes) Then
            detailText &= $"  [{item.Notes}]"
        End If

        lblImageMetaDetail.Text = detailText
    End Sub

    ''' <summary>
    ''' Detaches the picture box before disposing the bitmap and ignores errors from Dispose. The
    ''' field is then cleared, so a second call does nothing.
    ''' </summary>
    Private Sub ReleasePreviewImage()
        picPreview.Image = Nothing
        If _currentPreviewImage IsNot Nothing Then
            Try
                _currentPreviewImage.Dispose()
            Catch
            End Try
            _currentPreviewImage = Nothing
        End If
    End Sub

    Private Sub bbiSaveSelectedImage_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSaveSelectedImage.ItemClick
        ExecuteSaveSelectedImage()
    End Sub

    ''' <summary>
    ''' Ignored while busy or with no focused image. The default file name is
    ''' img_{sequence}.{extension}, and the file filter is built from the export extension. Export
    ''' errors are shown in a message box, and a success reports the exported dimensions.
    ''' </summary>
    Private Sub ExecuteSaveSelectedImage()
        If _isBusy Then Return
        Dim item = GetFocusedImageItem()
        If item Is Nothing Then Return

        Dim opts = _options.Clone()
        Dim destExt = _imageProcessor.GetExportExtension(item, opts)

        Using dlg As New SaveFileDialog()
            dlg.Title = "選択画像を保存"
            dlg.FileName = $"img_{item.SequenceLabel}.{destExt}"
            dlg.Filter = $"{destExt.ToUpperInvariant()}画像 (*.{destExt})|*.{destExt}|すべてのファイル (*.*)|*.*"

            If dlg.ShowDialog(Me) = DialogResult.OK Then
                Try
                    Dim exportData = _exportService.ExportSingleImage(item, dlg.FileName, opts)
                    SetFooterStatus($"画像を保存しました: {IO.Path.GetFileName(dlg.FileName)} ({exportData.Width}×{exportData.Height})")
                Catch ex As Exception
                    XtraMessageBox.Show(Me, "画像の保存に失敗しました。" & Environment.NewLine & ex.Message, "保存エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Using
    End Sub

    Private Sub bbiCopyText_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCopyText.ItemClick
        ExecuteCopyPlainText()
    End Sub

    ''' <summary>
    ''' Does nothing when the box is empty. The count in the status message is the raw length, so it
    ''' includes line-break characters, unlike the summary label.
    ''' </summary>
    Private Sub ExecuteCopyPlainText()
        If String.IsNullOrEmpty(txtPlainText.Text) Then Return
        CopyTextToClipboard(txtPlainText.Text, $"整形済みテキストをクリップボードへコピーしました（{txtPlainText.Text.Length:N0}文字）。")
    End Sub

    Private Sub bbiCopyHtml_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCopyHtml.ItemClick
        ExecuteCopyCleanHtml()
    End Sub

    Private Sub ExecuteCopyCleanHtml()
        If String.IsNullOrEmpty(txtCleanHtml.Text) Then Return
        CopyTextToClipboard(txtCleanHtml.Text, $"クリーンHTMLをクリップボードへコピーしました（{txtCleanHtml.Text.Length:N0}文字）。")
    End Sub

    ''' <summary>
    ''' Reacts to right-clicks only and ignores the column headers and the column panel. Only a data
    ''' row becomes focused. A click on empty space still opens the menu, but with the row actions
    ''' disabled.
    ''' </summary>
    Private Sub gridSourceFiles_MouseUp(sender As Object, e As MouseEventArgs) Handles gridSourceFiles.MouseUp
        If e.Button <> MouseButtons.Right Then Return

        Dim hitInfo = gvSourceFiles.CalcHitInfo(e.Location)
        If hitInfo.InColumn OrElse hitInfo.InColumnPanel Then Return

        Dim targetsRow As Boolean = (hitInfo.InRow OrElse hitInfo.InRowCell) AndAlso gvSourceFiles.IsDataRow(hitInfo.RowHandle)
        If targetsRow Then
            gvSourceFiles.FocusedRowHandle = hitInfo.RowHandle
        End If

        UpdateSourcePopupStates(targetsRow)
        popupSourceFiles.ShowPopup(gridSourceFiles.PointToScreen(e.Location))
    End Sub

    ''' <summary>
    ''' Applies the general control states first and then overrides the menu items. Opening the file
    ''' or its folder needs the file to exist on disk, copying the path needs only a non-empty path,
    ''' and removing needs the form to be idle.
    ''' </summary>
    Private Sub UpdateSourcePopupStates(targetsRow As Boolean)
        UpdateControlStates()
        Dim item = If(targetsRow, GetFocusedSourceItem(), Nothing)
        Dim hasFile = item IsNot Nothing AndAlso File.Exists(item.FilePath)

        bbiSrcOpenFile.Enabled = hasFile
        bbiSrcOpenFolder.Enabled = hasFile
        bbiSrcCopyPath.Enabled = item IsNot Nothing AndAlso Not String.IsNullOrEmpty(item.FilePath)
        bbiRemoveFile.Enabled = Not _isBusy AndAlso (item IsNot Nothing)
    End Sub

    Private Sub bbiSrcOpenFile_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSrcOpenFile.ItemClick
        Dim item = GetFocusedSourceItem()
        If item Is Nothing OrElse Not File.Exists(item.FilePath) Then Return
        Try
            StartShellProcess(New ProcessStartInfo(item.FilePath) With {.UseShellExecute = True})
        Catch ex As Exception
            XtraMessageBox.Show(Me, "ファイルを開けませんでした。" & Environment.NewLine & ex.Message, "ファイル起動エラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub bbiSrcOpenFolder_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSrcOpenFolder.ItemClick
        Dim item = GetFocusedSourceItem()
        If item Is Nothing OrElse String.IsNullOrEmpty(item.FilePath) Then Return
        RevealFileInExplorer(item.FilePath)
    End Sub

    Private Sub bbiSrcCopyPath_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiSrcCopyPath.ItemClick
        Dim item = GetFocusedSourceItem()
        If item Is Nothing OrElse String.IsNullOrEmpty(item.FilePath) Then Return
        CopyTextToClipboard(item.FilePath, "ファイルパスをコピーしました: " & item.FileName)
    End Sub

    ''' <summary>
    ''' Uses the same hit-test rules as the source grid: headers are ignored and only data rows are
    ''' focused.
    ''' </summary>
    Private Sub gridImages_MouseUp(sender As Object, e As MouseEventArgs) Handles gridImages.MouseUp
        If e.Button <> MouseButtons.Right Then Return

        Dim hitInfo = gvImages.CalcHitInfo(e.Location)
        If hitInfo.InColumn OrElse hitInfo.InColumnPanel Then Return

        Dim targetsRow As Boolean = (hitInfo.InRow OrElse hitInfo.InRowCell) AndAlso gvImages.IsDataRow(hitInfo.RowHandle)
        If targetsRow Then
            gvImages.FocusedRowHandle = hitInfo.RowHandle
        End If

        UpdateImagePopupStates(targetsRow)
        popupImages.ShowPopup(gridImages.PointToScreen(e.Location))
    End Sub

    ''' <summary>
    ''' A right-click on the preview always targets the currently focused image, wherever the click
    ''' lands.
    ''' </summary>
    Private Sub picPreview_MouseUp(sender As Object, e As MouseEventArgs) Handles picPreview.MouseUp
        If e.Button <> MouseButtons.Right Then Return

        UpdateImagePopupStates(True)
        popupImagePreview.ShowPopup(picPreview.PointToScreen(e.Location))
    End Sub

    ''' <summary>
    ''' Save and toggle are off while busy, invert needs at least one image, and opening the folder
    ''' needs the source file to exist. AndAlso stops item from being read when it is Nothing.
    ''' </summary>
    Private Sub UpdateImagePopupStates(targetsRow As Boolean)
        UpdateControlStates()
        Dim item = If(targetsRow, GetFocusedImageItem(), Nothing)
        Dim hasItem = item IsNot Nothing
        Dim hasImages = _imageBindingList.Count > 0

        bbiImgShowPreview.Enabled = hasItem
        bbiSaveSelectedImage.Enabled = If(_isBusy, False, hasItem)
        bbiImgCopyToClipboard.Enabled = hasItem
        bbiImgOpenSourceFolder.Enabled = hasItem AndAlso File.Exists(item.SourceFilePath)
        bbiImgCopyInfo.Enabled = hasItem
        bbiImgToggleSelect.Enabled = If(_isBusy, False, hasItem)
        bbiImgInvertSelection.Enabled = If(_isBusy, False, hasImages)
    End Sub

    Private Sub bbiImgShowPreview_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgShowPreview.ItemClick
        Dim item = GetFocusedImageItem()
        If item IsNot Nothing Then
            ShowImagePreview(item)
            tabPreview.SelectedTabPage = tpImagePreview
        End If
    End Sub

    ''' <summary>
    ''' A temporary image is decoded for the clipboard and disposed by Using. If decoding returns
    ''' Nothing, nothing is copied and no message is shown.
    ''' </summary>
    Private Sub bbiImgCopyToClipboard_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgCopyToClipboard.ItemClick
        Dim item = GetFocusedImageItem()
        If item Is Nothing Then Return

        Try
            Using img = _imageProcessor.CreatePreviewImage(item.RawBytes)
                If img IsNot Nothing Then
                    Clipboard.SetImage(img)
                    SetFooterStatus($"画像 No.{item.SequenceLabel}（{item.Width}×{item.Height}）をクリップボードへコピーしました。")
                End If
            End Using
        Catch ex As Exception
            XtraMessageBox.Show(Me, "画像のコピーに失敗しました。" & Environment.NewLine & ex.Message, "コピーエラー", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub bbiImgOpenSourceFolder_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgOpenSourceFolder.ItemClick
        Dim item = GetFocusedImageItem()
        If item Is Nothing OrElse String.IsNullOrEmpty(item.SourceFilePath) Then Return
        RevealFileInExplorer(item.SourceFilePath)
    End Sub

    ''' <summary>
    ''' Copies one pipe-separated line with the image's number, name, source, location, resolution,
    ''' format and size.
    ''' </summary>
    Private Sub bbiImgCopyInfo_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgCopyInfo.ItemClick
        Dim item = GetFocusedImageItem()
        If item Is Nothing Then Return

        Dim infoText = $"No.{item.SequenceLabel} | {item.OriginalFileName} | 抽出元: {item.SourceFileName} ({item.LocationLabel}) | 解像度: {item.Width}×{item.Height} | 形式: {item.FormatDisplay} | 容量: {item.FileSizeDisplay}"
        CopyTextToClipboard(infoText, $"画像 No.{item.SequenceLabel} の詳細情報をコピーしました。")
    End Sub

    ''' <summary>
    ''' Flips the focused image's output flag, then refreshes the grid and the selected-image count;
    ''' ignored while busy.
    ''' </summary>
    Private Sub bbiImgToggleSelect_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgToggleSelect.ItemClick
        If _isBusy Then Return
        Dim item = GetFocusedImageItem()
        If item IsNot Nothing Then
            item.IsSelected = Not item.IsSelected
            gvImages.RefreshData()
            UpdateSummaryStatsLabel()
        End If
    End Sub

    ''' <summary>
    ''' Inverts every image's flag, so 3 selected out of 5 becomes 2 out of 5.
    ''' </summary>
    Private Sub bbiImgInvertSelection_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiImgInvertSelection.ItemClick
        If _isBusy Then Return
        If _imageBindingList.Count = 0 Then Return

        For Each item In _imageBindingList
            item.IsSelected = Not item.IsSelected
        Next

        gvImages.RefreshData()
        UpdateSummaryStatsLabel()
        SetFooterStatus("抽出画像の出力選択状態を反転しました。")
    End Sub

    ''' <summary>
    ''' Enabled states are worked out just before the menu opens: copying a selection needs selected
    ''' text, and select-all needs any text.
    ''' </summary>
    Private Sub popupPlainText_BeforePopup(sender As Object, e As CancelEventArgs) Handles popupPlainText.BeforePopup
        UpdateControlStates()
        bbiCopySelectedPlainText.Enabled = txtPlainText.SelectionLength > 0
        bbiSelectAllPlainText.Enabled = Not String.IsNullOrEmpty(txtPlainText.Text)
    End Sub

    ''' <summary>
    ''' Checked again at click time; with no selection, nothing is copied.
    ''' </summary>
    Private Sub bbiCopySelectedPlainText_ItemClick(sender As Object, e As ItemClickEventArgs) Handles bbiCopySelectedPlainText.ItemClick
        If txtPlainText.SelectionLength > 0 Then
            CopyTextToClipboard(txtPlainText.SelectedText, "選択したテキストをクリップボードへコピーしました。")
        End If
    End Sub
End Class
