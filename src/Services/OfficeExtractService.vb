' Reads .docx and .pptx packages as ZIP archives, turning body text into an ordered list of
' ContentBlock entries and handing each embedded media part to the image processor. ExtractDocx
' and ExtractPptx open the archive, build relationship maps, and walk the body or slides to emit
' blocks. While walking, they record which media path each image reference points to. Both then
' call ExtractMediaEntriesFromArchive, which imports referenced media in reference order, then
' unreferenced media in natural name order. The seenHashes set and the three ByRef skip counters
' pass straight through, so they accumulate across every call that shares them.
Imports System.IO
Imports System.IO.Compression
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Xml
Imports System.Xml.Linq
Imports DocAssetExtractor.Models

Namespace Services

    ''' <summary>
    ''' Word (.docx) / PowerPoint (.pptx) の OOXML パッケージ(ZIP形式)を直接開き、
    ''' 本文構造(見出し・段落・リスト・表)と「ドラッグ&貼り付けされた画像」を抽出する。
    ''' </summary>
    Public Class OfficeExtractService

        ''' <summary>
        ''' The only instance field, set once by the constructor; it decides for each media entry
        ''' whether it is accepted, too small, a duplicate or unsupported.
        ''' </summary>
        Private ReadOnly _imageProcessor As ImageProcessorService

        ' zip-bomb / 巨大エントリ対策: 単一メディアエントリの上限(256MB)。
        ' これを超えるエントリはスキップしてワーニングに残す。
        Private Const MaxMediaEntryBytes As Long = 256 * 1024 * 1024

        ' 動画/音声などの明確な非画像拡張子。
        ' これらは画像として扱わずスキップする。
        Private Shared ReadOnly NonImageMediaExtensions As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            ".mp4", ".m4v", ".mov", ".wmv", ".avi", ".mpg", ".mpeg", ".mkv", ".webm", ".asf", ".flv",
            ".3gp", ".swf",
            ".mp3", ".wav", ".wma", ".m4a", ".aac", ".mid", ".midi", ".aif", ".aiff", ".ogg", ".flac"
        }

        ' --- WordprocessingML / DrawingML / VML / presentationml / Relationships 名前空間 ---
        Private Shared ReadOnly WNs As XNamespace = "http://schemas.openxmlformats.org/wordprocessingml/2006/main"
        Private Shared ReadOnly RNs As XNamespace = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Private Shared ReadOnly ANs As XNamespace = "http://schemas.openxmlformats.org/drawingml/2006/main"
        Private Shared ReadOnly PNs As XNamespace = "http://schemas.openxmlformats.org/presentationml/2006/main"
        Private Shared ReadOnly VNs As XNamespace = "urn:schemas-microsoft-com:vml"
        Private Shared ReadOnly RelNs As XNamespace = "http://schemas.openxmlformats.org/package/2006/relationships"

        ' スライドエントリ判定と番号抽出 (ppt/slides/slide2.xml -> 2)
        Private Shared ReadOnly SlideFileRegex As New Regex("^ppt/slides/slide(\d+)\.xml$", RegexOptions.IgnoreCase Or RegexOptions.Compiled)

        ' メディアファイル名を数字部分で自然順ソートするための正規表現
        ' 例: image2.png < image10.png を実現する。
        Private Shared ReadOnly DigitRunRegex As New Regex("(\d+)", RegexOptions.Compiled)

        Public Sub New(imageProcessor As ImageProcessorService)
            _imageProcessor = imageProcessor
        End Sub

        ''' <summary>
        ''' Word (.docx) ファイルを展開し、本文構造と画像を抽出する。
        ''' </summary>
        ''' <exception cref="OperationCanceledException">キャンセル発生(呼び出し側が破棄処理を行う)</exception>
        Public Function ExtractDocx(filePath As String, options As ExtractOptions,
                                    seenHashes As HashSet(Of String),
                                    ByRef skippedSmall As Integer,
                                    ByRef skippedDuplicate As Integer,
                                    ByRef skippedUnsupported As Integer,
                                    ct As CancellationToken) As ExtractedDocumentResult

            ' The result is created before the Try so that every failure path below still returns
            ' it with the source path, name and type filled in.
            Dim docResult As New ExtractedDocumentResult() With {
                .SourceFilePath = filePath,
                .SourceFileName = Path.GetFileName(filePath),
                .SourceType = DocumentSourceType.Docx
            }

            Try
                ' FileShare.ReadWrite lets the file be read while another process holds it open
                ' for writing; with leaveOpen False the archive owns the stream, so disposing the
                ' archive closes the file.
                Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using archive As New ZipArchive(fs, ZipArchiveMode.Read, leaveOpen:=False)
                        ct.ThrowIfCancellationRequested()

                        ' Both maps are built once and reused for every block; either comes back
                        ' empty rather than failing when its part is absent or unreadable.
                        Dim headingStyleMap As Dictionary(Of String, Integer) = LoadWordHeadingStyleMap(archive)
                        Dim relMap As Dictionary(Of String, String) = LoadRelationshipMap(archive, "word/_rels/document.xml.rels", "word/")
                        ' Each tuple pairs a resolved media path such as word/media/image1.png
                        ' with the label 本文; the order of addition decides the import order later.
                        Dim collectedRefs As New List(Of Tuple(Of String, String))   ' (media path, location label)

                        ' --- 本文の読み取り ---
                        Dim documentEntry As ZipArchiveEntry = FindEntryIgnoreCase(archive, "word/document.xml")
                        ' Without document.xml the package is not treated as a Word document;
                        ' returning here also skips media extraction, so such a result carries no
                        ' images.
                        If documentEntry Is Nothing Then
                            docResult.ErrorMessage = "Word (.docx) の文書として読み取れませんでした。拡張子だけ .docx に変えた別形式のファイルか、壊れている可能性があります。"
                            docResult.ErrorDetail = "word/document.xml が見つかりません。"
                            Return docResult
                        End If

                        Dim docEl As XDocument = LoadXmlEntry(documentEntry)
                        Dim bodyEl As XElement = docEl.Root?.Element(WNs + "body")
                        If bodyEl IsNot Nothing Then
                            ' A Word body is reported as a single page, and every paragraph block
                            ' built below is stamped with page 1 to match.
                            docResult.PageOrSlideCount = 1

                            ' Only direct children of w:body are visited; w:sectPr and other
                            ' non-content elements produce no blocks because ExpandWordBlocks
                            ' yields nothing for them.
                            For Each blockEl As XElement In bodyEl.Elements()
                                ' Cancellation is checked once per top-level block. Image
                                ' references are then gathered from the whole block before
                                ' expansion, so pictures inside a table-of-contents SDT are still
                                ' collected even though its text is dropped.
                                ct.ThrowIfCancellationRequested()

                                ' 参照された画像を出現順に収集する。
                                CollectWordMediaRefs(blockEl, relMap, "本文", collectedRefs)

                                ' SDT / customXml のコンテナは子要素を展開してから段落/表として処理する。
                                ' これにより本文がコンテンツコントロール内にあるときの見出し判定を逃さない。
                                For Each leafEl As XElement In ExpandWordBlocks(blockEl)
                                    If leafEl.Name = WNs + "p" Then
                                        ' ParseWordParagraph returns Nothing for paragraphs whose
                                        ' text trims to empty, which keeps blank spacer paragraphs
                                        ' out of RawBlocks.
                                        Dim blk As ContentBlock = ParseWordParagraph(leafEl, headingStyleMap)
                                        If blk IsNot Nothing Then
                                            docResult.RawBlocks.Add(blk)
                                        End If
                                    ElseIf leafEl.Name = WNs + "tbl" Then
                                        ' Tables add one Paragraph block per row directly to
                                        ' RawBlocks instead of returning a value.
                                        ExtractWordTableBlocks(leafEl, docResult.RawBlocks)
                                    End If
                                Next
                            Next
                        End If

                        ' --- 本文内リンクされた画像の取り込み ---
                        ExtractMediaEntriesFromArchive(archive, "word/media/", collectedRefs, "Word内画像", filePath,
                                                        docResult, options, seenHashes,
                                                        skippedSmall, skippedDuplicate, skippedUnsupported, ct)
                    End Using
                End Using

            Catch ex As OperationCanceledException
                ' 取得済みの画像を破棄してから再送出する
                docResult.DisposeImages()
                ' Throw without an argument keeps the original stack trace. The ByRef skip
                ' counters are not rolled back, so increments already made during media extraction
                ' stay visible to the caller.
                Throw
            Catch ex As InvalidDataException
                ' パスワード付き Office 暗号化ファイル等は OOXML ZIP として開けないのでここに到達する。
                docResult.ErrorMessage = "Word (.docx) ファイルが破損しているか、パスワード保護された形式のため読み込めません。"
                ' ZipArchive raises InvalidDataException when the file is not a ZIP at all, which
                ' is why this case gets its own message ahead of the generic catch.
                docResult.ErrorDetail = ex.Message
            Catch ex As Exception
                ' Any other failure, such as a DOCTYPE rejected by LoadXmlEntry or malformed XML
                ' in document.xml, ends the whole extraction here; blocks and images added before
                ' the failure stay in the returned result.
                docResult.ErrorMessage = "Word (.docx) ファイルの内容を読み取れなかったため、抽出できませんでした。"
                docResult.ErrorDetail = ex.Message
            End Try

            Return docResult
        End Function

        ''' <summary>
        ''' PowerPoint (.pptx) ファイルを展開し、各スライドの本文構造と画像を抽出する。
        ''' </summary>
        ''' <exception cref="OperationCanceledException">キャンセル発生(呼び出し側が破棄処理を行う)</exception>
        Public Function ExtractPptx(filePath As String, options As ExtractOptions,
                                    seenHashes As HashSet(Of String),
                                    ByRef skippedSmall As Integer,
                                    ByRef skippedDuplicate As Integer,
                                    ByRef skippedUnsupported As Integer,
                                    ct As CancellationToken) As ExtractedDocumentResult

            ' As in ExtractDocx, the result exists before the Try so every path returns it
            ' populated with the source identity.
            Dim docResult As New ExtractedDocumentResult() With {
                .SourceFilePath = filePath,
                .SourceFileName = Path.GetFileName(filePath),
                .SourceType = DocumentSourceType.Pptx
            }

            Try
                Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    Using archive As New ZipArchive(fs, ZipArchiveMode.Read, leaveOpen:=False)
                        ct.ThrowIfCancellationRequested()

                        ' --- スライド順に本文と画像参照を列挙 ---
                        Dim slideEntries As List(Of Tuple(Of Integer, ZipArchiveEntry)) =
                            archive.Entries _
                            .Select(Function(e)
                                        ' Backslashes are normalised before matching. The anchored
                                        ' pattern admits only ppt/slides/slideN.xml, so slide
                                        ' rels, layouts and masters are excluded. Ordering by the
                                        ' parsed integer puts slide2 before slide10, which a
                                        ' string sort would not.
                                        Dim m As Match = SlideFileRegex.Match(e.FullName.Replace("\"c, "/"c))
                                        If m.Success Then
                                            Return Tuple.Create(Integer.Parse(m.Groups(1).Value), e)
                                        End If
                                        ' Non-matching entries become Nothing and are filtered out
                                        ' by the Where that follows.
                                        Return Nothing
                                    End Function) _
                            .Where(Function(t) t IsNot Nothing) _
                            .OrderBy(Function(t) t.Item1) _
                            .ToList()

                        ' The count includes slides that later fail to load and are skipped with a
                        ' warning.
                        docResult.PageOrSlideCount = slideEntries.Count

                        ' Shared across all slides so the media step sees references in slide
                        ' order; a media file used on several slides keeps only the label of its
                        ' first slide.
                        Dim collected As New List(Of Tuple(Of String, String)) ' (media path, location)

                        For Each slidePair As Tuple(Of Integer, ZipArchiveEntry) In slideEntries
                            ct.ThrowIfCancellationRequested()
                            Dim slideNo As Integer = slidePair.Item1
                            Dim slideEntry As ZipArchiveEntry = slidePair.Item2
                            Dim slideLabel As String = "スライド" & slideNo.ToString()

                            ' Each slide has its own relationship part, so rIds are resolved per
                            ' slide; a target such as ../media/image3.png resolves against
                            ' ppt/slides/ to ppt/media/image3.png.
                            Dim relFile As String = $"ppt/slides/_rels/slide{slideNo}.xml.rels"
                            Dim relMap As Dictionary(Of String, String) = LoadRelationshipMap(archive, relFile, "ppt/slides/")

                            Dim slideEl As XDocument
                            Try
                                ' Only XML, ZIP-data and IO errors are confined to this slide; any
                                ' other exception reaches the outer handler and aborts the whole
                                ' file.
                                slideEl = LoadXmlEntry(slideEntry)
                            Catch ex As Exception When TypeOf ex Is XmlException OrElse
                                                        TypeOf ex Is InvalidDataException OrElse
                                                        TypeOf ex Is IOException
                                docResult.Warnings.Add($"{docResult.SourceFileName} ({slideLabel}): スライドの内容を読み取れなかったため、このスライドをスキップしました（詳細: {ex.Message}）。")
                                Continue For
                            End Try

                            If slideEl.Root IsNot Nothing Then
                                ' slide 内のすべての画像(a:blip/@r:embed)を出現順に登録
                                For Each blip As XElement In slideEl.Descendants(ANs + "blip")
                                    ' Every a:blip anywhere in the slide counts, including those
                                    ' inside group shapes; rIds missing from the map, such as
                                    ' external links dropped by LoadRelationshipMap, are ignored.
                                    Dim rId As String = CStr(blip.Attribute(RNs + "embed"))
                                    If Not String.IsNullOrEmpty(rId) AndAlso relMap.ContainsKey(rId) Then
                                        collected.Add(Tuple.Create(relMap(rId), slideLabel))
                                    End If
                                Next

                                ' テキストボックス(sp)の抽出。placeholder種別で見出し／箇条書き／ページ番号を区別する。
                                For Each sp As XElement In slideEl.Descendants(PNs + "sp")
                                    ' Descendants also reaches shapes nested in groups. All text
                                    ' blocks of a slide are emitted before its table blocks,
                                    ' whatever their position on the slide.
                                    ExtractPowerPointShapeBlocks(sp, slideNo, docResult.RawBlocks)
                                Next

                                ' 表(a:tbl)の抽出
                                For Each atbl As XElement In slideEl.Descendants(ANs + "tbl")
                                    ExtractPowerPointTableBlocks(atbl, slideNo, docResult.RawBlocks)
                                Next
                            End If
                        Next

                        ' --- スライド画像の取り込み ---
                        ExtractMediaEntriesFromArchive(archive, "ppt/media/", collected, "スライド内画像", filePath,
                                                        docResult, options, seenHashes,
                                                        skippedSmall, skippedDuplicate, skippedUnsupported, ct)
                    End Using
                End Using

            Catch ex As OperationCanceledException
                ' As in ExtractDocx, images already accepted are released before the cancellation
                ' propagates.
                docResult.DisposeImages()
                Throw
            Catch ex As InvalidDataException
                ' パスワード付き Office 暗号化ファイル等は OOXML ZIP として開けないのでここに到達する。
                docResult.ErrorMessage = "PowerPoint (.pptx) ファイルが破損しているか、パスワード保護された形式のため読み込めません。"
                docResult.ErrorDetail = ex.Message
            Catch ex As Exception
                docResult.ErrorMessage = "PowerPoint (.pptx) ファイルの内容を読み取れなかったため、抽出できませんでした。"
                docResult.ErrorDetail = ex.Message
            End Try

            Return docResult
        End Function

        ' ----------------------------------------------------------------------
        '   Word 側ヘルパー
        ' ----------------------------------------------------------------------

        ''' <summary>
        ''' 見出し段落の判定に使う styleId → 見出し階層 (1..3) の対応表を構築する。
        ''' 直接の outlineLvl / 段落スタイル名 / basedOn をたどるフォールバックの3段階で
        ''' 推定し、日本語標準テンプレ(見出し1)や非日本語環境の "Heading 1" にも対応する。
        ''' </summary>
        Private Function LoadWordHeadingStyleMap(archive As ZipArchive) As Dictionary(Of String, Integer)
            ' Keys compare case-insensitively, so pStyle values match whatever their case; a
            ' missing styles.xml yields an empty map, leaving only direct outline levels and name
            ' inference.
            Dim map As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
            Dim entry As ZipArchiveEntry = FindEntryIgnoreCase(archive, "word/styles.xml")
            If entry Is Nothing Then Return map

            Try
                Dim doc As XDocument = LoadXmlEntry(entry)

                ' basedOn 系統を辿るための中間情報
                Dim basedOnMap As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)  ' styleId -> baseStyleId

                ' The first pass records each style's basedOn parent and assigns a level to styles
                ' that define one directly or by name; inherited levels wait for the second pass
                ' so every parent has been seen.
                For Each styleEl As XElement In doc.Descendants(WNs + "style")
                    Dim styleId = CStr(styleEl.Attribute(WNs + "styleId"))
                    If String.IsNullOrEmpty(styleId) Then Continue For

                    ' basedOn
                    Dim basedOn = styleEl.Element(WNs + "basedOn")
                    If basedOn IsNot Nothing Then
                        Dim baseId As String = CStr(basedOn.Attribute(WNs + "val"))
                        If Not String.IsNullOrEmpty(baseId) Then
                            basedOnMap(styleId) = baseId
                        End If
                    End If

                    ' 段落スタイル側（pPr -> outlineLvl）を優先。
                    Dim pPr = styleEl.Element(WNs + "pPr")
                    Dim outlineLvl = pPr?.Element(WNs + "outlineLvl")
                    If outlineLvl IsNot Nothing Then
                        Dim s = CStr(outlineLvl.Attribute(WNs + "val"))
                        Dim n As Integer = -1
                        ' Only outline levels 0 to 2 count, giving levels 1 to 3; an outlineLvl of
                        ' 3 or more is ignored here and the style falls through to name inference.
                        If Integer.TryParse(s, n) AndAlso n >= 0 AndAlso n <= 2 Then
                            map(styleId) = n + 1
                            Continue For
                        End If
                    End If

                    ' フォールバック: styleId / 表示名 から見出し名を推定
                    Dim inferred As Integer = InferHeadingLevelFromStyleName(CStr(styleEl.Element(WNs + "name")?.Attribute(WNs + "val")))
                    ' The display name is tried first and the styleId second, so a style named
                    ' Heading 2 with the id Heading2 yields 2 either way.
                    If inferred = 0 Then inferred = InferHeadingLevelFromStyleName(styleId)
                    If inferred > 0 Then map(styleId) = inferred
                Next

                ' basedOn のたどり上げ（最大 5 段まで）
                For Each kv In basedOnMap
                    ' Styles that already have a level keep it. The others climb the basedOn chain
                    ' for at most five steps and take the first ancestor level found. For example,
                    ' MyHead basedOn Heading1 inherits 1, while a loop or a chain longer than five
                    ' links stops without a level.
                    If map.ContainsKey(kv.Key) Then Continue For
                    Dim cur = kv.Value
                    For i As Integer = 0 To 4
                        If String.IsNullOrEmpty(cur) Then Exit For
                        Dim lvl As Integer = 0
                        If map.TryGetValue(cur, lvl) Then
                            map(kv.Key) = lvl
                            Exit For
                        End If
                        Dim parent As String = Nothing
                        If Not basedOnMap.TryGetValue(cur, parent) Then Exit For
                        cur = parent
                    Next
                Next
            Catch
                ' 失敗時はそれまでに構築した map を返す
            End Try

            Return map
        End Function

        ''' <summary>
        ''' styleId / 表示名(name val)から見出し階層 (1..3) を推定する。
        ''' "Heading 1"/"見出し 1"/"Title" 等のパターンをカバーする。
        ''' 該当しなければ 0 を返す。
        ''' </summary>
        Private Shared Function InferHeadingLevelFromStyleName(styleName As String) As Integer
            If String.IsNullOrWhiteSpace(styleName) Then Return 0
            ' Lower-casing makes the title and heading checks case-insensitive; the Japanese names
            ' are unaffected.
            Dim s = styleName.Trim().ToLowerInvariant()

            ' 表題 / 副題 の標準スタイル名
            If s = "title" OrElse s = "表題" Then Return 1
            If s = "subtitle" OrElse s = "副題" Then Return 2

            ' Heading 1..6 / 見出し 1..6
            Dim m As Match = Regex.Match(s, "^(?:heading|見出し)\s*([1-6])$", RegexOptions.IgnoreCase)
            ' Whitespace between word and digit is optional, so heading1, Heading 1 and 見出し 1 all
            ' match; anything after the digit, as in Heading 1 Char, fails the anchored match and
            ' gives 0.
            If m.Success Then
                Dim n As Integer = Integer.Parse(m.Groups(1).Value)
                If n <= 3 Then Return n
                Return 3 ' 4 階層以下は 3 扱い
            End If
            Return 0
        End Function

        ''' <summary>w:p 要素を本文要素に変換。判定: 見出し(3段階対応) → 箇条書き(w:numPr必須) → 段落。空段落はnothing。</summary>
        Private Function ParseWordParagraph(pEl As XElement, headingStyleMap As Dictionary(Of String, Integer)) As ContentBlock
            ' Text is taken first so empty paragraphs are dropped before any style work; line
            ' breaks inside the paragraph survive as LF characters because Trim only removes them
            ' at the ends.
            Dim sb As New StringBuilder()
            ExtractWordTextRecursive(pEl, sb)
            Dim text As String = sb.ToString().Trim()
            If String.IsNullOrEmpty(text) Then Return Nothing

            Dim kind As ContentBlockKind = ContentBlockKind.Paragraph
            Dim pPr As XElement = pEl.Element(WNs + "pPr")
            ' A paragraph without w:pPr is always a plain Paragraph, since both heading and list
            ' detection read from it.
            If pPr IsNot Nothing Then
                ' 1. 直接の outlineLvl を最優先
                Dim lvl As Integer = 0
                Dim outlineLvl As XElement = pPr.Element(WNs + "outlineLvl")
                If outlineLvl IsNot Nothing Then
                    Dim n As Integer = -1
                    If Integer.TryParse(CStr(outlineLvl.Attribute(WNs + "val")), n) AndAlso n >= 0 AndAlso n <= 2 Then
                        lvl = n + 1
                    End If
                End If

                ' 2. 段落スタイル参照から map または名前ヒューリスティックで広げる
                If lvl = 0 Then
                    Dim styleRef As String = CStr(pPr.Element(WNs + "pStyle")?.Attribute(WNs + "val"))
                    If Not String.IsNullOrEmpty(styleRef) Then
                        ' A miss resets lvl to 0, and only then is the raw style reference run
                        ' through name inference, which covers styles absent from styles.xml.
                        If Not headingStyleMap.TryGetValue(styleRef, lvl) Then
                            lvl = InferHeadingLevelFromStyleName(styleRef)
                        End If
                    End If
                End If

                Select Case lvl
                    Case 1 : kind = ContentBlockKind.Heading1
                    Case 2 : kind = ContentBlockKind.Heading2
                    Case 3 : kind = ContentBlockKind.Heading3
                    Case Else
                        ' 3. numPr を持つ段落のみ箇条書き(小さな番号付き/番号なしリストを想定)
                        If pPr.Element(WNs + "numPr") IsNot Nothing Then
                            ' Numbering is checked only when no heading level was found, so a
                            ' numbered heading stays a heading.
                            kind = ContentBlockKind.ListItem
                        End If
                End Select
            End If

            Return New ContentBlock() With {
                .Kind = kind,
                .Text = text,
                .IsFromPdf = False,
                .PageOrSlideNumber = 1,
                .HasParagraphBreakBefore = True
            }
        End Function

        ''' <summary>段落要素を再帰走査し、本文テキストを抽出する(削除履歴・instrText・fldData・校正マーカー・ブックマーク・mc:Fallback 等の非本文要素は除外)。</summary>
        Private Sub ExtractWordTextRecursive(element As XElement, sb As StringBuilder)
            ' WordprocessingML elements are matched by local name. The empty cases drop the
            ' element with its whole subtree, t contributes text, tab becomes a space, br or cr
            ' becomes a line feed, and anything else, such as runs, hyperlinks or insertion
            ' wrappers, is descended into.
            For Each child As XElement In element.Elements()
                Dim name As String = child.Name.LocalName
                If child.Name.Namespace = WNs Then
                    Select Case name
                        Case "pPr", "rPr"
                        Case "del"                        ' 削除履歴テキストは本文ではない
                        Case "instrText"                  ' フィールドコード (PAGE 等)
                        Case "fldData"
                        Case "proofErr"                   ' 校正エラーマーカー
                        Case "bookmarkStart", "bookmarkEnd"
                        ' delText is matched together with t but never appended, so deleted text
                        ' is skipped even where no w:del wrapper surrounds it.
                        Case "t", "delText"
                            If name = "t" Then sb.Append(child.Value)
                        Case "tab"
                            sb.Append(" "c)
                        Case "br", "cr"
                            sb.Append(ChrW(10))
                        Case Else
                            ExtractWordTextRecursive(child, sb)
                    End Select
                ElseIf name <> "Fallback" Then
                    ' Foreign-namespace elements such as mc:AlternateContent are searched for
                    ' nested w:t, except any element whose local name is Fallback, so content
                    ' duplicated in a Choice and its Fallback is read once.
                    ExtractWordTextRecursive(child, sb)
                End If
            Next
        End Sub

        ''' <summary>SDT が目次ギャラリーブロック("Table of Contents")かを判定する。</summary>
        Private Shared Function IsTableOfContentsSdt(sdtEl As XElement) As Boolean
            ' Each step uses ?., so an SDT without sdtPr, docPartObj or docPartGallery yields
            ' Nothing, which compares unequal and is not treated as a table of contents.
            Return String.Equals(
                CStr(sdtEl.Element(WNs + "sdtPr")?.Element(WNs + "docPartObj")?.Element(WNs + "docPartGallery")?.Attribute(WNs + "val")),
                "Table of Contents",
                StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' 表のセル(w:tc) 内容をセル単位の文字列リストに変換する。
        ''' セル内の段落は個別に、入れ子の表は子のセルを再帰的に平坦化して追加する。
        ''' </summary>
        Private Function CollectWordCellTexts(tcEl As XElement) As List(Of String)
            ' Each non-empty paragraph becomes its own entry, and nested tables are flattened cell
            ' by cell through recursion, so a cell holding a 2x2 table contributes up to four
            ' entries after any paragraphs before it.
            Dim cells As New List(Of String)
            For Each childEl As XElement In tcEl.Elements()
                For Each leafEl As XElement In ExpandWordBlocks(childEl)
                    If leafEl.Name = WNs + "p" Then
                        Dim sb As New StringBuilder()
                        ExtractWordTextRecursive(leafEl, sb)
                        Dim cellText As String = sb.ToString().Trim()
                        If Not String.IsNullOrEmpty(cellText) Then cells.Add(cellText)
                    ElseIf leafEl.Name = WNs + "tbl" Then
                        For Each subTr As XElement In leafEl.Elements(WNs + "tr")
                            For Each subTc As XElement In subTr.Elements(WNs + "tc")
                                cells.AddRange(CollectWordCellTexts(subTc))
                            Next
                        Next
                    End If
                Next
            Next
            Return cells
        End Function

        ''' <summary>Word 表(w:tbl) を行ごとに段落として出力する。各行のセルは " / " で結合する。</summary>
        Private Sub ExtractWordTableBlocks(tblEl As XElement, outputBlocks As List(Of ContentBlock))
            ' Rows with no text emit nothing. Empty cells are dropped rather than kept as blanks,
            ' so cells A, empty, B become A / B and column positions are not preserved; paragraphs
            ' within one cell are joined by a space.
            For Each trEl As XElement In tblEl.Elements(WNs + "tr")
                Dim cellTexts As New List(Of String)
                For Each tcEl As XElement In trEl.Elements(WNs + "tc")
                    Dim cellParts As List(Of String) = CollectWordCellTexts(tcEl)
                    If cellParts.Count > 0 Then cellTexts.Add(String.Join(" ", cellParts))
                Next
                If cellTexts.Count > 0 Then
                    outputBlocks.Add(New ContentBlock() With {
                        .Kind = ContentBlockKind.Paragraph,
                        .Text = String.Join(" / ", cellTexts),
                        .IsFromPdf = False,
                        .HasParagraphBreakBefore = True
                    })
                End If
            Next
        End Sub

        ' ----------------------------------------------------------------------
        '   PowerPoint 側ヘルパー
        ' ----------------------------------------------------------------------

        ''' <summary>
        ''' PPTX のテキストボックス(p:sp)を a:p 単位で走査し、
        ''' 箇条書き段落は ListItem、それ以外は見出し/段落として追加する(スライド番号/日付/フッター placeholder は除外)。
        ''' </summary>
        Private Sub ExtractPowerPointShapeBlocks(spEl As XElement, slideNo As Integer, outputBlocks As List(Of ContentBlock))
            ' The ph element sits under nvSpPr/nvPr; a shape without one gets an empty type and is
            ' handled like ordinary non-title text.
            Dim phEl As XElement = spEl.Element(PNs + "nvSpPr")?.Element(PNs + "nvPr")?.Element(PNs + "ph")
            ' Lower-casing lets the checks compare against sldnum, ctrtitle and subtitle while the
            ' XML spells them sldNum, ctrTitle and subTitle.
            Dim phType As String = If(CStr(phEl?.Attribute("type")), String.Empty).ToLowerInvariant()

            ' スライド番号 / 日付 / フッター placeholder はノイズなので出力しない
            If phType = "sldnum" OrElse phType = "dt" OrElse phType = "ftr" Then Return

            Dim txBodyEl As XElement = spEl.Element(PNs + "txBody")
            ' Shapes without a text body add nothing.
            If txBodyEl Is Nothing Then Return

            ' title/ctrTitle → Heading1, subTitle → Heading2 に丸める。
            ' それ以外の placeholder (body / obj 等) からの箇条書き/段落を収録する。
            Dim isTitlePlaceholder As Boolean = (phType = "title" OrElse phType = "ctrtitle")
            Dim isSubtitlePlaceholder As Boolean = (phType = "subtitle")

            ' Materialised as a list because the number of a:p elements, blank ones included,
            ' feeds the body-placeholder list rule below.
            Dim aPs As List(Of XElement) = txBodyEl.Elements(ANs + "p").ToList()
            For Each pEl As XElement In aPs
                Dim text As String = ExtractDrawingParagraphText(pEl)
                If String.IsNullOrWhiteSpace(text) Then Continue For

                Dim kind As ContentBlockKind
                ' Every non-empty paragraph of a title placeholder becomes its own Heading1, so a
                ' two-line title yields two headings.
                If isTitlePlaceholder Then
                    kind = ContentBlockKind.Heading1
                ElseIf isSubtitlePlaceholder Then
                    kind = ContentBlockKind.Heading2
                Else
                    kind = ContentBlockKind.Paragraph
                    Dim pPr As XElement = pEl.Element(ANs + "pPr")
                    Dim hasBuNone As Boolean = pPr?.Element(ANs + "buNone") IsNot Nothing
                    Dim hasBullet As Boolean = pPr?.Element(ANs + "buChar") IsNot Nothing _
                        OrElse pPr?.Element(ANs + "buAutoNum") IsNot Nothing _
                        OrElse pPr?.Element(ANs + "buBlip") IsNot Nothing
                    Dim lvlStr As String = CStr(pPr?.Attribute("lvl"))
                    Dim lvlN As Integer = 0
                    ' TryParse leaves lvlN at 0 when lvl is absent or not a number, so such
                    ' paragraphs count as top level.
                    Integer.TryParse(lvlStr, lvlN)

                    ' buNone rules out list treatment. Otherwise a paragraph is a ListItem if it
                    ' declares a bullet, sits at level 1 or deeper, or belongs to a body
                    ' placeholder with two or more a:p elements. A body placeholder with three
                    ' plain paragraphs yields three ListItems; the same text in an untyped
                    ' placeholder stays as Paragraphs.
                    If Not hasBuNone Then
                        If hasBullet OrElse lvlN >= 1 OrElse (phType = "body" AndAlso aPs.Count >= 2) Then
                            kind = ContentBlockKind.ListItem
                        End If
                    End If
                End If

                outputBlocks.Add(New ContentBlock() With {
                    .Kind = kind,
                    .Text = text,
                    .IsFromPdf = False,
                    .PageOrSlideNumber = slideNo,
                    .HasParagraphBreakBefore = True
                })
            Next
        End Sub

        ''' <summary>PowerPoint 表(a:tbl) をスライドに1行ずつ出力する。各行は " / " で結合する。</summary>
        Private Sub ExtractPowerPointTableBlocks(tblEl As XElement, slideNo As Integer, outputBlocks As List(Of ContentBlock))
            ' Cells without a text body are skipped. Rows are otherwise built as in Word:
            ' non-blank paragraphs are joined by a space and cells by " / ", and all-empty rows
            ' are dropped. Cells Name and two paragraphs 10 and yen give Name / 10 yen.
            For Each trEl As XElement In tblEl.Elements(ANs + "tr")
                Dim cellTexts As New List(Of String)
                For Each tcEl As XElement In trEl.Elements(ANs + "tc")
                    Dim txBody As XElement = tcEl.Element(ANs + "txBody")
                    If txBody Is Nothing Then Continue For
                    Dim cellParts As New List(Of String)
                    For Each pEl As XElement In txBody.Elements(ANs + "p")
                        Dim pText As String = ExtractDrawingParagraphText(pEl)
                        If Not String.IsNullOrWhiteSpace(pText) Then cellParts.Add(pText)
                    Next
                    If cellParts.Count > 0 Then
                        cellTexts.Add(String.Join(" ", cellParts))
                    End If
                Next
                If cellTexts.Count > 0 Then
                    outputBlocks.Add(New ContentBlock() With {
                        .Kind = ContentBlockKind.Paragraph,
                        .Text = String.Join(" / ", cellTexts),
                        .IsFromPdf = False,
                        .PageOrSlideNumber = slideNo,
                        .HasParagraphBreakBefore = True
                    })
                End If
            Next
        End Sub

        ''' <summary>PPTX DrawingML 段落からテキストを抽出する(a:r/a:fld/a:br に対応)。</summary>
        Private Shared Function ExtractDrawingParagraphText(pEl As XElement) As String
            Dim sb As New StringBuilder()
            ' Only direct children are read: text of runs and fields such as slide numbers is
            ' appended, a:br becomes a line feed, and properties or other elements are ignored.
            For Each child As XElement In pEl.Elements()
                If child.Name = ANs + "r" OrElse child.Name = ANs + "fld" Then
                    Dim tEl As XElement = child.Element(ANs + "t")
                    If tEl IsNot Nothing Then sb.Append(tEl.Value)
                ElseIf child.Name = ANs + "br" Then
                    sb.Append(ChrW(10))
                End If
            Next
            Return sb.ToString().Trim()
        End Function

        ' ----------------------------------------------------------------------
        '   メディアアーカイブ展開(画像参照解決込み)
        ' ----------------------------------------------------------------------

        ''' <summary>要素内の a:blip(r:embed) / v:imagedata(r:id) を relMap 経由で media パスに解決し、orderedList に追加する。</summary>
        Private Sub CollectWordMediaRefs(element As XElement, relMap As Dictionary(Of String, String),
                                                 locationLabel As String,
                                                 orderedList As List(Of Tuple(Of String, String)))
            ' Both DrawingML pictures and VML images are resolved. All blips in the element are
            ' added before all VML images, so within one block their relative order follows
            ' element type, not position.
            For Each blip As XElement In element.Descendants(ANs + "blip")
                Dim rId As String = CStr(blip.Attribute(RNs + "embed"))
                If Not String.IsNullOrEmpty(rId) AndAlso relMap.ContainsKey(rId) Then
                    orderedList.Add(Tuple.Create(relMap(rId), locationLabel))
                End If
            Next
            For Each imgData As XElement In element.Descendants(VNs + "imagedata")
                Dim rId As String = CStr(imgData.Attribute(RNs + "id"))
                If Not String.IsNullOrEmpty(rId) AndAlso relMap.ContainsKey(rId) Then
                    orderedList.Add(Tuple.Create(relMap(rId), locationLabel))
                End If
            Next
        End Sub

        ''' <summary>メディアエントリを参照順に取り込み、参照されていないエントリは defaultLocation ラベルで後に続けて取り込む。</summary>
        Private Sub ExtractMediaEntriesFromArchive(archive As ZipArchive,
                                                    mediaPrefix As String,
                                                    orderedRefs As List(Of Tuple(Of String, String)),
                                                    defaultLocation As String,
                                                    sourceFilePath As String,
                                                    docResult As ExtractedDocumentResult,
                                                    options As ExtractOptions,
                                                    seenHashes As HashSet(Of String),
                                                    ByRef skippedSmall As Integer,
                                                    ByRef skippedDuplicate As Integer,
                                                    ByRef skippedUnsupported As Integer,
                                                    ct As CancellationToken)

            ' 本文で参照されていない孤児メディアも defaultLocation ラベルで救済する必要があるため、
            ' 一度すべての media エントリを辞書化してから orderedRefs 順にアクセスする。
            Dim allMedia As New Dictionary(Of String, ZipArchiveEntry)(StringComparer.OrdinalIgnoreCase)
            ' Keys use forward slashes so they match paths from ResolveRelativeZipPath, and they
            ' compare case-insensitively; directory entries and zero-length entries are left out,
            ' so a reference to an empty media part is ignored.
            For Each z In archive.Entries
                Dim entryFullName As String = z.FullName.Replace("\"c, "/"c)
                If entryFullName.StartsWith(mediaPrefix, StringComparison.OrdinalIgnoreCase) AndAlso
                   Not entryFullName.EndsWith("/", StringComparison.Ordinal) AndAlso
                   z.Length > 0 Then
                    allMedia(entryFullName) = z
                End If
            Next

            ' handled lets each media entry be imported at most once; when a path is referenced
            ' repeatedly, only the first reference and its location label are used.
            Dim handled As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim mediaWithLocation As New List(Of Tuple(Of ZipArchiveEntry, String))

            ' --- 本文内で参照された順の取出し ---
            For Each rt In orderedRefs
                Dim mediaPath As String = rt.Item1
                ' References whose path lies outside mediaPrefix, such as embedded objects, are
                ' not in allMedia and are skipped here.
                If allMedia.ContainsKey(mediaPath) AndAlso Not handled.Contains(mediaPath) Then
                    handled.Add(mediaPath)
                    mediaWithLocation.Add(Tuple.Create(allMedia(mediaPath), rt.Item2))
                End If
            Next

            ' --- 孤児メディア ---
            Dim orphan = allMedia _
                .Where(Function(kv) Not handled.Contains(kv.Key)) _
                .OrderBy(Function(kv) BuildNaturalSortKey(kv.Key), StringComparer.OrdinalIgnoreCase) _
                .ToList()
            ' Unreferenced entries follow all referenced ones, ordered by BuildNaturalSortKey so
            ' image2.png precedes image10.png, and carry defaultLocation as their label.
            For Each kv In orphan
                mediaWithLocation.Add(Tuple.Create(kv.Value, defaultLocation))
            Next

            ' --- 実体の抽出 ---
            For Each item In mediaWithLocation
                ' Cancellation is checked before each entry, so a long run of large images can be
                ' interrupted between reads.
                ct.ThrowIfCancellationRequested()
                Dim entry As ZipArchiveEntry = item.Item1
                Dim location As String = item.Item2
                Dim originalFileName As String = Path.GetFileName(entry.FullName)
                Dim originalExtension As String = Path.GetExtension(originalFileName)

                ' 動画・音声は画像ではないため対象外 ※サイズ判定より先に判定する
                If NonImageMediaExtensions.Contains(originalExtension) Then
                    ' Audio and video are rejected by extension before the size check; they
                    ' produce a warning but increment none of the skip counters.
                    docResult.Warnings.Add($"{docResult.SourceFileName} ({originalFileName}): 動画・音声ファイルは画像ではないため対象外としました。")
                    Continue For
                End If

                ' zip-bomb / 異常に巨大なエントリはメモリ展開前にスキップ
                If entry.Length > MaxMediaEntryBytes Then
                    ' Length is the uncompressed size recorded in the archive, so oversized
                    ' entries are refused before any bytes are inflated; a 300,000,000-byte entry
                    ' is reported as 286 MB because of the integer division.
                    skippedUnsupported += 1
                    docResult.Warnings.Add($"{docResult.SourceFileName} ({originalFileName}): データが大きすぎる（約 {entry.Length \ (1024 * 1024):N0} MB）ため、読み込まずにスキップしました。")
                    Continue For
                End If

                Dim rawBytes As Byte()
                Try
                    ' The whole entry is buffered because the image processor takes a byte array;
                    ' the size cap above is checked first.
                    rawBytes = ReadAllBytes(entry)
                Catch ex As Exception When TypeOf ex Is InvalidDataException OrElse TypeOf ex Is IOException
                    skippedUnsupported += 1
                    docResult.Warnings.Add($"{docResult.SourceFileName} ({originalFileName}): 画像データが破損しているため読み込めず、スキップしました（詳細: {ex.Message}）。")
                    Continue For
                End Try

                ' Hashing, size thresholds and format checks happen inside the image processor;
                ' seenHashes is passed through, so duplicate detection spans every document that
                ' shares the same set.
                Dim inspect As ImageInspectResult = _imageProcessor.InspectAndCreateItem(
                    rawBytes, originalFileName, originalExtension, sourceFilePath,
                    docResult.SourceFileName, location, options, seenHashes)

                ' Only accepted items are stored. Small and duplicate skips are only counted,
                ' while unsupported skips also forward the processor's warning when it supplies
                ' one.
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

        ' ----------------------------------------------------------------------
        '   ZIP / XML ユーティリティ
        ' ----------------------------------------------------------------------

        ''' <summary>relsXml の Relationship/@Id → ZIP 内パス を解決する。</summary>
        Private Shared Function LoadRelationshipMap(archive As ZipArchive, relEntryPath As String, baseFolder As String) As Dictionary(Of String, String)
            ' Ids compare case-insensitively, and a repeated Id keeps the last target seen.
            Dim map As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Dim relEntry As ZipArchiveEntry = FindEntryIgnoreCase(archive, relEntryPath)
            If relEntry Is Nothing Then Return map

            Try
                Dim relDoc As XDocument = LoadXmlEntry(relEntry)
                For Each rel As XElement In relDoc.Descendants(RelNs + "Relationship")
                    Dim id As String = CStr(rel.Attribute("Id"))
                    Dim target As String = CStr(rel.Attribute("Target"))
                    Dim targetMode As String = CStr(rel.Attribute("TargetMode"))
                    If String.IsNullOrEmpty(id) OrElse String.IsNullOrEmpty(target) Then Continue For
                    ' 外部リンク(ネットワークパス等)はスキップ
                    If String.Equals(targetMode, "External", StringComparison.OrdinalIgnoreCase) Then Continue For
                    ' Targets are made archive-relative against baseFolder, the folder of the
                    ' source part; media/image1.png with word/ gives word/media/image1.png.
                    Dim zipPath As String = ResolveRelativeZipPath(baseFolder, target)
                    map(id) = zipPath
                Next
            Catch
                ' 読み取り失敗時はそれまでに解決できた map を返す
            End Try
            Return map
        End Function

        ''' <summary>
        ''' ZIP 内部の相対パス解決。'/' 結合、'..'/'.' 除去し ZIP 外部へのエスケープ(Zip-Slip)を防ぐ。
        ''' </summary>
        Private Shared Function ResolveRelativeZipPath(baseFolder As String, target As String) As String
            ' A leading slash marks a package-absolute target, which is returned without the slash
            ' and without dot-segment processing.
            Dim t As String = target.Replace("\"c, "/"c)
            If t.StartsWith("/", StringComparison.Ordinal) Then
                Return t.TrimStart("/"c)
            End If
            Dim combined As String = baseFolder.TrimEnd("/"c) & "/" & t
            ' Segments are replayed on a stack: "." is dropped and ".." pops the previous segment
            ' but never below the root. So ppt/slides/ plus ../media/image1.png becomes
            ' ppt/media/image1.png, and extra ".." segments cannot climb above the archive root.
            Dim parts As String() = combined.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim stack As New Stack(Of String)
            For Each p In parts
                If p = "." Then
                    ' 何もしない
                ElseIf p = ".." Then
                    If stack.Count > 0 Then stack.Pop()
                Else
                    stack.Push(p)
                End If
            Next
            ' A Stack enumerates from the top, so Reverse restores left-to-right order before
            ' joining.
            Return String.Join("/", stack.Reverse())
        End Function

        ''' <summary>大文字小文字を無視してエントリを検索する</summary>
        Private Shared Function FindEntryIgnoreCase(archive As ZipArchive, path As String) As ZipArchiveEntry
            ' This is a linear scan where the first case-insensitive match wins, so each lookup
            ' costs time proportional to the number of entries.
            Dim normalized As String = path.Replace("\"c, "/"c)
            For Each e In archive.Entries
                If String.Equals(e.FullName.Replace("\"c, "/"c), normalized, StringComparison.OrdinalIgnoreCase) Then
                    Return e
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>ZIP エントリの XML を XDocument として読み込む(DTD・外部エンティティは受け付けない)。</summary>
        Private Shared Function LoadXmlEntry(entry As ZipArchiveEntry) As XDocument
            ' With DTDs prohibited, a DOCTYPE throws XmlException, and with no resolver, external
            ' references are not fetched; IgnoreWhitespace drops whitespace-only nodes between
            ' elements.
            Dim settings As New XmlReaderSettings() With {
                .DtdProcessing = DtdProcessing.Prohibit,
                .XmlResolver = Nothing,
                .IgnoreWhitespace = True
            }
            Using s As Stream = entry.Open()
                Using reader As XmlReader = XmlReader.Create(s, settings)
                    Return XDocument.Load(reader)
                End Using
            End Using
        End Function

        ''' <summary>ZIP エントリを byte[] バッファへ完全展開する。</summary>
        Private Shared Function ReadAllBytes(entry As ZipArchiveEntry) As Byte()
            ' The stream is copied to memory in full; the media caller checks the entry size
            ' first.
            Using s As Stream = entry.Open()
                Using ms As New MemoryStream()
                    s.CopyTo(ms)
                    Return ms.ToArray()
                End Using
            End Using
        End Function

        ''' <summary>メディア名の自然順ソート用キーを作る(数字列を 0 詰め 8 桁に変換)。</summary>
        Private Shared Function BuildNaturalSortKey(input As String) As String
            ' Every digit run is left-padded to eight digits, so image2.png becomes
            ' image00000002.png and image10.png becomes image00000010.png, which an ordinal
            ' comparison then sorts numerically; runs already eight or more digits long are
            ' unchanged.
            Return DigitRunRegex.Replace(input, Function(m) m.Value.PadLeft(8, "0"c))
        End Function

        ''' <summary>
        ''' コンテナ要素(SDT / customXml)を再帰的に展開し、本文ブロック(w:p / w:tbl)だけを列挙する。目次 SDT は除外する。
        ''' </summary>
        Private Iterator Function ExpandWordBlocks(element As XElement) As IEnumerable(Of XElement)
            ' Paragraphs and tables are yielded as they are. A non-TOC SDT yields the expanded
            ' contents of sdtContent, customXml yields its expanded children, and any other
            ' element yields nothing; recursion handles nesting of any depth.
            If element.Name = WNs + "p" OrElse element.Name = WNs + "tbl" Then
                Yield element
            ElseIf element.Name = WNs + "sdt" Then
                If IsTableOfContentsSdt(element) Then Return
                Dim sdtContent As XElement = element.Element(WNs + "sdtContent")
                If sdtContent IsNot Nothing Then
                    For Each child As XElement In sdtContent.Elements()
                        For Each el As XElement In ExpandWordBlocks(child)
                            Yield el
                        Next
                    Next
                End If
            ElseIf element.Name = WNs + "customXml" Then
                For Each child As XElement In element.Elements()
                    For Each el As XElement In ExpandWordBlocks(child)
                        Yield el
                    Next
                Next
            End If
        End Function

    End Class

End Namespace
