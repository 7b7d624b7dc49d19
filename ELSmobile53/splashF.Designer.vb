<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class splashF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LAB_Title = New System.Windows.Forms.Label()
        Me.LAB_Wait = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LAB_Title
        '
        Me.LAB_Title.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_Title.Location = New System.Drawing.Point(12, 20)
        Me.LAB_Title.Name = "LAB_Title"
        Me.LAB_Title.Size = New System.Drawing.Size(276, 30)
        Me.LAB_Title.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LAB_Wait
        '
        Me.LAB_Wait.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_Wait.Location = New System.Drawing.Point(12, 60)
        Me.LAB_Wait.Name = "LAB_Wait"
        Me.LAB_Wait.Size = New System.Drawing.Size(276, 20)
        Me.LAB_Wait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'splashF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(300, 100)
        Me.Controls.Add(Me.LAB_Title)
        Me.Controls.Add(Me.LAB_Wait)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "splashF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LAB_Title As System.Windows.Forms.Label
    Friend WithEvents LAB_Wait As System.Windows.Forms.Label
End Class
