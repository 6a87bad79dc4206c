' Writes an extracted bundle to disk as a website asset folder, with an images subfolder plus
' text.txt and content.html at its root. Shared helpers let a caller check whether a folder
' already holds such output and pick a fresh timestamped subfolder instead. ExportBundleAsync
' prepares each selected image through the image processor and writes it under a sequential name,
' then writes the combined text and HTML. ExportSingleImage does the same preparation for one
' image and writes it to a path the caller chooses.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports DocAssetExtractor.Models

Namespace Services
Public Class HpAssetExportService

    Public Const ImagesFolderName As String = "images"
    Public Const TextFileName As String = "text.txt"
    Public Const HtmlFileName As String = "content.html"

    Private ReadOnly _imageProcessor As ImageProcessorService

    Public Sub New(imageProcessor As ImageProcessorService)
        _imageProcessor = imageProcessor
    End Sub

    ''' <summary>
    ''' Returns True if text.txt or content.html exists or the images folder has any entry. A blank
    ''' path, or an IO, access or argument error, counts as no existing output.
    ''' </summary>
    Public Shared Function HasExistingExportOutputs(outputDirectory As String) As Boolean
        If String.IsNullOrWhiteSpace(outputDirectory) Then Return False

        Try
            Return File.Exists(Path.Combine(outputDirectory, TextFileName)) _
                OrElse File.Exists(Path.Combine(outputDirectory, HtmlFileName)) _
                OrElse (Directory.Exists(Path.Combine(outputDirectory, ImagesFolderName)) _
                        AndAlso Directory.EnumerateFileSystemEntries(
                            Path.Combine(outputDirectory, ImagesFolderName)).Any())
        Catch ex As IOException
            Return False
        Catch ex As UnauthorizedAccessException
            Return False
        Catch ex As ArgumentException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a local-time timestamp down to the second. If that name is taken by a folder or a file,
    ''' the suffixes _2, _3 and so on are tried until one is free. Nothing is created here, so the
    ''' returned path could still be taken before it is used.
    ''' </summary>
    Public Shared Function CreateUniqueSubfolderPath(baseDirectory As String) As String
        Dim stamp = DateTime.Now.ToString("yyyyMMdd_HHmmss")
        Dim candidate = Path.Combine(baseDirectory, $"HP素材_{stamp}")
        Dim index = 2
        While Directory.Exists(candidate) OrElse File.Exists(candidate)
            candidate = Path.Combine(baseDirectory, $"HP素材_{stamp}_{index}")
            index += 1
        End While
        Return candidate
    End Function

    Public Function ExportBundleAsync(bundle As ExtractedBundle,
                                       outputDirectory As String,
                                       options As ExtractOptions,
                                       progress As IProgress(Of ExtractionProgressInfo),
                                       ct As CancellationToken) As Task(Of ExportSummary)
        Return Task.Run(Function()
            If bundle Is Nothing Then Throw New ArgumentNullException(NameOf(bundle))
            If String.IsNullOrWhiteSpace(outputDirectory) Then Throw New ArgumentException("出力先フォルダを指定してください。", NameOf(outputDirectory))
            ' Unlike the batch coordinator, this uses the options as passed and does not clone
            ' them.
            Dim effectiveOptions = If(options, New ExtractOptions())

            Dim imagesDir = Path.Combine(outputDirectory, ImagesFolderName)
            ' CreateDirectory does nothing for folders that already exist, so files already in
            ' them are kept and files with the same names are overwritten.
            Directory.CreateDirectory(outputDirectory)
            Directory.CreateDirectory(imagesDir)

            Dim summary As New ExportSummary With {
                .OutputDirectory = outputDirectory,
                .ImagesDirectory = imagesDir,
                .TextFilePath = Path.Combine(outputDirectory, TextFileName),
                .HtmlFilePath = Path.Combine(outputDirectory, HtmlFileName)
            }

            Dim selectedImages = bundle.Images.Where(Function(img) img.IsSelected).ToList()
            ' The two extra steps stand for text.txt and content.html, which keeps image progress
            ' below 100.
            Dim totalSteps = selectedImages.Count + 2
            ' Uses four digits once there are 1000 or more selected images, and three otherwise.
            ' So 999 images end at img_999, and 1000 images run from img_0001 to img_1000.
            Dim padding = If(selectedImages.Count >= 1000, "0000", "000")
            Dim sequence = 0

            For i = 0 To selectedImages.Count - 1
                ct.ThrowIfCancellationRequested()

                Dim item = selectedImages(i)
                ' The sequence advances even when a write fails, so a skipped image leaves a gap
                ' in the file names.
                sequence += 1

                Try
                    Dim prepared = _imageProcessor.PrepareBytesForExport(item, effectiveOptions)
                    Dim fileName = $"img_{sequence.ToString(padding)}.{prepared.Extension}"
                    File.WriteAllBytes(Path.Combine(imagesDir, fileName), prepared.Bytes)

                    summary.ExportedImageCount += 1
                    If prepared.WasResized Then summary.ResizedImageCount += 1
                    If prepared.WasFormatConverted Then summary.ConvertedFormatCount += 1
                Catch ex As Exception
                    summary.SkippedImageCount += 1
                    summary.Warnings.Add($"画像 {item.SequenceLabel} ({item.OriginalFileName}) の書き出しに失敗しました: {ex.Message}")
                End Try

                ' For example, 3 selected images give totalSteps = 5, so the reports read 20, 40
                ' and 60. With 40 images the last one reports Round(40 / 42 * 100) = 95, where the
                ' cap starts to matter.
                progress?.Report(New ExtractionProgressInfo With {
                    .Percent = CInt(Math.Min(95, Math.Round(CDbl(i + 1) / totalSteps * 100))),
                    .CurrentFileIndex = i + 1, .TotalFileCount = selectedImages.Count,
                    .CurrentFileName = item.OriginalFileName,
                    .StatusMessage = $"画像を書き出し中... ({i + 1}/{selectedImages.Count})"
                })
            Next

            ct.ThrowIfCancellationRequested()
            ' Writes UTF-8 without a byte-order mark. A null combined text or HTML is written as
            ' an empty file.
            Dim utf8 As New UTF8Encoding(False)
            File.WriteAllText(summary.TextFilePath, If(bundle.CombinedPlainText, String.Empty), utf8)

            progress?.Report(New ExtractionProgressInfo With {.Percent = 98, .StatusMessage = "text.txt / content.html を書き出し中..."})
            ' Cancelling at this point leaves the images and text.txt already on disk.
            ct.ThrowIfCancellationRequested()
            File.WriteAllText(summary.HtmlFilePath, If(bundle.CombinedCleanHtml, String.Empty), utf8)

            progress?.Report(New ExtractionProgressInfo With {.Percent = 100, .StatusMessage = "HP素材フォルダの一括書き出しが完了しました。"})

            Return summary
        End Function, ct)
    End Function

    ''' <summary>
    ''' Runs synchronously and without a Try, so preparation or write errors reach the caller. It
    ''' returns the prepared data so the caller can read its resize and conversion flags.
    ''' </summary>
    Public Function ExportSingleImage(item As ExtractedImageItem,
                                       destinationPath As String,
                                       options As ExtractOptions) As ExportImageData
        Dim effectiveOptions = If(options, New ExtractOptions())
        Dim prepared = _imageProcessor.PrepareBytesForExport(item, effectiveOptions)
        File.WriteAllBytes(destinationPath, prepared.Bytes)
        Return prepared
    End Function

End Class
End Namespace
