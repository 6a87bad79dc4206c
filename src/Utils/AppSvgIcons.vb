Imports System.IO
Imports System.Text
Imports DevExpress.Utils.Svg

Namespace Utils

    ''' <summary>
    ''' The SVG icons of the menus, toolbars, tabs and dialogs. The icon art is not in the
    ''' repository, so every icon is the same blank placeholder document.
    ''' </summary>
    Public NotInheritable Class AppSvgIcons

        Private Sub New()

        End Sub

        ''' <summary>
        ''' An empty 16×16 SVG document with a matching viewBox; it contains no shapes, so nothing
        ''' is drawn.
        ''' </summary>
        Private Const BlankSvgDocument As String = "<svg xmlns=""http://www.w3.org/2000/svg"" width=""16"" height=""16"" viewBox=""0 0 16 16""></svg>"

        ''' <summary>
        ''' Shared ReadOnly fields are initialised in declaration order when the class is first
        ''' used, so all 29 images are built then. The document is a constant, so it is already
        ''' available to every call.
        ''' </summary>
        Public Shared ReadOnly AddFile As SvgImage = CreateBlank()
        Public Shared ReadOnly RemoveItem As SvgImage = CreateBlank()
        Public Shared ReadOnly ClearAll As SvgImage = CreateBlank()
        Public Shared ReadOnly PlayExtract As SvgImage = CreateBlank()
        Public Shared ReadOnly CancelStop As SvgImage = CreateBlank()
        Public Shared ReadOnly CopyText As SvgImage = CreateBlank()
        Public Shared ReadOnly CopyHtml As SvgImage = CreateBlank()
        Public Shared ReadOnly ExportFolder As SvgImage = CreateBlank()
        Public Shared ReadOnly SaveImage As SvgImage = CreateBlank()
        Public Shared ReadOnly OpenFolder As SvgImage = CreateBlank()
        Public Shared ReadOnly ExitApp As SvgImage = CreateBlank()
        Public Shared ReadOnly CheckAll As SvgImage = CreateBlank()
        Public Shared ReadOnly UncheckAll As SvgImage = CreateBlank()
        Public Shared ReadOnly SettingsGear As SvgImage = CreateBlank()
        Public Shared ReadOnly TabText As SvgImage = CreateBlank()
        Public Shared ReadOnly TabWebPreview As SvgImage = CreateBlank()
        Public Shared ReadOnly CopyImage As SvgImage = CreateBlank()
        Public Shared ReadOnly TabLog As SvgImage = CreateBlank()
        Public Shared ReadOnly ManualBook As SvgImage = CreateBlank()
        Public Shared ReadOnly UpdateCheck As SvgImage = CreateBlank()
        Public Shared ReadOnly GlobeLink As SvgImage = CreateBlank()
        Public Shared ReadOnly InfoAbout As SvgImage = CreateBlank()
        Public Shared ReadOnly GlobeSubtle As SvgImage = CreateBlank()
        Public Shared ReadOnly OpenFile As SvgImage = CreateBlank()
        Public Shared ReadOnly CopyPath As SvgImage = CreateBlank()
        Public Shared ReadOnly PreviewImage As SvgImage = CreateBlank()
        Public Shared ReadOnly InvertSelection As SvgImage = CreateBlank()
        Public Shared ReadOnly SelectAllText As SvgImage = CreateBlank()
        ''' <summary>
        ''' AppLogo is built in the same way and is just as blank as the toolbar glyphs.
        ''' </summary>
        Public Shared ReadOnly AppLogo As SvgImage = CreateBlank()

        ''' <summary>
        ''' Each call parses the document from its own new stream, so every field gets its own
        ''' SvgImage object instead of sharing one.
        ''' </summary>
        Private Shared Function CreateBlank() As SvgImage
            ' The stream is disposed as soon as FromStream returns; only the returned image is
            ' used afterwards.
            Using stream As New MemoryStream(Encoding.UTF8.GetBytes(BlankSvgDocument))
                Return SvgImage.FromStream(stream)
            End Using
        End Function

    End Class

End Namespace
