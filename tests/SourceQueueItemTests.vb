Imports DocAssetExtractor.Models

Public Class SourceQueueItemTests

    <Theory>
    <InlineData("report.PDF", "PDF")>
    <InlineData("memo.Docx", "Word")>
    <InlineData("deck.pptx", "PowerPoint")>
    <InlineData("old.doc", "不明")>
    Public Sub SourceQueueItem_TypeComesFromTheExtensionInAnyCase(name As String, label As String)
        Using tmp As New TestInputs.TempFolder()
            Dim path = tmp.Combine(name)
            File.WriteAllBytes(path, New Byte(1535) {})
            Dim item = SourceQueueItem.CreateFromFile(path)
            Assert.Equal(label, item.FileTypeLabel)
            Assert.Equal(1536L, item.FileSizeBytes)
            Assert.Equal(0L, SourceQueueItem.CreateFromFile(tmp.Combine("gone.pdf")).FileSizeBytes)
        End Using
    End Sub

    <Theory>
    <InlineData(-5L, "0 B")>
    <InlineData(1023L, "1023 B")>
    <InlineData(1536L, "1.5 KB")>
    <InlineData(1024L, "1.0 KB")>
    <InlineData(1024000L, "1000.0 KB")>
    <InlineData(5242880L, "5.00 MB")>
    Public Sub SourceQueueItem_ByteSizeUses1024UnitsUpToMB(bytes As Long, expected As String)
        Assert.Equal(expected, SourceQueueItem.FormatByteSize(bytes))
    End Sub

    <Fact>
    Public Sub Bundle_CountsLeaveOutFailedDocumentsAndLineBreaks()
        Dim bundle As New ExtractedBundle With {.CombinedPlainText = "ab" & vbCrLf & "c d" & vbLf}
        bundle.Documents.Add(New ExtractedDocumentResult With {.CleanedPlainText = "x" & vbCr & "y"})
        bundle.Documents.Add(New ExtractedDocumentResult With {.ErrorMessage = "壊れています", .ErrorDetail = "detail"})
        bundle.Documents.Add(New ExtractedDocumentResult With {.ErrorMessage = " ", .ErrorDetail = "detail only"})
        bundle.Images.Add(New ExtractedImageItem With {.IsSelected = False})
        bundle.Images.Add(New ExtractedImageItem())
        Assert.Equal({3, 2, 1, 5, 2}, {bundle.TotalDocumentCount, bundle.SuccessDocumentCount, bundle.SelectedImageCount,
                                       bundle.TotalCharCount, bundle.Documents(0).ExtractedCharCount})
    End Sub

End Class
