' Stand-in for DevExpress WinForms (XtraBars BarManager, dock controls and popup menus) built on Windows Forms ToolStrips.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository

Namespace DevExpress.XtraBars

    ''' <summary>
    ''' Holds the bars and items of a form. EndInit builds each bar as a tool strip in its dock
    ''' control: MainMenu as the form's MenuStrip, StatusBar as a StatusStrip, the others as
    ''' ToolStrips. The form's keys reach the items' shortcuts.
    ''' </summary>
    Public Class BarManager
        Inherits Component
        Implements ISupportInitialize

        Private _form As Control
        Private _highlightedLink As BarItemLink

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        Public Event HighlightedLinkChanged As EventHandler(Of HighlightedLinkChangedEventArgs)

        Public Property MainMenu As Bar
        Public Property StatusBar As Bar
        Public Property ShowScreenTipsInToolbars As Boolean = True
        ' The stand-in offers no customization, so these are only kept.
        Public Property MaxItemId As Integer
        Public Property AllowCustomization As Boolean = True
        Public Property AllowMoveBarOnToolbar As Boolean = True
        Public Property AllowQuickCustomization As Boolean = True
        Public Property AllowShowToolbarsPopup As Boolean = True
        Public ReadOnly Property Bars As New List(Of Bar)
        Public ReadOnly Property DockControls As New List(Of BarDockControl)
        Public ReadOnly Property Items As New List(Of BarItem)
        Public ReadOnly Property RepositoryItems As New List(Of RepositoryItem)

        Public Property Form As Control
            Get
                Return _form
            End Get
            Set(value As Control)
                _form = value
                TryCast(value, XtraForm)?.BarManagers.Add(Me)
            End Set
        End Property

        ''' <summary>Shows the popup menu on a right-click in the control.</summary>
        Public Sub SetPopupContextMenu(control As Control, menu As PopupMenu)
            control.ContextMenuStrip = menu.Strip
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            For Each bar In Bars.OrderBy(Function(b) b.DockRow).ThenBy(Function(b) b.DockCol)
                Dim host = If(bar.DockStyle = BarDockStyle.Standalone, bar.StandaloneBarDockControl,
                              DockControls.FirstOrDefault(Function(d) TypeOf d IsNot StandaloneBarDockControl AndAlso d.Dock = CType(bar.DockStyle, DockStyle)))
                host?.AddStrip(CreateStrip(bar))
            Next
        End Sub

        Private Function CreateStrip(bar As Bar) As ToolStrip
            Dim strip As ToolStrip
            If bar Is MainMenu Then
                Dim menu As New MenuStrip()
                Dim owner = TryCast(Form, Form)
                If owner IsNot Nothing Then owner.MainMenuStrip = menu
                strip = menu
            ElseIf bar Is StatusBar Then
                Dim status As New StatusBarStrip() With {.SizingGrip = bar.OptionsBar.DrawSizeGrip}
                AddHandler status.Layout, Sub() FitSpringLabels(status)
                strip = status
            Else
                strip = New ToolStrip()
            End If
            strip.Text = bar.Text
            strip.Dock = DockStyle.Top
            strip.GripStyle = If(bar.OptionsBar.DrawDragBorder, ToolStripGripStyle.Visible, ToolStripGripStyle.Hidden)
            strip.ShowItemToolTips = ShowScreenTipsInToolbars
            FillLinks(strip, bar.LinksPersistInfo, Me)
            Return strip
        End Function

        ''' <summary>
        ''' Gives each Spring text the width the other items leave, so that the whole row shows
        ''' and a long text is cut rather than pushing items off the strip.
        ''' </summary>
        Private Shared Sub FitSpringLabels(strip As StatusStrip)
            Dim springs = strip.Items.OfType(Of ToolStripStatusLabel)().Where(Function(label) label.Spring AndAlso label.Available).Cast(Of ToolStripItem)().ToList()
            If springs.Count = 0 Then Return
            Dim taken = strip.Items.Cast(Of ToolStripItem)().Where(Function(item) item.Available).
                Sum(Function(item) item.Margin.Horizontal + If(springs.Contains(item), 0, If(item.AutoSize, item.GetPreferredSize(Size.Empty).Width, item.Width)))
            Dim free = strip.DisplayRectangle.Width - taken - If(strip.SizingGrip, strip.SizeGripBounds.Width, 0)
            springs.ForEach(Sub(label) label.Width = Math.Max(0, free \ springs.Count))
        End Sub

        Friend Sub SetHighlightedLink(link As BarItemLink)
            If link Is _highlightedLink Then Return
            Dim previous = _highlightedLink
            _highlightedLink = link
            RaiseEvent HighlightedLinkChanged(Me, New HighlightedLinkChangedEventArgs(link, previous))
        End Sub

        ''' <summary>Clicks the enabled, visible item whose shortcut the keys are; False when there is none.</summary>
        Friend Function ProcessShortcut(keyData As Keys) As Boolean
            Dim item = Items.FirstOrDefault(Function(i) i.ItemShortcut IsNot Nothing AndAlso i.ItemShortcut.Key = keyData AndAlso
                                                i.Enabled AndAlso i.Visibility <> BarItemVisibility.Never)
            item?.PerformClick()
            Return item IsNot Nothing
        End Function
    End Class

    ''' <summary>
    ''' A status strip that keeps a cursor set on it, as DevExpress' status bar does. Mono's StatusStrip
    ''' sets its cursor to Default on each mouse move off its sizing grip, before the move reaches the
    ''' items; that reset is skipped unless it ends the grip's own cursor.
    ''' </summary>
    Friend Class StatusBarStrip
        Inherits StatusStrip

        Private Const WM_MOUSEMOVE As Integer = &H200
        Private Const AnyMouseButton As Integer = &H73
        Private _gripReset As Boolean

        Public Overrides Property Cursor As Cursor
            Get
                Return MyBase.Cursor
            End Get
            Set(value As Cursor)
                Dim skip = _gripReset AndAlso value Is Cursors.Default AndAlso MyBase.Cursor IsNot Cursors.SizeNWSE
                _gripReset = False
                If Not skip Then MyBase.Cursor = value
            End Set
        End Property

        Protected Overrides Sub WndProc(ByRef m As Message)
            _gripReset = m.Msg = WM_MOUSEMOVE AndAlso (m.WParam.ToInt64() And AnyMouseButton) = 0
            Try
                MyBase.WndProc(m)
            Finally
                _gripReset = False
            End Try
        End Sub
    End Class

    ''' <summary>A panel that holds the strips of the bars docked in it and is as tall as they are.</summary>
    Public Class BarDockControl
        Inherits Panel

        Public Property Manager As BarManager

        Friend Sub AddStrip(strip As ToolStrip)
            Controls.Add(strip)
            ' The front control docks last, so a strip added later lies below the earlier ones.
            strip.BringToFront()
            Height = Controls.Cast(Of Control)().Sum(Function(c) c.PreferredSize.Height)
        End Sub
    End Class

    Public Class StandaloneBarDockControl
        Inherits BarDockControl
    End Class

    ''' <summary>A context menu of its links.</summary>
    Public Class PopupMenu
        Inherits Component
        Implements ISupportInitialize

        Private _strip As ContextMenuStrip

        Public Sub New()
        End Sub

        Public Sub New(container As IContainer)
            container.Add(Me)
        End Sub

        ''' <summary>Raised before the menu opens; setting Cancel keeps it closed.</summary>
        Public Event BeforePopup As CancelEventHandler
        Public Event CloseUp As EventHandler

        Public Property Manager As BarManager
        Public Property Name As String
        Public ReadOnly Property LinksPersistInfo As New List(Of LinkPersistInfo)

        ''' <summary>The menu's strip, built from the links when first needed.</summary>
        Friend ReadOnly Property Strip As ContextMenuStrip
            Get
                If _strip Is Nothing Then
                    _strip = New ContextMenuStrip()
                    FillLinks(_strip, LinksPersistInfo, Manager)
                    AddHandler _strip.Opening, Sub(sender, e) RaiseEvent BeforePopup(Me, e)
                    AddHandler _strip.Closed, Sub() RaiseEvent CloseUp(Me, EventArgs.Empty)
                End If
                Return _strip
            End Get
        End Property

        ''' <summary>Raises BeforePopup and, unless cancelled, opens the menu at the screen point; it returns at once.</summary>
        Public Sub ShowPopup(screenPoint As Point)
            Strip.Show(screenPoint)
        End Sub

        ' The strip is built when first shown, so initialization has nothing to defer.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
