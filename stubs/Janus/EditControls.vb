' Stand-in for the third-party edit controls that formMain uses: a text box with an image button,
' and a check box. Plain Windows Forms controls with the members the designer sets. Not the vendor's.
Namespace Windows.GridEX
    ''' <summary>
    ''' Each enum in this stub holds only the value the dialog's designer code sets, while the
    ''' vendor's enums offer further styles, alignments and themed areas.
    ''' </summary>
    Public Enum VisualStyle
        Office2003
    End Enum

    Public Enum TextAlignment
        Near = HorizontalAlignment.Left
    End Enum

    <Flags> Public Enum ControlThemedAreas
        None = 0
    End Enum
End Namespace

Namespace Windows.GridEX.EditControls
    Public Enum EditButtonStyle
        Image
    End Enum

    ''' <summary>
    ''' A text box with a button at its right end; clicking the button raises ButtonClick.
    ''' </summary>
    Public Class EditBox
        Inherits UserControl

        Public Event ButtonClick As EventHandler
        Private ReadOnly _text As New TextBox With {.Dock = DockStyle.Fill, .Name = "Text"}
        Private ReadOnly _button As New Button With {.Dock = DockStyle.Right, .Width = 24, .Name = "Button", .FlatStyle = FlatStyle.Flat}

        Public Sub New()
            Controls.Add(_text)
            Controls.Add(_button)
            AddHandler _button.Click, Sub(sender, e) RaiseEvent ButtonClick(Me, e)
        End Sub

        Public Overrides Property Text As String
            Get
                Return _text.Text
            End Get
            Set(ByVal value As String)
                _text.Text = value
            End Set
        End Property

        Public Property [ReadOnly] As Boolean
            Get
                Return _text.ReadOnly
            End Get
            Set(ByVal value As Boolean)
                _text.ReadOnly = value
            End Set
        End Property

        Public Property Multiline As Boolean
            Get
                Return _text.Multiline
            End Get
            Set(ByVal value As Boolean)
                _text.Multiline = value
            End Set
        End Property

        Public Property TextAlignment As GridEX.TextAlignment
            Get
                Return CType(_text.TextAlign, GridEX.TextAlignment)
            End Get
            Set(ByVal value As GridEX.TextAlignment)
                _text.TextAlign = CType(value, HorizontalAlignment)
            End Set
        End Property

        Public Property ButtonImage As Image
            Get
                Return _button.Image
            End Get
            Set(ByVal value As Image)
                _button.Image = value
            End Set
        End Property

        Public Property ButtonImageSize As Size
            Get
                Return New Size(_button.Width - 8, _button.Width - 8)
            End Get
            Set(ByVal value As Size)
                _button.Width = value.Width + 8
            End Set
        End Property

        Public Property ButtonFont As Font
            Get
                Return _button.Font
            End Get
            Set(ByVal value As Font)
                _button.Font = value
            End Set
        End Property

        ''' <summary>
        ''' These three properties are only stored in this stub and change nothing on screen, unlike
        ''' the vendor's control, which draws its button and theme by them.
        ''' </summary>
        Public Property ButtonStyle As EditButtonStyle
        Public Property ControlThemedAreas As GridEX.ControlThemedAreas
        Public Property VisualStyle As GridEX.VisualStyle
    End Class
End Namespace

Namespace Windows.UI
    Public Enum VisualStyle
        Office2003
    End Enum
End Namespace

Namespace Windows.EditControls
    Public Class UICheckBox
        Inherits CheckBox

        Public Property UseThemes As Boolean
        Public Property VisualStyle As Janus.Windows.UI.VisualStyle
    End Class
End Namespace
