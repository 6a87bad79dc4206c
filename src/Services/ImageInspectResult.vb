Imports DocAssetExtractor.Models

Namespace Services

    ''' <summary>
    ''' 画像の検査結果
    ''' </summary>
    Public Class ImageInspectResult
        ''' <summary>検査ステータス</summary>
        Public Property Status As ImageInspectStatus = ImageInspectStatus.SkippedUnsupported

        ''' <summary>処理対象の場合の画像データ</summary>
        Public Property Item As ExtractedImageItem = Nothing

        ''' <summary>ユーザー向け警告メッセージ（スキップ時）</summary>
        Public Property WarningMessage As String = String.Empty
    End Class

End Namespace
