Imports System.IO
Imports System.Text
Imports System.Threading
Imports DocAssetExtractor.Models
Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.Content
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Exceptions
Imports UglyToad.PdfPig.Fonts
Imports UglyToad.PdfPig.Tokens

Namespace Services

    ''' <summary>
    ''' PDF ファイルを PdfPig で開き、ページごとのテキスト行(見出し推定用の文字サイズ比・段落区切り付き)と
    ''' 埋め込み画像を抽出する。
    ''' </summary>
    Public Class PdfExtractService

        Private ReadOnly _imageProcessor As ImageProcessorService

        ' 行間がページの通常の行送りのこの倍率を超えたら段落の区切りとみなす。
        Private Const ParagraphGapFactor As Double = 1.3

        ' 同じ行とみなすベースラインのずれ(文字サイズに対する割合)。
        Private Const SameLineToleranceFactor As Double = 0.5

        Public Sub New(imageProcessor As ImageProcessorService)
            _imageProcessor = imageProcessor
        End Sub

        ''' <summary>
        ''' PDF ファイルを開き、各ページのテキスト行と画像を抽出する。
        ''' </summary>
        ''' <exception cref="OperationCanceledException">キャンセル発生(呼び出し側が破棄処理を行う)</exception>
        Public Function ExtractDocument(filePath As String, options As ExtractOptions,
                                        seenHashes As HashSet(Of String),
                                        ByRef skippedSmall As Integer,
                                        ByRef skippedDuplicate As Integer,
                                        ByRef skippedUnsupported As Integer,
                                        ct As CancellationToken) As ExtractedDocumentResult

            Dim docResult As New ExtractedDocumentResult() With {
                .SourceFilePath = filePath,
                .SourceFileName = Path.GetFileName(filePath),
                .SourceType = DocumentSourceType.Pdf
            }

            Try
                ' 他のプロセスが書き込み中でも読めるように FileShare.ReadWrite で開く。
                Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using document As PdfDocument = PdfDocument.Open(fs)
                        ct.ThrowIfCancellationRequested()

                        ' 読み取れずにスキップしたページも含めた総ページ数。
                        docResult.PageOrSlideCount = document.NumberOfPages

                        Dim lines As New List(Of Tuple(Of ContentBlock, Double))   ' (行ブロック, 行の文字サイズ)
                        Dim letterSizes As New List(Of Double)                           ' 文書内の全文字のサイズ

                        For pageNo As Integer = 1 To document.NumberOfPages
                            ct.ThrowIfCancellationRequested()
                            Dim pageLabel As String = "ページ" & pageNo.ToString()

                            Dim words As List(Of Word)
                            Dim images As List(Of IPdfImage)
                            ' 読み取れないページは警告を残してスキップし、ファイル全体は失敗にしない。
                            ' (ページ内容の解析失敗は PdfPig では InvalidOperationException になる)
                            Try
                                Dim pdfPage As Page = document.GetPage(pageNo)
                                words = pdfPage.GetWords().Where(Function(w) Not String.IsNullOrWhiteSpace(w.Text)).ToList()
                                images = pdfPage.GetImages().ToList()
                            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse
                                                        TypeOf ex Is PdfDocumentFormatException OrElse
                                                        TypeOf ex Is InvalidFontFormatException
                                docResult.Warnings.Add($"{docResult.SourceFileName} ({pageLabel}): ページの内容を読み取れなかったため、このページをスキップしました（詳細: {ex.Message}）。")
                                Continue For
                            End Try

                            ' 本文サイズ推定のため、文書全体の文字サイズを集める。
                            letterSizes.AddRange(words.SelectMany(Function(w) w.Letters).Select(Function(l) l.PointSize))

                            lines.AddRange(BuildPageLines(words, pageNo))

                            ' --- ページ内画像の取り込み ---
                            ExtractPageImages(images, pageNo, pageLabel, filePath, docResult, options, seenHashes,
                                              skippedSmall, skippedDuplicate, skippedUnsupported)
                        Next

                        ' 本文サイズ = 文書内で最も多い文字サイズ。各行の文字サイズ比を見出し推定に使う。
                        Dim bodySize As Double = If(letterSizes.Count > 0, GetMostCommonSize(letterSizes), 0)
                        For Each ln In lines
                            If bodySize > 0 Then ln.Item1.FontSizeRatio = ln.Item2 / bodySize
                            docResult.RawBlocks.Add(ln.Item1)
                        Next
                    End Using
                End Using

            Catch ex As OperationCanceledException
                ' 取得済みの画像を破棄してから再送出する
                docResult.DisposeImages()
                Throw
            Catch ex As PdfDocumentEncryptedException
                docResult.ErrorMessage = "PDF ファイルがパスワード保護されているため読み込めません。"
                docResult.ErrorDetail = ex.Message
            Catch ex As PdfDocumentFormatException
                ' PDF ヘッダーや相互参照表が見つからない(別形式のファイル・破損)場合はここに到達する。
                docResult.ErrorMessage = "PDF ファイルとして読み取れませんでした。拡張子だけ .pdf に変えた別形式のファイルか、壊れている可能性があります。"
                docResult.ErrorDetail = ex.Message
            Catch ex As Exception
                docResult.ErrorMessage = "PDF ファイルの内容を読み取れなかったため、抽出できませんでした。"
                docResult.ErrorDetail = ex.Message
            End Try

            Return docResult
        End Function

        ' ----------------------------------------------------------------------
        '   テキスト行
        ' ----------------------------------------------------------------------

        ''' <summary>
        ''' ページの単語をベースラインで行にまとめ、上から下の順に行ブロックと行の文字サイズを返す。
        ''' ページ先頭行と、通常の行送りより明らかに広い間隔の後の行には段落区切りを付ける。
        ''' </summary>
        Private Shared Function BuildPageLines(words As List(Of Word), pageNo As Integer) As List(Of Tuple(Of ContentBlock, Double))
            Dim result As New List(Of Tuple(Of ContentBlock, Double))
            If words.Count = 0 Then Return result

            ' 上から下へ並べ、ベースラインが近い単語を同じ行にまとめる。
            Dim lineGroups As New List(Of List(Of Word))
            For Each w As Word In words.OrderByDescending(Function(x) GetBaseline(x))
                Dim current As List(Of Word) = If(lineGroups.Count > 0, lineGroups(lineGroups.Count - 1), Nothing)
                If current IsNot Nothing AndAlso
                   Math.Abs(GetBaseline(current(0)) - GetBaseline(w)) <= GetMostCommonSize(w.Letters.Select(Function(l) l.PointSize)) * SameLineToleranceFactor Then
                    current.Add(w)
                Else
                    lineGroups.Add(New List(Of Word) From {w})
                End If
            Next

            ' 隣り合う行のベースライン間隔。
            Dim gaps As New List(Of Double)
            For i As Integer = 1 To lineGroups.Count - 1
                gaps.Add(GetBaseline(lineGroups(i - 1)(0)) - GetBaseline(lineGroups(i)(0)))
            Next
            ' 通常の行送り = 隣り合う行のベースライン間隔で最も多いもの(0.5pt 単位、同数なら狭い方)。
            Dim usualGap As Double = 0
            If gaps.Count > 0 Then
                usualGap = gaps.GroupBy(Function(g) Math.Round(g * 2) / 2) _
                               .OrderByDescending(Function(grp) grp.Count()).ThenBy(Function(grp) grp.Key) _
                               .First().Key
            End If

            For i As Integer = 0 To lineGroups.Count - 1
                ' 行内は左から右へ。
                Dim lineWords As List(Of Word) = lineGroups(i).OrderBy(Function(w) w.BoundingBox.Left).ToList()
                Dim block As New ContentBlock() With {
                    .Kind = ContentBlockKind.Paragraph,
                    .Text = JoinLineWords(lineWords),
                    .IsFromPdf = True,
                    .PageOrSlideNumber = pageNo,
                    .IsPageFirstLine = (i = 0),
                    .IsPageLastLine = (i = lineGroups.Count - 1),
                    .HasParagraphBreakBefore = (i = 0) OrElse gaps(i - 1) > usualGap * ParagraphGapFactor
                }
                result.Add(Tuple.Create(block, GetMostCommonSize(lineWords.SelectMany(Function(w) w.Letters).Select(Function(l) l.PointSize))))
            Next
            Return result
        End Function

        ''' <summary>単語を半角スペースで結合する。日本語の文字どうしの境目にはスペースを入れない。</summary>
        Private Shared Function JoinLineWords(lineWords As List(Of Word)) As String
            Dim sb As New StringBuilder()
            For Each w As Word In lineWords
                Dim t As String = w.Text.Trim()
                If t.Length = 0 Then Continue For
                If sb.Length > 0 AndAlso Not (IsJapaneseChar(sb(sb.Length - 1)) AndAlso IsJapaneseChar(t(0))) Then
                    sb.Append(" "c)
                End If
                sb.Append(t)
            Next
            Return sb.ToString()
        End Function

        ''' <summary>ひらがな・カタカナ・漢字・和文記号・全角文字か判定する。</summary>
        Private Shared Function IsJapaneseChar(ch As Char) As Boolean
            Dim code As Integer = AscW(ch)
            Return (code >= &H3000 AndAlso code <= &H30FF) OrElse   ' 和文記号・ひらがな・カタカナ
                   (code >= &H31F0 AndAlso code <= &H31FF) OrElse   ' カタカナ拡張
                   (code >= &H3400 AndAlso code <= &H4DBF) OrElse   ' CJK 統合漢字拡張A
                   (code >= &H4E00 AndAlso code <= &H9FFF) OrElse   ' CJK 統合漢字
                   (code >= &HF900 AndAlso code <= &HFAFF) OrElse   ' CJK 互換漢字
                   (code >= &HFF00 AndAlso code <= &HFFEF)          ' 全角英数・半角カナ
        End Function

        ''' <summary>単語先頭文字のベースライン(Y 座標)。</summary>
        Private Shared Function GetBaseline(w As Word) As Double
            Return w.Letters(0).StartBaseLine.Y
        End Function

        ''' <summary>最も多い文字サイズ(pt)。0.1pt 単位に丸めて数え、同数なら小さい方。</summary>
        Private Shared Function GetMostCommonSize(sizes As IEnumerable(Of Double)) As Double
            Return sizes.GroupBy(Function(size) Math.Round(size, 1)) _
                        .OrderByDescending(Function(g) g.Count()).ThenBy(Function(g) g.Key) _
                        .First().Key
        End Function

        ' ----------------------------------------------------------------------
        '   画像
        ' ----------------------------------------------------------------------

        ''' <summary>
        ''' ページの画像を出現順に取り込む。JPEG(DCTDecode)はファイル内のバイト列のまま、
        ''' それ以外は PdfPig で PNG に変換して検査に渡す。
        ''' </summary>
        Private Sub ExtractPageImages(images As List(Of IPdfImage),
                                      pageNo As Integer,
                                      pageLabel As String,
                                      sourceFilePath As String,
                                      docResult As ExtractedDocumentResult,
                                      options As ExtractOptions,
                                      seenHashes As HashSet(Of String),
                                      ByRef skippedSmall As Integer,
                                      ByRef skippedDuplicate As Integer,
                                      ByRef skippedUnsupported As Integer)

            For index As Integer = 1 To images.Count
                Dim pdfImage As IPdfImage = images(index - 1)
                Dim baseName As String = $"page{pageNo}_image{index}"

                Dim rawBytes As Byte() = Nothing
                Dim extension As String
                If IsDctEncoded(pdfImage) Then
                    rawBytes = pdfImage.RawMemory.ToArray()
                    extension = ".jpg"
                Else
                    Dim pngBytes As Byte() = Nothing
                    If pdfImage.TryGetPng(pngBytes) Then rawBytes = pngBytes
                    extension = ".png"
                End If
                Dim originalFileName As String = baseName & extension

                If rawBytes Is Nothing OrElse rawBytes.Length = 0 Then
                    skippedUnsupported += 1
                    docResult.Warnings.Add($"{docResult.SourceFileName} ({originalFileName}): この画像は JPEG / PNG として取り出せない形式のため、スキップしました。")
                    Continue For
                End If

                Dim inspect As ImageInspectResult = _imageProcessor.InspectAndCreateItem(
                    rawBytes, originalFileName, extension, sourceFilePath,
                    docResult.SourceFileName, pageLabel, options, seenHashes)

                Select Case inspect.Status
                    Case ImageInspectStatus.Accepted
                        docResult.Images.Add(inspect.Item)
                    Case ImageInspectStatus.SkippedSmall
                        skippedSmall += 1
                    Case ImageInspectStatus.SkippedDuplicate
                        skippedDuplicate += 1
                    Case ImageInspectStatus.SkippedUnsupported
                        skippedUnsupported += 1
                        If Not String.IsNullOrWhiteSpace(inspect.WarningMessage) Then
                            docResult.Warnings.Add(inspect.WarningMessage)
                        End If
                End Select
            Next
        End Sub

        ''' <summary>画像の唯一のフィルターが DCTDecode(JPEG)か判定する。</summary>
        Private Shared Function IsDctEncoded(pdfImage As IPdfImage) As Boolean
            Dim filterToken As IToken = Nothing
            If pdfImage.ImageDictionary Is Nothing OrElse Not pdfImage.ImageDictionary.TryGet(NameToken.Filter, filterToken) Then Return False
            Dim filterArray As ArrayToken = TryCast(filterToken, ArrayToken)
            If filterArray IsNot Nothing AndAlso filterArray.Length = 1 Then filterToken = filterArray(0)
            Dim filterName As NameToken = TryCast(filterToken, NameToken)
            Return filterName IsNot Nothing AndAlso (filterName.Data = "DCTDecode" OrElse filterName.Data = "DCT")
        End Function

    End Class

End Namespace
