' Drives the service screen that reads status, battery, cycle counters and configuration from a
' door device, lists them in lstService and writes a text report. The two buttons first choose
' between an ELS Pro read over domcom (broadcast, login or authentication, then GO_FOR_ELS_PRO)
' and an infrared session that finds a device and dispatches on CURRENT_DEVICE_TYPE to
' GO_FOR_GUARDIAN or GO_FOR_PROTECTOR. Each reader fills the list through AddToList and, if every
' step succeeds, hands ring buffers, pointers and overflow flags to DisplayAndSave_ServiceData,
' which plots them into picBattery and saves list and raw values to a file. CURRENT_DEVICE_TYPE
' and CURRENT_DEVICE_NUMBER are shared by all readers for headings, the device database lookup and
' file names. The MousePointer property doubles as a busy flag: readers set the hourglass and
' FormClosing refuses to close until it is back to default.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class serviceF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Device type and serial shared by the readers; Read_ELSPro_ServiceData sets them from hex
	''' text, and they are read for list headings, the database lookup, the graph decision and
	''' report file names.
	''' </summary>
	Dim CURRENT_DEVICE_NUMBER As Integer
	Dim CURRENT_DEVICE_TYPE As Byte
	
	''' <summary>
	''' Backing value of MousePointer; any value other than vbDefault makes FormClosing cancel, so
	''' it also acts as the busy flag.
	''' </summary>
	Dim FrmMousePtr As Integer
	''' <summary>
	''' True from the first Shown event until btnBack_Click; only while it is set does closing the
	''' window run btnBack_Click's cleanup.
	''' </summary>
	Dim FormShown As Boolean
	''' <summary>
	''' Set once LoadForm has done its one-time setup and cleared again on Disposed, so a new
	''' instance repeats that setup.
	''' </summary>
	Dim FormLoaded As Boolean

	''' <summary>
	''' Mirrors the VB6 MousePointer: stores the value, applies the matching cursor to the form and
	''' its controls, then pauses.
	''' </summary>
	Private Property MousePointer() As Integer
		Get
			MousePointer = FrmMousePtr
		End Get
		Set(ByVal value As Integer)
			FrmMousePtr = value
			
			' Only the three VB6 pointer values map to cursors; any other value raises run-time
			' error 5 after FrmMousePtr has already been stored.
			Select Case FrmMousePtr
				Case VB6.MousePointerConstants.vbDefault
					Me.Cursor = System.Windows.Forms.Cursors.Default
				Case VB6.MousePointerConstants.vbHourglass
					Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
				Case VB6.MousePointerConstants.vbArrowHourglass
					Me.Cursor = System.Windows.Forms.Cursors.AppStarting
				Case Else
					Err.Raise(5)
			End Select
			' Each direct child control gets the same cursor so the hourglass also shows over the
			' list and buttons; errors from the loop are swallowed.
			Dim ctrl As System.Windows.Forms.Control
			Try
				For Each ctrl In Me.Controls
					ctrl.Cursor = Me.Cursor
				Next ctrl
			Catch
			End Try
			' Pause(20) runs on every set, so each cursor change adds that delay to the caller.
			Pause(20)
		End Set
	End Property
	
	''' <summary>
	''' Resets the view (list and graph image), stores the form settings and returns Cancel as the
	''' dialog result; FormClosing also calls it while FormShown is True.
	''' </summary>
	Private Sub btnBack_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
		lstService.Items.Clear()
		Me.picBattery.Image = Nothing
		SaveFormSettings(Me)
		FormShown = False
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	''' <summary>
	''' Authenticates an ELS Pro over domcom after the user confirms the MasterCardInfo prompt;
	''' Cancel goes straight to restoring the cursor. Unlike the service read it leaves
	''' CURRENT_DEVICE_TYPE and CURRENT_DEVICE_NUMBER unchanged.
	''' </summary>
	Private Sub Read_ELSPro_AuthentData()
		Dim Retry As Boolean
		Dim name As String = "ELS Pro"
		Dim sndFromPDA As String = StringS("0", 24)
		Dim DeviceDesc As String = ""
		Dim DeviceSNr As String
		Dim DeviceTyp As String
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		If MsgBox1(MasterCardInfo(), MsgBoxStyle.OkCancel, "") = MsgBoxResult.Ok Then
			' prüfe, ob die ELS Pro im Fenster steht.!
			If Not Handle_DeviceBroadcast4("47", "FFFFFFFF", sndFromPDA, True) Then GoTo PROG_END
			' The broadcast answer holds type and serial as one hex string: the first two
			' characters are the type (for example 47) and everything after them is the serial.
			DeviceTyp = Mid(domcom.xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
			DeviceSNr = Mid(domcom.xBroadcastData._02_DEVICE_TYP_SNR, 3)
			If Not domcom.ELSPro_Authenticate(DeviceTyp, DeviceSNr, name, Retry) Then GoTo PROG_END
		End If
' Both the failure jumps and the normal path end here, so the cursor, and with it the busy flag,
' is reset before leaving.
PROG_END: 
		
		MousePointer = VB6.MousePointerConstants.vbDefault
	End Sub
	
	
	''' <summary>
	''' Logs into the ELS Pro that answers the broadcast and runs GO_FOR_ELS_PRO on it; a failed
	''' login with Retry set shows domcom's timeout message before giving up.
	''' </summary>
	Private Sub Read_ELSPro_ServiceData()
		Dim DeviceTyp As String
		Dim DeviceSNr As String
		Dim name As String = "ELS Pro"
		Dim sndFromPDA As String = StringS("0", 24)
		Dim DeviceDesc As String = ""
		Dim Retry As Boolean
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		' Broadcast for type 47 to FFFFFFFF with 24 zero characters as payload; if no device
		' answers, the read ends here.
		If Not Handle_DeviceBroadcast4("47", "FFFFFFFF", sndFromPDA, True) Then GoTo PROG_END
		DeviceTyp = Mid(domcom.xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
		DeviceSNr = Mid(domcom.xBroadcastData._02_DEVICE_TYP_SNR, 3)
		
		If Not domcom.ELSPro_Login(DeviceTyp, DeviceSNr, name, Retry) Then
			If Retry Then domcom.TimeoutMessage(DeviceTyp, DeviceSNr, name)
			GoTo PROG_END
		End If
		
		' Store the logged-in device as the current one so the database update and report file
		' name refer to it; DisplayAndSave_ServiceData treats it as ELS Pro because this byte
		' prints as 47.
		CURRENT_DEVICE_TYPE = valHexStrB(DeviceTyp)
		CURRENT_DEVICE_NUMBER = valHexStrI(DeviceSNr)
		
		GO_FOR_ELS_PRO(DeviceTyp, DeviceSNr, name)
		
PROG_END: 
		MousePointer = VB6.MousePointerConstants.vbDefault
	End Sub
	
	''' <summary>
	''' Starts a service report. Demo mode refuses; an ELS Pro found by ELSPro_Exists without Retry
	''' is read directly unless Shift is held, and in every other case the user chooses between the
	''' ELS Pro and the infrared path.
	''' </summary>
	Private Sub btnServiceReport_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnServiceReport.Click
		Dim ScanELSPro As Boolean
		Dim msgVal As String
		Dim DeviceExists As Boolean
		Dim Retry As Boolean
		
		If DEMO_MODE Then
			If LG_GR Then
				msgVal = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
			Else
				msgVal = "ELSmobile in DEMO-Mode without valid license number.!"
			End If
			MsgBox1(msgVal, MsgBoxStyle.Exclamation)
			Exit Sub
		End If
		
		DeviceExists = ELSPro_Exists(Retry)
		ScanELSPro = True
		' ScanELSPro stays True (ask the user) when no ELS Pro exists, when Retry came back set,
		' or when Shift is held; only an existing device with no retry and no Shift skips the
		' question.
		If DeviceExists Then
			If Retry Then
			Else
				If ShiftPressed() Then
				Else
					ScanELSPro = False
				End If
			End If
		End If
		If ScanELSPro Then
			msgVal = t(128) & vbCrLf
			msgVal = msgVal & t(127)
			' OkCancel (1) Or AbortRetryIgnore (2) is 3, the YesNoCancel value, so the box shows
			' Yes, No and Cancel: Yes reads the ELS Pro, Cancel quits, and No falls through the
			' empty cases to the infrared path below.
			Select Case MsgBox1(msgVal, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore)
				Case MsgBoxResult.Cancel
					Exit Sub
				Case MsgBoxResult.Yes
					Read_ELSPro_ServiceData()
					Exit Sub
				Case MsgBoxResult.Abort, MsgBoxResult.Retry, MsgBoxResult.Ignore
				Case Else
			End Select
		Else
			Read_ELSPro_ServiceData()
			Exit Sub
		End If
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		PDA_log("DEV: user wants to create service report [0035]")
		
		' Infrared path: the port must be prepared before seek_Device can search; on failure the
		' port is closed and the cursor reset here because the method leaves early.
		If Not prepare_Communication2(ActisysComPort, False, 5) Then
			MsgBox1(t(615), MsgBoxStyle.Exclamation)
			domComDll_closeIr()
			MousePointer = VB6.MousePointerConstants.vbDefault
			Exit Sub
		End If
		
		' If no device answers, message 77 is shown; these early exits close the infrared port
		' themselves and never reach cleanup_Communication at the end.
		If Not seek_Device(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True) Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			domComDll_closeIr()
			MousePointer = VB6.MousePointerConstants.vbDefault
			Exit Sub
		End If
		
		' Dispatch on the type byte: 21 and 22 hex go to the Guardian reader; 40, 41, 47, 49, 4B,
		' 4D and 4F to the Protector reader; 15, 32, 34 and 36 only get a notice. Type 47 reached
		' over infrared is therefore read by the Protector code.
		Select Case CURRENT_DEVICE_TYPE
			Case &H15
				If LG_GR Then
					msgVal = "Keine Service-Funktionen für dieses DOM Gerät vorhanden."
				Else
					msgVal = "No service functions for this DOM device available."
				End If
				MsgBox1(msgVal, MsgBoxStyle.Exclamation)
			Case &H21, &H22
				GO_FOR_GUARDIAN()
			Case &H32, &H34, &H36
				If LG_GR Then
					msgVal = "Keine Service-Funktionen für dieses DOM Gerät vorhanden."
				Else
					msgVal = "No service functions for this DOM device available."
				End If
				MsgBox1(msgVal, MsgBoxStyle.Exclamation)
			Case &H40, &H41, &H47, &H49, &H4B, &H4D, &H4F
				GO_FOR_PROTECTOR()
			Case Else
				If LG_GR Then
					MsgBox1("<Unbekannter Gerätetyp: " & AddChr34(hex0(CURRENT_DEVICE_TYPE, 2)) & ">", MsgBoxStyle.Exclamation)
				Else
					MsgBox1("<Unknown device type: " & AddChr34(hex0(CURRENT_DEVICE_TYPE, 2)) & ">", MsgBoxStyle.Exclamation)
				End If
		End Select
		' The readers reset the cursor themselves as well; this line also covers the notice
		' branches, which do not.
		MousePointer = VB6.MousePointerConstants.vbDefault
		cleanup_Communication()
		
	End Sub
	
	''' <summary>
	''' Authenticates a device. Gating matches btnServiceReport_Click (demo check, ELSPro_Exists,
	''' Shift, Yes/No/Cancel prompt) with prompt text 129; Yes or a direct hit runs
	''' Read_ELSPro_AuthentData, while No continues with the infrared authorisation below.
	''' </summary>
	Private Sub btnServiceAuth_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnServiceAuth.Click
		Dim ScanELSPro As Boolean
		Dim Retry As Boolean
		Dim msgVal As String
		Dim DeviceExists As Boolean
		
		If DEMO_MODE Then
			If LG_GR Then
				msgVal = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
			Else
				msgVal = "ELSmobile in DEMO-Mode without valid license number.!"
			End If
			MsgBox1(msgVal, MsgBoxStyle.Exclamation)
			Exit Sub
		End If
		
		DeviceExists = ELSPro_Exists(Retry)
		ScanELSPro = True
		If DeviceExists Then
			If Retry Then
			Else
				If ShiftPressed() Then
				Else
					ScanELSPro = False
				End If
			End If
		End If
		If ScanELSPro Then
			msgVal = t(129) & vbCrLf
			msgVal = msgVal & t(127)
			Select Case MsgBox1(msgVal, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.AbortRetryIgnore)
				Case MsgBoxResult.Cancel
					Exit Sub
				Case MsgBoxResult.Yes
					Read_ELSPro_AuthentData()
					Exit Sub
				Case MsgBoxResult.Abort, MsgBoxResult.Retry, MsgBoxResult.Ignore
				Case Else
			End Select
		Else
			Read_ELSPro_AuthentData()
			Exit Sub
		End If
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		' Pause the PC client, then close the infrared port and open it again on ActisysComPort
		' before checking that it is open.
		PDA_suspendPCclient()
		
		domComDll_closeIr()
		domComDll_openIr(ActisysComPort)
		' A result of 0 means the port is not open; the read is logged as aborted and message 71
		' shown. statusF has not been powered on yet, so this path needs no PowerOff.
		If domComDll_isIrPortOpen() = 0 Then
			PDA_log("AUTH: [!]Infrared port not open! [0095]")
			PDA_log("AUTH: [!]READ-IN aborted! [0096]")
			MsgBox1(t(71), MsgBoxStyle.Critical)
			GoTo ende
		End If
		
		statusF.PowerOn()
		
		statusF.AddMsg(t(104))
		statusF.AddMsg(t(73))
		Pause(50)
		
		' The connect is tried twice; only when both attempts return 0 is the status display
		' powered off, message 506 shown and the method left.
		If PROTECTOR_Connect() = 0 Then
			If PROTECTOR_Connect() = 0 Then
				
				statusF.PowerOff()
				
				MsgBox1(t(506), MsgBoxStyle.Exclamation)
				GoTo ende
				
			End If
		End If
		
		statusF.AddMsg("")
		statusF.AddMsg("Authentication ...")
		Pause(50)
		' A positive result from PROTECTOR_PDAauthorize shows message 507; otherwise control falls
		' through to message 506. Every branch after PowerOn calls PowerOff before its message
		' box.
		If PROTECTOR_PDAauthorize() > 0 Then
			
			statusF.PowerOff()
			
			MsgBox1(t(507))
			GoTo ende
		End If
		
		statusF.PowerOff()
		
		MsgBox1(t(506), MsgBoxStyle.Exclamation)
' All paths past the prompt reach this label, so the infrared port is closed and the cursor reset
' whether authorisation worked or not.
ende: 
		
		domComDll_closeIr()
		
		MousePointer = VB6.MousePointerConstants.vbDefault
	End Sub
	
	Private Sub serviceF_Shown(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		' Only the first Shown event matters; later ones leave the flag as it is.
		If FormShown Then Exit Sub
		FormShown = True
	End Sub
	
	''' <summary>
	''' Form settings are applied on every call, but captions, label positions, tooltips and the
	''' blank graph are set up only once per instance, guarded by FormLoaded.
	''' </summary>
	Public Sub LoadForm()
		LoadFormSettings(Me)
		
		If FormLoaded Then Exit Sub
		FormLoaded = True
		
		If LG_GR Then
			Me.Text = "ELSmobile (Service-Bericht)"
			lblTitle.Text = "DOM Service-Bericht"
		Else
			Me.Text = "ELSmobile (Service report)"
			lblTitle.Text = "DOM Service Report"
		End If
		
		btnBack.Text = t(18)
		
		' The three voltage labels sit beside the graph at the same calcY levels (175, 181 and
		' 200) where DisplayAndSave_ServiceData draws its blue reference lines; calcY(200) is 24,
		' so lblV32 sits 24 pixels below the picture's top.
		lblV28.Top = picBattery.Top + calcY(175)
		lblV29.Top = picBattery.Top + calcY(181)
		lblV32.Top = picBattery.Top + calcY(200)
		
		' A light-yellow bitmap the size of picBattery is copied into the picture box so the graph
		' area starts empty; the Graphics object is disposed after the copy.
		Dim pic As System.Drawing.Bitmap = New System.Drawing.Bitmap(picBattery.Width, picBattery.Height)
		Dim g As System.Drawing.Graphics = Graphics.FromImage(pic)
		
		g.Clear(System.Drawing.Color.LightYellow)
		
		picBattery.Image = New Bitmap(pic)
		pic = Nothing
		g.Dispose()
		g = Nothing
		
		' The German captions are longer, so the other two checkboxes are moved to the right of
		' the previous one with a 10-pixel gap.
		If LG_GR Then
			chkResetBattery.Text = "Batteriedaten zurücksetzen"
			chkResetEE.Left = chkResetBattery.Left + chkResetBattery.Width + 10
			chkDumpData.Left = chkResetEE.Left + chkResetEE.Width + 10
			ToolTip1.SetToolTip(btnServiceAuth, " Gerät authentisieren... ")
			ToolTip1.SetToolTip(chkResetBattery, " Bitte nur dann zurücksetzen, wenn zuvor die Batterie gewechselt wurde.! ")
			ToolTip1.SetToolTip(chkResetEE, " Protector EE zurücksetzen... ")
		Else
			btnServiceReport.Text = "Service report"
		End If
		chkResetBattery.Visible = True
		chkResetBattery.Enabled = True
		
		' Graph and labels stay hidden until DisplayAndSave_ServiceData shows them for a device
		' other than type 47 in full service mode.
		lblV28.Visible = False
		lblV29.Visible = False
		lblV32.Visible = False
		Me.picBattery.Visible = False
	End Sub
	
	Private Sub serviceF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		LoadForm()
	End Sub
	Private Sub serviceF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		' A non-default cursor means a reader is still working, so closing is refused until it
		' finishes.
		If Not MousePointer = VB6.MousePointerConstants.vbDefault Then
			e.Cancel = True
			Exit Sub
		End If
		'# besser mit [return] weil sonst kann Form nur geschlossen werden, wenn btnBack = Enabled ist !!
		If FormShown Then btnBack_Click(btnBack, New System.EventArgs())
	End Sub
	Private Sub serviceF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
		' Clearing FormLoaded lets LoadForm repeat its one-time setup after the form is recreated.
		FormLoaded = False
	End Sub
	
	''' <summary>
	''' Reads an ELS Pro over domcom command by command (version, battery, service data, an EEPROM
	''' block, event mode, parameters, database mode and, in full service mode, IDs) and lists each
	''' result. Any failed command shows text 45 and jumps to NEXT_STEP, which skips the report;
	''' only a complete run reaches DisplayAndSave_ServiceData, with empty ring buffers and -1 as
	''' the service-event pointer.
	''' </summary>
	Private Sub GO_FOR_ELS_PRO(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String)
		Dim x As Integer
		Dim nextlsptr As Integer
		Dim nextlsspg As Integer
		Dim meas1 As Integer
		Dim meas2 As Integer
		Dim overflowlogBit As Boolean
		Dim overflowlsBit As Boolean
		Dim overflowsvBit As Boolean
		Dim evtxmode As Byte
		Dim batteryS As String
		Dim sendMode As Integer
		Dim cmd As String
		Dim couplingTime As Byte
		Dim tzone0 As Byte
		Dim specialFunction As Byte
		Dim highlevtz As Byte
		Dim lowlevtz As Byte
		Dim elspower As Byte
		Dim officetz As Byte
		Dim trspmode As Byte
		Dim dbIndex As Integer
		Dim epromLen As Byte
		Dim epromAddr As Integer
		Dim dateS As String
		Dim firmwareHEXstr As String
		Dim lastserviceS As String
		Dim serviceDataS As String
		Dim serviceAnswer As String
		Dim fieldS As String
		Dim infrabuffer As String
		Dim infrabuffer1 As String
		Dim answer As String
		Dim fwDigits As Integer
		Dim devfirmH As Byte
		Dim battwarning As Integer
		Dim battcap As Integer
		Dim cycles As Integer
		Dim battloadV As Double
		Dim dateValue As Double
		Dim svPtr As Integer
		Dim lvDevice() As Byte
		Dim m1S As String
		Dim m2S As String
		Dim swID1 As String
		Dim swID2 As String
		Dim swID3 As String
		Dim swID4 As String
		Dim lvUser(100) As Byte
		Dim ptrV(500) As Byte
		Dim a_swID0(3) As String
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		' -1 tells DisplayAndSave_ServiceData that there is no service-event pointer.
		svPtr = -1
		Dim valuesSVE As String = Nothing
		
		lstService.Items.Clear()
		Pause(50)
		If LG_GR Then
			Select Case DeviceTyp
				Case "47"
					AddToList("Typ: ELS Pro")
				Case Else
					AddToList("<Unbekannter Gerätetyp: " & AddChr34(DeviceTyp) & ">")
			End Select
			AddToList("Gerät: " & DeviceTyp & "." & DeviceSNr)
		Else
			Select Case DeviceTyp
				Case "47"
					AddToList("Type: ELS Pro")
				Case Else
					AddToList("<Unknown device type: " & AddChr34(DeviceTyp) & ">")
			End Select
			AddToList("Device: " & DeviceTyp & "." & DeviceSNr)
		End If
		answer = ""
		cmd = DC_CMD_GETVERSION
		' Each command that is not an EEPROM read first sets the EEPROM range to length 0 and
		' address -1; only GetEprom sets a real range.
		domcom.dalvobex.Set_EpromAddr(0, -1)
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, answer) Then
			DisplayDebug("Command: Q (GetVersion) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		' Firmware digits are the 2nd and 4th characters of the version answer. Example: digits 3
		' and 5 give 35, Hex of the text &H35 returns 35, and that string is parsed as hex and
		' masked to one byte, so devfirmH holds the two digits as nibbles.
		fwDigits = valI(Mid(answer, 2, 1) & Mid(answer, 4, 1))
		firmwareHEXstr = Hex("&H" & fwDigits)
		devfirmH = CByte(valHexStrI(firmwareHEXstr) And &HFF)
		AddToList(USINGX.using1S("Firmware-Version: #", answer))
		
		' An index below 200 counts as a device found in the database; the first byte of its
		' record holds the firmware and is written back only when it differs.
		dbIndex = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
		If dbIndex < 200 Then
			ReDim lvDevice(9)
			ELS_DBgetELSdevice2(dbIndex, lvDevice(0))
			If lvDevice(0) <> devfirmH Then
				lvDevice(0) = devfirmH
				ELS_DBsetELSdevice2(dbIndex, lvDevice(0))
			End If
		End If
		
		cmd = DC_CMD_PRO_GETBATTERYDATA
		domcom.dalvobex.Set_EpromAddr(0, -1)
		sendMode = 1
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, sendMode, answer) Then
			DisplayDebug("Command: S8 (GetBatteryData) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		' A 10-character answer is five hex bytes: warning level, capacity, load voltage, m1, m2.
		' Load voltage is byte*4*0.004, so AF (175) gives 2.8 V; m1 and m2 are signed, so 200
		' becomes 200 - 256 = -56.
		Select Case Len(answer)
			Case 10
				battwarning = valHexStrI(Mid(answer, 1, 2))
				battcap = valHexStrI(Mid(answer, 3, 2))
				battloadV = valHexStrI(Mid(answer, 5, 2)) * 4 * 0.004
				meas1 = valHexStrI(Mid(answer, 7, 2))
				If meas1 > 127 Then meas1 = 0 - (256 - meas1)
				meas2 = valHexStrI(Mid(answer, 9, 2))
				If meas2 > 127 Then meas2 = 0 - (256 - meas2)
				Dim parts(9) As String
				parts(0) = "WS="
				parts(1) = CStr(battwarning)
				parts(2) = " | Kap.="
				parts(3) = CStr(battcap)
				parts(4) = "% | UL="
				parts(5) = CStr(battloadV)
				parts(6) = " | m1="
				parts(7) = CStr(meas1)
				parts(8) = " | m2="
				parts(9) = CStr(meas2)
				batteryS = String.Concat(parts)
				batteryS = batteryS & " (" & answer & ")"
			' Any other answer length keeps the raw answer for the debug line and lists defaults:
			' warning 0, capacity 100 % and 2.8 V.
			Case Else
				battwarning = 0
				battcap = 100
				batteryS = answer
				battloadV = 2.8
		End Select
		DisplayDebug(batteryS, True)
		If LG_GR Then
			AddToList("Batterie-Kapazität: " & CStr(battcap) & "%")
			AddToList("Batterielastspannung : " & CStr(battloadV) & "V")
			AddToList("Batteriewarnstufe: " & CStr(battwarning))
		Else
			AddToList("Battery-capacity: " & CStr(battcap) & "%")
			AddToList("Battery load voltage: " & CStr(battloadV) & "V")
			AddToList("Battery warning level: " & CStr(battwarning))
		End If
		If ELS4PDA_SERVICE Then
			m1S = CStr(meas1)
			m2S = CStr(meas2)
			AddToList("Batterie-Stg. m1/m2: " & m1S & "/" & m2S, True)
		End If
		
		cmd = DC_CMD_PRO_GETSERVICEDATA
		serviceAnswer = ""
		domcom.dalvobex.Set_EpromAddr(0, -1)
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, serviceAnswer) Then
			DisplayDebug("Command: 88 (GetServiceData) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		
		' Service answer layout: characters 1-80 are 40 bytes of counters as hex, characters 81-88
		' the 4-byte initialisation time.
		lastserviceS = Mid(serviceAnswer, 81, 8)
		serviceDataS = Mid(serviceAnswer, 1, 80)
		
		cmd = DC_CMD_GETEPROM
		infrabuffer1 = ""
		' Reads 24 bytes from EEPROM address 100728; the battery fields below are taken from its
		' hex text.
		epromLen = 24
		epromAddr = 100728
		domcom.dalvobex.Set_EpromAddr(epromLen, epromAddr)
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, infrabuffer1) Then
			DisplayDebug("Command: C (GetEprom) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		' A byte offset maps to character offset*2+1 in a hex string: byte 16 starts at character
		' 33, and 8 characters cover 4 bytes, read low byte first and passed to
		' Get_DateTimeS_1970.
		x = 16
		x = x * 2
		x = x + 1
		fieldS = Mid(infrabuffer1, x, 8)
		dateValue = valH8DLoHi_UInt(fieldS)
		dateS = dalvobexe.Get_DateTimeS_1970(dateValue)
		If LG_GR Then
			AddToList("Batterietausch: " & dateS)
		Else
			AddToList("Battery replaced: " & dateS)
		End If
		If ELS4PDA_SERVICE Then
			' The counters follow the same offset rule: 8 characters are a 4-byte counter via
			' valH8LoHi and 4 characters a 2-byte counter via valH4LoHi; byte 10, for example,
			' starts at character 21.
			x = 12
			x = x * 2
			x = x + 1
			fieldS = Mid(serviceDataS, x, 8)
			cycles = valH8LoHi(fieldS)
			AddToList("Zyklen berechtigt (alle): " & CStr(cycles))
			
			x = 12
			x = x * 2
			x = x + 1
			fieldS = Mid(infrabuffer1, x, 8)
			cycles = valH8LoHi(fieldS)
			AddToList("Zyklen Batterie: " & CStr(cycles))
			
			x = 10
			x = x * 2
			x = x + 1
			fieldS = Mid(infrabuffer1, x, 4)
			cycles = valH4LoHi(fieldS)
			AddToList("Zyklen in dieser Warnstufe: " & CStr(cycles))
			
			x = 2
			x = x * 2
			x = x + 1
			fieldS = Mid(infrabuffer1, x, 4)
			cycles = valH4LoHi(fieldS)
			AddToList("Zyklen Batterie-Management: " & CStr(cycles))
			
			x = 20
			x = x * 2
			x = x + 1
			fieldS = Mid(infrabuffer1, x, 4)
			cycles = valH4LoHi(fieldS)
			AddToList("Zyklen Batterie-Management (online): " & CStr(cycles))
			
			x = 6
			x = x * 2
			x = x + 1
			fieldS = Mid(serviceDataS, x, 4)
			cycles = valH4LoHi(fieldS)
			AddToList("Zyklen MasterCard-FollowUp: " & CStr(cycles))
			
			x = 8
			x = x * 2
			x = x + 1
			fieldS = Mid(serviceDataS, x, 4)
			cycles = valH4LoHi(fieldS)
			AddToList("Zyklen Watchdog-Restart: " & CStr(cycles))
		End If
		
		' An all-zero initialisation time is listed as text 191 instead of being converted to a
		' date.
		If lastserviceS = StringS("0", 8) Then
			If LG_GR Then
				AddToList("Initialisierung: " & t(191))
			Else
				AddToList("Initialising: " & t(191))
			End If
		Else
			dateValue = valH8DLoHi_UInt(lastserviceS)
			dateS = dalvobexe.Get_DateTimeS_1970(dateValue)
			If LG_GR Then
				AddToList("Initialisierung: " & dateS)
			Else
				AddToList("Initialising: " & dateS)
			End If
		End If
		
		cmd = DC_CMD_PRO_ACM3_EVTXMODE
		domcom.dalvobex.Set_EpromAddr(0, -1)
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, answer) Then
			DisplayDebug("Command: 4 (GetEvtXMode) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		' Event transmission mode: 0 lists text 191, 1 and 2 fill the number into format text 614,
		' and any other value is shown as two hex digits.
		evtxmode = valHexStrB(answer)
		infrabuffer = t(613) & ": "
		Select Case evtxmode
			Case 0
				infrabuffer = infrabuffer & t(191)
			Case 1
				infrabuffer = infrabuffer & USINGX.using1I(t(614), 1)
			Case 2
				infrabuffer = infrabuffer & USINGX.using1I(t(614), 2)
			Case Else
				If LG_GR Then
					infrabuffer = infrabuffer & "Unbekannter Wert: 0x" & hex0(evtxmode, 2)
				Else
					infrabuffer = infrabuffer & "Unknown value: 0x" & hex0(evtxmode, 2)
				End If
		End Select
		AddToList((infrabuffer))
		
		cmd = DC_CMD_PRO_GETDEVICEPARA
		domcom.dalvobex.Set_EpromAddr(0, -1)
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, answer) Then
			DisplayDebug("Command: R8 (GetDevicePara) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		' Device parameters arrive as seven hex bytes in a fixed order: coupling time, free-door
		' timezone, special function, timezones A and B, low-power value, office timezone.
		couplingTime = valHexStrB(Mid(answer, 1, 2))
		tzone0 = valHexStrB(Mid(answer, 3, 2))
		specialFunction = valHexStrB(Mid(answer, 5, 2))
		highlevtz = valHexStrB(Mid(answer, 7, 2))
		lowlevtz = valHexStrB(Mid(answer, 9, 2))
		elspower = valHexStrB(Mid(answer, 11, 2))
		officetz = valHexStrB(Mid(answer, 13, 2))
		If LG_GR Then
			If ELS4PDA_SERVICE Then
				' Low-power values 0 and 2 have texts 191 and 190; any other value is printed in
				' hex.
				Select Case elspower
					Case 0
						AddToList("Low-Power-Modus: " & t(191))
					Case 2
						AddToList("Low-Power-Modus: " & t(190))
					Case Else
						AddToList("Low-Power-Modus: 0x" & Hex(elspower))
				End Select
			End If
			AddToList("Einkuppelzeit: " & CStr(couplingTime) & "s")
			AddToList("Freischaltezeitzone: " & CStr(tzone0))
			' The office timezone is listed only for special functions 3 and 4.
			Select Case specialFunction
				Case 0
					AddToList("Sonderfunktion: Keine")
				Case 1
					AddToList("Sonderfunktion: 4-Augen-Prinzip")
				Case 3
					AddToList("Sonderfunktion: Office-Funktion 1")
					AddToList("Zeitzone Office-Funktion: " & CStr(officetz))
				Case 4
					AddToList("Sonderfunktion: Office-Funktion 2")
					AddToList("Zeitzone Office-Funktion: " & CStr(officetz))
				Case Else
					AddToList(String.Format("Sonderfunktion: {0} unbekannt ??", CStr(specialFunction)))
			End Select
			AddToList("Übergeordnete Zeitzone <A>: " & CStr(highlevtz))
			AddToList("Übergeordnete Zeitzone <B>: " & CStr(lowlevtz))
		Else
			If ELS4PDA_SERVICE Then
				Select Case elspower
					Case 0
						AddToList("Low-Power-Mode: " & t(191))
					Case 2
						AddToList("Low-Power-Mode: " & t(190))
					Case Else
						AddToList("Low-Power-Mode: 0x" & hex0(elspower, 2))
				End Select
			End If
			AddToList("Coupling time: " & CStr(couplingTime) & "s")
			AddToList("Free door timezone: " & CStr(tzone0))
			Select Case specialFunction
				Case 0
					AddToList("Special function: " & t(191))
				Case 1
					AddToList("Special function: 4-Eyes-Principle")
				Case 3
					AddToList("Special function: Office-Function 1")
					AddToList("Timezone Office-Function: " & CStr(officetz))
				Case 4
					AddToList("Special function: Office-Function 2")
					AddToList("Timezone Office-Function: " & CStr(officetz))
				Case Else
					AddToList(String.Format("Special function: {0} unknown ??", CStr(specialFunction)))
			End Select
			AddToList("Superordinate timezone <A>: " & CStr(highlevtz))
			AddToList("Superordinate timezone <B>: " & CStr(lowlevtz))
		End If
		
		cmd = DC_CMD_PRO_GETTRSPMODE
		domcom.dalvobex.Set_EpromAddr(0, -1)
		If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, answer) Then
			DisplayDebug("Command: T8 (GetTrspMode) failed.!", True)
			AddToList(t(45))
			GoTo NEXT_STEP
		End If
		' Database modes 0, 1 and 2 have names; any other value is printed as unknown.
		trspmode = valHexStrB(answer)
		If LG_GR Then
			Select Case trspmode
				Case 0
					AddToList("Datenbank-Modus: Konventionell")
				Case 1
					AddToList("Datenbank-Modus: Indiziert")
				Case 2
					AddToList("Datenbank-Modus: Intelligent")
				Case Else
					AddToList(String.Format("Datenbank-Modus: {0} unbekannt ??", CStr(trspmode)))
			End Select
		Else
			Select Case trspmode
				Case 0
					AddToList("Database-Mode: Standard")
				Case 1
					AddToList("Database-Mode: Indexed")
				Case 2
					AddToList("Database-Mode: Intelligent")
				Case Else
					AddToList(String.Format("Unknown Database-Mode: {0} ??", CStr(trspmode)))
			End Select
		End If
		If ELS4PDA_SERVICE Then
			infrabuffer = ""
			cmd = DC_CMD_PRO_GETIDDATA
			domcom.dalvobex.Set_EpromAddr(0, -1)
			If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, infrabuffer) Then
				DisplayDebug("Command: V8 (GetIdData) failed.!", True)
				AddToList(t(45))
				GoTo NEXT_STEP
			End If
			' The ID answer is split by character count: object ID 6, single ID 6, area ID 4 and
			' password 8 hex characters.
			swID1 = Mid(infrabuffer, 1, 6)
			swID2 = Mid(infrabuffer, 7, 6)
			swID3 = Mid(infrabuffer, 13, 4)
			swID4 = Mid(infrabuffer, 17, 8)
			AddToList("Objekt-ID: " & swID1, True)
			AddToList("Einzel-ID: " & swID2, True)
			AddToList("Bereichs-ID: " & swID3, True)
			AddToList("Objekt-PWD: " & swID4, True)
		End If
		
		' With the reset box ticked, command S8° is sent with send mode 0 (GetBatteryData used
		' mode 1); the box is then unticked so the next report does not reset again.
		If chkResetBattery.Checked Then
			cmd = "S8°"
			domcom.dalvobex.Set_EpromAddr(0, -1)
			sendMode = 0
			If Not domcom.Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, sendMode, answer) Then
				DisplayDebug("Command: S8 (ResetBatteryData) failed.!", True)
				AddToList(t(45))
				GoTo NEXT_STEP
			End If
			If LG_GR Then
				infrabuffer = "Batteriedaten wurden zurückgesetzt."
			Else
				infrabuffer = "Battery reset successfully done."
			End If
			AddToList(infrabuffer)
			If LG_GR Then
				infrabuffer = "Neustart wird durchgeführt... (Bitte abwarten)"
			Else
				infrabuffer = "Softreset will be done... (Please wait)"
			End If
			AddToList(infrabuffer)
			chkResetBattery.Checked = False
		End If
		
		' Reached only when every command succeeded; with type 47 DisplayAndSave_ServiceData
		' writes just the header and list lines, so the zeroed arrays are not printed.
		DisplayAndSave_ServiceData(nextlsptr, lvUser, overflowlogBit, nextlsspg, ptrV, overflowlsBit, svPtr, valuesSVE, overflowsvBit, a_swID0)
' Failures jump here, skipping the report, but the cursor is still reset.
NEXT_STEP: 
		
		MousePointer = VB6.MousePointerConstants.vbDefault
	End Sub
	
	''' <summary>
	''' Reads a Guardian over the infrared link prepared by btnServiceReport_Click, through
	''' PROTECTOR_ calls and raw EEPROM reads. The first failure shows message 77 and jumps to
	''' Get_out, skipping the report; a complete run passes the load-voltage and indication rings
	''' with their pointers and overflow flags to DisplayAndSave_ServiceData.
	''' </summary>
	Private Sub GO_FOR_GUARDIAN()
		Dim evtxmode As Byte
		Dim battcap As Byte
		Dim tzh As Byte
		Dim fwDay As Byte
		Dim tz0 As Byte
		Dim elspower As Byte
		Dim ptrInd As Integer
		Dim ptrSpg As Integer
		Dim meas1 As Byte
		Dim meas2 As Byte
		Dim fwMonth As Byte
		Dim trspmode As Byte
		Dim officetz As Byte
		Dim overflowInd As Boolean
		Dim overflowSpg As Boolean
		Dim OvEvB As Boolean
		Dim upper_a As Byte
		Dim upper_b As Byte
		Dim specialFunction As Byte
		Dim devfirmH As Byte
		Dim battload As Byte
		Dim battwarning As Byte
		Dim fwYear As Byte
		Dim ol As Integer
		Dim swID1 As Integer
		Dim swID2 As Integer
		Dim swID3 As Integer
		Dim swID4 As Integer
		Dim a As Integer
		Dim j As Integer
		Dim result As Byte
		Dim h As String
		Dim dbIndex As Integer
		Dim i As Integer
		Dim infrabuffer As String
		Dim ptr1 As Integer
		Dim swOvTimeEvtBuffer As Integer
		Dim infrabuffer2() As Byte
		Dim lvDevice() As Byte
		Dim fs As System.IO.FileStream
		Dim answer As String
		Dim m1S As String
		Dim m2S As String
		Dim valuesInd(100) As Byte
		Dim valuesSpg(500) As Byte
		Dim cards(3) As String
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		swOvTimeEvtBuffer = -1
		Dim valuesOvTimeEvt As String = Nothing
		
		lstService.Items.Clear()
		Pause(50)
		
		If LG_GR Then
			Select Case CURRENT_DEVICE_TYPE
				Case &H21
					AddToList("Typ: DOM Guardian (Standard)")
				Case &H22
					AddToList("Typ: DOM Guardian online (Funk)")
				Case Else
					AddToList("<Unbekannter Gerätetyp: " & AddChr34(hex0(CURRENT_DEVICE_TYPE, 2)) & ">")
			End Select
			AddToList("Gerät: " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8))
		Else
			Select Case CURRENT_DEVICE_TYPE
				Case &H21
					AddToList("Type: DOM Guardian (Standard)")
				Case &H22
					AddToList("Type: DOM Guardian online (RF)")
				Case Else
					AddToList("<Unknown device type: " & AddChr34(hex0(CURRENT_DEVICE_TYPE, 2)) & ">")
			End Select
			AddToList("Device: " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8))
		End If
		
		' Firmware is listed as V plus the two hex digits of devfirmH split by a dot (&H35 gives
		' V3.5), then day, month and 20 plus the year, each printed as two hex digits.
		If PROTECTOR_getDeviceFirmware(fwDay, fwMonth, fwYear, devfirmH) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation, "[!]")
			GoTo Get_out
		End If
		AddToList("Firmware-Version: V" & Mid(Hex(devfirmH), 1, 1) & "." & Microsoft.VisualBasic.Right(Hex(devfirmH), 1) & " - " & _
		hex0(fwDay, 2) & "." & _
		hex0(fwMonth, 2) & ".20" & _
		hex0(fwYear, 2))
		
		' Same database rule as in GO_FOR_ELS_PRO: an index below 200 means found, and the stored
		' firmware byte is updated only if it differs.
		dbIndex = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
		If dbIndex < 200 Then
			ReDim lvDevice(9)
			ELS_DBgetELSdevice2(dbIndex, lvDevice(0))
			If lvDevice(0) <> devfirmH Then
				lvDevice(0) = devfirmH
				ELS_DBsetELSdevice2(dbIndex, lvDevice(0))
			End If
		End If
		
		' Optional full dump: 65536 bytes in 128-byte reads (512 calls), with a fixed at 0 and ol
		' as the advancing offset. The progress bar moves every 1024 bytes, when the low ten bits
		' of ol are zero; the array has 65537 elements but only 65536 are written.
		If Me.chkDumpData.Checked Then
			ReDim infrabuffer2(65536)
			AddToList("EEPROM wird ausgelesen...")
			lstService.Refresh()
			pbService.Minimum = 0
			pbService.Maximum = 65536
			pbService.Value = 0
			pbService.Visible = True
			a = 0
			Do While ol < 65536
				If PROTECTOR_ReadEEPROMOffsetB(a, 0, 128, infrabuffer2, ol) = 0 Then
					MsgBox1(t(77), MsgBoxStyle.Exclamation, "[!]")
					GoTo Get_out
				End If
				ol = ol + 128
				If (ol And &H3FF) = 0 Then
					pbService.Value = ol
					pbService.Refresh()
				End If
			Loop 
			Try 
				' The dump file is WorkingDir plus the type as 2 hex digits, a dash and the serial
				' as 8 hex digits, ending in _EEPROM.HEX; a failing write is reported and the read
				' continues.
				fs = System.IO.File.Create(WorkingDir & hex0(CURRENT_DEVICE_TYPE, 2) & "-" & hex0(CURRENT_DEVICE_NUMBER, 8) & "_EEPROM.HEX")
				fs.Write(infrabuffer2, 0, 65536)
				fs.Close()
				AddToList("EEPROM gespeichert.", True)
			Catch e1 As Exception
				answer = "Error: " & CStr(Err.Number) & " - " & e1.Message
				MsgBox1(answer, MsgBoxStyle.Exclamation)
			End Try
			pbService.Visible = False
		End If
		
		' Load voltage is byte*16/1000 V, so 175 gives 2.8 V, the same scale as the ELS Pro
		' reading.
		If PROTECTOR_getBattery(battwarning, battcap, battload, meas1, meas2) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		If LG_GR Then
			AddToList("Batterie-Kapazität: " & CStr(battcap) & "%")
			AddToList("Batterielastspannung: " & CStr(battload * 16.0F / 1000.0F) & "V")
			AddToList("Batteriewarnstufe: " & CStr(battwarning))
		Else
			AddToList("Battery-capacity: " & CStr(battcap) & "%")
			AddToList("Battery load voltage: " & CStr(battload * 16.0F / 1000.0F) & "V")
			AddToList("Battery warning level: " & CStr(battwarning))
		End If
		If ELS4PDA_SERVICE Then
			' m1/m2: 127 shows n.v.; with the top bit set the value is minus (128 minus the low
			' seven bits), so 200 (72 in the low bits) shows -56; otherwise it is plus the value.
			If meas1 = 127 Then
				m1S = "n.v."
			ElseIf (meas1 And 128) > 0 Then
				m1S = "-" & CStr(128 - (meas1 And 127))
			Else
				m1S = "+" & CStr(meas1 And 127)
			End If
			If meas2 = 127 Then
				m2S = "n.v."
			ElseIf (meas2 And 128) > 0 Then
				m2S = "-" & CStr(128 - (meas2 And 127))
			Else
				m2S = "+" & CStr(meas2 And 127)
			End If
			AddToList("Batterie-Stg. m1/m2: " & m1S & "/" & m2S, True)
		End If
		
		' Each buffer string is sized at half the byte count (1 character for 2 bytes, 2 for 4, 4
		' for 8, 50 for 100) and dllMIDB picks single bytes from it; two-byte values are
		' little-endian, 256*byte1 + byte0.
		h = New String(dllChr(0), 1)
		a = &HFD60
		If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
			If LG_GR Then
				AddToList("Batteriewechsel vor: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)) & " Tagen")
			Else
				AddToList("Battery replaced before: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)) & " days")
			End If
		Else
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		
		If ELS4PDA_SERVICE Then
			h = New String(dllChr(0), 2)
			' Four-byte counters are combined low byte first: byte3*16777216 + byte2*65536 +
			' byte1*256 + byte0.
			a = &HFD77
			If PROTECTOR_ReadEEPROM(a, 0, 4, h) > 0 Then
				AddToList("Zyklen berechtigt (alle): " & CStr(16777216 * dllMIDB(h, 3) + 65536 * dllMIDB(h, 2) + 256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD7D
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen in dieser Warnstufe: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)), True)
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 2)
			a = &HFD62
			If PROTECTOR_ReadEEPROM(a, 0, 4, h) > 0 Then
				AddToList("Zyklen berechtigt (BAT): " & CStr(16777216 * dllMIDB(h, 3) + 65536 * dllMIDB(h, 2) + 256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD66
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen unberechtigt: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD68
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen De-Passivierung: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD6A
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen Kartenprogrammierung: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD6C
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen Ereignisse über IR: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD6E
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen Berechtigungen über IR: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD73
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen bei DA/DZ: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFDC8
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen DA/DZ: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
		End If
		
		' Eight bytes hold two dates, bytes 0-3 for initialisation and 4-7 for battery change,
		' each as day, month, then the year as third byte times 100 plus fourth byte.
		h = New String(dllChr(0), 4)
		a = &HFDC0
		If PROTECTOR_ReadEEPROM(a, 0, 8, h) > 0 Then
			If LG_GR Then
				AddToList("Initialisierung: " & CStr(dllMIDB(h, 0)) & "." & CStr(dllMIDB(h, 1)) & "." & CStr(dllMIDB(h, 2) * 100 + dllMIDB(h, 3)))
				AddToList("Batterietausch: " & CStr(dllMIDB(h, 4)) & "." & CStr(dllMIDB(h, 5)) & "." & CStr(dllMIDB(h, 6) * 100 + dllMIDB(h, 7)))
			Else
				AddToList("Initialising: " & CStr(dllMIDB(h, 0)) & "." & CStr(dllMIDB(h, 1)) & "." & CStr(dllMIDB(h, 2) * 100 + dllMIDB(h, 3)))
				AddToList("Battery replaced: " & CStr(dllMIDB(h, 4)) & "." & CStr(dllMIDB(h, 5)) & "." & CStr(dllMIDB(h, 6) * 100 + dllMIDB(h, 7)))
			End If
		Else
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		
		If ELS4PDA_SERVICE Then
			' 180 characters hold 360 bytes, filled by three 120-byte reads with 0, 120 and 240 as
			' the last argument; that is the 120 three-byte records DisplayAndSave_ServiceData
			' decodes.
			valuesOvTimeEvt = New String(dllChr(0), 180)
			a = &HFDD1
			If PROTECTOR_ReadEEPROMOffset(a, 0, 120, valuesOvTimeEvt, 0) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			If PROTECTOR_ReadEEPROMOffset(a, 0, 120, valuesOvTimeEvt, 120) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			If PROTECTOR_ReadEEPROMOffset(a, 0, 120, valuesOvTimeEvt, 240) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			' Each service card is six bytes read from virtual EEPROM labels 7E, 7F and 80 hex
			' into a 3-character buffer; the report prints five of those bytes.
			cards(0) = New String(dllChr(0), 3)
			a = &H7E
			If PROTECTOR_ReadVEEPROM(a, 6, cards(0)) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			cards(1) = New String(dllChr(0), 3)
			a = &H7F
			If PROTECTOR_ReadVEEPROM(a, 6, cards(1)) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			cards(2) = New String(dllChr(0), 3)
			a = &H80
			If PROTECTOR_ReadVEEPROM(a, 6, cards(2)) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			
			' Pointer and overflow flag of each ring are read as pairs: FD70 and FD75 hex for the
			' 500-value load-voltage ring, FD72 and FD76 hex for the 100-value indication ring,
			' where only the low byte is used as pointer.
			h = New String(dllChr(0), 1)
			a = &HFD70
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Nächster Lastspg.-Wert (Zyklus): " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
				ptrSpg = 256 * dllMIDB(h, 1) + dllMIDB(h, 0)
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD75
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				If dllMIDB(h, 0) > 0 Then
					AddToList("Überlauf (Zyklus): Ja")
					overflowSpg = True
				Else
					AddToList("Überlauf (Zyklus): Nein")
				End If
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD72
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				ptrInd = dllMIDB(h, 0)
				AddToList("Nächster Lastspg.-Wert (Ind.): " & CStr(ptrInd))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD76
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				If dllMIDB(h, 0) > 0 Then
					AddToList("Überlauf (Indikationspulse): Ja", True)
					overflowInd = True
				Else
					AddToList("Überlauf (Indikationspulse): Nein", True)
				End If
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
		End If
		
		' Event transmission mode is queried only from firmware 31 hex on, and any result other
		' than 1 counts as failure.
		If devfirmH >= &H31 Then
			result = PROTECTOR_ReadEVTXMODE(evtxmode)
			If result <> 1 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			infrabuffer = t(613) & ": "
			Select Case evtxmode
				Case 0
					infrabuffer = infrabuffer & t(191)
				Case 1
					infrabuffer = infrabuffer & USINGX.using1I(t(614), 1)
				Case 2
					infrabuffer = infrabuffer & USINGX.using1I(t(614), 2)
				Case Else
					If LG_GR Then
						infrabuffer = infrabuffer & "Unbekannter Wert: 0x" & hex0(evtxmode, 2)
					Else
						infrabuffer = infrabuffer & "Unknown value: 0x" & hex0(evtxmode, 2)
					End If
			End Select
			AddToList((infrabuffer))
		End If
		
		' The Guardian knows special functions 0, 1, 3 and 4 and lists the office timezone only
		' for 3 and 4.
		If PROTECTOR_getParameters(tzh, tz0, specialFunction, upper_a, upper_b, elspower, officetz) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		If LG_GR Then
			If ELS4PDA_SERVICE Then
				Select Case elspower
					Case 0
						AddToList("Low-Power-Modus: " & t(191))
					Case 2
						AddToList("Low-Power-Modus: " & t(190))
					Case Else
						AddToList("Low-Power-Modus: " & Hex(elspower))
				End Select
			End If
			AddToList("Einkuppelzeit: " & CStr(tzh) & "s")
			AddToList("Freischaltezeitzone: " & CStr(tz0))
			Select Case specialFunction
				Case 0
					AddToList("Sonderfunktion: Keine")
				Case 1
					AddToList("Sonderfunktion: 4-Augen-Prinzip")
				Case 3
					AddToList("Sonderfunktion: Office-Funktion 1")
					AddToList("Zeitzone Office-Funktion: " & CStr(officetz))
				Case 4
					AddToList("Sonderfunktion: Office-Funktion 2")
					AddToList("Zeitzone Office-Funktion: " & CStr(officetz))
				Case Else
					AddToList(String.Format("Sonderfunktion: {0} unbekannt ??", CStr(specialFunction)))
			End Select
			AddToList("Übergeordnete Zeitzone <A>: " & CStr(upper_a))
			AddToList("Übergeordnete Zeitzone <B>: " & CStr(upper_b))
		Else
			If ELS4PDA_SERVICE Then
				Select Case elspower
					Case 0
						AddToList("Low-Power-Mode: " & t(191))
					Case 2
						AddToList("Low-Power-Mode: " & t(190))
					Case Else
						AddToList("Low-Power-Mode: " & Hex(elspower))
				End Select
			End If
			AddToList("Coupling time: " & CStr(tzh) & "s")
			AddToList("Free door timezone: " & CStr(tz0))
			Select Case specialFunction
				Case 0
					AddToList("Special function: " & t(191))
				Case 1
					AddToList("Special function: 4-Eyes-Principle")
				Case 3
					AddToList("Special function: Office-Function 1")
					AddToList("Timezone Office-Function: " & CStr(officetz))
				Case 4
					AddToList("Special function: Office-Function 2")
					AddToList("Timezone Office-Function: " & CStr(officetz))
				Case Else
					AddToList(String.Format("Special function: {0} unknown ??", CStr(specialFunction)))
			End Select
			AddToList("Superordinate timezone <A>: " & CStr(upper_a))
			AddToList("Superordinate timezone <B>: " & CStr(upper_b))
		End If
		
		If PROTECTOR_getDBMode(trspmode) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		If LG_GR Then
			Select Case trspmode
				Case 0
					AddToList("Datenbank-Modus: Konventionell")
				Case 1
					AddToList("Datenbank-Modus: Indiziert")
				Case 2
					AddToList("Datenbank-Modus: Intelligent")
				Case Else
					AddToList(String.Format("Datenbank-Modus: {0} unbekannt ??", CStr(trspmode)))
			End Select
		Else
			Select Case trspmode
				Case 0
					AddToList("Database-Mode: Standard")
				Case 1
					AddToList("Database-Mode: Indexed")
				Case 2
					AddToList("Database-Mode: Intelligent")
				Case Else
					AddToList(String.Format("Unknown Database-Mode: {0} ??", CStr(trspmode)))
			End Select
		End If
		
		If ELS4PDA_SERVICE Then
			' The second and third outputs go to swID3 and swID2, so the 6-digit single ID and
			' 4-digit area ID follow the labels rather than the variable numbers.
			If PROTECTOR_getIDs(swID1, swID3, swID2, swID4) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			AddToList("Objekt-ID: " & hex0(swID1, 6), True)
			AddToList("Einzel-ID: " & hex0(swID3, 6), True)
			AddToList("Bereichs-ID: " & hex0(swID2, 4), True)
			AddToList("Objekt-PWD: " & hex0(swID4, 8), True)
			h = New String(dllChr(0), 50)
			' Five 100-byte reads from FB07 hex, advancing 100 each time, fill valuesSpg slots
			' 0-499; FB07 + 500 is FCFB, so the 100 indication values read next follow directly in
			' EEPROM.
			a = &HFB07
			ptr1 = 0
			For j = 1 To 5
				If PROTECTOR_ReadEEPROM(a, 0, 100, h) > 0 Then
					For i = 0 To 99
						valuesSpg(ptr1) = dllMIDB(h, i)
						ptr1 = ptr1 + 1
					Next 
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
				a = a + 100
			Next 
			h = New String(dllChr(0), 50)
			a = &HFCFB
			If PROTECTOR_ReadEEPROM(a, 0, 100, h) > 0 Then
				For i = 0 To 99
					valuesInd(i) = dllMIDB(h, i)
				Next 
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
		End If
		
		' Resetting the battery data replaces the disconnect; without a reset the link is closed,
		' with a second disconnect call when the first does not return 1.
		If chkResetBattery.Checked Then
			If PROTECTOR_resetBattery() = 0 Then
				If LG_GR Then
					infrabuffer = "Fehler beim Zurücksetzten der Batteriedaten.!"
				Else
					infrabuffer = "Error reseting battery data.!"
				End If
				AddToList(infrabuffer)
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			If LG_GR Then
				infrabuffer = "Batteriedaten wurden zurückgesetzt."
			Else
				infrabuffer = "Battery reset successfully done."
			End If
			AddToList(infrabuffer)
			If LG_GR Then
				infrabuffer = "Neustart wird durchgeführt... (Bitte abwarten)"
			Else
				infrabuffer = "Softreset will be done... (Please wait)"
			End If
			AddToList(infrabuffer)
			chkResetBattery.Checked = False
		ElseIf PROTECTOR_disconnect() <> 1 Then
			PROTECTOR_disconnect()
		End If
		
		' valuesSpg goes in as the 500-value load-voltage ring and valuesInd as the 100-value
		' indication ring. Pointers and overflow flags must be passed in the matching pairs.
		DisplayAndSave_ServiceData(ptrInd, valuesInd, overflowInd, ptrSpg, valuesSpg, overflowSpg, swOvTimeEvtBuffer, valuesOvTimeEvt, OvEvB, cards)
Get_out: 
		
		MousePointer = VB6.MousePointerConstants.vbDefault
	End Sub
	
	''' <summary>
	''' Reads an ELS Protector, or an ELS Pro reached over infrared, the same way as
	''' GO_FOR_GUARDIAN, with firmware gates: from 20 hex the dates, EE configuration and ring
	''' pointers, from 25 hex label 129, from 21 hex the event mode. Failures show message 77 and
	''' skip the report via Get_out.
	''' </summary>
	Private Sub GO_FOR_PROTECTOR()
		Dim evtxmode As Byte
		Dim battcap As Byte
		Dim tzh As Byte
		Dim fwDay As Byte
		Dim tz0 As Byte
		Dim elspower As Byte
		Dim ptrInd As Integer
		Dim ptrSpg As Integer
		Dim meas1 As Byte
		Dim meas2 As Byte
		Dim fwMonth As Byte
		Dim trspmode As Byte
		Dim officetz As Byte
		Dim overflowInd As Boolean
		Dim overflowSpg As Boolean
		Dim OvEvB As Boolean
		Dim upper_a As Byte
		Dim upper_b As Byte
		Dim specialFunction As Byte
		Dim devfirmH As Byte
		Dim battload As Byte
		Dim battwarning As Byte
		Dim fwYear As Byte
		Dim ol As Integer
		Dim swID1 As Integer
		Dim swID2 As Integer
		Dim swID3 As Integer
		Dim swID4 As Integer
		Dim a As Integer
		Dim j As Integer
		Dim result As Byte
		Dim h As String
		Dim dbIndex As Integer
		Dim i As Integer
		Dim label129 As String
		Dim infrabuffer As String
		Dim ptr1 As Integer
		Dim swOvTimeEvtBuffer As Integer
		Dim infrabuffer2() As Byte
		Dim lvDevice() As Byte
		Dim fs As System.IO.FileStream
		Dim answer As String
		Dim m1S As String
		Dim m2S As String
		Dim valuesInd(100) As Byte
		Dim valuesSpg(500) As Byte
		Dim cards(3) As String
		
		MousePointer = VB6.MousePointerConstants.vbHourglass
		
		swOvTimeEvtBuffer = -1
		Dim valuesOvTimeEvt As String = Nothing
		
		lstService.Items.Clear()
		Pause(50)
		
		If LG_GR Then
			Select Case CURRENT_DEVICE_TYPE
				Case &H40
					AddToList("Typ: ELS Protector BASIC")
				Case &H41
					AddToList("Typ: ELS Protector BASIC-plus")
				Case &H47
					AddToList("Typ: ELS Pro")
				Case &H49
					AddToList("Typ: ELS Protector (Standard)")
				Case &H4B
					AddToList("Typ: ELS Protector online (Funk)")
				Case &H4D
					AddToList("Typ: ELS Protector BS (Beidseitig)")
				Case &H4F
					AddToList("Typ: ELS Protector BS online (Beidseitig + Funk)")
				Case Else
					AddToList("<Unbekannter Gerätetyp: " & AddChr34(hex0(CURRENT_DEVICE_TYPE, 2)) & ">")
			End Select
			AddToList("Gerät: " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8))
		Else
			Select Case CURRENT_DEVICE_TYPE
				Case &H40
					AddToList("Type: ELS Protector BASIC")
				Case &H41
					AddToList("Type: ELS Protector BASIC-plus")
				Case &H47
					AddToList("Type: ELS Pro")
				Case &H49
					AddToList("Type: ELS Protector (Standard)")
				Case &H4B
					AddToList("Type: ELS Protector online (RF)")
				Case &H4D
					AddToList("Type: ELS Protector BS (Both sided)")
				Case &H4F
					AddToList("Type: ELS Protector BS online (Both sided + RF)")
				Case Else
					AddToList("<Unknown device type: " & AddChr34(hex0(CURRENT_DEVICE_TYPE, 2)) & ">")
			End Select
			AddToList("Device: " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8))
		End If
		
		If PROTECTOR_getDeviceFirmware(fwDay, fwMonth, fwYear, devfirmH) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation, "[!]")
			GoTo Get_out
		End If
		AddToList("Firmware-Version: V" & Mid(Hex(devfirmH), 1, 1) & "." & Microsoft.VisualBasic.Right(Hex(devfirmH), 1) & " - " & _
		hex0(fwDay, 2) & "." & _
		hex0(fwMonth, 2) & ".20" & _
		hex0(fwYear, 2))
		
		dbIndex = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
		If dbIndex < 200 Then
			ReDim lvDevice(9)
			ELS_DBgetELSdevice2(dbIndex, lvDevice(0))
			If lvDevice(0) <> devfirmH Then
				lvDevice(0) = devfirmH
				ELS_DBsetELSdevice2(dbIndex, lvDevice(0))
			End If
		End If
		
		' Same 64 KB dump as in the Guardian reader; here the saved note is listed in light mode
		' too.
		If Me.chkDumpData.Checked Then
			ReDim infrabuffer2(65536)
			AddToList("EEPROM wird ausgelesen...")
			lstService.Refresh()
			pbService.Minimum = 0
			pbService.Maximum = 65536
			pbService.Value = 0
			pbService.Visible = True
			a = 0
			Do While ol < 65536
				If PROTECTOR_ReadEEPROMOffsetB(a, 0, 128, infrabuffer2, ol) = 0 Then
					MsgBox1(t(77), MsgBoxStyle.Exclamation, "[!]")
					GoTo Get_out
				End If
				ol = ol + 128
				If (ol And &H3FF) = 0 Then
					pbService.Value = ol
					pbService.Refresh()
				End If
			Loop 
			Try 
				fs = System.IO.File.Create(WorkingDir & hex0(CURRENT_DEVICE_TYPE, 2) & "-" & hex0(CURRENT_DEVICE_NUMBER, 8) & "_EEPROM.HEX")
				fs.Write(infrabuffer2, 0, 65536)
				fs.Close()
				AddToList("EEPROM gespeichert.")
			Catch e1 As Exception
				answer = "Error: " & CStr(Err.Number) & " - " & e1.Message
				MsgBox1(answer, MsgBoxStyle.Exclamation)
			End Try
			pbService.Visible = False
		End If
		
		If PROTECTOR_getBattery(battwarning, battcap, battload, meas1, meas2) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		If LG_GR Then
			AddToList("Batterie-Kapazität: " & CStr(battcap) & "%")
			AddToList("Batterielastspannung: " & CStr(battload * 16.0F / 1000.0F) & "V")
			AddToList("Batteriewarnstufe: " & CStr(battwarning))
		Else
			AddToList("Battery-capacity: " & CStr(battcap) & "%")
			AddToList("Battery load voltage: " & CStr(battload * 16.0F / 1000.0F) & "V")
			AddToList("Battery warning level: " & CStr(battwarning))
		End If
		
		If ELS4PDA_SERVICE Then
			If meas1 = 127 Then
				m1S = "n.v."
			ElseIf (meas1 And 128) > 0 Then
				m1S = "-" & CStr(128 - (meas1 And 127))
			Else
				m1S = "+" & CStr(meas1 And 127)
			End If
			If meas2 = 127 Then
				m2S = "n.v."
			ElseIf (meas2 And 128) > 0 Then
				m2S = "-" & CStr(128 - (meas2 And 127))
			Else
				m2S = "+" & CStr(meas2 And 127)
			End If
			AddToList("Batterie-Stg. m1/m2: " & m1S & "/" & m2S)
		End If
		
		h = New String(dllChr(0), 1)
		a = &HFD60
		If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
			If LG_GR Then
				AddToList("Batteriewechsel vor: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)) & " Tagen")
			Else
				AddToList("Battery replaced before: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)) & " days")
			End If
		Else
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		
		If ELS4PDA_SERVICE Then
			h = New String(dllChr(0), 2)
			a = &HFD77
			If PROTECTOR_ReadEEPROM(a, 0, 4, h) > 0 Then
				AddToList("Zyklen berechtigt (alle): " & CStr(16777216 * dllMIDB(h, 3) + 65536 * dllMIDB(h, 2) + 256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD7D
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen in dieser Warnstufe: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 2)
			a = &HFD62
			If PROTECTOR_ReadEEPROM(a, 0, 4, h) > 0 Then
				AddToList("Zyklen berechtigt (BAT): " & CStr(16777216 * dllMIDB(h, 3) + 65536 * dllMIDB(h, 2) + 256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD66
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen unberechtigt: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD68
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen De-Passivierung: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD6A
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen Kartenprogrammierung: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD6C
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen Ereignisse über IR: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD6E
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen Berechtigungen über IR: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			h = New String(dllChr(0), 1)
			a = &HFD73
			If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
				AddToList("Zyklen bei DA/DZ: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
		End If
		
		' Firmware below 20 hex skips dates, EE configuration, service events and ring pointers,
		' leaving ptrInd and ptrSpg at 0, both overflow flags False and the event pointer at -1
		' for the report.
		If devfirmH >= &H20 Then
			If ELS4PDA_SERVICE Then
				h = New String(dllChr(0), 1)
				a = &HFDC8
				If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
					AddToList("Zyklen DA/DZ: " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)), True)
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
			End If
			h = New String(dllChr(0), 4)
			a = &HFDC0
			If PROTECTOR_ReadEEPROM(a, 0, 8, h) > 0 Then
				If LG_GR Then
					AddToList("Initialisierung: " & CStr(dllMIDB(h, 0)) & "." & CStr(dllMIDB(h, 1)) & "." & CStr(dllMIDB(h, 2) * 100 + dllMIDB(h, 3)))
					AddToList("Batterietausch: " & CStr(dllMIDB(h, 4)) & "." & CStr(dllMIDB(h, 5)) & "." & CStr(dllMIDB(h, 6) * 100 + dllMIDB(h, 7)))
				Else
					AddToList("Initialising: " & CStr(dllMIDB(h, 0)) & "." & CStr(dllMIDB(h, 1)) & "." & CStr(dllMIDB(h, 2) * 100 + dllMIDB(h, 3)))
					AddToList("Battery replaced: " & CStr(dllMIDB(h, 4)) & "." & CStr(dllMIDB(h, 5)) & "." & CStr(dllMIDB(h, 6) * 100 + dllMIDB(h, 7)))
				End If
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			If ELS4PDA_SERVICE Then
				h = New String(dllChr(0), 10)
				' EE configuration is 20 bytes (10 characters); byte 0 equal to 0 marks a normal
				' unit with nothing more shown, any other value an EE unit whose limits, counts,
				' service events and cards follow.
				If PROTECTOR_ReadEEConfig(19, h) > 0 Then
					If dllMIDB(h, 0) = 0 Then
						If LG_GR Then
							AddToList("Ausführung: normal")
						Else
							AddToList("Execution: normal")
						End If
					Else
						If LG_GR Then
							AddToList("Ausführung: EE")
						Else
							AddToList("Execution: EE")
						End If
						' With chkResetEE ticked the configuration is written with fixed values
						' and then read back, so the lines below show what the device now holds; a
						' failed read-back ends the read.
						If chkResetEE.Checked Then
							If PROTECTOR_WriteEEConfig(1, 100000, 3650, 5000, 90, 0, 0) > 0 Then
								If LG_GR Then
									AddToList("EE-Config neu geschrieben")
								Else
									AddToList("Written EE-config new")
								End If
							ElseIf LG_GR Then
								AddToList("EE-Config-Schreibversuch fehlgeschlagen")
							Else
								AddToList("EE-config write attempt failed")
							End If
							h = New String(dllChr(0), 10)
							If PROTECTOR_ReadEEConfig(19, h) = 0 Then
								MsgBox1(t(77), MsgBoxStyle.Exclamation)
								GoTo Get_out
							End If
						End If
						' Cycle limits store the high word in the first two bytes and the low word
						' in the next two, each low byte first. Example: bytes 1-4 = 1, 0, 160,
						' 134 give 65536 + 160 + 134*256 = 100000. Day values are two bytes, low
						' first.
						If LG_GR Then
							AddToList("EE-Config:")
							AddToList("* Maximale Zyklen: " & CStr(dllMIDB(h, 1) * 256 * 256 + dllMIDB(h, 2) * 256 * 256 * 256 + dllMIDB(h, 3) + dllMIDB(h, 4) * 256))
							AddToList("* Maximale Anzahl Tage: " & CStr(dllMIDB(h, 5) + dllMIDB(h, 6) * 256))
							AddToList("* Warngrenze Zyklen: " & CStr(dllMIDB(h, 7) * 256 * 256 + dllMIDB(h, 8) * 256 * 256 * 256 + dllMIDB(h, 9) + dllMIDB(h, 10) * 256))
							AddToList("* Warngrenze Tage: " & CStr(dllMIDB(h, 11) + dllMIDB(h, 12) * 256))
							' The previous-cycles count at bytes 13-16 is plain low-byte-first,
							' unlike the two limit fields above.
							AddToList("* bisherige Zyklen: " & CStr(dllMIDB(h, 13) + dllMIDB(h, 14) * 256 + dllMIDB(h, 15) * 256 * 256 + dllMIDB(h, 16) * 256 * 256 * 256))
							AddToList("* bisherige Tage: " & CStr(dllMIDB(h, 17) + dllMIDB(h, 18) * 256))
						Else
							AddToList("EE-config:")
							AddToList("* Maximum cycles: " & CStr(dllMIDB(h, 1) * 256 * 256 + dllMIDB(h, 2) * 256 * 256 * 256 + dllMIDB(h, 3) + dllMIDB(h, 4) * 256))
							AddToList("* Maximum number of days: " & CStr(dllMIDB(h, 5) + dllMIDB(h, 6) * 256))
							AddToList("* Warning limit cycles: " & CStr(dllMIDB(h, 7) * 256 * 256 + dllMIDB(h, 8) * 256 * 256 * 256 + dllMIDB(h, 9) + dllMIDB(h, 10) * 256))
							AddToList("* Warning limit days: " & CStr(dllMIDB(h, 11) + dllMIDB(h, 12) * 256))
							AddToList("* previous cycles: " & CStr(dllMIDB(h, 13) + dllMIDB(h, 14) * 256 + dllMIDB(h, 15) * 256 * 256 + dllMIDB(h, 16) * 256 * 256 * 256))
							AddToList("* previous days: " & CStr(dllMIDB(h, 17) + dllMIDB(h, 18) * 256))
						End If
						h = New String(dllChr(0), 1)
						' Byte 0 is the next service-event slot, passed on as SVPtr, and a nonzero
						' byte 1 marks that the event ring has wrapped; together they control
						' where the report prints its marker line.
						a = &HFF3A
						If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
							swOvTimeEvtBuffer = dllMIDB(h, 0)
							If LG_GR Then
								AddToList("Nächstes Service-Event: " & CStr(swOvTimeEvtBuffer))
							Else
								AddToList("Next service event: " & CStr(swOvTimeEvtBuffer))
							End If
							If dllMIDB(h, 1) > 0 Then
								If LG_GR Then
									AddToList("Überlauf (Service-Events): Ja")
								Else
									AddToList("Overflow (service events): Yes")
								End If
								OvEvB = True
							Else
								If LG_GR Then
									AddToList("Überlauf (Service-Events): Nein")
								Else
									AddToList("Overflow (service events): No")
								End If
								OvEvB = False
							End If
						Else
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
						' Same 360-byte event block and three service cards as in the Guardian
						' reader; here they are read only for EE units.
						valuesOvTimeEvt = New String(dllChr(0), 180)
						a = &HFDD1
						If PROTECTOR_ReadEEPROMOffset(a, 0, 120, valuesOvTimeEvt, 0) = 0 Then
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
						If PROTECTOR_ReadEEPROMOffset(a, 0, 120, valuesOvTimeEvt, 120) = 0 Then
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
						If PROTECTOR_ReadEEPROMOffset(a, 0, 120, valuesOvTimeEvt, 240) = 0 Then
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
						cards(0) = New String(dllChr(0), 3)
						a = &H7E
						If PROTECTOR_ReadVEEPROM(a, 6, cards(0)) = 0 Then
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
						cards(1) = New String(dllChr(0), 3)
						a = &H7F
						If PROTECTOR_ReadVEEPROM(a, 6, cards(1)) = 0 Then
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
						cards(2) = New String(dllChr(0), 3)
						a = &H80
						If PROTECTOR_ReadVEEPROM(a, 6, cards(2)) = 0 Then
							MsgBox1(t(77), MsgBoxStyle.Exclamation)
							GoTo Get_out
						End If
					End If
				ElseIf LG_GR Then
					AddToList("EE-Config konnte nicht gelesen werden")
				Else
					AddToList("EE-config could not be read")
				End If
				
				h = New String(dllChr(0), 1)
				a = &HFD70
				If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
					AddToList("Nächster Lastspg.-Wert (Zyklus): " & CStr(256 * dllMIDB(h, 1) + dllMIDB(h, 0)))
					ptrSpg = 256 * dllMIDB(h, 1) + dllMIDB(h, 0)
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
				h = New String(dllChr(0), 1)
				a = &HFD75
				If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
					If dllMIDB(h, 0) > 0 Then
						AddToList("Überlauf (Zyklus): Ja")
						overflowSpg = True
					Else
						AddToList("Überlauf (Zyklus): Nein")
					End If
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
				h = New String(dllChr(0), 1)
				a = &HFD72
				If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
					ptrInd = dllMIDB(h, 0)
					AddToList("Nächster Lastspg.-Wert (Ind.): " & CStr(ptrInd))
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
				h = New String(dllChr(0), 1)
				a = &HFD76
				If PROTECTOR_ReadEEPROM(a, 0, 2, h) > 0 Then
					If dllMIDB(h, 0) > 0 Then
						AddToList("Überlauf (Indikationspulse): Ja")
						overflowInd = True
					Else
						AddToList("Überlauf (Indikationspulse): Nein")
					End If
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
				' From firmware 25 hex on, label 129 (six bytes) is listed as twelve hex digits.
				If devfirmH >= &H25 Then
					label129 = New String(dllChr(0), 3)
					a = &H81
					If PROTECTOR_ReadVEEPROM(a, 6, label129) = 0 Then
						MsgBox1(t(77), MsgBoxStyle.Exclamation)
						GoTo Get_out
					End If
					If LG_GR Then
						infrabuffer = "Batterie-Depassivierung (Label 129): "
					Else
						infrabuffer = "Battery depassivating (Label 129): "
					End If
					For i = 0 To 5
						infrabuffer = infrabuffer & hex0(dllMIDB(label129, i), 2)
					Next 
					AddToList((infrabuffer))
				End If
			End If
		End If
		
		' Event transmission mode is queried from firmware 21 hex on; any result other than 1
		' counts as failure.
		If devfirmH >= &H21 Then
			result = PROTECTOR_ReadEVTXMODE(evtxmode)
			If result <> 1 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			infrabuffer = t(613) & ": "
			Select Case evtxmode
				Case 0
					infrabuffer = infrabuffer & t(191)
				Case 1
					infrabuffer = infrabuffer & USINGX.using1I(t(614), 1)
				Case 2
					infrabuffer = infrabuffer & USINGX.using1I(t(614), 2)
				Case Else
					If LG_GR Then
						infrabuffer = infrabuffer & "Unbekannter Wert: 0x" & hex0(evtxmode, 2)
					Else
						infrabuffer = infrabuffer & "Unknown value: 0x" & hex0(evtxmode, 2)
					End If
			End Select
			AddToList((infrabuffer))
		End If
		
		' Protector special functions are 0, 1 and 2 (anti-passback), and no office timezone line
		' is listed.
		If PROTECTOR_getParameters(tzh, tz0, specialFunction, upper_a, upper_b, elspower, officetz) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		If LG_GR Then
			If ELS4PDA_SERVICE Then
				Select Case elspower
					Case 0
						AddToList("Low-Power-Modus: " & t(191))
					Case 2
						AddToList("Low-Power-Modus: " & t(190))
					Case Else
						AddToList("Low-Power-Modus: 0x" & hex0(elspower, 2))
				End Select
			End If
			AddToList("Einkuppelzeit: " & CStr(tzh) & "s")
			AddToList("Freischaltezeitzone: " & CStr(tz0))
			Select Case specialFunction
				Case 0
					AddToList("Sonderfunktion: Keine")
				Case 1
					AddToList("Sonderfunktion: 4-Augen-Prinzip")
				Case 2
					AddToList("Sonderfunktion: Anti-Passback")
				Case Else
					AddToList(String.Format("Sonderfunktion: {0} unbekannt ??", CStr(specialFunction)))
			End Select
			AddToList("Übergeordnete Zeitzone <A>: " & CStr(upper_a))
			AddToList("Übergeordnete Zeitzone <B>: " & CStr(upper_b))
		Else
			If ELS4PDA_SERVICE Then
				Select Case elspower
					Case 0
						AddToList("Low-Power-Mode: " & t(191))
					Case 2
						AddToList("Low-Power-Mode: " & t(190))
					Case Else
						AddToList("Low-Power-Mode: 0x" & hex0(elspower, 2))
				End Select
			End If
			AddToList("Coupling time: " & CStr(tzh) & "s")
			AddToList("Free door timezone: " & CStr(tz0))
			Select Case specialFunction
				Case 0
					AddToList("Special function: " & t(191))
				Case 1
					AddToList("Special function: 4-Eyes-Principle")
				Case 2
					AddToList("Special function: Anti-Passback")
				Case Else
					AddToList(String.Format("Unknown Special function: {0} ??", CStr(specialFunction)))
			End Select
			AddToList("Superordinate timezone <A>: " & CStr(upper_a))
			AddToList("Superordinate timezone <B>: " & CStr(upper_b))
		End If
		
		If PROTECTOR_getDBMode(trspmode) = 0 Then
			MsgBox1(t(77), MsgBoxStyle.Exclamation)
			GoTo Get_out
		End If
		If LG_GR Then
			Select Case trspmode
				Case 0
					AddToList("Datenbank-Modus: Konventionell")
				Case 1
					AddToList("Datenbank-Modus: Indiziert")
				Case 2
					AddToList("Datenbank-Modus: Intelligent")
				Case Else
					AddToList(String.Format("Datenbank-Modus: {0} unbekannt ??", CStr(trspmode)))
			End Select
		Else
			Select Case trspmode
				Case 0
					AddToList("Database mode: Standard")
				Case 1
					AddToList("Database mode: Indexed")
				Case 2
					AddToList("Database mode: Intelligent")
				Case Else
					AddToList(String.Format("Database mode: {0} unknown ??", CStr(trspmode)))
			End Select
		End If
		
		If ELS4PDA_SERVICE Then
			' As in the Guardian reader, the second and third outputs land in swID3 and swID2 so
			' the hex widths match the labels.
			If PROTECTOR_getIDs(swID1, swID3, swID2, swID4) = 0 Then
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			AddToList("Objekt-ID: " & hex0(swID1, 6))
			AddToList("Einzel-ID: " & hex0(swID3, 6))
			AddToList("Bereichs-ID: " & hex0(swID2, 4))
			AddToList("Objekt-PWD: " & hex0(swID4, 8))
			h = New String(dllChr(0), 50)
			a = &HFB07
			ptr1 = 0
			For j = 1 To 5
				If PROTECTOR_ReadEEPROM(a, 0, 100, h) > 0 Then
					For i = 0 To 99
						valuesSpg(ptr1) = dllMIDB(h, i)
						ptr1 = ptr1 + 1
					Next 
				Else
					MsgBox1(t(77), MsgBoxStyle.Exclamation)
					GoTo Get_out
				End If
				a = a + 100
			Next 
			h = New String(dllChr(0), 50)
			a = &HFCFB
			If PROTECTOR_ReadEEPROM(a, 0, 100, h) > 0 Then
				For i = 0 To 99
					valuesInd(i) = dllMIDB(h, i)
				Next 
			Else
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
		End If
		
		' Battery reset replaces the disconnect here too; otherwise disconnect is retried once
		' when it does not return 1.
		If chkResetBattery.Checked Then
			If PROTECTOR_resetBattery() = 0 Then
				If LG_GR Then
					infrabuffer = "Fehler beim Zurücksetzten der Batteriedaten.!"
				Else
					infrabuffer = "Error reseting battery data.!"
				End If
				AddToList(infrabuffer)
				MsgBox1(t(77), MsgBoxStyle.Exclamation)
				GoTo Get_out
			End If
			If LG_GR Then
				infrabuffer = "Batteriedaten wurden zurückgesetzt."
			Else
				infrabuffer = "Battery reset successfully done."
			End If
			AddToList(infrabuffer)
			If LG_GR Then
				infrabuffer = "Neustart wird/wurde durchgeführt... (Bitte abwarten)"
			Else
				infrabuffer = "Softreset will be done... (Please wait)"
			End If
			AddToList(infrabuffer)
			chkResetBattery.Checked = False
		ElseIf PROTECTOR_disconnect() <> 1 Then
			PROTECTOR_disconnect()
		End If
		
		' The load-voltage ring (valuesSpg, 500) and indication ring (valuesInd, 100) must be paired
		' with their own pointer and overflow flag.
		DisplayAndSave_ServiceData(ptrInd, valuesInd, overflowInd, ptrSpg, valuesSpg, overflowSpg, swOvTimeEvtBuffer, valuesOvTimeEvt, OvEvB, cards)
Get_out: 
		
		MousePointer = VB6.MousePointerConstants.vbDefault
	End Sub
	
	''' <summary>
	''' Plots the two battery rings into picBattery and writes the text report. Graph and ring
	''' sections are produced only in full service mode for devices other than type 47; otherwise
	''' the report holds just the header and list lines. Each ring is read from its pointer onward
	''' and wraps to slot 0, so when the pointer marks the next write the oldest value comes first.
	''' </summary>
	Private Sub DisplayAndSave_ServiceData(ByVal lstPtrInd As Integer, ByVal valuesInd() As Byte, ByVal overflowHappenedInd As Boolean, ByVal lstPtrSpg As Integer, ByVal valuesSpg() As Byte, ByVal overflowHappenedSpg As Boolean, ByVal SVPtr As Integer, ByVal valuesSVE As String, ByVal overflowHappenedSV As Boolean, ByVal cards() As String)
		Dim x As Integer
		Dim y As Integer
		Dim p As String
		Dim X0 As Integer
		Dim Y0 As Integer
		Dim n As Integer
		Dim o As Integer
		Dim evDay As Integer
		Dim j1 As Integer
		Dim k1 As Integer
		Dim evCard As Byte
		Dim evMonth As Integer
		Dim evYear As Integer
		' Type 47 is the ELS Pro; its report stops after the list and no graph is shown.
		Dim isElsPro As Boolean = (hex0(CURRENT_DEVICE_TYPE, 2) = "47")
		
		Me.lblV28.Visible = ELS4PDA_SERVICE And Not isElsPro
		Me.lblV29.Visible = ELS4PDA_SERVICE And Not isElsPro
		Me.lblV32.Visible = ELS4PDA_SERVICE And Not isElsPro
		Me.picBattery.Visible = ELS4PDA_SERVICE And Not isElsPro
		
		If Not isElsPro And ELS4PDA_SERVICE Then
			
			Dim pic As System.Drawing.Bitmap = New System.Drawing.Bitmap(picBattery.Width, picBattery.Height)
			Dim g As System.Drawing.Graphics = Graphics.FromImage(pic)
			
			g.Clear(System.Drawing.Color.LightYellow)
			
			' First pass: 100 indication values starting at lstPtrInd and wrapping past 99, 5
			' pixels apart so they span 500 pixels, joined by grey lines. Example: pointer 40
			' plots slots 40-99, then 0-39.
			n = lstPtrInd
			X0 = -1
			Y0 = -1
			For o = 0 To 100 - 1
				If n > 99 Then n = 0
				j1 = X0
				k1 = Y0
				X0 = o * 5
				Y0 = calcY(valuesInd(n))
				If j1 <> -1 Then
					If k1 <> -1 Then
						g.DrawLine(System.Drawing.Pens.LightGray, j1, k1, X0, Y0)
					End If
				End If
				g.DrawRectangle(System.Drawing.Pens.Black, X0, Y0, 1, 1)
				n = n + 1
			Next 
			' Then the 500 load-voltage values, one pixel apart, starting at lstPtrSpg and
			' wrapping past 499.
			n = lstPtrSpg
			X0 = -1
			Y0 = -1
			For o = 0 To 500 - 1
				If n > 499 Then n = 0
				j1 = X0
				k1 = Y0
				X0 = o
				Y0 = calcY(valuesSpg(n))
				If j1 <> -1 Then
					If k1 <> -1 Then
						g.DrawLine(System.Drawing.Pens.LightGray, j1, k1, X0, Y0)
					End If
				End If
				g.DrawRectangle(System.Drawing.Pens.Red, X0, Y0, 1, 1)
				n = n + 1
			Next 
			' Blue reference lines at values 200, 181 and 175, level with lblV32, lblV29 and
			' lblV28.
			g.DrawLine(System.Drawing.Pens.Blue, 0, calcY(200), picBattery.Width, calcY(200))
			g.DrawLine(System.Drawing.Pens.Blue, 0, calcY(181), picBattery.Width, calcY(181))
			g.DrawLine(System.Drawing.Pens.Blue, 0, calcY(175), picBattery.Width, calcY(175))
			
			' Without overflow a grey vertical line marks the indication pointer at (99 -
			' pointer)*5, so pointer 40 gives x 295; the bottom end uses the pointer clamped to
			' 99.
			If Not overflowHappenedInd Then
				n = lstPtrInd
				If n > 99 Then n = 99
				g.DrawLine(Pens.Gray, (99 - lstPtrInd) * 5, 0, (99 - n) * 5, picBattery.Height)
			End If
			' The points are drawn again after the lines so that no line covers them.
			n = lstPtrInd
			X0 = -1
			Y0 = -1
			For o = 0 To 100 - 1
				If n > 99 Then n = 0
				j1 = X0
				k1 = Y0
				X0 = o * 5
				Y0 = calcY(valuesInd(n))
				g.DrawRectangle(Pens.Black, X0, Y0, 1, 1)
				n = n + 1
			Next 
			' Without overflow a red vertical line marks the load-voltage pointer at x = 499 -
			' pointer.
			If Not overflowHappenedSpg Then
				n = lstPtrSpg
				If n > 499 Then n = 499
				g.DrawLine(Pens.Red, 499 - lstPtrSpg, 0, 499 - lstPtrSpg, picBattery.Height)
			End If
			n = lstPtrSpg
			X0 = -1
			Y0 = -1
			For o = 0 To 500 - 1
				If n > 499 Then n = 0
				j1 = X0
				k1 = Y0
				X0 = o
				Y0 = calcY(valuesSpg(n))
				g.DrawRectangle(Pens.Red, X0, Y0, 1, 1)
				n = n + 1
			Next 
			
			' The finished bitmap is copied into the picture box before the Graphics object is
			' disposed.
			picBattery.Image = New Bitmap(pic)
			pic = Nothing
			g.Dispose()
			g = Nothing
			
		End If
		
		'Automatischer Bericht wird erstellt
		Try 
			' The report path is WorkingDir plus type and serial in hex; the name
			' CreateCopyFileNameIfExists returns for extension txt is the one written and listed.
			p = WorkingDir & hex0(CURRENT_DEVICE_TYPE, 2) & "-" & hex0(CURRENT_DEVICE_NUMBER, 8)
			p = CreateCopyFileNameIfExists(p, "txt")
			
			n = FreeFile()
			FileOpen(n, p, OpenMode.Output)
			If LG_GR Then
				PrintLine((n), "------------------------------")
				PrintLine((n), "Automatisch erstellter Bericht")
				PrintLine((n), "Tool: ELSmobile")
				PrintLine((n), "Datum/Uhrzeit: " & CStr(Now))
				PrintLine((n), "------------------------------")
			Else
				PrintLine((n), "------------------------------")
				PrintLine((n), "Automatically generated report")
				PrintLine((n), "Tool: ELSmobile")
				PrintLine((n), "Date/Time: " & CStr(Now))
				PrintLine((n), "------------------------------")
			End If
			' Every list line goes into the file, so the report holds everything the user saw on
			' screen.
			For y = 0 To lstService.Items.Count - 1
				PrintLine((n), VB6.GetItemString(lstService, y))
			Next 
			' Light mode or an ELS Pro ends here with header and list only; the file is closed and
			' success shown, and the file-name lines at the end are not added to the list.
			If Not ELS4PDA_SERVICE Or isElsPro Then
				FileClose(n)
				If LG_GR Then
					MsgBox1("Bericht erfolgreich erstellt.")
				Else
					MsgBox1("Report generated successfully.")
				End If
				Exit Sub
			End If
			If LG_GR Then
				PrintLine((n), "------------------------------")
				PrintLine((n), "Lastspannungswerte Indikationspulse in [mV]:")
			Else
				PrintLine((n), "------------------------------")
				PrintLine((n), "Load voltage values 'indication pulses' in [mV]:")
			End If
			' Values are printed from the pointer onward; times 16 gives mV, so 175 prints 2800.
			' When the index wraps and the ring has not overflowed, a marker line is printed at
			' the wrap point.
			x = lstPtrInd
			For j1 = 0 To 99
				If x > 99 Then
					x = 0
					If Not overflowHappenedInd Then
						If LG_GR Then
							PrintLine((n), "#ab hier folgen tatsächliche Ereignisse")
						Else
							PrintLine((n), "#from here follow actual events")
						End If
					End If
				End If
				PrintLine((n), CStr(valuesInd(x) * 16))
				x = x + 1
			Next 
			If LG_GR Then
				PrintLine((n), "------------------------------")
				PrintLine((n), "Lastspannungswerte Lastspannung in [mV]:")
			Else
				PrintLine((n), "------------------------------")
				PrintLine((n), "Load voltage values 'Load voltage' in [mV]:")
			End If
			' Same scheme for the 500 load-voltage values, wrapping past 499.
			x = lstPtrSpg
			For j1 = 0 To 499
				If x > 499 Then
					x = 0
					If Not overflowHappenedSpg Then
						If LG_GR Then
							PrintLine((n), "#ab hier folgen tatsächliche Ereignisse")
						Else
							PrintLine((n), "#from here follow actual events")
						End If
					End If
				End If
				PrintLine((n), CStr(valuesSpg(x) * 16))
				x = x + 1
			Next 
			' The event section needs a pointer other than -1 and an event string; -1 means no
			' event pointer was read.
			If SVPtr <> -1 Then
				If valuesSVE <> vbNullString Then
					If LG_GR Then
						PrintLine((n), "------------------------------")
						PrintLine((n), "Service-Karten:")
						For o = 0 To 2
							' Each card line is its first byte, a dot, then bytes 1 to 4 as eight
							' hex digits.
							PrintLine((n), "Karte " & CStr(o) & ": " & hex0(dllMIDB(cards(o), 0), 2) & "." & hex0(dllMIDB(cards(o), 1), 2) & hex0(dllMIDB(cards(o), 2), 2) & hex0(dllMIDB(cards(o), 3), 2) & hex0(dllMIDB(cards(o), 4), 2))
						Next 
						PrintLine((n), "------------------------------")
						PrintLine((n), "Service-Events:")
					Else
						PrintLine((n), "------------------------------")
						PrintLine((n), "Service cards:")
						For o = 0 To 2
							PrintLine((n), "Card " & CStr(o) & ": " & hex0(dllMIDB(cards(o), 0), 2) & "." & hex0(dllMIDB(cards(o), 1), 2) & hex0(dllMIDB(cards(o), 2), 2) & hex0(dllMIDB(cards(o), 3), 2) & hex0(dllMIDB(cards(o), 4), 2))
						Next 
						PrintLine((n), "------------------------------")
						PrintLine((n), "Service events:")
					End If
					x = SVPtr
					If LG_GR Then
						PrintLine((n), "Karte;Jahr;Monat;Tag;")
					Else
						PrintLine((n), "Card;Year;Month;Day;")
					End If
					For j1 = 0 To 119
						If x > 119 Then
							x = 0
							If Not overflowHappenedSV Then
								If LG_GR Then
									PrintLine((n), "#ab hier folgen tatsächliche Ereignisse")
								Else
									PrintLine((n), "#from here follow actual events")
								End If
							End If
						End If
						' Each event is three bytes. Byte 0 is the card; day is the top five bits
						' of byte 1; month is the low three bits of byte 1 times 2 plus the top
						' bit of byte 2; year is bits 1-5 of byte 2 plus 2000. Example: byte 1 =
						' 122 gives day 15 and 2*2 = 4, and byte 2 = 149 adds 1 for month 5 and
						' gives (149 And 62)\2 = 10 years.
						evCard = dllMIDB(valuesSVE, x * 3)
						evDay = dllMIDB(valuesSVE, x * 3 + 1) \ 8
						evMonth = (dllMIDB(valuesSVE, x * 3 + 1) And 7) * 2 Or (dllMIDB(valuesSVE, x * 3 + 2) And 128) \ 128
						evYear = (dllMIDB(valuesSVE, x * 3 + 2) And 62) \ 2 + 2000
						PrintLine((n), CStr(evCard) & ";" & CStr(evYear) & ";" & CStr(evMonth) & ";" & CStr(evDay) & ";")
						x = x + 1
					Next 
				End If
			End If
			PrintLine((n), "------------------------------")
			' After the closing rule the file is closed, and file name and WorkingDir0 are added
			' to the list before the success message.
			FileClose(n)
			If LG_GR Then
				AddToList("Bericht wurde gespeichert.")
				p = ExtractFileName(p)
				AddToList("Datei: " & p)
				AddToList("Pfad: " & WorkingDir0)
				MsgBox1("Bericht erfolgreich erstellt.")
			Else
				AddToList("Report has been recorded.")
				p = ExtractFileName(p)
				AddToList("File: " & p)
				AddToList("Path: " & WorkingDir0)
				MsgBox1("Report generated successfully.")
			End If
		Catch e1 As Exception
			' Any error while building or writing the file is shown with Err.Number and its
			' message; the list keeps the lines already added.
			p = "Error: " & CStr(Err.Number) & " - " & e1.Message
			MsgBox1(p, MsgBoxStyle.Exclamation)
		End Try
		
	End Sub
	
	
	''' <summary>
	''' Appends a line to lstService and scrolls to it. Lines flagged NotIfServiceReportLight are
	''' dropped unless ELS4PDA_SERVICE is on; DoEvents lets the list repaint during long device
	''' reads.
	''' </summary>
	Private Sub AddToList(ByVal log_text As String, Optional ByVal NotIfServiceReportLight As Boolean = False)
		
		If Not ELS4PDA_SERVICE Then
			If NotIfServiceReportLight Then
				Exit Sub
			End If
		End If
		Me.lstService.Items.Add(log_text)
		DoEvents()
		Me.lstService.ListIndex = Me.lstService.ListCount - 1
		
	End Sub
	
	''' <summary>
	''' Maps a raw voltage byte to a y pixel in picBattery: the value is clamped to 156-212 and
	''' inverted as 2*(56 - (value - 156)). So 212 gives 0 (top), 200 gives 24, 181 gives 62, 175
	''' gives 74, and 156 or below gives 112.
	''' </summary>
	Private Function calcY(ByVal value As Integer) As Integer
		If value > 212 Then value = 212
		If value < 156 Then value = 156
		value = value - 156
		calcY = 2 * (56 - value)
	End Function
	
	''' <summary>
	''' Warns about resetting battery data the first time the box is ticked; BatteryResetInfoDone is
	''' set before the question, so unticking on No re-enters this handler without a second prompt,
	''' and later ticks are not asked again.
	''' </summary>
	Private Sub chkResetBattery_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkResetBattery.CheckedChanged
		Dim info As String
		
		If Not BatteryResetInfoDone Then
			If chkResetBattery.Checked Then
				BatteryResetInfoDone = True
				
				If LG_GR Then
					info = "HINWEIS: Die Batteriedaten dürfen nur dann zurückgesetzt werden, wenn zuvor eine neue Batterie eingesetzt wurde.! "
					info = info & "Andernfalls werden die Batteriedaten einer gebrauchten Batterie auf die Werte einer neuen Batterie gesetzt. "
					info = info & "Dies führt zu falschen Batteriedaten im System." & vbCrLf
					info = info & "(INFO: Batteriedaten werden mit Ausführen der Funktion [Bericht erstellen] zurückgesetzt)" & vbCrLf & vbCrLf
					info = info & "Möchten Sie diese Funktion wirklich aktivieren.?"
				Else
					info = "INFO: The battery data may be reset only if the battery was previously changed.! "
					info = info & "Otherwise, the battery data of a used battery are set to the values of a new battery "
					info = info & "This leads to incorrect battery information in the System " & vbCrLf
					info = info & "(INFO: The battery data will be reseted while executing [Service report])" & vbCrLf & vbCrLf
					info = info & "Do you really want to activate this function.?"
				End If
				If MsgBox1(info, MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2 Or MsgBoxStyle.YesNo) = MsgBoxResult.No Then
					chkResetBattery.Checked = False
				End If
			End If
		End If
	End Sub
End Class
