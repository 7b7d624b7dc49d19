<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class edittranspondersF
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblID = New System.Windows.Forms.Label()
        Me.LAB_Surname = New System.Windows.Forms.Label()
        Me.TXT_Surname = New System.Windows.Forms.TextBox()
        Me.LAB_Firstname = New System.Windows.Forms.Label()
        Me.TXT_Firstname = New System.Windows.Forms.TextBox()
        Me.LAB_From = New System.Windows.Forms.Label()
        Me.dtpFrom = New System.Windows.Forms.DateTimePicker()
        Me.LAB_To = New System.Windows.Forms.Label()
        Me.dtpTo = New System.Windows.Forms.DateTimePicker()
        Me.LAB_Function = New System.Windows.Forms.Label()
        Me.cbFunction = New System.Windows.Forms.ComboBox()
        Me.LAB_Mode = New System.Windows.Forms.Label()
        Me.cbMode = New System.Windows.Forms.ComboBox()
        Me.BUT_Save = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblID
        '
        Me.lblID.Location = New System.Drawing.Point(12, 15)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(318, 20)
        '
        'LAB_Surname
        '
        Me.LAB_Surname.Location = New System.Drawing.Point(12, 43)
        Me.LAB_Surname.Name = "LAB_Surname"
        Me.LAB_Surname.Size = New System.Drawing.Size(110, 20)
        '
        'TXT_Surname
        '
        Me.TXT_Surname.Location = New System.Drawing.Point(130, 40)
        Me.TXT_Surname.Name = "TXT_Surname"
        Me.TXT_Surname.Size = New System.Drawing.Size(200, 21)
        Me.TXT_Surname.TabIndex = 0
        Me.TXT_Surname.MaxLength = 20
        '
        'LAB_Firstname
        '
        Me.LAB_Firstname.Location = New System.Drawing.Point(12, 71)
        Me.LAB_Firstname.Name = "LAB_Firstname"
        Me.LAB_Firstname.Size = New System.Drawing.Size(110, 20)
        '
        'TXT_Firstname
        '
        Me.TXT_Firstname.Location = New System.Drawing.Point(130, 68)
        Me.TXT_Firstname.Name = "TXT_Firstname"
        Me.TXT_Firstname.Size = New System.Drawing.Size(200, 21)
        Me.TXT_Firstname.TabIndex = 1
        Me.TXT_Firstname.MaxLength = 20
        '
        'LAB_From
        '
        Me.LAB_From.Location = New System.Drawing.Point(12, 99)
        Me.LAB_From.Name = "LAB_From"
        Me.LAB_From.Size = New System.Drawing.Size(110, 20)
        '
        'dtpFrom
        '
        Me.dtpFrom.Location = New System.Drawing.Point(130, 96)
        Me.dtpFrom.Name = "dtpFrom"
        Me.dtpFrom.Size = New System.Drawing.Size(200, 21)
        Me.dtpFrom.TabIndex = 2
        Me.dtpFrom.CustomFormat = "dd.MM.yyyy HH:mm"
        Me.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpFrom.MinDate = New Date(2000, 1, 1)
        Me.dtpFrom.MaxDate = New Date(2099, 12, 31, 23, 59, 0)
        '
        'LAB_To
        '
        Me.LAB_To.Location = New System.Drawing.Point(12, 127)
        Me.LAB_To.Name = "LAB_To"
        Me.LAB_To.Size = New System.Drawing.Size(110, 20)
        '
        'dtpTo
        '
        Me.dtpTo.Location = New System.Drawing.Point(130, 124)
        Me.dtpTo.Name = "dtpTo"
        Me.dtpTo.Size = New System.Drawing.Size(200, 21)
        Me.dtpTo.TabIndex = 3
        Me.dtpTo.CustomFormat = "dd.MM.yyyy HH:mm"
        Me.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTo.MinDate = New Date(2000, 1, 1)
        Me.dtpTo.MaxDate = New Date(2099, 12, 31, 23, 59, 0)
        '
        'LAB_Function
        '
        Me.LAB_Function.Location = New System.Drawing.Point(12, 155)
        Me.LAB_Function.Name = "LAB_Function"
        Me.LAB_Function.Size = New System.Drawing.Size(110, 20)
        '
        'cbFunction
        '
        Me.cbFunction.Location = New System.Drawing.Point(130, 152)
        Me.cbFunction.Name = "cbFunction"
        Me.cbFunction.Size = New System.Drawing.Size(200, 21)
        Me.cbFunction.TabIndex = 4
        Me.cbFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'LAB_Mode
        '
        Me.LAB_Mode.Location = New System.Drawing.Point(12, 183)
        Me.LAB_Mode.Name = "LAB_Mode"
        Me.LAB_Mode.Size = New System.Drawing.Size(110, 20)
        '
        'cbMode
        '
        Me.cbMode.Location = New System.Drawing.Point(130, 180)
        Me.cbMode.Name = "cbMode"
        Me.cbMode.Size = New System.Drawing.Size(200, 21)
        Me.cbMode.TabIndex = 5
        Me.cbMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'BUT_Save
        '
        Me.BUT_Save.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.BUT_Save.Location = New System.Drawing.Point(124, 210)
        Me.BUT_Save.Name = "BUT_Save"
        Me.BUT_Save.Size = New System.Drawing.Size(100, 33)
        Me.BUT_Save.TabIndex = 6
        Me.BUT_Save.UseVisualStyleBackColor = False
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.btnBack.Location = New System.Drawing.Point(230, 210)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(100, 33)
        Me.btnBack.TabIndex = 7
        Me.btnBack.UseVisualStyleBackColor = False
        Me.btnBack.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'edittranspondersF
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton = Me.btnBack
        Me.ClientSize = New System.Drawing.Size(342, 255)
        Me.Controls.Add(Me.lblID)
        Me.Controls.Add(Me.LAB_Surname)
        Me.Controls.Add(Me.TXT_Surname)
        Me.Controls.Add(Me.LAB_Firstname)
        Me.Controls.Add(Me.TXT_Firstname)
        Me.Controls.Add(Me.LAB_From)
        Me.Controls.Add(Me.dtpFrom)
        Me.Controls.Add(Me.LAB_To)
        Me.Controls.Add(Me.dtpTo)
        Me.Controls.Add(Me.LAB_Function)
        Me.Controls.Add(Me.cbFunction)
        Me.Controls.Add(Me.LAB_Mode)
        Me.Controls.Add(Me.cbMode)
        Me.Controls.Add(Me.BUT_Save)
        Me.Controls.Add(Me.btnBack)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "edittranspondersF"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents LAB_Surname As System.Windows.Forms.Label
    Friend WithEvents TXT_Surname As System.Windows.Forms.TextBox
    Friend WithEvents LAB_Firstname As System.Windows.Forms.Label
    Friend WithEvents TXT_Firstname As System.Windows.Forms.TextBox
    Friend WithEvents LAB_From As System.Windows.Forms.Label
    Friend WithEvents dtpFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents LAB_To As System.Windows.Forms.Label
    Friend WithEvents dtpTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents LAB_Function As System.Windows.Forms.Label
    Friend WithEvents cbFunction As System.Windows.Forms.ComboBox
    Friend WithEvents LAB_Mode As System.Windows.Forms.Label
    Friend WithEvents cbMode As System.Windows.Forms.ComboBox
    Friend WithEvents BUT_Save As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
End Class
