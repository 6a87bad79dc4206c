Imports System.IO
Imports System.Text
Imports System.Threading
Imports DocAssetExtractor.Models
Imports UglyToad.PdfPig
Imports UglyToad.PdfPig.Content
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.DocumentLayoutAnalysis
Imports UglyToad.PdfPig.DocumentLayoutAnalysis.PageSegmenter
Imports UglyToad.PdfPig.DocumentLayoutAnalysis.ReadingOrderDetector
Imports UglyToad.PdfPig.Exceptions
Imports UglyToad.PdfPig.Fonts
Imports UglyToad.PdfPig.Tokens

Namespace Services

    ''' <summary>
    ''' PDF ファイルを PdfPig で開き、ページごとのテキスト行(見出し推定用の文字サイズ比・段落区切り付き)と
    ''' 埋め込み画像を抽出する。
    ''' </summary>
    Public Class PdfExtractService

        ''' <summary>
        ''' The image inspector that decides for each extracted image whether it is kept or skipped
        ''' as small, duplicate or unsupported; it is set once by the constructor and shared by
        ''' every document this instance reads.
        ''' </summary>
        Private ReadOnly _imageProcessor As ImageProcessorService

        ' 行間がページの通常の行送りのこの倍率を超えたら段落の区切りとみなす。
        Private Const ParagraphGapFactor As Double = 1.3

        ' 同じ行とみなすベースラインのずれ(文字サイズに対する割合)。
        Private Const SameLineToleranceFactor As Double = 0.5

        ' ページを段・テキストボックスに分ける。左右・上下の空きが最も多い文字サイズ(1 文字分)を超えるところで分け、
        ' 箇条書きの記号と本文の間や行間のような狭い空きでは分けない。
        Private Shared ReadOnly PageSegmenter As New RecursiveXYCut(New RecursiveXYCut.RecursiveXYCutOptions() With {
            .DominantFontWidthFunc = Function(letters) GetMostCommonSize(letters.Select(Function(l) l.PointSize)),
            .DominantFontHeightFunc = Function(letters) GetMostCommonSize(letters.Select(Function(l) l.PointSize))
        })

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

            ' The result is created before the Try so that every path returns this one object: the
            ' format and general catches only fill ErrorMessage and ErrorDetail and fall through
            ' to the Return, and only cancellation leaves as an exception.
            Dim docResult As New ExtractedDocumentResult() With {
                .SourceFilePath = filePath,
                .SourceFileName = Path.GetFileName(filePath),
                .SourceType = DocumentSourceType.Pdf
            }

            Try
                ' 他のプロセスが書き込み中でも読めるように FileShare.ReadWrite で開く。
                Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    ' The nested Using blocks dispose the document first and then the stream, on
                    ' success and on any exception.
                    Using document As PdfDocument = PdfDocument.Open(fs)
                        ct.ThrowIfCancellationRequested()

                        ' 読み取れずにスキップしたページも含めた総ページ数。
                        docResult.PageOrSlideCount = document.NumberOfPages

                        ' Lines are kept with their own letter size until every page is read,
                        ' because the body size they are compared with comes from the whole
                        ' document.
                        Dim lines As New List(Of Tuple(Of ContentBlock, Double))   ' (行ブロック, 行の文字サイズ)
                        ' Only letters of words that survived the whitespace filter are counted,
                        ' so drawn spaces never affect the body size.
                        Dim letterSizes As New List(Of Double)                           ' 文書内の全文字のサイズ

                        ' Pages are numbered from 1.
                        For pageNo As Integer = 1 To document.NumberOfPages
                            ct.ThrowIfCancellationRequested()
                            ' This label names the page in warnings and is handed to the image
                            ' inspector.
                            Dim pageLabel As String = "ページ" & pageNo.ToString()

                            Dim words As List(Of Word)
                            Dim spaceLetters As List(Of Letter)
                            Dim images As List(Of IPdfImage)
                            ' 読み取れないページは警告を残してスキップし、ファイル全体は失敗にしない。
                            ' (ページ内容の解析失敗は PdfPig では InvalidOperationException になる)
                            Try
                                ' All three reads share one Try, so a failure in any of them skips
                                ' both the text and the images of the page. Exception types other
                                ' than the three filtered ones go to the outer catches and fail
                                ' the whole file.
                                Dim pdfPage As Page = document.GetPage(pageNo)
                                words = pdfPage.GetWords().Where(Function(w) Not String.IsNullOrWhiteSpace(w.Text)).ToList()
                                ' 単語に含まれない、ページに描かれた空白文字(半角・全角スペース)。
                                spaceLetters = pdfPage.Letters.Where(Function(l) l.Value.Length > 0 AndAlso String.IsNullOrWhiteSpace(l.Value)).ToList()
                                images = pdfPage.GetImages().ToList()
                            Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse
                                                        TypeOf ex Is PdfDocumentFormatException OrElse
                                                        TypeOf ex Is InvalidFontFormatException
                                ' After Continue For the page adds no letter sizes, lines or
                                ' images, but it is still counted in PageOrSlideCount.
                                docResult.Warnings.Add($"{docResult.SourceFileName} ({pageLabel}): ページの内容を読み取れなかったため、このページをスキップしました（詳細: {ex.Message}）。")
                                Continue For
                            End Try

                            ' 本文サイズ推定のため、文書全体の文字サイズを集める。
                            letterSizes.AddRange(words.SelectMany(Function(w) w.Letters).Select(Function(l) l.PointSize))

                            ' First and last line flags inside these blocks are relative to this
                            ' page only.
                            lines.AddRange(BuildPageLines(words, spaceLetters, pageNo))

                            ' --- ページ内画像の取り込み ---
                            ExtractPageImages(images, pageNo, pageLabel, filePath, docResult, options, seenHashes,
                                              skippedSmall, skippedDuplicate, skippedUnsupported, ct)
                        Next

                        ' 本文サイズ = 文書内で最も多い文字サイズ。各行の文字サイズ比を見出し推定に使う。
                        Dim bodySize As Double = If(letterSizes.Count > 0, GetMostCommonSize(letterSizes), 0)
                        ' Example: with a body size of 10.5pt, a line whose most common size is
                        ' 15.75pt gets a ratio of 1.5. When the document has no letters at all,
                        ' bodySize stays 0 and FontSizeRatio is not set on any line.
                        For Each ln In lines
                            If bodySize > 0 Then ln.Item1.FontSizeRatio = ln.Item2 / bodySize
                            docResult.RawBlocks.Add(ln.Item1)
                        Next
                    End Using
                End Using

            Catch ex As OperationCanceledException
                ' 取得済みの画像を破棄してから再送出する
                docResult.DisposeImages()
                ' Images already taken from earlier pages are disposed above before the exception
                ' is rethrown unchanged.
                Throw
            Catch ex As PdfDocumentEncryptedException
                docResult.ErrorMessage = "PDF ファイルがパスワード保護されているため読み込めません。"
                docResult.ErrorDetail = ex.Message
            Catch ex As PdfDocumentFormatException
                ' PDF ヘッダーや相互参照表が見つからない(別形式のファイル・破損)場合はここに到達する。
                docResult.ErrorMessage = "PDF ファイルとして読み取れませんでした。拡張子だけ .pdf に変えた別形式のファイルか、壊れている可能性があります。"
                docResult.ErrorDetail = ex.Message
            Catch ex As Exception
                ' Catch clauses are tested in order, so this one only receives exceptions the
                ' earlier clauses did not take. Images and skip counts gathered before the failure
                ' stay in the result.
                docResult.ErrorMessage = "PDF ファイルの内容を読み取れなかったため、抽出できませんでした。"
                docResult.ErrorDetail = ex.Message
            End Try

            ' The skip counters were passed ByRef down to ExtractPageImages, so increments made
            ' there reach the caller's variables even when the result carries an error.
            Return docResult
        End Function

        ' ----------------------------------------------------------------------
        '   テキスト行
        ' ----------------------------------------------------------------------

        ''' <summary>
        ''' ページの単語を PdfPig のレイアウト解析でテキストブロック(段・テキストボックス)に分け、
        ''' ブロックを読み順に、ブロック内の行を上から下の順に並べて、行ブロックと行の文字サイズを返す。
        ''' ブロックの先頭行と、通常の行送りより明らかに広い間隔の後の行には段落区切りを付ける。
        ''' </summary>
        Private Shared Function BuildPageLines(words As List(Of Word), spaceLetters As List(Of Letter), pageNo As Integer) As List(Of Tuple(Of ContentBlock, Double))
            Dim result As New List(Of Tuple(Of ContentBlock, Double))
            ' A page with no words yields no lines, so no block on it is marked first or last
            ' line.
            If words.Count = 0 Then Return result

            ' 読み順のブロックごとに、ベースラインが近い単語を同じ行にまとめて上から下へ並べる。
            Dim lineGroups As New List(Of List(Of Word))
            ' gaps runs parallel to lineGroups, one entry per line; the index i later reads both
            ' lists in step.
            Dim gaps As New List(Of Double?)   ' 同じブロック内の前の行とのベースライン間隔(ブロック先頭行は Nothing)
            ' RecursiveXYCut splits the words into blocks, and the reading-order detector then
            ' orders those blocks.
            Dim layoutBlocks As IEnumerable(Of TextBlock) = UnsupervisedReadingOrderDetector.Instance.Get(PageSegmenter.GetBlocks(words))
            For Each layoutBlock As TextBlock In layoutBlocks
                ' Lines never merge across blocks: current stays Nothing until this block has
                ' opened its first line, even if an earlier block ended on the same baseline.
                Dim blockStart As Integer = lineGroups.Count
                ' PDF Y grows upward, so descending baseline order walks from the top of the block
                ' down. Each word is compared with the first word of the current line, within half
                ' of its own most common size. Example: 10pt letters give a 5pt tolerance;
                ' baselines 700 and 696 share a line, while 700 and 688 start a new line with a
                ' gap of 12.
                For Each w As Word In layoutBlock.TextLines.SelectMany(Function(l) l.Words).OrderByDescending(Function(x) GetBaseline(x))
                    Dim current As List(Of Word) = If(lineGroups.Count > blockStart, lineGroups(lineGroups.Count - 1), Nothing)
                    If current IsNot Nothing AndAlso
                       Math.Abs(GetBaseline(current(0)) - GetBaseline(w)) <= GetMostCommonSize(w.Letters.Select(Function(l) l.PointSize)) * SameLineToleranceFactor Then
                        current.Add(w)
                    Else
                        ' Because of the descending sort, a recorded gap is positive; the first
                        ' line of a block records Nothing.
                        gaps.Add(If(current Is Nothing, CType(Nothing, Double?), GetBaseline(current(0)) - GetBaseline(w)))
                        lineGroups.Add(New List(Of Word) From {w})
                    End If
                Next
            Next

            ' 通常の行送り = ブロック内で隣り合う行のベースライン間隔で最も多いもの(0.5pt 単位、同数なら狭い方)。
            Dim usualGap As Double = 0
            ' Example: gaps 12.1, 12.2, 11.9 and 24.0 round to keys 12, 12, 12 and 24, so usualGap
            ' is 12 and only gaps above 15.6 break a paragraph. Math.Round rounds halves to even
            ' by default, so 12.25 gives key 12. usualGap is worked out separately for each page.
            If gaps.Any(Function(g) g.HasValue) Then
                usualGap = gaps.Where(Function(g) g.HasValue).GroupBy(Function(g) Math.Round(g.Value * 2) / 2) _
                               .OrderByDescending(Function(grp) grp.Count()).ThenBy(Function(grp) grp.Key) _
                               .First().Key
            End If

            ' Grouping was done by baseline, so each line is sorted again below by its left edge.
            For i As Integer = 0 To lineGroups.Count - 1
                ' 行内は左から右へ。
                Dim lineWords As List(Of Word) = lineGroups(i).OrderBy(Function(w) w.BoundingBox.Left).ToList()
                ' IsPageFirstLine marks the first line in reading order, which is not necessarily
                ' the topmost line of the page.
                Dim block As New ContentBlock() With {
                    .Kind = ContentBlockKind.Paragraph,
                    .Text = JoinLineWords(lineWords, spaceLetters),
                    .IsFromPdf = True,
                    .PageOrSlideNumber = pageNo,
                    .IsPageFirstLine = (i = 0),
                    .IsPageLastLine = (i = lineGroups.Count - 1),
                    .HasParagraphBreakBefore = Not gaps(i).HasValue OrElse gaps(i).Value > usualGap * ParagraphGapFactor
                }
                ' The size stored with a line is the most common letter size within that line, so
                ' a few larger letters do not change it.
                result.Add(Tuple.Create(block, GetMostCommonSize(lineWords.SelectMany(Function(w) w.Letters).Select(Function(l) l.PointSize))))
            Next
            Return result
        End Function

        ''' <summary>
        ''' 単語を結合する。単語の間にページが描いた空白文字があればその文字(全角スペースは全角のまま)を、
        ''' なければ半角スペースを入れる。描かれた空白のない日本語の文字どうしの境目にはスペースを入れない。
        ''' </summary>
        Private Shared Function JoinLineWords(lineWords As List(Of Word), spaceLetters As List(Of Letter)) As String
            Dim sb As New StringBuilder()
            Dim previous As Word = Nothing
            For Each w As Word In lineWords
                Dim t As String = w.Text.Trim()
                If t.Length = 0 Then Continue For
                If sb.Length > 0 Then
                    ' 前の単語の最後の文字と、この単語の最初の文字の間に同じ行で描かれた空白文字。
                    Dim prevLetter As Letter = previous.Letters(previous.Letters.Count - 1)
                    ' spaceLetters holds the whole page, so spaces are kept only if they start
                    ' strictly between the two words on X and lie within half of this word's first
                    ' letter size on Y. Several drawn spaces are kept in X order, giving one
                    ' character each.
                    Dim drawn As String = String.Concat(spaceLetters _
                        .Where(Function(l) l.StartBaseLine.X > prevLetter.StartBaseLine.X AndAlso l.StartBaseLine.X < w.Letters(0).StartBaseLine.X AndAlso
                                           Math.Abs(l.StartBaseLine.Y - GetBaseline(w)) <= w.Letters(0).PointSize * SameLineToleranceFactor) _
                        .OrderBy(Function(l) l.StartBaseLine.X).Select(Function(l) l.Value))
                    ' Example: "日本" followed by "語" with no drawn space gives "日本語", while "PDF"
                    ' followed by "ファイル" gives "PDF ファイル" because 'F' is not Japanese.
                    If drawn.Length > 0 Then
                        sb.Append(drawn)
                    ElseIf Not (IsJapaneseChar(sb(sb.Length - 1)) AndAlso IsJapaneseChar(t(0))) Then
                        sb.Append(" "c)
                    End If
                End If
                sb.Append(t)
                previous = w
            Next
            Return sb.ToString()
        End Function

        ''' <summary>ひらがな・カタカナ・漢字・和文記号・全角文字か判定する。</summary>
        Private Shared Function IsJapaneseChar(ch As Char) As Boolean
            ' AscW gives one UTF-16 code unit, so each half of a surrogate pair falls outside
            ' every range and counts as not Japanese. The first range also includes U+3000, the
            ' ideographic space.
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
            ' The baseline is taken from the word's first letter only.
            Return w.Letters(0).StartBaseLine.Y
        End Function

        ''' <summary>最も多い文字サイズ(pt)。0.1pt 単位に丸めて数え、同数なら小さい方。</summary>
        Private Shared Function GetMostCommonSize(sizes As IEnumerable(Of Double)) As Double
            ' Example: sizes 10.02, 9.98 and 12 round to 10.0, 10.0 and 12.0, giving 10.0; on a
            ' tie between 10 and 12 the smaller one wins. First throws on an empty sequence, which
            ' is why ExtractDocument checks letterSizes.Count before calling this.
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
                                      ByRef skippedUnsupported As Integer,
                                      ct As CancellationToken)

            ' The index counts every image on the page, skipped ones included, so a name such as
            ' page3_image2 always gives the image's position.
            For index As Integer = 1 To images.Count
                ct.ThrowIfCancellationRequested()
                Dim pdfImage As IPdfImage = images(index - 1)
                Dim baseName As String = $"page{pageNo}_image{index}"

                Dim rawBytes As Byte() = Nothing
                ' The extension is chosen from the filter before any bytes are read, and it also
                ' selects the read path below.
                Dim extension As String = If(IsDctEncoded(pdfImage), ".jpg", ".png")
                ' 読み取れない(データが壊れた)画像はこの画像だけをスキップし、ページとファイルの残りは続ける。
                Try
                    ' JPEG bytes are copied as stored. Every other image goes through TryGetPng,
                    ' and a False result leaves rawBytes as Nothing.
                    If extension = ".jpg" Then
                        rawBytes = pdfImage.RawMemory.ToArray()
                    Else
                        Dim pngBytes As Byte() = Nothing
                        If pdfImage.TryGetPng(pngBytes) Then rawBytes = pngBytes
                    End If
                Catch ex As Exception
                    ' 下で JPEG / PNG として取り出せない画像と同じく扱う。
                End Try
                Dim originalFileName As String = baseName & extension

                ' A read exception, a failed PNG conversion and empty data all end here and are
                ' counted as unsupported.
                If rawBytes Is Nothing OrElse rawBytes.Length = 0 Then
                    skippedUnsupported += 1
                    docResult.Warnings.Add($"{docResult.SourceFileName} ({originalFileName}): この画像は JPEG / PNG として取り出せない形式のため、スキップしました。")
                    Continue For
                End If

                ' The same seenHashes set reaches every image of every page, so an image is
                ' checked against whatever earlier calls recorded in it.
                Dim inspect As ImageInspectResult = _imageProcessor.InspectAndCreateItem(
                    rawBytes, originalFileName, extension, sourceFilePath,
                    docResult.SourceFileName, pageLabel, options, seenHashes)

                ' Only Accepted adds the item to the result, and only SkippedUnsupported adds the
                ' inspector's warning; a status not listed here is passed over.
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

        ''' <summary>画像の唯一のフィルターが DCTDecode(JPEG)か判定する。インライン画像ではキーが /F になる。</summary>
        Private Shared Function IsDctEncoded(pdfImage As IPdfImage) As Boolean
            Dim filterToken As IToken = Nothing
            ' Inline images abbreviate Filter to F, so both keys are tried, and an image with no
            ' filter is not treated as JPEG.
            If pdfImage.ImageDictionary Is Nothing OrElse Not (pdfImage.ImageDictionary.TryGet(NameToken.Filter, filterToken) OrElse
                                                                pdfImage.ImageDictionary.TryGet(NameToken.F, filterToken)) Then Return False
            Dim filterArray As ArrayToken = TryCast(filterToken, ArrayToken)
            ' A single-element array is unwrapped. A chain such as [/FlateDecode /DCTDecode] stays
            ' an array and gives False, so that image takes the PNG path.
            If filterArray IsNot Nothing AndAlso filterArray.Length = 1 Then filterToken = filterArray(0)
            Dim filterName As NameToken = TryCast(filterToken, NameToken)
            Return filterName IsNot Nothing AndAlso (filterName.Data = "DCTDecode" OrElse filterName.Data = "DCT")
        End Function

    End Class

End Namespace
