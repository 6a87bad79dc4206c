' A progress snapshot with an overall percent, the current file's position among all files, that
' file's name and a status message; each starts at zero or empty.
Namespace Models

    ''' <summary>
    ''' 抽出処理の進捗情報。
    ''' </summary>
    Public Class ExtractionProgressInfo

        Public Property Percent As Integer = 0

        Public Property CurrentFileIndex As Integer = 0

        Public Property TotalFileCount As Integer = 0

        Public Property CurrentFileName As String = String.Empty

        Public Property StatusMessage As String = String.Empty

    End Class

End Namespace
