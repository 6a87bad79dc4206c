' Carries the extraction and cleanup settings as one mutable object. The property initializers
' supply its defaults. Clone copies each setting into a new instance, so a snapshot can be passed
' on and later edits to the original do not reach it.
Namespace Models

    ''' <summary>
    ''' 抽出・クリーニング時のオプション。
    ''' UI からの入力値をそのまま受け取り、各サービスへ渡す。
    ''' </summary>
    Public Class ExtractOptions

        ''' <summary>指定サイズ未満の画像を除外する</summary>
        Public Property SkipSmallImages As Boolean = True

        ''' <summary>幅・高さどちらかがこの値未満の画像をスキップ対象とする（px）</summary>
        Public Property MinImageDimensionPx As Integer = 80

        ''' <summary>完全に同一の画像（ハッシュ一致）を重複として除外する</summary>
        Public Property ExcludeDuplicateImages As Boolean = True

        ''' <summary>PDF の改行崩れを自動補正する</summary>
        Public Property JoinBrokenPdfLines As Boolean = True

        ''' <summary>日本語文書的な不要スペースの除去</summary>
        Public Property NormalizeJapaneseSpaces As Boolean = True

        ''' <summary>ページ番号行の除去</summary>
        Public Property RemovePageNumberLines As Boolean = True

        ''' <summary>PDF の大見出し推定</summary>
        Public Property AutoDetectPdfHeadings As Boolean = True

        ''' <summary>画像出力時に幅を制限する</summary>
        Public Property ResizeOnExport As Boolean = True

        ''' <summary>最大幅（px）</summary>
        Public Property MaxExportWidthPx As Integer = 1200

        ''' <summary>画像出力フォーマットのモード</summary>
        Public Property OutputFormatMode As ImageOutputFormatMode = ImageOutputFormatMode.KeepOriginal

        ''' <summary>JPEG 品質（0-100）</summary>
        Public Property JpegQuality As Long = 85

        ''' <summary>
        ''' Copies all eleven properties one by one. Ten of them are Boolean, Integer or Long
        ''' values, so the copy shares none of that data with the original. A property added to the
        ''' class must also be added here, or every clone keeps that property's default instead of
        ''' the source value.
        ''' </summary>
        Public Function Clone() As ExtractOptions
            Return New ExtractOptions() With {
                .SkipSmallImages = Me.SkipSmallImages,
                .MinImageDimensionPx = Me.MinImageDimensionPx,
                .ExcludeDuplicateImages = Me.ExcludeDuplicateImages,
                .JoinBrokenPdfLines = Me.JoinBrokenPdfLines,
                .NormalizeJapaneseSpaces = Me.NormalizeJapaneseSpaces,
                .RemovePageNumberLines = Me.RemovePageNumberLines,
                .AutoDetectPdfHeadings = Me.AutoDetectPdfHeadings,
                .ResizeOnExport = Me.ResizeOnExport,
                .MaxExportWidthPx = Me.MaxExportWidthPx,
                .OutputFormatMode = Me.OutputFormatMode,
                .JpegQuality = Me.JpegQuality
            }
        End Function

    End Class

End Namespace
