' Stand-in for DevExpress WinForms (PanelControl, GroupControl, SplitContainerControl) built on Windows Forms.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls

Namespace DevExpress.XtraEditors

    ''' <summary>A Panel with a thin flat border unless BorderStyle is NoBorder.</summary>
    Public Class PanelControl
        Inherits Panel
        Implements ISupportInitialize

        Private _borderStyle As BorderStyles

        Public Sub New()
            ResizeRedraw = True
        End Sub

        Public Shadows Property BorderStyle As BorderStyles
            Get
                Return _borderStyle
            End Get
            Set(value As BorderStyles)
                _borderStyle = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If BorderStyle <> BorderStyles.NoBorder Then
                ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
            End If
        End Sub

        ' The panel has no settings that depend on each other, so initialization needs no deferral.
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A bordered panel with a caption bar showing Text in AppearanceCaption's font; its controls lie below the bar.</summary>
    Public Class GroupControl
        Inherits PanelControl

        Public Sub New()
            AddHandler AppearanceCaption.Changed, Sub()
                                                      PerformLayout()
                                                      Invalidate()
                                                  End Sub
        End Sub

        Public ReadOnly Property AppearanceCaption As New AppearanceObject()

        Private ReadOnly Property CaptionFont As Font
            Get
                Return If(AppearanceCaption.Options.UseFont, AppearanceCaption.Font, Font)
            End Get
        End Property

        Private ReadOnly Property CaptionHeight As Integer
            Get
                Return CaptionFont.Height + 8
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayRectangle As Rectangle
            Get
                Dim area = MyBase.DisplayRectangle
                Return New Rectangle(area.X, area.Y + CaptionHeight, area.Width, area.Height - CaptionHeight)
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim bar As New Rectangle(0, 0, Width, CaptionHeight)
            e.Graphics.FillRectangle(SystemBrushes.ControlLight, bar)
            bar.Inflate(-6, 0)
            Dim color = If(AppearanceCaption.Options.UseForeColor, AppearanceCaption.ForeColor, ForeColor)
            TextRenderer.DrawText(e.Graphics, Text, CaptionFont, bar, color, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
            MyBase.OnPaint(e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub
    End Class

    Public Enum SplitFixedPanel
        None
        Panel1
        Panel2
    End Enum

    ''' <summary>A side of a SplitContainerControl; MinSize is the least width the container leaves it.</summary>
    Public Class SplitGroupPanel
        Inherits PanelControl

        Private ReadOnly _owner As SplitContainerControl
        Private _minSize As Integer

        Friend Sub New(owner As SplitContainerControl)
            _owner = owner
            BorderStyle = BorderStyles.NoBorder
            Dock = DockStyle.Fill
        End Sub

        Public Property MinSize As Integer
            Get
                Return _minSize
            End Get
            Set(value As Integer)
                _minSize = value
                _owner.ApplySplitLayout()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A SplitContainer whose Panel1/Panel2 fill its two splitter panels. The minimum sizes and the
    ''' splitter position are applied once initialization ends, when the container has its size.
    ''' </summary>
    Public Class SplitContainerControl
        Inherits SplitContainer
        Implements ISupportInitialize

        Private _initializing As Boolean
        Private _splitterPosition As Integer

        Public Sub New()
            Panel1 = New SplitGroupPanel(Me)
            Panel2 = New SplitGroupPanel(Me)
            MyBase.Panel1.Controls.Add(Panel1)
            MyBase.Panel2.Controls.Add(Panel2)
        End Sub

        Public Shadows ReadOnly Property Panel1 As SplitGroupPanel
        Public Shadows ReadOnly Property Panel2 As SplitGroupPanel

        Public Event SplitterPositionChanged As EventHandler

        ''' <summary>
        ''' FixedPanel starts as None, taken from the Windows Forms SplitContainer, whereas a
        ''' DevExpress SplitContainerControl starts with Panel1 fixed.
        ''' </summary>
        Public Shadows Property FixedPanel As SplitFixedPanel
            Get
                Return CType(MyBase.FixedPanel, SplitFixedPanel)
            End Get
            Set(value As SplitFixedPanel)
                MyBase.FixedPanel = CType(value, FixedPanel)
            End Set
        End Property

        ''' <summary>The width of Panel1.</summary>
        Public Property SplitterPosition As Integer
            Get
                ' This always measures Panel1, whichever panel is fixed; in DevExpress the
                ' position counts from the fixed panel's edge, so with Panel2 fixed it is Panel2's
                ' width.
                Return If(_initializing, _splitterPosition, SplitterDistance)
            End Get
            Set(value As Integer)
                _splitterPosition = value
                ApplySplitLayout()
            End Set
        End Property

        Friend Sub ApplySplitLayout()
            If _initializing Then Return
            Panel1MinSize = Panel1.MinSize
            Panel2MinSize = Panel2.MinSize
            If _splitterPosition > 0 Then SplitterDistance = _splitterPosition
        End Sub

        Private Sub SplitContainerControl_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles Me.SplitterMoved
            _splitterPosition = SplitterDistance
            RaiseEvent SplitterPositionChanged(Me, EventArgs.Empty)
        End Sub

        Public Shadows Sub BeginInit() Implements ISupportInitialize.BeginInit
            _initializing = True
        End Sub

        Public Shadows Sub EndInit() Implements ISupportInitialize.EndInit
            _initializing = False
            ApplySplitLayout()
        End Sub
    End Class

End Namespace
