' Runs a complete session against the currently selected device. It finds the device's location in
' the database and reports the device's identity and firmware. It then writes, in order, the
' clock, time zones, holidays, vacations, the SPS program with its reader and constant setup, and
' the transponder authorisations, with a blacklist for one device type. Last, it reads the event
' log back into the database. Each stage is gated by a PROGRAM_* or READ_EVENTS switch, and
' type-specific steps branch on CURRENT_DEVICE_TYPE and the database mode. After each stage it
' pumps messages and checks the shared go field; a zero, or a failed device call, jumps to the one
' exit label with the result still False.
Option Strict Off
Option Explicit On
Partial Friend Class onebuttongoF
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Returns True only when every enabled stage finishes, or when the location lookup returns
	''' 200. Every other exit goes through the CONNECT2ERROR label, so the result keeps its initial
	''' False value and the location flag is not removed.
	''' </summary>
	Private Function GO_FOR_ELSP() As Boolean
		
		Dim lbVACyearend As Byte
		
		Dim lbTIMEZONE As Byte
		
		Dim lbDAY As Byte
		
		Dim lbMONTH As Byte
		
		Dim lbDAYOFWEEK As Byte
		
		Dim lbYEARshort As Byte
		
		Dim lbVACdayend As Byte
		
		Dim lbHOLday As Byte
		
		Dim lbHOLcentury As Byte
		Dim lbHOLmonth As Byte
		Dim lbHOLyear As Byte
		
		Dim lbVACcenturyend As Byte
		
		Dim lbVACmonthend As Byte
		
		Dim lbSECONDS As Byte
		
		Dim lbHOURS As Byte
		Dim lbMINUTES As Byte
		
		Dim lbCENTURY As Byte
		
		' Location index of the current device in the database. It is used for the per-transponder
		' location reads, the SPS config read and the final flag removal.
		Dim lnENDLOC As Integer
		
		Dim i_value As Integer

		Dim lbERRORc As Byte
		' Database mode from DB_GetDbMode. The code acts on the values 0, 1 and 2: it picks the
		' ID/mode setup for type 54, the transponder limit and whether the blacklist is written.
		Dim lbSELECT As Byte
		
		Dim lsID As String
		Dim lbFIRMWARE As Byte
		Dim lsPDA As String

		Dim lbDEVTYPE As Byte
		Dim lnDEVNUM As Integer
		Dim lbEEPROMtype As Byte
		' True when the device-ID and manufacturer fields in the info record equal one fixed pair.
		' In that case type 54 is set up as in mode 0, and the blacklist upload is skipped.
		Dim IDsWritten As Boolean
		Dim lbCHANNEL As Byte
		Dim lb_AUTHORISATION As Byte
		Dim lb_AUTHORISATION_HOUR1 As Byte
		Dim lb_AUTHORISATION_HOUR2 As Byte
		Dim lbEVTXmode As Byte
		Dim lbEVENTresult As Byte

        ' Set only in the type-54 branch where the stored IDs and a nonzero database mode were
        ' both accepted. It gates the 300-transponder limit later on.
        Dim AM3 As Boolean = False

		' Start from failure so that every GoTo CONNECT2ERROR returns False without setting it
		' again.
		GO_FOR_ELSP = False

        lbSELECT = DB_GetDbMode()

		'get ELS-P data
		lnENDLOC = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)

		' A location of 200 ends the run before any device call. Two messages are printed, and the
		' function counts the run as done (True) without removing the flag.
		If lnENDLOC = 200 Then
			AppendText(AddHdLR(t(98)) & vbNewLine)
			AppendText(t(80) & vbNewLine)
            GO_FOR_ELSP = True
			Exit Function
		End If

		'display ELS-P data
		lsPDA = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8)
		AppendText(AddChr34(lsPDA) & vbNewLine & vbNewLine)

		' Zero-filled fixed-size buffers for the database call to fill. Only the first 40
		' characters of lsID are displayed. lsINFO is read later for the IDs and the reader data.
		lsID = New String(dllChr(0), 41)
		Dim lsINFO As String = New String(dllChr(0), 21)
		AppendText(t(53) & ": ")
		If ELS_DBgetELSdevice(lnENDLOC, lbDEVTYPE, lnDEVNUM, lsID, lsINFO) = 1 Then
			AppendText(AddChr34(RTrim(Mid(lsID, 1, 40))) & vbNewLine)
		Else
			AppendText(AddHdLR(t(98)) & vbNewLine)
		End If
		AppendText(vbNewLine)

		If CURRENT_DEVICE_TYPE = 54 Then

			Dim device_id As Integer
			' Builds a 24-bit value from info bytes 16 to 18, high byte first. For example, bytes
			' 1, 2, 3 give 65536 + 512 + 3 = 66051. The manufacturer is built the same way from
			' bytes 19 and 20.
			device_id = dllMID(lsINFO, 16) * 65536 + dllMID(lsINFO, 17) * 256 + dllMID(lsINFO, 18)


			Dim manufacturer As Integer = dllMID(lsINFO, 19) * 256 + dllMID(lsINFO, 20)

			IDsWritten = (device_id = &HFFFF42) And (manufacturer = 65535)


			' In mode 0, or when the fixed ID pair is stored, all-ones IDs and mode 0 are sent.
			' Otherwise the stored IDs and the current mode are sent. Both branches leave on the
			' first call that returns 0.
			If ((lbSELECT = 0) OrElse IDsWritten) Then
                device_id = &HFFFFFF
                manufacturer = &HFFFF
				lbERRORc = AM3_setIDs(device_id, manufacturer)
				If lbERRORc = 0 Then
					AppendText(vbNewLine & t(45) & vbNewLine)
					GoTo CONNECT2ERROR
				End If
                AppendText(t(525) & ": " & t(526) & "... ")
				lbERRORc = AM3_SetDbMode(0)
                If lbERRORc = 0 Then
                    AppendText(vbNewLine & t(45) & vbNewLine)
                    GoTo CONNECT2ERROR
                End If
            Else
                lbERRORc = AM3_setIDs(device_id, manufacturer)
                If lbERRORc = 0 Then
                    AppendText(vbNewLine & t(45) & vbNewLine)
                    GoTo CONNECT2ERROR
                End If

                If lbSELECT = 1 Then
                    AppendText(t(525) & ": " & t(527) & "... ")
                ElseIf lbSELECT = 2 Then
                    AppendText(t(525) & ": " & t(528) & "... ")
                End If

                ' Only this successful path sets AM3. The mode-0 path leaves it False, so the 300
                ' limit below never applies there.
                lbERRORc = AM3_SetDbMode(lbSELECT)
                If lbERRORc = 0 Then
                    AppendText(vbNewLine & t(45) & vbNewLine)
                    GoTo CONNECT2ERROR
                Else
                    AM3 = True
                End If
            End If


            CONNECT2OK:
            AppendText(t(88) & vbNewLine)
        End If

        ' 32-character buffer for the device's service data. It is shown only when the first
        ' character's code is below 255, and up to 31 characters are printed. A failed read ends
        ' the run.
        Dim ELS_VersionReadInfo As String = New String(dllChr(0), 32)
        lbERRORc = DLL_DECLARES.ELS_P_PDAgetDeviceServicedata(ELS_VersionReadInfo)
        If lbERRORc = 1 Then
            If AscW(Mid(ELS_VersionReadInfo, 1, 1)) < 255 Then
                AppendText(t(206) & ": ")
                AppendText(AddChr34(RTrim(Mid(ELS_VersionReadInfo, 1, 31))) & vbNewLine)
            End If
        Else
            AppendText(vbNewLine & t(45) & vbNewLine)
            GoTo CONNECT2ERROR
        End If

		' Reader data for the SPS stage. For type 54 it takes info characters 1 to 15, which are
		' three 5-character reader records. Other types start at character 2, because that first
		' character is the reader count read later.
		Dim s1 As String
        If CURRENT_DEVICE_TYPE <> 54 Then
            s1 = Mid(lsINFO, 2, 16)
        Else
            s1 = Mid(lsINFO, 1, 15)
        End If


            lbERRORc = DLL_DECLARES.ELS_P_PDAgetDeviceFirmware(lbDAY, lbMONTH, lbYEARshort, lbFIRMWARE)
            If lbERRORc = 0 Then
                AppendText(t(45) & vbNewLine)
                GoTo CONNECT2ERROR
            Else
                ' The firmware byte prints as its first and last hex digits, so &H52 shows "5.2".
                ' A value below &H10 has one hex digit, which then fills both places. The date
                ' bytes are printed in hex too, so a stored &H15 shows as "15".
                lsPDA = Mid(Hex(lbFIRMWARE), 1, 1) & "." & Microsoft.VisualBasic.Right(Hex(lbFIRMWARE), 1) & " - " & hex0(lbDAY, 2) & "." & hex0(lbMONTH, 2) & ".20" & hex0(lbYEARshort, 2)
                AppendText(t(51) & ": " & AddChr34(lsPDA) & vbNewLine)
            End If

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

			If CURRENT_DEVICE_TYPE <> 54 Then
				' The EEPROM type is read only for non-54 devices. A value of 63 lifts the
				' 1000-transponder limit further down.
				lbEEPROMtype = DLL_DECLARES.ELS_P_PDAgetEEPROMtype()

                If CURRENT_DEVICE_TYPE = 21 Then
                    AppendText("ELS-P normal (1000/3000)" & vbNewLine)
                ElseIf CURRENT_DEVICE_TYPE = 50 Then
					AppendText("AccessManager V1 (1000/3000)" & vbNewLine)
				ElseIf CURRENT_DEVICE_TYPE = 52 Then
					AppendText("AccessManager V2 (1000/3000)" & vbNewLine)
				ElseIf CURRENT_DEVICE_TYPE = 54 Then
					AppendText("AccessManager V3 (3000/3000)" & vbNewLine)
				End If
			End If

			AppendText(vbNewLine)

			Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            ' The device clock is set from the handheld's own date and time. The values are echoed
            ' in decimal with a "20" year prefix.
            If PROGRAM_TIMEANDDATE = True Then
                PDA_getSystemDateTime(lbCENTURY, lbDAY, lbMONTH, lbDAYOFWEEK, lbYEARshort, lbHOURS, lbMINUTES, lbSECONDS)
                lbERRORc = ELS_P_PDAsetDateAndTime(lbDAY, lbMONTH, lbDAYOFWEEK, lbYEARshort, lbCENTURY, lbHOURS, lbMINUTES, lbSECONDS)

				If lbERRORc = 1 Then
					AppendText(t(81) & ": " & str0(lbDAY, 2, False) & "." & str0(lbMONTH, 2, False) & ".20" & str0(lbYEARshort, 2, False) & vbNewLine)
					AppendText(t(82) & ": " & str0(lbHOURS, 2, False) & ":" & str0(lbMINUTES, 2, False) & ":" & str0(lbSECONDS, 2, False) & vbNewLine)
				Else
					AppendText(t(83) & vbNewLine)
                    GoTo CONNECT2ERROR
                End If

                PDA_log(("OBG: wrote time and date to ELS-P/AccessManager  [0047]"))

            End If

            AppendText(vbNewLine)

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            'program the timezones
            Dim TIMEZONEDATA As String = New String(dllChr(0), 84)

            If PROGRAM_TIMEZONES = True Then
                AppendText(t(6) & " ")

                ' Time zone slots 1 to 31. A slot present in the database is copied to the device.
                ' A missing slot is written as all-255 data, so the device slot is overwritten
                ' either way. Any write that does not return 1 ends the run.
                For lbTIMEZONEwrite As Byte = 1 To 31
                    If DLL_DECLARES.ELS_DBreadTim(lbTIMEZONEwrite, TIMEZONEDATA) = 1 Then

                        If CURRENT_DEVICE_TYPE = 54 Then

                            lbERRORc = AM3_PDAwriteTimezone(lbTIMEZONEwrite, TIMEZONEDATA)

                            If (lbERRORc = 1) Then
                            Else
                                AppendText(vbNewLine & t(85) & " " & t(7) & " " & lbTIMEZONEwrite & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If
                        Else

                            lbERRORc = DLL_DECLARES.ELS_P_PDAwriteTimezone(lbTIMEZONEwrite, TIMEZONEDATA)

                            If (lbERRORc = 1) Then
                            Else
                                AppendText(vbNewLine & t(85) & " " & t(7) & " " & lbTIMEZONEwrite & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If

                        End If
                    Else
                        TIMEZONEDATA = New String(dllChr(255), 84)

                        If CURRENT_DEVICE_TYPE = 54 Then
                            lbERRORc = AM3_PDAwriteTimezone(lbTIMEZONEwrite, TIMEZONEDATA)

                            If (lbERRORc = 1) Then
                            Else
                                AppendText(vbNewLine & t(85) & " " & t(7) & " " & lbTIMEZONEwrite & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If
                        Else
                            lbERRORc = ELS_P_PDAwriteTimezone(lbTIMEZONEwrite, TIMEZONEDATA)

                            If (lbERRORc = 1) Then
                            Else
                                AppendText(vbNewLine & t(85) & " " & t(7) & " " & lbTIMEZONEwrite & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If
                        End If

                        ' Progress and the abort check run only after a slot the database lacks.
                        ' The bar updates at slots 5, 10, … 30; for example, slot 10 gives 10/31 ≈
                        ' 0.32.
                        If (lbTIMEZONEwrite Mod 5) = 0 Then
                            StatusBar(lbTIMEZONEwrite / 31)
                        End If

                        Application.DoEvents()
                        If go = 0 Then GoTo CONNECT2ERROR
                    End If
                Next
                AppendText(" " & t(84) & vbNewLine)

                PDA_log(("OBG: wrote timzones to ELS-P/AccessManager [0048]"))
            End If

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            'program the holidays
            If PROGRAM_HOLIDAYS = True Then
                AppendText(t(9) & " ")

                'ELS-P: clear holidays
                ELS_P_clearHolidays()

                ' All 32 slots, 0 to 31, are staged after the clear call, and only slots the
                ' database returns are set. Then a single write call, per device family, sends
                ' them, and its result decides success.
                For lbHOLIDAYwrite As Byte = 0 To 31
                    If (ELS_DBreadHol(lbHOLIDAYwrite, lbHOLday, lbHOLmonth, lbHOLcentury, lbHOLyear) = 1) Then
                        ELS_P_setHoliday(lbHOLIDAYwrite, lbHOLday, lbHOLmonth, lbHOLcentury, lbHOLyear)
                    End If
                Next
                If CURRENT_DEVICE_TYPE = 54 Then
                    If (AM3_PDAwriteHolidays() <> 1) Then
                        AppendText(vbNewLine & t(85) & " " & t(9) & vbNewLine)
                        GoTo CONNECT2ERROR
                    Else
                        AppendText(t(84) & vbNewLine)
                    End If
                Else
                    If (ELS_P_PDAwriteHolidays() <> 1) Then
                        AppendText(vbNewLine & t(85) & " " & t(9) & vbNewLine)
                        GoTo CONNECT2ERROR
                    Else
                        AppendText(t(84) & vbNewLine)
                    End If

                End If

                PDA_log(("OBG: wrote holidays to ELS-P/AccessManager [0049]"))
            End If

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            'program the vacations
            If PROGRAM_VACATIONS = True Then
                AppendText(t(8) & " ")

                'ELS-P: clear vacations
                ELS_P_clearVacation()

                ' Covers fifteen slots, 0-14. The lbHOL variables are reused here for the
                ' vacation start fields.
                For lbVACATIONwrite As Byte = 0 To 14
                    If (ELS_DBreadVac(lbVACATIONwrite, lbHOLday, lbHOLmonth, lbHOLcentury, lbHOLyear, lbVACdayend, lbVACmonthend, lbVACcenturyend, lbVACyearend) = 1) Then
                        ELS_P_setVacation(lbVACATIONwrite, lbHOLday, lbHOLmonth, lbHOLcentury, lbHOLyear, lbVACdayend, lbVACmonthend, lbVACcenturyend, lbVACyearend)
                    End If
                Next

                ' A single write call sends the staged vacations. Type 54 uses its own call, and
                ' every other type uses the ELS-P call. Any result other than 1 ends the run.
                Dim success_write As Byte
                If CURRENT_DEVICE_TYPE = 54 Then
                    success_write = AM3_PDAwriteVacation()
                Else
                    success_write = ELS_P_PDAwriteVacation()
                End If

                If success_write <> 1 Then
                    AppendText(vbNewLine & t(85) & " " & t(8) & vbNewLine)
                    GoTo CONNECT2ERROR
                Else
                    AppendText(" " & t(84) & vbNewLine & vbNewLine)
                End If
                PDA_log(("OBG: wrote vacations to ELS-P/AccessManager [0050]"))
            End If

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            If PROGRAM_SPS = True Then

                ' Only the types labelled AccessManager in the output (50, 52, 54) have external
                ' reader slots. First all three slots are blanked with five 255 characters each,
                ' and then they are refilled.
                If (CURRENT_DEVICE_TYPE = 50) Or (CURRENT_DEVICE_TYPE = 52) Or (CURRENT_DEVICE_TYPE = 54) Then
                    PDA_log(("OBG: Deleting the external readers"))

                    For i As Byte = 1 To 3
                        If (DLL_DECLARES.AM_setReader(i, New String(dllChr(255), 5)) <> 1) Then
                            AppendText(t(94) & vbNewLine)
                            GoTo CONNECT2ERROR
                        End If
                    Next

                    PDA_log(("OBG: Programming external readers"))

                    If CURRENT_DEVICE_TYPE = 54 Then

                        ' Padding makes each 5-character Mid below always full length. Reader 1
                        ' gets characters 1-5, reader 2 gets 6-10 and reader 3 gets 11-15.
                        s1 = s1 & New String(dllChr(15), 255)

                        For i As Byte = 0 To 2
                            If (DLL_DECLARES.AM_setReader(i + 1, Mid(s1, i * 5 + 1, 5)) <> 1) Then
                                AppendText(t(94) & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If
                        Next
                    Else
                        ' The first character gives the reader count. A count of 2 gives anz = 1,
                        ' so readers 1 and 2 get characters 2-6 and 7-11. A count of 0 gives -1
                        ' and skips the loop.
                        Dim anz As SByte = AscW(Mid(s1, 1, 1)) - 1

                        If anz >= 0 Then
                            For i As Byte = 0 To anz
                                If (DLL_DECLARES.AM_setReader(i + 1, Mid(s1, i * 5 + 2, 5)) <> 1) Then
                                    AppendText(t(94) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                End If
                            Next
                        End If

                    End If

                    PDA_log(("OBG: External readers programmed successfully"))
                End If

                'write special setup
                Dim SPSnr, SPSEndTime1Sec, SPSEndTime2Sec, SPSEndTime3Sec, SPSEndTime4Sec, SPSTimezoneSet, SPSEndTime1Hr, SPSEndTime1Min, SPSEndTime2Hr, SPSEndTime2Min, SPSEndTime3Hr, SPSEndTime3Min, SPSEndTime4Hr, SPSEndTime4Min, SPSCYCLEday, SPSTimezone As Byte
                ' Loads this location's SPS setup. SPSnr chooses the program (0 means none). Each
                ' nonzero *Sec value marks its time variable as set, and SPSTimezoneSet does the
                ' same for the time zone.
                ELS_readSPSconfig(lnENDLOC, SPSnr, SPSEndTime1Sec, SPSEndTime2Sec, SPSEndTime3Sec, SPSEndTime4Sec, SPSTimezoneSet, SPSEndTime1Hr, SPSEndTime1Min, SPSEndTime2Hr, SPSEndTime2Min, SPSEndTime3Hr, SPSEndTime3Min, SPSEndTime4Hr, SPSEndTime4Min, SPSCYCLEday, SPSTimezone)

                PDA_log("OBG: SPS=" & SPSnr)

                If SPSnr > 0 Then
                    AppendText(t(95) & vbNewLine)

                    Dim SPSdescription As String = New String(dllChr(0), 33)

                    Dim SPSdescriptionNDATE As String = New String(dllChr(0), 20)
                    Dim SPSCOUNT2 As Byte

					' Only the description is used. The same dummy variables take every other
					' output. When the call returns more than 0, the first 32 characters are shown
					' and written to the device as its service data.
					If (ELS_getSPSinfo(SPSnr, SPSdescription, SPSCOUNT2, SPSCOUNT2, SPSCOUNT2, SPSCOUNT2, SPSCOUNT2, SPSdescriptionNDATE, SPSdescriptionNDATE, SPSdescriptionNDATE, SPSdescriptionNDATE) > 0) Then
						AppendText("SPS: " & Chr(34) & RTrim(Mid(SPSdescription, 1, 32)) & Chr(34) & vbNewLine)

                        If ELS_P_PDAsetDeviceServicedata(Mid(SPSdescription, 1, 32)) = 1 Then
                        Else
                            AppendText(t(45) & vbNewLine)
                            GoTo CONNECT2ERROR
                        End If
                    End If

                    'check for errors
                    Err.Clear()

                    ' The buffer is sized for the program. ELS_readSPS returns the byte count, and
                    ' a count of 0 ends the run. MAXSPSlength keeps the original count for the
                    ' progress bar, while LESEN counts down during the upload.
                    Dim SPSfile As String = New String(dllChr(0), 2304)
                    Dim LESEN As Integer = ELS_readSPS(SPSnr, SPSfile)
                    Dim MAXSPSlength As Integer = LESEN

                    If MAXSPSlength = 0 Then
                        PDA_log(("OBG: Error reading SPS file " & SPSnr))
                        AppendText(t(94) & vbNewLine)
                        GoTo CONNECT2ERROR
                    Else
                        PDA_log(("APP: SPS program loaded (" & MAXSPSlength & ") bytes [0051]"))
                    End If

                    ' A single byte is written at address 0 before the upload. If that fails, a
                    ' different byte is tried up to three times, and t(505) appears only if all
                    ' three fail. The run then ends in every case.
                    If (ELS_P_PDAwriteSPSdata(0, dllChr(&H60), 1) <> 1) Then
                        If (ELS_P_PDAwriteSPSdata(0, dllChr(&H61), 1) <> 1) Then
                            If (ELS_P_PDAwriteSPSdata(0, dllChr(&H61), 1) <> 1) Then
                                If (ELS_P_PDAwriteSPSdata(0, dllChr(&H61), 1) <> 1) Then
                                    MsgBox1(t(505), MsgBoxStyle.Critical, "[!]")
                                End If
                            End If
                        End If

                        AppendText(t(45) & vbNewLine)
                        GoTo CONNECT2ERROR
                    Else
                        ' Type 21 gets its time and time-zone values patched directly into the
                        ' program bytes before upload. The other types get them as separate
                        ' constants on the device instead.
                        If CURRENT_DEVICE_TYPE = 21 Then


                            If (SPSEndTime1Sec > 0) Then
                                ' This overwrites characters 14 and 15 with minute, then hour, and
                                ' keeps the total at LESEN characters. For example, with LESEN =
                                ' 100 the result is 13 + 2 + 85 = 100. This also cuts the
                                ' 2304-character buffer down to LESEN. Variables 2 to 4 follow at
                                ' 18-19, 22-23 and 26-27.
                                SPSfile = Mid(SPSfile, 1, 13) & dllChr(SPSEndTime1Min) & dllChr(SPSEndTime1Hr) & Mid(SPSfile, 16, LESEN - 15)
                                PDA_log(("SPS: configured time variable 1 [0052]"))
                            End If

                            If (SPSEndTime2Sec > 0) Then
                                SPSfile = Mid(SPSfile, 1, 17) & dllChr(SPSEndTime2Min) & dllChr(SPSEndTime2Hr) & Mid(SPSfile, 20, LESEN - 19)
                                PDA_log(("SPS: configured time variable 2 [0053]"))
                            End If

                            If (SPSEndTime3Sec > 0) Then
                                SPSfile = Mid(SPSfile, 1, 21) & dllChr(SPSEndTime3Min) & dllChr(SPSEndTime3Hr) & Mid(SPSfile, 24, LESEN - 23)
                                PDA_log(("SPS: configured time variable 3 [0054]"))
                            End If

                            If (SPSEndTime4Sec > 0) Then
                                SPSfile = Mid(SPSfile, 1, 25) & dllChr(SPSEndTime4Min) & dllChr(SPSEndTime4Hr) & Mid(SPSfile, 28, LESEN - 27)
                                PDA_log(("SPS: configured time variable 4 [0055]"))
                            End If

                            If (SPSTimezoneSet > 0) Then
                                ' The time zone replaces character 6 alone, and the length again
                                ' stays LESEN.
                                SPSfile = Mid(SPSfile, 1, 5) & dllChr(SPSTimezone) & Mid(SPSfile, 7, LESEN - 6)

                                PDA_log(("SPS: configured timezone [0056]"))
                            End If
                        Else
                            If (SPSEndTime1Sec > 0) Then
                                ' The constant packs hour into the high byte and minute into the
                                ' low byte. For example, 7:30 gives 7 × 256 + 30 = 1822. Constants
                                ' 0 to 3 are the four time variables, and constant 4 is the time
                                ' zone.
                                If AM_setConstant(0, SPSEndTime1Hr * 256 + SPSEndTime1Min) <> 1 Then
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                End If
                                PDA_log(("SPS: configured time variable 1 [0052]"))
                            End If

                            If (SPSEndTime2Sec > 0) Then
                                If AM_setConstant(1, SPSEndTime2Hr * 256 + SPSEndTime2Min) <> 1 Then
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                End If
                                PDA_log(("SPS: configured time variable 2 [0053]"))
                            End If

                            If (SPSEndTime3Sec > 0) Then
                                If AM_setConstant(2, SPSEndTime3Hr * 256 + SPSEndTime3Min) <> 1 Then
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                End If
                                PDA_log(("SPS: configured time variable 3 [0054]"))
                            End If

                            If (SPSEndTime4Sec > 0) Then
                                If AM_setConstant(3, SPSEndTime4Hr * 256 + SPSEndTime4Min) <> 1 Then
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                End If
                                PDA_log(("SPS: configured time variable 4 [0055]"))
                            End If

                            If (SPSTimezoneSet > 0) Then
                                If AM_setConstant(4, SPSTimezone) <> 1 Then
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                Else
                                    PDA_log(("SPS: configured timezone [0056]: " & CStr(SPSTimezone)))
                                End If
                            End If
                        End If

                        'send it

                        Dim addr As Integer = 0

                        ' Sends the program in chunks of at most 120 bytes. Each call reads from
                        ' the head of SPSfile, and the sent head is then dropped while addr
                        ' advances. For 300 bytes, the chunks are 120 at 0, 120 at 120 and 60 at
                        ' 240. After the first chunk the bar shows 1 - 180/300 = 0.4.
                        Do While LESEN > 0
                            Dim lbMAXlength As Byte

                            If LESEN > 120 Then
                                lbMAXlength = 120
                            Else
                                lbMAXlength = CByte(LESEN)
                            End If

                            If (ELS_P_PDAwriteSPSdata(CShort(addr), SPSfile, lbMAXlength) <> 1) Then
                                AppendText(t(45) & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If

                            SPSfile = Mid(SPSfile, lbMAXlength + 1, LESEN)
                            addr = addr + lbMAXlength
                            LESEN = LESEN - lbMAXlength

                            StatusBar(1 - LESEN / MAXSPSlength)
                        Loop

                        ' After the upload, the second single byte is written at address 0, with
                        ' up to three tries. The run ends only if all three fail.
                        If (ELS_P_PDAwriteSPSdata(0, dllChr(&H61), 1) <> 1) Then
                            If (ELS_P_PDAwriteSPSdata(0, dllChr(&H61), 1) <> 1) Then
                                If (ELS_P_PDAwriteSPSdata(0, dllChr(&H61), 1) <> 1) Then
                                    MsgBox1(t(505), MsgBoxStyle.Critical, "[!]")

                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                                End If
                            End If
                        End If
                    End If
                End If

                ' After SPS programming on the AccessManager types, the device gets a soft reset.
                ' Two pauses follow before the next device request.
                If PROGRAM_SPS And ((CURRENT_DEVICE_TYPE = 50) Or (CURRENT_DEVICE_TYPE = 52) Or (CURRENT_DEVICE_TYPE = 54)) Then

                    AppendText(t(514) & vbNewLine)

					AM_softReset()
					Sleep(300)
					Sleep(2000)

				End If

				AppendText(vbNewLine)
			End If

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            ' The event mode is read only when the firmware byte is at least 52, which is &H34 and
            ' shows as "3.4" above. A failed read ends the run.
            Dim EVTXsupported As Boolean = (lbFIRMWARE >= 52)

            If EVTXsupported Then


                ' The call returns its status, and the mode itself comes back in lbEVTXmode.
                ' Values other than 1 and 2 show t(191).
                If AM3_ReadEVTXMODE(lbEVTXmode) <> 1 Then
                    AppendText(t(45) & vbNewLine)
                    GoTo CONNECT2ERROR
                End If

                Dim text1 As String = t(613) & ": "
                Select Case lbEVTXmode
                    Case 1
                        text1 = text1 & Using1I(t(614), 1)
                    Case 2
                        text1 = text1 & Using1I(t(614), 2)
                    Case Else
                        text1 = text1 & t(191)
                End Select

                AppendText(text1 & vbNewLine & vbNewLine)

                API_DECLARES.DoEvents()
                If go = 0 Then GoTo CONNECT2ERROR


            End If


            ' 21-character buffers for the transponder ID fields that ELS_DBgetTransponder fills.
            ' lsID is resized here from its earlier 41 characters.
            Dim llID3 As String = New String(Chr(0), 21)
            Dim llID2 As String = New String(Chr(0), 21)
            lsID = New String(Chr(0), 21)

            If PROGRAM_TRANSPONDERS = True Then
                ' Device authorisations are flushed and deleted first, so the device ends up with
                ' only the set written below.
                Call ELS_P_PDAflushAuthorisations()
                Call ELS_P_PDAdelAllAuthorisations()

				Dim AuthoriseCOUNT As Integer = 0

				AppendText(t(96) & vbNewLine)

				Dim counter As Integer = 0 'counts all transponders
				Dim lbSMS As Byte
				Dim DBaccessCODE As Integer

				' Scans all 3000 database slots and keeps only transponders that have a location
				' entry for this device. The sort key is 3 hex digits of lbSMS plus 8 of the
				' access code. For example, 5 and &H1A2B give "005" & "00001A2B".
				For j As Integer = 0 To 3000 - 1 'search for transponders
                    If (ELS_DBgetTransponder(j, lbSMS, DBaccessCODE, llID3, llID2, lsID) = 1) Then


                        If (ELS_DBreadLOC(lnENDLOC, j, lbTIMEZONE, lb_AUTHORISATION, lb_AUTHORISATION_HOUR1, lb_AUTHORISATION_HOUR2) = 1) Then

                            sortTRD(counter) = Microsoft.VisualBasic.Right("00" & Hex(lbSMS), 3) & Microsoft.VisualBasic.Right("00000000" & Hex(DBaccessCODE), 8)
                            sortID(counter) = j

                            counter += 1
						End If 'ELS_DBreadLOC


                    End If

                    If (j Mod 200) = 0 Then
                        StatusBar(j / 3000)
                    End If

                Next

                ' The limits are 3000 for type 54 in mode 0, 300 for type 54 in modes 1 and 2 when
                ' AM3 is set, and 1000 for other types unless the EEPROM type is 63. Exceeding a
                ' limit ends the run before anything is written.
                If CURRENT_DEVICE_TYPE = 54 Then
                    If lbSELECT = 0 Then
                        If counter > 3000 Then ' test if there too many transponders
                            AppendText(t(99) & " " & counter)
                            PDA_log(("OBG: too many transponders (" & counter & ") for this device! [0057]"))
                            GoTo CONNECT2ERROR
                        End If
                    ElseIf (lbSELECT = 1) Or (lbSELECT = 2) Then
                        If (AM3) And counter > 300 Then ' test if there too many transponders
                            AppendText(t(100) & " " & counter)
                            PDA_log(("OBG: too many transponders (" & counter & ") for this device! [0057]"))
                            GoTo CONNECT2ERROR
                        End If
                    End If
                Else
                    If Not (lbEEPROMtype = 63) Then
                        If counter > 1000 Then ' test if there too many transponders
                            AppendText(t(101) & " " & counter)

                            PDA_log(("OBG: too many transponders (" & counter & ") for this device! [0057]"))

                            GoTo CONNECT2ERROR
                        End If
                    End If
                End If

                StatusBar(1)

                AppendText(t(97) & " ..." & vbNewLine)

                Application.DoEvents()
                If go = 0 Then GoTo CONNECT2ERROR

                ' Called over the filled range. With no matches the range is 0 to -1. The write
                ' loop then visits database slots in sortID order.
                LSort(0, counter - 1)

                AppendText(t(13) & " ")

                Application.DoEvents()
                If go = 0 Then GoTo CONNECT2ERROR


				For j As Integer = 0 To counter - 1
					' The location entry and transponder are read again for each sorted slot. The
					' channel comes from ID byte 12.
					If (ELS_DBreadLOC(lnENDLOC, sortID(j), lbTIMEZONE, lb_AUTHORISATION, lb_AUTHORISATION_HOUR1, lb_AUTHORISATION_HOUR2) = 1) Then

                        Call ELS_DBgetTransponder(sortID(j), lbSMS, DBaccessCODE, llID3, llID2, lsID)


                        lbCHANNEL = dllMID(lsID, 12)

                        ' A transponder whose lbSMS is 255 is skipped. For the AccessManager types
                        ' the authorisation and hour fields are sent as 0. For other types any
                        ' nonzero channel is sent as 255.
                        If (lbSMS < 255) Then
                            'write authorisation to the device

                            If CURRENT_DEVICE_TYPE = 50 Or CURRENT_DEVICE_TYPE = 52 Or CURRENT_DEVICE_TYPE = 54 Then
                                lb_AUTHORISATION_HOUR2 = 0
                                lb_AUTHORISATION_HOUR1 = 0

                                lb_AUTHORISATION = 0

                            Else
                                If lbCHANNEL > 0 Then
                                    lbCHANNEL = 255
                                End If
                            End If

                            i_value = ELS_P_PDAaddAuthorisation(lbSMS, DBaccessCODE, lbCHANNEL, dllMID(lsID, 1), dllMID(lsID, 2), dllMID(lsID, 3), dllMID(lsID, 4), dllMID(lsID, 5), dllMID(lsID, 6), dllMID(lsID, 7), dllMID(lsID, 8), dllMID(lsID, 9), dllMID(lsID, 10), lbTIMEZONE, dllMID(lsID, 11), lb_AUTHORISATION, lb_AUTHORISATION_HOUR1, lb_AUTHORISATION_HOUR2)

                            ' Result 1 counts a written authorisation. Results 0 and 2 end the
                            ' run, each with its own message. Any other value is neither counted
                            ' nor treated as an error.
                            Select Case i_value
                                Case 0
                                    AppendText(t(87) & " - ID=" & sortID(j) & vbNewLine)
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR

                                Case 1

                                    AuthoriseCOUNT += 1

                                Case 2

                                    AppendText(t(86) & " - ID=" & sortID(j) & vbNewLine)
                                    AppendText(t(45) & vbNewLine)
                                    GoTo CONNECT2ERROR
                            End Select
                        End If
                    End If

                    ' Progress is shown every 40 entries as j/counter, so with 200 entries j = 40
                    ' shows 0.2. The abort check runs at the same points.
                    If (j Mod 40) = 0 Then
                        StatusBar(j / counter)

                        Application.DoEvents()
                        If go = 0 Then GoTo CONNECT2ERROR
                    End If

                Next

                ' The final flush result decides the outcome. A result of 1 reports the count.
                ' Results 2 and 0 end the run with different messages, and other values fall
                ' through without either.
                i_value = ELS_P_PDAflushAuthorisations()

                If i_value = 1 Then
                    AppendText(t(88) & "." & vbNewLine)
                    AppendText(CStr(AuthoriseCOUNT) & " " & t(89) & vbNewLine)

                    PDA_log(("OBG: wrote transponder rights to ELS-P/AccessManager [0059]"))
                End If

                If i_value = 2 Then
                    AppendText(t(86) & vbNewLine)
                    PDA_log(("OBG: writing transponders: denied by ELS-P/AccessManager [0060]"))
                    AppendText(t(45) & vbNewLine)
                    GoTo CONNECT2ERROR
                End If

                If i_value = 0 Then
                    AppendText(t(87) & vbNewLine)
                    PDA_log(("OBG: writing transponders: connection problem to ELS-P/AccessManager [0061]"))
                    AppendText(t(45) & vbNewLine)
                    GoTo CONNECT2ERROR
                End If


                'write the blacklist

                Application.DoEvents()
                If go = 0 Then GoTo CONNECT2ERROR

                ' The blacklist is written only for type 54 in database mode 2. The device list is
                ' always cleared first. When the fixed ID pair is stored, nothing more is sent and
                ' the count is reported as 0.
                If ((CURRENT_DEVICE_TYPE = 54) AndAlso (lbSELECT = 2)) Then
                    AppendText(t(534) & " ")

                    If AM3_PDAdelAllBl() <> 1 Then
                        AppendText(t(45) & vbNewLine)
                        PDA_log(("OBG: error deleting BlackList"))
                        GoTo CONNECT2ERROR
                    End If

                    If (IDsWritten) Then
                        AppendText("(0) " & t(88) & vbNewLine)
                    Else
                        ' Writes blocks 0 to 99 and stops at the first failure. Progress shows
                        ' TPcounter × 0.01, updated every 10 blocks. The count shown afterwards
                        ' comes from PROTECTOR_getBlackList.
                        For TPcounter As Integer = 0 To 99
                            If AM3_PDAWriteBlBlock(TPcounter) <> 1 Then
                                PDA_log(("OBG: error writing BL block " & CStr(TPcounter) & " of DOM Accessmanager [0199]"))

                                AppendText(t(45) & vbNewLine)
                                GoTo CONNECT2ERROR
                            End If

                            If (TPcounter Mod 10) = 0 Then
                                StatusBar(TPcounter * 0.01)

                                Application.DoEvents()
                                If go = 0 Then GoTo CONNECT2ERROR
                            End If
                        Next
                        AppendText("(" & CStr(PROTECTOR_getBlackList()) & ") " & t(88) & vbNewLine)
                    End If
                End If

            End If

            Application.DoEvents()
            If go = 0 Then GoTo CONNECT2ERROR

            Dim ss As String = New String(dllChr(0), 80)
            Dim LOOP1 As Integer = 0

            ' Reads up to 375 event blocks into an 80-character buffer. Here a result of 1 means a
            ' failed block, unlike the other calls. Every other result is stored with its block
            ' number. A result of 0 is stored and then ends the loop.
            If READ_EVENTS = True Then
                AppendText(vbNewLine)

                AppendText(t(90) & " ")

                For lnBLOCK As Integer = 0 To 374
                    lbEVENTresult = ELS_P_PDAgetEvents(lnBLOCK, ss)

                    If (lbEVENTresult = 1) Then
                        AppendText(vbNewLine & t(91) & " " & lnBLOCK & vbNewLine)

                        PDA_log(("OBG: error reading block " & lnBLOCK & " of ELS-P/AccessManager [0062]"))

                        AppendText(t(45) & vbNewLine)

                        'delete block
                        ELS_DBwriteEvents(0, 0, 0, CStr(0), 0)

                        GoTo CONNECT2ERROR
                    Else
                        ELS_DBwriteEvents(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, CShort(lnBLOCK), Mid(ss, 1, 80), lbEVENTresult)
                    End If

                    If lbEVENTresult = 0 Then
                        Exit For
                    End If

                    If (lnBLOCK Mod 10) = 0 Then
                        ' 0.00267 is about 1/375, so block 370 shows roughly 0.99.
                        StatusBar(lnBLOCK * 0.00267)

                        Application.DoEvents()

                        If go = 0 Then
                            'delete block
                            ELS_DBwriteEvents(0, 0, 0, CStr(0), 0)

                            GoTo CONNECT2ERROR
                        End If
                    End If
                Next

                AppendText(t(88) & vbNewLine)

                Application.DoEvents()

                PDA_log(("OBG: finished reading events of ELS-P/AccessManager [0063]"))

                'delete block
                ELS_DBwriteEvents(0, 0, 0, CStr(0), 0)
            End If

            'remove the flag
            'N.B. the flag needs to be removed only if entire procedure was passed successfully (not on <ABORT>!)
            Call ELS_DBremoveFlag(lnENDLOC, 1)

            ' This is the only True return after device work began. It runs after every enabled
            ' stage and the flag removal have finished.
            GO_FOR_ELSP = True

' Shared exit for every failure and abort. The function keeps False, and the location flag is left
' in place.
CONNECT2ERROR:
	End Function
End Class
