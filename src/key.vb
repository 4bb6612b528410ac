''' <summary>
''' The form to type the licence key in. OK checks the key with the licence server; Cancel goes
''' back to frmMain.
''' </summary>
Public Class key
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label1 As New Label
    Friend WithEvents txtKey As New TextBox
    Friend WithEvents cmdOK As New fsButton.fsButton
    Friend WithEvents cmdCancel As New fsButton.fsButton

    Public Sub New()
        MyBase.New()
        Label1.BackColor = Color.Transparent
        Label1.Location = New Point(12, 12)
        Label1.Size = New Size(360, 20)
        Label1.Text = "Enter your license key:"
        txtKey.Location = New Point(12, 38)
        txtKey.Size = New Size(360, 20)
        cmdOK.ButtonTheme = fsButton.fsButton.Themes.Theme5
        cmdOK.Location = New Point(184, 72)
        cmdOK.Size = New Size(88, 28)
        cmdOK.Text = "&OK"
        cmdCancel.ButtonTheme = fsButton.fsButton.Themes.Theme5
        cmdCancel.Location = New Point(284, 72)
        cmdCancel.Size = New Size(88, 28)
        cmdCancel.Text = "&Cancel"
        ClientSize = New Size(384, 112)
        Controls.AddRange(New Control() {Label1, txtKey, cmdOK, cmdCancel})
        AcceptButton = cmdOK
        CancelButton = cmdCancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "Enter License Key"
    End Sub

    Private Sub key_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Passing 0 and 0 makes adjustforDPI scale the form's own size, so the sizes set in New
        ' count as 96 dpi values; at 144 dpi the form grows 1.5 times.
        adjustforDPI(Me, 0, 0)
        ' The background is drawn once, after scaling, so it matches the final size; FixedDialog
        ' keeps that size from changing.
        BackgroundImage = frmBackground(Width, Height)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Hide()
        ' Trim drops spaces around a pasted key.
        AppContext.CheckKey(Trim(txtKey.Text))
        Close()
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' frmMain hid itself before showing this form (from lnkKey or the tray menu), so Cancel
        ' must bring it back.
        AppContext.ShowMain()
        Close()
    End Sub

End Class
