Imports System.Drawing.Imaging
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

''' <summary>
''' Holds no files or state of its own: every inspection works on byte arrays in memory.
''' </summary>
Public Class ImageProcessorServiceTests

    Private ReadOnly _svc As New ImageProcessorService()

    ''' <summary>
    ''' The extension is taken from the given name. The source path, file name and context text are
    ''' fixed. Passing the same seen set to several calls is what lets duplicates be found across
    ''' them, and a Nothing opt becomes the default options.
    ''' </summary>
    Private Function Inspect(bytes As Byte(), name As String, Optional opt As ExtractOptions = Nothing,
                             Optional seen As HashSet(Of String) = Nothing) As ImageInspectResult
        Return _svc.InspectAndCreateItem(bytes, name, IO.Path.GetExtension(name), "C:\in\doc.docx", "doc.docx", "本文",
                                         If(opt, New ExtractOptions()), seen)
    End Function

    ''' <summary>
    ''' Width and height are read from the bytes themselves, as an extracted item would carry them.
    ''' </summary>
    Private Shared Function Item(bytes As Byte(), ext As String) As ExtractedImageItem
        Dim d = TestInputs.Describe(bytes)
        Return New ExtractedImageItem With {.RawBytes = bytes, .Extension = ext, .Width = d.Size.Width, .Height = d.Size.Height}
    End Function

    ''' <summary>
    ''' An image is skipped as small when either side is below the minimum. 32 × 32 against a
    ''' minimum of 32 passes, so the test is strictly "less than". With the option off, even 10 × 10
    ''' passes, and a skip for size carries no warning.
    ''' </summary>
    <Theory>
    <InlineData(100, 20, 32, True, ImageInspectStatus.SkippedSmall)>
    <InlineData(20, 100, 32, True, ImageInspectStatus.SkippedSmall)>
    <InlineData(32, 32, 32, True, ImageInspectStatus.Accepted)>
    <InlineData(10, 10, 32, False, ImageInspectStatus.Accepted)>
    Public Sub Inspect_SkipsImageSmallerThanMinimumOnEitherSide(w As Integer, h As Integer, min As Integer, skipSmall As Boolean, expected As ImageInspectStatus)
        Dim r = Inspect(TestInputs.MakePng(w, h), "image1.png", New ExtractOptions With {.MinImageDimensionPx = min, .SkipSmallImages = skipSmall})
        Assert.Equal(expected, r.Status)
        Assert.Equal("", r.WarningMessage)
    End Sub

    ''' <summary>
    ''' A separate copy of the red PNG's bytes is still treated as a duplicate, so the comparison is
    ''' by content, through the SHA-256 hex stored on the item, and not by array identity. The blue
    ''' PNG has other bytes and is always accepted.
    ''' </summary>
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub Inspect_SkipsSameBytesAsDuplicateOnlyWhenEnabled(exclude As Boolean)
        Dim seen As New HashSet(Of String)
        Dim opt As New ExtractOptions With {.ExcludeDuplicateImages = exclude}
        Dim png = TestInputs.MakePng(100, 100, Color.Red)
        Dim first = Inspect(png, "image1.png", opt, seen)
        Dim other = Inspect(TestInputs.MakePng(100, 100, Color.Blue), "image2.png", opt, seen)
        Dim again = Inspect(CType(png.Clone(), Byte()), "image3.png", opt, seen)
        Assert.Equal(ImageInspectStatus.Accepted, first.Status)
        Assert.Equal(ImageInspectStatus.Accepted, other.Status)
        Assert.Equal(If(exclude, ImageInspectStatus.SkippedDuplicate, ImageInspectStatus.Accepted), again.Status)
        Assert.Equal(ImageProcessorService.ComputeSha256Hex(png), first.Item.Sha256Hash)
    End Sub

    ''' <summary>
    ''' Every unusable input is skipped with no item and a warning that starts with the document
    ''' name and the image name. When the bytes carry a known signature it decides the message, as
    ''' WEBP under a .png name shows. When they carry none, the name's extension chooses between a
    ''' decode failure and a vector-image message.
    ''' </summary>
    <Theory>
    <InlineData("empty", "image1.png", "空の画像データ")>
    <InlineData("svg", "image1.svg", "非対応形式 (SVG)")>
    <InlineData("webp", "image1.png", "非対応形式 (WEBP)")>
    <InlineData("garbage", "image1.png", "デコードに失敗")>
    <InlineData("garbage", "image1.wmf", "ベクター画像 (WMF)")>
    Public Sub Inspect_SkipsUnsupportedOrBrokenDataWithWarning(kind As String, name As String, warning As String)
        Dim bytes As Byte()
        Select Case kind
            Case "empty" : bytes = Array.Empty(Of Byte)()
            Case "svg" : bytes = Text.Encoding.UTF8.GetBytes("<svg xmlns=""http://www.w3.org/2000/svg""/>")
            ' A RIFF header with a zeroed size field and a WEBP marker, which is enough to
            ' identify the format but not to decode it.
            Case "webp" : bytes = Text.Encoding.ASCII.GetBytes("RIFF" & vbNullChar & vbNullChar & vbNullChar & vbNullChar & "WEBPVP8 ")
            ' Bytes 1 to 64 match no image signature.
            Case Else : bytes = Enumerable.Range(1, 64).Select(Function(i) CByte(i)).ToArray()
        End Select
        Dim r = Inspect(bytes, name)
        Assert.Equal(ImageInspectStatus.SkippedUnsupported, r.Status)
        Assert.Null(r.Item)
        Assert.StartsWith("doc.docx (" & name & "): ", r.WarningMessage)
        Assert.Contains(warning, r.WarningMessage)
    End Sub

    ''' <summary>
    ''' The format comes from the content, not the name, and a supported image keeps its original
    ''' array with no note.
    ''' </summary>
    <Theory>
    <InlineData("png", "image1.jpg", "png")>
    <InlineData("jpg", "image1.png", "jpg")>
    Public Sub Inspect_TakesFormatFromMagicBytesOverTheNameExtension(kind As String, name As String, expected As String)
        Dim bytes = If(kind = "png", TestInputs.MakePng(90, 90), TestInputs.MakeJpeg(90, 90))
        Dim r = Inspect(bytes, name)
        Assert.Equal(expected, r.Item.Extension)
        Assert.Same(bytes, r.Item.RawBytes)
        Assert.Equal("", r.Item.Notes)
    End Sub

    ''' <summary>
    ''' The BMP is re-encoded as a PNG of the same 120 × 90 size, and FileSizeBytes follows the new
    ''' bytes. The thumbnail is 76 × 76 even though the source is 4:3.
    ''' </summary>
    <Fact>
    Public Sub Inspect_ConvertsBmpToPngForTheWeb()
        Dim r = Inspect(TestInputs.MakeBmp(120, 90), "image1.bmp")
        Assert.Equal(ImageInspectStatus.Accepted, r.Status)
        Assert.Equal("png", r.Item.Extension)
        Assert.Equal((New Size(120, 90), "png"), TestInputs.Describe(r.Item.RawBytes))
        Assert.Equal(r.Item.RawBytes.Length, CInt(r.Item.FileSizeBytes))
        Assert.Equal("Web表示用にPNGへ変換", r.Item.Notes)
        Assert.Equal(New Size(76, 76), r.Item.Thumbnail.Size)
    End Sub

    ''' <summary>
    ''' A 200-wide metafile keeps its width, while a 4000-wide one is capped at 1600. The ranges
    ''' allow for rounding in rasterization while checking that the 2:1 shape survives.
    ''' </summary>
    <Theory>
    <InlineData(200, 100, 200)>
    <InlineData(4000, 2000, 1600)>
    Public Sub Inspect_RasterizesMetafileToPngAtMost1600Wide(w As Integer, h As Integer, expectedWidth As Integer)
        Dim r = Inspect(TestInputs.MakeEmf(w, h), "image1.emf")
        Assert.Equal(ImageInspectStatus.Accepted, r.Status)
        Assert.Equal("png", r.Item.Extension)
        Assert.Equal("メタファイルからPNGへ変換", r.Item.Notes)
        Dim d = TestInputs.Describe(r.Item.RawBytes)
        Assert.Equal("png", d.Format)
        Assert.InRange(d.Size.Width, expectedWidth - 3, expectedWidth + 3)
        Assert.InRange(d.Size.Height, d.Size.Width \ 2 - 2, d.Size.Width \ 2 + 2)
    End Sub

    ' libgdiplus (Mono) decodes CMYK JPEGs straight to RGB and never raises the CMYK flag, so there
    ' the conversion branch is not taken; on GDI+ a stored CMYK JPEG fails the flag check below.
    <Fact>
    Public Sub Inspect_CmykJpegIsStoredAsRgbJpegOfTheSameSize()
        Dim r = Inspect(TestInputs.MakeCmykJpeg(100, 90), "image1.jpeg")
        Assert.Equal(ImageInspectStatus.Accepted, r.Status)
        Assert.Equal("jpg", r.Item.Extension)
        Assert.Equal((New Size(100, 90), "jpg"), TestInputs.Describe(r.Item.RawBytes))
        ' The stored bytes are decoded again to read GDI+'s colour-space flags.
        Using ms As New MemoryStream(r.Item.RawBytes), img = Image.FromStream(ms)
            Assert.Equal(0, img.Flags And (ImageFlags.ColorSpaceCmyk Or ImageFlags.ColorSpaceYcck))
        End Using
    End Sub

    ''' <summary>
    ''' All sources are 400 × 200. A maximum of 100 gives 100 × 50. A maximum equal to the width, or
    ''' resizing turned off, leaves the image as it is. A maximum of 63 also leaves it as it is, so
    ''' such a small limit is not applied. Whenever nothing changes, the original array is returned.
    ''' </summary>
    <Theory>
    <InlineData(400, True, 100, 100, 50, True)>
    <InlineData(400, True, 400, 400, 200, False)>
    <InlineData(400, False, 100, 400, 200, False)>
    <InlineData(400, True, 63, 400, 200, False)>
    Public Sub Export_ShrinksOnlyImagesWiderThanTheMaximum(width As Integer, resize As Boolean, max As Integer, expW As Integer, expH As Integer, resized As Boolean)
        Dim png = TestInputs.MakePng(width, width \ 2)
        Dim opt As New ExtractOptions With {.ResizeOnExport = resize, .MaxExportWidthPx = max}
        Dim x = _svc.PrepareBytesForExport(Item(png, "png"), opt)
        Assert.Equal(resized, x.WasResized)
        Assert.False(x.WasFormatConverted)
        Assert.Equal((New Size(expW, expH), "png"), TestInputs.Describe(x.Bytes))
        Assert.Equal(New Size(expW, expH), New Size(x.Width, x.Height))
        If Not resized Then Assert.Same(png, x.Bytes)
    End Sub

    ''' <summary>
    ''' Forced modes convert only when the source differs from the target. KeepOriginal with a GIF
    ''' narrower than the maximum stays GIF. A GIF that must shrink is written as PNG, yet this is
    ''' not counted as a format conversion. GetExportExtension must plan the same extension that
    ''' PrepareBytesForExport produces.
    ''' </summary>
    <Theory>
    <InlineData("png", ImageOutputFormatMode.ForceJpeg, 1200, "jpg", True)>
    <InlineData("jpg", ImageOutputFormatMode.ForcePng, 1200, "png", True)>
    <InlineData("jpg", ImageOutputFormatMode.ForceJpeg, 1200, "jpg", False)>
    <InlineData("gif", ImageOutputFormatMode.KeepOriginal, 1200, "gif", False)>
    <InlineData("gif", ImageOutputFormatMode.KeepOriginal, 100, "png", False)>
    <InlineData("jpg", ImageOutputFormatMode.KeepOriginal, 100, "jpg", False)>
    Public Sub Export_WritesTheFormatThatGetExportExtensionPlans(source As String, mode As ImageOutputFormatMode, max As Integer, expected As String, converted As Boolean)
        Dim bytes As Byte()
        Select Case source
            Case "png" : bytes = TestInputs.MakePng(200, 100)
            Case "jpg" : bytes = TestInputs.MakeJpeg(200, 100)
            Case Else
                ' The GIF source is made by saving a blank 200 × 100 bitmap with GDI+.
                Using bmp As New Bitmap(200, 100), ms As New MemoryStream()
                    bmp.Save(ms, ImageFormat.Gif)
                    bytes = ms.ToArray()
                End Using
        End Select
        Dim it = Item(bytes, source)
        Dim opt As New ExtractOptions With {.OutputFormatMode = mode, .MaxExportWidthPx = max}
        Dim x = _svc.PrepareBytesForExport(it, opt)
        Assert.Equal(expected, x.Extension)
        Assert.Equal(expected, TestInputs.Describe(x.Bytes).Format)
        Assert.Equal(converted, x.WasFormatConverted)
        Assert.Equal(expected, _svc.GetExportExtension(it, opt))
    End Sub

    ' libjpeg clamps at 100 by itself, so only the lower clamp shows in the bytes on Mono.
    <Fact>
    Public Sub Export_JpegQualityIsClampedTo50Through100()
        ' A detailed picture makes the JPEG output change visibly with quality.
        Dim it = Item(TestInputs.MakeDetailedPng(64, 64), "png")
        Dim encode = Function(q As Long) _svc.PrepareBytesForExport(it, New ExtractOptions With {
                         .OutputFormatMode = ImageOutputFormatMode.ForceJpeg, .JpegQuality = q}).Bytes
        ' A quality of 10 encodes like 50 and 150 like 100, while 50, 80 and 100 all differ, so
        ' values inside the range are passed through and not collapsed.
        Assert.Equal(encode(50), encode(10))
        Assert.Equal(encode(100), encode(150))
        Assert.NotEqual(encode(50), encode(80))
        Assert.NotEqual(encode(80), encode(100))
    End Sub

End Class
