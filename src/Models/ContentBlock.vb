' Holds one piece of extracted document text with its layout hints: its kind, the page or slide it
' came from, a font size ratio, and flags for a paragraph break and for being the first or last
' line on a page.
Namespace Models

    Public Class ContentBlock

        Public Property Kind As ContentBlockKind = ContentBlockKind.Paragraph
        Public Property Text As String = String.Empty

        Public Property IsFromPdf As Boolean = False
        Public Property PageOrSlideNumber As Integer = 1
        Public Property FontSizeRatio As Double = 1.0
        Public Property HasParagraphBreakBefore As Boolean = False
        Public Property IsPageFirstLine As Boolean = False
        Public Property IsPageLastLine As Boolean = False

        ''' <summary>
        ''' Returns a field-by-field copy, so a caller can change the copy's text or flags without
        ''' altering the original block.
        ''' </summary>
        Public Function Clone() As ContentBlock
            Return New ContentBlock With {
                .Kind = Me.Kind,
                .Text = Me.Text,
                .IsFromPdf = Me.IsFromPdf,
                .PageOrSlideNumber = Me.PageOrSlideNumber,
                .FontSizeRatio = Me.FontSizeRatio,
                .HasParagraphBreakBefore = Me.HasParagraphBreakBefore,
                .IsPageFirstLine = Me.IsPageFirstLine,
                .IsPageLastLine = Me.IsPageLastLine
            }
        End Function

    End Class

End Namespace
