Imports System.ComponentModel

Namespace Utils

    ''' <summary>
    ''' Starts a shell process as Windows does. Mono on Linux runs only programs through shell
    ''' execution: its fallback to the desktop's opener never runs, so a URL, folder or document that
    ''' it refuses there is handed to xdg-open, the opener that Windows' shell stands for.
    ''' </summary>
    Public NotInheritable Class ShellLauncher

        Private Sub New()

        End Sub

        Public Shared Function Start(startInfo As ProcessStartInfo) As Process
            Try
                Return Process.Start(startInfo)
            Catch ex As Win32Exception When startInfo.UseShellExecute AndAlso Environment.OSVersion.Platform = PlatformID.Unix
                Return Process.Start(New ProcessStartInfo("xdg-open", """" & startInfo.FileName & """") With {.UseShellExecute = False})
            End Try
        End Function

    End Class

End Namespace
