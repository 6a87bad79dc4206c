' Stand-in for DevExpress WinForms (XtraGrid GridControl) built on a Windows Forms DataGridView.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid

Namespace DevExpress.XtraGrid

    ''' <summary>
    ''' A DataGridView in virtual mode showing its MainView over DataSource (an IList): one row per
    ''' list item, row index = list index = row handle. A binding list's changes refresh it.
    ''' </summary>
    Public Class GridControl
        Inherits DataGridView

        Public Const InvalidRowHandle As Integer = Integer.MinValue

        Private _dataSource As Object
        ' Set while the stand-in itself moves the current cell, so that only the user's moves change the view's focus.
        Private _syncing As Boolean

        Public Sub New()
            VirtualMode = True
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
            BackgroundColor = SystemColors.Window
        End Sub

        Public Property MainView As BaseView
        Public ReadOnly Property ViewCollection As New List(Of BaseView)
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)

        Private ReadOnly Property View As GridView
            Get
                Return TryCast(MainView, GridView)
            End Get
        End Property

        Public Shadows Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                Dim oldList = TryCast(_dataSource, IBindingList)
                If oldList IsNot Nothing Then RemoveHandler oldList.ListChanged, AddressOf OnListChanged
                _dataSource = value
                Dim newList = TryCast(value, IBindingList)
                If newList IsNot Nothing Then AddHandler newList.ListChanged, AddressOf OnListChanged
                View?.RefreshData()
            End Set
        End Property

        Friend ReadOnly Property DataList As IList
            Get
                Return TryCast(_dataSource, IList)
            End Get
        End Property

        Private Sub OnListChanged(sender As Object, e As ListChangedEventArgs)
            View?.RefreshData()
        End Sub

        ''' <summary>Makes one column per visible view column, in VisibleIndex order.</summary>
        Friend Sub BuildColumns(view As GridView)
            ' The row headers are settled first, as the columns' shared widths leave room for them.
            RowHeadersVisible = view.OptionsView.ShowIndicator
            AllowUserToOrderColumns = view.OptionsCustomization.AllowColumnMoving
            DefaultCellStyle.Font = view.Appearance.Row.Font
            If view.RowHeight > 0 Then RowTemplate.Height = view.RowHeight
            Columns.Clear()
            For Each column In view.Columns.Where(Function(c) c.Visible).OrderBy(Function(c) c.VisibleIndex)
                Dim shown As DataGridViewColumn
                If TypeOf column.ColumnEdit Is RepositoryItemCheckEdit Then
                    shown = New DataGridViewCheckBoxColumn()
                ElseIf TypeOf column.ColumnEdit Is RepositoryItemPictureEdit Then
                    shown = New DataGridViewImageColumn() With {.ImageLayout = DirectCast(column.ColumnEdit, RepositoryItemPictureEdit).ImageLayout}
                    shown.DefaultCellStyle.NullValue = Nothing
                Else
                    shown = New DataGridViewTextBoxColumn()
                End If
                shown.Name = column.Name
                shown.HeaderText = column.Caption
                shown.Tag = column
                shown.Width = Math.Max(1, column.Width)
                shown.FillWeight = Math.Max(1, column.Width)
                ' Like the view's automatic column widths: columns share the width in proportion, fixed ones keep theirs.
                shown.AutoSizeMode = If(column.OptionsColumn.FixedWidth, DataGridViewAutoSizeColumnMode.None, DataGridViewAutoSizeColumnMode.Fill)
                shown.Resizable = If(column.OptionsColumn.AllowSize, DataGridViewTriState.True, DataGridViewTriState.False)
                shown.ReadOnly = Not (view.OptionsBehavior.Editable AndAlso column.OptionsColumn.AllowEdit)
                shown.SortMode = DataGridViewColumnSortMode.NotSortable
                Columns.Add(shown)
            Next
        End Sub

        ''' <summary>Gives the grid one row per list item and makes the handle's row current.</summary>
        Friend Sub SyncRows(rowCount As Integer, focusedHandle As Integer)
            _syncing = True
            Try
                If Me.RowCount <> rowCount Then Me.RowCount = rowCount
                Dim firstColumn = Columns.GetFirstColumn(DataGridViewElementStates.Visible)
                If focusedHandle >= 0 AndAlso focusedHandle < rowCount AndAlso firstColumn IsNot Nothing Then
                    CurrentCell = Rows(focusedHandle).Cells(firstColumn.Index)
                Else
                    CurrentCell = Nothing
                End If
            Finally
                _syncing = False
            End Try
            Invalidate()
        End Sub

        Protected Overrides Sub OnCurrentCellChanged(e As EventArgs)
            MyBase.OnCurrentCellChanged(e)
            If Not _syncing AndAlso CurrentCell IsNot Nothing Then View?.SetFocusedRow(CurrentCell.RowIndex, False)
        End Sub

        Protected Overrides Sub OnCellValueNeeded(e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValueNeeded(e)
            e.Value = View.GetCellValue(e.RowIndex, DirectCast(Columns(e.ColumnIndex).Tag, GridColumn))
        End Sub

        Protected Overrides Sub OnCellValuePushed(e As DataGridViewCellValueEventArgs)
            MyBase.OnCellValuePushed(e)
            View.SetCellValue(e.RowIndex, DirectCast(Columns(e.ColumnIndex).Tag, GridColumn), e.Value)
        End Sub

        ''' <summary>A click that toggles a check box raises its repository item's EditValueChanged before the value is posted.</summary>
        Protected Overrides Sub OnCellContentClick(e As DataGridViewCellEventArgs)
            MyBase.OnCellContentClick(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim column = Columns(e.ColumnIndex)
            Dim checkEdit = TryCast(DirectCast(column.Tag, GridColumn).ColumnEdit, RepositoryItemCheckEdit)
            If checkEdit IsNot Nothing AndAlso Not column.ReadOnly Then checkEdit.RaiseEditValueChanged(Me)
        End Sub

        ''' <summary>The focused row is drawn as selected; the others in the colours RowStyle gives them.</summary>
        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.RowIndex = View.FocusedRowHandle Then
                e.CellStyle.BackColor = e.CellStyle.SelectionBackColor
                e.CellStyle.ForeColor = e.CellStyle.SelectionForeColor
                Return
            End If
            Dim appearance = View.RaiseRowStyle(e.RowIndex)
            If Not appearance.BackColor.IsEmpty Then e.CellStyle.BackColor = appearance.BackColor
            If Not appearance.ForeColor.IsEmpty Then e.CellStyle.ForeColor = appearance.ForeColor
        End Sub

        ''' <summary>While there are no rows the view's CustomDrawEmptyForeground draws over the area below the headers.</summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If RowCount = 0 AndAlso View IsNot Nothing Then
                Dim top = If(ColumnHeadersVisible, ColumnHeadersHeight, 0)
                View.RaiseCustomDrawEmptyForeground(New CustomDrawEventArgs(e.Graphics, New Rectangle(0, top, ClientSize.Width, ClientSize.Height - top)))
            End If
        End Sub

        ''' <summary>A click focuses the grid, so that keys such as Delete reach it (Mono's DataGridView does not take the focus itself).</summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            View?.RaiseDoubleClick(e)
        End Sub
    End Class

End Namespace
