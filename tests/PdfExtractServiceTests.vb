Imports System.Threading
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services
Imports UglyToad.PdfPig.Content
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer

' PDFs are built in each test with PdfPig's own PdfDocumentBuilder and written to a temp folder.
Public Class PdfExtractServiceTests
    Implements IDisposable

    Private ReadOnly _tmp As New TestInputs.TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    ' Each page is a list of (text, font size, baseline y); the image, if any, goes on every page.
    Private Function WritePdf(name As String, pages As (String, Double, Double)()(), Optional image As Byte() = Nothing, Optional asPng As Boolean = False) As String
        Dim builder As New PdfDocumentBuilder()
        Dim font = builder.AddStandard14Font(Standard14Font.Helvetica)
        For Each lines In pages
            Dim page = builder.AddPage(PageSize.A4)
            For Each ln In lines
                page.AddText(ln.Item1, ln.Item2, New PdfPoint(50, ln.Item3), font)
            Next
            If image IsNot Nothing Then
                Dim area As New PdfRectangle(50, 100, 170, 200)
                If asPng Then page.AddPng(image, area) Else page.AddJpeg(image, area)
            End If
        Next
        Dim filePath = _tmp.Combine(name)
        File.WriteAllBytes(filePath, builder.Build())
        Return filePath
    End Function

    Private Function Extract(filePath As String, ct As CancellationToken, ByRef duplicate As Integer) As ExtractedDocumentResult
        Dim small = 0, unsupported = 0
        Return New PdfExtractService(New ImageProcessorService()).ExtractDocument(
            filePath, New ExtractOptions(), New HashSet(Of String)(), small, duplicate, unsupported, ct)
    End Function

    <Fact>
    Public Sub J5_ExtractPdf_TextHeadingAndJpegReachBundle()
        Dim filePath = WritePdf("j5.pdf", {New(String, Double, Double)() {
            ("Quarterly Report", 20, 760), ("Sales grew in every region", 12, 720), ("during the third quarter", 12, 706)}},
            TestInputs.MakeJpeg(120, 100))

        Using bundle = New DocumentBatchCoordinator(New ImageProcessorService(), New TextCleanupService()).
            ExtractBatchAsync({filePath}, New ExtractOptions(), Nothing, CancellationToken.None).Result
            Assert.Contains("■ Quarterly Report", bundle.CombinedPlainText)
            Assert.Contains("<h2>Quarterly Report</h2>", bundle.CombinedCleanHtml)
            Assert.Contains("Sales grew in every region during the third quarter", bundle.CombinedPlainText)
            Dim img = Assert.Single(bundle.Images)
            Assert.Equal("ページ1", img.LocationLabel)
            Assert.Equal("jpg", img.Extension)
        End Using
    End Sub

    <Fact>
    Public Sub PdfLines_PageFlagsParagraphGapFontRatioAndPageCount()
        Dim filePath = WritePdf("lines.pdf", {
            New(String, Double, Double)() {("Title", 24, 760), ("one", 12, 720), ("two", 12, 706), ("three", 12, 692), ("four", 12, 650)},
            New(String, Double, Double)() {("five", 12, 760)}})

        Dim result = Extract(filePath, CancellationToken.None, 0)

        Assert.False(result.HasError)
        Assert.Equal(2, result.PageOrSlideCount)
        Assert.Equal({"Title", "one", "two", "three", "four", "five"}, result.RawBlocks.Select(Function(b) b.Text))
        Assert.All(result.RawBlocks, Sub(b) Assert.True(b.IsFromPdf))
        Assert.Equal({True, False, False, False, False, True}, result.RawBlocks.Select(Function(b) b.IsPageFirstLine))
        Assert.Equal({False, False, False, False, True, True}, result.RawBlocks.Select(Function(b) b.IsPageLastLine))
        Assert.Equal({True, True, False, False, True, True}, result.RawBlocks.Select(Function(b) b.HasParagraphBreakBefore))
        Assert.Equal(2.0, result.RawBlocks(0).FontSizeRatio, 2)
        Assert.Equal(1.0, result.RawBlocks(1).FontSizeRatio, 2)
        Assert.Equal(2, result.RawBlocks(5).PageOrSlideNumber)
    End Sub

    <Fact>
    Public Sub PdfImages_AcceptedOnPage1_SameImageOnPage2CountedAsDuplicate()
        Dim page = New(String, Double, Double)() {("Picture", 12, 760)}
        Dim filePath = WritePdf("dup.pdf", {page, page}, TestInputs.MakePng(120, 100), asPng:=True)
        Dim duplicate = 0

        Dim result = Extract(filePath, CancellationToken.None, duplicate)

        Dim img = Assert.Single(result.Images)
        Assert.Equal("ページ1", img.LocationLabel)
        Assert.Equal("png", img.Extension)
        Assert.Equal(1, duplicate)
        result.DisposeImages()
    End Sub

    <Fact>
    Public Sub PdfDamagedFile_NonPdfRenamedToPdfGivesErrorResult()
        Dim filePath = _tmp.Combine("fake.pdf")
        File.WriteAllText(filePath, "This is a plain text file, not a PDF.")

        Dim result = Extract(filePath, CancellationToken.None, 0)

        Assert.True(result.HasError)
        Assert.False(String.IsNullOrWhiteSpace(result.ErrorDetail))
        Assert.Empty(result.RawBlocks)
    End Sub

    <Fact>
    Public Sub PdfCancellation_CancelledTokenThrowsOperationCanceled()
        Dim filePath = WritePdf("cancel.pdf", {New(String, Double, Double)() {("Text", 12, 760)}})
        Using cts As New CancellationTokenSource()
            cts.Cancel()
            Assert.Throws(Of OperationCanceledException)(Sub() Extract(filePath, cts.Token, 0))
        End Using
    End Sub

End Class
