' Form shown when the product key is rejected. It lets the user either switch to the key-entry
' form or open a web page that carries the key and the drive serial, after which the application
' exits. The form paints its own background and icon, both scaled by the shared DPI factors.
Imports System.Diagnostics
Public Class badkey

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' These four styles together make the form paint itself into an off-screen buffer and
        ' redraw fully on resize, which keeps the custom background and icon from flickering.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
    End Sub

    Private Sub cmdChange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdChange.Click
        AppContext.SwitchTo(New key(), False)
    End Sub

    Private Sub cmdReact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReact.Click
        ' Clearing TopMost lets the browser window that is about to open appear above this form.
        TopMost = False
        Dim url As String
        ' The product key and the drive serial are appended unencoded as the serial and hcode
        ' query parameters.
        url = "http://www.vendor.example/badkey.cgi?serial=" & myAPI.ProductKey & "&hcode=" & myAPI.HDDSerial
        Try
            ' Any failure to launch a handler for the URL is swallowed, so the application exits
            ' on the next line in every case.
            System.Diagnostics.Process.Start(url)
        Catch
        End Try
        Application.Exit()
    End Sub

    Private Sub badkey_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The DPI adjustment runs first so that Width and Height are already scaled when the
        ' background bitmap is built from them.
        adjustforDPI(Me, 0, 0)
        Label1.Text = Resources.GetString("BAD_KEY")
        Me.BackgroundImage = frmBackground(Me.Width, Me.Height)
    End Sub

    Private Sub badkey_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        With e.Graphics
            ' The icon offset (11, 8) is scaled per axis, for example with scaleX = 1.5 the x
            ' becomes 16.5, which CInt rounds to 16 (ties round to even).
            .DrawImage(Resources.GetImage("badkey"), New Point(CInt(11 * scaleX), CInt(8 * scaleY)))
        End With
    End Sub

End Class
