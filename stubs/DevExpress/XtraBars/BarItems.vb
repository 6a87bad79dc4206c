' Stand-in for DevExpress WinForms (XtraBars items and links) built on Windows Forms ToolStripItems.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    Public Enum BarItemLinkAlignment
        [Default]
        Left
        Right
    End Enum

    ''' <summary>
    ''' DevExpress' BarItemVisibility also has OnlyInCustomizing and OnlyInRuntime. This stub has
    ''' only Always and Never, so a link hides only on Never.
    ''' </summary>
    Public Enum BarItemVisibility
        Always
        Never
    End Enum

    Public Enum BarStaticItemSize
        Content
        Spring
    End Enum

    Public Class BarShortcut
        Public Sub New(key As Keys)
            Me.Key = key
        End Sub

        Public ReadOnly Property Key As Keys

        ''' <summary>The text a menu shows beside the item, such as "Ctrl+Shift+E".</summary>
        Friend ReadOnly Property DisplayText As String
            Get
                Dim parts As New List(Of String)()
                If Key.HasFlag(Keys.Control) Then parts.Add("Ctrl")
                If Key.HasFlag(Keys.Shift) Then parts.Add("Shift")
                If Key.HasFlag(Keys.Alt) Then parts.Add("Alt")
                Dim code = Key And Keys.KeyCode
                parts.Add(If(code = Keys.Oemcomma, ",", code.ToString()))
                Return String.Join("+", parts)
            End Get
        End Property
    End Class

    Public Class ItemClickEventArgs
        Inherits EventArgs

        Public Sub New(item As BarItem, link As BarItemLink)
            Me.Item = item
            Me.Link = link
        End Sub

        Public ReadOnly Property Item As BarItem
        Public ReadOnly Property Link As BarItemLink
    End Class

    Public Class HighlightedLinkChangedEventArgs
        Inherits EventArgs

        Public Sub New(link As BarItemLink, prevLink As BarItemLink)
            Me.Link = link
            Me.PrevLink = prevLink
        End Sub

        ''' <summary>The link under the mouse, or Nothing once the mouse has left it.</summary>
        Public ReadOnly Property Link As BarItemLink
        Public ReadOnly Property PrevLink As BarItemLink
    End Class

    ''' <summary>One place where an item shows: its tool strip item and the separator before it.</summary>
    Public Class BarItemLink
        Friend Sub New(item As BarItem, info As LinkPersistInfo, tool As ToolStripItem)
            Me.Item = item
            Caption = info.Caption
            Visible = info.Visible
            ToolStripItem = tool
            If info.BeginGroup Then Separator = New ToolStripSeparator()
        End Sub

        Public ReadOnly Property Item As BarItem
        Friend ReadOnly Caption As String
        Friend ReadOnly Visible As Boolean
        Friend ReadOnly ToolStripItem As ToolStripItem
        Friend ReadOnly Separator As ToolStripSeparator
        Friend Hovered, Pressed As Boolean
    End Class

    Public Class BarItemAppearances
        Public ReadOnly Property Normal As New AppearanceObject()
        Public ReadOnly Property Hovered As New AppearanceObject()
        Public ReadOnly Property Pressed As New AppearanceObject()
        Public ReadOnly Property Disabled As New AppearanceObject()
    End Class

    ''' <summary>
    ''' A command shown by every link to it. Caption, Hint (or SuperTip), Enabled, Visibility and
    ''' ItemAppearance show at once on all links; a click on a link raises ItemClick.
    ''' </summary>
    Public MustInherit Class BarItem
        Inherits Component

        Private _caption As String
        Private _hint As String
        Private _enabled As Boolean = True
        Private _visibility As BarItemVisibility
        Private _superTip As SuperToolTip
        Friend ReadOnly Links As New List(Of BarItemLink)()

        Protected Sub New()
            For Each appearance In {ItemAppearance.Normal, ItemAppearance.Hovered, ItemAppearance.Pressed, ItemAppearance.Disabled}
                AddHandler appearance.Changed, Sub() UpdateLinks()
            Next
        End Sub

        Public Event ItemClick As EventHandler(Of ItemClickEventArgs)

        Public Property Id As Integer
        Public Property Name As String
        Public Property Alignment As BarItemLinkAlignment
        ''' <summary>The key that clicks the item while its form has the focus.</summary>
        Public Property ItemShortcut As BarShortcut
        Public ReadOnly Property ItemAppearance As New BarItemAppearances()
        ''' <summary>
        ''' The stub never applies ImageOptions to a link's tool strip item, so no glyph is drawn.
        ''' DevExpress shows the item's image.
        ''' </summary>
        Public ReadOnly Property ImageOptions As New ImageOptions()

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(value As String)
                _caption = value
                UpdateLinks()
            End Set
        End Property

        Public Property Hint As String
            Get
                Return _hint
            End Get
            Set(value As String)
                _hint = value
                UpdateLinks()
            End Set
        End Property

        ''' <summary>When set, its text is the tooltip instead of Hint.</summary>
        Public Property SuperTip As SuperToolTip
            Get
                Return _superTip
            End Get
            Set(value As SuperToolTip)
                _superTip = value
                UpdateLinks()
            End Set
        End Property

        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value
                UpdateLinks()
            End Set
        End Property

        Public Property Visibility As BarItemVisibility
            Get
                Return _visibility
            End Get
            Set(value As BarItemVisibility)
                _visibility = value
                UpdateLinks()
            End Set
        End Property

        ''' <summary>Raises ItemClick as a click on the item's first link does, whatever Enabled says.</summary>
        Public Sub PerformClick()
            OnItemClick(Links.FirstOrDefault())
        End Sub

        Private Sub OnItemClick(link As BarItemLink)
            RaiseEvent ItemClick(Me, New ItemClickEventArgs(Me, link))
        End Sub

        Friend MustOverride Function CreateToolStripItem(inMenu As Boolean, manager As BarManager) As ToolStripItem

        Friend Function CreateLink(info As LinkPersistInfo, manager As BarManager, inMenu As Boolean) As BarItemLink
            Dim link As New BarItemLink(Me, info, CreateToolStripItem(inMenu, manager))
            Dim tool = link.ToolStripItem
            AddHandler tool.Click, Sub() OnItemClick(link)
            AddHandler tool.MouseEnter, Sub() SetMouseState(link, manager, True, False)
            AddHandler tool.MouseLeave, Sub() SetMouseState(link, manager, False, False)
            AddHandler tool.MouseDown, Sub() SetMouseState(link, manager, True, True)
            AddHandler tool.MouseUp, Sub() SetMouseState(link, manager, True, False)
            Links.Add(link)
            UpdateLink(link)
            Return link
        End Function

        Private Sub SetMouseState(link As BarItemLink, manager As BarManager, hovered As Boolean, pressed As Boolean)
            link.Hovered = hovered
            link.Pressed = pressed
            UpdateLink(link)
            manager?.SetHighlightedLink(If(hovered, link, Nothing))
        End Sub

        Friend Sub UpdateLinks()
            Links.ForEach(AddressOf UpdateLink)
        End Sub

        Friend Overridable Sub UpdateLink(link As BarItemLink)
            Dim tool = link.ToolStripItem
            tool.Text = If(link.Caption, Caption)
            tool.ToolTipText = If(SuperTip Is Nothing, Hint, SuperTip.Text)
            tool.Enabled = Enabled
            Dim available = link.Visible AndAlso Visibility <> BarItemVisibility.Never
            Dim changed = tool.Available <> available
            tool.Available = available
            If link.Separator IsNot Nothing Then link.Separator.Available = available
            ' Mono's strips do not lay themselves out again when an item comes or goes.
            If changed Then tool.Owner?.PerformLayout()

            ' The appearance of the link's state applies where its options say so, else the Normal one.
            Dim state = If(Not Enabled, ItemAppearance.Disabled, If(link.Pressed, ItemAppearance.Pressed, If(link.Hovered, ItemAppearance.Hovered, ItemAppearance.Normal)))
            ' Only the font and fore colour come from the appearances here. DevExpress also paints
            ' the other appearance settings, such as the back colour.
            Dim sources = {state, ItemAppearance.Normal}
            tool.Font = sources.FirstOrDefault(Function(a) a.Options.UseFont)?.Font
            Dim colorSource = sources.FirstOrDefault(Function(a) a.Options.UseForeColor)
            tool.ForeColor = If(colorSource Is Nothing, Color.Empty, colorSource.ForeColor)
        End Sub
    End Class

    Public Class BarButtonItem
        Inherits BarItem

        Friend Overrides Function CreateToolStripItem(inMenu As Boolean, manager As BarManager) As ToolStripItem
            If Not inMenu Then Return New ToolStripButton()
            Return New ToolStripMenuItem() With {.ShortcutKeyDisplayString = ItemShortcut?.DisplayText}
        End Function
    End Class

    ''' <summary>A drop-down of its own links: a menu item in menus, a drop-down button on toolbars.</summary>
    Public Class BarSubItem
        Inherits BarItem

        Public ReadOnly Property LinksPersistInfo As New List(Of LinkPersistInfo)

        Friend Overrides Function CreateToolStripItem(inMenu As Boolean, manager As BarManager) As ToolStripItem
            Dim tool As ToolStripDropDownItem
            If inMenu Then
                tool = New ToolStripMenuItem()
            Else
                tool = New ToolStripDropDownButton()
            End If
            FillLinks(tool.DropDown, LinksPersistInfo, manager)
            Return tool
        End Function
    End Class

    ''' <summary>A text on a bar; Spring makes it take the room the other links leave.</summary>
    Public Class BarStaticItem
        Inherits BarItem

        Public Property AutoSize As BarStaticItemSize
        Public Property Border As BorderStyles
        Public Property TextAlignment As StringAlignment = StringAlignment.Center

        Friend Overrides Function CreateToolStripItem(inMenu As Boolean, manager As BarManager) As ToolStripItem
            Dim label As New ToolStripStatusLabel() With {
                .Spring = AutoSize = BarStaticItemSize.Spring, .AutoSize = AutoSize <> BarStaticItemSize.Spring,
                .BorderSides = If(Border = BorderStyles.NoBorder, ToolStripStatusLabelBorderSides.None, ToolStripStatusLabelBorderSides.All)}
            Select Case TextAlignment
                Case StringAlignment.Near : label.TextAlign = ContentAlignment.MiddleLeft
                Case StringAlignment.Far : label.TextAlign = ContentAlignment.MiddleRight
                Case Else : label.TextAlign = ContentAlignment.MiddleCenter
            End Select
            Return label
        End Function
    End Class

    ''' <summary>An editor on a bar; with a RepositoryItemProgressBar it is a progress bar showing EditValue.</summary>
    Public Class BarEditItem
        Inherits BarItem

        Private _editValue As Object

        Public Property Edit As RepositoryItem
        Public Property EditWidth As Integer

        Public Property EditValue As Object
            Get
                Return _editValue
            End Get
            Set(value As Object)
                _editValue = value
                UpdateLinks()
            End Set
        End Property

        Friend Overrides Function CreateToolStripItem(inMenu As Boolean, manager As BarManager) As ToolStripItem
            ' Only a RepositoryItemProgressBar works in this stub, because any other Edit fails
            ' this cast. DevExpress' BarEditItem hosts any repository editor.
            Dim settings = DirectCast(Edit, RepositoryItemProgressBar)
            Return New ToolStripProgressBar() With {.Minimum = settings.Minimum, .Maximum = settings.Maximum, .AutoSize = False, .Width = EditWidth}
        End Function

        Friend Overrides Sub UpdateLink(link As BarItemLink)
            MyBase.UpdateLink(link)
            Dim progress = DirectCast(link.ToolStripItem, ToolStripProgressBar)
            progress.Value = Math.Max(progress.Minimum, Math.Min(progress.Maximum, CInt(If(EditValue, 0))))
            ' Mono leaves a hidden tool strip item's bar on screen.
            progress.ProgressBar.Visible = progress.Available
        End Sub
    End Class

End Namespace
