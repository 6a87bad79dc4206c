' Stand-in for DevExpress WinForms (image options of bar items, buttons and tab pages) built on Windows Forms.
Imports DevExpress.Utils.Svg

Namespace DevExpress.Utils

    ''' <summary>
    ''' The glyph settings an element keeps. The program's SVG art is blank, so nothing is drawn
    ''' from them.
    ''' </summary>
    Public Class ImageOptions
        Public Property SvgImage As SvgImage
        Public Property SvgImageSize As Size
        Public Property SvgImageColorizationMode As SvgImageColorizationMode
        Public Property ImageToTextAlignment As ImageAlignToText
        Public Property ImageToTextIndent As Integer
    End Class

End Namespace
