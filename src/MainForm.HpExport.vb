' Exports the loaded bundle as a folder of web assets. It asks the user for a destination folder
' and, if earlier output files are already there, asks to write into a new unique subfolder
' instead. It then runs the export service asynchronously with progress reporting and
' cancellation. The form's busy flag and cancellation token source are set before the await and
' are always cleared in Finally, so the controls return to their idle state whether the export
' succeeds, is cancelled or fails.
Imports System.Text
Imports DevExpress.XtraEditors
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

Partial Public Class MainForm
    Inherits XtraForm

    Private Async Function ExecuteExportHpAssetsAsync() As Task
        ' Does nothing while another operation is running or when no bundle is loaded.
        If _isBusy OrElse _currentBundle Is Nothing Then
            Return
        End If

        ' Commits any cell edit still open in the images grid, so the edited value is saved before
        ' the export reads the data.
        gvImages.PostEditor()

        Dim selectedBaseDirectory As String = String.Empty

        Using folderDialog As New FolderBrowserDialog()
            folderDialog.Description = "HP素材フォルダ（images\ + text.txt + content.html）の書き出し先を選択してください"
            folderDialog.ShowNewFolderButton = True

            ' The dialog opens at the last chosen base folder if it still exists, otherwise at the
            ' first queued file's folder, otherwise at the dialog's default.
            If Not String.IsNullOrWhiteSpace(_lastExportBaseDirectory) AndAlso IO.Directory.Exists(_lastExportBaseDirectory) Then
                folderDialog.SelectedPath = _lastExportBaseDirectory
            ElseIf _sourceQueue.Count > 0 Then
                Dim firstFileDirectory As String = IO.Path.GetDirectoryName(_sourceQueue(0).FilePath)
                If IO.Directory.Exists(firstFileDirectory) Then
                    folderDialog.SelectedPath = firstFileDirectory
                End If
            End If

            If folderDialog.ShowDialog(Me) <> DialogResult.OK Then
                Return
            End If
            selectedBaseDirectory = folderDialog.SelectedPath
        End Using

        Dim exportDirectory As String = selectedBaseDirectory

        ' Existing output files of the same names send the export into a new unique subfolder
        ' after confirmation, so older files are left untouched. Cancelling here returns before
        ' any busy state is set.
        If HpAssetExportService.HasExistingExportOutputs(selectedBaseDirectory) Then
            Dim uniqueSubfolder As String = HpAssetExportService.CreateUniqueSubfolderPath(selectedBaseDirectory)
            Dim confirmationMessage As String = "選択したフォルダには、書き出すものと同じ名前のファイル（images フォルダ内の画像・text.txt・content.html）が既にあります。" &
                Environment.NewLine & "そのまま書き出すと上書きされたり、以前の画像と今回の画像が混ざったりするため、" &
                Environment.NewLine & "選択したフォルダの中に次の新しいフォルダを作成して書き出します。" &
                Environment.NewLine & Environment.NewLine & "・" & IO.Path.GetFileName(uniqueSubfolder) & Environment.NewLine & Environment.NewLine & "このまま書き出しますか？（以前のファイルは変更しません）"

            If XtraMessageBox.Show(Me, confirmationMessage, "書き出し先の確認", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) <> DialogResult.OK Then
                SetFooterStatus("HP素材フォルダの書き出しを中止しました。")
                Return
            End If

            exportDirectory = uniqueSubfolder
        End If

        ' The base folder seeds the next dialog, and it is kept apart from the folder actually
        ' written to.
        _lastExportBaseDirectory = selectedBaseDirectory
        _lastExportDirectory = exportDirectory

        ' The busy flag and token source are set before UpdateControlStates, so the controls show
        ' the running state.
        _isBusy = True
        _cts = New Threading.CancellationTokenSource()
        UpdateControlStates()
        ShowStatusProgress(0)
        SetFooterStatus("HP素材フォルダを書き出し中...")

        ' The export gets a clone of the options rather than the form's shared instance.
        Dim exportOptions As ExtractOptions = _options.Clone()
        ' A Progress created on the UI thread posts OnProgressReported back to that thread.
        Dim progressReporter As New Progress(Of ExtractionProgressInfo)(AddressOf OnProgressReported)

        Try
            Dim summary As ExportSummary = Await _exportService.ExportBundleAsync(_currentBundle, exportDirectory, exportOptions, progressReporter, _cts.Token)

            Dim resultText As New StringBuilder()
            resultText.AppendLine("HP素材フォルダの書き出しが完了しました。")
            resultText.AppendLine()
            resultText.AppendLine("出力先: " & summary.OutputDirectory)
            resultText.AppendLine($"・images\ : {summary.ExportedImageCount} 枚（リサイズ: {summary.ResizedImageCount} 枚 / 形式変換: {summary.ConvertedFormatCount} 枚）")
            resultText.AppendLine("・text.txt : 整形済みテキスト")
            resultText.AppendLine("・content.html : クリーンHTML")

            ' Only the number of warnings is shown, not their text.
            If summary.Warnings.Count > 0 Then
                resultText.AppendLine()
                resultText.AppendLine($"※ {summary.Warnings.Count} 件のスキップ警告がありました。")
            End If
            resultText.AppendLine()
            resultText.Append("出力先フォルダを開きますか？")

            SetFooterStatus($"書き出し完了: {summary.OutputDirectory}（画像 {summary.ExportedImageCount}枚）")

            Dim openFolderResult As DialogResult = XtraMessageBox.Show(Me, resultText.ToString(), "書き出し完了", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
            If openFolderResult = DialogResult.Yes Then
                OpenDirectoryInExplorer(summary.OutputDirectory)
            End If
        Catch canceled As OperationCanceledException
            ' Cancellation only updates the footer, while any other exception is shown in an error
            ' dialog.
            SetFooterStatus("HP素材フォルダの書き出しをキャンセルしました。")
        Catch ex As Exception
            XtraMessageBox.Show(Me, "書き出し中にエラーが発生しました。" & Environment.NewLine & ex.Message, "書き出しエラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Disposing and clearing the token source means every run starts with a fresh one.
            If _cts IsNot Nothing Then
                _cts.Dispose()
                _cts = Nothing
            End If
            _isBusy = False
            HideStatusProgress()
            UpdateControlStates()
        End Try
    End Function
End Class
