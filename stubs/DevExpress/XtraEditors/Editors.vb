' Stand-in for DevExpress WinForms (XtraEditors editor controls) built on Windows Forms.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraEditors

    ''' <summary>
    ''' DevExpress' LabelAutoSizeMode also has Vertical, which this stub lacks.
    ''' </summary>
    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
    End Enum

    ''' <summary>A Label whose Appearance gives its font, colour, alignment and trimming.</summary>
    Public Class LabelControl
        Inherits Label

        Private _autoSizeMode As LabelAutoSizeMode

        Public Sub New()
            AutoSize = True
            AddHandler Appearance.Changed, Sub() ApplyAppearance()
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()

        ''' <summary>None keeps the designer's size; the other modes size the label to its text.</summary>
        Public Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return _autoSizeMode
            End Get
            Set(value As LabelAutoSizeMode)
                _autoSizeMode = value
                AutoSize = value <> LabelAutoSizeMode.None
            End Set
        End Property

        Private Sub ApplyAppearance()
            Appearance.ApplyTo(Me)
            Dim useTextOptions = Appearance.Options.UseTextOptions
            Select Case If(useTextOptions, Appearance.TextOptions.HAlignment, HorzAlignment.Default)
                Case HorzAlignment.Center : TextAlign = ContentAlignment.TopCenter
                Case HorzAlignment.Far : TextAlign = ContentAlignment.TopRight
                Case Else : TextAlign = ContentAlignment.TopLeft
            End Select
            AutoEllipsis = useTextOptions AndAlso Appearance.TextOptions.Trimming = Trimming.EllipsisCharacter
        End Sub
    End Class

    Public Class SimpleButton
        Inherits Button

        Public Sub New()
            AddHandler Appearance.Changed, Sub() Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject()
        ''' <summary>
        ''' The stub never applies ImageOptions to the button, so its image is not shown.
        ''' DevExpress' SimpleButton draws ImageOptions.Image.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New ImageOptions()
    End Class

    ''' <summary>A CheckBox whose Properties.Caption is its text.</summary>
    Public Class CheckEdit
        Inherits CheckBox

        Public Sub New()
            Properties = New RepositoryItemCheckEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemCheckEdit

        Public Property EditValue As Object
            Get
                Return Checked
            End Get
            Set(value As Object)
                Checked = CBool(value)
            End Set
        End Property
    End Class

    Public Class SpinEdit
        Inherits NumericUpDown

        Public Sub New()
            Properties = New RepositoryItemSpinEdit(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemSpinEdit

        Public Property EditValue As Object
            Get
                Return Value
            End Get
            Set(value As Object)
                Me.Value = CDec(value)
            End Set
        End Property
    End Class

    Public Class ComboBoxEdit
        Inherits ComboBox

        Public Sub New()
            Properties = New RepositoryItemComboBox(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemComboBox

        ''' <summary>The selected item; a value that is not among the items is shown as the text.</summary>
        Public Property EditValue As Object
            Get
                Return If(SelectedIndex >= 0, SelectedItem, Text)
            End Get
            Set(value As Object)
                If Items.Contains(value) Then
                    SelectedItem = value
                Else
                    Text = CStr(value)
                End If
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A multi-line TextBox that shows Properties.NullValuePrompt while it is empty. Its context
    ''' menu is its own items after Properties.BeforeShowMenu, or, when none are left, the popup
    ''' attached as its ContextMenuStrip.
    ''' </summary>
    Public Class MemoEdit
        Inherits TextBox

        Private Const WM_CONTEXTMENU As Integer = &H7B
        Friend ReadOnly Prompt As New Label With {.Dock = DockStyle.Fill, .ForeColor = SystemColors.GrayText, .Visible = False}

        Public Sub New()
            Multiline = True
            BackColor = SystemColors.Window
            Properties = New RepositoryItemMemoEdit(Me)
            Controls.Add(Prompt)
            AddHandler Prompt.MouseDown, Sub() Focus()
            AddHandler Properties.Appearance.Changed, Sub() Properties.Appearance.ApplyTo(Me)
        End Sub

        Public ReadOnly Property Properties As RepositoryItemMemoEdit

        Friend Sub UpdatePrompt()
            Prompt.Visible = TextLength = 0 AndAlso Not Focused AndAlso Prompt.Text <> ""
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            UpdatePrompt()
        End Sub

        Protected Overrides Sub OnGotFocus(e As EventArgs)
            MyBase.OnGotFocus(e)
            UpdatePrompt()
        End Sub

        Protected Overrides Sub OnLostFocus(e As EventArgs)
            MyBase.OnLostFocus(e)
            UpdatePrompt()
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            If m.Msg = WM_CONTEXTMENU Then
                ShowMenu(MousePosition)
            Else
                MyBase.WndProc(m)
            End If
        End Sub

        Private Sub ShowMenu(screenPoint As Point)
            Dim menu As New DXSubMenuItem()
            menu.Items.Add(New DXMenuItem("切り取り(&T)", Sub() Cut()))
            menu.Items.Add(New DXMenuItem("コピー(&C)", Sub() Copy()))
            menu.Items.Add(New DXMenuItem("貼り付け(&P)", Sub() Paste()))
            menu.Items.Add(New DXMenuItem("すべて選択(&A)", Sub() SelectAll()))
            Properties.RaiseBeforeShowMenu(New BeforeShowMenuEventArgs(menu, PointToClient(screenPoint)))
            If menu.Items.Count > 0 Then
                menu.CreateContextMenuStrip().Show(screenPoint)
            ElseIf ContextMenuStrip IsNot Nothing Then
                ContextMenuStrip.Show(Me, PointToClient(screenPoint))
            End If
        End Sub
    End Class

    ''' <summary>A PictureBox that shows Image, else Properties.NullText; SvgImage is kept (the art is blank).</summary>
    Public Class PictureEdit
        Inherits PictureBox

        Public Sub New()
            Properties = New RepositoryItemPictureEdit(Me)
            ApplyProperties()
        End Sub

        Public ReadOnly Property Properties As RepositoryItemPictureEdit
        ''' <summary>
        ''' Only kept and never drawn in this stub. DevExpress' PictureEdit renders its SvgImage.
        ''' </summary>
        Public Property SvgImage As SvgImage

        Friend Sub ApplyProperties()
            SizeMode = Properties.PictureBoxSizeMode
            BorderStyle = If(Properties.BorderStyle = BorderStyles.NoBorder, System.Windows.Forms.BorderStyle.None, System.Windows.Forms.BorderStyle.FixedSingle)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If Image Is Nothing AndAlso Not String.IsNullOrEmpty(Properties.NullText) Then
                TextRenderer.DrawText(e.Graphics, Properties.NullText, Font, ClientRectangle, SystemColors.GrayText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
            End If
        End Sub
    End Class

End Namespace
