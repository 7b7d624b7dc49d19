' Loads one stored device, chosen by ID2edit, into the device-edit form. set_devID2edit stores the
' ID, then runs show_dev, show_sps and show_trd in that order, and finally resets the save state.
' show_dev reads the device record and one config byte. By ID_Byte it picks the type text,
' extension text, external-reader serials and special-function choices. show_trd scans every
' transponder slot and sorts each transponder that fits the device into an access list or a
' no-access list. The routines share the form fields ID2edit, ExtReaderShown and dataSaved.
Partial Friend Class editDevicesF
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Builds the device panel from two database reads. If the main read fails, the method returns
	''' before any control changes, so the form keeps whatever the previous device put there.
	''' </summary>
	Private Sub show_dev()
		Dim rdMarker As Byte
		Dim SerLo, ReaderCnt As _
            Integer
		
		Dim ID_Byte, cfgBitz(9) As Byte
		Dim hwVersion As Integer
		
        ' Both buffers are pre-sized and filled with dllChr(0). Later code reads at most the first
        ' 40 characters of Description and the first 17 of Extended.
        Dim Description As String = New String(dllChr(0), 41)
        Dim Extended As String = New String(dllChr(0), 21)

        ' Any result other than 1 aborts here. show_trd aborts only on 0.
        If ELS_DBgetELSdevice(ID2edit, ID_Byte, SerLo, Description, Extended) <> 1 Then
            Exit Sub
        End If
		' The return value is ignored. Only cfgBitz(0) is used, as hwVersion, which decides below
		' whether types 33 and 34 get special-function codes 3 and 4.
		Call ELS_DBgetELSdevice2(ID2edit, cfgBitz(0))
        hwVersion = cfgBitz(0)

		' Shows the ID byte and SerLo joined by a dot, with widths 2 and 8 passed to hex0. Tag
		' keeps a copy of that text.
		TXT_SerialNumber.Text = hex0(ID_Byte, 2) & "." & hex0(SerLo, 8)
        TXT_SerialNumber.Tag = TXT_SerialNumber.Text

		' Every device type starts with the three reader rows hidden. Only the AccessManager
		' branch goes on to call adapt_reader_fields.
		LAB_Description.Visible = True
		TXT_Description.Visible = True
		LAB_Rd1.Visible = False
		LAB_Rd2.Visible = False
		LAB_Rd3.Visible = False
		TXT_Rd1.Visible = False
		TXT_Rd2.Visible = False
		TXT_Rd3.Visible = False
		
		LAB_Description.Text = t(53)
		BUT_ExtReader.Text = t(512)
		
		Select Case ID_Byte
			Case 21 'ELS-Pro
                TXT_DevType.Text = "ELS-P"
                ' For type 21 the extension text stays empty only when the first Extended
                ' character is dllChr(3).
                If Mid(Extended, 1, 1) = dllChr(3) Then
                    TXT_Extended.Text = ""
                Else
                    TXT_Extended.Text = t(193)
                End If
                BUT_ExtReader.Visible = False
            Case 33
                TXT_DevType.Text = t(611)
                TXT_Extended.Text = ""
                BUT_ExtReader.Visible = False
            Case 34
                TXT_DevType.Text = t(612)
                TXT_Extended.Text = t(521)
                BUT_ExtReader.Visible = False
            ' The three AccessManager types share one branch. The inner Select only sets the label
            ' prefix and rdMarker for each type.
            Case 50, 52, 54
                TXT_DevType.Text = "AccessManager"
                BUT_ExtReader.Visible = True
                Select Case ID_Byte
                    Case 50
                        ' The prefix is rdMarker written in hex (49 = &H31, 51 = &H33, 53 = &H35),
                        ' matching the ID.serial form used in TXT_SerialNumber.
                        LAB_Rd1.Text = "31."
                        LAB_Rd2.Text = "31."
                        LAB_Rd3.Text = "31."
                        rdMarker = 49
                        TXT_Extended.Text = ""
                    Case 52
                        LAB_Rd1.Text = "33."
                        LAB_Rd2.Text = "33."
                        LAB_Rd3.Text = "33."
                        rdMarker = 51
                        TXT_Extended.Text = ""
                    Case 54
                        LAB_Rd1.Text = "35."
                        LAB_Rd2.Text = "35."
                        LAB_Rd3.Text = "35."
                        rdMarker = 53
                        TXT_Extended.Text = ""
                End Select
                ' For types 50 and 52 this character counts the external readers. Each reader then
                ' takes five characters: a marker that must equal rdMarker, followed by four serial
                ' bytes (characters 3-7, 8-12 and 13-17). Type 54 does not use this count.
                ReaderCnt = Asc(Mid(Extended, 2, 1))
                ' Type 54 uses gate characters instead of a count. Character 1 gates reader 1
                ' (serial in characters 2-5), character 6 gates reader 2 (7-10), and character 11
                ' gates reader 3 (12-15). A value of 255 in a gate ends the chain and clears the
                ' remaining fields.
                If ID_Byte = 54 Then
                    If Asc(Mid(Extended, 1, 1)) <> 255 Then
                        ' Each character becomes two hex digits through Right("00" & Hex(...), 2).
                        ' For example, codes 1, 35, 69 and 103 give "01234567", eight digits like
                        ' the serial part of TXT_SerialNumber.
                        TXT_Rd1.Text = Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 2, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 3, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 4, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 5, 1))), 2)
                        If AscW(Mid(Extended, 6, 1)) <> 255 Then
                            TXT_Rd2.Text = Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 7, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 8, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 9, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 10, 1))), 2)
                            If AscW(Mid(Extended, 11, 1)) <> 255 Then
                                TXT_Rd3.Text = Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 12, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 13, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 14, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 15, 1))), 2)
                            Else
                                TXT_Rd3.Text = ""
                            End If
                        Else
                            TXT_Rd2.Text = ""
                            TXT_Rd3.Text = ""
                        End If
                    Else
                        TXT_Rd1.Text = ""
                        TXT_Rd2.Text = ""
                        TXT_Rd3.Text = ""
                    End If
                Else
                    ' A reader is shown only when the count covers it and its marker matches rdMarker.
                    ' The first reader that fails stops the chain, so the later fields are cleared
                    ' even if their data exists.
                    If (ReaderCnt > 0) And (AscW(Mid(Extended, 3, 1)) = rdMarker) Then
                        TXT_Rd1.Text = Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 4, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 5, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 6, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 7, 1))), 2)
                        If (ReaderCnt > 1) And (AscW(Mid(Extended, 8, 1)) = rdMarker) Then
                            TXT_Rd2.Text = Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 9, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 10, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 11, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 12, 1))), 2)
                            If (ReaderCnt > 2) And (AscW(Mid(Extended, 13, 1)) = rdMarker) Then
                                TXT_Rd3.Text = Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 14, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 15, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 16, 1))), 2) & Microsoft.VisualBasic.Right("00" & Hex(AscW(Mid(Extended, 17, 1))), 2)
                            Else
                                TXT_Rd3.Text = ""
                            End If
                        Else
                            TXT_Rd2.Text = ""
                            TXT_Rd3.Text = ""
                        End If
                    Else
                        TXT_Rd1.Text = ""
                        TXT_Rd2.Text = ""
                        TXT_Rd3.Text = ""
                    End If
                End If
                ' ExtReaderShown is cleared before adapt_reader_fields runs, so a state toggled
                ' for the previous device does not carry over.
                ExtReaderShown = False
                adapt_reader_fields()
            Case 64
                TXT_DevType.Text = t(523)
                TXT_Extended.Text = ""
                BUT_ExtReader.Visible = False
            Case 65
                TXT_DevType.Text = t(524)
                TXT_Extended.Text = ""
                BUT_ExtReader.Visible = False
            Case 71
                TXT_DevType.Text = "ELS Pro"
                TXT_Extended.Text = ""
                BUT_ExtReader.Visible = False
            Case 73
                TXT_DevType.Text = t(539)
                TXT_Extended.Text = t(194)
                BUT_ExtReader.Visible = False
            Case 75
                TXT_DevType.Text = t(540)
                TXT_Extended.Text = t(521)
                BUT_ExtReader.Visible = False
            Case 77
                TXT_DevType.Text = t(541)
                TXT_Extended.Text = t(520)
                BUT_ExtReader.Visible = False
            Case 79
                TXT_DevType.Text = t(542)
                TXT_Extended.Text = t(522)
                BUT_ExtReader.Visible = False
            ' An unknown ID_Byte leaves type and extension blank and hides the reader button.
            Case Else
                TXT_DevType.Text = ""
                TXT_Extended.Text = ""
                BUT_ExtReader.Visible = False
        End Select
		
		' The list is rebuilt for each device, with item data codes 0 to 4. Types 21, 50, 52, 54
		' and unknown IDs match no case, so their list stays empty and the TZ2 override controls
		' keep their previous Enabled state.
		cbSpecialFunction.Items.Clear()
		Select Case ID_Byte
			Case 33, 34
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(62), 0))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(532), 1))
                LAB_OverrideTZ2.Enabled = False
                CMB_OverrideTZ2.Enabled = False
            Case 64, 65
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(62), 0))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(532), 1))
                LAB_OverrideTZ2.Enabled = False
                CMB_OverrideTZ2.Enabled = False
            Case 73, 75
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(62), 0))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(532), 1))
                LAB_OverrideTZ2.Enabled = False
                CMB_OverrideTZ2.Enabled = False
            ' Only types 77 and 79 get code 2, and only they enable the TZ2 override.
            Case 77, 79
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(62), 0))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(532), 1))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(533), 2))
                LAB_OverrideTZ2.Enabled = True
                CMB_OverrideTZ2.Enabled = True
            ' Type 71 gets codes 3 and 4 directly and skips code 2.
            Case 71 'ELS-Pro
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(62), 0))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(532), 1))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(623) & " 1", 3))
                cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(623) & " 2", 4))
                LAB_OverrideTZ2.Enabled = False
                CMB_OverrideTZ2.Enabled = False
		End Select
		
		' Types 33 and 34 get codes 3 and 4 appended after codes 0 and 1 only when hwVersion is 51
		' or more. For example, hwVersion 50 gives two entries and 51 gives four.
		Select Case ID_Byte
			Case 33, 34
                If hwVersion >= 51 Then
                    cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(623) & " 1", 3))
                    cbSpecialFunction.Items.Add(New Compatibility.VB6.ListBoxItem(t(623) & " 2", 4))
                End If
		End Select
		
		
		' Only the first 40 characters are taken and trailing spaces trimmed. The whole text is
		' then selected, ready to be overwritten.
		TXT_Description.Text = RTrim(Mid(Description, 1, 40))
		TXT_Description.SelectionStart = 0
		TXT_Description.SelectionLength = Len(TXT_Description.Text)
	End Sub
	
	''' <summary>
	''' Fills the access and no-access lists for ID2edit. Each transponder slot is checked against
	''' the device type, and the location read decides which list it joins.
	''' </summary>
	Private Sub show_trd()
		Dim TRD_Id As Integer
		Dim locTZ As Byte
		Dim LOC_Data1, LOC_Data2, LOC_Data3 As Byte
		Dim TRD_Bytes As Byte
		Dim SerLo_TRD As Integer
        ' Rd1_trd serves as the extended-field buffer for the device read below. Of that read,
        ' only ID_Byte_ELS is used, to match transponders.
        Dim Description_trd As String = New String(dllChr(0), 21)
        Dim Description1_trd As String = New String(dllChr(0), 21)
        Dim Rd3_trd As String = New String(dllChr(0), 21)
        Dim Rd1_trd As String = New String(dllChr(0), 21)
        Dim Description_ELS As String = New String(dllChr(0), 41)
		
		Dim ID_Byte_ELS As Byte
		Dim SerLo_ELS As Integer
        ' Returns only on 0, unlike show_dev, which needs exactly 1.
        If ELS_DBgetELSdevice(ID2edit, ID_Byte_ELS, SerLo_ELS, Description_ELS, Rd1_trd) = 0 Then Exit Sub 'read ELS description
        ' The cursor is set to 11 for the slow scan and set back to 0 once both lists are filled.
        MousePointer = 11

        ' Both lists are hidden while they are cleared and refilled, and shown again after the
        ' loop.
        LST_Access.Visible = False
        LST_NoAccess.Visible = False
        LST_Access.Items.Clear()
        LST_NoAccess.Items.Clear()
		
		TRD_Id = 0
		' Scans slots 0 through 2999, which is 3000 reads. A slot whose read does not return 1 is
		' skipped.
		Do While TRD_Id <= 2999 '0 to 2999
            If ELS_DBgetTransponder(TRD_Id, TRD_Bytes, SerLo_TRD, Description_trd, Description1_trd, Rd3_trd) = 1 Then   'read transponder description
                ' A transponder that does not give a positive result here appears in neither list.
                If Check_If_Device_And_Transponder_Go_Together(ID_Byte_ELS, TRD_Bytes) > 0 Then
                    ' A result of 1 means access. locTZ is shown in brackets, and the item data is
                    ' TRD_Id, so a selection maps back to the transponder slot.
                    If ELS_DBreadLOC(ID2edit, TRD_Id, locTZ, LOC_Data1, LOC_Data2, LOC_Data3) = 1 Then
                        'TRD has access
                        LST_Access.Items.Add(New Compatibility.VB6.ListBoxItem(RTrim(Mid(Description_trd, 1, 20)) & " " & RTrim(Mid(Description1_trd, 1, 20)) & " [" & CStr(locTZ) & "]", TRD_Id))
                    Else
                        'TRD has no access
                        LST_NoAccess.Items.Add(New Compatibility.VB6.ListBoxItem(RTrim(Mid(Description_trd, 1, 20)) & " " & Mid(Description1_trd, 1, 20), TRD_Id))
                    End If
                End If
            End If
            ' The counter advances on every pass, including skipped slots, so the loop always ends
            ' after slot 2999.
            TRD_Id = TRD_Id + 1
		Loop 
		LST_Access.Visible = True
		LST_NoAccess.Visible = True
        ' The labels include the list counts. For example, 12 access entries give t(207) followed
        ' by " (12)".
        LAB_Access.Text = t(207) & " (" & LST_Access.Items.Count & ")"
        LAB_NoAccess.Text = t(208) & " (" & LST_NoAccess.Items.Count & ")"

        MousePointer = 0
	End Sub
	
	''' <summary>
	''' ID2edit must be set first because all three show routines read it. show_dev runs before the
	''' others because it sets the type-dependent controls.
	''' </summary>
	Public Sub set_devID2edit(ByVal ID As Byte)
		Dim needToSave As Boolean
		
		ID2edit = ID
		
		Call show_dev()
		Call show_sps(0, needToSave)
		Call show_trd()
		
		' dataSaved is the inverse of needToSave as it stands after show_sps, and Save stays
		' disabled until something is edited.
		dataSaved = Not needToSave
		BUT_Save.Enabled = False
	End Sub
End Class
