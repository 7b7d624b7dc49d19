Partial Class editDevicesF
	Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container()
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.FRA_Sps = New System.Windows.Forms.GroupBox
		Me.Panel20 = New System.Windows.Forms.Panel
		Me.LAB_TimeParameter1 = New System.Windows.Forms.Label
		Me.LAB_Sec1 = New System.Windows.Forms.Label
		Me.TXT_TimeParameter5 = New System.Windows.Forms.TextBox
		Me.LAB_Sec2 = New System.Windows.Forms.Label
		Me.LAB_Modus2 = New System.Windows.Forms.Label
		Me.LAB_TimeParameter4 = New System.Windows.Forms.Label
		Me.TXT_TimeParameter3 = New System.Windows.Forms.TextBox
		Me.LAB_TimeParameter2 = New System.Windows.Forms.Label
		Me.TXT_TimeParameter2 = New System.Windows.Forms.TextBox
		Me.LAB_TimeParameter3 = New System.Windows.Forms.Label
		Me.TXT_TimeParameter1 = New System.Windows.Forms.TextBox
		Me.LAB_Timezone = New System.Windows.Forms.Label
		Me.TXT_TimeParameter4 = New System.Windows.Forms.TextBox
		Me.LAB_Sec4 = New System.Windows.Forms.Label
		Me.LAB_Sec3 = New System.Windows.Forms.Label
		Me.Line2 = New System.Windows.Forms.Label
		Me.Panel19 = New System.Windows.Forms.Panel
		Me.LAB_SpsConfig = New System.Windows.Forms.Label
		Me.CMB_SpsSelect = New System.Windows.Forms.ComboBox
		Me.TXT_SpsConfigNum = New System.Windows.Forms.TextBox
		Me.LAB_OverrideTZ2 = New System.Windows.Forms.Label
		Me.LAB_Modus = New System.Windows.Forms.Label
		Me.CMB_OverrideTZ1 = New System.Windows.Forms.ComboBox
		Me.Line3 = New System.Windows.Forms.Label
		Me.CMB_OverrideTZ2 = New System.Windows.Forms.ComboBox
		Me.CMB_CouplingTime = New System.Windows.Forms.ComboBox
		Me.CMB_FreeOpenTZ = New System.Windows.Forms.ComboBox
		Me.chkBattSaveMode = New System.Windows.Forms.CheckBox
		Me.cbSpecialFunction = New System.Windows.Forms.ComboBox
		Me.LAB_OverrideTZ1 = New System.Windows.Forms.Label
		Me.LAB_FreeOpenTZ = New System.Windows.Forms.Label
		Me.LAB_SpecialFunction = New System.Windows.Forms.Label
		Me.LAB_CouplingTime = New System.Windows.Forms.Label
		Me.FRA_Transponders = New System.Windows.Forms.GroupBox
		Me.Panel12 = New System.Windows.Forms.Panel
		Me.Panel14 = New System.Windows.Forms.Panel
		Me.BUT_Remove = New System.Windows.Forms.Button
		Me.Panel13 = New System.Windows.Forms.Panel
		Me.BUT_Add = New System.Windows.Forms.Button
		Me.Panel15 = New System.Windows.Forms.Panel
		Me.Panel16 = New System.Windows.Forms.Panel
		Me.Panel33 = New System.Windows.Forms.Panel
		Me.Panel8 = New System.Windows.Forms.Panel
		Me.Panel11 = New System.Windows.Forms.Panel
		Me.LST_Access = New System.Windows.Forms.ListBox
		Me.ContextMenuAccessList = New System.Windows.Forms.ContextMenuStrip(components)
		Me.MI_AccessList_SelectAll = New System.Windows.Forms.ToolStripMenuItem
		Me.MI_AccessList_DeselectAll = New System.Windows.Forms.ToolStripMenuItem
		Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
		Me.MI_AccessList_ShowDetails = New System.Windows.Forms.ToolStripMenuItem
		Me.MI_AccessList_ChangeTimezone = New System.Windows.Forms.ToolStripMenuItem
		Me.Panel9 = New System.Windows.Forms.Panel
		Me.Panel10 = New System.Windows.Forms.Panel
		Me.LAB_Access = New System.Windows.Forms.Label
		Me.Panel31 = New System.Windows.Forms.Panel
		Me.Panel4 = New System.Windows.Forms.Panel
		Me.Panel7 = New System.Windows.Forms.Panel
		Me.LST_NoAccess = New System.Windows.Forms.ListBox
		Me.ContextMenuNoAccessList = New System.Windows.Forms.ContextMenuStrip(components)
		Me.MI_NoAccessList_SelectAll = New System.Windows.Forms.ToolStripMenuItem
		Me.MI_NoAccessList_DeselectAll = New System.Windows.Forms.ToolStripMenuItem
		Me.Panel5 = New System.Windows.Forms.Panel
		Me.Panel6 = New System.Windows.Forms.Panel
		Me.LAB_NoAccess = New System.Windows.Forms.Label
		Me.Panel32 = New System.Windows.Forms.Panel
		Me.BUT_Save = New System.Windows.Forms.Button
		Me.FRA_Device = New System.Windows.Forms.GroupBox
		Me.Panel22 = New System.Windows.Forms.Panel
		Me.TXT_Rd3 = New System.Windows.Forms.TextBox
		Me.LAB_Rd2 = New System.Windows.Forms.Label
		Me.LAB_Rd3 = New System.Windows.Forms.Label
		Me.TXT_Rd2 = New System.Windows.Forms.TextBox
		Me.TXT_Rd1 = New System.Windows.Forms.TextBox
		Me.LAB_Rd1 = New System.Windows.Forms.Label
		Me.TXT_Description = New System.Windows.Forms.TextBox
		Me.LAB_Description = New System.Windows.Forms.Label
		Me.Line1 = New System.Windows.Forms.Label
		Me.Panel21 = New System.Windows.Forms.Panel
		Me.LAB_SerialNumber = New System.Windows.Forms.Label
		Me.BUT_ExtReader = New System.Windows.Forms.Button
		Me.TXT_Extended = New System.Windows.Forms.TextBox
		Me.TXT_DevType = New System.Windows.Forms.TextBox
		Me.TXT_SerialNumber = New System.Windows.Forms.TextBox
		Me.LAB_DevType = New System.Windows.Forms.Label
		Me.Panel2 = New System.Windows.Forms.Panel
		Me.FRA_PROT = New System.Windows.Forms.GroupBox
		Me.Panel18 = New System.Windows.Forms.Panel
		Me.lblOfficeTZ = New System.Windows.Forms.Label
		Me.cbOfficeTZ = New System.Windows.Forms.ComboBox
		Me.LAB_DepassivNo = New System.Windows.Forms.Label
		Me.CMB_DepassivNo = New System.Windows.Forms.ComboBox
		Me.Panel1 = New System.Windows.Forms.Panel
		Me.Panel3 = New System.Windows.Forms.Panel
		Me.PAN_Verlauf = New System.Windows.Forms.Panel
		Me.Panel17 = New System.Windows.Forms.Panel
		Me.Panel26 = New System.Windows.Forms.Panel
		Me.Panel25 = New System.Windows.Forms.Panel
		Me.btnBack = New System.Windows.Forms.Button
		Me.Panel23 = New System.Windows.Forms.Panel
		Me.Panel24 = New System.Windows.Forms.Panel
		Me.Panel27 = New System.Windows.Forms.Panel
		Me.Panel28 = New System.Windows.Forms.Panel
		Me.Panel29 = New System.Windows.Forms.Panel
		Me.Panel30 = New System.Windows.Forms.Panel
		Me.FRA_Sps.SuspendLayout()
		Me.Panel20.SuspendLayout()
		Me.Panel19.SuspendLayout()
		Me.FRA_Transponders.SuspendLayout()
		Me.Panel12.SuspendLayout()
		Me.Panel14.SuspendLayout()
		Me.Panel13.SuspendLayout()
		Me.Panel15.SuspendLayout()
		Me.Panel8.SuspendLayout()
		Me.Panel11.SuspendLayout()
		Me.ContextMenuAccessList.SuspendLayout()
		Me.Panel9.SuspendLayout()
		Me.Panel4.SuspendLayout()
		Me.Panel7.SuspendLayout()
		Me.ContextMenuNoAccessList.SuspendLayout()
		Me.Panel5.SuspendLayout()
		Me.FRA_Device.SuspendLayout()
		Me.Panel22.SuspendLayout()
		Me.Panel21.SuspendLayout()
		Me.Panel2.SuspendLayout()
		Me.FRA_PROT.SuspendLayout()
		Me.Panel18.SuspendLayout()
		Me.Panel1.SuspendLayout()
		Me.Panel3.SuspendLayout()
		Me.PAN_Verlauf.SuspendLayout()
		Me.Panel17.SuspendLayout()
		Me.Panel26.SuspendLayout()
		Me.SuspendLayout()
		'
		'FRA_Sps
		'
		Me.FRA_Sps.BackColor = System.Drawing.Color.White
		Me.FRA_Sps.Controls.Add(Me.Panel20)
		Me.FRA_Sps.Controls.Add(Me.Line2)
		Me.FRA_Sps.Controls.Add(Me.Panel19)
		Me.FRA_Sps.Dock = System.Windows.Forms.DockStyle.Top
		Me.FRA_Sps.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRA_Sps.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FRA_Sps.Location = New System.Drawing.Point(0, 192)
		Me.FRA_Sps.Name = "FRA_Sps"
		Me.FRA_Sps.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRA_Sps.Size = New System.Drawing.Size(320, 243)
		Me.FRA_Sps.TabIndex = 7
		Me.FRA_Sps.TabStop = False
		'
		'Panel20
		'
		Me.Panel20.Controls.Add(Me.LAB_TimeParameter1)
		Me.Panel20.Controls.Add(Me.LAB_Sec1)
		Me.Panel20.Controls.Add(Me.TXT_TimeParameter5)
		Me.Panel20.Controls.Add(Me.LAB_Sec2)
		Me.Panel20.Controls.Add(Me.LAB_Modus2)
		Me.Panel20.Controls.Add(Me.LAB_TimeParameter4)
		Me.Panel20.Controls.Add(Me.TXT_TimeParameter3)
		Me.Panel20.Controls.Add(Me.LAB_TimeParameter2)
		Me.Panel20.Controls.Add(Me.TXT_TimeParameter2)
		Me.Panel20.Controls.Add(Me.LAB_TimeParameter3)
		Me.Panel20.Controls.Add(Me.TXT_TimeParameter1)
		Me.Panel20.Controls.Add(Me.LAB_Timezone)
		Me.Panel20.Controls.Add(Me.TXT_TimeParameter4)
		Me.Panel20.Controls.Add(Me.LAB_Sec4)
		Me.Panel20.Controls.Add(Me.LAB_Sec3)
		Me.Panel20.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel20.Location = New System.Drawing.Point(3, 72)
		Me.Panel20.Name = "Panel20"
		Me.Panel20.Size = New System.Drawing.Size(314, 168)
		Me.Panel20.TabIndex = 20
		'
		'LAB_TimeParameter1
		'
		Me.LAB_TimeParameter1.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_TimeParameter1.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_TimeParameter1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_TimeParameter1.ForeColor = System.Drawing.Color.Black
		Me.LAB_TimeParameter1.Location = New System.Drawing.Point(6, 9)
		Me.LAB_TimeParameter1.Name = "LAB_TimeParameter1"
		Me.LAB_TimeParameter1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_TimeParameter1.Size = New System.Drawing.Size(199, 17)
		Me.LAB_TimeParameter1.TabIndex = 0
		Me.LAB_TimeParameter1.Text = "Time parameter 1"
		'
		'LAB_Sec1
		'
		Me.LAB_Sec1.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Sec1.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Sec1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Sec1.ForeColor = System.Drawing.Color.Black
		Me.LAB_Sec1.Location = New System.Drawing.Point(274, 9)
		Me.LAB_Sec1.Name = "LAB_Sec1"
		Me.LAB_Sec1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Sec1.Size = New System.Drawing.Size(31, 17)
		Me.LAB_Sec1.TabIndex = 2
		Me.LAB_Sec1.Text = "sec"
		'
		'TXT_TimeParameter5
		'
		Me.TXT_TimeParameter5.AcceptsReturn = True
		Me.TXT_TimeParameter5.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_TimeParameter5.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_TimeParameter5.Enabled = False
		Me.TXT_TimeParameter5.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_TimeParameter5.ForeColor = System.Drawing.Color.Black
		Me.TXT_TimeParameter5.Location = New System.Drawing.Point(211, 114)
		Me.TXT_TimeParameter5.MaxLength = 0
		Me.TXT_TimeParameter5.Name = "TXT_TimeParameter5"
		Me.TXT_TimeParameter5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_TimeParameter5.Size = New System.Drawing.Size(57, 21)
		Me.TXT_TimeParameter5.TabIndex = 13
		Me.TXT_TimeParameter5.Text = "0"
		'
		'LAB_Sec2
		'
		Me.LAB_Sec2.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Sec2.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Sec2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Sec2.ForeColor = System.Drawing.Color.Black
		Me.LAB_Sec2.Location = New System.Drawing.Point(274, 36)
		Me.LAB_Sec2.Name = "LAB_Sec2"
		Me.LAB_Sec2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Sec2.Size = New System.Drawing.Size(31, 17)
		Me.LAB_Sec2.TabIndex = 5
		Me.LAB_Sec2.Text = "sec"
		'
		'LAB_Modus2
		'
		Me.LAB_Modus2.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Modus2.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Modus2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Modus2.ForeColor = System.Drawing.Color.Black
		Me.LAB_Modus2.Location = New System.Drawing.Point(6, 144)
		Me.LAB_Modus2.Name = "LAB_Modus2"
		Me.LAB_Modus2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Modus2.Size = New System.Drawing.Size(299, 17)
		Me.LAB_Modus2.TabIndex = 14
		Me.LAB_Modus2.Text = "Mode: Intelligent"
		'
		'LAB_TimeParameter4
		'
		Me.LAB_TimeParameter4.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_TimeParameter4.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_TimeParameter4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_TimeParameter4.ForeColor = System.Drawing.Color.Black
		Me.LAB_TimeParameter4.Location = New System.Drawing.Point(6, 90)
		Me.LAB_TimeParameter4.Name = "LAB_TimeParameter4"
		Me.LAB_TimeParameter4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_TimeParameter4.Size = New System.Drawing.Size(199, 17)
		Me.LAB_TimeParameter4.TabIndex = 9
		Me.LAB_TimeParameter4.Text = "Time parameter 4"
		'
		'TXT_TimeParameter3
		'
		Me.TXT_TimeParameter3.AcceptsReturn = True
		Me.TXT_TimeParameter3.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_TimeParameter3.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_TimeParameter3.Enabled = False
		Me.TXT_TimeParameter3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_TimeParameter3.ForeColor = System.Drawing.Color.Black
		Me.TXT_TimeParameter3.Location = New System.Drawing.Point(211, 60)
		Me.TXT_TimeParameter3.MaxLength = 0
		Me.TXT_TimeParameter3.Name = "TXT_TimeParameter3"
		Me.TXT_TimeParameter3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_TimeParameter3.Size = New System.Drawing.Size(57, 21)
		Me.TXT_TimeParameter3.TabIndex = 7
		Me.TXT_TimeParameter3.Text = "0"
		'
		'LAB_TimeParameter2
		'
		Me.LAB_TimeParameter2.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_TimeParameter2.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_TimeParameter2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_TimeParameter2.ForeColor = System.Drawing.Color.Black
		Me.LAB_TimeParameter2.Location = New System.Drawing.Point(6, 36)
		Me.LAB_TimeParameter2.Name = "LAB_TimeParameter2"
		Me.LAB_TimeParameter2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_TimeParameter2.Size = New System.Drawing.Size(199, 17)
		Me.LAB_TimeParameter2.TabIndex = 3
		Me.LAB_TimeParameter2.Text = "Time parameter 2"
		'
		'TXT_TimeParameter2
		'
		Me.TXT_TimeParameter2.AcceptsReturn = True
		Me.TXT_TimeParameter2.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_TimeParameter2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_TimeParameter2.Enabled = False
		Me.TXT_TimeParameter2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_TimeParameter2.ForeColor = System.Drawing.Color.Black
		Me.TXT_TimeParameter2.Location = New System.Drawing.Point(211, 33)
		Me.TXT_TimeParameter2.MaxLength = 0
		Me.TXT_TimeParameter2.Name = "TXT_TimeParameter2"
		Me.TXT_TimeParameter2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_TimeParameter2.Size = New System.Drawing.Size(57, 21)
		Me.TXT_TimeParameter2.TabIndex = 4
		Me.TXT_TimeParameter2.Text = "0"
		'
		'LAB_TimeParameter3
		'
		Me.LAB_TimeParameter3.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_TimeParameter3.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_TimeParameter3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_TimeParameter3.ForeColor = System.Drawing.Color.Black
		Me.LAB_TimeParameter3.Location = New System.Drawing.Point(6, 63)
		Me.LAB_TimeParameter3.Name = "LAB_TimeParameter3"
		Me.LAB_TimeParameter3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_TimeParameter3.Size = New System.Drawing.Size(199, 17)
		Me.LAB_TimeParameter3.TabIndex = 6
		Me.LAB_TimeParameter3.Text = "Time parameter 3"
		'
		'TXT_TimeParameter1
		'
		Me.TXT_TimeParameter1.AcceptsReturn = True
		Me.TXT_TimeParameter1.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_TimeParameter1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_TimeParameter1.Enabled = False
		Me.TXT_TimeParameter1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_TimeParameter1.ForeColor = System.Drawing.Color.Black
		Me.TXT_TimeParameter1.Location = New System.Drawing.Point(211, 6)
		Me.TXT_TimeParameter1.MaxLength = 0
		Me.TXT_TimeParameter1.Name = "TXT_TimeParameter1"
		Me.TXT_TimeParameter1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_TimeParameter1.Size = New System.Drawing.Size(57, 21)
		Me.TXT_TimeParameter1.TabIndex = 1
		Me.TXT_TimeParameter1.Text = "0"
		'
		'LAB_Timezone
		'
		Me.LAB_Timezone.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Timezone.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Timezone.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Timezone.ForeColor = System.Drawing.Color.Black
		Me.LAB_Timezone.Location = New System.Drawing.Point(6, 117)
		Me.LAB_Timezone.Name = "LAB_Timezone"
		Me.LAB_Timezone.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Timezone.Size = New System.Drawing.Size(199, 17)
		Me.LAB_Timezone.TabIndex = 12
		Me.LAB_Timezone.Text = "Timezone"
		'
		'TXT_TimeParameter4
		'
		Me.TXT_TimeParameter4.AcceptsReturn = True
		Me.TXT_TimeParameter4.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_TimeParameter4.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_TimeParameter4.Enabled = False
		Me.TXT_TimeParameter4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_TimeParameter4.ForeColor = System.Drawing.Color.Black
		Me.TXT_TimeParameter4.Location = New System.Drawing.Point(211, 87)
		Me.TXT_TimeParameter4.MaxLength = 0
		Me.TXT_TimeParameter4.Name = "TXT_TimeParameter4"
		Me.TXT_TimeParameter4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_TimeParameter4.Size = New System.Drawing.Size(57, 21)
		Me.TXT_TimeParameter4.TabIndex = 10
		Me.TXT_TimeParameter4.Text = "0"
		'
		'LAB_Sec4
		'
		Me.LAB_Sec4.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Sec4.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Sec4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Sec4.ForeColor = System.Drawing.Color.Black
		Me.LAB_Sec4.Location = New System.Drawing.Point(274, 90)
		Me.LAB_Sec4.Name = "LAB_Sec4"
		Me.LAB_Sec4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Sec4.Size = New System.Drawing.Size(31, 17)
		Me.LAB_Sec4.TabIndex = 11
		Me.LAB_Sec4.Text = "sec"
		'
		'LAB_Sec3
		'
		Me.LAB_Sec3.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Sec3.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Sec3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Sec3.ForeColor = System.Drawing.Color.Black
		Me.LAB_Sec3.Location = New System.Drawing.Point(274, 63)
		Me.LAB_Sec3.Name = "LAB_Sec3"
		Me.LAB_Sec3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Sec3.Size = New System.Drawing.Size(31, 17)
		Me.LAB_Sec3.TabIndex = 8
		Me.LAB_Sec3.Text = "sec"
		'
		'Line2
		'
		Me.Line2.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Line2.Dock = System.Windows.Forms.DockStyle.Top
		Me.Line2.Location = New System.Drawing.Point(3, 71)
		Me.Line2.Name = "Line2"
		Me.Line2.Size = New System.Drawing.Size(314, 1)
		Me.Line2.TabIndex = 63
		'
		'Panel19
		'
		Me.Panel19.Controls.Add(Me.LAB_SpsConfig)
		Me.Panel19.Controls.Add(Me.CMB_SpsSelect)
		Me.Panel19.Controls.Add(Me.TXT_SpsConfigNum)
		Me.Panel19.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel19.Location = New System.Drawing.Point(3, 17)
		Me.Panel19.Name = "Panel19"
		Me.Panel19.Size = New System.Drawing.Size(314, 54)
		Me.Panel19.TabIndex = 19
		'
		'LAB_SpsConfig
		'
		Me.LAB_SpsConfig.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_SpsConfig.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_SpsConfig.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_SpsConfig.ForeColor = System.Drawing.Color.Black
		Me.LAB_SpsConfig.Location = New System.Drawing.Point(6, 3)
		Me.LAB_SpsConfig.Name = "LAB_SpsConfig"
		Me.LAB_SpsConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_SpsConfig.Size = New System.Drawing.Size(195, 17)
		Me.LAB_SpsConfig.TabIndex = 0
		Me.LAB_SpsConfig.Text = "SPS configuration"
		'
		'CMB_SpsSelect
		'
		Me.CMB_SpsSelect.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.CMB_SpsSelect.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_SpsSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_SpsSelect.DropDownWidth = 263
		Me.CMB_SpsSelect.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_SpsSelect.ForeColor = System.Drawing.Color.Black
		Me.CMB_SpsSelect.Location = New System.Drawing.Point(6, 27)
		Me.CMB_SpsSelect.Name = "CMB_SpsSelect"
		Me.CMB_SpsSelect.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_SpsSelect.Size = New System.Drawing.Size(299, 21)
		Me.CMB_SpsSelect.TabIndex = 2
		'
		'TXT_SpsConfigNum
		'
		Me.TXT_SpsConfigNum.AcceptsReturn = True
		Me.TXT_SpsConfigNum.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_SpsConfigNum.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_SpsConfigNum.Enabled = False
		Me.TXT_SpsConfigNum.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_SpsConfigNum.ForeColor = System.Drawing.Color.Black
		Me.TXT_SpsConfigNum.Location = New System.Drawing.Point(248, 0)
		Me.TXT_SpsConfigNum.MaxLength = 0
		Me.TXT_SpsConfigNum.Name = "TXT_SpsConfigNum"
		Me.TXT_SpsConfigNum.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_SpsConfigNum.Size = New System.Drawing.Size(57, 21)
		Me.TXT_SpsConfigNum.TabIndex = 1
		Me.TXT_SpsConfigNum.TabStop = False
		Me.TXT_SpsConfigNum.Text = "Text1"
		'
		'LAB_OverrideTZ2
		'
		Me.LAB_OverrideTZ2.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_OverrideTZ2.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_OverrideTZ2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_OverrideTZ2.ForeColor = System.Drawing.Color.Black
		Me.LAB_OverrideTZ2.Location = New System.Drawing.Point(6, 84)
		Me.LAB_OverrideTZ2.Name = "LAB_OverrideTZ2"
		Me.LAB_OverrideTZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_OverrideTZ2.Size = New System.Drawing.Size(236, 17)
		Me.LAB_OverrideTZ2.TabIndex = 6
		Me.LAB_OverrideTZ2.Text = "Override TZ <2>"
		'
		'LAB_Modus
		'
		Me.LAB_Modus.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Modus.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Modus.Font = New System.Drawing.Font("Verdana", 8.25!)
		Me.LAB_Modus.ForeColor = System.Drawing.Color.Black
		Me.LAB_Modus.Location = New System.Drawing.Point(6, 0)
		Me.LAB_Modus.Name = "LAB_Modus"
		Me.LAB_Modus.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Modus.Size = New System.Drawing.Size(299, 17)
		Me.LAB_Modus.TabIndex = 0
		Me.LAB_Modus.Text = "Mode: Intelligent"
		'
		'CMB_OverrideTZ1
		'
		Me.CMB_OverrideTZ1.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.CMB_OverrideTZ1.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_OverrideTZ1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_OverrideTZ1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_OverrideTZ1.ForeColor = System.Drawing.Color.Black
		Me.CMB_OverrideTZ1.Location = New System.Drawing.Point(248, 55)
		Me.CMB_OverrideTZ1.Name = "CMB_OverrideTZ1"
		Me.CMB_OverrideTZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_OverrideTZ1.Size = New System.Drawing.Size(57, 21)
		Me.CMB_OverrideTZ1.TabIndex = 5
		'
		'Line3
		'
		Me.Line3.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Line3.Dock = System.Windows.Forms.DockStyle.Top
		Me.Line3.Location = New System.Drawing.Point(3, 57)
		Me.Line3.Name = "Line3"
		Me.Line3.Size = New System.Drawing.Size(314, 1)
		Me.Line3.TabIndex = 62
		'
		'CMB_OverrideTZ2
		'
		Me.CMB_OverrideTZ2.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.CMB_OverrideTZ2.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_OverrideTZ2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_OverrideTZ2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_OverrideTZ2.ForeColor = System.Drawing.Color.Black
		Me.CMB_OverrideTZ2.Location = New System.Drawing.Point(248, 81)
		Me.CMB_OverrideTZ2.Name = "CMB_OverrideTZ2"
		Me.CMB_OverrideTZ2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_OverrideTZ2.Size = New System.Drawing.Size(57, 21)
		Me.CMB_OverrideTZ2.TabIndex = 7
		'
		'CMB_CouplingTime
		'
		Me.CMB_CouplingTime.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.CMB_CouplingTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_CouplingTime.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_CouplingTime.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_CouplingTime.ForeColor = System.Drawing.Color.Black
		Me.CMB_CouplingTime.Location = New System.Drawing.Point(248, 6)
		Me.CMB_CouplingTime.Name = "CMB_CouplingTime"
		Me.CMB_CouplingTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_CouplingTime.Size = New System.Drawing.Size(57, 21)
		Me.CMB_CouplingTime.TabIndex = 1
		'
		'CMB_FreeOpenTZ
		'
		Me.CMB_FreeOpenTZ.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.CMB_FreeOpenTZ.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_FreeOpenTZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_FreeOpenTZ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_FreeOpenTZ.ForeColor = System.Drawing.Color.Black
		Me.CMB_FreeOpenTZ.Location = New System.Drawing.Point(248, 31)
		Me.CMB_FreeOpenTZ.Name = "CMB_FreeOpenTZ"
		Me.CMB_FreeOpenTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_FreeOpenTZ.Size = New System.Drawing.Size(57, 21)
		Me.CMB_FreeOpenTZ.TabIndex = 3
		'
		'chkBattSaveMode
		'
		Me.chkBattSaveMode.BackColor = System.Drawing.SystemColors.Window
		Me.chkBattSaveMode.Cursor = System.Windows.Forms.Cursors.Default
		Me.chkBattSaveMode.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkBattSaveMode.ForeColor = System.Drawing.Color.Black
		Me.chkBattSaveMode.Location = New System.Drawing.Point(9, 20)
		Me.chkBattSaveMode.Name = "chkBattSaveMode"
		Me.chkBattSaveMode.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.chkBattSaveMode.Size = New System.Drawing.Size(296, 17)
		Me.chkBattSaveMode.TabIndex = 1
		Me.chkBattSaveMode.Text = "LPM"
		Me.chkBattSaveMode.UseVisualStyleBackColor = False
		'
		'cbSpecialFunction
		'
		Me.cbSpecialFunction.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.cbSpecialFunction.Cursor = System.Windows.Forms.Cursors.Default
		Me.cbSpecialFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbSpecialFunction.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cbSpecialFunction.ForeColor = System.Drawing.Color.Black
		Me.cbSpecialFunction.Location = New System.Drawing.Point(170, 133)
		Me.cbSpecialFunction.Name = "cbSpecialFunction"
		Me.cbSpecialFunction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cbSpecialFunction.Size = New System.Drawing.Size(135, 21)
		Me.cbSpecialFunction.TabIndex = 11
		'
		'LAB_OverrideTZ1
		'
		Me.LAB_OverrideTZ1.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_OverrideTZ1.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_OverrideTZ1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_OverrideTZ1.ForeColor = System.Drawing.Color.Black
		Me.LAB_OverrideTZ1.Location = New System.Drawing.Point(6, 58)
		Me.LAB_OverrideTZ1.Name = "LAB_OverrideTZ1"
		Me.LAB_OverrideTZ1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_OverrideTZ1.Size = New System.Drawing.Size(236, 17)
		Me.LAB_OverrideTZ1.TabIndex = 4
		Me.LAB_OverrideTZ1.Text = "Override TZ <1>"
		'
		'LAB_FreeOpenTZ
		'
		Me.LAB_FreeOpenTZ.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_FreeOpenTZ.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_FreeOpenTZ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_FreeOpenTZ.ForeColor = System.Drawing.Color.Black
		Me.LAB_FreeOpenTZ.Location = New System.Drawing.Point(6, 34)
		Me.LAB_FreeOpenTZ.Name = "LAB_FreeOpenTZ"
		Me.LAB_FreeOpenTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_FreeOpenTZ.Size = New System.Drawing.Size(236, 17)
		Me.LAB_FreeOpenTZ.TabIndex = 2
		Me.LAB_FreeOpenTZ.Text = "FreeDoor TZ"
		'
		'LAB_SpecialFunction
		'
		Me.LAB_SpecialFunction.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_SpecialFunction.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_SpecialFunction.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_SpecialFunction.ForeColor = System.Drawing.Color.Black
		Me.LAB_SpecialFunction.Location = New System.Drawing.Point(6, 136)
		Me.LAB_SpecialFunction.Name = "LAB_SpecialFunction"
		Me.LAB_SpecialFunction.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_SpecialFunction.Size = New System.Drawing.Size(164, 17)
		Me.LAB_SpecialFunction.TabIndex = 10
		Me.LAB_SpecialFunction.Text = "Special Function"
		'
		'LAB_CouplingTime
		'
		Me.LAB_CouplingTime.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_CouplingTime.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_CouplingTime.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_CouplingTime.ForeColor = System.Drawing.Color.Black
		Me.LAB_CouplingTime.Location = New System.Drawing.Point(6, 9)
		Me.LAB_CouplingTime.Name = "LAB_CouplingTime"
		Me.LAB_CouplingTime.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_CouplingTime.Size = New System.Drawing.Size(236, 17)
		Me.LAB_CouplingTime.TabIndex = 0
		Me.LAB_CouplingTime.Text = "Coupling Time"
		'
		'FRA_Transponders
		'
		Me.FRA_Transponders.BackColor = System.Drawing.SystemColors.Window
		Me.FRA_Transponders.Controls.Add(Me.Panel12)
		Me.FRA_Transponders.Controls.Add(Me.Panel8)
		Me.FRA_Transponders.Controls.Add(Me.Panel4)
		Me.FRA_Transponders.Dock = System.Windows.Forms.DockStyle.Fill
		Me.FRA_Transponders.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRA_Transponders.ForeColor = System.Drawing.SystemColors.WindowText
		Me.FRA_Transponders.Location = New System.Drawing.Point(0, 0)
		Me.FRA_Transponders.Name = "FRA_Transponders"
		Me.FRA_Transponders.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRA_Transponders.Size = New System.Drawing.Size(570, 946)
		Me.FRA_Transponders.TabIndex = 0
		Me.FRA_Transponders.TabStop = False
		'
		'Panel12
		'
		Me.Panel12.Controls.Add(Me.Panel14)
		Me.Panel12.Controls.Add(Me.Panel13)
		Me.Panel12.Controls.Add(Me.Panel15)
		Me.Panel12.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel12.Location = New System.Drawing.Point(243, 17)
		Me.Panel12.Name = "Panel12"
		Me.Panel12.Size = New System.Drawing.Size(84, 926)
		Me.Panel12.TabIndex = 12
		'
		'Panel14
		'
		Me.Panel14.Controls.Add(Me.BUT_Remove)
		Me.Panel14.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel14.Location = New System.Drawing.Point(0, 794)
		Me.Panel14.Name = "Panel14"
		Me.Panel14.Size = New System.Drawing.Size(84, 132)
		Me.Panel14.TabIndex = 14
		'
		'BUT_Remove
		'
		Me.BUT_Remove.BackColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer))
		Me.BUT_Remove.Cursor = System.Windows.Forms.Cursors.Default
		Me.BUT_Remove.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BUT_Remove.ForeColor = System.Drawing.Color.Black
		Me.BUT_Remove.Location = New System.Drawing.Point(12, 0)
		Me.BUT_Remove.Name = "BUT_Remove"
		Me.BUT_Remove.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BUT_Remove.Size = New System.Drawing.Size(24, 120)
		Me.BUT_Remove.TabIndex = 0
		Me.BUT_Remove.Text = ">"
		Me.BUT_Remove.UseVisualStyleBackColor = False
		'
		'Panel13
		'
		Me.Panel13.Controls.Add(Me.BUT_Add)
		Me.Panel13.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel13.Location = New System.Drawing.Point(0, 35)
		Me.Panel13.Name = "Panel13"
		Me.Panel13.Size = New System.Drawing.Size(84, 132)
		Me.Panel13.TabIndex = 13
		'
		'BUT_Add
		'
		Me.BUT_Add.BackColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer))
		Me.BUT_Add.Cursor = System.Windows.Forms.Cursors.Default
		Me.BUT_Add.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BUT_Add.ForeColor = System.Drawing.Color.Black
		Me.BUT_Add.Location = New System.Drawing.Point(12, 12)
		Me.BUT_Add.Name = "BUT_Add"
		Me.BUT_Add.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BUT_Add.Size = New System.Drawing.Size(24, 120)
		Me.BUT_Add.TabIndex = 0
		Me.BUT_Add.Text = "<"
		Me.BUT_Add.UseVisualStyleBackColor = False
		'
		'Panel15
		'
		Me.Panel15.Controls.Add(Me.Panel16)
		Me.Panel15.Controls.Add(Me.Panel33)
		Me.Panel15.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel15.Location = New System.Drawing.Point(0, 0)
		Me.Panel15.Name = "Panel15"
		Me.Panel15.Size = New System.Drawing.Size(84, 35)
		Me.Panel15.TabIndex = 0
		'
		'Panel16
		'
		Me.Panel16.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Panel16.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel16.Location = New System.Drawing.Point(0, 28)
		Me.Panel16.Name = "Panel16"
		Me.Panel16.Size = New System.Drawing.Size(84, 1)
		Me.Panel16.TabIndex = 16
		'
		'Panel33
		'
		Me.Panel33.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel33.Location = New System.Drawing.Point(0, 29)
		Me.Panel33.Name = "Panel33"
		Me.Panel33.Size = New System.Drawing.Size(84, 6)
		Me.Panel33.TabIndex = 33
		'
		'Panel8
		'
		Me.Panel8.Controls.Add(Me.Panel11)
		Me.Panel8.Controls.Add(Me.Panel9)
		Me.Panel8.Dock = System.Windows.Forms.DockStyle.Left
		Me.Panel8.Location = New System.Drawing.Point(3, 17)
		Me.Panel8.Name = "Panel8"
		Me.Panel8.Size = New System.Drawing.Size(240, 926)
		Me.Panel8.TabIndex = 8
		'
		'Panel11
		'
		Me.Panel11.Controls.Add(Me.LST_Access)
		Me.Panel11.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel11.Location = New System.Drawing.Point(0, 35)
		Me.Panel11.Name = "Panel11"
		Me.Panel11.Size = New System.Drawing.Size(240, 891)
		Me.Panel11.TabIndex = 11
		'
		'LST_Access
		'
		Me.LST_Access.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.LST_Access.ContextMenuStrip = Me.ContextMenuAccessList
		Me.LST_Access.Cursor = System.Windows.Forms.Cursors.Default
		Me.LST_Access.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LST_Access.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LST_Access.ForeColor = System.Drawing.Color.Black
		Me.LST_Access.Location = New System.Drawing.Point(0, 0)
		Me.LST_Access.Name = "LST_Access"
		Me.LST_Access.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LST_Access.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
		Me.LST_Access.Size = New System.Drawing.Size(240, 888)
		Me.LST_Access.Sorted = True
		Me.LST_Access.TabIndex = 0
		'
		'ContextMenuAccessList
		'
		Me.ContextMenuAccessList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MI_AccessList_SelectAll, Me.MI_AccessList_DeselectAll, Me.ToolStripMenuItem1, Me.MI_AccessList_ShowDetails, Me.MI_AccessList_ChangeTimezone})
		Me.ContextMenuAccessList.Name = "ContextMenuStrip1"
		Me.ContextMenuAccessList.Size = New System.Drawing.Size(157, 98)
		'
		'MI_AccessList_SelectAll
		'
		Me.MI_AccessList_SelectAll.Name = "MI_AccessList_SelectAll"
		Me.MI_AccessList_SelectAll.Size = New System.Drawing.Size(156, 22)
		Me.MI_AccessList_SelectAll.Text = "SelectAll"
		'
		'MI_AccessList_DeselectAll
		'
		Me.MI_AccessList_DeselectAll.Name = "MI_AccessList_DeselectAll"
		Me.MI_AccessList_DeselectAll.Size = New System.Drawing.Size(156, 22)
		Me.MI_AccessList_DeselectAll.Text = "DeselectAll"
		'
		'ToolStripMenuItem1
		'
		Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
		Me.ToolStripMenuItem1.Size = New System.Drawing.Size(153, 6)
		'
		'MI_AccessList_ShowDetails
		'
		Me.MI_AccessList_ShowDetails.Name = "MI_AccessList_ShowDetails"
		Me.MI_AccessList_ShowDetails.Size = New System.Drawing.Size(156, 22)
		Me.MI_AccessList_ShowDetails.Text = "ShowDetails"
		'
		'MI_AccessList_ChangeTimezone
		'
		Me.MI_AccessList_ChangeTimezone.Name = "MI_AccessList_ChangeTimezone"
		Me.MI_AccessList_ChangeTimezone.Size = New System.Drawing.Size(156, 22)
		Me.MI_AccessList_ChangeTimezone.Text = "ChangeTimezone"
		'
		'Panel9
		'
		Me.Panel9.Controls.Add(Me.Panel10)
		Me.Panel9.Controls.Add(Me.LAB_Access)
		Me.Panel9.Controls.Add(Me.Panel31)
		Me.Panel9.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel9.Location = New System.Drawing.Point(0, 0)
		Me.Panel9.Name = "Panel9"
		Me.Panel9.Size = New System.Drawing.Size(240, 35)
		Me.Panel9.TabIndex = 9
		'
		'Panel10
		'
		Me.Panel10.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Panel10.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel10.Location = New System.Drawing.Point(0, 28)
		Me.Panel10.Name = "Panel10"
		Me.Panel10.Size = New System.Drawing.Size(240, 1)
		Me.Panel10.TabIndex = 10
		'
		'LAB_Access
		'
		Me.LAB_Access.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Access.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Access.Dock = System.Windows.Forms.DockStyle.Top
		Me.LAB_Access.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Access.ForeColor = System.Drawing.Color.Black
		Me.LAB_Access.Location = New System.Drawing.Point(0, 0)
		Me.LAB_Access.Name = "LAB_Access"
		Me.LAB_Access.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Access.Size = New System.Drawing.Size(240, 26)
		Me.LAB_Access.TabIndex = 0
		Me.LAB_Access.Text = "access"
		Me.LAB_Access.TextAlign = System.Drawing.ContentAlignment.BottomLeft
		'
		'Panel31
		'
		Me.Panel31.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel31.Location = New System.Drawing.Point(0, 29)
		Me.Panel31.Name = "Panel31"
		Me.Panel31.Size = New System.Drawing.Size(240, 6)
		Me.Panel31.TabIndex = 31
		'
		'Panel4
		'
		Me.Panel4.Controls.Add(Me.Panel7)
		Me.Panel4.Controls.Add(Me.Panel5)
		Me.Panel4.Dock = System.Windows.Forms.DockStyle.Right
		Me.Panel4.Location = New System.Drawing.Point(327, 17)
		Me.Panel4.Name = "Panel4"
		Me.Panel4.Size = New System.Drawing.Size(240, 926)
		Me.Panel4.TabIndex = 4
		'
		'Panel7
		'
		Me.Panel7.Controls.Add(Me.LST_NoAccess)
		Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel7.Location = New System.Drawing.Point(0, 35)
		Me.Panel7.Name = "Panel7"
		Me.Panel7.Size = New System.Drawing.Size(240, 891)
		Me.Panel7.TabIndex = 7
		'
		'LST_NoAccess
		'
		Me.LST_NoAccess.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
		Me.LST_NoAccess.ContextMenuStrip = Me.ContextMenuNoAccessList
		Me.LST_NoAccess.Cursor = System.Windows.Forms.Cursors.Default
		Me.LST_NoAccess.Dock = System.Windows.Forms.DockStyle.Fill
		Me.LST_NoAccess.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LST_NoAccess.ForeColor = System.Drawing.Color.Black
		Me.LST_NoAccess.Location = New System.Drawing.Point(0, 0)
		Me.LST_NoAccess.Name = "LST_NoAccess"
		Me.LST_NoAccess.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LST_NoAccess.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
		Me.LST_NoAccess.Size = New System.Drawing.Size(240, 888)
		Me.LST_NoAccess.Sorted = True
		Me.LST_NoAccess.TabIndex = 0
		'
		'ContextMenuNoAccessList
		'
		Me.ContextMenuNoAccessList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MI_NoAccessList_SelectAll, Me.MI_NoAccessList_DeselectAll})
		Me.ContextMenuNoAccessList.Name = "ContextMenuNoAccessList"
		Me.ContextMenuNoAccessList.Size = New System.Drawing.Size(127, 48)
		'
		'MI_NoAccessList_SelectAll
		'
		Me.MI_NoAccessList_SelectAll.Name = "MI_NoAccessList_SelectAll"
		Me.MI_NoAccessList_SelectAll.Size = New System.Drawing.Size(126, 22)
		Me.MI_NoAccessList_SelectAll.Text = "SelectAll"
		'
		'MI_NoAccessList_DeselectAll
		'
		Me.MI_NoAccessList_DeselectAll.Name = "MI_NoAccessList_DeselectAll"
		Me.MI_NoAccessList_DeselectAll.Size = New System.Drawing.Size(126, 22)
		Me.MI_NoAccessList_DeselectAll.Text = "DeselectAll"
		'
		'Panel5
		'
		Me.Panel5.Controls.Add(Me.Panel6)
		Me.Panel5.Controls.Add(Me.LAB_NoAccess)
		Me.Panel5.Controls.Add(Me.Panel32)
		Me.Panel5.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel5.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Panel5.Location = New System.Drawing.Point(0, 0)
		Me.Panel5.Name = "Panel5"
		Me.Panel5.Size = New System.Drawing.Size(240, 35)
		Me.Panel5.TabIndex = 5
		'
		'Panel6
		'
		Me.Panel6.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Panel6.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel6.Location = New System.Drawing.Point(0, 28)
		Me.Panel6.Name = "Panel6"
		Me.Panel6.Size = New System.Drawing.Size(240, 1)
		Me.Panel6.TabIndex = 6
		'
		'LAB_NoAccess
		'
		Me.LAB_NoAccess.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_NoAccess.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_NoAccess.Dock = System.Windows.Forms.DockStyle.Top
		Me.LAB_NoAccess.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_NoAccess.ForeColor = System.Drawing.Color.Black
		Me.LAB_NoAccess.Location = New System.Drawing.Point(0, 0)
		Me.LAB_NoAccess.Name = "LAB_NoAccess"
		Me.LAB_NoAccess.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_NoAccess.Size = New System.Drawing.Size(240, 26)
		Me.LAB_NoAccess.TabIndex = 0
		Me.LAB_NoAccess.Text = "no access"
		Me.LAB_NoAccess.TextAlign = System.Drawing.ContentAlignment.BottomRight
		'
		'Panel32
		'
		Me.Panel32.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel32.Location = New System.Drawing.Point(0, 29)
		Me.Panel32.Name = "Panel32"
		Me.Panel32.Size = New System.Drawing.Size(240, 6)
		Me.Panel32.TabIndex = 32
		'
		'BUT_Save
		'
		Me.BUT_Save.BackColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer))
		Me.BUT_Save.Cursor = System.Windows.Forms.Cursors.Default
		Me.BUT_Save.Dock = System.Windows.Forms.DockStyle.Fill
		Me.BUT_Save.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BUT_Save.ForeColor = System.Drawing.Color.Black
		Me.BUT_Save.Location = New System.Drawing.Point(0, 0)
		Me.BUT_Save.Name = "BUT_Save"
		Me.BUT_Save.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BUT_Save.Size = New System.Drawing.Size(200, 33)
		Me.BUT_Save.TabIndex = 0
		Me.BUT_Save.Text = "&Save configuration"
		Me.BUT_Save.UseVisualStyleBackColor = False
		'
		'FRA_Device
		'
		Me.FRA_Device.BackColor = System.Drawing.SystemColors.Window
		Me.FRA_Device.Controls.Add(Me.Panel22)
		Me.FRA_Device.Controls.Add(Me.Line1)
		Me.FRA_Device.Controls.Add(Me.Panel21)
		Me.FRA_Device.Dock = System.Windows.Forms.DockStyle.Top
		Me.FRA_Device.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRA_Device.ForeColor = System.Drawing.Color.Black
		Me.FRA_Device.Location = New System.Drawing.Point(0, 0)
		Me.FRA_Device.Name = "FRA_Device"
		Me.FRA_Device.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.FRA_Device.Size = New System.Drawing.Size(320, 192)
		Me.FRA_Device.TabIndex = 0
		Me.FRA_Device.TabStop = False
		'
		'Panel22
		'
		Me.Panel22.Controls.Add(Me.TXT_Rd3)
		Me.Panel22.Controls.Add(Me.LAB_Rd2)
		Me.Panel22.Controls.Add(Me.LAB_Rd3)
		Me.Panel22.Controls.Add(Me.TXT_Rd2)
		Me.Panel22.Controls.Add(Me.TXT_Rd1)
		Me.Panel22.Controls.Add(Me.LAB_Rd1)
		Me.Panel22.Controls.Add(Me.TXT_Description)
		Me.Panel22.Controls.Add(Me.LAB_Description)
		Me.Panel22.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel22.Location = New System.Drawing.Point(3, 99)
		Me.Panel22.Name = "Panel22"
		Me.Panel22.Size = New System.Drawing.Size(314, 90)
		Me.Panel22.TabIndex = 22
		'
		'TXT_Rd3
		'
		Me.TXT_Rd3.AcceptsReturn = True
		Me.TXT_Rd3.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_Rd3.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Rd3.Enabled = False
		Me.TXT_Rd3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_Rd3.ForeColor = System.Drawing.Color.Black
		Me.TXT_Rd3.Location = New System.Drawing.Point(176, 60)
		Me.TXT_Rd3.MaxLength = 8
		Me.TXT_Rd3.Name = "TXT_Rd3"
		Me.TXT_Rd3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Rd3.Size = New System.Drawing.Size(129, 21)
		Me.TXT_Rd3.TabIndex = 6
		'
		'LAB_Rd2
		'
		Me.LAB_Rd2.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Rd2.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Rd2.Enabled = False
		Me.LAB_Rd2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Rd2.ForeColor = System.Drawing.Color.Black
		Me.LAB_Rd2.Location = New System.Drawing.Point(137, 34)
		Me.LAB_Rd2.Name = "LAB_Rd2"
		Me.LAB_Rd2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Rd2.Size = New System.Drawing.Size(33, 17)
		Me.LAB_Rd2.TabIndex = 3
		Me.LAB_Rd2.Text = "31."
		Me.LAB_Rd2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'LAB_Rd3
		'
		Me.LAB_Rd3.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Rd3.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Rd3.Enabled = False
		Me.LAB_Rd3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Rd3.ForeColor = System.Drawing.Color.Black
		Me.LAB_Rd3.Location = New System.Drawing.Point(137, 60)
		Me.LAB_Rd3.Name = "LAB_Rd3"
		Me.LAB_Rd3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Rd3.Size = New System.Drawing.Size(33, 17)
		Me.LAB_Rd3.TabIndex = 5
		Me.LAB_Rd3.Text = "31."
		Me.LAB_Rd3.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TXT_Rd2
		'
		Me.TXT_Rd2.AcceptsReturn = True
		Me.TXT_Rd2.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_Rd2.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Rd2.Enabled = False
		Me.TXT_Rd2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_Rd2.ForeColor = System.Drawing.Color.Black
		Me.TXT_Rd2.Location = New System.Drawing.Point(176, 34)
		Me.TXT_Rd2.MaxLength = 8
		Me.TXT_Rd2.Name = "TXT_Rd2"
		Me.TXT_Rd2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Rd2.Size = New System.Drawing.Size(129, 21)
		Me.TXT_Rd2.TabIndex = 4
		'
		'TXT_Rd1
		'
		Me.TXT_Rd1.AcceptsReturn = True
		Me.TXT_Rd1.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_Rd1.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Rd1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_Rd1.ForeColor = System.Drawing.Color.Black
		Me.TXT_Rd1.Location = New System.Drawing.Point(176, 6)
		Me.TXT_Rd1.MaxLength = 8
		Me.TXT_Rd1.Name = "TXT_Rd1"
		Me.TXT_Rd1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Rd1.Size = New System.Drawing.Size(129, 21)
		Me.TXT_Rd1.TabIndex = 2
		'
		'LAB_Rd1
		'
		Me.LAB_Rd1.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Rd1.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Rd1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Rd1.ForeColor = System.Drawing.Color.Black
		Me.LAB_Rd1.Location = New System.Drawing.Point(137, 9)
		Me.LAB_Rd1.Name = "LAB_Rd1"
		Me.LAB_Rd1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Rd1.Size = New System.Drawing.Size(33, 17)
		Me.LAB_Rd1.TabIndex = 1
		Me.LAB_Rd1.Text = "31."
		Me.LAB_Rd1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TXT_Description
		'
		Me.TXT_Description.AcceptsReturn = True
		Me.TXT_Description.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.TXT_Description.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Description.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_Description.ForeColor = System.Drawing.Color.Black
		Me.TXT_Description.Location = New System.Drawing.Point(132, 6)
		Me.TXT_Description.MaxLength = 40
		Me.TXT_Description.Multiline = True
		Me.TXT_Description.Name = "TXT_Description"
		Me.TXT_Description.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Description.Size = New System.Drawing.Size(173, 80)
		Me.TXT_Description.TabIndex = 1
		'
		'LAB_Description
		'
		Me.LAB_Description.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_Description.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_Description.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_Description.ForeColor = System.Drawing.Color.Black
		Me.LAB_Description.Location = New System.Drawing.Point(6, 6)
		Me.LAB_Description.Name = "LAB_Description"
		Me.LAB_Description.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_Description.Size = New System.Drawing.Size(125, 80)
		Me.LAB_Description.TabIndex = 0
		Me.LAB_Description.Text = "Description"
		'
		'Line1
		'
		Me.Line1.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Line1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Line1.Location = New System.Drawing.Point(3, 98)
		Me.Line1.Name = "Line1"
		Me.Line1.Size = New System.Drawing.Size(314, 1)
		Me.Line1.TabIndex = 2
		'
		'Panel21
		'
		Me.Panel21.Controls.Add(Me.LAB_SerialNumber)
		Me.Panel21.Controls.Add(Me.BUT_ExtReader)
		Me.Panel21.Controls.Add(Me.TXT_Extended)
		Me.Panel21.Controls.Add(Me.TXT_DevType)
		Me.Panel21.Controls.Add(Me.TXT_SerialNumber)
		Me.Panel21.Controls.Add(Me.LAB_DevType)
		Me.Panel21.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel21.Location = New System.Drawing.Point(3, 17)
		Me.Panel21.Name = "Panel21"
		Me.Panel21.Size = New System.Drawing.Size(314, 81)
		Me.Panel21.TabIndex = 21
		'
		'LAB_SerialNumber
		'
		Me.LAB_SerialNumber.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_SerialNumber.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_SerialNumber.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_SerialNumber.ForeColor = System.Drawing.Color.Black
		Me.LAB_SerialNumber.Location = New System.Drawing.Point(6, 3)
		Me.LAB_SerialNumber.Name = "LAB_SerialNumber"
		Me.LAB_SerialNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_SerialNumber.Size = New System.Drawing.Size(121, 17)
		Me.LAB_SerialNumber.TabIndex = 0
		Me.LAB_SerialNumber.Text = "Device-ID"
		'
		'BUT_ExtReader
		'
		Me.BUT_ExtReader.BackColor = System.Drawing.Color.FromArgb(CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(199, Byte), Integer))
		Me.BUT_ExtReader.Cursor = System.Windows.Forms.Cursors.Default
		Me.BUT_ExtReader.Font = New System.Drawing.Font("Verdana", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.BUT_ExtReader.ForeColor = System.Drawing.Color.Black
		Me.BUT_ExtReader.Location = New System.Drawing.Point(6, 54)
		Me.BUT_ExtReader.Name = "BUT_ExtReader"
		Me.BUT_ExtReader.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.BUT_ExtReader.Size = New System.Drawing.Size(164, 21)
		Me.BUT_ExtReader.TabIndex = 4
		Me.BUT_ExtReader.Text = "external Readers"
		Me.BUT_ExtReader.UseVisualStyleBackColor = False
		'
		'TXT_Extended
		'
		Me.TXT_Extended.AcceptsReturn = True
		Me.TXT_Extended.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_Extended.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_Extended.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_Extended.ForeColor = System.Drawing.Color.Black
		Me.TXT_Extended.Location = New System.Drawing.Point(176, 54)
		Me.TXT_Extended.MaxLength = 0
		Me.TXT_Extended.Name = "TXT_Extended"
		Me.TXT_Extended.ReadOnly = True
		Me.TXT_Extended.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_Extended.Size = New System.Drawing.Size(129, 21)
		Me.TXT_Extended.TabIndex = 5
		Me.TXT_Extended.TabStop = False
		'
		'TXT_DevType
		'
		Me.TXT_DevType.AcceptsReturn = True
		Me.TXT_DevType.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_DevType.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_DevType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_DevType.ForeColor = System.Drawing.Color.Black
		Me.TXT_DevType.Location = New System.Drawing.Point(176, 27)
		Me.TXT_DevType.MaxLength = 0
		Me.TXT_DevType.Name = "TXT_DevType"
		Me.TXT_DevType.ReadOnly = True
		Me.TXT_DevType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_DevType.Size = New System.Drawing.Size(129, 21)
		Me.TXT_DevType.TabIndex = 3
		Me.TXT_DevType.TabStop = False
		'
		'TXT_SerialNumber
		'
		Me.TXT_SerialNumber.AcceptsReturn = True
		Me.TXT_SerialNumber.BackColor = System.Drawing.SystemColors.Window
		Me.TXT_SerialNumber.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TXT_SerialNumber.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TXT_SerialNumber.ForeColor = System.Drawing.Color.Black
		Me.TXT_SerialNumber.Location = New System.Drawing.Point(176, 0)
		Me.TXT_SerialNumber.MaxLength = 0
		Me.TXT_SerialNumber.Name = "TXT_SerialNumber"
		Me.TXT_SerialNumber.ReadOnly = True
		Me.TXT_SerialNumber.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TXT_SerialNumber.Size = New System.Drawing.Size(129, 21)
		Me.TXT_SerialNumber.TabIndex = 1
		Me.TXT_SerialNumber.TabStop = False
		'
		'LAB_DevType
		'
		Me.LAB_DevType.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_DevType.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_DevType.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_DevType.ForeColor = System.Drawing.Color.Black
		Me.LAB_DevType.Location = New System.Drawing.Point(6, 30)
		Me.LAB_DevType.Name = "LAB_DevType"
		Me.LAB_DevType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_DevType.Size = New System.Drawing.Size(121, 41)
		Me.LAB_DevType.TabIndex = 2
		Me.LAB_DevType.Text = "Device type"
		'
		'Panel2
		'
		Me.Panel2.Controls.Add(Me.FRA_PROT)
		Me.Panel2.Controls.Add(Me.FRA_Sps)
		Me.Panel2.Controls.Add(Me.FRA_Device)
		Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
		Me.Panel2.Location = New System.Drawing.Point(601, 6)
		Me.Panel2.Name = "Panel2"
		Me.Panel2.Size = New System.Drawing.Size(320, 946)
		Me.Panel2.TabIndex = 2
		'
		'FRA_PROT
		'
		Me.FRA_PROT.Controls.Add(Me.Panel18)
		Me.FRA_PROT.Controls.Add(Me.Line3)
		Me.FRA_PROT.Controls.Add(Me.Panel1)
		Me.FRA_PROT.Dock = System.Windows.Forms.DockStyle.Top
		Me.FRA_PROT.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.FRA_PROT.Location = New System.Drawing.Point(0, 435)
		Me.FRA_PROT.Name = "FRA_PROT"
		Me.FRA_PROT.Size = New System.Drawing.Size(320, 259)
		Me.FRA_PROT.TabIndex = 8
		Me.FRA_PROT.TabStop = False
		'
		'Panel18
		'
		Me.Panel18.Controls.Add(Me.lblOfficeTZ)
		Me.Panel18.Controls.Add(Me.cbOfficeTZ)
		Me.Panel18.Controls.Add(Me.LAB_DepassivNo)
		Me.Panel18.Controls.Add(Me.CMB_DepassivNo)
		Me.Panel18.Controls.Add(Me.cbSpecialFunction)
		Me.Panel18.Controls.Add(Me.LAB_CouplingTime)
		Me.Panel18.Controls.Add(Me.LAB_OverrideTZ2)
		Me.Panel18.Controls.Add(Me.LAB_SpecialFunction)
		Me.Panel18.Controls.Add(Me.CMB_FreeOpenTZ)
		Me.Panel18.Controls.Add(Me.LAB_FreeOpenTZ)
		Me.Panel18.Controls.Add(Me.CMB_OverrideTZ1)
		Me.Panel18.Controls.Add(Me.CMB_CouplingTime)
		Me.Panel18.Controls.Add(Me.LAB_OverrideTZ1)
		Me.Panel18.Controls.Add(Me.CMB_OverrideTZ2)
		Me.Panel18.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel18.Location = New System.Drawing.Point(3, 58)
		Me.Panel18.Name = "Panel18"
		Me.Panel18.Size = New System.Drawing.Size(314, 198)
		Me.Panel18.TabIndex = 18
		'
		'lblOfficeTZ
		'
		Me.lblOfficeTZ.BackColor = System.Drawing.SystemColors.Window
		Me.lblOfficeTZ.Cursor = System.Windows.Forms.Cursors.Default
		Me.lblOfficeTZ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblOfficeTZ.ForeColor = System.Drawing.Color.Black
		Me.lblOfficeTZ.Location = New System.Drawing.Point(6, 161)
		Me.lblOfficeTZ.Name = "lblOfficeTZ"
		Me.lblOfficeTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.lblOfficeTZ.Size = New System.Drawing.Size(236, 17)
		Me.lblOfficeTZ.TabIndex = 12
		Me.lblOfficeTZ.Text = "Office TZ"
		'
		'cbOfficeTZ
		'
		Me.cbOfficeTZ.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.cbOfficeTZ.Cursor = System.Windows.Forms.Cursors.Default
		Me.cbOfficeTZ.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cbOfficeTZ.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cbOfficeTZ.ForeColor = System.Drawing.Color.Black
		Me.cbOfficeTZ.Location = New System.Drawing.Point(248, 158)
		Me.cbOfficeTZ.Name = "cbOfficeTZ"
		Me.cbOfficeTZ.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.cbOfficeTZ.Size = New System.Drawing.Size(57, 21)
		Me.cbOfficeTZ.TabIndex = 13
		'
		'LAB_DepassivNo
		'
		Me.LAB_DepassivNo.BackColor = System.Drawing.SystemColors.Window
		Me.LAB_DepassivNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.LAB_DepassivNo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.LAB_DepassivNo.ForeColor = System.Drawing.Color.Black
		Me.LAB_DepassivNo.Location = New System.Drawing.Point(6, 110)
		Me.LAB_DepassivNo.Name = "LAB_DepassivNo"
		Me.LAB_DepassivNo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LAB_DepassivNo.Size = New System.Drawing.Size(236, 17)
		Me.LAB_DepassivNo.TabIndex = 8
		Me.LAB_DepassivNo.Text = "Depassiv No"
		'
		'CMB_DepassivNo
		'
		Me.CMB_DepassivNo.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
		Me.CMB_DepassivNo.Cursor = System.Windows.Forms.Cursors.Default
		Me.CMB_DepassivNo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CMB_DepassivNo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMB_DepassivNo.ForeColor = System.Drawing.Color.Black
		Me.CMB_DepassivNo.Location = New System.Drawing.Point(248, 107)
		Me.CMB_DepassivNo.Name = "CMB_DepassivNo"
		Me.CMB_DepassivNo.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CMB_DepassivNo.Size = New System.Drawing.Size(57, 21)
		Me.CMB_DepassivNo.TabIndex = 9
		'
		'Panel1
		'
		Me.Panel1.Controls.Add(Me.LAB_Modus)
		Me.Panel1.Controls.Add(Me.chkBattSaveMode)
		Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel1.Location = New System.Drawing.Point(3, 17)
		Me.Panel1.Name = "Panel1"
		Me.Panel1.Size = New System.Drawing.Size(314, 40)
		Me.Panel1.TabIndex = 1
		'
		'Panel3
		'
		Me.Panel3.Controls.Add(Me.FRA_Transponders)
		Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
		Me.Panel3.Location = New System.Drawing.Point(31, 6)
		Me.Panel3.Name = "Panel3"
		Me.Panel3.Size = New System.Drawing.Size(570, 946)
		Me.Panel3.TabIndex = 3
		'
		'PAN_Verlauf
		'
		Me.PAN_Verlauf.Controls.Add(Me.Panel17)
		Me.PAN_Verlauf.Controls.Add(Me.Panel23)
		Me.PAN_Verlauf.Controls.Add(Me.Panel24)
		Me.PAN_Verlauf.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.PAN_Verlauf.Location = New System.Drawing.Point(0, 958)
		Me.PAN_Verlauf.Name = "PAN_Verlauf"
		Me.PAN_Verlauf.Size = New System.Drawing.Size(952, 51)
		Me.PAN_Verlauf.TabIndex = 45
		'
		'Panel17
		'
		Me.Panel17.Controls.Add(Me.Panel26)
		Me.Panel17.Controls.Add(Me.Panel25)
		Me.Panel17.Controls.Add(Me.btnBack)
		Me.Panel17.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel17.Location = New System.Drawing.Point(0, 7)
		Me.Panel17.Name = "Panel17"
		Me.Panel17.Size = New System.Drawing.Size(952, 33)
		Me.Panel17.TabIndex = 0
		'
		'Panel26
		'
		Me.Panel26.Controls.Add(Me.BUT_Save)
		Me.Panel26.Dock = System.Windows.Forms.DockStyle.Right
		Me.Panel26.Location = New System.Drawing.Point(721, 0)
		Me.Panel26.Name = "Panel26"
		Me.Panel26.Size = New System.Drawing.Size(200, 33)
		Me.Panel26.TabIndex = 26
		'
		'Panel25
		'
		Me.Panel25.Dock = System.Windows.Forms.DockStyle.Right
		Me.Panel25.Location = New System.Drawing.Point(921, 0)
		Me.Panel25.Name = "Panel25"
		Me.Panel25.Size = New System.Drawing.Size(31, 33)
		Me.Panel25.TabIndex = 25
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
		Me.btnBack.TabIndex = 1
		Me.btnBack.Text = "back"
		Me.btnBack.UseVisualStyleBackColor = False
		'
		'Panel23
		'
		Me.Panel23.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel23.Location = New System.Drawing.Point(0, 1)
		Me.Panel23.Name = "Panel23"
		Me.Panel23.Size = New System.Drawing.Size(952, 6)
		Me.Panel23.TabIndex = 23
		'
		'Panel24
		'
		Me.Panel24.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(51, Byte), Integer))
		Me.Panel24.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel24.Location = New System.Drawing.Point(0, 0)
		Me.Panel24.Name = "Panel24"
		Me.Panel24.Size = New System.Drawing.Size(952, 1)
		Me.Panel24.TabIndex = 24
		'
		'Panel27
		'
		Me.Panel27.Dock = System.Windows.Forms.DockStyle.Top
		Me.Panel27.Location = New System.Drawing.Point(0, 0)
		Me.Panel27.Name = "Panel27"
		Me.Panel27.Size = New System.Drawing.Size(952, 6)
		Me.Panel27.TabIndex = 27
		'
		'Panel28
		'
		Me.Panel28.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Panel28.Location = New System.Drawing.Point(0, 952)
		Me.Panel28.Name = "Panel28"
		Me.Panel28.Size = New System.Drawing.Size(952, 6)
		Me.Panel28.TabIndex = 28
		'
		'Panel29
		'
		Me.Panel29.Dock = System.Windows.Forms.DockStyle.Left
		Me.Panel29.Location = New System.Drawing.Point(0, 6)
		Me.Panel29.Name = "Panel29"
		Me.Panel29.Size = New System.Drawing.Size(31, 946)
		Me.Panel29.TabIndex = 29
		'
		'Panel30
		'
		Me.Panel30.Dock = System.Windows.Forms.DockStyle.Right
		Me.Panel30.Location = New System.Drawing.Point(921, 6)
		Me.Panel30.Name = "Panel30"
		Me.Panel30.Size = New System.Drawing.Size(31, 946)
		Me.Panel30.TabIndex = 30
		'
		'editDevicesF
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.BackColor = System.Drawing.Color.White
		Me.CancelButton = Me.btnBack
		Me.ClientSize = New System.Drawing.Size(952, 1009)
		Me.Controls.Add(Me.Panel3)
		Me.Controls.Add(Me.Panel2)
		Me.Controls.Add(Me.Panel30)
		Me.Controls.Add(Me.Panel29)
		Me.Controls.Add(Me.Panel28)
		Me.Controls.Add(Me.Panel27)
		Me.Controls.Add(Me.PAN_Verlauf)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.ForeColor = System.Drawing.SystemColors.WindowText
		Me.Location = New System.Drawing.Point(4, 23)
		Me.MinimizeBox = False
		Me.MinimumSize = New System.Drawing.Size(800, 600)
		Me.Name = "editDevicesF"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.ShowIcon = False
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Contoso ELSmobile"
		Me.FRA_Sps.ResumeLayout(False)
		Me.Panel20.ResumeLayout(False)
		Me.Panel20.PerformLayout()
		Me.Panel19.ResumeLayout(False)
		Me.Panel19.PerformLayout()
		Me.FRA_Transponders.ResumeLayout(False)
		Me.Panel12.ResumeLayout(False)
		Me.Panel14.ResumeLayout(False)
		Me.Panel13.ResumeLayout(False)
		Me.Panel15.ResumeLayout(False)
		Me.Panel8.ResumeLayout(False)
		Me.Panel11.ResumeLayout(False)
		Me.ContextMenuAccessList.ResumeLayout(False)
		Me.Panel9.ResumeLayout(False)
		Me.Panel4.ResumeLayout(False)
		Me.Panel7.ResumeLayout(False)
		Me.ContextMenuNoAccessList.ResumeLayout(False)
		Me.Panel5.ResumeLayout(False)
		Me.FRA_Device.ResumeLayout(False)
		Me.Panel22.ResumeLayout(False)
		Me.Panel22.PerformLayout()
		Me.Panel21.ResumeLayout(False)
		Me.Panel21.PerformLayout()
		Me.Panel2.ResumeLayout(False)
		Me.FRA_PROT.ResumeLayout(False)
		Me.Panel18.ResumeLayout(False)
		Me.Panel1.ResumeLayout(False)
		Me.Panel3.ResumeLayout(False)
		Me.PAN_Verlauf.ResumeLayout(False)
		Me.Panel17.ResumeLayout(False)
		Me.Panel26.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
#End Region 
End Class
