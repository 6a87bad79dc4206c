Namespace Services

    ''' <summary>
    ''' 画像エクスポートのデータ
    ''' </summary>
    Public Class ExportImageData
        ''' <summary>書き出し用のバイト列</summary>
        Public Property Bytes As Byte() = Array.Empty(Of Byte)()

        ''' <summary>拡張子（ドット無し、小文字）</summary>
        Public Property Extension As String = "png"

        ''' <summary>幅</summary>
        Public Property Width As Integer = 0

        ''' <summary>高さ</summary>
        Public Property Height As Integer = 0

        ''' <summary>リサイズが行われたか</summary>
        Public Property WasResized As Boolean = False

        ''' <summary>形式変換が行われたか</summary>
        Public Property WasFormatConverted As Boolean = False
    End Class

End Namespace
