Imports System.Threading
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

''' <summary>
''' Each test gets its own temporary folder, and the service uses a real ImageProcessorService, so
''' exports go through the actual decoding, resizing and re-encoding.
''' </summary>
Public Class HpAssetExportServiceTests
    Implements IDisposable

    Private ReadOnly _tmp As New TestInputs.TempFolder()
    Private ReadOnly _svc As New HpAssetExportService(New ImageProcessorService())

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    ''' <summary>
    ''' Empty bytes get Size.Empty instead of being described, which lets a test build a
    ''' deliberately broken item.
    ''' </summary>
    Private Shared Function Img(bytes As Byte(), ext As String, Optional selected As Boolean = True, Optional seq As Integer = 0,
                                Optional name As String = "") As ExtractedImageItem
        Dim sz = If(bytes.Length = 0, Size.Empty, TestInputs.Describe(bytes).Size)
        Return New ExtractedImageItem With {.RawBytes = bytes, .Extension = ext, .Width = sz.Width, .Height = sz.Height,
                                            .IsSelected = selected, .SequenceNo = seq, .OriginalFileName = name}
    End Function

    ''' <summary>
    ''' Runs the asynchronous export to completion into the "out" subfolder. A Nothing opt is passed
    ''' through unchanged.
    ''' </summary>
    Private Function Export(bundle As ExtractedBundle, Optional opt As ExtractOptions = Nothing) As ExportSummary
        Return _svc.ExportBundleAsync(bundle, _tmp.Combine("out"), opt, Nothing, CancellationToken.None).GetAwaiter().GetResult()
    End Function

    ''' <summary>
    ''' Sorting ordinally makes the expected arrays independent of the order in which the file
    ''' system lists files.
    ''' </summary>
    Private Function ImageFiles() As String()
        Return Directory.GetFiles(_tmp.Combine("out", "images")).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>
    ''' A name is taken when a folder or a file of that name exists, so after the base name and its
    ''' "_2" are taken, the next call gives "_3". The loop retries because the base name carries a
    ''' timestamp to the second.
    ''' </summary>
    <Fact>
    Public Sub Export_UniqueSubfolderAddsSuffixWhileTheNameIsTaken()
        For attempt = 1 To 3
            ' The returned path does not exist yet, so the call only chooses a name and does not
            ' create the folder.
            Dim first = HpAssetExportService.CreateUniqueSubfolderPath(_tmp.Path)
            Assert.False(Directory.Exists(first))
            Directory.CreateDirectory(first)
            ' The "_2" name is taken by a plain file, not a folder.
            File.WriteAllText(first & "_2", "a file with the name counts as taken")
            Dim third = HpAssetExportService.CreateUniqueSubfolderPath(_tmp.Path)
            ' Retry when the clock moved to the next second between the two calls.
            If Not third.StartsWith(first, StringComparison.Ordinal) Then Continue For
            Assert.Equal(_tmp.Path, Path.GetDirectoryName(first))
            Assert.Matches("^HP素材_\d{8}_\d{6}$", Path.GetFileName(first))
            Assert.Equal(first & "_3", third)
            Return
        Next
        ' Reached only when all three attempts straddled a second boundary.
        Assert.Fail("the clock crossed a second boundary three times")
    End Sub

    ''' <summary>
    ''' Existing output means text.txt, content.html, or any file inside images. An empty images
    ''' folder, an unrelated file or an empty folder does not count.
    ''' </summary>
    <Theory>
    <InlineData("", False)>
    <InlineData("text.txt", True)>
    <InlineData("content.html", True)>
    <InlineData("images/img_001.png", True)>
    <InlineData("images/", False)>
    <InlineData("notes.txt", False)>
    Public Sub Export_ExistingOutputsAreTextHtmlOrAnyImageEntry(entry As String, expected As Boolean)
        ' An empty entry combines to the temporary root itself, so nothing is created. "images/"
        ' splits into a trailing empty segment.
        Dim target = _tmp.Combine(entry.Split("/"c))
        ' A trailing slash creates only the folder, which leaves images empty.
        If entry.EndsWith("/") Then
            Directory.CreateDirectory(target)
        ElseIf entry <> "" Then
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.WriteAllText(target, "x")
        End If
        Assert.Equal(expected, HpAssetExportService.HasExistingExportOutputs(_tmp.Path))
    End Sub

    ''' <summary>
    ''' Only selected images get numbers, so the JPEG becomes img_002 even though an unselected
    ''' image comes before it. ForcePng converts only the JPEG (one conversion). The width limit of
    ''' 100 shrinks only the 200 × 100 PNG, to 100 × 50 (one resize). The unselected image is not
    ''' counted as skipped.
    ''' </summary>
    <Fact>
    Public Sub Export_WritesSelectedImagesAsNumberedFilesWithTextAndHtml()
        Dim bundle As New ExtractedBundle With {.CombinedPlainText = "見出し" & vbLf & "本文", .CombinedCleanHtml = "<p>本文</p>"}
        bundle.Images.Add(Img(TestInputs.MakePng(200, 100), "png"))
        bundle.Images.Add(Img(TestInputs.MakePng(90, 90), "png", selected:=False))
        bundle.Images.Add(Img(TestInputs.MakeJpeg(90, 90), "jpg"))
        Dim s = Export(bundle, New ExtractOptions With {.OutputFormatMode = ImageOutputFormatMode.ForcePng, .MaxExportWidthPx = 100})
        Assert.Equal({"img_001.png", "img_002.png"}, ImageFiles())
        Assert.Equal(New Size(100, 50), TestInputs.Describe(File.ReadAllBytes(_tmp.Combine("out", "images", "img_001.png"))).Size)
        Assert.Equal({2, 1, 1, 0}, {s.ExportedImageCount, s.ResizedImageCount, s.ConvertedFormatCount, s.SkippedImageCount})
        ' A byte-for-byte comparison with plain UTF-8 shows the text file is written with no
        ' byte-order mark.
        Assert.Equal(Text.Encoding.UTF8.GetBytes(bundle.CombinedPlainText), File.ReadAllBytes(_tmp.Combine("out", "text.txt")))
        Assert.Equal("<p>本文</p>", File.ReadAllText(_tmp.Combine("out", "content.html")))
        Assert.Equal(_tmp.Combine("out", "content.html"), s.HtmlFilePath)
    End Sub

    ''' <summary>
    ''' The digit count follows the number of selected images. With 999 selected images plus one
    ''' unselected, three digits are enough; with 1000, every name, even the first, has four.
    ''' </summary>
    <Theory>
    <InlineData(999, "img_001.png", "img_999.png")>
    <InlineData(1000, "img_0001.png", "img_1000.png")>
    Public Sub Export_NamesGetFourDigitsFrom1000SelectedImages(count As Integer, firstName As String, lastName As String)
        Dim bundle As New ExtractedBundle()
        Dim png = TestInputs.MakePng(2, 2)
        ' These items leave IsSelected at its default, and the file count shows that the default
        ' means selected.
        For i = 1 To count
            bundle.Images.Add(New ExtractedImageItem With {.RawBytes = png, .Extension = "png", .Width = 2, .Height = 2})
        Next
        bundle.Images.Add(New ExtractedImageItem With {.RawBytes = png, .Extension = "png", .Width = 2, .Height = 2, .IsSelected = False})
        Export(bundle)
        Dim names = ImageFiles()
        Assert.Equal(count, names.Length)
        Assert.Equal(firstName, names.First())
        Assert.Equal(lastName, names.Last())
    End Sub

    ''' <summary>
    ''' The broken middle image is counted as skipped and reported as a warning instead of ending
    ''' the export. Its number, 002, is left unused, so the survivors are img_001 and img_003.
    ''' </summary>
    <Fact>
    Public Sub Export_FailedImageIsCountedAndWarnedNotThrown()
        Dim bundle As New ExtractedBundle With {.CombinedPlainText = Nothing}
        bundle.Images.Add(Img(TestInputs.MakePng(90, 90), "png", seq:=1))
        bundle.Images.Add(Img(Array.Empty(Of Byte)(), "png", seq:=2, name:="broken.png"))
        bundle.Images.Add(Img(TestInputs.MakePng(90, 90), "png", seq:=3))
        Dim s = Export(bundle)
        Assert.Equal({"img_001.png", "img_003.png"}, ImageFiles())
        Assert.Equal({2, 1}, {s.ExportedImageCount, s.SkippedImageCount})
        Assert.StartsWith("画像 002 (broken.png) の書き出しに失敗しました", s.Warnings.Single())
        ' A Nothing plain text is written as an empty text file, and the HTML file is still
        ' created.
        Assert.Equal("", File.ReadAllText(s.TextFilePath))
        Assert.True(File.Exists(s.HtmlFilePath))
    End Sub

End Class
