' Stand-in for DevExpress WinForms (DevExpress.XtraEditors.Repository editor settings) built on Windows Forms.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors.Repository

    ''' <summary>
    ''' The settings of an editor: either the Properties of one editor control (OwnerEdit), whose
    ''' values go straight to that control, or an editor of grid cells or bar items.
    ''' </summary>
    Public Class RepositoryItem
        Inherits Component
        Implements ISupportInitialize

        Public Sub New()
        End Sub

        Friend Sub New(ownerEdit As Control)
            Me.OwnerEdit = ownerEdit
        End Sub

        Friend ReadOnly OwnerEdit As Control
        Public Property Name As String

        ''' <summary>Reaches the editor control, so that it checks its values once all are set.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            TryCast(OwnerEdit, ISupportInitialize)?.BeginInit()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            TryCast(OwnerEdit, ISupportInitialize)?.EndInit()
        End Sub
    End Class

    Public Class RepositoryItemCheckEdit
        Inherits RepositoryItem

        Private _caption As String

        Public Sub New()
        End Sub

        Friend Sub New(owner As CheckEdit)
            MyBase.New(owner)
        End Sub

        Public Event EditValueChanged As EventHandler

        ''' <summary>Kept: grid rows take the view's RowHeight.</summary>
        Public Property AutoHeight As Boolean = True

        ''' <summary>The text beside the check box.</summary>
        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                If OwnerEdit IsNot Nothing Then OwnerEdit.Text = value
            End Set
        End Property

        Friend Sub RaiseEditValueChanged(sender As Object)
            RaiseEvent EditValueChanged(sender, EventArgs.Empty)
        End Sub
    End Class

    Public Class RepositoryItemPictureEdit
        Inherits RepositoryItem

        Private _sizeMode As PictureSizeMode
        Private _nullText As String
        Private _borderStyle As BorderStyles

        Public Sub New()
        End Sub

        Friend Sub New(owner As PictureEdit)
            MyBase.New(owner)
        End Sub

        Public Property SizeMode As PictureSizeMode
            Get
                Return _sizeMode
            End Get
            Set(value As PictureSizeMode)
                _sizeMode = value
                OnChanged()
            End Set
        End Property

        ''' <summary>The text shown while there is no image.</summary>
        Public Property NullText As String
            Get
                Return _nullText
            End Get
            Set(value As String)
                _nullText = value
                OnChanged()
            End Set
        End Property

        Public Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                OnChanged()
            End Set
        End Property

        ' A picture box has no editing, focus or menu of its own, so these three are only kept.
        Public Property [ReadOnly] As Boolean
        Public Property ShowMenu As Boolean = True
        Public Property AllowFocused As Boolean = True

        Friend ReadOnly Property PictureBoxSizeMode As PictureBoxSizeMode
            Get
                ' Only Zoom and Stretch scale the image here; every other mode falls to Normal and
                ' draws it unscaled from the top-left, so modes that scale in DevExpress, such as
                ' Squeeze or the one-axis stretches, do not scale in this stub.
                Select Case SizeMode
                    Case PictureSizeMode.Zoom : Return PictureBoxSizeMode.Zoom
                    Case PictureSizeMode.Stretch : Return PictureBoxSizeMode.StretchImage
                    Case Else : Return PictureBoxSizeMode.Normal
                End Select
            End Get
        End Property

        Friend ReadOnly Property ImageLayout As DataGridViewImageCellLayout
            Get
                Select Case SizeMode
                    Case PictureSizeMode.Zoom : Return DataGridViewImageCellLayout.Zoom
                    Case PictureSizeMode.Stretch : Return DataGridViewImageCellLayout.Stretch
                    Case Else : Return DataGridViewImageCellLayout.Normal
                End Select
            End Get
        End Property

        Private Sub OnChanged()
            TryCast(OwnerEdit, PictureEdit)?.ApplyProperties()
        End Sub
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public Property Minimum As Integer
        Public Property Maximum As Integer = 100
        ' The tool strip progress bar draws no text, so these two are only kept.
        Public Property PercentView As Boolean
        Public Property ShowTitle As Boolean
    End Class

    Public Class RepositoryItemSpinEdit
        Inherits RepositoryItem

        Friend Sub New(owner As SpinEdit)
            MyBase.New(owner)
        End Sub

        Private ReadOnly Property Spin As NumericUpDown
            Get
                ' The values live on the owning NumericUpDown and the only constructor takes that
                ' editor, so unlike a DevExpress repository item this one cannot stand alone as a
                ' grid or bar editor.
                Return DirectCast(OwnerEdit, NumericUpDown)
            End Get
        End Property

        Public ReadOnly Property Buttons As New List(Of EditorButton)
        ''' <summary>Kept: the spin edit shows whole numbers, as its DecimalPlaces of 0 says.</summary>
        Public Property IsFloatValue As Boolean = True

        Public Property Increment As Decimal
            Get
                Return Spin.Increment
            End Get
            Set(value As Decimal)
                Spin.Increment = value
            End Set
        End Property

        Public Property MinValue As Decimal
            Get
                Return Spin.Minimum
            End Get
            Set(value As Decimal)
                Spin.Minimum = value
            End Set
        End Property

        Public Property MaxValue As Decimal
            Get
                Return Spin.Maximum
            End Get
            Set(value As Decimal)
                Spin.Maximum = value
            End Set
        End Property
    End Class

    Public Class RepositoryItemComboBox
        Inherits RepositoryItem

        Friend Sub New(owner As ComboBoxEdit)
            MyBase.New(owner)
        End Sub

        Private ReadOnly Property Combo As ComboBox
            Get
                Return DirectCast(OwnerEdit, ComboBox)
            End Get
        End Property

        Public ReadOnly Property Buttons As New List(Of EditorButton)

        Public ReadOnly Property Items As ComboBox.ObjectCollection
            Get
                Return Combo.Items
            End Get
        End Property

        ''' <summary>DisableTextEditor makes the combo a drop-down list the user cannot type into.</summary>
        Public Property TextEditStyle As TextEditStyles
            Get
                Return If(Combo.DropDownStyle = ComboBoxStyle.DropDownList, TextEditStyles.DisableTextEditor, TextEditStyles.Standard)
            End Get
            Set(value As TextEditStyles)
                ' Any style other than DisableTextEditor becomes an editable drop-down and reads
                ' back as Standard, whereas DevExpress returns the style that was set.
                Combo.DropDownStyle = If(value = TextEditStyles.DisableTextEditor, ComboBoxStyle.DropDownList, ComboBoxStyle.DropDown)
            End Set
        End Property
    End Class

    Public Class RepositoryItemMemoEdit
        Inherits RepositoryItem

        Friend Sub New(owner As MemoEdit)
            MyBase.New(owner)
        End Sub

        Private ReadOnly Property Memo As MemoEdit
            Get
                Return DirectCast(OwnerEdit, MemoEdit)
            End Get
        End Property

        ''' <summary>Raised before the editor's own context menu opens; e.Menu holds its items.</summary>
        Public Event BeforeShowMenu As EventHandler(Of BeforeShowMenuEventArgs)

        Public ReadOnly Property Appearance As New AppearanceObject()
        ''' <summary>Kept: an empty text counts as empty whatever the value.</summary>
        Public Property NullValuePromptShowForEmptyValue As Boolean

        ''' <summary>The grey text shown while the editor is empty and not focused.</summary>
        Public Property NullValuePrompt As String
            Get
                Return Memo.Prompt.Text
            End Get
            Set(value As String)
                Memo.Prompt.Text = value
                Memo.UpdatePrompt()
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return Memo.ReadOnly
            End Get
            Set(value As Boolean)
                Memo.ReadOnly = value
            End Set
        End Property

        Public Property ScrollBars As ScrollBars
            Get
                Return Memo.ScrollBars
            End Get
            Set(value As ScrollBars)
                Memo.ScrollBars = value
            End Set
        End Property

        Public Property WordWrap As Boolean
            Get
                Return Memo.WordWrap
            End Get
            Set(value As Boolean)
                Memo.WordWrap = value
            End Set
        End Property

        Friend Sub RaiseBeforeShowMenu(e As BeforeShowMenuEventArgs)
            RaiseEvent BeforeShowMenu(OwnerEdit, e)
        End Sub
    End Class

End Namespace
