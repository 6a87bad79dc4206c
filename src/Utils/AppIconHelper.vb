Imports System.Reflection

Namespace Utils

    ''' <summary>
    ''' Loads the application icon for the forms. The repository ships no icon art, so the icon is
    ''' the one the running executable carries.
    ''' </summary>
    Public NotInheritable Class AppIconHelper

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Returns a new Icon on every call, because each caller disposes its own when it closes.
        ''' Any failure returns Nothing, and the caller keeps its designer icon.
        ''' </summary>
        Public Shared Function LoadAppIcon() As Icon
            Try
                Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()
                If entryAssembly Is Nothing OrElse String.IsNullOrEmpty(entryAssembly.Location) Then Return Nothing
                Return Icon.ExtractAssociatedIcon(entryAssembly.Location)
            Catch
                Return Nothing
            End Try
        End Function

    End Class

End Namespace
