Imports System.Drawing.Drawing2D

''' <summary>
''' Drawing helpers shared by the forms: the DPI scaling and the drawn caption and background.
''' </summary>
Module gui

    ' The screen's scale against 96 dpi, set by adjustforDPI; 1.5 at 144 dpi.
    Public scaleX As Single = 1
    Public scaleY As Single = 1

    ''' <summary>
    ''' Scales the form's controls from 96 dpi to the screen's. A width and height other than 0
    ''' are the form's size at 96 dpi; with 0 the form's own size is scaled.
    ''' </summary>
    Public Sub adjustforDPI(ByVal form As Form, ByVal width As Integer, ByVal height As Integer)
        Using g As Graphics = form.CreateGraphics()
            scaleX = g.DpiX / 96
            scaleY = g.DpiY / 96
        End Using
        If width = 0 Or height = 0 Then
            width = form.Width
            height = form.Height
        End If
        For Each c As Control In form.Controls
            c.Scale(New SizeF(scaleX, scaleY))
        Next
        form.Size = New Size(CInt(width * scaleX), CInt(height * scaleY))
    End Sub

    ''' <summary>
    ''' frmMain's caption bar: a dark blue gradient with the program's name.
    ''' </summary>
    Public Function captionBar(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim bmp As New Bitmap(Math.Max(width, 1), Math.Max(height, 1))
        Using g As Graphics = Graphics.FromImage(bmp), brush As New LinearGradientBrush(New Rectangle(0, 0, bmp.Width, bmp.Height), Color.FromArgb(0, 32, 96), Color.FromArgb(90, 130, 200), LinearGradientMode.Horizontal)
            g.FillRectangle(brush, 0, 0, bmp.Width, bmp.Height)
            Using font As New Font("Tahoma", 9, FontStyle.Bold)
                g.DrawString(Application.ProductName, font, Brushes.White, 6, (bmp.Height - font.Height) \ 2)
            End Using
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' The dialogs' background: white fading to a pale blue.
    ''' </summary>
    Public Function frmBackground(ByVal width As Integer, ByVal height As Integer) As Bitmap
        Dim bmp As New Bitmap(Math.Max(width, 1), Math.Max(height, 1))
        Using g As Graphics = Graphics.FromImage(bmp), brush As New LinearGradientBrush(New Rectangle(0, 0, bmp.Width, bmp.Height), Color.White, Color.FromArgb(214, 226, 245), LinearGradientMode.Vertical)
            g.FillRectangle(brush, 0, 0, bmp.Width, bmp.Height)
        End Using
        Return bmp
    End Function

End Module
