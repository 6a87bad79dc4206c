Namespace Models

    ''' <summary>画像再エンコード時の出力形式を表す列挙型。</summary>
    Public Enum ImageOutputFormatMode
        ''' <summary>元の形式を維持する。</summary>
        KeepOriginal = 0
        ''' <summary>JPEGに変換する。</summary>
        ForceJpeg = 1
        ''' <summary>PNGに変換する。</summary>
        ForcePng = 2
    End Enum
End Namespace
