' Cleans the text blocks extracted from each document and renders them as plain text and as an
' HTML fragment. RebuildBundleOutputs drives the work: for each document without an error it runs
' CleanDocumentBlocks, then GeneratePlainText and GenerateCleanHtml, and then joins the
' per-document results into the bundle's combined outputs. CleanDocumentBlocks applies its steps
' in a fixed order: basic normalization, page-number and header/footer removal, Japanese space
' normalization, PDF heading estimation, broken-line merging, and symbol-bullet detection. The
' compiled regexes are shared read-only fields, and the methods keep no other state.
' BuildStyledPreviewHtml wraps a fragment in a styled standalone page.
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports DocAssetExtractor.Models

Namespace Services

    ''' <summary>
    ''' 抽出後のテキスト整形サービス
    ''' </summary>
    Public Class TextCleanupService

        ''' <summary>
        ''' Removes zero-width characters, the soft hyphen, the BOM and C0 control characters, but
        ''' spares tab, LF and CR (U+0009, U+000A, U+000D), so line structure survives.
        ''' </summary>
        Private Shared ReadOnly InvisibleCharRegex As Regex = New Regex("[\u200B-\u200F\uFEFF\u00AD\u0000-\u0008\u000B\u000C\u000E-\u001F]", RegexOptions.Compiled)
        ''' <summary>
        ''' Maps the no-break space and typographic spaces to an ASCII space; the ideographic space
        ''' U+3000 is left for NormalizeJapaneseSpacesInText.
        ''' </summary>
        Private Shared ReadOnly SpecialSpaceRegex As Regex = New Regex("[\u00A0\u2000-\u200A\u202F\u205F]", RegexOptions.Compiled)
        Private Shared ReadOnly PageNumDigitsOnlyRegex As Regex = New Regex("^\s*\d{1,4}\s*$", RegexOptions.Compiled)
        ''' <summary>
        ''' Matches a number of 1–4 digits with dash-like or bar marks on both sides, e.g. "- 12 -"
        ''' or "— 3 —".
        ''' </summary>
        Private Shared ReadOnly PageNumDecoratedRegex As Regex = New Regex("^\s*[-–—―‐＝=~・•·\|]+\s*\d{1,4}\s*[-–—―‐＝=~・•·\|]+\s*$", RegexOptions.Compiled)
        Private Shared ReadOnly PageNumFractionRegex As Regex = New Regex("^\s*\d{1,4}\s*/\s*\d{1,4}\s*$", RegexOptions.Compiled)
        ''' <summary>
        ''' Matches forms such as "p.5", "Page 5 of 9", "P 3/10" and "第3ページ"; the whole line must be
        ''' the page label.
        ''' </summary>
        Private Shared ReadOnly PageNumKeywordRegex As Regex = New Regex("^\s*(?:(?:[Pp]\.?|[Pp]age)\s*\d{1,4}(?:\s*(?:of|/)\s*\d{1,4})?|第?\s*\d{1,4}\s*(?:ページ|頁))\s*$", RegexOptions.Compiled)
        Private Shared ReadOnly PageNumBracketedRegex As Regex = New Regex("^\s*[\(\[（【]\s*\d{1,4}\s*[\)\]）】]\s*$", RegexOptions.Compiled)
        ''' <summary>
        ''' The lookarounds keep the neighbouring Japanese characters and remove only the ASCII
        ''' spaces between them, so "日本 語" becomes "日本語"; ideographic spaces are not touched here.
        ''' </summary>
        Private Shared ReadOnly JpBetweenAsciiSpacesRegex As Regex = New Regex("(?<=[\p{IsHiragana}\p{IsKatakana}\p{IsCJKUnifiedIdeographs}ー々〆〇、。！？「」『』（）【】《》〈〉：；・])[ ]+(?=[\p{IsHiragana}\p{IsKatakana}\p{IsCJKUnifiedIdeographs}ー々〆〇、。！？「」『』（）【】《》〈〉：；・])", RegexOptions.Compiled)
        Private Shared ReadOnly SpaceBeforeJpPunctRegex As Regex = New Regex("[ \u3000]+(?=[、。！？）」』】》〉：；])", RegexOptions.Compiled)
        Private Shared ReadOnly SpaceAfterJpOpenBracketRegex As Regex = New Regex("(?<=[（「『【《〈])[ \u3000]+", RegexOptions.Compiled)
        Private Shared ReadOnly MultiSpacesRegex As Regex = New Regex("[ \t]{2,}", RegexOptions.Compiled)
        Private Shared ReadOnly MultiFullWidthSpacesRegex As Regex = New Regex("\u3000{2,}", RegexOptions.Compiled)
        Private Shared ReadOnly DistributedFullWidthSpacingRegex As Regex = New Regex("^([\p{IsHiragana}\p{IsKatakana}\p{IsCJKUnifiedIdeographs}ー々]\u3000){2,}[\p{IsHiragana}\p{IsKatakana}\p{IsCJKUnifiedIdeographs}ー々]$", RegexOptions.Compiled)
        ''' <summary>
        ''' A broad bullet test (symbols, dashes, "1." "1)" "(1)" in ASCII or full-width digits,
        ''' circled ①–⑳) that is used only to stop a line from being merged into the line before it.
        ''' </summary>
        Private Shared ReadOnly BulletStartRegex As Regex = New Regex("^\s*([・●○■□◆◇▶▷►▸★☆※•▪▫‣➤➣➢\-−‐–—]|(?:\d{1,2}|[０-９]{1,2})[\.\)．\）]|[\(\（](?:\d{1,2}|[０-９]{1,2})[\)\）]|[①-⑳])\s*(.+)$", RegexOptions.Compiled)
        ''' <summary>
        ''' A narrower, symbols-only bullet set used by the final pass to turn a paragraph into a
        ''' ListItem; dashes and numbered forms are not converted.
        ''' </summary>
        Private Shared ReadOnly SimpleSymbolBulletRegex As Regex = New Regex("^\s*[・●○■□◆◇▶▷►▸•▪▫‣➤➣➢]\s*(.+)$", RegexOptions.Compiled)
        ''' <summary>
        ''' Matches a "label: value" start such as "Price: 500": 1–18 characters with no space,
        ''' colon or Japanese comma or period, then a colon in either width, then a value.
        ''' </summary>
        Private Shared ReadOnly LabelValueLineRegex As Regex = New Regex("^[^\s：:。、]{1,18}[：:]\s*\S+", RegexOptions.Compiled)
        ''' <summary>
        ''' Whole-line heading shapes: "第3章", "【…】" with up to 28 characters inside, a symbol-led
        ''' short title, or "1. Title" with no Japanese comma or period.
        ''' </summary>
        Private Shared ReadOnly JapaneseHeadingPatternRegex As Regex = New Regex("^(?:第[0-9０-９一二三四五六七八九十]+[章節項部]|【[^】]{1,28}】|[■◆●▼★]\s*[^。、]{2,32}|[0-9０-９]{1,2}[\.．]\s*[^。、]{2,30})$", RegexOptions.Compiled)

        ''' <summary>
        ''' バンドルの CleanedBlocks / CleanedPlainText / CleanHtml を再構築する
        ''' </summary>
        Public Sub RebuildBundleOutputs(bundle As ExtractedBundle, options As ExtractOptions)
            ' A null bundle is ignored; null options fall back to a default ExtractOptions.
            If bundle Is Nothing Then Return
            Dim opt As ExtractOptions = If(options, New ExtractOptions())

            For Each doc In bundle.Documents
                ' Documents with an error keep their previous outputs and are left out of the
                ' combined text below.
                If doc.HasError Then Continue For
                Dim isPdf As Boolean = (doc.SourceType = DocumentSourceType.Pdf)
                doc.CleanedBlocks = CleanDocumentBlocks(doc.RawBlocks, isPdf, doc.PageOrSlideCount, opt)
                doc.CleanedPlainText = GeneratePlainText(doc.CleanedBlocks)
                doc.CleanHtml = GenerateCleanHtml(doc.CleanedBlocks)
            Next

            ' One successful document is copied as-is with no banner; banners and separators
            ' appear only when there are two or more.
            Dim successfulDocs = bundle.Documents.Where(Function(d) Not d.HasError).ToList()
            If successfulDocs.Count = 0 Then
                bundle.CombinedPlainText = String.Empty
                bundle.CombinedCleanHtml = String.Empty
            ElseIf successfulDocs.Count = 1 Then
                bundle.CombinedPlainText = successfulDocs(0).CleanedPlainText
                bundle.CombinedCleanHtml = successfulDocs(0).CleanHtml
            Else
                Dim sbTxt = New StringBuilder()
                Dim sbHtml = New StringBuilder()

                For i = 0 To successfulDocs.Count - 1
                    Dim doc = successfulDocs(i)

                    ' CleanedPlainText does not end in a newline, so the first AppendLine ends its
                    ' last line and the second leaves one blank line before the next banner.
                    If i > 0 Then
                        sbTxt.AppendLine()
                        sbTxt.AppendLine()
                        sbHtml.AppendLine()
                    End If

                    sbTxt.Append("========== ").Append(doc.SourceFileName).AppendLine(" ==========")
                    sbTxt.AppendLine()
                    sbTxt.Append(doc.CleanedPlainText)

                    ' The file name goes inside an HTML comment, so it is escaped in case a "--"
                    ' pair closes the comment early.
                    sbHtml.Append("<!-- === ").Append(EscapeHtmlComment(doc.SourceFileName)).AppendLine(" === -->")
                    sbHtml.Append(doc.CleanHtml)
                Next

                ' TrimEnd drops any trailing whitespace left after the last document.
                bundle.CombinedPlainText = sbTxt.ToString().TrimEnd()
                bundle.CombinedCleanHtml = sbHtml.ToString().TrimEnd()
            End If
        End Sub

        ''' <summary>
        ''' 生ブロックをクリーニングする
        ''' </summary>
        Public Function CleanDocumentBlocks(rawBlocks As IReadOnlyList(Of ContentBlock),
                                            isPdfSource As Boolean,
                                            pageOrSlideCount As Integer,
                                            options As ExtractOptions) As List(Of ContentBlock)

            Dim cleaned As New List(Of ContentBlock)()
            ' Null or empty input gives a new empty list, never Nothing.
            If rawBlocks Is Nothing OrElse rawBlocks.Count = 0 Then Return cleaned

            Dim working As New List(Of ContentBlock)(rawBlocks.Count)

            For Each blk In rawBlocks
                If blk Is Nothing Then Continue For
                ' Later steps change Text and Kind on the result of Clone, not on the raw block
                ' reference passed in.
                Dim c = blk.Clone()
                c.Text = BasicNormalizeText(c.Text)
                ' Blocks that are blank after normalization are dropped here, so every later step
                ' sees non-blank text.
                If String.IsNullOrWhiteSpace(c.Text) Then Continue For
                working.Add(c)
            Next

            If working.Count = 0 Then Return cleaned

            If options.RemovePageNumberLines Then
                Dim repeatedHeaders As HashSet(Of String) = Nothing
                Dim repeatedFooters As HashSet(Of String) = Nothing

                ' Header/footer detection runs only for PDFs of three or more pages, and only when
                ' page-number removal is enabled.
                If isPdfSource AndAlso pageOrSlideCount >= 3 Then
                    DetectRepeatedHeaderFooter(working, pageOrSlideCount, repeatedHeaders, repeatedFooters)
                End If

                Dim filtered As New List(Of ContentBlock)(working.Count)
                For Each blk In working
                    If IsRemovablePageNumberBlock(blk, isPdfSource) Then Continue For
                    ' A repeated string is removed only where it is the page's first line (last
                    ' line for footers), compared by exact trimmed text; the same text elsewhere
                    ' in the body is kept.
                    If isPdfSource AndAlso repeatedHeaders IsNot Nothing AndAlso blk.IsPageFirstLine AndAlso repeatedHeaders.Contains(blk.Text.Trim()) Then Continue For
                    If isPdfSource AndAlso repeatedFooters IsNot Nothing AndAlso blk.IsPageLastLine AndAlso repeatedFooters.Contains(blk.Text.Trim()) Then Continue For
                    filtered.Add(blk)
                Next
                working = filtered
            End If

            If options.NormalizeJapaneseSpaces Then
                For Each blk In working
                    blk.Text = NormalizeJapaneseSpacesInText(blk.Text)
                Next
                ' Space normalization can empty a block (for example one that held only spaces),
                ' so the list is filtered again.
                working = working.Where(Function(b) Not String.IsNullOrWhiteSpace(b.Text)).ToList()
            End If

            ' Only Paragraph blocks are re-typed, and this runs before MergeBrokenLines, which
            ' joins only Paragraph pairs, so a block found to be a heading is never merged into
            ' its neighbours.
            If isPdfSource AndAlso options.AutoDetectPdfHeadings Then
                For i = 0 To working.Count - 1
                    Dim blk = working(i)
                    If blk.Kind = ContentBlockKind.Paragraph Then
                        Dim k = EstimatePdfHeadingKind(blk)
                        If k <> ContentBlockKind.Paragraph Then
                            blk.Kind = k
                        End If
                    End If
                Next
            End If

            If isPdfSource AndAlso options.JoinBrokenPdfLines Then
                working = MergeBrokenLines(working)
            End If

            ' This pass checks each block's own IsFromPdf flag, not isPdfSource, and runs after
            ' merging, so a bullet line keeps the continuation lines already joined to it.
            For Each blk In working
                If blk.IsFromPdf AndAlso blk.Kind = ContentBlockKind.Paragraph Then
                    ' Because "." does not match a newline, only a bullet followed by single-line
                    ' text matches; a block spanning several lines stays a paragraph.
                    Dim m = SimpleSymbolBulletRegex.Match(blk.Text)
                    If m.Success Then
                        Dim content = m.Groups(1).Value.Trim()
                        ' Text such as "・ " can match, with the space as the captured group, yet
                        ' trims to nothing; such a block is left unchanged.
                        If content.Length > 0 Then
                            blk.Kind = ContentBlockKind.ListItem
                            blk.Text = content
                        End If
                    End If
                End If
            Next

            Return working
        End Function

        ''' <summary>プレーンテキスト生成</summary>
        Public Function GeneratePlainText(blocks As IReadOnlyList(Of ContentBlock)) As String
            If blocks Is Nothing OrElse blocks.Count = 0 Then Return String.Empty

            Dim sb = New StringBuilder()
            ' Set only by blocks that are actually written, so a skipped blank block does not
            ' break a run of list items.
            Dim prevWasListItem = False

            For i = 0 To blocks.Count - 1
                Dim blk = blocks(i)
                Dim t = If(blk.Text, String.Empty).Trim()
                If String.IsNullOrEmpty(t) Then Continue For

                ' Consecutive list items are separated by one newline and everything else by a
                ' blank line: [Heading1 "A", ListItem "x", ListItem "y", Paragraph "z"] gives "■
                ' A\n\n・x\n・y\n\nz".
                If sb.Length > 0 Then
                    If blk.Kind = ContentBlockKind.ListItem AndAlso prevWasListItem Then
                        sb.AppendLine()
                    Else
                        sb.AppendLine()
                        sb.AppendLine()
                    End If
                End If

                Select Case blk.Kind
                    Case ContentBlockKind.Heading1
                        sb.Append("■ ").Append(t) : prevWasListItem = False
                    Case ContentBlockKind.Heading2
                        sb.Append("▼ ").Append(t) : prevWasListItem = False
                    Case ContentBlockKind.Heading3
                        ' Heading3 and ListItem share the "・" prefix, so in plain text they differ
                        ' only in the line spacing set above.
                        sb.Append("・").Append(t) : prevWasListItem = False
                    Case ContentBlockKind.ListItem
                        sb.Append("・").Append(t) : prevWasListItem = True
                    Case Else
                        sb.Append(t) : prevWasListItem = False
                End Select
            Next

            Return sb.ToString()
        End Function

        ''' <summary>クレンジング済み HTML 断片生成</summary>
        Public Function GenerateCleanHtml(blocks As IReadOnlyList(Of ContentBlock)) As String
            If blocks Is Nothing OrElse blocks.Count = 0 Then Return String.Empty

            Dim sb = New StringBuilder()
            ' Tracks whether a <ul> is open, so that a run of consecutive ListItems shares one
            ' list and any other block closes it first.
            Dim openUl = False

            For Each blk In blocks
                Dim t = If(blk.Text, String.Empty).Trim()
                If String.IsNullOrEmpty(t) Then Continue For

                If blk.Kind = ContentBlockKind.ListItem Then
                    If Not openUl Then sb.AppendLine("<ul>") : openUl = True
                    sb.Append("  <li>").Append(EncodeHtmlWithLineBreaks(t)).AppendLine("</li>")
                Else
                    If openUl Then sb.AppendLine("</ul>") : openUl = False

                    Select Case blk.Kind
                        ' Heading levels are shifted down one tag: Heading1 becomes h2, Heading2
                        ' becomes h3, Heading3 becomes h4.
                        Case ContentBlockKind.Heading1
                            sb.Append("<h2>").Append(EncodeHtmlWithLineBreaks(t)).AppendLine("</h2>")
                        Case ContentBlockKind.Heading2
                            sb.Append("<h3>").Append(EncodeHtmlWithLineBreaks(t)).AppendLine("</h3>")
                        Case ContentBlockKind.Heading3
                            sb.Append("<h4>").Append(EncodeHtmlWithLineBreaks(t)).AppendLine("</h4>")
                        Case Else
                            sb.Append("<p>").Append(EncodeHtmlWithLineBreaks(t)).AppendLine("</p>")
                    End Select
                End If
            Next

            ' Closes a list that runs to the last block; without it the fragment would end with an
            ' unclosed <ul>.
            If openUl Then sb.AppendLine("</ul>")

            Return sb.ToString().TrimEnd()
        End Function

        ''' <summary>HTML プレビュー用フルドキュメント生成</summary>
        Public Shared Function BuildStyledPreviewHtml(cleanHtmlFragment As String) As String
            ' A blank fragment is replaced by a placeholder message; a non-blank fragment is
            ' inserted as-is, with no further encoding.
            Dim body As String = If(String.IsNullOrWhiteSpace(cleanHtmlFragment),
                                     "<p class=""empty"">左ペインに PDF / Word(.docx) / PowerPoint(.pptx) ファイルをドラッグ＆ドロップして「抽出を実行」を押してください。</p>",
                                     cleanHtmlFragment)

            Dim sb = New StringBuilder()
            sb.AppendLine("<!DOCTYPE html>")
            sb.AppendLine("<html lang=""ja"">")
            sb.AppendLine("<head>")
            sb.AppendLine("<meta charset=""utf-8"" />")
            sb.AppendLine("<meta http-equiv=""X-UA-Compatible"" content=""IE=edge"" />")
            sb.AppendLine("<style>")
            ' Styles only the elements GenerateCleanHtml emits (h2–h4, p, ul, li) plus the
            ' placeholder's "empty" class.
            sb.AppendLine("body { font-family: 'Yu Gothic UI', 'Meiryo', sans-serif; color: #1E293B; background: #FFFFFF; margin: 20px 24px; line-height: 1.85; font-size: 14px; }")
            sb.AppendLine("h2 { color: #1B3A5C; font-size: 19px; border-left: 4px solid #2563EB; padding: 4px 0 4px 10px; margin: 24px 0 12px 0; background: #F8FAFC; }")
            sb.AppendLine("h3 { color: #1B3A5C; font-size: 16px; border-bottom: 1px solid #E2E8F0; padding-bottom: 4px; margin: 18px 0 10px 0; }")
            sb.AppendLine("h4 { color: #334155; font-size: 14.5px; margin: 14px 0 8px 0; }")
            sb.AppendLine("p { margin: 0 0 12px 0; }")
            sb.AppendLine("ul { margin: 6px 0 14px 0; padding-left: 22px; }")
            sb.AppendLine("li { margin-bottom: 5px; }")
            sb.AppendLine(".empty { color: #64748B; text-align: center; padding: 48px 16px; background: #F8FAFC; border: 1px dashed #E2E8F0; border-radius: 6px; }")
            sb.AppendLine("</style>")
            sb.AppendLine("</head>")
            sb.AppendLine("<body>")
            sb.AppendLine(body)
            sb.AppendLine("</body>")
            sb.AppendLine("</html>")
            Return sb.ToString()
        End Function

#Region "Private Helpers"

        Private Shared Function BasicNormalizeText(input As String) As String
            If String.IsNullOrEmpty(input) Then Return String.Empty
            ' Line endings become LF first, because every later split and the <br> conversion look
            ' only for LF.
            Dim text = input.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf)
            text = InvisibleCharRegex.Replace(text, String.Empty)
            text = SpecialSpaceRegex.Replace(text, " ")
            ' Trim also removes leading and trailing newlines, so a block cannot start or end with
            ' an empty line.
            Return text.Trim()
        End Function

        Private Shared Function NormalizeJapaneseSpacesInText(input As String) As String
            If String.IsNullOrEmpty(input) Then Return String.Empty
            ' Works line by line, so the whole-line regexes (^…$) see one line at a time.
            Dim lines() = input.Split(New String() {vbLf}, StringSplitOptions.None)

            For i = 0 To lines.Length - 1
                Dim line = lines(i).Trim(" "c, ChrW(&H3000), ControlChars.Tab)
                If DistributedFullWidthSpacingRegex.IsMatch(line) Then line = line.Replace(ChrW(&H3000), String.Empty)
                line = MultiFullWidthSpacesRegex.Replace(line, " ")
                line = MultiSpacesRegex.Replace(line, " ")
                line = JpBetweenAsciiSpacesRegex.Replace(line, String.Empty)
                line = SpaceBeforeJpPunctRegex.Replace(line, String.Empty)
                line = SpaceAfterJpOpenBracketRegex.Replace(line, String.Empty)
                lines(i) = line.Trim(" "c, ChrW(&H3000), ControlChars.Tab)
            Next

            ' Lines that end up empty are dropped, so blank lines inside a block disappear.
            Return String.Join(vbLf, lines.Where(Function(l) Not String.IsNullOrEmpty(l)))
        End Function

        Private Shared Function IsRemovablePageNumberBlock(blk As ContentBlock, isPdfSource As Boolean) As Boolean
            ' Only paragraphs of at most 28 characters are candidates; headings and list items are
            ' never removed as page numbers.
            If blk.Kind <> ContentBlockKind.Paragraph Then Return False
            Dim t = blk.Text.Trim()
            If t.Length = 0 OrElse t.Length > 28 Then Return False
            If PageNumDecoratedRegex.IsMatch(t) Then Return True
            If PageNumFractionRegex.IsMatch(t) Then Return True
            If PageNumKeywordRegex.IsMatch(t) Then Return True
            ' Bare digits such as "12" are removed only from PDFs, where they may sit anywhere; a
            ' bracketed "(7)" must also be a page's first or last line. A Word paragraph "12" is
            ' kept.
            If isPdfSource Then
                If PageNumDigitsOnlyRegex.IsMatch(t) Then Return True
                If (blk.IsPageFirstLine OrElse blk.IsPageLastLine) AndAlso PageNumBracketedRegex.IsMatch(t) Then Return True
            End If
            Return False
        End Function

        Private Shared Sub DetectRepeatedHeaderFooter(blocks As List(Of ContentBlock), pageCount As Integer, ByRef repeatedHeaders As HashSet(Of String), ByRef repeatedFooters As HashSet(Of String))
            Dim headerCounts = New Dictionary(Of String, Integer)(StringComparer.Ordinal)
            Dim footerCounts = New Dictionary(Of String, Integer)(StringComparer.Ordinal)

            For Each blk In blocks
                Dim t = blk.Text.Trim()
                ' Only trimmed texts of 1–50 characters are counted; a block that is both the
                ' first and last line of its page counts toward both tables.
                If t.Length = 0 OrElse t.Length > 50 Then Continue For
                If blk.IsPageFirstLine Then
                    Dim headerCount = 0
                    headerCounts.TryGetValue(t, headerCount)
                    headerCounts(t) = headerCount + 1
                End If
                If blk.IsPageLastLine Then
                    Dim footerCount = 0
                    footerCounts.TryGetValue(t, footerCount)
                    footerCounts(t) = footerCount + 1
                End If
            Next

            ' The threshold is at least 3 and at least half the pages: 10 pages give ceil(5.0) =
            ' 5; 4 pages give max(3, 2) = 3, so on a 3-page PDF the text must repeat on every
            ' page.
            Dim threshold = Math.Max(3, CInt(Math.Ceiling(pageCount * 0.5)))
            ' Both ByRef sets are always assigned, so the caller's Nothing checks fail only when
            ' detection was skipped.
            repeatedHeaders = New HashSet(Of String)(headerCounts.Where(Function(kv) kv.Value >= threshold).Select(Function(kv) kv.Key), StringComparer.Ordinal)
            repeatedFooters = New HashSet(Of String)(footerCounts.Where(Function(kv) kv.Value >= threshold).Select(Function(kv) kv.Key), StringComparer.Ordinal)
        End Sub

        Private Shared Function EstimatePdfHeadingKind(blk As ContentBlock) As ContentBlockKind
            Dim t = blk.Text.Trim()
            ' Only text of 2–42 characters can be a heading; text ending in "。", "、" or "," and
            ' "label: value" lines stay paragraphs whatever their size.
            If t.Length < 2 OrElse t.Length > 42 Then Return ContentBlockKind.Paragraph
            If t.EndsWith("。") OrElse t.EndsWith("、") OrElse t.EndsWith(",") Then Return ContentBlockKind.Paragraph
            If LabelValueLineRegex.IsMatch(t) Then Return ContentBlockKind.Paragraph
            ' Size wins over shape: a ratio of 1.5 gives Heading1 and 1.3 gives Heading2. At a
            ' normal size, a heading-shaped line still needs a paragraph break before it. Heading3
            ' is never produced here.
            If blk.FontSizeRatio >= 1.45 Then Return ContentBlockKind.Heading1
            If blk.FontSizeRatio >= 1.22 Then Return ContentBlockKind.Heading2
            If blk.HasParagraphBreakBefore AndAlso JapaneseHeadingPatternRegex.IsMatch(t) Then Return ContentBlockKind.Heading2
            Return ContentBlockKind.Paragraph
        End Function

        Private Shared Function MergeBrokenLines(blocks As List(Of ContentBlock)) As List(Of ContentBlock)
            Dim merged = New List(Of ContentBlock)(blocks.Count)
            For Each cur In blocks
                If merged.Count = 0 Then merged.Add(cur) : Continue For
                Dim last = merged(merged.Count - 1)
                ' Merging edits the last kept block in place, so a run of lines keeps joining into
                ' one block until ShouldMergeBlocks refuses.
                If ShouldMergeBlocks(last, cur) Then last.Text = JoinTwoLinesNaturally(last.Text, cur.Text) Else merged.Add(cur)
            Next
            Return merged
        End Function

        Private Shared Function ShouldMergeBlocks(prev As ContentBlock, curr As ContentBlock) As Boolean
            If prev.Kind <> ContentBlockKind.Paragraph OrElse curr.Kind <> ContentBlockKind.Paragraph Then Return False
            ' A paragraph break recorded before the current line always starts a new block.
            If curr.HasParagraphBreakBefore Then Return False
            Dim pT = prev.Text.TrimEnd() : Dim cT = curr.Text.TrimStart()
            If pT.Length = 0 OrElse cT.Length = 0 Then Return False
            ' A line that begins like a bullet or numbered item starts a new block, even if the
            ' previous line did not end a sentence.
            If BulletStartRegex.IsMatch(cT) Then Return False
            If LabelValueLineRegex.IsMatch(pT) AndAlso LabelValueLineRegex.IsMatch(cT) Then Return False
            ' A current line shaped like "label: value" is never joined, so field lists stay one
            ' item per block.
            If LabelValueLineRegex.IsMatch(cT) Then Return False
            ' A previous line ending in a terminator stays separate: "次のとおり" joins "です。", but
            ' "です。" does not join the next line.
            If IsSentenceTerminator(pT(pT.Length - 1)) Then Return False
            Return True
        End Function

        Private Shared Function IsSentenceTerminator(ch As Char) As Boolean
            Select Case ch
                ' Lists ASCII and full-width closers; "、" and "," are not among them, so a line
                ' ending in a comma still continues.
                Case "!"c, ":"c, "?"c, "。"c, "」"c, "』"c, "】"c, "！"c, "）"c, "："c, "？"c
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Private Shared Function JoinTwoLinesNaturally(firstLine As String, secondLine As String) As String
            Dim p = firstLine.TrimEnd() : Dim c = secondLine.TrimStart()
            If p.Length = 0 Then Return c
            If c.Length = 0 Then Return p
            Dim pL = p(p.Length - 1) : Dim cF = c(0)
            ' A hyphen between ASCII letters is treated as a word split and removed: "exam-" and
            ' "ple" give "example".
            If pL = "-"c AndAlso p.Length >= 2 AndAlso IsAsciiLetter(p(p.Length - 2)) AndAlso IsAsciiLetter(cF) Then Return p.Substring(0, p.Length - 1) & c
            ' Two ASCII word characters are joined with a space ("data" + "set" gives "data set";
            ' "end." + "Next" gives "end. Next"); Japanese text is joined directly ("日本" + "語"
            ' gives "日本語").
            If IsAsciiWordChar(pL) AndAlso IsAsciiWordChar(cF) Then Return p & " " & c
            Return p & c
        End Function

        Private Shared Function IsAsciiLetter(ch As Char) As Boolean
            Return (ch >= "A"c AndAlso ch <= "Z"c) OrElse (ch >= "a"c AndAlso ch <= "z"c)
        End Function

        Private Shared Function IsAsciiWordChar(ch As Char) As Boolean
            ' Besides letters and digits, ",", "." and ")" count as word characters so that
            ' punctuation-ended English words get a space before the next word.
            Return IsAsciiLetter(ch) OrElse (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c OrElse ch = "."c OrElse ch = ")"c
        End Function

        Private Shared Function EncodeHtmlWithLineBreaks(text As String) As String
            ' Encoding runs first so that the inserted <br> tags are not escaped; CRLF is replaced
            ' before LF so that one break gives one tag.
            Return WebUtility.HtmlEncode(text).Replace(vbCrLf, "<br>").Replace(vbLf, "<br>")
        End Function

        Private Shared Function EscapeHtmlComment(text As String) As String
            If String.IsNullOrEmpty(text) Then Return String.Empty
            ' Splits "--" pairs, which may not appear inside an HTML comment. The second pass splits
            ' the pair that an odd run of hyphens leaves, so "---" gives "- - -".
            Return text.Replace("--", "- -").Replace("--", "- -")
        End Function

#End Region

    End Class

End Namespace
