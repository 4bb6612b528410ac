Partial Class badkey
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdReact = New fsButton.fsButton
        Me.cmdChange = New fsButton.fsButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(90, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(362, 96)
        Me.Label1.TabIndex = 1
        '
        'cmdReact
        '
        Me.cmdReact.ButtonTheme = fsButton.fsButton.Themes.Theme5
        Me.cmdReact.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdReact.Location = New System.Drawing.Point(456, 16)
        Me.cmdReact.Name = "cmdReact"
        Me.cmdReact.Size = New System.Drawing.Size(104, 28)
        Me.cmdReact.TabIndex = 19
        Me.cmdReact.Text = "&Re-Activate"
        Me.cmdReact.ThemeColor = System.Drawing.Color.Empty
        '
        'cmdChange
        '
        Me.cmdChange.ButtonTheme = fsButton.fsButton.Themes.Theme5
        Me.cmdChange.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdChange.Location = New System.Drawing.Point(456, 64)
        Me.cmdChange.Name = "cmdChange"
        Me.cmdChange.Size = New System.Drawing.Size(104, 28)
        Me.cmdChange.TabIndex = 20
        Me.cmdChange.Text = "&Change Key"
        Me.cmdChange.ThemeColor = System.Drawing.Color.Empty
        '
        'badkey
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(570, 110)
        Me.Controls.Add(Me.cmdChange)
        Me.Controls.Add(Me.cmdReact)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "badkey"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Invalid Key"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdReact As fsButton.fsButton
    Friend WithEvents cmdChange As fsButton.fsButton
End Class
