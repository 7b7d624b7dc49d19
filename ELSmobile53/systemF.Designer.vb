<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class systemF
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.PIC_Top = New System.Windows.Forms.PictureBox
        Me.LAB_Title = New System.Windows.Forms.Label
        Me.btnAuthELSP = New System.Windows.Forms.Button
        Me.btnAuthProtector = New System.Windows.Forms.Button
        Me.btnTestProtector = New System.Windows.Forms.Button
        Me.btnCleanPda = New System.Windows.Forms.Button
        Me.btnRestore = New System.Windows.Forms.Button
        Me.btnBackUp = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.btnAuthELSPro = New System.Windows.Forms.Button
        Me.PAN_Verlauf = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnBack = New System.Windows.Forms.Button
        Me.Panel17 = New System.Windows.Forms.Panel
        Me.Panel14 = New System.Windows.Forms.Panel
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.Panel8 = New System.Windows.Forms.Panel
        Me.Panel9 = New System.Windows.Forms.Panel
        Me.Panel10 = New System.Windows.Forms.Panel
        CType(Me.PIC_Top, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.PAN_Verlauf.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'PIC_Top
        '
        Me.PIC_Top.Cursor = System.Windows.Forms.Cursors.Default
        Me.PIC_Top.Location = New System.Drawing.Point(12, 12)
        Me.PIC_Top.Name = "PIC_Top"
        Me.PIC_Top.Size = New System.Drawing.Size(32, 32)
        Me.PIC_Top.TabIndex = 1
        Me.PIC_Top.TabStop = False
        '
        'LAB_Title
        '
        Me.LAB_Title.BackColor = System.Drawing.SystemColors.Window
        Me.LAB_Title.Cursor = System.Windows.Forms.Cursors.Default
        Me.LAB_Title.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LAB_Title.ForeColor = System.Drawing.Color.Black
        Me.LAB_Title.Location = New System.Drawing.Point(27, 19)
        Me.LAB_Title.Name = "LAB_Title"
        Me.LAB_Title.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LAB_Title.Size = New System.Drawing.Size(200, 25)
        Me.LAB_Title.TabIndex = 0
        Me.LAB_Title.Text = "System functions"
        '
        'btnAuthELSP
        '
        Me.btnAuthELSP.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnAuthELSP.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAuthELSP.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAuthELSP.ForeColor = System.Drawing.Color.Black
        Me.btnAuthELSP.Location = New System.Drawing.Point(0, 0)
        Me.btnAuthELSP.Name = "btnAuthELSP"
        Me.btnAuthELSP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnAuthELSP.Size = New System.Drawing.Size(166, 66)
        Me.btnAuthELSP.TabIndex = 0
        Me.btnAuthELSP.Text = "Authentify PDA against DOM ELS-P"
        Me.btnAuthELSP.UseVisualStyleBackColor = False
        '
        'btnAuthProtector
        '
        Me.btnAuthProtector.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnAuthProtector.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAuthProtector.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAuthProtector.ForeColor = System.Drawing.Color.Black
        Me.btnAuthProtector.Location = New System.Drawing.Point(172, 0)
        Me.btnAuthProtector.Name = "btnAuthProtector"
        Me.btnAuthProtector.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnAuthProtector.Size = New System.Drawing.Size(166, 66)
        Me.btnAuthProtector.TabIndex = 1
        Me.btnAuthProtector.Text = "Authentify PDA against ELS Protector"
        Me.btnAuthProtector.UseVisualStyleBackColor = False
        '
        'btnTestProtector
        '
        Me.btnTestProtector.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnTestProtector.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnTestProtector.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTestProtector.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnTestProtector.Location = New System.Drawing.Point(417, 15)
        Me.btnTestProtector.Name = "btnTestProtector"
        Me.btnTestProtector.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnTestProtector.Size = New System.Drawing.Size(97, 73)
        Me.btnTestProtector.TabIndex = 26
        Me.btnTestProtector.Text = "TEST"
        Me.btnTestProtector.UseVisualStyleBackColor = False
        Me.btnTestProtector.Visible = False
        '
        'btnCleanPda
        '
        Me.btnCleanPda.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnCleanPda.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnCleanPda.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCleanPda.ForeColor = System.Drawing.Color.White
        Me.btnCleanPda.Location = New System.Drawing.Point(0, 182)
        Me.btnCleanPda.Name = "btnCleanPda"
        Me.btnCleanPda.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnCleanPda.Size = New System.Drawing.Size(338, 33)
        Me.btnCleanPda.TabIndex = 5
        Me.btnCleanPda.Text = "Clean PDA / Wipe out database"
        Me.btnCleanPda.UseVisualStyleBackColor = False
        '
        'btnRestore
        '
        Me.btnRestore.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.btnRestore.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRestore.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRestore.ForeColor = System.Drawing.Color.White
        Me.btnRestore.Location = New System.Drawing.Point(172, 110)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRestore.Size = New System.Drawing.Size(166, 66)
        Me.btnRestore.TabIndex = 4
        Me.btnRestore.Text = "Restore from memory card"
        Me.btnRestore.UseVisualStyleBackColor = False
        '
        'btnBackUp
        '
        Me.btnBackUp.BackColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer))
        Me.btnBackUp.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnBackUp.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBackUp.ForeColor = System.Drawing.Color.Black
        Me.btnBackUp.Location = New System.Drawing.Point(0, 110)
        Me.btnBackUp.Name = "btnBackUp"
        Me.btnBackUp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnBackUp.Size = New System.Drawing.Size(166, 66)
        Me.btnBackUp.TabIndex = 3
        Me.btnBackUp.Text = "Backup to memory card"
        Me.btnBackUp.UseVisualStyleBackColor = False
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "db"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.DefaultExt = "db"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.LAB_Title)
        Me.Panel2.Controls.Add(Me.Panel3)
        Me.Panel2.Controls.Add(Me.PIC_Top)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(400, 48)
        Me.Panel2.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(0, 47)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(400, 1)
        Me.Panel3.TabIndex = 1
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.btnAuthELSPro)
        Me.Panel4.Controls.Add(Me.btnAuthELSP)
        Me.Panel4.Controls.Add(Me.btnAuthProtector)
        Me.Panel4.Controls.Add(Me.btnBackUp)
        Me.Panel4.Controls.Add(Me.btnCleanPda)
        Me.Panel4.Controls.Add(Me.btnTestProtector)
        Me.Panel4.Controls.Add(Me.btnRestore)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(31, 54)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(338, 217)
        Me.Panel4.TabIndex = 34
        '
        'btnAuthELSPro
        '
        Me.btnAuthELSPro.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.btnAuthELSPro.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnAuthELSPro.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAuthELSPro.ForeColor = System.Drawing.Color.Black
        Me.btnAuthELSPro.Location = New System.Drawing.Point(0, 72)
        Me.btnAuthELSPro.Name = "btnAuthELSPro"
        Me.btnAuthELSPro.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnAuthELSPro.Size = New System.Drawing.Size(338, 33)
        Me.btnAuthELSPro.TabIndex = 2
        Me.btnAuthELSPro.Text = "Authentify PDA against ELS Pro"
        Me.btnAuthELSPro.UseVisualStyleBackColor = False
        '
        'PAN_Verlauf
        '
        Me.PAN_Verlauf.Controls.Add(Me.Panel1)
        Me.PAN_Verlauf.Controls.Add(Me.Panel17)
        Me.PAN_Verlauf.Controls.Add(Me.Panel14)
        Me.PAN_Verlauf.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PAN_Verlauf.Location = New System.Drawing.Point(0, 277)
        Me.PAN_Verlauf.Name = "PAN_Verlauf"
        Me.PAN_Verlauf.Size = New System.Drawing.Size(400, 51)
        Me.PAN_Verlauf.TabIndex = 35
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnBack)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 7)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(400, 33)
        Me.Panel1.TabIndex = 0
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnBack.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnBack.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBack.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack.ForeColor = System.Drawing.Color.Black
        Me.btnBack.Location = New System.Drawing.Point(31, 0)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnBack.Size = New System.Drawing.Size(100, 33)
        Me.btnBack.TabIndex = 0
        Me.btnBack.Text = "back"
        Me.btnBack.UseVisualStyleBackColor = False
        '
        'Panel17
        '
        Me.Panel17.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel17.Location = New System.Drawing.Point(0, 1)
        Me.Panel17.Name = "Panel17"
        Me.Panel17.Size = New System.Drawing.Size(400, 6)
        Me.Panel17.TabIndex = 2
        '
        'Panel14
        '
        Me.Panel14.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.Panel14.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel14.Location = New System.Drawing.Point(0, 0)
        Me.Panel14.Name = "Panel14"
        Me.Panel14.Size = New System.Drawing.Size(400, 1)
        Me.Panel14.TabIndex = 9
        '
        'Panel7
        '
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Location = New System.Drawing.Point(0, 48)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(400, 6)
        Me.Panel7.TabIndex = 3
        '
        'Panel8
        '
        Me.Panel8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel8.Location = New System.Drawing.Point(0, 271)
        Me.Panel8.Name = "Panel8"
        Me.Panel8.Size = New System.Drawing.Size(400, 6)
        Me.Panel8.TabIndex = 0
        '
        'Panel9
        '
        Me.Panel9.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel9.Location = New System.Drawing.Point(0, 54)
        Me.Panel9.Name = "Panel9"
        Me.Panel9.Size = New System.Drawing.Size(31, 217)
        Me.Panel9.TabIndex = 2
        '
        'Panel10
        '
        Me.Panel10.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel10.Location = New System.Drawing.Point(369, 54)
        Me.Panel10.Name = "Panel10"
        Me.Panel10.Size = New System.Drawing.Size(31, 217)
        Me.Panel10.TabIndex = 4
        '
        'systemF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.CancelButton = Me.btnBack
        Me.ClientSize = New System.Drawing.Size(400, 328)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.Panel10)
        Me.Controls.Add(Me.Panel9)
        Me.Controls.Add(Me.Panel8)
        Me.Controls.Add(Me.Panel7)
        Me.Controls.Add(Me.PAN_Verlauf)
        Me.Controls.Add(Me.Panel2)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "systemF"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "DOM ELSmobile"
        CType(Me.PIC_Top, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.PAN_Verlauf.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents PIC_Top As System.Windows.Forms.PictureBox
    Public WithEvents LAB_Title As System.Windows.Forms.Label
    Public WithEvents btnAuthELSP As System.Windows.Forms.Button
    Public WithEvents btnAuthProtector As System.Windows.Forms.Button
    Public WithEvents btnTestProtector As System.Windows.Forms.Button
    Public WithEvents btnCleanPda As System.Windows.Forms.Button
    Public WithEvents btnRestore As System.Windows.Forms.Button
    Public WithEvents btnBackUp As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents PAN_Verlauf As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Public WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Public WithEvents btnAuthELSPro As System.Windows.Forms.Button
End Class
