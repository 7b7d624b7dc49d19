<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mainF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnOneButtonGo = New System.Windows.Forms.Button()
        Me.btnDevices = New System.Windows.Forms.Button()
        Me.btnTransponders = New System.Windows.Forms.Button()
        Me.btnEvents = New System.Windows.Forms.Button()
        Me.btnHolidays = New System.Windows.Forms.Button()
        Me.btnSystem = New System.Windows.Forms.Button()
        Me.btnExit = New System.Windows.Forms.Button()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.LAB_ToDo = New System.Windows.Forms.Label()
        Me.lstToDo = New System.Windows.Forms.ListBox()
        Me.LAB_Holidays = New System.Windows.Forms.Label()
        Me.lstHolidays = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'btnOneButtonGo
        '
        Me.btnOneButtonGo.Location = New System.Drawing.Point(12, 50)
        Me.btnOneButtonGo.Name = "btnOneButtonGo"
        Me.btnOneButtonGo.Size = New System.Drawing.Size(140, 33)
        Me.btnOneButtonGo.TabIndex = 0
        Me.btnOneButtonGo.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnOneButtonGo.UseVisualStyleBackColor = False
        '
        'btnDevices
        '
        Me.btnDevices.Location = New System.Drawing.Point(12, 90)
        Me.btnDevices.Name = "btnDevices"
        Me.btnDevices.Size = New System.Drawing.Size(140, 33)
        Me.btnDevices.TabIndex = 1
        Me.btnDevices.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnDevices.UseVisualStyleBackColor = False
        '
        'btnTransponders
        '
        Me.btnTransponders.Location = New System.Drawing.Point(12, 130)
        Me.btnTransponders.Name = "btnTransponders"
        Me.btnTransponders.Size = New System.Drawing.Size(140, 33)
        Me.btnTransponders.TabIndex = 2
        Me.btnTransponders.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnTransponders.UseVisualStyleBackColor = False
        '
        'btnEvents
        '
        Me.btnEvents.Location = New System.Drawing.Point(12, 170)
        Me.btnEvents.Name = "btnEvents"
        Me.btnEvents.Size = New System.Drawing.Size(140, 33)
        Me.btnEvents.TabIndex = 3
        Me.btnEvents.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnEvents.UseVisualStyleBackColor = False
        '
        'btnHolidays
        '
        Me.btnHolidays.Location = New System.Drawing.Point(12, 210)
        Me.btnHolidays.Name = "btnHolidays"
        Me.btnHolidays.Size = New System.Drawing.Size(140, 33)
        Me.btnHolidays.TabIndex = 4
        Me.btnHolidays.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnHolidays.UseVisualStyleBackColor = False
        '
        'btnSystem
        '
        Me.btnSystem.Location = New System.Drawing.Point(12, 250)
        Me.btnSystem.Name = "btnSystem"
        Me.btnSystem.Size = New System.Drawing.Size(140, 33)
        Me.btnSystem.TabIndex = 5
        Me.btnSystem.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnSystem.UseVisualStyleBackColor = False
        '
        'btnExit
        '
        Me.btnExit.Location = New System.Drawing.Point(12, 290)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(140, 33)
        Me.btnExit.TabIndex = 6
        Me.btnExit.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(396, 30)
        '
        'LAB_ToDo
        '
        Me.LAB_ToDo.Location = New System.Drawing.Point(164, 50)
        Me.LAB_ToDo.Name = "LAB_ToDo"
        Me.LAB_ToDo.Size = New System.Drawing.Size(244, 18)
        '
        'lstToDo
        '
        Me.lstToDo.Location = New System.Drawing.Point(164, 70)
        Me.lstToDo.Name = "lstToDo"
        Me.lstToDo.Size = New System.Drawing.Size(244, 120)
        Me.lstToDo.TabIndex = 9
        Me.lstToDo.IntegralHeight = False
        '
        'LAB_Holidays
        '
        Me.LAB_Holidays.Location = New System.Drawing.Point(164, 200)
        Me.LAB_Holidays.Name = "LAB_Holidays"
        Me.LAB_Holidays.Size = New System.Drawing.Size(244, 18)
        '
        'lstHolidays
        '
        Me.lstHolidays.Location = New System.Drawing.Point(164, 220)
        Me.lstHolidays.Name = "lstHolidays"
        Me.lstHolidays.Size = New System.Drawing.Size(244, 136)
        Me.lstHolidays.TabIndex = 11
        Me.lstHolidays.IntegralHeight = False
        Me.lblTitle.Font = New System.Drawing.Font("Verdana", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        '
        'mainF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClientSize = New System.Drawing.Size(420, 368)
        Me.Controls.Add(Me.btnOneButtonGo)
        Me.Controls.Add(Me.btnDevices)
        Me.Controls.Add(Me.btnTransponders)
        Me.Controls.Add(Me.btnEvents)
        Me.Controls.Add(Me.btnHolidays)
        Me.Controls.Add(Me.btnSystem)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.LAB_ToDo)
        Me.Controls.Add(Me.lstToDo)
        Me.Controls.Add(Me.LAB_Holidays)
        Me.Controls.Add(Me.lstHolidays)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "mainF"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOneButtonGo As System.Windows.Forms.Button
    Friend WithEvents btnDevices As System.Windows.Forms.Button
    Friend WithEvents btnTransponders As System.Windows.Forms.Button
    Friend WithEvents btnEvents As System.Windows.Forms.Button
    Friend WithEvents btnHolidays As System.Windows.Forms.Button
    Friend WithEvents btnSystem As System.Windows.Forms.Button
    Friend WithEvents btnExit As System.Windows.Forms.Button
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents LAB_ToDo As System.Windows.Forms.Label
    Friend WithEvents lstToDo As System.Windows.Forms.ListBox
    Friend WithEvents LAB_Holidays As System.Windows.Forms.Label
    Friend WithEvents lstHolidays As System.Windows.Forms.ListBox
End Class
