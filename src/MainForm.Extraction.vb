' Runs a batch extraction over every queued source file and refreshes the grid, previews, log and
' footer from the resulting bundle. _isBusy and _cts are shared with the rest of the form: they
' are set before the background call and reset in Finally. Control states are refreshed on both
' sides of the run. Per-file statuses move from "処理中..." to whatever the outcome sets.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Base
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

Partial Public Class MainForm
    Inherits DevExpress.XtraEditors.XtraForm

#Region "抽出処理"

    ''' <summary>抽出を開始する</summary>
    Private Async Sub bbiExtract_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExtract.ItemClick
        Await ExecuteExtractAsync()
    End Sub

    ''' <summary>抽出コアループ</summary>
    Private Async Function ExecuteExtractAsync() As Task
        ' A run already in progress or an empty queue makes the click do nothing.
        If _isBusy OrElse _sourceQueue.Count = 0 Then Return

        _isBusy = True
        _cts = New CancellationTokenSource()
        UpdateControlStates()
        ShowStatusProgress(0)
        SetFooterStatus("抽出処理を実行中です...")

        ' 全件「処理中」に更新
        For Each item In _sourceQueue
            item.StatusText = "処理中..."
        Next
        gvSourceFiles.RefreshData()

        ' The batch gets a path list and a clone of _options, not the live queue and options
        ' object.
        Dim paths = _sourceQueue.Select(Function(q) q.FilePath).ToList()
        Dim optionsCopy = _options.Clone()
        ' Progress(Of T) captures the current synchronization context when it is built, so
        ' OnProgressReported is posted back to the UI thread.
        Dim progress As New Progress(Of ExtractionProgressInfo)(AddressOf OnProgressReported)

        Try
            Dim bundle = Await _coordinator.ExtractBatchAsync(paths, optionsCopy, progress, _cts.Token)
            ' The new bundle is stored first; the later steps bind the UI from it.
            ReplaceCurrentBundle(bundle)
            UpdateQueueStatusesFromBundle(bundle)
            PopulateTargetDocumentSelector(bundle)
            BindExtractedImages(bundle)
            RefreshPreviewOutputs()
            UpdateExtractionLogData(bundle)

            Dim summary = $"抽出完了：{bundle.SuccessDocumentCount}/{bundle.TotalDocumentCount} ファイル成功・有効画像 {bundle.Images.Count}枚（小除外 {bundle.SkippedSmallImageCount} / 重複除外 {bundle.SkippedDuplicateImageCount}）・{bundle.TotalCharCount:N0}文字"
            If bundle.Warnings.Count > 0 Then summary = $"警告 {bundle.Warnings.Count}件（表示→抽出ログ）・" & summary
            SetFooterStatus(summary)
        Catch ex As OperationCanceledException
            For Each item In _sourceQueue
                ' Only items still marked in progress are changed, so statuses already set earlier
                ' in the run stay as they are.
                If item.StatusText = "処理中..." Then item.StatusText = "キャンセル"
            Next
            gvSourceFiles.RefreshData()
            SetFooterStatus("抽出処理をキャンセルしました。")
        Catch ex As Exception
            For Each item In _sourceQueue
                If item.StatusText = "処理中..." Then item.StatusText = "エラー"
            Next
            gvSourceFiles.RefreshData()
            SetFooterStatus("エラー: " & ex.Message)
            XtraMessageBox.Show(Me, "抽出処理中に予期しないエラーが発生しました。" & Environment.NewLine & ex.Message, "抽出エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' This cleanup also runs on cancel or error, so the next click starts a fresh run with
            ' a new token.
            If _cts IsNot Nothing Then
                _cts.Dispose()
                _cts = Nothing
            End If
            _isBusy = False
            HideStatusProgress()
            UpdateControlStates()
        End Try
    End Function
#End Region

#Region "HPエクスポート"

    ''' <summary>HP用アセットを出力する</summary>
    Private Async Sub bbiExportHpAssets_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles bbiExportHpAssets.ItemClick
        Await ExecuteExportHpAssetsAsync()
    End Sub

#End Region

End Class
