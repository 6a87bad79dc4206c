' Tests feed .docx and .pptx packages written by TestInputs into OfficeExtractService and check
' the kind and text of each raw block, the order of images, the skip counters, warnings and error
' results. Each test builds its file through Docx or Pptx, which take a fresh numbered path and
' pass it to Extract. Extract picks the Word or PowerPoint method by extension and passes the
' instance counters by reference, so they add up across every extraction in one test. xUnit makes
' a new instance for each test, so the counters start at zero and Dispose removes that test's
' temporary folder.
Imports System.Threading
Imports DocAssetExtractor.Models
Imports DocAssetExtractor.Services

Public Class OfficeExtractServiceTests
    Implements IDisposable

    ''' <summary>
    ''' Owned by this instance and deleted in Dispose, so no test file outlives its test.
    ''' </summary>
    Private ReadOnly _tmp As New TestInputs.TempFolder()
    Private ReadOnly _svc As New OfficeExtractService(New ImageProcessorService())
    ''' <summary>
    ''' The first three are passed ByRef into every extraction and are read back by assertions;
    ''' _fileNo only keeps paths unique.
    ''' </summary>
    Private _small, _duplicate, _unsupported, _fileNo As Integer

    Public Sub Dispose() Implements IDisposable.Dispose
        _tmp.Dispose()
    End Sub

    ''' <summary>
    ''' Increments before use, so the first file of a test is doc1.ext and no two files in one test
    ''' share a path.
    ''' </summary>
    Private Function NewPath(ext As String) As String
        _fileNo += 1
        Return _tmp.Combine($"doc{_fileNo}.{ext}")
    End Function

    ''' <summary>
    ''' A new seen set per call means duplicate detection spans only one document. Any path not
    ''' ending in ".pptx" goes to ExtractDocx, including the damaged .docx files of the theory
    ''' below.
    ''' </summary>
    Private Function Extract(path As String) As ExtractedDocumentResult
        Dim seen As New HashSet(Of String)
        If path.EndsWith(".pptx") Then Return _svc.ExtractPptx(path, New ExtractOptions(), seen, _small, _duplicate, _unsupported, CancellationToken.None)
        Return _svc.ExtractDocx(path, New ExtractOptions(), seen, _small, _duplicate, _unsupported, CancellationToken.None)
    End Function

    ''' <summary>
    ''' styles and media are optional and are handed to TestInputs.WriteDocx as they are.
    ''' </summary>
    Private Function Docx(body As String, Optional styles As String = Nothing, Optional media As IDictionary(Of String, Byte()) = Nothing) As ExtractedDocumentResult
        Dim path = NewPath("docx")
        TestInputs.WriteDocx(path, body, styles, media)
        Return Extract(path)
    End Function

    Private Function Pptx(slides As IEnumerable(Of KeyValuePair(Of Integer, String))) As ExtractedDocumentResult
        Dim path = NewPath("pptx")
        TestInputs.WritePptx(path, slides)
        Return Extract(path)
    End Function

    ''' <summary>
    ''' Builds one w:style paragraph definition; basedOn and an outlineLvl inside w:pPr are added
    ''' only when given, and the default outline of -1 leaves the level out. For example, Style("h",
    ''' "heading 1") yields a style with just an id and a name.
    ''' </summary>
    Private Shared Function Style(id As String, name As String, Optional basedOn As String = Nothing, Optional outline As Integer = -1) As String
        Return $"<w:style w:type=""paragraph"" w:styleId=""{id}""><w:name w:val=""{name}""/>" &
               If(basedOn Is Nothing, "", $"<w:basedOn w:val=""{basedOn}""/>") &
               If(outline < 0, "", $"<w:pPr><w:outlineLvl w:val=""{outline}""/></w:pPr>") & "</w:style>"
    End Function

    ''' <summary>
    ''' extraPPr is placed right after w:pStyle in the same argument to WordPara, so a test can add
    ''' an outline level or numbering to a styled paragraph.
    ''' </summary>
    Private Shared Function Styled(text As String, styleId As String, Optional extraPPr As String = "") As String
        Return TestInputs.WordPara(text, $"<w:pStyle w:val=""{styleId}""/>{extraPPr}")
    End Function

    ''' <summary>
    ''' Joining text and kind as "text:Kind" lets one assertion check the order, the text and the
    ''' classification of every block together.
    ''' </summary>
    Private Shared Function Kinds(doc As ExtractedDocumentResult) As String()
        Return doc.RawBlocks.Select(Function(b) $"{b.Text}:{b.Kind}").ToArray()
    End Function

    <Fact>
    Public Sub Docx_HeadingLevelFromOutlineLevel()
        ' Expected: outline 0 gives Heading1 and outline 2 gives Heading3. "Deep" has outline 5
        ' but the name "heading 2" and comes out as Heading2. D's own outlineLvl 1 overrides its
        ' style's 0, giving Heading2. E refers to "BIG", which differs only in case from "Big",
        ' and still gives Heading1. F has no style and stays a Paragraph.
        Dim styles = Style("Big", "Big Style", outline:=0) & Style("Small", "Small Style", outline:=2) & Style("Deep", "heading 2", outline:=5)
        Dim doc = Docx(Styled("A", "Big") & Styled("B", "Small") & Styled("C", "Deep") &
                       Styled("D", "Big", "<w:outlineLvl w:val=""1""/>") & Styled("E", "BIG") & TestInputs.WordPara("F"), styles)
        Assert.Equal({"A:Heading1", "B:Heading3", "C:Heading2", "D:Heading2", "E:Heading1", "F:Paragraph"}, Kinds(doc))
    End Sub

    ''' <summary>
    ''' Style names in English and Japanese map to levels, Title and subtitle map to Heading1 and
    ''' Heading2, "heading 5" is capped at Heading3, and "Normal" stays a Paragraph. With Nothing
    ''' there is no style definition, so only the id "Heading2" can give the level.
    ''' </summary>
    <Theory>
    <InlineData("heading 1", "s1", ContentBlockKind.Heading1)>
    <InlineData("見出し 2", "s2", ContentBlockKind.Heading2)>
    <InlineData("Title", "s3", ContentBlockKind.Heading1)>
    <InlineData("副題", "s4", ContentBlockKind.Heading2)>
    <InlineData("heading 5", "s5", ContentBlockKind.Heading3)>
    <InlineData("Normal", "s6", ContentBlockKind.Paragraph)>
    <InlineData(Nothing, "Heading2", ContentBlockKind.Heading2)>
    Public Sub Docx_HeadingLevelFromStyleName(name As String, styleId As String, expected As ContentBlockKind)
        ' When name is Nothing an empty string, not Nothing, is passed as the styles XML.
        Dim doc = Docx(Styled("text", styleId), If(name Is Nothing, "", Style(styleId, name)))
        Assert.Equal(expected, doc.RawBlocks.Single().Kind)
    End Sub

    <Fact>
    Public Sub Docx_HeadingLevelInheritedThroughBasedOn()
        ' Child2 reaches "heading 1" through Child1 and Base, so both children become Heading1.
        ' Own inherits from Base but its own outline 2 wins and gives Heading3. LoopA and LoopB
        ' name each other, and the lookup must end and give a Paragraph.
        Dim styles = Style("Child2", "Child Two", "Child1") & Style("Child1", "Child One", "Base") & Style("Base", "heading 1") &
                     Style("Own", "Own", "Base", outline:=2) & Style("LoopA", "Loop A", "LoopB") & Style("LoopB", "Loop B", "LoopA")
        Dim doc = Docx(Styled("a", "Child2") & Styled("b", "Child1") & Styled("c", "Own") & Styled("d", "LoopA"), styles)
        Assert.Equal({"a:Heading1", "b:Heading1", "c:Heading3", "d:Paragraph"}, Kinds(doc))
    End Sub

    <Fact>
    Public Sub Docx_NumberedParagraphsBecomeListItemsUnlessHeadings()
        ' Numbering turns a plain paragraph into a ListItem, but a heading style takes precedence.
        ' A leading "・" in the text alone does not make a list item.
        Dim numPr = "<w:numPr><w:ilvl w:val=""0""/><w:numId w:val=""1""/></w:numPr>"
        Dim doc = Docx(TestInputs.WordPara("item", numPr) & Styled("head", "h", numPr) & TestInputs.WordPara("・plain"),
                       Style("h", "heading 1"))
        Assert.Equal({"item:ListItem", "head:Heading1", "・plain:Paragraph"}, Kinds(doc))
    End Sub

    <Fact>
    Public Sub Docx_TableRowsBecomeSlashJoinedParagraphs()
        ' Small builders for cell and paragraph XML keep the table markup readable.
        Dim cell = Function(xml As String) $"<w:tc>{xml}</w:tc>"
        Dim p = Function(t As String) TestInputs.WordPara(t)
        Dim nested = $"<w:tbl><w:tr>{cell(p("n1"))}{cell(p("n2"))}</w:tr></w:tbl>"
        ' Row 1 has an empty middle cell. Row 2 has a cell with two paragraphs and a cell that
        ' holds a nested table. Row 3 holds only a space.
        Dim tbl = $"<w:tbl><w:tr>{cell(p("A"))}{cell(p(""))}{cell(p("C"))}</w:tr>" &
                  $"<w:tr>{cell(p("x") & p("y"))}{cell(nested)}</w:tr><w:tr>{cell(p(" "))}</w:tr></w:tbl>"
        Dim doc = Docx(p("before") & tbl)
        ' Expected: empty cells are dropped and cells are joined with " / ". Paragraphs inside a
        ' cell, and the nested table's cells, are joined with a space. The whitespace-only row
        ' gives no block.
        Assert.Equal({"before:Paragraph", "A / C:Paragraph", "x y / n1 n2:Paragraph"}, Kinds(doc))
    End Sub

    <Fact>
    Public Sub Docx_TableOfContentsBlockIsLeftOutButOtherContainersAreRead()
        ' Only an sdt whose docPartGallery is "Table of Contents" is dropped as a whole, together
        ' with the heading copy inside it.
        Dim toc = "<w:sdt><w:sdtPr><w:docPartObj><w:docPartGallery w:val=""Table of Contents""/></w:docPartObj></w:sdtPr>" &
                  $"<w:sdtContent>{TestInputs.WordPara("目次")}{Styled("第1章 概要", "h")}</w:sdtContent></w:sdt>"
        Dim control = $"<w:sdt><w:sdtPr/><w:sdtContent>{Styled("第1章 概要", "h")}</w:sdtContent></w:sdt>"
        Dim custom = $"<w:customXml>{TestInputs.WordPara("custom")}</w:customXml>"
        ' The plain content control and the customXml wrapper are read like the body, and the
        ' trailing sectPr adds no block.
        Dim doc = Docx(toc & control & custom & TestInputs.WordPara("本文") & "<w:sectPr/>", Style("h", "heading 1"))
        Assert.Equal({"第1章 概要:Heading1", "custom:Paragraph", "本文:Paragraph"}, Kinds(doc))
    End Sub

    <Fact>
    Public Sub Docx_ParagraphTextLeavesOutDeletionsFieldCodesAndFallbacks()
        Dim para = "<w:p xmlns:mc=""http://schemas.openxmlformats.org/markup-compatibility/2006""><w:r><w:t>A</w:t></w:r>" &
                   "<w:del><w:r><w:delText>X</w:delText></w:r></w:del><w:r><w:instrText>PAGE</w:instrText></w:r>" &
                   "<w:r><w:tab/><w:t>B</w:t><w:br/><w:t>C</w:t></w:r>" &
                   "<mc:AlternateContent><mc:Choice><w:r><w:t>D</w:t></w:r></mc:Choice><mc:Fallback><w:r><w:t>E</w:t></w:r></mc:Fallback></mc:AlternateContent></w:p>"
        ' Expected "A B", a line feed, then "CD": the deleted run and the instrText field code
        ' give nothing, w:tab becomes a space, w:br becomes a line feed, and only the mc:Choice
        ' branch is read while mc:Fallback is skipped.
        Assert.Equal("A B" & vbLf & "CD", Docx(para).RawBlocks.Single().Text)
    End Sub

    <Fact>
    Public Sub Docx_UnreferencedMediaFollowReferencedInNaturalOrderAndSkipsAreCounted()
        Dim red = TestInputs.MakePng(100, 100, Color.Red)
        ' image7 carries the same bytes as image2, tiny.png is 10×10, bad.png is not a valid image
        ' and clip.mp4 is a video entry.
        Dim media As New Dictionary(Of String, Byte()) From {
            {"image10.png", TestInputs.MakePng(100, 100, Color.Green)}, {"image2.png", red},
            {"image5.png", TestInputs.MakePng(100, 100, Color.Blue)}, {"image7.png", red},
            {"tiny.png", TestInputs.MakePng(10, 10)}, {"bad.png", New Byte() {1, 2, 3, 4, 5}},
            {"clip.mp4", New Byte() {0, 0, 0, 24}}}
        ' image5 is referenced twice after the 本文 paragraph. Everything else is unreferenced.
        Dim doc = Docx(TestInputs.WordPara("本文") & TestInputs.WordPicture("image5") & TestInputs.WordPicture("image5"), media:=media)
        ' The referenced image comes first, labelled with the paragraph before it. Unreferenced
        ' images follow under the Word label in natural order, so image2 precedes image10 where an
        ' ordinal sort would put "image10" first.
        Assert.Equal({"image5.png@本文", "image2.png@Word内画像", "image10.png@Word内画像"},
                     doc.Images.Select(Function(i) $"{i.OriginalFileName}@{i.LocationLabel}"))
        ' One small image, one duplicate and one unsupported image are counted, while clip.mp4 is
        ' reported only as a warning.
        Assert.Equal({1, 1, 1}, {_small, _duplicate, _unsupported})
        Assert.Equal(2, doc.Warnings.Count)
        Assert.Contains(doc.Warnings, Function(w) w.Contains("clip.mp4") AndAlso w.Contains("動画・音声"))
        Assert.Contains(doc.Warnings, Function(w) w.Contains("bad.png"))
    End Sub

    ''' <summary>
    ''' notzip is text that starts with "PK" but is not a zip, nodocument is a zip without
    ''' word/document.xml, and badxml has truncated document XML.
    ''' </summary>
    <Theory>
    <InlineData("docx", "notzip", "破損しているか")>
    <InlineData("docx", "nodocument", "word/document.xml が見つかりません")>
    <InlineData("docx", "badxml", "内容を読み取れなかった")>
    <InlineData("pptx", "notzip", "PowerPoint (.pptx) ファイルが破損")>
    Public Sub Office_DamagedPackageGivesErrorResult(ext As String, damage As String, expected As String)
        Dim path = NewPath(ext)
        Dim entry = Function(name As String, xml As String) New KeyValuePair(Of String, Byte())(name, Text.Encoding.UTF8.GetBytes(xml))
        Select Case damage
            Case "notzip" : File.WriteAllText(path, "PK not really a zip file")
            Case "nodocument" : TestInputs.WriteZip(path, {entry("word/other.xml", "<x/>")})
            Case Else : TestInputs.WriteZip(path, {entry("word/document.xml", "<w:document><w:body>")})
        End Select
        Dim doc = Extract(path)
        Assert.True(doc.HasError)
        ' The expected phrase may sit in either the message or the detail, so both are searched
        ' together.
        Assert.Contains(expected, doc.ErrorMessage & " " & doc.ErrorDetail)
        Assert.Empty(doc.Images)
    End Sub

    <Fact>
    Public Sub Pptx_SlidesComeInNumericOrder()
        ' Slides are written as numbers 10, 2 and 1, each with one text shape.
        Dim slides = {10, 2, 1}.Select(Function(n) New KeyValuePair(Of Integer, String)(n, TestInputs.SlideShape("", $"S{n}")))
        Dim doc = Pptx(slides)
        Assert.Equal(3, doc.PageOrSlideCount)
        ' The blocks follow numeric order 1, 2, 10, not the order of writing or the string order,
        ' and each block carries its slide number.
        Assert.Equal({"S1", "S2", "S10"}, doc.RawBlocks.Select(Function(b) b.Text))
        Assert.Equal({1, 2, 10}, doc.RawBlocks.Select(Function(b) b.PageOrSlideNumber))
    End Sub

    <Fact>
    Public Sub Pptx_PlaceholdersGiveHeadingsAndListsAndFootersAreDropped()
        Dim para = Function(pPr As String, t As String) $"<a:p>{pPr}<a:r><a:t>{t}</a:t></a:r></a:p>"
        ' The table frame comes first in the tree and has an empty middle cell.
        Dim table = "<p:graphicFrame><a:graphic><a:graphicData><a:tbl><a:tr>" &
                    "<a:tc><a:txBody><a:p><a:r><a:t>A</a:t></a:r></a:p></a:txBody></a:tc><a:tc/>" &
                    "<a:tc><a:txBody><a:p><a:r><a:t>B</a:t></a:r></a:p></a:txBody></a:tc></a:tr></a:tbl></a:graphicData></a:graphic></p:graphicFrame>"
        ' ctrTitle and subTitle placeholders give headings, and sldNum, dt and ftr placeholders
        ' are dropped. Body paragraphs are list items unless buNone turns the bullet off. Shapes
        ' that are not placeholders stay paragraphs unless they have lvl 1 or an explicit buChar.
        Dim tree = table & TestInputs.SlideShape("ctrTitle", "Main") & TestInputs.SlideShape("subTitle", "Sub") &
                   TestInputs.SlideShape("sldNum", "3") & TestInputs.SlideShape("dt", "2024/1/1") & TestInputs.SlideShape("ftr", "Footer") &
                   TestInputs.SlideShape("body", "one", "two") &
                   TestInputs.SlideShape("body", para("<a:pPr><a:buNone/></a:pPr>", "plain"), "") &
                   TestInputs.SlideShape("", "free") & TestInputs.SlideShape("", para("<a:pPr lvl=""1""/>", "indented")) &
                   TestInputs.SlideShape("", para("<a:pPr><a:buChar char=""•""/></a:pPr>", "bullet"))
        Dim doc = Pptx({New KeyValuePair(Of Integer, String)(1, tree)})
        ' The table row is expected last even though its frame comes first, with the empty cell
        ' dropped from "A / B".
        Assert.Equal({"Main:Heading1", "Sub:Heading2", "one:ListItem", "two:ListItem", "plain:Paragraph", "free:Paragraph",
                      "indented:ListItem", "bullet:ListItem", "A / B:Paragraph"}, Kinds(doc))
    End Sub

    <Fact>
    Public Sub Pptx_UnreadableSlideIsSkippedWithWarning()
        ' Slide 2 is truncated XML that cannot be parsed, between two readable slides.
        Dim slides = {New KeyValuePair(Of Integer, String)(1, TestInputs.SlideShape("", "first")),
                      New KeyValuePair(Of Integer, String)(2, "<p:sp>"),
                      New KeyValuePair(Of Integer, String)(3, TestInputs.SlideShape("", "third"))}
        Dim doc = Pptx(slides)
        ' A bad slide does not fail the document: its neighbours are still read and one warning
        ' names スライド2.
        Assert.False(doc.HasError)
        Assert.Equal({"first", "third"}, doc.RawBlocks.Select(Function(b) b.Text))
        Assert.Contains("スライド2", doc.Warnings.Single())
    End Sub

End Class
