' Stand-in for DevExpress WinForms (XtraTab) built on Windows Forms TabControl and TabPage.
Imports DevExpress.Utils

Namespace DevExpress.XtraTab

    Public Class XtraTabControl
        Inherits TabControl
        Implements ISupportInitialize

        Public Property SelectedTabPage As XtraTabPage
            Get
                Return TryCast(SelectedTab, XtraTabPage)
            End Get
            Set(value As XtraTabPage)
                SelectedTab = value
            End Set
        End Property

        ' The tab control has no settings that depend on each other, so initialization needs no deferral.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class XtraTabPage
        Inherits TabPage

        Public ReadOnly Property ImageOptions As New ImageOptions()
    End Class

End Namespace
