' Stand-in for DevExpress WinForms (DevExpress.XtraEditors.Controls types) built on Windows Forms.
Imports DevExpress.Utils.Menu

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default]
        NoBorder
        Simple
    End Enum

    Public Enum PictureSizeMode
        Clip
        Stretch
        Zoom
    End Enum

    Public Enum TextEditStyles
        Standard
        DisableTextEditor
    End Enum

    Public Enum ButtonPredefines
        Combo
    End Enum

    ''' <summary>A button of a button edit. The Windows Forms controls draw their own buttons, so it is only kept.</summary>
    Public Class EditorButton
        Public Sub New(kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public ReadOnly Property Kind As ButtonPredefines
    End Class

    Public Class BeforeShowMenuEventArgs
        Inherits EventArgs

        Public Sub New(menu As DXSubMenuItem, point As Point)
            Me.Menu = menu
            Me.Point = point
        End Sub

        ''' <summary>The editor's own menu; the items left in it are shown.</summary>
        Public ReadOnly Property Menu As DXSubMenuItem
        ''' <summary>Where the menu opens, in the editor's coordinates.</summary>
        Public ReadOnly Property Point As Point
    End Class

End Namespace
