''' <summary>
''' A flat button that draws its Image and Text where ImageAlign and TextAlign place them, on
''' HoverColor while the mouse is over it and on SelectedColor while Selected. Buttons of one
''' parent with the same GroupKey are Selected one at a time.
''' </summary>
Public Class PictureHoverButton
    Inherits Control

    Private m_BorderColor As Color = Color.Gray
    Private m_HoverColor As Color = Color.AntiqueWhite
    ''' <summary>
    ''' Color.Empty means no hover text colour, so OnPaint keeps ForeColor while the mouse is over
    ''' the button.
    ''' </summary>
    Private m_HoverForeColor As Color = Color.Empty
    Private m_SelectedColor As Color = Color.LightGray
    Private m_Image As Image
    Private m_ImageAlign As ContentAlignment = ContentAlignment.MiddleLeft
    Private m_TextAlign As ContentAlignment = ContentAlignment.MiddleCenter
    ''' <summary>
    ''' OnPaint reads these two flags only to pick the face and text colours.
    ''' </summary>
    Private m_Selected As Boolean
    Private m_Hovering As Boolean
    ''' <summary>
    ''' When this is empty or Nothing, the button joins no group: a click does not select it, and
    ''' setting Selected clears no sibling. VB treats Nothing as equal to "" here.
    ''' </summary>
    Public GroupKey As String

    Public Sub New()
        ' UserPaint with AllPaintingInWmPaint leaves every pixel to OnPaint. Double buffering
        ' hides the flicker between the clear and the drawing. ResizeRedraw repaints on resize,
        ' because the layout from Place depends on the size.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
    End Sub

    Public Property BorderColor() As Color
        Get
            Return m_BorderColor
        End Get
        Set(ByVal value As Color)
            m_BorderColor = value
            ' Every setter calls Invalidate so the new value shows on the next paint; setting the
            ' same value again still repaints.
            Invalidate()
        End Set
    End Property

    Public Property HoverColor() As Color
        Get
            Return m_HoverColor
        End Get
        Set(ByVal value As Color)
            m_HoverColor = value
            Invalidate()
        End Set
    End Property

    Public Property HoverForeColor() As Color
        Get
            Return m_HoverForeColor
        End Get
        Set(ByVal value As Color)
            m_HoverForeColor = value
            Invalidate()
        End Set
    End Property

    Public Property SelectedColor() As Color
        Get
            Return m_SelectedColor
        End Get
        Set(ByVal value As Color)
            m_SelectedColor = value
            Invalidate()
        End Set
    End Property

    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            m_Image = value
            Invalidate()
        End Set
    End Property

    Public Property ImageAlign() As ContentAlignment
        Get
            Return m_ImageAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_ImageAlign = value
            Invalidate()
        End Set
    End Property

    Public Property TextAlign() As ContentAlignment
        Get
            Return m_TextAlign
        End Get
        Set(ByVal value As ContentAlignment)
            m_TextAlign = value
            Invalidate()
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal value As Boolean)
            m_Selected = value
            ' Selecting one button of a group clears the others of that group.
            If value AndAlso GroupKey <> "" AndAlso Parent IsNot Nothing Then
                ' Only siblings in the same Parent.Controls are searched. Setting other.Selected
                ' to False does not recurse, because the group loop runs only when the value is
                ' True.
                For Each c As Control In Parent.Controls
                    Dim other As PictureHoverButton = TryCast(c, PictureHoverButton)
                    If other IsNot Nothing AndAlso other IsNot Me AndAlso other.GroupKey = GroupKey Then other.Selected = False
                Next
            End If
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        ' A click on a grouped button only ever selects it, so clicking the selected one keeps it
        ' selected. Selected is set before the base raises Click, so handlers already see the new
        ' state.
        If GroupKey <> "" Then Selected = True
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        m_Hovering = True
        Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        m_Hovering = False
        Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim face As Color = BackColor
        Dim textColor As Color = ForeColor
        ' BackColor is overridden by SelectedColor, and both by HoverColor, so a selected button
        ' under the mouse shows HoverColor.
        If m_Selected Then face = m_SelectedColor
        If m_Hovering Then
            face = m_HoverColor
            If Not m_HoverForeColor.IsEmpty Then textColor = m_HoverForeColor
        End If
        e.Graphics.Clear(face)
        ' Image and text are placed inside a rectangle inset 3 pixels on each side; a 100x30
        ' button gives (3,3,94,24).
        Dim area As Rectangle = New Rectangle(3, 3, Width - 6, Height - 6)
        If m_Image IsNot Nothing Then
            e.Graphics.DrawImage(m_Image, Place(m_Image.Size, area, m_ImageAlign))
        End If
        ' The text is measured at its natural size so that Place can align a rectangle that fits
        ' it exactly.
        Dim textSize As Size = TextRenderer.MeasureText(Text, Font)
        TextRenderer.DrawText(e.Graphics, Text, Font, Place(textSize, area, m_TextAlign), textColor)
        Using pen As New Pen(m_BorderColor)
            ' Width - 1 and Height - 1 are used because DrawRectangle covers one pixel more than
            ' the size it is given; without them the right and bottom edges would fall outside the
            ' control.
            e.Graphics.DrawRectangle(pen, 0, 0, Width - 1, Height - 1)
        End Using
    End Sub

    ''' <summary>
    ''' The rectangle of the given size that the alignment puts inside area.
    ''' </summary>
    Private Shared Function Place(ByVal size As Size, ByVal area As Rectangle, ByVal align As ContentAlignment) As Rectangle
        ' Each ContentAlignment value is one bit, so the masks test column and row. For example, a
        ' 16x16 image at MiddleLeft in (3,3,94,24) gives x = 3 and y = 3 + (24 - 16) \ 2 = 7. Top
        ' and Left values match no mask, so they stay at the corner.
        Dim x As Integer = area.Left
        Dim y As Integer = area.Top
        If (align And (ContentAlignment.TopCenter Or ContentAlignment.MiddleCenter Or ContentAlignment.BottomCenter)) <> 0 Then x += (area.Width - size.Width) \ 2
        If (align And (ContentAlignment.TopRight Or ContentAlignment.MiddleRight Or ContentAlignment.BottomRight)) <> 0 Then x += area.Width - size.Width
        If (align And (ContentAlignment.MiddleLeft Or ContentAlignment.MiddleCenter Or ContentAlignment.MiddleRight)) <> 0 Then y += (area.Height - size.Height) \ 2
        If (align And (ContentAlignment.BottomLeft Or ContentAlignment.BottomCenter Or ContentAlignment.BottomRight)) <> 0 Then y += area.Height - size.Height
        Return New Rectangle(New Point(x, y), size)
    End Function

End Class
