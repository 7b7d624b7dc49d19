' Context-menu handlers for the form's access and no-access transponder lists. "Show details"
' reads the LOC-DB entry for the highlighted access-list item and its transponder, then reports
' the timezone, the tariff code and the memory size. "Change timezone" writes one chosen timezone
' into every selected access-list entry and then refreshes the list with show_trd. The Opening
' handlers enable or disable menu items from the selection and item count, and the Resize handler
' splits the transponder frame's width between two panels.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class editDevicesF
	Inherits System.Windows.Forms.Form
	'Prüfsummenbyte des Geräts
	'True, wenn Lese/Schreibbetrieb der LOC-DB gestattet
	
	'Detailinfos zur markierten LOC-DB-Adresse anzeigen
	Private Sub MI_AccessList_ShowDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_AccessList_ShowDetails.Click
		Dim locTZ As Byte
		Dim SER As Byte
		Dim SDATE1 As Byte
		Dim SDATE2 As Byte
		Dim TPY_NAME As String
		Dim trType As Byte
		Dim TPY_NR As Integer
		Dim i As Integer
		Dim Tz_Code As String
		Dim DS_STR As String
		Dim ZWEIC As String
		Dim sertyp As String
		Dim TPY_SER As String
		'Lesen Plus-Modul-Adresse
		If ELS_DBreadLOC(ID2edit, VB6.GetItemData(LST_Access, LST_Access.SelectedIndex), locTZ, SER, SDATE1, SDATE2) = 1 Then
			
			'Timezone string (bin)
			Tz_Code = ""
			' The loop below reads DS_STR as 24 characters, with the SER bits first and the SDATE2
			' bits last.
			DS_STR = Bin8(SER) & Bin8(SDATE1) & Bin8(SDATE2)
			
			'Create readable Timezone code in short form
			For i = 24 To 1 Step -1
				' Position i gives code 25-i, so the scan runs from the last character to the
				' first and lists the codes in ascending order. For example, if only the last
				' character is "1", Tz_Code becomes "<1> "; if only the first is "1", it becomes
				' "<24> ".
				If Mid(DS_STR, i, 1) = "1" Then
					Tz_Code = Tz_Code & "<" & CStr(25 - i) & "> "
				End If
			Next i
			
			'kein tarif? ## <TZ> ##
			If Tz_Code = "" Then
				' This is reached only when none of the 24 positions is "1".
				Tz_Code = t(62) 'unknown
			End If
			
			ZWEIC = New String(dllChr(0), 21)
			TPY_NAME = New String(dllChr(0), 21)
			TPY_SER = New String(dllChr(0), 21)
			
			
			'Lesen Plus-Modul zugeordneter Transponder
			If ELS_DBgetTransponder(VB6.GetItemData(LST_Access, LST_Access.SelectedIndex), trType, TPY_NR, ZWEIC, TPY_NAME, TPY_SER) = 1 Then
				' The memory size comes from the value at offset 11 of the serial buffer: 0, 128
				' and 64 map to the three size texts. Any other value, or a failed transponder
				' read, gives the "unknown" text.
				Select Case dllMID(TPY_SER, 11)
					Case 0
						sertyp = t(226) '4 kBit
					Case 128
						sertyp = t(227) '16 kBit
					Case 64
						sertyp = t(228) '64 kBit
					Case Else
						sertyp = t(62) 'unknown
				End Select
			Else
				sertyp = t(62) 'unknown
			End If
			
			' Each byte is padded to two hex digits. For example, SER=5, SDATE1=160 and SDATE2=1
			' give "[05A001]".
			MsgBox1(t(7) & ": " & CInt(locTZ) & vbNewLine & t(183) & ": " & vbNewLine & Tz_Code & " [" & Microsoft.VisualBasic.Right("00" & Hex(SER), 2) & Microsoft.VisualBasic.Right("00" & Hex(SDATE1), 2) & Microsoft.VisualBasic.Right("00" & Hex(SDATE2), 2) & "]" _
				     & vbNewLine & t(225) & ": " & sertyp, MsgBoxStyle.Information, "[!]")
		Else ''Fehler beim Lesen
			' Shown when the LOC entry cannot be read.
			MsgBox1(t(57), MsgBoxStyle.Critical, "[!]")
		End If
	End Sub
	
	'Tarif bearbeiten
	Private Sub MI_AccessList_ChangeTimezone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_AccessList_ChangeTimezone.Click
		Dim i As Integer
		Dim TRD_Id As Integer
		Dim erfolg As Integer
		Dim TZ As Byte
		Dim response2 As Byte
		Dim SER As Byte
		Dim SDATE1 As Byte
		Dim SDATE2 As Byte
		' Nothing is written while dataSaved is False.
		If dataSaved = True Then
			
			If timezonesDialogF.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
				
				TZ = timezonesDialogF.TZ
				
				' Only timezones 1 to 32 are accepted. Anything else aborts before any entry is
				' touched.
				If TZ < 1 Or TZ > 32 Then
					MsgBox1(t(56), MsgBoxStyle.Critical, "[!]")
					Exit Sub
				End If
				
				erfolg = 0
				For i = 0 To LST_Access.Items.Count - 1
					If LST_Access.GetSelected(i) = True Then
						TRD_Id = VB6.GetItemData(LST_Access, i)
						
						' Each entry is read first so that its SER and SDATE bytes are written
						' back unchanged and only the timezone byte is replaced. Entries whose
						' read fails are skipped.
						If ELS_DBreadLOC(ID2edit, TRD_Id, response2, SER, SDATE1, SDATE2) = 1 Then
							
							'Timezone code schreiben
							ELS_DBwriteLOC(ID2edit, TRD_Id, TZ, SER, SDATE1, SDATE2)
							
							' This counts entries whose read succeeded; the write's return value
							' is not checked.
							erfolg = erfolg + 1
						End If
					End If
				Next 
				
				'set the new codes to the listeintrag
				show_trd()
				
				' Reports the timezone applied and how many entries were updated.
				MsgBox1(t(210) & " " & CStr(TZ) & vbNewLine & t(209) & " " & CStr(erfolg), MsgBoxStyle.Information, "[!]")
			End If
		Else
			MsgBox1(t(57), MsgBoxStyle.Critical, "[!]")
		End If
	End Sub
	
	'alle Einträge der NO ZUGANG - Liste markieren
	Private Sub MI_NoAccessList_SelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NoAccessList_SelectAll.Click
		Dim i As Integer
		'Performancebremse abschalten
		LST_NoAccess.Visible = False
		
		For i = 0 To LST_NoAccess.Items.Count - 1
			LST_NoAccess.SetSelected(i, True)
		Next i
		
		'Performancebremse abschalten
		LST_NoAccess.Visible = True
	End Sub
	
	'alle Einträge der NO ZUGANG - Liste demarkieren
	Private Sub MI_NoAccessList_DeselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_NoAccessList_DeselectAll.Click
		Dim i As Integer
		'Performancebremse abschalten
		LST_NoAccess.Visible = False
		
		For i = 0 To LST_NoAccess.Items.Count - 1
			LST_NoAccess.SetSelected(i, False)
		Next i
		'Performancebremse abschalten
		LST_NoAccess.Visible = True
	End Sub
	
	'Expand dynamic MenuStrip
	Private Sub ContextMenuAccessList_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuAccessList.Opening
		' An index of -1 means nothing is selected, so the selection-dependent items are disabled.
		' Select all and deselect all stay usable only if the list has items.
		If LST_Access.SelectedIndex = -1 Then
			MI_AccessList_ShowDetails.Enabled = False
			MI_AccessList_ChangeTimezone.Enabled = False
			
			If LST_Access.Items.Count > 0 Then
				MI_AccessList_SelectAll.Enabled = True
				MI_AccessList_DeselectAll.Enabled = True
			Else
				MI_AccessList_SelectAll.Enabled = False
				MI_AccessList_DeselectAll.Enabled = False
			End If
		Else
			MI_AccessList_SelectAll.Enabled = True
			MI_AccessList_DeselectAll.Enabled = True
			MI_AccessList_ShowDetails.Enabled = True
			MI_AccessList_ChangeTimezone.Enabled = True
		End If
	End Sub
	
	'Expand dynamic MenuStrip
	Private Sub ContextMenuNoAccessList_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ContextMenuNoAccessList.Opening
		' The no-access menu has no selection-dependent items, so only the item count matters.
		If LST_NoAccess.Items.Count > 0 Then
			MI_NoAccessList_SelectAll.Enabled = True
			MI_NoAccessList_DeselectAll.Enabled = True
		Else
			MI_NoAccessList_SelectAll.Enabled = False
			MI_NoAccessList_DeselectAll.Enabled = False
		End If
	End Sub
	
	Private Sub editDevicesF_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize 'Bildschirm auflösung verändert
		Dim toolWidth As Integer
		
		' The two panels share the frame width less 55 pixels, using integer division. For
		' example, a width of 455 gives 200 for each panel.
		toolWidth = (FRA_Transponders.Width - 55) \ 2
		Panel8.Width = toolWidth
		Panel4.Width = toolWidth
		
	End Sub
	
End Class
