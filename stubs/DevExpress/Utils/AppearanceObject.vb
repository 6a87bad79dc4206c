' Stand-in for DevExpress WinForms (DevExpress.Utils appearance objects) built on Windows Forms.
Imports DevExpress.XtraEditors

Namespace DevExpress.Utils

    ''' <summary>
    ''' Font, colours and text options of one element. A value takes effect where its Options flag
    ''' says so; every change raises Changed so that the owning control applies it at once.
    ''' </summary>
    Public Class AppearanceObject
        Private _font As Font
        Private _foreColor As Color
        Private _backColor As Color

        Public Sub New()
            Options = New AppearanceOptions(AddressOf OnChanged)
            TextOptions = New TextOptions(AddressOf OnChanged)
        End Sub

        Public Event Changed As EventHandler

        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        ''' <summary>The font set here, else WindowsFormsSettings.DefaultFont.</summary>
        Public Property Font As Font
            Get
                Return If(_font, WindowsFormsSettings.DefaultFont)
            End Get
            Set(value As Font)
                _font = value
                OnChanged()
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(value As Color)
                _foreColor = value
                OnChanged()
            End Set
        End Property

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(value As Color)
                _backColor = value
                OnChanged()
            End Set
        End Property

        Private Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Gives the control the font and fore colour that Options enable; the others fall back to the parent's.</summary>
        Friend Sub ApplyTo(control As Control)
            control.Font = If(Options.UseFont, Font, Nothing)
            control.ForeColor = If(Options.UseForeColor, ForeColor, Color.Empty)
        End Sub
    End Class

    Public Class AppearanceOptions
        Private ReadOnly _changed As Action
        Private _useFont, _useForeColor, _useTextOptions As Boolean

        Friend Sub New(changed As Action)
            _changed = changed
        End Sub

        Public Property UseFont As Boolean
            Get
                Return _useFont
            End Get
            Set(value As Boolean)
                _useFont = value
                _changed()
            End Set
        End Property

        Public Property UseForeColor As Boolean
            Get
                Return _useForeColor
            End Get
            Set(value As Boolean)
                _useForeColor = value
                _changed()
            End Set
        End Property

        Public Property UseTextOptions As Boolean
            Get
                Return _useTextOptions
            End Get
            Set(value As Boolean)
                _useTextOptions = value
                _changed()
            End Set
        End Property
    End Class

    Public Class TextOptions
        Private ReadOnly _changed As Action
        Private _hAlignment As HorzAlignment
        Private _trimming As Trimming

        Friend Sub New(changed As Action)
            _changed = changed
        End Sub

        Public Property HAlignment As HorzAlignment
            Get
                Return _hAlignment
            End Get
            Set(value As HorzAlignment)
                _hAlignment = value
                _changed()
            End Set
        End Property

        Public Property Trimming As Trimming
            Get
                Return _trimming
            End Get
            Set(value As Trimming)
                _trimming = value
                _changed()
            End Set
        End Property

        ''' <summary>Kept as set: a label wraps within its bounds whatever the value.</summary>
        Public Property WordWrap As WordWrap
    End Class

End Namespace
