' Stand-in for fsButton.dll, the outside themed button library: a Button whose ButtonTheme
' (or a ThemeColor that is not Empty) sets its face colour.
Public Class fsButton
    Inherits Button

    Public Enum Themes
        Silver
        Theme5
    End Enum

    Private m_Theme As Themes = Themes.Silver
    Private m_ThemeColor As Color = Color.Empty

    Public Sub New()
        FlatStyle = FlatStyle.Flat
        ButtonTheme = Themes.Silver
    End Sub

    Public Property ButtonTheme() As Themes
        Get
            Return m_Theme
        End Get
        Set(ByVal value As Themes)
            m_Theme = value
            ApplyTheme()
        End Set
    End Property

    Public Property ThemeColor() As Color
        Get
            Return m_ThemeColor
        End Get
        Set(ByVal value As Color)
            m_ThemeColor = value
            ApplyTheme()
        End Set
    End Property

    Private Sub ApplyTheme()
        If Not m_ThemeColor.IsEmpty Then
            BackColor = m_ThemeColor
        ElseIf m_Theme = Themes.Silver Then
            BackColor = Color.Silver
        Else
            BackColor = Color.LightSteelBlue
        End If
        FlatAppearance.BorderColor = ControlPaint.Dark(BackColor)
    End Sub
End Class
