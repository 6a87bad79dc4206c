' Stand-in for DevExpress WinForms (XtraForm, XtraMessageBox, WindowsFormsSettings) built on Windows Forms.
Imports DevExpress.Utils
Imports DevExpress.XtraBars

Namespace DevExpress.XtraEditors

    ''' <summary>A Form that takes WindowsFormsSettings.DefaultFont and hands its keys to the shortcuts of its bar managers.</summary>
    Public Class XtraForm
        Inherits Form

        Friend ReadOnly BarManagers As New List(Of BarManager)

        Public Sub New()
            Font = WindowsFormsSettings.DefaultFont
        End Sub

        ''' <summary>
        ''' The screen's DPI. Mono's Windows Forms lacks Control.DeviceDpi (.NET 4.7), which the
        ''' program reads on its forms, so the XtraForm answers it.
        ''' </summary>
        Public Shadows ReadOnly Property DeviceDpi As Integer
            Get
                Using screenGraphics = Graphics.FromHwnd(IntPtr.Zero)
                    Return CInt(screenGraphics.DpiX)
                End Using
            End Get
        End Property

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
            If BarManagers.Any(Function(manager) manager.ProcessShortcut(keyData)) Then Return True
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function
    End Class

    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        ''' <summary>Shows a modal message box over the owner and returns the button the user chose.</summary>
        Public Shared Function Show(owner As IWin32Window, text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(owner, text, caption, buttons, icon)
        End Function
    End Class

    Public NotInheritable Class WindowsFormsSettings
        Private Sub New()
        End Sub

        ''' <summary>The font every XtraForm takes when it is created.</summary>
        Public Shared Property DefaultFont As Font = Control.DefaultFont
        Public Shared Property CompactUIMode As DefaultBoolean = DefaultBoolean.Default
        Public Shared ReadOnly Property IsDPIAware As Boolean

        Public Shared Sub SetDPIAware()
            _IsDPIAware = True
        End Sub
    End Class

End Namespace
