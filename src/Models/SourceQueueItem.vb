' Represents one queued input file with its detected type, size, status text and extraction
' counts. CreateFromFile builds an item from a path, and FormatByteSize supplies the size strings
' used here and by extracted image items.
Namespace Models

    Public Class SourceQueueItem

        Public Property FilePath As String = String.Empty
        Public Property FileName As String = String.Empty
        Public Property SourceType As DocumentSourceType = DocumentSourceType.Unknown
        Public Property FileSizeBytes As Long = 0L
        Public Property StatusText As String = "待機中"
        Public Property ExtractedImageCount As Integer = 0
        Public Property ExtractedCharCount As Integer = 0

        Public ReadOnly Property FileTypeLabel As String
            Get
                Select Case SourceType
                    Case DocumentSourceType.Pdf : Return "PDF"
                    Case DocumentSourceType.Docx : Return "Word"
                    Case DocumentSourceType.Pptx : Return "PowerPoint"
                    Case Else : Return "不明"
                End Select
            End Get
        End Property

        Public ReadOnly Property FileSizeDisplay As String
            Get
                Return FormatByteSize(FileSizeBytes)
            End Get
        End Property

        ''' <summary>
        ''' The type is chosen by extension alone, ignoring case; any extension other than .pdf,
        ''' .docx or .pptx leaves it Unknown. A path that does not exist still yields an item, with
        ''' size 0.
        ''' </summary>
        Public Shared Function CreateFromFile(filePath As String) As SourceQueueItem
            Dim info As New System.IO.FileInfo(filePath)
            Dim ext = info.Extension.ToLowerInvariant()
            Dim srcType As DocumentSourceType = DocumentSourceType.Unknown
            Select Case ext
                Case ".pdf" : srcType = DocumentSourceType.Pdf
                Case ".docx" : srcType = DocumentSourceType.Docx
                Case ".pptx" : srcType = DocumentSourceType.Pptx
            End Select
            Return New SourceQueueItem With {
                .FilePath = info.FullName,
                .FileName = info.Name,
                .SourceType = srcType,
                .FileSizeBytes = If(info.Exists, info.Length, 0L),
                .StatusText = "待機中"
            }
        End Function

        ''' <summary>
        ''' Uses 1024-based units, with one decimal for KB and two for MB: 1536 gives 1.5 KB and
        ''' 1048576 gives 1.00 MB, while negatives show 0 B. Larger sizes stay in MB, and the
        ''' decimal separator follows the current culture.
        ''' </summary>
        Public Shared Function FormatByteSize(bytes As Long) As String
            If bytes < 0 Then Return "0 B"
            If bytes < 1024 Then Return $"{bytes} B"
            Dim kb = bytes / 1024.0
            If kb < 1024 Then Return $"{kb:0.0} KB"
            Dim mb = kb / 1024.0
            Return $"{mb:0.00} MB"
        End Function

    End Class

End Namespace
