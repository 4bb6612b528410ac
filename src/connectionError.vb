' Form that reports a connection failure and offers Exit, Retry and a help link. Its Exit and
' Retry buttons forward their clicks to btnExit and btnRetry, so whatever is wired to those
' buttons handles the choice. Painting follows the same double-buffered, DPI-scaled pattern as the
' other custom forms.
Imports System.Diagnostics
Public Class connectionError
    Dim showingDetails As Boolean = False

    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Buffered, user-painted rendering with full redraw on resize avoids flicker when the
        ' background image and icon are drawn.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
    End Sub

    Private Sub connectionError_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        adjustforDPI(Me, 0, 0)
        ' The background is generated after the DPI adjustment so that it matches the final form
        ' size.
        BackgroundImage = frmBackground(Me.Width, Me.Height)
    End Sub

    Private Sub connectionError_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        With e.Graphics
            ' The node icon sits at a fixed (11, 8) offset multiplied by the shared scale factors,
            ' so it tracks the DPI-adjusted layout.
            .DrawImage(Resources.GetImage("node"), New Point(CInt(11 * scaleX), CInt(8 * scaleY)))
        End With
    End Sub

    Private Sub lnkHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked
        ' The help file is expected beside the executable. Opening it through the shell relies on
        ' the .chm file association, and any failure is silently ignored.
        Dim helpfile As String = Application.StartupPath & "\help.chm"
        Try
            Process.Start(helpfile)
        Catch
        End Try

    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        ' The click is relayed rather than handled here, so the behaviour of btnExit runs exactly
        ' once.
        btnExit.PerformClick()
    End Sub

    Private Sub cmdRetry_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRetry.Click
        ' The click is relayed to btnRetry in the same way.
        btnRetry.PerformClick()
    End Sub
End Class
