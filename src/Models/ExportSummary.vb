' Holds the outcome of one export: where the output folder, images folder, text file and HTML file
' were written, how many images were exported, resized, format-converted or skipped, and any
' warnings.
Namespace Models

    ''' <summary>
    ''' 書き出し結果のまとめ。
    ''' </summary>
    Public Class ExportSummary

        Public Property OutputDirectory As String = String.Empty

        Public Property ImagesDirectory As String = String.Empty

        Public Property TextFilePath As String = String.Empty

        Public Property HtmlFilePath As String = String.Empty

        Public Property ExportedImageCount As Integer = 0

        Public Property ResizedImageCount As Integer = 0

        Public Property ConvertedFormatCount As Integer = 0

        Public Property SkippedImageCount As Integer = 0

        ''' <summary>
        ''' Each instance starts with its own empty list, so callers can add warnings without a null
        ''' check.
        ''' </summary>
        Public Property Warnings As New List(Of String)

    End Class

End Namespace
