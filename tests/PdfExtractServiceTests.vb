' Tests build PDFs with PdfPig's PdfDocumentBuilder, or write one byte by byte, and run them
' through PdfExtractService via Extract or through the whole DocumentBatchCoordinator and
' TextCleanupService pipeline. They check line blocks with page-edge flags, paragraph breaks,
' font-size ratios and page numbers, the reading order of two columns, image extraction and
' de-duplication, a damaged image, a damaged file and cancellation. Every file goes into the
' per-test temporary folder that Dispose removes.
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

    ''' <summary>
    ''' Deleted in Dispose along with every PDF the test wrote.
    ''' </summary>
    Private ReadOnly _tmp As New TestInputs.TempFolder()

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    ' Debian's fonts-ipafont-gothic, embedded for lines with Japanese text.
    Private Const JapaneseFontPath As String = "/usr/share/fonts/opentype/ipafont-gothic/ipag.ttf"

    ' Each page is a list of (text, font size, baseline y), at x 50 or lineX(text); the image, if any, goes on every page.
    Private Function WritePdf(name As String, pages As (String, Double, Double)()(), Optional image As Byte() = Nothing, Optional asPng As Boolean = False,
                              Optional lineX As Func(Of String, Double) = Nothing) As String
        Dim builder As New PdfDocumentBuilder()
        ' Helvetica covers lines that are pure ASCII.
        Dim font = builder.AddStandard14Font(Standard14Font.Helvetica)
        Dim japaneseFont As PdfDocumentBuilder.AddedFont = Nothing
        For Each lines In pages
            Dim page = builder.AddPage(PageSize.A4)
            For Each ln In lines
                Dim lineFont = font
                ' Any character above 127 switches the line to the TrueType font. That font is
                ' read and added once, only the first time it is needed, so ASCII-only tests never
                ' need the font file.
                If ln.Item1.Any(Function(c) AscW(c) > 127) Then
                    If japaneseFont Is Nothing Then japaneseFont = builder.AddTrueTypeFont(File.ReadAllBytes(JapaneseFontPath))
                    lineFont = japaneseFont
                End If
                ' Each tuple is (text, size, baseline y). x comes from lineX when given, which
                ' lets the column test place lines side by side.
                page.AddText(ln.Item1, ln.Item2, New PdfPoint(If(lineX Is Nothing, 50, lineX(ln.Item1)), ln.Item3), lineFont)
            Next
            ' The same image bytes go onto every page at one rectangle, which the duplicate test
            ' relies on.
            If image IsNot Nothing Then
                Dim area As New PdfRectangle(50, 100, 170, 200)
                If asPng Then page.AddPng(image, area) Else page.AddJpeg(image, area)
            End If
        Next
        Dim filePath = _tmp.Combine(name)
        File.WriteAllBytes(filePath, builder.Build())
        Return filePath
    End Function

    ''' <summary>
    ''' Each call gets a new seen set, so duplicates are detected only within this file. The small
    ''' and unsupported counts are thrown away, and only duplicate is returned ByRef.
    ''' </summary>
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

        ' .Result blocks until the async batch ends, and Using disposes the bundle with its
        ' images.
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
        ' Page 1 gaps: Title to "one" is 40, then 14 and 14, then 42 before "four". Page 2 has
        ' "five" at 760 and a Japanese line far below at 600.
        Dim filePath = WritePdf("lines.pdf", {
            New(String, Double, Double)() {("Title", 24, 760), ("one", 12, 720), ("two", 12, 706), ("three", 12, 692), ("four", 12, 650)},
            New(String, Double, Double)() {("five", 12, 760), ("第二章　今後の計画", 12, 600)}})

        Dim result = Extract(filePath, CancellationToken.None, 0)

        Assert.False(result.HasError)
        Assert.Equal(2, result.PageOrSlideCount)
        Assert.Equal({"Title", "one", "two", "three", "four", "five", "第二章　今後の計画"}, result.RawBlocks.Select(Function(b) b.Text))
        Assert.All(result.RawBlocks, Sub(b) Assert.True(b.IsFromPdf))
        ' Flags mark the first and last line of each page, so "four" and "five" sit at the page
        ' boundary.
        Assert.Equal({True, False, False, False, False, True, False}, result.RawBlocks.Select(Function(b) b.IsPageFirstLine))
        Assert.Equal({False, False, False, False, True, False, True}, result.RawBlocks.Select(Function(b) b.IsPageLastLine))
        ' Breaks fall on each page's first line and on the 40 and 42 gaps, not on the 14 gaps. The
        ' Japanese line also breaks.
        Assert.Equal({True, True, False, False, True, True, True}, result.RawBlocks.Select(Function(b) b.HasParagraphBreakBefore))
        ' 24 / 12 = 2.0 for the title, while a 12-point body line gives 1.0.
        Assert.Equal(2.0, result.RawBlocks(0).FontSizeRatio, 2)
        Assert.Equal(1.0, result.RawBlocks(1).FontSizeRatio, 2)
        Assert.Equal(2, result.RawBlocks(5).PageOrSlideNumber)
        ' The drawn full-width space stays U+3000 and survives cleanup with space normalisation off.
        Dim cleaned = New TextCleanupService().CleanDocumentBlocks(result.RawBlocks, True, result.PageOrSlideCount, New ExtractOptions() With {.NormalizeJapaneseSpaces = False})
        Assert.Equal("第二章　今後の計画", cleaned.Last().Text)
    End Sub

    <Fact>
    Public Sub PdfColumns_LeftColumnReadBeforeRightWithItsBrokenSentenceJoined()
        ' Three lines per column at the same baselines 760, 744 and 728, so sorting by y alone
        ' would interleave the columns.
        Dim columns = New(String, Double, Double)() {
            ("左の段の一行目です。この文は", 12, 760), ("二行目に続いています。", 12, 744), ("左の段の最後の文です。", 12, 728),
            ("右の段は別の話題です。ここも", 12, 760), ("次の行に続きます。", 12, 744), ("右の段の終わりです。", 12, 728)}
        ' Lines starting with 右 or 次 go to x 320 and the rest to x 40.
        Dim filePath = WritePdf("columns.pdf", {columns}, lineX:=Function(text) If(text.StartsWith("右") OrElse text.StartsWith("次"), 320, 40))

        Using bundle = New DocumentBatchCoordinator(New ImageProcessorService(), New TextCleanupService()).
            ExtractBatchAsync({filePath}, New ExtractOptions(), Nothing, CancellationToken.None).Result
            Dim text = bundle.CombinedPlainText
            ' A line that ends mid-sentence is joined to the next with no space, and the whole
            ' left column comes before the right.
            Assert.Contains("左の段の一行目です。この文は二行目に続いています。", text)
            Assert.Contains("右の段は別の話題です。ここも次の行に続きます。", text)
            Assert.True(text.IndexOf("左の段の最後の文です。") < text.IndexOf("右の段は別の話題です。"))
        End Using
    End Sub

    ' A one-page PDF written as bytes: a text line, an image whose ASCIIHexDecode data is damaged, then a JPEG.
    Private Function WriteDamagedImagePdf(name As String) As String
        Dim latin = Function(ascii As String) System.Text.Encoding.ASCII.GetBytes(ascii)
        ' Wraps data as a stream object whose /Length equals the byte count.
        Dim streamObject = Function(dict As String, data As Byte()) latin($"<< {dict} /Length {data.Length} >>" & vbLf & "stream" & vbLf).
            Concat(data).Concat(latin(vbLf & "endstream")).ToArray()
        ' Objects are numbered 1 to 7 in array order: the catalog, the pages, one page, its
        ' content stream that draws the text and then both images, the font, the bad image and the
        ' JPEG.
        Dim objects = {
            latin("<< /Type /Catalog /Pages 2 0 R >>"),
            latin("<< /Type /Pages /Kids [3 0 R] /Count 1 >>"),
            latin("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R " &
                  "/Resources << /Font << /F1 5 0 R >> /XObject << /Bad 6 0 R /Good 7 0 R >> >> >>"),
            streamObject("", latin("BT /F1 12 Tf 50 760 Td (Picture caption) Tj ET q 120 0 0 100 50 500 cm /Bad Do Q q 120 0 0 100 50 300 cm /Good Do Q")),
            latin("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"),
            streamObject("/Type /XObject /Subtype /Image /Width 2 /Height 2 /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /ASCIIHexDecode", latin("0A0B0CZZ>")),
            streamObject("/Type /XObject /Subtype /Image /Width 120 /Height 100 /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode", TestInputs.MakeJpeg(120, 100))}
        Dim filePath = _tmp.Combine(name)
        Using fs = File.Create(filePath)
            Dim write = Sub(bytes As Byte()) fs.Write(bytes, 0, bytes.Length)
            write(latin("%PDF-1.4" & vbLf))
            ' The offset of each object is recorded before it is written, for its xref entry.
            Dim offsets As New List(Of Long)
            For i = 0 To objects.Length - 1
                offsets.Add(fs.Position)
                write(latin($"{i + 1} 0 obj" & vbLf))
                write(objects(i))
                write(latin(vbLf & "endobj" & vbLf))
            Next
            Dim xref = fs.Position
            ' Each xref entry is a 10-digit offset. /Size counts the free entry 0 plus the seven
            ' objects, and startxref points at the xref table.
            write(latin("xref" & vbLf & $"0 {objects.Length + 1}" & vbLf & "0000000000 65535 f " & vbLf &
                        String.Concat(offsets.Select(Function(o) o.ToString("D10") & " 00000 n " & vbLf)) &
                        "trailer" & vbLf & $"<< /Size {objects.Length + 1} /Root 1 0 R >>" & vbLf & "startxref" & vbLf & $"{xref}" & vbLf & "%%EOF"))
        End Using
        Return filePath
    End Function

    <Fact>
    Public Sub PdfDamagedImage_CountedUnsupportedWhileTextAndTheOtherImageComeThrough()
        Dim filePath = WriteDamagedImagePdf("damaged-image.pdf")

        Using bundle = New DocumentBatchCoordinator(New ImageProcessorService(), New TextCleanupService()).
            ExtractBatchAsync({filePath}, New ExtractOptions(), Nothing, CancellationToken.None).Result
            ' The damaged image does not fail the document: the text and the JPEG still come
            ' through.
            Assert.False(bundle.Documents(0).HasError)
            Assert.Contains("Picture caption", bundle.CombinedPlainText)
            Assert.Equal("jpg", Assert.Single(bundle.Images).Extension)
            Assert.Equal(1, bundle.SkippedUnsupportedImageCount)
            ' The skipped image is named page1_image1.png in the warning, and exactly one image is
            ' counted as unsupported.
            Assert.Contains(bundle.Warnings, Function(w) w.Contains("(page1_image1.png): この画像は JPEG / PNG として取り出せない形式のため、スキップしました。"))
        End Using
    End Sub

    <Fact>
    Public Sub PdfImages_AcceptedOnPage1_SameImageOnPage2CountedAsDuplicate()
        Dim page = New(String, Double, Double)() {("Picture", 12, 760)}
        ' The same PNG is drawn on both pages.
        Dim filePath = WritePdf("dup.pdf", {page, page}, TestInputs.MakePng(120, 100), asPng:=True)
        Dim duplicate = 0

        Dim result = Extract(filePath, CancellationToken.None, duplicate)

        ' Page 1 keeps the image, and the same bytes on page 2 are counted once as a duplicate.
        Dim img = Assert.Single(result.Images)
        Assert.Equal("ページ1", img.LocationLabel)
        Assert.Equal("png", img.Extension)
        Assert.Equal(1, duplicate)
        ' Releases the images the result holds.
        result.DisposeImages()
    End Sub

    <Fact>
    Public Sub PdfDamagedFile_NonPdfRenamedToPdfGivesErrorResult()
        Dim filePath = _tmp.Combine("fake.pdf")
        ' A plain text file with a .pdf name.
        File.WriteAllText(filePath, "This is a plain text file, not a PDF.")

        ' It is expected to give an error result with detail and no blocks.
        Dim result = Extract(filePath, CancellationToken.None, 0)

        Assert.True(result.HasError)
        Assert.False(String.IsNullOrWhiteSpace(result.ErrorDetail))
        Assert.Empty(result.RawBlocks)
    End Sub

    <Fact>
    Public Sub PdfCancellation_CancelledTokenThrowsOperationCanceled()
        Dim filePath = WritePdf("cancel.pdf", {New(String, Double, Double)() {("Text", 12, 760)}})
        Using cts As New CancellationTokenSource()
            ' The token is cancelled before extraction begins, so the call must throw
            ' OperationCanceledException instead of returning a result.
            cts.Cancel()
            Assert.Throws(Of OperationCanceledException)(Sub() Extract(filePath, cts.Token, 0))
        End Using
    End Sub

End Class
