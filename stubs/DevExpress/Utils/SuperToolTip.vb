' Stand-in for DevExpress WinForms (DevExpress.Utils.SuperToolTip) built on Windows Forms.
Namespace DevExpress.Utils

    ''' <summary>A tooltip of several lines: a title and text items, shown as one tooltip text.</summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New ToolTipItemCollection()

        Friend ReadOnly Property Text As String
            Get
                Return String.Join(Environment.NewLine, Items)
            End Get
        End Property
    End Class

    Public Class ToolTipItemCollection
        Inherits List(Of String)

        Public Sub AddTitle(text As String)
            Add(text)
        End Sub
    End Class

End Namespace
