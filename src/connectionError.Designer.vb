Partial Class connectionError
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(connectionError))
        Me.btnRetry = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblErrorType = New System.Windows.Forms.Label
        Me.lnkHelp = New System.Windows.Forms.LinkLabel
        Me.cmdExit = New fsButton.fsButton
        Me.cmdRetry = New fsButton.fsButton
        Me.SuspendLayout()
        '
        'btnRetry
        '
        Me.btnRetry.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.btnRetry.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRetry.Location = New System.Drawing.Point(296, 176)
        Me.btnRetry.Name = "btnRetry"
        Me.btnRetry.Size = New System.Drawing.Size(72, 29)
        Me.btnRetry.TabIndex = 1
        Me.btnRetry.Text = "Retry"
        '
        'btnExit
        '
        Me.btnExit.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Location = New System.Drawing.Point(384, 176)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(72, 29)
        Me.btnExit.TabIndex = 3
        Me.btnExit.Text = "Exit"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(75, 9)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(389, 39)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = resources.GetString("Label5.Text")
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(75, 64)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(75, 19)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Error Type:"
        '
        'lblErrorType
        '
        Me.lblErrorType.BackColor = System.Drawing.Color.Transparent
        Me.lblErrorType.Location = New System.Drawing.Point(159, 64)
        Me.lblErrorType.Name = "lblErrorType"
        Me.lblErrorType.Size = New System.Drawing.Size(297, 29)
        Me.lblErrorType.TabIndex = 6
        Me.lblErrorType.Text = "DNS Resolve Failed"
        '
        'lnkHelp
        '
        Me.lnkHelp.BackColor = System.Drawing.Color.Transparent
        Me.lnkHelp.Location = New System.Drawing.Point(75, 104)
        Me.lnkHelp.Name = "lnkHelp"
        Me.lnkHelp.Size = New System.Drawing.Size(309, 19)
        Me.lnkHelp.TabIndex = 7
        Me.lnkHelp.TabStop = True
        Me.lnkHelp.Text = "Click Here To Troubleshoot This Problem"
        '
        'cmdExit
        '
        Me.cmdExit.ButtonTheme = fsButton.fsButton.Themes.Theme5
        Me.cmdExit.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExit.Location = New System.Drawing.Point(384, 128)
        Me.cmdExit.Name = "cmdExit"
        Me.cmdExit.Size = New System.Drawing.Size(72, 28)
        Me.cmdExit.TabIndex = 20
        Me.cmdExit.Text = "E&xit"
        Me.cmdExit.ThemeColor = System.Drawing.Color.Empty
        '
        'cmdRetry
        '
        Me.cmdRetry.ButtonTheme = fsButton.fsButton.Themes.Theme5
        Me.cmdRetry.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRetry.Location = New System.Drawing.Point(296, 128)
        Me.cmdRetry.Name = "cmdRetry"
        Me.cmdRetry.Size = New System.Drawing.Size(72, 28)
        Me.cmdRetry.TabIndex = 21
        Me.cmdRetry.Text = "&Retry"
        Me.cmdRetry.ThemeColor = System.Drawing.Color.Empty
        '
        'connectionError
        '
        Me.ClientSize = New System.Drawing.Size(466, 166)
        Me.Controls.Add(Me.cmdRetry)
        Me.Controls.Add(Me.cmdExit)
        Me.Controls.Add(Me.lnkHelp)
        Me.Controls.Add(Me.lblErrorType)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.btnRetry)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "connectionError"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connection To Database Failed"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnRetry As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblErrorType As System.Windows.Forms.Label
    Friend WithEvents lnkHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdExit As fsButton.fsButton
    Friend WithEvents cmdRetry As fsButton.fsButton
End Class
