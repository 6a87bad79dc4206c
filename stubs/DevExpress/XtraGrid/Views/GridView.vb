' Stand-in for DevExpress WinForms (XtraGrid GridView) built on a Windows Forms DataGridView.
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo

Namespace DevExpress.XtraGrid.Views.Base

    Public MustInherit Class BaseView
        Inherits Component
    End Class

    Public Class FocusedRowChangedEventArgs
        Inherits EventArgs

        Public Sub New(prevFocusedRowHandle As Integer, focusedRowHandle As Integer)
            Me.PrevFocusedRowHandle = prevFocusedRowHandle
            Me.FocusedRowHandle = focusedRowHandle
        End Sub

        Public ReadOnly Property PrevFocusedRowHandle As Integer
        Public ReadOnly Property FocusedRowHandle As Integer
    End Class

    Public Class CustomDrawEventArgs
        Inherits EventArgs

        Public Sub New(graphics As Graphics, bounds As Rectangle)
            Me.Graphics = graphics
            Me.Bounds = bounds
        End Sub

        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Bounds As Rectangle
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid

    Public Class RowStyleEventArgs
        Inherits EventArgs

        Public Sub New(rowHandle As Integer)
            Me.RowHandle = rowHandle
        End Sub

        Public ReadOnly Property RowHandle As Integer
        ''' <summary>The BackColor and ForeColor a handler sets paint the row.</summary>
        Public ReadOnly Property Appearance As New AppearanceObject()
    End Class

    ''' <summary>
    ''' The rows of its GridControl's DataSource. A row handle is the item's list index; the
    ''' focused row follows the grid's current row and is kept on a data row while there are any.
    ''' </summary>
    Public Class GridView
        Inherits BaseView
        Implements ISupportInitialize

        Private _focusedRowHandle As Integer = GridControl.InvalidRowHandle

        Public Event FocusedRowChanged As EventHandler(Of FocusedRowChangedEventArgs)
        Public Event RowStyle As EventHandler(Of RowStyleEventArgs)
        ''' <summary>Raised while the view has no rows, to draw over its empty area.</summary>
        Public Event CustomDrawEmptyForeground As EventHandler(Of CustomDrawEventArgs)
        Public Event DoubleClick As EventHandler

        Public Property GridControl As GridControl
        Public Property Name As String
        Public Property RowHeight As Integer
        Public ReadOnly Property Columns As New List(Of GridColumn)
        Public ReadOnly Property Appearance As New GridViewAppearances()
        Public ReadOnly Property OptionsBehavior As New GridOptionsBehavior()
        Public ReadOnly Property OptionsCustomization As New GridOptionsCustomization()
        Public ReadOnly Property OptionsMenu As New GridOptionsMenu()
        Public ReadOnly Property OptionsSelection As New GridOptionsSelection()
        Public ReadOnly Property OptionsView As New GridOptionsView()

        Private ReadOnly Property DataRowCount As Integer
            Get
                Return If(GridControl?.DataList?.Count, 0)
            End Get
        End Property

        Public Property FocusedRowHandle As Integer
            Get
                Return _focusedRowHandle
            End Get
            Set(value As Integer)
                SetFocusedRow(value, True)
            End Set
        End Property

        Public Function IsDataRow(rowHandle As Integer) As Boolean
            Return rowHandle >= 0 AndAlso rowHandle < DataRowCount
        End Function

        ''' <summary>The list item of the row, or Nothing for a handle that is not a data row.</summary>
        Public Function GetRow(rowHandle As Integer) As Object
            Return If(IsDataRow(rowHandle), GridControl.DataList(rowHandle), Nothing)
        End Function

        Public Function GetFocusedRow() As Object
            Return GetRow(FocusedRowHandle)
        End Function

        ''' <summary>Reads the list again: one row per item, the focused row kept on a data row, everything repainted.</summary>
        Public Sub RefreshData()
            Dim count = DataRowCount
            SetFocusedRow(If(count = 0, GridControl.InvalidRowHandle, Math.Min(Math.Max(_focusedRowHandle, 0), count - 1)), True)
        End Sub

        Public Sub Invalidate()
            GridControl?.Invalidate()
        End Sub

        ''' <summary>Writes a cell value being edited to its row object.</summary>
        Public Sub PostEditor()
            If GridControl IsNot Nothing AndAlso GridControl.IsCurrentCellInEditMode Then GridControl.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End Sub

        ''' <summary>What lies at the point, given in the grid control's coordinates.</summary>
        Public Function CalcHitInfo(point As Point) As GridHitInfo
            Return New GridHitInfo(GridControl, point)
        End Function

        ''' <summary>Focuses the row (any handle that is not a data row unfocuses) and raises FocusedRowChanged when the handle changes.</summary>
        Friend Sub SetFocusedRow(rowHandle As Integer, moveCurrentCell As Boolean)
            If Not IsDataRow(rowHandle) Then rowHandle = GridControl.InvalidRowHandle
            If moveCurrentCell Then GridControl?.SyncRows(DataRowCount, rowHandle)
            If rowHandle = _focusedRowHandle Then Return
            Dim previous = _focusedRowHandle
            _focusedRowHandle = rowHandle
            RaiseEvent FocusedRowChanged(Me, New FocusedRowChangedEventArgs(previous, rowHandle))
        End Sub

        ''' <summary>The value of the row object's property named by the column's FieldName.</summary>
        Friend Function GetCellValue(rowHandle As Integer, column As GridColumn) As Object
            Dim row = GetRow(rowHandle)
            If row Is Nothing Then Return Nothing
            Return TypeDescriptor.GetProperties(row).Find(column.FieldName, False)?.GetValue(row)
        End Function

        Friend Sub SetCellValue(rowHandle As Integer, column As GridColumn, value As Object)
            Dim row = GetRow(rowHandle)
            TypeDescriptor.GetProperties(row).Find(column.FieldName, False).SetValue(row, value)
        End Sub

        Friend Function RaiseRowStyle(rowHandle As Integer) As AppearanceObject
            Dim e As New RowStyleEventArgs(rowHandle)
            RaiseEvent RowStyle(Me, e)
            Return e.Appearance
        End Function

        Friend Sub RaiseCustomDrawEmptyForeground(e As CustomDrawEventArgs)
            RaiseEvent CustomDrawEmptyForeground(Me, e)
        End Sub

        Friend Sub RaiseDoubleClick(e As EventArgs)
            RaiseEvent DoubleClick(Me, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        ''' <summary>Builds the grid's columns from the view's, now that the designer has set them all.</summary>
        Public Sub EndInit() Implements ISupportInitialize.EndInit
            If GridControl Is Nothing Then Return
            GridControl.BuildColumns(Me)
            RefreshData()
        End Sub
    End Class

    Public Class GridViewAppearances
        ''' <summary>Its font is the rows' font.</summary>
        Public ReadOnly Property Row As New AppearanceObject()
    End Class

    Public Class GridOptionsBehavior
        ''' <summary>False makes every cell read-only.</summary>
        Public Property Editable As Boolean = True
    End Class

    Public Class GridOptionsCustomization
        Public Property AllowColumnMoving As Boolean = True
        ' The stand-in has no filtering or grouping, so these are only kept.
        Public Property AllowFilter As Boolean = True
        Public Property AllowGroup As Boolean = True
    End Class

    ''' <summary>Kept: the stand-in has no column menu.</summary>
    Public Class GridOptionsMenu
        Public Property EnableColumnMenu As Boolean = True
    End Class

    ''' <summary>Kept: the focused row is drawn as selected, with no separate focused cell.</summary>
    Public Class GridOptionsSelection
        Public Property EnableAppearanceFocusedCell As Boolean = True
    End Class

    Public Class GridOptionsView
        ''' <summary>The row header column.</summary>
        Public Property ShowIndicator As Boolean = True
        ' Rows take RowHeight and there is no group panel, so these are only kept.
        Public Property RowAutoHeight As Boolean
        Public Property ShowGroupPanel As Boolean = True
    End Class

End Namespace

Namespace DevExpress.XtraGrid.Views.Grid.ViewInfo

    Public Class GridHitInfo
        Friend Sub New(grid As DataGridView, point As Point)
            Dim hit = grid.HitTest(point.X, point.Y)
            InColumn = hit.Type = DataGridViewHitTestType.ColumnHeader
            InColumnPanel = grid.ColumnHeadersVisible AndAlso point.Y >= 0 AndAlso point.Y < grid.ColumnHeadersHeight
            InRowCell = hit.Type = DataGridViewHitTestType.Cell
            InRow = InRowCell OrElse hit.Type = DataGridViewHitTestType.RowHeader
            RowHandle = If(InRow, hit.RowIndex, GridControl.InvalidRowHandle)
        End Sub

        Public ReadOnly Property InColumn As Boolean
        ''' <summary>In the band of column headers, on a header or beside them.</summary>
        Public ReadOnly Property InColumnPanel As Boolean
        Public ReadOnly Property InRow As Boolean
        Public ReadOnly Property InRowCell As Boolean
        Public ReadOnly Property RowHandle As Integer
    End Class

End Namespace
