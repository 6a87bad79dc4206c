' Stand-in for DevExpress WinForms (DevExpress.Skins and DevExpress.LookAndFeel) built on Windows Forms.
Imports DevExpress.LookAndFeel

Namespace DevExpress.Skins

    Public NotInheritable Class SkinManager
        Private Sub New()
        End Sub

        Public Shared ReadOnly Property FormSkinsEnabled As Boolean
        Public Shared ReadOnly Property MdiFormSkinsEnabled As Boolean

        Public Shared Sub EnableFormSkins()
            _FormSkinsEnabled = True
        End Sub

        Public Shared Sub EnableMdiFormSkins()
            _MdiFormSkinsEnabled = True
        End Sub
    End Class

    ''' <summary>Names of the skin colours the program asks for.</summary>
    Public NotInheritable Class CommonColors
        Private Sub New()
        End Sub

        Public Const Control As String = "Control"
        Public Const DisabledText As String = "DisabledText"
    End Class

    Public NotInheritable Class CommonSkins
        Private Sub New()
        End Sub

        ''' <summary>The stand-in paints with the system colours, so every look and feel has the same skin.</summary>
        Public Shared Function GetSkin(lookAndFeel As UserLookAndFeel) As Skin
            Return New Skin()
        End Function
    End Class

    Public Class Skin
        Public ReadOnly Property Colors As New SkinColors()
    End Class

    Public Class SkinColors
        ''' <summary>The system colour for the role; Color.Empty for a role the stand-in does not know.</summary>
        Public Function GetColor(name As String) As Color
            Select Case name
                Case CommonColors.Control
                    Return SystemColors.Control
                Case CommonColors.DisabledText
                    Return SystemColors.GrayText
                Case Else
                    Return Color.Empty
            End Select
        End Function
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Public Class UserLookAndFeel
        Public Shared ReadOnly Property [Default] As New UserLookAndFeel()

        Public ReadOnly Property SkinName As String

        Public Sub SetSkinStyle(skinName As String)
            _SkinName = skinName
        End Sub
    End Class

End Namespace
