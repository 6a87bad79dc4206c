' Stand-in for DevExpress WinForms (XtraGrid columns) built on Windows Forms DataGridView columns.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraGrid.Columns

    ''' <summary>A column of a view: FieldName names the row objects' property it shows.</summary>
    Public Class GridColumn
        Public Property Name As String
        Public Property Caption As String
        Public Property FieldName As String
        Public Property Visible As Boolean
        Public Property VisibleIndex As Integer = -1
        Public Property Width As Integer
        ''' <summary>A RepositoryItemCheckEdit makes the column check boxes, a RepositoryItemPictureEdit images.</summary>
        Public Property ColumnEdit As RepositoryItem
        Public ReadOnly Property OptionsColumn As New OptionsColumn()
    End Class

    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
        Public Property AllowSize As Boolean = True
        ''' <summary>The column keeps its Width while the others share the rest.</summary>
        Public Property FixedWidth As Boolean
        ''' <summary>Kept: the stand-in does not sort.</summary>
        Public Property AllowSort As DefaultBoolean = DefaultBoolean.Default
    End Class

End Namespace
