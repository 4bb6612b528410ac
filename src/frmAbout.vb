''' <summary>
''' The About dialog: the program's icon, name, version and copyright. Closing it shows frmMain
''' again.
''' </summary>
Public Class frmAbout
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every control is created in its declaration and laid out in New at fixed pixel positions
    ''' within a 380x140 client area.
    ''' </summary>
    Friend WithEvents picIcon As New PictureBox
    Friend WithEvents lblProduct As New Label
    Friend WithEvents lblVersion As New Label
    Friend WithEvents lblCopyright As New Label
    Friend WithEvents cmdOK As New fsButton.fsButton

    Public Sub New()
        MyBase.New()
        picIcon.Image = My.Resources.AntiHacker64
        picIcon.Location = New Point(12, 12)
        picIcon.Size = New Size(64, 64)
        lblProduct.Font = New Font("Microsoft Sans Serif", 12, FontStyle.Bold)
        lblProduct.Location = New Point(88, 12)
        lblProduct.Size = New Size(280, 24)
        lblProduct.Text = Application.ProductName
        lblVersion.Location = New Point(88, 40)
        lblVersion.Size = New Size(280, 18)
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString()
        lblCopyright.Location = New Point(88, 62)
        lblCopyright.Size = New Size(280, 32)
        lblCopyright.Text = My.Application.Info.Copyright
        cmdOK.ButtonTheme = fsButton.fsButton.Themes.Theme5
        cmdOK.DialogResult = DialogResult.OK
        cmdOK.Location = New Point(280, 100)
        cmdOK.Size = New Size(88, 28)
        cmdOK.Text = "&OK"
        ' The label and picture backgrounds are transparent so that the BackgroundImage set at
        ' Load shows behind them.
        For Each c As Control In New Control() {picIcon, lblProduct, lblVersion, lblCopyright}
            c.BackColor = Color.Transparent
        Next
        ClientSize = New Size(380, 140)
        Controls.AddRange(New Control() {picIcon, lblProduct, lblVersion, lblCopyright, cmdOK})
        ' Both Enter and Esc press cmdOK.
        AcceptButton = cmdOK
        CancelButton = cmdOK
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        Text = "About " & Application.ProductName
    End Sub

    Private Sub frmAbout_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The background is built after adjustforDPI, so frmBackground receives the width and
        ' height the form has at that point.
        adjustforDPI(Me, 0, 0)
        BackgroundImage = frmBackground(Width, Height)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Close()
    End Sub

    Private Sub frmAbout_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' FormClosed fires however the dialog closes, whether by OK, Esc or the title bar, so
        ' every path leads back to frmMain. ShowMain reuses the current main form if it is a
        ' frmMain and makes a new one otherwise.
        AppContext.ShowMain()
    End Sub

End Class
