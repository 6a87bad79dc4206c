' Holds extraction output at two levels: ExtractedDocumentResult for one source file, and
' ExtractedBundle for a run over several files, which adds merged text, merged HTML and a combined
' image list. Both compute their counts and flags from the stored data on every read instead of
' caching them. Both own ExtractedImageItem objects and release them by disposing each one and
' clearing the list; the bundle does this once through IDisposable.
Namespace Models

    ''' <summary>
    ''' 1ファイルからの抽出結果。
    ''' </summary>
    Public Class ExtractedDocumentResult

        Public Property SourceFilePath As String = String.Empty

        Public Property SourceFileName As String = String.Empty

        Public Property SourceType As DocumentSourceType = DocumentSourceType.Unknown

        ''' <summary>
        ''' PDF=ページ数、DOCX=本文のページ数相当（未算出なら0）、PPTX=スライド数。
        ''' </summary>
        Public Property PageOrSlideCount As Integer = 0

        ''' <summary>
        ''' ノイズ除去前の抽出ブロック列。
        ''' </summary>
        Public Property RawBlocks As New List(Of ContentBlock)

        ''' <summary>
        ''' クリーニング後のブロック列。
        ''' </summary>
        Public Property CleanedBlocks As New List(Of ContentBlock)

        ''' <summary>
        ''' クリーニング後のプレーンテキスト全文。
        ''' </summary>
        Public Property CleanedPlainText As String = String.Empty

        ''' <summary>
        ''' クリーニング後のHTML全文。
        ''' </summary>
        Public Property CleanHtml As String = String.Empty

        ''' <summary>
        ''' クリーニングで除外された画像も含む元画像リスト。
        ''' </summary>
        Public Property Images As New List(Of ExtractedImageItem)

        ''' <summary>
        ''' このファイル内で発生した警告。
        ''' </summary>
        Public Property Warnings As New List(Of String)

        ''' <summary>
        ''' Any message that is not empty or whitespace marks the document as failed through
        ''' HasError; ErrorDetail has no effect on that flag.
        ''' </summary>
        Public Property ErrorMessage As String = String.Empty

        Public Property ErrorDetail As String = String.Empty

        Public ReadOnly Property HasError As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(ErrorMessage)
            End Get
        End Property

        Public ReadOnly Property ExtractedCharCount As Integer
            Get
                If String.IsNullOrEmpty(CleanedPlainText) Then Return 0
                ' Strips CR and LF before counting, so line breaks never add to the total; for
                ' example "ab" & vbCrLf & "c" counts as 3.
                Return CleanedPlainText.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty).Length
            End Get
        End Property

        Public ReadOnly Property SourceTypeDisplay As String
            Get
                ' Any value not matched here, including Unknown, falls back to a fixed label.
                Select Case SourceType
                    Case DocumentSourceType.Pdf : Return "PDF"
                    Case DocumentSourceType.Docx : Return "Word (.docx)"
                    Case DocumentSourceType.Pptx : Return "PowerPoint (.pptx)"
                    Case Else : Return "不明"
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Disposes every image, including those excluded during cleaning, then empties the list.
        ''' No flag is set, so a second call finds an empty list and does nothing.
        ''' </summary>
        Public Sub DisposeImages()
            For Each img In Images
                img.Dispose()
            Next
            Images.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' 複数ファイル処理時のバンドル結果。
    ''' </summary>
    Public Class ExtractedBundle
        Implements IDisposable

        ''' <summary>
        ''' Makes Dispose release the images only on its first call.
        ''' </summary>
        Private _disposed As Boolean = False

        Public Property Documents As New List(Of ExtractedDocumentResult)

        ''' <summary>
        ''' The bundle's own image list. Dispose releases these images but does not call
        ''' DisposeImages on the entries in Documents.
        ''' </summary>
        Public Property Images As New List(Of ExtractedImageItem)

        Public Property CombinedPlainText As String = String.Empty

        Public Property CombinedCleanHtml As String = String.Empty

        Public Property SkippedSmallImageCount As Integer = 0

        Public Property SkippedDuplicateImageCount As Integer = 0

        Public Property SkippedUnsupportedImageCount As Integer = 0

        Public Property Warnings As New List(Of String)

        Public Property WasCancelled As Boolean = False

        Public ReadOnly Property TotalDocumentCount As Integer
            Get
                Return Documents.Count
            End Get
        End Property

        Public ReadOnly Property SuccessDocumentCount As Integer
            Get
                ' Scans Documents on every read and leaves out documents whose ErrorMessage marks
                ' them as failed.
                Return Documents.Where(Function(d) Not d.HasError).Count()
            End Get
        End Property

        Public ReadOnly Property SelectedImageCount As Integer
            Get
                ' Counts only images whose IsSelected is True, rescanning the list on each read.
                Return Images.Where(Function(img) img.IsSelected).Count()
            End Get
        End Property

        Public ReadOnly Property TotalCharCount As Integer
            Get
                If String.IsNullOrEmpty(CombinedPlainText) Then Return 0
                ' Uses the same rule as a single document, so CR and LF in the combined text are
                ' not counted.
                Return CombinedPlainText.Replace(vbCr, String.Empty).Replace(vbLf, String.Empty).Length
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            If _disposed Then Return
            _disposed = True
            For Each img In Images
                img.Dispose()
            Next
            Images.Clear()
            ' Tells the runtime not to run a finalizer for this instance once the images have been
            ' released.
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
