' Turns raw image bytes pulled from Office packages into accepted items, then prepares those
' items' bytes for export. InspectAndCreateItem first settles a format from the hint and the magic
' bytes. It then rasterizes metafiles, rejects unsupported, small or duplicate images, and redraws
' CMYK, TIFF, BMP and unrecognized formats into RGB before hashing the working bytes and building
' a thumbnail. The caller owns the seenHashes set shared across calls, so duplicates are caught
' across every image inspected with the same set. PrepareBytesForExport later re-decodes the
' stored bytes to resize or re-encode them, and GetExportExtension predicts the extension that
' call will produce without decoding.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Security.Cryptography
Imports DocAssetExtractor.Models

Namespace Services

    ''' <summary>
    ''' 画像の検証・RGB化・リサイズ・スクリーニング・用途別書き出しを担うサービス。
    ''' </summary>
    Public Class ImageProcessorService

        ''' <summary>
        ''' Side of the square thumbnail canvas in pixels; images are scaled down to fit inside it
        ''' and centered, and are never scaled up.
        ''' </summary>
        Private Const ThumbnailMaxDimension As Integer = 76

        ''' <summary>
        ''' 取り出した生のバイト列を検証し、採用できれば <see cref="ExtractedImageItem"/> を作る。
        ''' スキップが必要な場合は理由を含む <see cref="ImageInspectResult"/> を返す。
        ''' </summary>
        ''' <param name="rawBytes">元の画像バイト列。</param>
        ''' <param name="originalFileName">元ファイル内の識別名（zip entry 名 / rels の target など）。</param>
        ''' <param name="suggestedExtension">外部から与えられた拡張子ヒント（絶対確定ではない）。</param>
        ''' <param name="sourceFilePath">取り出し元の Office ファイル（ZIP）のパス。無ければ空文字。</param>
        ''' <param name="sourceFileName">取り出し元の Office ファイル名（ZIP）。</param>
        ''' <param name="locationLabel">抽出対象の箇所ラベル（Options の Location 文字列に合わせる）。</param>
        Public Function InspectAndCreateItem(
                rawBytes As Byte(),
                originalFileName As String,
                suggestedExtension As String,
                sourceFilePath As String,
                sourceFileName As String,
                locationLabel As String,
                options As ExtractOptions,
                seenHashes As HashSet(Of String)) As ImageInspectResult

            ' Null or empty input is reported as unsupported with a warning, unlike the small and
            ' duplicate skips, which carry no message.
            If rawBytes Is Nothing OrElse rawBytes.Length = 0 Then
                Return New ImageInspectResult With {
                    .Status = ImageInspectStatus.SkippedUnsupported,
                    .WarningMessage = $"{sourceFileName} ({originalFileName}): 空の画像データをスキップしました。"
                }
            End If

            ' The hint is normalized first (dot trimmed, lowercased, jpeg to jpg, tiff to tif), so
            ' the comparisons below work on one spelling.
            Dim ext As String = NormalizeExtension(suggestedExtension)
            ' マジックバイトで上書き（壊れた拡張子パートの救済）
            Dim magicExt As String = DetectExtensionFromMagicBytes(rawBytes)
            ' A recognized signature wins over the hint; when the bytes match nothing known, the
            ' normalized hint stays, possibly empty.
            If Not String.IsNullOrEmpty(magicExt) Then
                ext = magicExt
            End If

            ' note collects conversion remarks joined by AppendNote. rawBytesWork starts as the
            ' input and is replaced whenever a conversion re-encodes the image, so the stored
            ' bytes, size and hash describe the converted form.
            Dim note As String = String.Empty
            Dim rawBytesWork As Byte() = rawBytes
            Dim width As Integer = 0
            Dim height As Integer = 0

            ' メタファイル（WMF / EMF）を PNG に変換
            If ext = "emf" OrElse ext = "wmf" Then
                ' Metafiles are drawn to a PNG on a white background; a null result means GDI+
                ' could not load or draw it.
                Dim pngBytes As Byte() = TryRasterizeMetafileToPng(rawBytes)
                If pngBytes Is Nothing Then
                    Return New ImageInspectResult With {
                        .Status = ImageInspectStatus.SkippedUnsupported,
                        .WarningMessage = $"{sourceFileName} ({originalFileName}): ベクター画像 ({ext.ToUpperInvariant()}) の変換に失敗したためスキップしました。"
                    }
                End If
                ' From here on the PNG replaces the metafile, so the decoding below reads the
                ' rasterized bitmap.
                rawBytesWork = pngBytes
                ext = "png"
                note = "メタファイルからPNGへ変換"
            ElseIf ext = "svg" OrElse ext = "webp" OrElse ext = "wdp" OrElse ext = "bin" Then
                ' These formats are refused before any decoding is attempted.
                Return New ImageInspectResult With {
                    .Status = ImageInspectStatus.SkippedUnsupported,
                    .WarningMessage = $"{sourceFileName} ({originalFileName}): 非対応形式 ({ext.ToUpperInvariant()}) の画像をスキップしました。"
                }
            End If

            ' Image 読込み
            Dim thumbnail As Bitmap = Nothing
            ' Any exception during decoding, conversion or thumbnail creation lands in the catch
            ' and becomes an unsupported skip carrying the exception message.
            Try
                Using ms As New MemoryStream(rawBytesWork)
                    ' Each Return inside these Using blocks disposes the decoded image and the
                    ' stream; the item keeps only byte arrays and its own thumbnail bitmap.
                    Using img As Image = Image.FromStream(ms, useEmbeddedColorManagement:=True, validateImageData:=False)
                        width = img.Width
                        height = img.Height
                        If width <= 0 OrElse height <= 0 Then
                            Return New ImageInspectResult With {
                                .Status = ImageInspectStatus.SkippedUnsupported,
                                .WarningMessage = $"{sourceFileName} ({originalFileName}): 画像サイズを取得できないためスキップしました。"
                            }
                        End If

                        ' 小さい画像のスキップ判定
                        If options.SkipSmallImages AndAlso options.MinImageDimensionPx > 0 Then
                            ' Either side below the minimum skips the image. With a minimum of 48,
                            ' a 300x40 banner is skipped because its height is under 48. The check
                            ' runs before any conversion, so no redraw is wasted on skipped
                            ' images.
                            If width < options.MinImageDimensionPx OrElse height < options.MinImageDimensionPx Then
                                Return New ImageInspectResult With {
                                    .Status = ImageInspectStatus.SkippedSmall
                                }
                            End If
                        End If

                        ' CMYK 対策（ImageFlags に CMYK フラグ）
                        Dim isCmyk As Boolean = IsCmykColorSpace(img)
                        ' The CMYK check comes before the extension branches. A CMYK JPEG
                        ' therefore stays JPEG, redrawn on white at quality 92, while a CMYK image
                        ' of any other format becomes PNG.
                        If isCmyk Then
                            ' RGB に再レンダリング
                            rawBytesWork = RenderToRgbBytes(img, ext = "jpg", 92)
                            If ext <> "jpg" Then ext = "png"
                            note = AppendNote(note, "CMYKからRGBへ変換")
                        ElseIf ext = "tif" OrElse ext = "tiff" OrElse ext = "bmp" Then
                            ' TIFF / BMP は Web 表示用に PNG へ変換
                            rawBytesWork = RenderToRgbBytes(img, False, 92)
                            ' The extension is set to match the PNG bytes just produced; width and
                            ' height stay valid because the redraw keeps the original pixel size.
                            ext = "png"
                            note = AppendNote(note, "Web表示用にPNGへ変換")
                        ElseIf String.IsNullOrEmpty(ext) Then
                            ' With no hint and no signature match, the format GDI+ detected
                            ' decides; JPEG, PNG and GIF keep their original bytes untouched.
                            ext = InferExtensionFromImageFormat(img.RawFormat)
                            If String.IsNullOrEmpty(ext) Then
                                ' Any other format, such as an icon, is redrawn so the bytes match
                                ' the png label.
                                rawBytesWork = RenderToRgbBytes(img, False, 92)
                                ext = "png"
                                note = AppendNote(note, "Web表示用にPNGへ変換")
                            End If
                        End If

                        ' The hash is taken over the final working bytes, so two sources that
                        ' convert to identical output count as duplicates.
                        Dim hash As String = ComputeSha256Hex(rawBytesWork)

                        ' 重複排除
                        If options.ExcludeDuplicateImages AndAlso seenHashes IsNot Nothing Then
                            ' The first occurrence of a hash is accepted and recorded; later ones
                            ' are skipped without a warning. The hash is recorded before the
                            ' thumbnail is built, so it stays in the set even if a later step
                            ' throws.
                            If seenHashes.Contains(hash) Then
                                Return New ImageInspectResult With {
                                    .Status = ImageInspectStatus.SkippedDuplicate
                                }
                            End If
                            seenHashes.Add(hash)
                        End If

                        ' The thumbnail is drawn from the already decoded image, so rawBytesWork
                        ' need not be decoded a second time; the new bitmap then belongs to the
                        ' item.
                        thumbnail = CreateThumbnailFromImage(img, ThumbnailMaxDimension)

                        ' New items start selected, and FileSizeBytes reflects the converted bytes
                        ' rather than the input length.
                        Dim item As New ExtractedImageItem With {
                            .IsSelected = True,
                            .SourceFilePath = sourceFilePath,
                            .SourceFileName = sourceFileName,
                            .LocationLabel = locationLabel,
                            .OriginalFileName = originalFileName,
                            .Extension = ext,
                            .Width = width,
                            .Height = height,
                            .FileSizeBytes = rawBytesWork.Length,
                            .Sha256Hash = hash,
                            .RawBytes = rawBytesWork,
                            .Thumbnail = thumbnail,
                            .Notes = note
                        }

                        Return New ImageInspectResult With {
                            .Status = ImageInspectStatus.Accepted,
                            .Item = item
                        }
                    End Using
                End Using
            Catch ex As Exception
                ' Only a thumbnail created before the failure needs disposing here; the decoded
                ' image and the stream are released by their Using blocks.
                If thumbnail IsNot Nothing Then thumbnail.Dispose()
                Return New ImageInspectResult With {
                    .Status = ImageInspectStatus.SkippedUnsupported,
                    .WarningMessage = $"{sourceFileName} ({originalFileName}): 画像のデコードに失敗したためスキップしました ({ex.Message})。"
                }
            End Try
        End Function

        ''' <summary>
        ''' 書き出し直前の最終処理（リサイズ・CMYK→RGB・フォーマット変換・JPEG 品質）を行う。
        ''' </summary>
        Public Function PrepareBytesForExport(item As ExtractedImageItem,
                                               options As ExtractOptions) As ExportImageData

            ' An item without bytes cannot be exported, so this throws instead of returning a
            ' result.
            If item Is Nothing OrElse item.RawBytes Is Nothing OrElse item.RawBytes.Length = 0 Then
                Throw New ArgumentException("画像データが空です。", NameOf(item))
            End If

            Dim sourceExt As String = NormalizeExtension(item.Extension)

            ' 出力拡張子の決定
            Dim targetExt As String = sourceExt
            Dim needsFormatConvert As Boolean = False
            ' Forced modes always set the target extension and flag a conversion only when the
            ' source differs. Auto keeps the source extension, falls back to png when it is empty,
            ' and never flags a conversion.
            Select Case options.OutputFormatMode
                Case ImageOutputFormatMode.ForceJpeg
                    targetExt = "jpg"
                    needsFormatConvert = (sourceExt <> "jpg")
                Case ImageOutputFormatMode.ForcePng
                    targetExt = "png"
                    needsFormatConvert = (sourceExt <> "png")
                Case Else
                    ' Auto
                    targetExt = If(String.IsNullOrEmpty(sourceExt), "png", sourceExt)
            End Select

            ' リサイズ判定
            Dim shouldResize As Boolean = options.ResizeOnExport AndAlso
                                           options.MaxExportWidthPx >= 64 AndAlso
                                           item.Width > options.MaxExportWidthPx

            ' Resizing needs the option on, a limit of at least 64 pixels and a stored width above
            ' that limit; height plays no part. When neither resizing nor conversion is needed,
            ' the stored bytes are returned as they are, without decoding.
            If Not shouldResize AndAlso Not needsFormatConvert Then
                ' そのまま書き出し
                Return New ExportImageData With {
                    .Bytes = item.RawBytes,
                    .Extension = targetExt,
                    .Width = item.Width,
                    .Height = item.Height,
                    .WasResized = False,
                    .WasFormatConverted = False
                }
            End If

            ' 再エンコード（JPEG なら背景を白で埋めて品質を指定。PNG なら透過を維持）
            Using ms As New MemoryStream(item.RawBytes)
                Using img As Image = Image.FromStream(ms, useEmbeddedColorManagement:=True, validateImageData:=False)
                    Dim targetWidth As Integer = img.Width
                    Dim targetHeight As Integer = img.Height
                    ' The width is checked again on the decoded image; if it does not exceed the
                    ' limit, shouldResize is cleared so WasResized reports what happened. Height
                    ' keeps the aspect ratio: 2000x1500 with a limit of 800 becomes 800x600.
                    If shouldResize AndAlso img.Width > options.MaxExportWidthPx Then
                        targetWidth = options.MaxExportWidthPx
                        targetHeight = Math.Max(1, CInt(img.Height * (CDbl(targetWidth) / img.Width)))
                    Else
                        shouldResize = False
                    End If

                    ' 書き出しは常に 24bppRgb（JPEG）または 32bppArgb（PNG）で
                    Dim useJpeg As Boolean = (targetExt = "jpg")
                    ' JPEG has no alpha, so it is drawn on a 24-bit canvas filled white; every
                    ' other target goes to a 32-bit canvas cleared to transparent so alpha
                    ' survives.
                    Dim bmpFormat As PixelFormat = If(useJpeg, PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb)

                    Using bmp As New Bitmap(targetWidth, targetHeight, bmpFormat)
                        ' Output is fixed at 96 DPI, whatever the source's resolution.
                        bmp.SetResolution(96, 96)
                        Using g As Graphics = Graphics.FromImage(bmp)
                            g.CompositingMode = CompositingMode.SourceOver
                            g.CompositingQuality = CompositingQuality.HighQuality
                            g.InterpolationMode = InterpolationMode.HighQualityBicubic
                            g.SmoothingMode = SmoothingMode.HighQuality
                            g.PixelOffsetMode = PixelOffsetMode.HighQuality
                            If useJpeg Then
                                g.Clear(Color.White)
                            Else
                                g.Clear(Color.Transparent)
                            End If
                            Using resizeAttrs As New ImageAttributes()
                                ' Mirroring pixels beyond the edges keeps high-quality bicubic
                                ' sampling from pulling transparent or dark pixels into the
                                ' borders.
                                resizeAttrs.SetWrapMode(WrapMode.TileFlipXY)
                                g.DrawImage(img, New Rectangle(0, 0, targetWidth, targetHeight),
                                            0, 0, img.Width, img.Height, GraphicsUnit.Pixel, resizeAttrs)
                            End Using
                        End Using

                        Dim result As Byte()
                        If useJpeg Then
                            ' Quality is clamped to the range 50 to 100, so 30 becomes 50 and 120
                            ' becomes 100.
                            Dim q As Long = Math.Max(50L, Math.Min(100L, options.JpegQuality))
                            result = EncodeJpeg(bmp, q)
                        Else
                            result = EncodePng(bmp)
                            ' Every non-JPEG target is written as PNG. A GIF source in Auto mode
                            ' that needed resizing therefore comes out as png, which
                            ' GetExportExtension predicts as well.
                            targetExt = "png"
                        End If

                        Return New ExportImageData With {
                            .Bytes = result,
                            .Extension = targetExt,
                            .Width = targetWidth,
                            .Height = targetHeight,
                            .WasResized = shouldResize,
                            .WasFormatConverted = needsFormatConvert
                        }
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>
        ''' 指定オプションで書き出すときの最終拡張子を返す。
        ''' </summary>
        Public Function GetExportExtension(item As ExtractedImageItem, options As ExtractOptions) As String
            ' Null options fall back to a fresh ExtractOptions, so the defaults decide.
            Dim op As ExtractOptions = If(options, New ExtractOptions())
            Select Case op.OutputFormatMode
                Case ImageOutputFormatMode.ForceJpeg
                    Return "jpg"
                Case ImageOutputFormatMode.ForcePng
                    Return "png"
                Case Else
                    ' Auto mode mirrors PrepareBytesForExport without decoding. A null item or a
                    ' missing extension gives png, and resizing anything but a JPEG gives png
                    ' because the non-JPEG re-encode path writes PNG.
                    Dim src As String = If(item Is Nothing, String.Empty, NormalizeExtension(item.Extension))
                    Dim ext As String = If(String.IsNullOrEmpty(src), "png", src)
                    If item IsNot Nothing AndAlso op.ResizeOnExport AndAlso op.MaxExportWidthPx >= 64 AndAlso
                       item.Width > op.MaxExportWidthPx AndAlso ext <> "jpg" Then
                        Return "png"
                    End If
                    Return ext
            End Select
        End Function

        ''' <summary>
        ''' プレビュー用に元画像（CMYK 変換済みの原画）を返す。Bitmap のコピーを返却する。
        ''' </summary>
        Public Function CreatePreviewImage(rawBytes As Byte()) As Image
            ' Empty input gives Nothing rather than an exception; bytes that cannot be decoded
            ' still throw from Image.FromStream.
            If rawBytes Is Nothing OrElse rawBytes.Length = 0 Then
                Return Nothing
            End If
            Using ms As New MemoryStream(rawBytes)
                Using img As Image = Image.FromStream(ms, useEmbeddedColorManagement:=True, validateImageData:=False)
                    ' The copy lets the stream be disposed, since an image loaded by
                    ' Image.FromStream needs its stream for its whole lifetime; the caller owns
                    ' the returned bitmap and must dispose it.
                    Return New Bitmap(img)
                End Using
            End Using
        End Function

        ''' <summary>
        ''' バイト列の SHA-256 を 16 進文字列で返す。
        ''' </summary>
        Public Shared Function ComputeSha256Hex(data As Byte()) As String
            ' Null or empty data yields an empty string instead of a digest.
            If data Is Nothing OrElse data.Length = 0 Then Return String.Empty
            Using sha As SHA256 = SHA256.Create()
                Dim hash As Byte() = sha.ComputeHash(data)
                Dim sb As New System.Text.StringBuilder(hash.Length * 2)
                For Each b As Byte In hash
                    ' Each byte becomes two lowercase hex digits, giving a 64-character string for
                    ' the 32-byte digest.
                    sb.Append(b.ToString("x2"))
                Next
                Return sb.ToString()
            End Using
        End Function

        ''' <summary>
        ''' マジックバイトから拡張子を推定する（壊れた ext 属性の救済等に利用）。
        ''' </summary>
        Public Shared Function DetectExtensionFromMagicBytes(data As Byte()) As String
            ' Fewer than 4 bytes cannot match any signature. The WebP and EMF checks read further,
            ' so they guard their own lengths.
            If data Is Nothing OrElse data.Length < 4 Then Return String.Empty

            ' Checks run in order and the first match returns; shorter signatures, such as the
            ' two-byte bmp one, read only the bytes they need.
            If data(0) = &HFF AndAlso data(1) = &HD8 AndAlso data(2) = &HFF Then Return "jpg"
            If data.Length >= 8 AndAlso data(0) = &H89 AndAlso data(1) = &H50 AndAlso
               data(2) = &H4E AndAlso data(3) = &H47 Then Return "png"
            If data(0) = &H47 AndAlso data(1) = &H49 AndAlso data(2) = &H46 AndAlso data(3) = &H38 Then Return "gif"
            If data(0) = &H42 AndAlso data(1) = &H4D Then Return "bmp"
            If (data(0) = &H49 AndAlso data(1) = &H49 AndAlso data(2) = &H2A AndAlso data(3) = &H0) OrElse
               (data(0) = &H4D AndAlso data(1) = &H4D AndAlso data(2) = &H0 AndAlso data(3) = &H2A) Then Return "tif"
            ' The webp test needs 12 bytes because it compares a second signature at offsets 8 to
            ' 11; a match makes InspectAndCreateItem skip the image.
            If data.Length >= 12 AndAlso data(0) = &H52 AndAlso data(1) = &H49 AndAlso
               data(2) = &H46 AndAlso data(3) = &H46 AndAlso data(8) = &H57 AndAlso
               data(9) = &H45 AndAlso data(10) = &H42 AndAlso data(11) = &H50 Then Return "webp"
            ' Placeable WMF key, and EMF header record with its " EMF" signature at offset 40.
            If data(0) = &HD7 AndAlso data(1) = &HCD AndAlso data(2) = &HC6 AndAlso data(3) = &H9A Then Return "wmf"
            If data.Length >= 44 AndAlso data(0) = &H1 AndAlso data(1) = &H0 AndAlso data(2) = &H0 AndAlso data(3) = &H0 AndAlso
               data(40) = &H20 AndAlso data(41) = &H45 AndAlso data(42) = &H4D AndAlso data(43) = &H46 Then Return "emf"

            ' With no match the result is empty, and InspectAndCreateItem keeps the normalized
            ' hint.
            Return String.Empty
        End Function

        ''' <summary>
        ''' Whitespace is trimmed before any leading dots, so " .JPEG" becomes "jpeg" and then jpg.
        ''' </summary>
        Private Shared Function NormalizeExtension(ext As String) As String
            If String.IsNullOrWhiteSpace(ext) Then Return String.Empty
            Dim e As String = ext.Trim().TrimStart("."c).ToLowerInvariant()
            If e = "jpeg" Then Return "jpg"
            If e = "tiff" Then Return "tif"
            Return e
        End Function

        Private Shared Function InferExtensionFromImageFormat(fmt As System.Drawing.Imaging.ImageFormat) As String
            ' Any format other than JPEG, PNG or GIF gives an empty string, and the caller redraws it
            ' as PNG.
            If fmt Is Nothing Then Return String.Empty
            ' ImageFormat.Equals compares the formats' GUIDs, so this matches whatever decoder
            ' produced the image.
            If fmt.Equals(System.Drawing.Imaging.ImageFormat.Jpeg) Then Return "jpg"
            If fmt.Equals(System.Drawing.Imaging.ImageFormat.Png) Then Return "png"
            If fmt.Equals(System.Drawing.Imaging.ImageFormat.Gif) Then Return "gif"
            Return String.Empty
        End Function

        ''' <summary>
        ''' A YCCK flag is treated the same as CMYK, so InspectAndCreateItem redraws both to RGB.
        ''' </summary>
        Private Shared Function IsCmykColorSpace(img As Image) As Boolean
            ' ImageFlags: 0x0020 = ColorSpaceCmyk, 0x0100 = ColorSpaceYcck
            Dim flags As Integer = img.Flags
            ' GDI+ の ImageFlags で CMYK 関連フラグを検知（実装寄り）
            Return (flags And &H20) <> 0 OrElse (flags And &H100) <> 0
        End Function

        ''' <summary>
        ''' The redraw keeps the source's pixel size, so callers can keep the width and height read
        ''' earlier; only the DPI is reset to 96.
        ''' </summary>
        Private Shared Function RenderToRgbBytes(img As Image, useJpeg As Boolean, jpegQuality As Long) As Byte()
            ' image を RGB で再描画し、指定フォーマットでエンコードする
            Dim pf As PixelFormat = If(useJpeg, PixelFormat.Format24bppRgb, PixelFormat.Format32bppArgb)
            Using bmp As New Bitmap(img.Width, img.Height, pf)
                bmp.SetResolution(96, 96)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.CompositingQuality = CompositingQuality.HighQuality
                    g.InterpolationMode = InterpolationMode.HighQualityBicubic
                    g.SmoothingMode = SmoothingMode.HighQuality
                    If useJpeg Then
                        g.Clear(Color.White)
                    Else
                        g.Clear(Color.Transparent)
                    End If
                    ' Drawing into a rectangle scales the image to exactly these pixel bounds, so
                    ' a source DPI other than 96 does not shrink or enlarge it.
                    g.DrawImage(img, New Rectangle(0, 0, img.Width, img.Height))
                End Using
                If useJpeg Then
                    Return EncodeJpeg(bmp, jpegQuality)
                Else
                    Return EncodePng(bmp)
                End If
            End Using
        End Function

        ''' <summary>
        ''' Any failure to load, measure or draw becomes Nothing, which InspectAndCreateItem reports
        ''' as an unsupported vector image.
        ''' </summary>
        Private Shared Function TryRasterizeMetafileToPng(rawBytes As Byte()) As Byte()
            Try
                Using ms As New MemoryStream(rawBytes)
                    Using meta As New System.Drawing.Imaging.Metafile(ms)
                        Dim w As Integer = meta.Width
                        Dim h As Integer = meta.Height
                        If w <= 0 OrElse h <= 0 Then Return Nothing

                        ' メタファイルは解像度やDPI設定で極端に大きいサイズになることがあるため、
                        ' PNG レンダリングの安全性のため最大1600pxにリサイズする
                        Const maxSide As Integer = 1600
                        ' Scaling keeps the aspect ratio and uses the tighter of the two limits:
                        ' 4000x2000 gives a scale of 0.4 and a 1600x800 bitmap. Smaller metafiles
                        ' keep their size and are never scaled up.
                        If w > maxSide OrElse h > maxSide Then
                            Dim scale As Double = Math.Min(CDbl(maxSide) / w, CDbl(maxSide) / h)
                            w = Math.Max(1, CInt(w * scale))
                            h = Math.Max(1, CInt(h * scale))
                        End If

                        Using bmp As New Bitmap(w, h, PixelFormat.Format32bppArgb)
                            Using g As Graphics = Graphics.FromImage(bmp)
                                ' The white fill means transparent areas of the metafile come out
                                ' white in the PNG.
                                g.Clear(Color.White)
                                g.SmoothingMode = SmoothingMode.HighQuality
                                g.InterpolationMode = InterpolationMode.HighQualityBicubic
                                g.DrawImage(meta, New Rectangle(0, 0, w, h))
                            End Using
                            Return EncodePng(bmp)
                        End Using
                    End Using
                End Using
            Catch
                Return Nothing
            End Try
        End Function

        Private Shared Function CreateThumbnailFromImage(src As Image, maxSide As Integer) As System.Drawing.Bitmap
            ' アスペクト維持して最大辺に収める
            Dim ratio As Double = Math.Min(CDbl(maxSide) / Math.Max(1, src.Width), CDbl(maxSide) / Math.Max(1, src.Height))
            If ratio > 1.0 Then ratio = 1.0
            Dim w As Integer = Math.Max(1, CInt(src.Width * ratio))
            Dim h As Integer = Math.Max(1, CInt(src.Height * ratio))

            ' The canvas is always a maxSide square whatever the image's shape; the white fill
            ' pads the unused area, and the light border frames it.
            Dim thumb As New Bitmap(maxSide, maxSide, PixelFormat.Format32bppArgb)
            Try
                Using g As Graphics = Graphics.FromImage(thumb)
                    g.Clear(Color.White)
                    g.CompositingQuality = CompositingQuality.HighQuality
                    g.InterpolationMode = InterpolationMode.HighQualityBicubic
                    g.SmoothingMode = SmoothingMode.HighQuality
                    Dim ox As Integer = (maxSide - w) \ 2
                    Dim oy As Integer = (maxSide - h) \ 2
                    g.DrawImage(src, New Rectangle(ox, oy, w, h))
                    Using pen As New Pen(Color.FromArgb(226, 232, 240))
                        g.DrawRectangle(pen, 0, 0, maxSide - 1, maxSide - 1)
                    End Using
                End Using
                Return thumb
            Catch
                ' On failure the bitmap is disposed before rethrowing, because the caller never
                ' receives it.
                thumb.Dispose()
                Throw
            End Try
        End Function

        Private Shared Function EncodeJpeg(bmp As System.Drawing.Bitmap, quality As Long) As Byte()
            ' The encoder is looked up by format GUID; without one, Save falls back to the default
            ' JPEG settings and the requested quality is not applied.
            Dim codec As Imaging.ImageCodecInfo = Imaging.ImageCodecInfo.GetImageEncoders().
                                                  FirstOrDefault(Function(c) c.FormatID = Imaging.ImageFormat.Jpeg.Guid)
            Using ms As New MemoryStream()
                If codec IsNot Nothing Then
                    Using params As New Imaging.EncoderParameters(1)
                        params.Param(0) = New Imaging.EncoderParameter(Imaging.Encoder.Quality, quality)
                        bmp.Save(ms, codec, params)
                    End Using
                Else
                    bmp.Save(ms, Imaging.ImageFormat.Jpeg)
                End If
                ' ToArray copies the written bytes, so the result outlives the disposed stream.
                Return ms.ToArray()
            End Using
        End Function

        Private Shared Function EncodePng(bmp As System.Drawing.Bitmap) As Byte()
            Using ms As New MemoryStream()
                bmp.Save(ms, Imaging.ImageFormat.Png)
                Return ms.ToArray()
            End Using
        End Function

        ''' <summary>
        ''' Notes are joined with " / ", so an empty existing note gives just the added text, and
        ''' "A" plus "B" gives "A / B".
        ''' </summary>
        Private Shared Function AppendNote(existing As String, added As String) As String
            If String.IsNullOrWhiteSpace(existing) Then Return added
            Return existing & " / " & added
        End Function

    End Class

End Namespace
