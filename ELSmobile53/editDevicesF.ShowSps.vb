' Fills the device-editing form with the stored controller and protocol settings of device
' ID2edit, choosing what to show from the type code that ELS_DBgetELSdevice returns. Type 21 and
' types 50, 52 and 54 show the SPS frame: a configuration number, up to five time parameters built
' from byte pairs, and a list of configurations 1 to 32 filtered by what ELS_getSPSinfo returns.
' Types 33, 34, 64, 65, 71, 73, 75, 77 and 79 show the protocol frame instead, mapping single
' bytes of the device info string and of a second device record onto combo entries by their item
' data. Whenever a stored value matches no entry, a default entry is selected and the caller's
' NeedToSave flag is raised. The form-level flag showSpsActive makes a nested call return at once
' while the form is being filled.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class editDevicesF
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Loads the current device into the form. preloadSPSNum, when non-zero, replaces the stored
	''' SPS configuration number. NeedToSave is only ever set to True here and never cleared, so the
	''' caller must reset it beforehand and read it afterwards to learn whether a substituted
	''' default now differs from what is stored.
	''' </summary>
	Private Sub show_sps(ByVal preloadSPSNum As Byte, ByRef NeedToSave As Boolean)
		
		Dim SPSnum As Byte
		Dim param1, param2, param3, param4, param5, param6, param7, param8, param9, param10 As Byte
		Dim SerialNumber As Integer
		Dim NetSps1, NetSps2, NetSps3, NetSps4, NetSps5, NetSps6 As Byte
		
		Dim i, n As Integer
		Dim myELStype As Byte
		Dim prodInfo As String
		Dim bitz, AktMode As Byte
		Dim isElsPro As Boolean
		
		Dim bitZ0_7, bitZ8_15 As Integer
		Dim new2ndPin As Boolean
		
		Dim SpsPrelNum As Integer
		Dim SpsPrelLastEntry As Integer
		Dim SpsModus As Byte
		Dim DbMode As Byte
		
		Dim tempS, tempP As String
		' Re-entry guard: a call made while another is still filling the form returns without
		' touching anything. The flag is cleared only at the very end of the method.
		If showSpsActive Then Exit Sub
		showSpsActive = True
		' The database mode is read once and used by both the protocol branch and the type-54
		' branch to build the mode label.
		DbMode = DLL_DECLARES.DB_GetDbMode
		
		' Text buffers are created at fixed lengths (32, 41, 21 and 20 characters) filled with
		' dllChr(0) before the ELS_ calls write into them. tempS is read byte by byte through
		' dllMID further down.
		Dim tempSPSname As String = New String(dllChr(0), 32)
		
		prodInfo = New String(dllChr(0), 41)
		tempS = New String(dllChr(0), 21)
		tempP = New String(dllChr(0), 32)
		
		Dim sText0 As String = New String(dllChr(0), 20)
		Dim sText1 As String = New String(dllChr(0), 20)
		Dim sText2 As String = New String(dllChr(0), 20)
		Dim sText3 As String = New String(dllChr(0), 20)
		' A zero return means the device record could not be read. In that case no control is
		' changed, and only the guard flag is reset.
		If ELS_DBgetELSdevice(ID2edit, myELStype, SerialNumber, prodInfo, tempS) <> 0 Then
			Select Case myELStype
				' Type 71 hides the battery-save checkbox here. The protocol branch below makes it
				' visible again when the stored byte says battery saving is on.
				Case 71
					isElsPro = True
					Me.chkBattSaveMode.Visible = False
				Case Else
					Me.chkBattSaveMode.Visible = True
			End Select
			ELS_readSPSconfig(ID2edit, NetSps1, NetSps2, NetSps3, NetSps4, NetSps5, NetSps6, param1, param2, param3, param4, param5, param6, param7, param8, param9, param10)
			' A non-zero preload number overrides the configuration number read from the device,
			' so the name lookup and the selection below follow the preloaded configuration.
			If preloadSPSNum <> 0 Then NetSps1 = preloadSPSNum
			' Visibility and red highlighting are reset before the type switch, so markings left
			' from a previously shown device do not carry over to this one.
			LAB_Modus2.Visible = False
			
			FRA_PROT.Visible = False
			FRA_Sps.Visible = False
			
			TXT_Extended.ForeColor = System.Drawing.Color.Black
			
			LAB_Modus.ForeColor = System.Drawing.Color.Black
			LAB_Modus2.ForeColor = System.Drawing.Color.Black
			
			Select Case myELStype
				Case 21
					FRA_Sps.Visible = True
					TXT_SpsConfigNum.Text = CStr(NetSps1)
					' Looks up the current configuration by number. A positive result supplies its
					' name in tempP, the five enable flags NetSps2 to NetSps6 and the four label
					' texts.
					If ELS_getSPSinfo(NetSps1, tempP, NetSps2, NetSps3, NetSps4, NetSps5, NetSps6, sText0, sText1, sText2, sText3) > 0 Then
						LAB_TimeParameter1.Text = RTrim(Mid(sText0, 1, 20))
						LAB_TimeParameter2.Text = RTrim(Mid(sText1, 1, 20))
						LAB_TimeParameter3.Text = RTrim(Mid(sText2, 1, 20))
						LAB_TimeParameter4.Text = RTrim(Mid(sText3, 1, 20))
					Else
						' A failed lookup with number 255 is shown as configuration 0, and all
						' five enable flags are zeroed so that every time field is disabled below.
						' With any other failing number the flags keep whatever values they
						' already hold.
						If NetSps1 = 255 Then
							TXT_SpsConfigNum.Text = "0"
							NetSps2 = 0
							NetSps3 = 0
							NetSps4 = 0
							NetSps5 = 0
							NetSps6 = 0
						End If
						LAB_TimeParameter1.Text = t(200)
						LAB_TimeParameter2.Text = t(201)
						LAB_TimeParameter3.Text = t(202)
						LAB_TimeParameter4.Text = t(203)
					End If
					
					' Each time field is enabled only when its flag is non-zero. Its value is a
					' big-endian 16-bit number from two parameter bytes, divided by 10 with
					' integer division. For example, param1 = 1 and param2 = 44 give 300, which is
					' shown as 30. When disabled, the field shows "-".
					If NetSps2 > 0 Then
						TXT_TimeParameter1.Enabled = True
						TXT_TimeParameter1.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						TXT_TimeParameter1.Text = CStr((256 * param1 + param2) \ 10)
					Else
						TXT_TimeParameter1.Enabled = False
						TXT_TimeParameter1.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter1.Text = "-"
					End If
					If NetSps3 > 0 Then
						TXT_TimeParameter2.Enabled = True
						TXT_TimeParameter2.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						TXT_TimeParameter2.Text = CStr((256 * param3 + param4) \ 10)
					Else
						TXT_TimeParameter2.Enabled = False
						TXT_TimeParameter2.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter2.Text = "-"
					End If
					If NetSps4 > 0 Then
						TXT_TimeParameter3.Enabled = True
						TXT_TimeParameter3.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						TXT_TimeParameter3.Text = CStr((256 * param5 + param6) \ 10)
					Else
						TXT_TimeParameter3.Enabled = False
						TXT_TimeParameter3.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter3.Text = "-"
					End If
					If NetSps5 > 0 Then
						TXT_TimeParameter4.Enabled = True
						TXT_TimeParameter4.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						TXT_TimeParameter4.Text = CStr((256 * param7 + param8) \ 10)
					Else
						TXT_TimeParameter4.Enabled = False
						TXT_TimeParameter4.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter4.Text = "-"
					End If
					' The fifth field shows param10 directly as a single byte. param9 is not shown
					' in this branch.
					If NetSps6 > 0 Then
						TXT_TimeParameter5.Enabled = True
						TXT_TimeParameter5.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						TXT_TimeParameter5.Text = CStr(param10)
					Else
						TXT_TimeParameter5.Enabled = False
						TXT_TimeParameter5.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter5.Text = "-"
					End If
					
					' These time fields must be filled before this loop runs, because each
					' ELS_getSPSinfo call inside it overwrites NetSps2 to NetSps6.
					CMB_SpsSelect.Items.Clear()
					' Entry 0 is a "-" placeholder with item data -1. It stays selected when no
					' listed configuration has the current name.
					SpsPrelNum = CMB_SpsSelect.Items.Add(New VB6.ListBoxItem("-", -1))
					For SPSnum = 1 To 32
						' In this branch only configurations for which ELS_getSPSinfo returns
						' exactly 1 are listed. The current one is found by comparing the full
						' 32-character name buffer with tempP.
						If ELS_getSPSinfo(SPSnum, tempSPSname, NetSps2, NetSps3, NetSps4, NetSps5, NetSps6, sText0, sText1, sText2, sText3) = 1 Then
							SpsPrelLastEntry = CMB_SpsSelect.Items.Add(New VB6.ListBoxItem(Mid(tempSPSname, 1, 32), CInt(SPSnum)))
							If tempSPSname = tempP Then SpsPrelNum = SpsPrelLastEntry
						End If
					Next SPSnum
					' The placeholder guarantees at least one entry, so SpsPrelNum always points
					' at a valid index.
					n = CMB_SpsSelect.Items.Count
					If n > 0 Then
						If SpsPrelNum < n Then
							CMB_SpsSelect.SelectedIndex = SpsPrelNum
						End If
					End If
					
				Case 33, 34
					
					' Each combo is matched against one byte of the device info string (positions
					' 10, 11, 12, 17 and 18) by item data. A byte that matches no entry selects
					' entry 0 and marks the record as needing to be saved.
					bitz = dllMID(tempS, 10)
					n = CMB_CouplingTime.Items.Count
					If n > 0 Then
						CMB_CouplingTime.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_CouplingTime, i) = bitz Then
								CMB_CouplingTime.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_CouplingTime.SelectedIndex = -1 Then
							CMB_CouplingTime.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 11)
					n = CMB_FreeOpenTZ.Items.Count
					If n > 0 Then
						CMB_FreeOpenTZ.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_FreeOpenTZ, i) = bitz Then
								CMB_FreeOpenTZ.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_FreeOpenTZ.SelectedIndex = -1 Then
							CMB_FreeOpenTZ.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 12)
					n = cbSpecialFunction.Items.Count
					If n > 0 Then
						cbSpecialFunction.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(Me.cbSpecialFunction, i) = bitz Then
								cbSpecialFunction.SelectedIndex = i
								Exit For
							End If
						Next i
						If cbSpecialFunction.SelectedIndex = -1 Then
							cbSpecialFunction.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 17)
					n = CMB_OverrideTZ1.Items.Count
					If n > 0 Then
						CMB_OverrideTZ1.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_OverrideTZ1, i) = bitz Then
								CMB_OverrideTZ1.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_OverrideTZ1.SelectedIndex = -1 Then
							CMB_OverrideTZ1.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 18)
					n = CMB_OverrideTZ2.Items.Count
					If n > 0 Then
						CMB_OverrideTZ2.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_OverrideTZ2, i) = bitz Then
								CMB_OverrideTZ2.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_OverrideTZ2.SelectedIndex = -1 Then
							CMB_OverrideTZ2.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					' The battery-save checkbox is checked only when byte 19 equals 2. Any other
					' value unchecks it.
					bitz = dllMID(tempS, 19)
					Select Case bitz
						Case 2
							chkBattSaveMode.CheckState = System.Windows.Forms.CheckState.Checked
						Case Else
							
							chkBattSaveMode.CheckState = System.Windows.Forms.CheckState.Unchecked
					End Select
					
					bitz = dllMID(tempS, 20)
					Select Case DbMode
						
						Case 0 ' mixed
							LAB_Modus.Text = t(525) & ": " & t(526)
							
						Case 1 ' Strictly Bus
							LAB_Modus.Text = t(525) & ": " & t(527)
							
						Case 2 ' Strictly GSM
							LAB_Modus.Text = t(525) & ": " & t(528)
							
						Case Else
							LAB_Modus.Text = t(525) & ": <Unknown DbMode: " & CStr(DbMode) & ".!>"
					End Select
					
					' In bus-only or GSM-only mode, bytes 5 to 7 form a 24-bit value and bytes 8
					' and 9 a 16-bit value. Bytes FF FF 42 followed by FF FF set the marker, which
					' shows the serial-number tag with its first two characters replaced by "42".
					' For example, "1234567" becomes "4234567". Both the field and the mode label
					' turn red.
					If DbMode > 0 Then
						bitZ0_7 = dllMID(tempS, 5) * 65536 + dllMID(tempS, 6) * 256 + dllMID(tempS, 7)
						bitZ8_15 = dllMID(tempS, 8) * 256 + dllMID(tempS, 9)
						new2ndPin = (bitZ0_7 = &HFFFF42) And (bitZ8_15 = 65535)
						If new2ndPin Then
							TXT_Extended.Text = "42" & Mid(TXT_SerialNumber.Tag, 3)
							TXT_Extended.ForeColor = System.Drawing.Color.Red
							LAB_Modus.Text = Format2(t(525) & ": " & t(526), t(17) & "-" & LAB_Modus.Text)
							LAB_Modus.ForeColor = System.Drawing.Color.Red
						End If
					End If
					
	
					' Second device record: index 0 gates which options are enabled, index 1 holds
					' the depassivation number and index 2 the office time zone.
					Dim cfgBitz(9) As Byte ' (Bit 0 =#1; Bit 1 =#2)
					ELS_DBgetELSdevice2(ID2edit, cfgBitz(0))
					
					bitz = cfgBitz(2)
					' An office time-zone value outside 1 to 32 is treated as 32. If no entry
					' carries that value, this branch falls back to the last entry, not the first.
					' The chosen index is kept in Tag.
					If bitz < 1 OrElse bitz > 32 Then bitz = 32
					n = cbOfficeTZ.Items.Count
					If n > 0 Then
						cbOfficeTZ.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(Me.cbOfficeTZ, i) = bitz Then
								cbOfficeTZ.SelectedIndex = i
								Exit For
							End If
						Next i
						If cbOfficeTZ.SelectedIndex = -1 Then
							cbOfficeTZ.SelectedIndex = (n - 1)
							NeedToSave = True
						End If
						cbOfficeTZ.Tag = cbOfficeTZ.SelectedIndex
					End If
					
					' Office time-zone selection is enabled only when the first byte of the second
					' record is at least &H33.
					If cfgBitz(0) >= &H33 Then
						lblOfficeTZ.Enabled = True
						cbOfficeTZ.Enabled = True
					Else
						lblOfficeTZ.Enabled = False
						cbOfficeTZ.Enabled = False
					End If
					
					' DEPASSIVE
					bitz = cfgBitz(1)
					bitz = 255 ' PASSIVE
					n = CMB_DepassivNo.Items.Count
					If n > 0 Then
						CMB_DepassivNo.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(Me.CMB_DepassivNo, i) = bitz Then
								CMB_DepassivNo.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_DepassivNo.SelectedIndex = -1 Then
							CMB_DepassivNo.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
	
					' For types 33 and 34 the depassivation selector is always shown disabled.
					LAB_DepassivNo.Enabled = False
					CMB_DepassivNo.Enabled = False
					
					FRA_PROT.Visible = True
					
				Case 50, 52, 54 ' 42, ActEco42, 260+42, 280+42
					
					FRA_Sps.Visible = True
					
					' Only type 54 shows the second mode label. Its marker check reads bytes 16 to
					' 18 and 19 to 20 of the info string, not 5 to 9.
					If myELStype = 54 Then ' 280+42
						LAB_Modus2.Visible = True
						Select Case DbMode
							Case 0 ' mixed
								LAB_Modus2.Text = t(525) & ": " & t(526)
								
							Case 1 ' Strictly Bus
								LAB_Modus2.Text = t(525) & ": " & t(527)
								
							Case 2 ' Strictly GSM
								LAB_Modus2.Text = t(525) & ": " & t(528)
								
							Case Else
								LAB_Modus2.Text = t(525) & ": <Unknown DbMode: " & CStr(DbMode) & ".!>"
						End Select
						
						If DbMode > 0 Then
							bitZ0_7 = dllMID(tempS, 16) * 65536 + dllMID(tempS, 17) * 256 + dllMID(tempS, 18)
							bitZ8_15 = dllMID(tempS, 19) * 256 + dllMID(tempS, 20)
							new2ndPin = (bitZ0_7 = &HFFFF42) And (bitZ8_15 = 65535)
							If new2ndPin Then
								TXT_Extended.Text = "42" & Mid(TXT_SerialNumber.Tag, 3)
								TXT_Extended.ForeColor = System.Drawing.Color.Red
								LAB_Modus.Text = Format2(t(525) & ": " & t(526), t(17) & "-" & LAB_Modus.Text)
								LAB_Modus.ForeColor = System.Drawing.Color.Red
							End If
						End If
						
					End If
					
					TXT_SpsConfigNum.Text = CStr(NetSps1)
					If ELS_getSPSinfo(NetSps1, tempP, NetSps2, NetSps3, NetSps4, NetSps5, NetSps6, sText0, sText1, sText2, sText3) > 0 Then
						LAB_TimeParameter1.Text = RTrim(Mid(sText0, 1, 20))
						LAB_TimeParameter2.Text = RTrim(Mid(sText1, 1, 20))
						LAB_TimeParameter3.Text = RTrim(Mid(sText2, 1, 20))
						LAB_TimeParameter4.Text = RTrim(Mid(sText3, 1, 20))
					Else
						If NetSps1 = 255 Then
							TXT_SpsConfigNum.Text = "0"
							NetSps2 = 0
							NetSps3 = 0
							NetSps4 = 0
							NetSps5 = 0
							NetSps6 = 0
						End If
						LAB_TimeParameter1.Text = t(200)
						LAB_TimeParameter2.Text = t(201)
						LAB_TimeParameter3.Text = t(202)
						LAB_TimeParameter4.Text = t(203)
					End If
					
					If NetSps2 > 0 Then
						TXT_TimeParameter1.Enabled = True
						TXT_TimeParameter1.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						' A flag equal to 1 shows the raw 16-bit value without dividing by 10. For
						' example, 1 and 44 show 300 rather than 30. Any other non-zero flag
						' divides by 10, as in the type-21 branch.
						If NetSps2 = 1 Then
							TXT_TimeParameter1.Text = CStr(256 * param1 + param2)
						Else
							TXT_TimeParameter1.Text = CStr((256 * param1 + param2) \ 10)
						End If
					Else
						TXT_TimeParameter1.Enabled = False
						TXT_TimeParameter1.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter1.Text = "-"
					End If
					If NetSps3 > 0 Then
						TXT_TimeParameter2.Enabled = True
						TXT_TimeParameter2.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						If NetSps3 = 1 Then
							TXT_TimeParameter2.Text = CStr(256 * param3 + param4)
						Else
							TXT_TimeParameter2.Text = CStr((256 * param3 + param4) \ 10)
						End If
					Else
						TXT_TimeParameter2.Enabled = False
						TXT_TimeParameter2.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter2.Text = "-"
					End If
					If NetSps4 > 0 Then
						TXT_TimeParameter3.Enabled = True
						TXT_TimeParameter3.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						If NetSps4 = 1 Then
							TXT_TimeParameter3.Text = CStr(256 * param5 + param6)
						Else
							TXT_TimeParameter3.Text = CStr((256 * param5 + param6) \ 10)
						End If
					Else
						TXT_TimeParameter3.Enabled = False
						TXT_TimeParameter3.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter3.Text = "-"
					End If
					If NetSps5 > 0 Then
						TXT_TimeParameter4.Enabled = True
						TXT_TimeParameter4.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						If NetSps5 = 1 Then
							TXT_TimeParameter4.Text = CStr(256 * param7 + param8)
						Else
							TXT_TimeParameter4.Text = CStr((256 * param7 + param8) \ 10)
						End If
					Else
						TXT_TimeParameter4.Enabled = False
						TXT_TimeParameter4.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter4.Text = "-"
					End If
					If NetSps6 > 0 Then
						TXT_TimeParameter5.Enabled = True
						TXT_TimeParameter5.BackColor = System.Drawing.ColorTranslator.FromOle(15461355)
						TXT_TimeParameter5.Text = CStr(param10)
					Else
						TXT_TimeParameter5.Enabled = False
						TXT_TimeParameter5.BackColor = System.Drawing.ColorTranslator.FromOle(5987163)
						TXT_TimeParameter5.Text = "-"
					End If
					
					CMB_SpsSelect.Items.Clear()
					SpsPrelNum = CMB_SpsSelect.Items.Add(New VB6.ListBoxItem("-", -1))
					' Each of these types lists only the configurations whose ELS_getSPSinfo
					' result equals its mode: 2 for type 50, 3 for type 52 and 4 for type 54.
					Select Case myELStype
						Case 50 ' 42, ActEco42
							SpsModus = 2
						Case 52 ' 260+42
							SpsModus = 3
						Case 54 ' 280+42
							SpsModus = 4
					End Select
					
					For SPSnum = 1 To 32
						If ELS_getSPSinfo(SPSnum, tempSPSname, NetSps2, NetSps3, NetSps4, NetSps5, NetSps6, sText0, sText1, sText2, sText3) = SpsModus Then
							SpsPrelLastEntry = CMB_SpsSelect.Items.Add(New VB6.ListBoxItem(Mid(tempSPSname, 1, 32), CInt(SPSnum)))
							If tempSPSname = tempP Then SpsPrelNum = SpsPrelLastEntry
						End If
					Next SPSnum
					n = CMB_SpsSelect.Items.Count
					If n > 0 Then
						If SpsPrelNum < n Then
							CMB_SpsSelect.SelectedIndex = SpsPrelNum
						End If
					End If
					
				' Same byte-to-combo mapping as for types 33 and 34, with a NeedToSave fallback to
				' entry 0 for each unmatched byte.
				Case 64, 65, 71, 73, 75, 77, 79
					
					bitz = dllMID(tempS, 10)
					n = CMB_CouplingTime.Items.Count
					If n > 0 Then
						CMB_CouplingTime.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_CouplingTime, i) = bitz Then
								CMB_CouplingTime.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_CouplingTime.SelectedIndex = -1 Then
							CMB_CouplingTime.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 11)
					n = CMB_FreeOpenTZ.Items.Count
					If n > 0 Then
						CMB_FreeOpenTZ.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_FreeOpenTZ, i) = bitz Then
								CMB_FreeOpenTZ.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_FreeOpenTZ.SelectedIndex = -1 Then
							CMB_FreeOpenTZ.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 12)
					n = cbSpecialFunction.Items.Count
					If n > 0 Then
						cbSpecialFunction.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(Me.cbSpecialFunction, i) = bitz Then
								cbSpecialFunction.SelectedIndex = i
								Exit For
							End If
						Next i
						If cbSpecialFunction.SelectedIndex = -1 Then
							cbSpecialFunction.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 17)
					n = CMB_OverrideTZ1.Items.Count
					If n > 0 Then
						CMB_OverrideTZ1.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_OverrideTZ1, i) = bitz Then
								CMB_OverrideTZ1.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_OverrideTZ1.SelectedIndex = -1 Then
							CMB_OverrideTZ1.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 18)
					n = CMB_OverrideTZ2.Items.Count
					If n > 0 Then
						CMB_OverrideTZ2.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(CMB_OverrideTZ2, i) = bitz Then
								CMB_OverrideTZ2.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_OverrideTZ2.SelectedIndex = -1 Then
							CMB_OverrideTZ2.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					bitz = dllMID(tempS, 19)
					Select Case bitz
						' Checked battery saving also re-shows the checkbox, undoing the earlier
						' hiding for type 71.
						Case 2
							chkBattSaveMode.CheckState = System.Windows.Forms.CheckState.Checked
							chkBattSaveMode.Visible = True
						Case Else
							chkBattSaveMode.CheckState = System.Windows.Forms.CheckState.Unchecked
					End Select
					
					bitz = dllMID(tempS, 20)
					AktMode = dllMID(tempS, 1)
					Select Case DbMode
						
						Case 0 ' mixed
							LAB_Modus.Text = t(525) & ": " & t(526)
							
						Case 1 ' Strictly Bus
							LAB_Modus.Text = t(525) & ": " & t(527)
							
						Case 2 ' Strictly GSM
							LAB_Modus.Text = t(525) & ": " & t(528)
							
						Case Else
							LAB_Modus.Text = t(525) & ": <Unknown DbMode: " & CStr(DbMode) & ".!>"
					End Select
					
					If DbMode > 0 Then
						bitZ0_7 = dllMID(tempS, 5) * 65536 + dllMID(tempS, 6) * 256 + dllMID(tempS, 7)
						bitZ8_15 = dllMID(tempS, 8) * 256 + dllMID(tempS, 9)
						new2ndPin = (bitZ0_7 = &HFFFF42) And (bitZ8_15 = 65535)
						' For type 64 the mode label is marked red whenever the mode is not mixed,
						' even without the marker bytes. The serial field changes only when the
						' marker bytes match.
						If new2ndPin OrElse myELStype = 64 Then
							If new2ndPin Then
								TXT_Extended.Text = "42" & Mid(TXT_SerialNumber.Tag, 3)
								TXT_Extended.ForeColor = System.Drawing.Color.Red
							End If
							LAB_Modus.Text = Format2(t(525) & ": " & t(526), t(17) & "-" & LAB_Modus.Text)
							LAB_Modus.ForeColor = System.Drawing.Color.Red
						End If
					End If
					
					Dim cfgBitz(9) As Byte ' (Bit 0 =#1; Bit 1 =#2)
					ELS_DBgetELSdevice2(ID2edit, cfgBitz(0))
					
					' DEPASSIVE
					bitz = cfgBitz(1)
					' When the first byte of the second record is below 37, the depassivation
					' value is replaced by 255 before matching. The selector is also disabled in
					' that case.
					If cfgBitz(0) < 37 Then bitz = 255 ' PASSIVE
					n = CMB_DepassivNo.Items.Count
					If n > 0 Then
						CMB_DepassivNo.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(Me.CMB_DepassivNo, i) = bitz Then
								CMB_DepassivNo.SelectedIndex = i
								Exit For
							End If
						Next i
						If CMB_DepassivNo.SelectedIndex = -1 Then
							CMB_DepassivNo.SelectedIndex = 0
							NeedToSave = True
						End If
					End If
					
					If cfgBitz(0) >= 37 Then
						LAB_DepassivNo.Enabled = True
						CMB_DepassivNo.Enabled = True
					Else
						LAB_DepassivNo.Enabled = False
						CMB_DepassivNo.Enabled = False
					End If
					
					' OfficeTZ:
					bitz = cfgBitz(2)
					' Values outside 1 to 32 become 32. Unlike the type-33/34 branch, an unmatched
					' value here selects entry 0. The index is stored in Tag.
					If bitz < 1 OrElse bitz > 32 Then bitz = 32
					n = cbOfficeTZ.Items.Count
					If n > 0 Then
						cbOfficeTZ.SelectedIndex = -1
						For i = 0 To n - 1
							If VB6.GetItemData(Me.cbOfficeTZ, i) = bitz Then
								cbOfficeTZ.SelectedIndex = i
								Exit For
							End If
						Next i
						If cbOfficeTZ.SelectedIndex = -1 Then
							cbOfficeTZ.SelectedIndex = 0
							NeedToSave = True
						End If
						cbOfficeTZ.Tag = cbOfficeTZ.SelectedIndex
					End If
					
					' In this branch the office time-zone selector is enabled only for type 71,
					' whatever the record bytes say.
					Select Case myELStype
						
						Case 71
							lblOfficeTZ.Enabled = True
							cbOfficeTZ.Enabled = True
						Case Else
							lblOfficeTZ.Enabled = False
							cbOfficeTZ.Enabled = False
					End Select
					
					FRA_PROT.Visible = True
					
				' Any other type code leaves both frames hidden.
				Case Else
					
			End Select
		End If
		
		' Reset only on this single exit path after a successful or skipped load, allowing the
		' next call to run.
		showSpsActive = False
	End Sub
End Class
