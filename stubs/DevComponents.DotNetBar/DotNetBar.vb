' Stand-in for the DevComponents.DotNetBar controls that the updater's form uses: each control is
' its Windows Forms twin with only the members that frmMainUpdate sets.
Namespace DevComponents.DotNetBar

    Public Enum eButtonColor
        [Default]
        Flat
    End Enum

    Public Enum eCornerType
        [Default]
        Square
    End Enum

    Public Enum eDotNetBarStyle
        [Default]
    End Enum

    ''' <summary>The border or background look of a control: only its corner type and style class.</summary>
    Public Class ElementStyle
        Public Property [Class] As String = ""
        Public Property CornerType As eCornerType
    End Class

    Public Class ButtonX
        Inherits Button

        Private _colorTable As eButtonColor

        ''' <summary>
        ''' In this stub, Style is only stored and changes nothing that is drawn, unlike DotNetBar,
        ''' where it picks the look the button renders with.
        ''' </summary>
        Public Property Style As eDotNetBarStyle

        Public Property ColorTable As eButtonColor
            Get
                Return _colorTable
            End Get
            Set(value As eButtonColor)
                _colorTable = value
                If value = eButtonColor.Flat Then
                    FlatStyle = FlatStyle.Flat
                    FlatAppearance.BorderSize = 0
                Else
                    FlatStyle = FlatStyle.Standard
                End If
            End Set
        End Property

        Public Property TextColor As Color
            Get
                Return ForeColor
            End Get
            Set(value As Color)
                ForeColor = value
            End Set
        End Property
    End Class

    Public Class LabelX
        Inherits Label

        Private _symbol As String = ""

        Public ReadOnly Property BackgroundStyle As New ElementStyle
        Public Property SymbolColor As Color = Color.Black
        Public Property SymbolSize As Single = 9.0!

        ''' <summary>A glyph drawn before the text, in SymbolColor and SymbolSize.</summary>
        Public Property Symbol As String
            Get
                Return _symbol
            End Get
            Set(value As String)
                _symbol = If(value, "")
                Padding = New Padding(If(_symbol = "", 0, CInt(SymbolSize) + 6), 0, 0, 0)
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If _symbol = "" Then Return
            Using f As New Font(Font.FontFamily, SymbolSize, GraphicsUnit.Pixel), b As New SolidBrush(SymbolColor)
                e.Graphics.DrawString(_symbol, f, b, 0, 2)
            End Using
        End Sub
    End Class

    Namespace Controls

        Public Class ProgressBarX
            Inherits ProgressBar

            Public ReadOnly Property BackgroundStyle As New ElementStyle
            ''' <summary>
            ''' Shadows hides the WinForms ProgressBar.Style, so code holding this control as a
            ''' plain ProgressBar sets ProgressBarStyle instead. Like ButtonX.Style, this one is
            ''' only stored.
            ''' </summary>
            Public Shadows Property Style As eDotNetBarStyle
        End Class

        Public Class TextBoxX
            Inherits TextBox

            Public ReadOnly Property Border As New ElementStyle
            Public Property PreventEnterBeep As Boolean

            Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
                If PreventEnterBeep AndAlso e.KeyChar = ChrW(Keys.Enter) Then e.Handled = True
                MyBase.OnKeyPress(e)
            End Sub
        End Class

    End Namespace

End Namespace
