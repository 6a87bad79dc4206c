' Stand-in for DevExpress WinForms (XtraBars bars and their link lists) built on Windows Forms ToolStrips.
Namespace DevExpress.XtraBars

    ''' <summary>Where a bar docks; the values other than Standalone are those of DockStyle.</summary>
    Public Enum BarDockStyle
        None = 0
        Top = 1
        Bottom = 2
        Left = 3
        Right = 4
        Standalone = 6
    End Enum

    <Flags>
    Public Enum BarCanDockStyle
        Left = 1
        Top = 2
        Right = 4
        Bottom = 8
        Standalone = 16
        All = 31
    End Enum

    <Flags>
    Public Enum BarLinkUserDefines
        None = 0
        Caption = 1
        PaintStyle = 2
    End Enum

    Public Enum BarItemPaintStyle
        Standard
        CaptionGlyph
    End Enum

    Public Class Bar
        ''' <summary>The strip's text.</summary>
        Public Property Text As String
        Public Property DockCol As Integer
        ''' <summary>Bars of one dock control are stacked in DockRow order.</summary>
        Public Property DockRow As Integer
        Public Property DockStyle As BarDockStyle
        ''' <summary>The dock control of a Standalone bar.</summary>
        Public Property StandaloneBarDockControl As StandaloneBarDockControl
        ' Bars cannot be moved or customized in the stand-in, so these are only kept.
        Public Property BarName As String
        Public Property CanDockStyle As BarCanDockStyle = BarCanDockStyle.All
        Public ReadOnly Property OptionsBar As New BarOptions()
        Public ReadOnly Property LinksPersistInfo As New List(Of LinkPersistInfo)
    End Class

    Public Class BarOptions
        ''' <summary>False hides the strip's grip.</summary>
        Public Property DrawDragBorder As Boolean = True
        ''' <summary>The status bar's sizing grip.</summary>
        Public Property DrawSizeGrip As Boolean
        ' A docked strip always fills its row and the stand-in offers no customization, so these are only kept.
        Public Property AllowQuickCustomization As Boolean = True
        Public Property MultiLine As Boolean
        Public Property UseWholeRow As Boolean
    End Class

    ''' <summary>One link of a bar, sub-menu or popup menu to an item.</summary>
    Public Class LinkPersistInfo
        Public Sub New(item As BarItem)
            Me.New(item, False)
        End Sub

        Public Sub New(item As BarItem, beginGroup As Boolean)
            Me.New(BarLinkUserDefines.None, item, Nothing, beginGroup, True, True, 0, Nothing, BarItemPaintStyle.Standard)
        End Sub

        Public Sub New(userDefine As BarLinkUserDefines, item As BarItem, paintStyle As BarItemPaintStyle)
            Me.New(userDefine, item, Nothing, False, True, True, 0, Nothing, paintStyle)
        End Sub

        ''' <summary>The caption counts only when userDefine has Caption. Captions always show beside the (blank) glyphs, so the most-recently-used flag, width, image and paint style are not used.</summary>
        Public Sub New(userDefine As BarLinkUserDefines, item As BarItem, caption As String, beginGroup As Boolean, mostRecentlyUsed As Boolean, visible As Boolean, width As Integer, image As Image, paintStyle As BarItemPaintStyle)
            Me.Item = item
            Me.BeginGroup = beginGroup
            Me.Visible = visible
            If userDefine.HasFlag(BarLinkUserDefines.Caption) Then Me.Caption = caption
        End Sub

        Public ReadOnly Property Item As BarItem
        ''' <summary>A separator comes before the link.</summary>
        Public ReadOnly Property BeginGroup As Boolean
        Public ReadOnly Property Visible As Boolean
        ''' <summary>The link's own caption, or Nothing to show the item's.</summary>
        Public ReadOnly Property Caption As String
    End Class

    Friend Module BarLinks
        ''' <summary>
        ''' Adds a tool strip item per link to the strip: menu items in menus, buttons elsewhere.
        ''' Right-aligned links go to the right end of a toolbar or menu bar in their own order; on
        ''' a status strip all stay in order, after the Spring text that fills the row.
        ''' </summary>
        Friend Sub FillLinks(strip As ToolStrip, links As IEnumerable(Of LinkPersistInfo), manager As BarManager)
            Dim inMenu = TypeOf strip Is ToolStripDropDown OrElse TypeOf strip Is MenuStrip
            Dim alignRight = Not (TypeOf strip Is ToolStripDropDown OrElse TypeOf strip Is StatusStrip)
            Dim rightEnd As New List(Of ToolStripItem)()
            For Each info In links
                Dim link = info.Item.CreateLink(info, manager, inMenu)
                Dim parts As New List(Of ToolStripItem)()
                If link.Separator IsNot Nothing Then parts.Add(link.Separator)
                parts.Add(link.ToolStripItem)
                If alignRight AndAlso info.Item.Alignment = BarItemLinkAlignment.Right Then
                    ' The strip lays right-aligned items out from its right edge, so they go in reversed.
                    parts.ForEach(Sub(part) part.Alignment = ToolStripItemAlignment.Right)
                    parts.Reverse()
                    rightEnd.InsertRange(0, parts)
                Else
                    strip.Items.AddRange(parts.ToArray())
                End If
            Next
            strip.Items.AddRange(rightEnd.ToArray())
        End Sub
    End Module

End Namespace
