' Stand-in for DevExpress WinForms (DevExpress.Utils.Svg.SvgImage) built on Windows Forms.
Imports System.IO

Namespace DevExpress.Utils.Svg

    ''' <summary>An SVG document kept as text. The stand-in does not render it.</summary>
    Public Class SvgImage
        Private Sub New(document As String)
            Me.Document = document
        End Sub

        ''' <summary>The SVG document text the image was read from.</summary>
        Public ReadOnly Property Document As String

        Public Shared Function FromStream(stream As Stream) As SvgImage
            Using reader As New StreamReader(stream)
                Return New SvgImage(reader.ReadToEnd())
            End Using
        End Function
    End Class

End Namespace
