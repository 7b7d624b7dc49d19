<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class statusF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstMsg = New System.Windows.Forms.ListBox()
        Me.btnStop = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lstMsg
        '
        Me.lstMsg.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstMsg.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMsg.IntegralHeight = False
        Me.lstMsg.Name = "lstMsg"
        Me.lstMsg.TabIndex = 1
        '
        'btnStop
        '
        Me.btnStop.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnStop.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.btnStop.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(300, 33)
        Me.btnStop.TabIndex = 0
        Me.btnStop.Text = "Stop"
        Me.btnStop.UseVisualStyleBackColor = False
        '
        'statusF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(300, 160)
        Me.ControlBox = False
        Me.Controls.Add(Me.lstMsg)
        Me.Controls.Add(Me.btnStop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "statusF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.Text = "status"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstMsg As System.Windows.Forms.ListBox
    Friend WithEvents btnStop As System.Windows.Forms.Button
End Class
