' Runs a batch extraction of PDF, Word and PowerPoint files on a background task and gathers
' everything into one ExtractedBundle. Each path is routed by extension to the PDF or Office
' extractor, and both are built around the same image processor. Every extractor call receives one
' shared case-insensitive hash set and the three skip counters, so state from earlier files is
' visible to later ones. Results are merged in input order, and then the text cleanup service
' rebuilds the bundle's combined outputs before the bundle is returned.
Imports System.IO
Imports System.Threading
Imports DocAssetExtractor.Models

Namespace Services
''' <summary>
''' All batch state is local to each ExtractBatchAsync call, so the fields only hold the services
''' used by every run.
''' </summary>
Public Class DocumentBatchCoordinator

    Private ReadOnly _imageProcessor As ImageProcessorService
    Private ReadOnly _textCleanup As TextCleanupService
    Private ReadOnly _pdfService As PdfExtractService
    Private ReadOnly _officeService As OfficeExtractService

    Public Sub New(imageProcessor As ImageProcessorService, textCleanup As TextCleanupService)
        _imageProcessor = imageProcessor
        _textCleanup = textCleanup
        ' The two extractors are created here rather than passed in, and they share the caller's
        ' image processor instance.
        _pdfService = New PdfExtractService(imageProcessor)
        _officeService = New OfficeExtractService(imageProcessor)
    End Sub

    ''' <summary>
    ''' Progress runs from 0 to 90 across the files, then reports 94 during text cleanup and 100 at
    ''' the end. The token is passed to Task.Run and is also checked before each file and once after
    ''' the loop, so cancellation surfaces through the returned task as an
    ''' OperationCanceledException.
    ''' </summary>
    Public Function ExtractBatchAsync(filePaths As IReadOnlyList(Of String),
                                       options As ExtractOptions,
                                       progress As IProgress(Of ExtractionProgressInfo),
                                       ct As CancellationToken) As Task(Of ExtractedBundle)
        Return Task.Run(Function()
            ' A null options argument falls back to defaults, and either way the run works on a
            ' clone rather than the caller's object.
            Dim effectiveOptions = If(options, New ExtractOptions()).Clone()
            Dim bundle As New ExtractedBundle()

            ' Null or empty input returns an empty bundle at once, with no progress reports and no
            ' text cleanup.
            If filePaths Is Nothing OrElse filePaths.Count = 0 Then Return bundle

            ' Created once per batch and passed to every extractor, so it spans all files instead
            ' of being reset for each document.
            Dim globalHashSet As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim skippedSmall = 0
            Dim skippedDuplicate = 0
            Dim skippedUnsupported = 0
            Dim total = filePaths.Count

            Try
                For i = 0 To total - 1
                    ct.ThrowIfCancellationRequested()

                    Dim filePath As String = filePaths(i)
                    Dim fileName As String = Path.GetFileName(filePath)
                    ' The files share the first 90 percent. For example, with 4 files the second
                    ' file (i = 1) reports Floor(1 / 4 * 90) = 22.
                    Dim percent As Integer = CInt(Math.Floor((CDbl(i) / total) * 90))

                    progress?.Report(New ExtractionProgressInfo With {
                        .Percent = percent,
                        .CurrentFileIndex = i + 1,
                        .TotalFileCount = total,
                        .CurrentFileName = fileName,
                        .StatusMessage = $"解析中 ({i + 1}/{total}): {fileName}"
                    })

                    Dim result As ExtractedDocumentResult

                    ' Missing and unsupported files do not stop the batch. They become error
                    ' results that still go into Documents and produce a warning below.
                    If Not File.Exists(filePath) Then
                        result = New ExtractedDocumentResult With {
                            .SourceFilePath = filePath,
                            .SourceFileName = fileName,
                            .ErrorMessage = "ファイルが見つかりません。"
                        }
                    Else
                        ' The extension is lower-cased, so .PDF and .Pdf route the same way.
                        ' Extensions such as .doc and .ppt, and any others, fall to Case Else.
                        Select Case Path.GetExtension(filePath).ToLowerInvariant()
                            Case ".pdf"
                                result = _pdfService.ExtractDocument(filePath, effectiveOptions,
                                    globalHashSet, skippedSmall, skippedDuplicate, skippedUnsupported, ct)
                            Case ".docx"
                                result = _officeService.ExtractDocx(filePath, effectiveOptions,
                                    globalHashSet, skippedSmall, skippedDuplicate, skippedUnsupported, ct)
                            Case ".pptx"
                                result = _officeService.ExtractPptx(filePath, effectiveOptions,
                                    globalHashSet, skippedSmall, skippedDuplicate, skippedUnsupported, ct)
                            Case Else
                                result = New ExtractedDocumentResult With {
                                    .SourceFilePath = filePath,
                                    .SourceFileName = fileName,
                                    .ErrorMessage = "未対応のファイル形式です（.pdf / .docx / .pptx のみ対応）。"
                                }
                        End Select
                    End If

                    bundle.Documents.Add(result)

                    ' SequenceNo is assigned across the whole batch, 1-based, in file order. If
                    ' the first file yields 3 images, the second file's first image gets 4.
                    For Each img In result.Images
                        img.SequenceNo = bundle.Images.Count + 1
                        bundle.Images.Add(img)
                    Next

                    ' The file name is prefixed to the error, and ErrorDetail is appended in
                    ' parentheses only when it has visible text.
                    If result.HasError Then
                        If String.IsNullOrWhiteSpace(result.ErrorDetail) Then
                            bundle.Warnings.Add($"{fileName}: {result.ErrorMessage}")
                        Else
                            bundle.Warnings.Add($"{fileName}: {result.ErrorMessage}（詳細: {result.ErrorDetail}）")
                        End If
                    End If

                    ' Per-document warnings are copied as they are, without a file-name prefix.
                    For Each w In result.Warnings
                        bundle.Warnings.Add(w)
                    Next
                Next

                ct.ThrowIfCancellationRequested()

                ' The counters are read only after every extractor call, so they hold whatever
                ' values remain after the last file.
                bundle.SkippedSmallImageCount = skippedSmall
                bundle.SkippedDuplicateImageCount = skippedDuplicate
                bundle.SkippedUnsupportedImageCount = skippedUnsupported

                progress?.Report(New ExtractionProgressInfo With {
                    .Percent = 94, .CurrentFileIndex = total, .TotalFileCount = total,
                    .StatusMessage = "日本語文章クリーニングとクリーンHTMLを生成中..."
                })
                ' Runs after all documents are merged, so the combined outputs cover the full
                ' batch; the completion message below is built only after it.
                _textCleanup.RebuildBundleOutputs(bundle, effectiveOptions)

                progress?.Report(New ExtractionProgressInfo With {
                    .Percent = 100, .CurrentFileIndex = total, .TotalFileCount = total,
                    .StatusMessage = $"抽出完了：{bundle.SuccessDocumentCount}ファイル / 画像 {bundle.Images.Count}枚 / 約 {bundle.TotalCharCount:N0}文字"
                })

                Return bundle

            Catch
                ' Any failure, including cancellation, disposes the partly built bundle before
                ' rethrowing, so the caller never receives it.
                bundle.Dispose()
                Throw
            End Try
        End Function, ct)
    End Function

End Class
End Namespace
