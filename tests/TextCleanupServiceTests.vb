Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

''' <summary>
''' Each test builds ContentBlock lists with Blk, runs them through the shared service, and compares
''' the surviving texts, their kinds or the generated output.
''' </summary>
Public Class TextCleanupServiceTests

    ''' <summary>
    ''' xUnit makes a new class instance for each test, so no service state carries from one test to
    ''' the next.
    ''' </summary>
    Private ReadOnly _svc As New TextCleanupService()

    ''' <summary>
    ''' The defaults describe an ordinary PDF paragraph on page 1 with a paragraph break before it
    ''' and a font size ratio of 1.0, so each case sets only the fields it depends on.
    ''' </summary>
    Private Shared Function Blk(text As String, Optional page As Integer = 1, Optional first As Boolean = False,
                                Optional last As Boolean = False, Optional ratio As Double = 1.0,
                                Optional breakBefore As Boolean = True, Optional pdf As Boolean = True,
                                Optional kind As ContentBlockKind = ContentBlockKind.Paragraph) As ContentBlock
        Return New ContentBlock With {.Text = text, .PageOrSlideNumber = page, .IsPageFirstLine = first,
            .IsPageLastLine = last, .FontSizeRatio = ratio, .HasParagraphBreakBefore = breakBefore,
            .IsFromPdf = pdf, .Kind = kind}
    End Function

    ''' <summary>
    ''' With no options passed, a default ExtractOptions is used, so the default cleanup settings
    ''' apply; only the texts that survive are returned, in order.
    ''' </summary>
    Private Function Texts(blocks As IEnumerable(Of ContentBlock), isPdf As Boolean, pages As Integer,
                           Optional opt As ExtractOptions = Nothing) As String()
        Return _svc.CleanDocumentBlocks(blocks.ToList(), isPdf, pages, If(opt, New ExtractOptions())).Select(Function(b) b.Text).ToArray()
    End Function

    ''' <summary>
    ''' The rows show which forms go in any source and at any position: the dash-framed, slash,
    ''' "Page x of y", "p." and Japanese page forms. A bare number needs a PDF source, and a
    ''' bracketed number needs a PDF source and the page-last-line flag.
    ''' </summary>
    <Theory>
    <InlineData("- 12 -", False, False)>
    <InlineData("3 / 10", False, False)>
    <InlineData("Page 4 of 9", False, False)>
    <InlineData("p.7", False, False)>
    <InlineData("第5ページ", False, False)>
    <InlineData("12", True, False)>
    <InlineData("(3)", True, True)>
    Public Sub TextCleanup_RemovesPageNumberLines(line As String, pdf As Boolean, atPageEdge As Boolean)
        Dim blocks = {Blk("本文です。", pdf:=pdf), Blk(line, last:=atPageEdge, pdf:=pdf)}
        Assert.Equal({"本文です。"}, Texts(blocks, pdf, 1))
    End Sub

    ''' <summary>
    ''' The last row has the dash-framed shape removed above, but it is far longer than 28
    ''' characters.
    ''' </summary>
    <Theory>
    <InlineData("12", False, True, ContentBlockKind.Paragraph)>
    <InlineData("(3)", True, False, ContentBlockKind.Paragraph)>
    <InlineData("Page 4", False, True, ContentBlockKind.Heading2)>
    <InlineData("---------------- 12 ----------------", True, True, ContentBlockKind.Paragraph)>
    Public Sub TextCleanup_KeepsNumberLinesOutsideThePageNumberRules(line As String, pdf As Boolean, atPageEdge As Boolean, kind As ContentBlockKind)
        ' A bare number only goes in PDF, a bracketed one only at a page edge, never a heading, never past 28 chars.
        Dim blocks = {Blk(line, last:=atPageEdge, pdf:=pdf, kind:=kind)}
        Assert.Equal({line}, Texts(blocks, pdf, 1))
    End Sub

    <Fact>
    Public Sub TextCleanup_RemovesRepeatedHeaderAndFooterOnlyAtPageEdges()
        ' Over four pages the same first line and the same last line repeat on every page. Both
        ' are stripped as header and footer, but the page 2 copy sits mid-page without an edge
        ' flag and survives.
        Dim blocks As New List(Of ContentBlock)
        For p = 1 To 4
            blocks.Add(Blk("社外秘レポート", p, first:=True))
            blocks.Add(Blk($"本文{p}。", p))
            If p = 2 Then blocks.Add(Blk("社外秘レポート", p))
            blocks.Add(Blk("Copyright ACME", p, last:=True))
        Next
        ' Joining is off so each body line stays its own block and can be listed in the expected
        ' array.
        Dim opt As New ExtractOptions With {.JoinBrokenPdfLines = False}
        ' In the Word copy below, all 13 blocks survive: three per page over four pages, plus the
        ' extra mid-page line.
        Assert.Equal({"本文1。", "本文2。", "社外秘レポート", "本文3。", "本文4。"}, Texts(blocks, True, 4, opt))
        ' Word sources never lose repeated lines.
        Assert.Equal(13, Texts(blocks.Select(Function(b) Blk(b.Text, b.PageOrSlideNumber, b.IsPageFirstLine, b.IsPageLastLine, pdf:=False)), False, 4, opt).Length)
    End Sub

    ''' <summary>
    ''' The rows show the rule. With only 2 pages the header stays, though it repeats 3 times. On 10
    ''' pages, 4 repeats is under half and stays, while 5 repeats meets half and is removed.
    ''' </summary>
    <Theory>
    <InlineData(2, 3, False)>
    <InlineData(10, 4, False)>
    <InlineData(10, 5, True)>
    Public Sub TextCleanup_RepeatedHeaderNeedsThreePagesAndHalfThePages(pages As Integer, repeats As Integer, removed As Boolean)
        Dim blocks As New List(Of ContentBlock)
        ' Max lets the first row lay out three pages of blocks while the page count given to the
        ' service is only 2.
        For p = 1 To Math.Max(pages, repeats)
            ' Later pages get a distinct first line, so only the header text repeats.
            blocks.Add(Blk(If(p <= repeats, "ヘッダー", $"見出し{p}"), p, first:=True))
            blocks.Add(Blk($"本文{p}。", p))
        Next
        Dim left = Texts(blocks, True, pages, New ExtractOptions With {.JoinBrokenPdfLines = False})
        ' The count is either zero or every copy, so a header is never half removed.
        Assert.Equal(If(removed, 0, repeats), left.Count(Function(t) t = "ヘッダー"))
    End Sub

    ''' <summary>
    ''' Spaces between Japanese characters go, and so do runs of full-width spaces. A single
    ''' full-width space between two words stays, but one between every character is removed. Spaces
    ''' before 。 and after 「 go. ASCII spaces and tabs collapse to one space. The no-break and em
    ''' spaces become one space, and the zero-width space and soft hyphen are dropped.
    ''' </summary>
    <Theory>
    <InlineData("日本 語の 文章", "日本語の文章")>
    <InlineData("日本　　語", "日本語")>
    <InlineData("日本　語", "日本　語")>
    <InlineData("見　出　し", "見出し")>
    <InlineData("End 。", "End。")>
    <InlineData("「 ABC」", "「ABC」")>
    <InlineData("A   B" & vbTab & " C", "A B C")>
    <InlineData("x" & ChrW(&HA0) & ChrW(&H2003) & "y" & ChrW(&H200B) & "z" & ChrW(&HAD), "x yz")>
    Public Sub TextCleanup_NormalisesSpaces(input As String, expected As String)
        Assert.Equal({expected}, Texts({Blk(input, pdf:=False)}, False, 1))
    End Sub

    ''' <summary>
    ''' A ratio of 1.45 gives Heading1, 1.22 to 1.44 gives Heading2, and 1.21 stays a paragraph.
    ''' Even at 1.6, a sentence ending in 。, a colon label, a single character or a long line stays
    ''' a paragraph. 第1章 becomes Heading2 at normal size. A line without a break before it, or from
    ''' a non-PDF source, is not promoted here.
    ''' </summary>
    <Theory>
    <InlineData(1.45, "Overview", True, True, ContentBlockKind.Heading1)>
    <InlineData(1.44, "Overview", True, True, ContentBlockKind.Heading2)>
    <InlineData(1.22, "Overview", True, True, ContentBlockKind.Heading2)>
    <InlineData(1.21, "Overview", True, True, ContentBlockKind.Paragraph)>
    <InlineData(1.6, "これは文です。", True, True, ContentBlockKind.Paragraph)>
    <InlineData(1.6, "氏名: 山田", True, True, ContentBlockKind.Paragraph)>
    <InlineData(1.6, "A", True, True, ContentBlockKind.Paragraph)>
    <InlineData(1.6, "This heading line is far too long to be a heading", True, True, ContentBlockKind.Paragraph)>
    <InlineData(1.0, "第1章", True, True, ContentBlockKind.Heading2)>
    <InlineData(1.0, "【概要】", False, True, ContentBlockKind.Paragraph)>
    <InlineData(2.0, "Overview", True, False, ContentBlockKind.Paragraph)>
    Public Sub TextCleanup_EstimatesPdfHeadings(ratio As Double, text As String, breakBefore As Boolean, pdf As Boolean, expected As ContentBlockKind)
        Dim blocks = {Blk("前の段落。"), Blk(text, ratio:=ratio, breakBefore:=breakBefore, pdf:=pdf)}
        ' Joining is off so the tested line is not merged into the filler paragraph and stays the
        ' last block.
        Dim opt As New ExtractOptions With {.JoinBrokenPdfLines = False}
        Dim cleaned = _svc.CleanDocumentBlocks(blocks, pdf, 1, opt)
        Assert.Equal(expected, cleaned.Last().Kind)
    End Sub

    ''' <summary>
    ''' The pipe marks block boundaries. A trailing hyphen is dropped on joining, Latin lines join
    ''' with a space, and Japanese lines join directly. A period does not end a block, but 。 and ?
    ''' do. A numbered item or a colon label starts a new block, and a paragraph break keeps lines
    ''' apart.
    ''' </summary>
    <Theory>
    <InlineData("infor-", "mation", False, "information")>
    <InlineData("chapter 12", "of", False, "chapter 12 of")>
    <InlineData("end.", "Next", False, "end. Next")>
    <InlineData("日本語の", "文章", False, "日本語の文章")>
    <InlineData("読点で、", "続く", False, "読点で、続く")>
    <InlineData("終わり。", "次", False, "終わり。|次")>
    <InlineData("Why?", "Because", False, "Why?|Because")>
    <InlineData("前の行", "1. 項目", False, "前の行|1. 項目")>
    <InlineData("前の行", "氏名: 山田", False, "前の行|氏名: 山田")>
    <InlineData("日本語の", "文章", True, "日本語の|文章")>
    Public Sub TextCleanup_MergesBrokenPdfLines(first As String, second As String, breakBefore As Boolean, expected As String)
        ' Only the second block's break flag decides whether the two lines may join.
        Dim blocks = {Blk(first), Blk(second, breakBefore:=breakBefore)}
        Assert.Equal(expected, String.Join("|", Texts(blocks, True, 1)))
    End Sub

    <Fact>
    Public Sub TextCleanup_HeadingLineIsNotMergedWithTheLineAfterIt()
        ' A ratio of 1.5 makes the first line Heading1. The two lines after it have no break
        ' between them, so they join with each other but not onto the heading.
        Dim blocks = {Blk("Overview", ratio:=1.5), Blk("body text", breakBefore:=False), Blk("goes on", breakBefore:=False)}
        Dim cleaned = _svc.CleanDocumentBlocks(blocks, True, 1, New ExtractOptions())
        Assert.Equal({"Overview", "body text goes on"}, cleaned.Select(Function(b) b.Text))
        Assert.Equal(ContentBlockKind.Heading1, cleaned(0).Kind)
    End Sub

    <Fact>
    Public Sub TextCleanup_PdfSymbolBulletBecomesListItem()
        ' The third block comes from Word, so even in a PDF run it keeps its bullet and stays a
        ' paragraph. The PDF blocks lose the mark and the space after it.
        Dim blocks = {Blk("・りんご"), Blk("● みかん", breakBefore:=False), Blk("・ぶどう", pdf:=False)}
        Dim cleaned = _svc.CleanDocumentBlocks(blocks, True, 1, New ExtractOptions())
        Assert.Equal({"りんご", "みかん", "・ぶどう"}, cleaned.Select(Function(b) b.Text))
        Assert.Equal(New ContentBlockKind() {ContentBlockKind.ListItem, ContentBlockKind.ListItem, ContentBlockKind.Paragraph}, cleaned.Select(Function(b) b.Kind).ToArray())
    End Sub

    <Fact>
    Public Sub TextCleanup_OptionsOffKeepRawTextAndRawBlocksStayUntouched()
        ' The same list is cleaned twice. The second run still sees the original text, which shows
        ' that the first run does not alter the input blocks.
        Dim raw = New List(Of ContentBlock) From {Blk("日本 語", first:=True), Blk("- 2 -", breakBefore:=False), Blk("Big", ratio:=2.0, breakBefore:=False)}
        Dim cleanedOn = _svc.CleanDocumentBlocks(raw, True, 1, New ExtractOptions())
        Assert.Equal({"日本語", "Big"}, cleanedOn.Select(Function(b) b.Text))
        Dim off As New ExtractOptions With {.RemovePageNumberLines = False, .NormalizeJapaneseSpaces = False,
                                            .AutoDetectPdfHeadings = False, .JoinBrokenPdfLines = False}
        Dim cleanedOff = _svc.CleanDocumentBlocks(raw, True, 1, off)
        Assert.Equal({"日本 語", "- 2 -", "Big"}, cleanedOff.Select(Function(b) b.Text))
        ' With all four steps off, even a ratio of 2.0 leaves every block a paragraph.
        Assert.All(cleanedOff, Sub(b) Assert.Equal(ContentBlockKind.Paragraph, b.Kind))
    End Sub

    <Fact>
    Public Sub TextCleanup_PlainTextMarksHeadingsAndKeepsListItemsTogether()
        Dim blocks = {Blk("Title", kind:=ContentBlockKind.Heading1), Blk("Sub", kind:=ContentBlockKind.Heading2),
                      Blk("Minor", kind:=ContentBlockKind.Heading3), Blk("one", kind:=ContentBlockKind.ListItem),
                      Blk(" two ", kind:=ContentBlockKind.ListItem), Blk("   "), Blk("para")}
        Dim nl = Environment.NewLine
        ' Heading1 gets ■, Heading2 gets ▼, and Heading3 and list items get ・. Adjacent list items
        ' are separated by one newline and all other blocks by a blank line. Text is trimmed, and
        ' a whitespace-only block disappears.
        Assert.Equal("■ Title" & nl & nl & "▼ Sub" & nl & nl & "・Minor" & nl & nl & "・one" & nl & "・two" & nl & nl & "para",
                     _svc.GeneratePlainText(blocks))
    End Sub

    <Fact>
    Public Sub TextCleanup_HtmlEscapesTextAndWrapsHeadingsListsAndParagraphs()
        Dim blocks = {Blk("A & <B>", kind:=ContentBlockKind.Heading1), Blk("Sub", kind:=ContentBlockKind.Heading2),
                      Blk("Minor", kind:=ContentBlockKind.Heading3), Blk("one", kind:=ContentBlockKind.ListItem),
                      Blk("two", kind:=ContentBlockKind.ListItem), Blk("line1" & vbLf & "line2"),
                      Blk("last", kind:=ContentBlockKind.ListItem)}
        ' Headings shift down one level, so Heading1 becomes h2. Each run of list items shares one
        ' ul with indented li elements. A newline inside a paragraph becomes br, and &, < and >
        ' are escaped. The paragraph closes the list, so "last" opens a new ul.
        Dim expected = String.Join(Environment.NewLine, {"<h2>A &amp; &lt;B&gt;</h2>", "<h3>Sub</h3>", "<h4>Minor</h4>",
            "<ul>", "  <li>one</li>", "  <li>two</li>", "</ul>", "<p>line1<br>line2</p>", "<ul>", "  <li>last</li>", "</ul>"})
        Assert.Equal(expected, _svc.GenerateCleanHtml(blocks))
    End Sub

    <Fact>
    Public Sub TextCleanup_BundleBannersOnlyWhenSeveralDocumentsSucceed()
        ' Each document starts with the stale text "old" and one Word block, so any change shows
        ' what the rebuild recomputed.
        Dim doc = Function(name As String, text As String, err As String) New ExtractedDocumentResult With {
            .SourceFileName = name, .SourceType = DocumentSourceType.Docx, .ErrorMessage = err,
            .CleanedPlainText = "old", .RawBlocks = New List(Of ContentBlock) From {Blk(text, pdf:=False)}}
        Dim bundle As New ExtractedBundle()
        bundle.Documents.Add(doc("a.docx", "Alpha", ""))
        bundle.Documents.Add(doc("bad.docx", "Broken", "壊れています"))
        _svc.RebuildBundleOutputs(bundle, Nothing)
        ' With one successful document, the combined text has no file-name banner, and the failed
        ' document adds nothing.
        Assert.Equal("Alpha", bundle.CombinedPlainText)
        Assert.Equal("<p>Alpha</p>", bundle.CombinedCleanHtml)
        ' The failed document's own cleaned text is left as it was.
        Assert.Equal("old", bundle.Documents(1).CleanedPlainText)

        bundle.Documents.Add(doc("c--d.docx", "Gamma", ""))
        _svc.RebuildBundleOutputs(bundle, Nothing)
        Dim nl = Environment.NewLine
        Assert.Equal("========== a.docx ==========" & nl & nl & "Alpha" & nl & nl & "========== c--d.docx ==========" & nl & nl & "Gamma",
                     bundle.CombinedPlainText)
        ' With two successes, each document gets a banner. In HTML the name sits in a comment,
        ' with "--" split into "- -" because HTML comments may not contain "--".
        Assert.Equal("<!-- === a.docx === -->" & nl & "<p>Alpha</p>" & nl & "<!-- === c- -d.docx === -->" & nl & "<p>Gamma</p>",
                     bundle.CombinedCleanHtml)
    End Sub

End Class
