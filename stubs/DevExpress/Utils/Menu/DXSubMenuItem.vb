' Stand-in for DevExpress WinForms (DevExpress.Utils.Menu editor menus) built on Windows Forms.
Namespace DevExpress.Utils.Menu

    Public Class DXMenuItem
        Public Sub New(caption As String, click As EventHandler)
            Me.Caption = caption
            Me.Click = click
        End Sub

        Public ReadOnly Property Caption As String
        Friend ReadOnly Click As EventHandler
    End Class

    ''' <summary>A menu whose Items an editor shows as its context menu.</summary>
    Public Class DXSubMenuItem
        Public ReadOnly Property Items As New List(Of DXMenuItem)

        Friend Function CreateContextMenuStrip() As ContextMenuStrip
            Dim strip As New ContextMenuStrip()
            For Each item In Items
                strip.Items.Add(item.Caption, Nothing, item.Click)
            Next
            Return strip
        End Function
    End Class

End Namespace
