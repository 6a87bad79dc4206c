Namespace Models

    ''' <summary>HTML生成・整形テキストに使うブロック種別。</summary>
    Public Enum ContentBlockKind
        ''' <summary>通常段落。</summary>
        Paragraph = 0
        ''' <summary>見出し1。</summary>
        Heading1 = 1
        ''' <summary>見出し2。</summary>
        Heading2 = 2
        ''' <summary>見出し3。</summary>
        Heading3 = 3
        ''' <summary>箇条書き。</summary>
        ListItem = 4
    End Enum
End Namespace
