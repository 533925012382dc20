' Stand-in for the DotNetBar control library: the controls and style members that the installer's
' form uses, built on the WinForms controls. Values WinForms can show take effect; the other style
' values only hold what is set.
Namespace DevComponents.DotNetBar

    Public Enum eDotNetBarStyle
        Office2010
        StyleManagerControlled
    End Enum

    Public Enum eColorSchemePart
        None
        PanelBorder
        PanelText
    End Enum

    Public Enum eCornerType
        Square
    End Enum

    Public Enum eButtonColor
        BlueWithBackground
    End Enum

    Public Class ColorEx
        Public Property Color As Color
        Public Property ColorSchemePart As eColorSchemePart
    End Class

    ''' <summary>The style object behind .Style, .BackgroundStyle and .Border.</summary>
    Public Class ElementStyle
        Public Property Alignment As StringAlignment
        Public ReadOnly Property BackColor1 As New ColorEx
        Public ReadOnly Property BackColor2 As New ColorEx
        Public ReadOnly Property BorderColor As New ColorEx
        Public ReadOnly Property ForeColor As New ColorEx
        Public Property GradientAngle As Integer
        Public Property CornerType As eCornerType
        Public Property [Class] As String
    End Class

    Public Class PanelEx
        Inherits Panel
        Public Property CanvasColor As Color
        Public Property ColorSchemeStyle As eDotNetBarStyle
        Public Property DisabledBackColor As Color
        Public ReadOnly Property Style As New ElementStyle

        ''' <summary>
        ''' The backdrop is taken from Style.BackColor1 only once, when the handle is created, so a
        ''' color set after the panel is shown never appears, whereas DotNetBar's PanelEx paints
        ''' from its style on each repaint.
        ''' </summary>
        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            If Not Style.BackColor1.Color.IsEmpty Then BackColor = Style.BackColor1.Color
            MyBase.OnHandleCreated(e)
        End Sub
    End Class

    Public Class LabelX
        Inherits Label
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property Symbol As String
        Public Property SymbolColor As Color
        Public Property SymbolSize As Single

        ' Near, Center and Far, as the label aligns its text.
        Private Shared ReadOnly Alignments As ContentAlignment() = {ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight}

        Public Property TextAlignment As StringAlignment
            Get
                Return CType(Array.IndexOf(Alignments, TextAlign), StringAlignment)
            End Get
            Set(value As StringAlignment)
                TextAlign = Alignments(value)
            End Set
        End Property
    End Class

    Public Class ButtonX
        Inherits Button
        Public Property ColorTable As eButtonColor
        Public Property Style As eDotNetBarStyle

        Public Property TextColor As Color
            Get
                Return ForeColor
            End Get
            Set(value As Color)
                ForeColor = value
            End Set
        End Property
    End Class

End Namespace

Namespace DevComponents.DotNetBar.Controls

    Public Class ProgressBarX
        Inherits ProgressBar
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Shadows Property Style As eDotNetBarStyle
    End Class

    Public Class CheckBoxX
        Inherits CheckBox
        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property CheckValue As Object
        Public Property Style As eDotNetBarStyle
    End Class

    ''' <summary>One of the text box's custom buttons; it shows while Visible is True.</summary>
    Public Class InputButtonSettings
        Friend ReadOnly Button As New Button With {.Dock = DockStyle.Right, .Width = 22, .Visible = False}

        Public Property Symbol As String
            Get
                Return Button.Text
            End Get
            Set(value As String)
                Button.Text = value
            End Set
        End Property

        Private shown As Boolean
        Public Property Visible As Boolean
            Get
                Return shown
            End Get
            Set(value As Boolean)
                shown = value
                Button.Visible = value
            End Set
        End Property
    End Class

    ''' <summary>A text box with its custom buttons beside it, inside (Mono passes no clicks to a text box's own children).</summary>
    Public Class TextBoxX
        Inherits Panel
        Private ReadOnly box As New TextBox With {.Dock = DockStyle.Fill}
        Public ReadOnly Property Border As New ElementStyle
        Public ReadOnly Property ButtonCustom As New InputButtonSettings
        Public ReadOnly Property ButtonCustom2 As New InputButtonSettings
        Public Property PreventEnterBeep As Boolean
        Public Event ButtonCustomClick As EventHandler
        Public Event ButtonCustom2Click As EventHandler

        Public Sub New()
            Controls.Add(box)
            Controls.Add(ButtonCustom.Button)
            Controls.Add(ButtonCustom2.Button)
            AddHandler ButtonCustom.Button.Click, Sub() RaiseEvent ButtonCustomClick(Me, EventArgs.Empty)
            AddHandler ButtonCustom2.Button.Click, Sub() RaiseEvent ButtonCustom2Click(Me, EventArgs.Empty)
        End Sub

        Public Overrides Property Text As String
            Get
                Return box.Text
            End Get
            Set(value As String)
                box.Text = value
            End Set
        End Property
    End Class

End Namespace
