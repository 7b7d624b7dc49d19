' Sets up one device from the ELS database in a fixed order. The device is the one named by
' CURRENT_DEVICE_TYPE and CURRENT_DEVICE_NUMBER. The routine reads the battery state and stores a
' display code in the device record, writes the database mode and ID data, reads the version, and
' checks the time and time zone. Then, as the PROGRAM_* and READ_EVENTS flags allow, it uploads
' time zones, holidays, vacations, device parameters, transponders and the blacklist, and stores
' event blocks. Each device command is staged on dalvobex (address, hex buffer, key buffers) and
' then sent through Send_DomCom, so staging must come before its send. After most steps the shared
' go flag is checked after DoEvents, and False ends the run with False; True comes back when the
' device has no record or when every step succeeds.
Partial Friend Class onebuttongoF
    Inherits System.Windows.Forms.Form
#Region "GO_FOR_ELS_PRO"
    '//==============================================
    '//== FUNCTION GO_FOR_ELS_PRO =====================

    Private Function GO_FOR_ELS_PRO(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String) As Boolean
        Dim cmd As String
        Dim nBlock As Integer
        Dim sDebug As String
        Dim sSysMode As String
        Dim sDevMode As String
        Dim txt As String
        Dim info As String
        Dim DisplayBatteryRequest As Byte
        Dim BatWS As Integer
        Dim BatCap As Integer
        Dim BatUL As Double
        Dim BatM1 As Integer
        Dim BatM2 As Integer
        Dim devTyp As Byte
        Dim devNr As Integer
        Dim ELS_Device As String
        Dim ELS_Info As String
        Dim ELS_devID8 As String
        Dim devDbMode As Byte
        Dim dbMode As Byte
        Dim bCodeKey As Boolean
        Dim devID As Integer
        Dim nAntennaID As Integer
        Dim nPortalID As Integer
        Dim n_FW_ID As Integer
        Dim clr As Boolean
        Dim bModeWritten As Boolean
        Dim p1 As Integer
        Dim s1 As String
        Dim ELS_Vers As Byte
        Dim devLowPower As Byte
        Dim ELS_Vers2 As Byte
        Dim sDevPara As String
        Dim ELS_Name2() As Byte
        Dim nTimeType As Integer
        Dim bTzFlag As Boolean
        Dim sUTC As String
        Dim bTzEqual As Boolean
        Dim sTZBuf As String
        Dim nHolidays As Integer
        Dim nVacations As Integer
        Dim EX_IP_Time_E As Byte
        Dim EX_IP_Time_D As Byte
        Dim SPS_Mode As Byte
        Dim sMode As String
        Dim EX_IP_Time_A As Byte
        Dim EX_IP_Time_AA As Byte
        Dim EX_IP_Time_B As Byte
        Dim bSoftReset As Boolean
        Dim nEvtXMode As Byte
        Dim n0 As Integer
        Dim tmp As String
        Dim cnt As Integer
        ' The index is looked up from CURRENT_DEVICE_TYPE and CURRENT_DEVICE_NUMBER, not from the
        ' DeviceTyp/DeviceSNr arguments that the commands are sent with. A result of 200 is
        ' handled as "no record": two messages are printed and True is returned without any
        ' command being sent.
        Dim devIdx As Integer = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)

        '' GET ELS DB INFOS
        If (devIdx = 200) Then
            AppendText(AddHdLR(t(98)) & vbCrLf)
            AppendText(t(80) & vbCrLf)
            Return True
        End If


        ' Device type as two hex digits and device number as eight, joined by a dot and printed in
        ' quotes as the heading for this device.
        txt = Hex0(CURRENT_DEVICE_TYPE, 2) & "." & Hex0(CURRENT_DEVICE_NUMBER, 8)
        AppendText(AddChr34(txt) & vbCrLf & vbCrLf)

        ' Both buffers are sized before the lookup fills them. Only the first 40 characters of
        ' ELS_Device are printed, and ELS_Info positions 1 to 20 are read or written further down.
        ' devTyp and devNr come back from the same lookup and are written back unchanged with the
        ' battery code.
        ELS_Device = New String(dllChr(0), 41)
        ELS_Info = New String(dllChr(0), 21)
        AppendText(t(53) & ": ")
        If ELS_DBgetELSdevice(devIdx, devTyp, devNr, ELS_Device, ELS_Info) = 1 Then
            AppendText(AddChr34(RTrim(Mid(ELS_Device, 1, 40))) & vbCrLf)
        Else
            AppendText(AddHdLR(t(98)) & vbCrLf)
        End If


        info = ""

        ' Battery data is requested as block 1 with address 0. A failed send ends the run with
        ' False before anything is changed in the database.
        cmd = DC_CMD_PRO_GETBATTERYDATA
        dalvobex.Set_EpromAddr(0, -1)
        nBlock = 1
        If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, nBlock, info) = 0) Then
            DisplayDebug("Command: S8 (GetBatteryData) failed.!", True)
            AppendText(t(45) & vbCrLf) ' DomProtokolError
            Return False
        End If

        ' A 10-character reply is five hex bytes: state, capacity, voltage, m1 and m2. For
        ' example, "0138400CFA" gives BatWS 1 and BatCap 56. It gives BatUL 64*4*0.004 = 1.024 and
        ' BatM1 12. BatM2 is 250, which is above 127, so it becomes -(256-250) = -6.
        Select Case info.Length

            Case 10
                ' 01 | 38 | 00 0F | 0C | FA e6
                BatWS = valHexStrI(Mid(info, 1, 2))
                BatCap = valHexStrI(Mid(info, 3, 2))
                BatUL = valHexStrI(Mid(info, 5, 2)) * 4 * 0.004
                BatM1 = valHexStrI(Mid(info, 7, 2))
                If (BatM1 > 127) Then
                    BatM1 = -(256 - BatM1)
                End If
                BatM2 = valHexStrI(Mid(info, 9, 2))
                If (BatM2 > 127) Then
                    BatM2 = -(256 - BatM2)
                End If
                sDebug = "WS=" & BatWS & " | Kap.=" & BatCap & "% | UL=" & BatUL & " | m1=" & BatM1 & " | m2=" & BatM2
                sDebug = sDebug & " (" & info & ")"
            ' Any other reply length counts as no battery problem at full capacity, so the display
            ' code becomes 1 and the raw reply is only shown in the debug output.
            Case Else
                BatWS = 0
                BatCap = 100
                sDebug = info
        End Select
        DisplayDebug(sDebug, True)
        ' Battery states 1, 2 and 3 map straight to display codes 5, 6 and 7. Any other state,
        ' including values above 3, uses capacity bands: 75 and above gives 1, 50–74 gives 2,
        ' 25–49 gives 3, and below 25 gives 4. Capacity 56 with state 0 therefore gives code 2.
        Select Case BatWS
            Case 1
                DisplayBatteryRequest = 5
            Case 2
                DisplayBatteryRequest = 6
            Case 3
                DisplayBatteryRequest = 7
            Case Else
                If (BatCap >= 75) Then
                    DisplayBatteryRequest = 1
                ElseIf BatCap >= 50 Then
                    DisplayBatteryRequest = 2
                ElseIf (BatCap >= 25) Then
                    DisplayBatteryRequest = 3
                Else
                    DisplayBatteryRequest = 4
                End If
        End Select

        ' picBatterie2 only supplies the three images. States 1 to 3 show its error image,
        ' capacity of 50 or more shows its initial image, and anything lower shows its main image.
        Select Case BatWS
            Case 1, 2, 3
                picBatterie.Image = picBatterie2.ErrorImage
            Case Else
                If BatCap >= 50 Then
                    picBatterie.Image = picBatterie2.InitialImage
                Else
                    picBatterie.Image = picBatterie2.Image
                End If
        End Select
        picBatterie.Visible = True
        DoEvents()

        ' The display code goes into position 20 of ELS_Info, and the whole record is written back
        ' straight away. The code is therefore stored even if a later command fails. Position 20
        ' is not read again in this routine.
        dllSetMID(ELS_Info, 20, DisplayBatteryRequest)
        ELS_DBsetELSdevice(devIdx, devTyp, devNr, ELS_Device, ELS_Info)
        DoEvents()
        If (go = False) Then Return False


        ' Position 1 of the device record holds the mode last stored for this device. DB_GetDbMode
        ' gives the system-wide mode, and the two are compared for the warning further down.
        devDbMode = dllMID(ELS_Info, 1)
        ' Out-of-range mode values fall back to 0, so devDbMode and dbMode are always 0, 1 or 2
        ' below.
        If (devDbMode > 2) Then devDbMode = 0
        dbMode = DB_GetDbMode()
        If (dbMode > 2) Then dbMode = 0
        ' Only system mode 2 enables the blacklist upload after the transponders.
        bCodeKey = (dbMode = 2)

        ' The IDs are big-endian numbers built from the record bytes: devID from positions 2–4,
        ' the antenna ID from 5–7, the portal ID from 8–9, and the firmware ID from 13–16. For
        ' example, bytes 1, 2, 3 give devID 65536+512+3 = 66051. The firmware bytes are joined as
        ' two-digit hex and parsed, so 0, 0, 1, 0 gives "00000100", which is 256.
        devID = dllMID(ELS_Info, 2) * 65536 + dllMID(ELS_Info, 3) * 256 + dllMID(ELS_Info, 4)
        nAntennaID = dllMID(ELS_Info, 5) * 65536 + dllMID(ELS_Info, 6) * 256 + dllMID(ELS_Info, 7)
        nPortalID = dllMID(ELS_Info, 8) * 256 + dllMID(ELS_Info, 9)
        n_FW_ID = valHexStrI(Hex0(dllMID(ELS_Info, 13), 2) & Hex0(dllMID(ELS_Info, 14), 2) & Hex0(dllMID(ELS_Info, 15), 2) & Hex0(dllMID(ELS_Info, 16), 2))


        ' clr is set only for this exact antenna/portal pair. When set, it forces the all-ones
        ' branch below, suppresses the mode-mismatch warning, and skips the blacklist upload.
        clr = ((nAntennaID = 16777026) And (nPortalID = 65535))
        ' Here every ID is set to all bits on: 24 bits for device and antenna, 16 for portal, and
        ' 32 (-1) for firmware. Mode 0 is then written even when the system mode is 1 or 2.
        ' bModeWritten stays False on this path, so the 300-transponder limit does not apply.
        If ((dbMode = 0) OrElse clr) Then
            devID = 16777215
            nAntennaID = 16777215
            nPortalID = 65535
            n_FW_ID = (-1)

            ' The widths 6+6+4+8 give 24 hex characters. In each write here, the first
            ' Set_EpromAddr argument equals the byte length of the staged hex buffer: 1 for the
            ' single mode byte and 12 for these 24 characters.
            ELS_devID8 = Hex0(devID, 6) & Hex0(nAntennaID, 6) & Hex0(nPortalID, 4) & Hex0(n_FW_ID, 8)

            ' The mode is written before the ID data, with both sends using the same pattern:
            ' stage the address, stage the hex buffer, then send with block -1.
            cmd = DC_CMD_PRO_SETTRSPMODE
            dalvobex.Set_EpromAddr(1, -1)
            dalvobex.Set_EpromHexBuf(Hex0(0, 2))
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: H8 (SetTrspMode) failed.!", True)
                AppendText(t(45) & vbCrLf) ' DomProtokolError
                Return False
            End If

            AppendText(t(525) & ": " & t(526) & "... ") ' Change DbMode to transponder mode
            cmd = DC_CMD_PRO_SETIDDATA
            dalvobex.Set_EpromAddr(12, -1)
            dalvobex.Set_EpromHexBuf(ELS_devID8)
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: U8 (SetTrspMode) failed.!", True)
                AppendText(t(45) & vbCrLf) ' DomProtokolError
                Return False
            End If
            AppendText(t(88) & vbCrLf)

        Else

            ' When the system mode is 1 or 2 and clr is not set, the IDs from the database are
            ' written as they are, together with the system mode.
            ELS_devID8 = Hex0(devID, 6) & Hex0(nAntennaID, 6) & Hex0(nPortalID, 4) & Hex0(n_FW_ID, 8)

            cmd = DC_CMD_PRO_SETTRSPMODE
            dalvobex.Set_EpromAddr(1, -1)
            dalvobex.Set_EpromHexBuf(Hex0(dbMode, 2))
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: H8 (SetTrspMode) failed.!", True)
                AppendText(t(45) & vbCrLf) ' DomProtokolError
                Return False
            End If

            ' Only modes 1 and 2 reach this branch, so one of the two labels is always printed.
            If (dbMode = 1) Then
                AppendText(t(525) & ": " & t(527) & "... ") ' Change DbMode to portal mode
            ElseIf (dbMode = 2) Then
                AppendText(t(525) & ": " & t(528) & "... ")
            End If
            cmd = DC_CMD_PRO_SETIDDATA
            dalvobex.Set_EpromAddr(12, -1)
            dalvobex.Set_EpromHexBuf(ELS_devID8)
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: U8 (SetTrspMode) failed.!", True)
                AppendText(t(45) & vbCrLf) ' DomProtokolError
                Return False
            End If
            AppendText(t(88) & vbCrLf)

            bModeWritten = True

        End If
        DoEvents()
        If (go = False) Then Return False

        ' Mode values were limited to 0–2 above, so Case Else here and in the device label below
        ' means mode 0.
        Select Case dbMode
            Case 1
                sSysMode = t(527)
            Case 2
                sSysMode = t(528)
            Case Else
                sSysMode = t(526)
        End Select


        Select Case devDbMode
            Case 1
                sDevMode = t(527)
            Case 2
                sDevMode = t(528)
            Case Else
                sDevMode = t(526)
        End Select

        ' The warning compares the stored device mode with the system mode, not with the mode just
        ' written. It is not shown for clr devices, whose IDs were reset anyway.
        If devDbMode <> dbMode Then
            If clr = False Then
                txt = using2S("Warning: Device DbMode (#) is different from System DbMode (#).!", sDevMode, sSysMode)
                AppendText(txt & vbCrLf)
            End If
        End If

        ' ================================================================================================
        ' GET VERSION

        info = ""
        ' The version reply is printed in full, but only its 2nd and 4th characters are kept. They
        ' are read as a decimal number, then read again as hex. If those characters are "1" and
        ' "2", p1 is 12, s1 is "12", and ELS_Vers becomes &H12 (18), so each digit becomes one
        ' nibble.
        cmd = DC_CMD_GETVERSION
        dalvobex.Set_EpromAddr(0, -1)
        If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
            DisplayDebug("Command: Q (GetVersion) failed.!", True)
            AppendText(t(45) & vbCrLf) ' DomProtokolError
            Return False
        End If

        p1 = valI(Mid(info, 2, 1) & Mid(info, 4, 1))
        s1 = Hex("&H" & CStr(p1))
        ELS_Vers = valHexStrI(s1) And &HFF

        AppendText(t(51) & ": " & AddChr34(info) & vbCrLf)

        ' ELS_Name2 holds ten bytes. Byte 0 stores the version and is written back only when it
        ' has changed. Byte 2 is read later as ELS_Vers2 for the device parameters.
        ReDim ELS_Name2(9)
        ELS_DBgetELSdevice2(devIdx, ELS_Name2(0))
        If (ELS_Name2(0) <> ELS_Vers) Then
            ELS_Name2(0) = ELS_Vers
            ELS_DBsetELSdevice2(devIdx, ELS_Name2(0))

        End If
        DoEvents()
        If (go = False) Then Return False

        ' GET TIME
        cmd = DC_CMD_GETDATETIME
        ' Only a 43-character reply that starts with a digit 0–6 and a space is shown, using the
        ' 19 characters from position 3 and marked "<<". Any other reply is ignored without
        ' failing the run.
        dalvobex.Set_EpromAddr(0, -1)
        If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
            DisplayDebug("Command: E (GetDateTime) failed.!", True)
            AppendText(t(45) & vbCrLf) ' DomProtokolError
            Return False
        Else
            Select Case info.Length
                Case 43
                    Select Case Mid(info, 1, 2)
                        Case "0 ", "1 ", "2 ", "3 ", "4 ", "5 ", "6 "
                            nTimeType = valI(Mid(info, 1, 1))
                            txt = Mid(info, 3, 19)
                            AppendText("<< " & t(125) & ": " & txt & vbCrLf)
                    End Select
            End Select
        End If

        ' sUTC is built from the local time zone. Only its first 16 characters are compared with
        ' the device's reply, and a match lets the zone and clock writes below be skipped.
        sUTC = Get_UTC_TimezoneInfo(bTzFlag)

        ' GET TIMEZONEINFO
        cmd = DC_CMD_PRO_GETTZI
        dalvobex.Set_EpromAddr(0, -1)
        If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
            DisplayDebug("Command: 78 (GetTimeZoneInfo) failed.!", True)
            ' Time-zone failures report message 83 rather than the protocol-error message used by
            ' most other commands.
            AppendText(t(83) & vbCrLf)
            Return False
        Else
            bTzEqual = (Mid(info, 1, 16) = Mid(sUTC, 1, 16))
        End If
        DoEvents()
        If (go = False) Then Return False

        ' The zone is written first, then the clock, then the time is read back and shown marked
        ' ">>". If any of the three sends fails, the run ends.
        If (PROGRAM_TIMEANDDATE = True) OrElse ((bTzEqual = False)) Then
            cmd = DC_CMD_PRO_SETTZI
            dalvobex.Set_EpromAddr(32, -1)
            dalvobex.Set_EpromHexBuf(sUTC)

            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: 68 (SetTimeZoneInfo) failed.!", True)
                AppendText(t(83) & vbCrLf)
                Return False
            End If

            cmd = DC_CMD_SETDATETIME
            dalvobex.FTagCount = 2
            dalvobex.Set_EpromAddr(0, -1)

            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: D (SetDateTime) failed.!", True)
                AppendText(t(83) & vbCrLf)
                Return False
            End If

            cmd = DC_CMD_GETDATETIME
            dalvobex.Set_EpromAddr(0, -1)
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: E (GetDateTime) failed.!", True)
                AppendText(t(45) & vbCrLf) ' DomProtokolError
                Return False
            End If
            Select Case info.Length
                Case 43
                    Select Case Mid(info, 1, 2)
                        Case "0 ", "1 ", "2 ", "3 ", "4 ", "5 ", "6 "
                            nTimeType = valI(Mid(info, 1, 1))
                            txt = Mid(info, 3, 19)
                            AppendText(">> " & t(125) & ": " & txt & vbCrLf)
                    End Select
            End Select
            DoEvents()
            If (go = False) Then Return False

        End If

        sTZBuf = New String(dllChr(0), 84)
        ' Prepare_Timezones fills the 32-entry tzUsed array before the sends. Blocks 1 to 31 are
        ' then sent in order, with a 20 ms pause and a progress fraction of nBlock/31 after each.
        ' The first failure ends the run, and its message includes the block number.
        If PROGRAM_TIMEZONES Then
            AppendText(t(6) & "... ")
            DoEvents()
            Dim tzUsed(31) As Boolean
            Prepare_Timezones(tzUsed)
            cmd = DC_CMD_SETZEITZONEN
            For nBlock = 1 To 31
                If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, nBlock, info) = 0) Then
                    DisplayDebug("Command: L (SetTimezones) failed.!", True)
                    AppendText(vbCrLf & t(85) & " " & t(7) & " " & nBlock & vbCrLf)
                    Return False
                End If
                StatusBar(nBlock / 31)
                Pause(20)
                If (go = False) Then Return False
            Next nBlock
            AppendText(" " & t(84) & vbCrLf)
        End If
        DoEvents()
        If (go = False) Then Return False

        ' Holidays and vacations below are each prepared by their own routine and sent as a single
        ' command with block -1.
        If PROGRAM_HOLIDAYS Then
            AppendText(t(9) & "... ")
            DoEvents()
            Prepare_Feiertage(nHolidays)
            cmd = DC_CMD_SETFEIERTAGE
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: K (SetHolidays) failed.!", True)
                AppendText(vbCrLf & t(85) & " " & t(9) & vbCrLf)
                Return False
            End If
            StatusBar(1)
            AppendText(t(84) & vbCrLf)
        End If
        DoEvents()
        If (go = False) Then Return False

        If PROGRAM_VACATIONS Then
            AppendText(t(8) & "... ")
            DoEvents()
            Prepare_Ferien(nVacations)
            cmd = DC_CMD_SETFERIEN
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: P8 (SetVacations) failed.!", True)
                AppendText(vbCrLf & t(85) & " " & t(8) & vbCrLf)
                Return False
            End If
            StatusBar(1)
            AppendText(t(84) & vbCrLf)
        End If
        DoEvents()
        If (go = False) Then Return False

        ' The device parameters come from the database record, not from the device. Each value is
        ' checked against its range: position 10 must be 1–30, 11 at most 31, 12 at most 4, and 17
        ' and 18 at most 32. A valid value is printed; any other value is replaced by 255.
        If (PROGRAM_SPS = True) Then

            EX_IP_Time_E = dllMID(ELS_Info, 10)
            If (EX_IP_Time_E >= 1) And (EX_IP_Time_E <= 30) Then
                AppendText(t(529) & ": " & EX_IP_Time_E & " " & t(199) & vbCrLf)
            Else
                EX_IP_Time_E = 255
            End If

            EX_IP_Time_D = dllMID(ELS_Info, 11)
            If EX_IP_Time_D <= 31 Then
                AppendText(t(530) & ": " & EX_IP_Time_D & vbCrLf)
            Else
                EX_IP_Time_D = 255
            End If

            SPS_Mode = dllMID(ELS_Info, 12)
            If (SPS_Mode <= 4) Then
                ' Mode 0 passes the range check but has no label of its own, so it is printed with
                ' the text of message 191.
                Select Case SPS_Mode
                    Case 1
                        sMode = t(532)
                    Case 2
                        sMode = t(533)
                    Case 3
                        sMode = t(623) & " 1"
                    Case 4
                        sMode = t(623) & " 2"
                    Case Else
                        sMode = t(191) ' internal error
                End Select
                AppendText(t(531) & ": " & sMode & vbCrLf)
            Else
                SPS_Mode = 255
            End If

            EX_IP_Time_A = dllMID(ELS_Info, 17)
            If (EX_IP_Time_A <= 32) Then
                AppendText(t(599) & " <A>: " & EX_IP_Time_A & vbCrLf)
            Else
                EX_IP_Time_A = 255
            End If

            EX_IP_Time_AA = dllMID(ELS_Info, 18)
            If (EX_IP_Time_AA <= 32) Then
                AppendText(t(599) & " <B>: " & EX_IP_Time_AA & vbCrLf)
            Else
                EX_IP_Time_AA = 255
            End If

            EX_IP_Time_B = dllMID(ELS_Info, 19)
            ' The value from byte 19 is replaced, so this parameter is always sent as 0; bSoftReset then
            ' marks a device whose sixth parameter byte is not 0, and X is sent near the end.
            EX_IP_Time_B = 0

            ELS_Vers2 = ELS_Name2(2)

            ' The device's current parameters are read before sDevPara is built. Reply characters
            ' 11–12 are the sixth byte, which is the same slot that EX_IP_Time_B fills in
            ' sDevPara.
            cmd = DC_CMD_PRO_GETDEVICEPARA
            dalvobex.Set_EpromAddr(0, -1)
            If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                DisplayDebug("Command: R8 (GetDevicePara) failed.!", True)
                AppendText(t(45) & vbCrLf) ' DomProtokolError
                Return False
            End If
            devLowPower = valHexStrB(Mid(info, 11, 2))
            If (devLowPower <> EX_IP_Time_B) Then
                bSoftReset = True
            End If

            ' Seven two-digit hex bytes plus ten "F" characters make 24 characters, which matches
            ' the 12 bytes set as the address. For example, values 5, 0, 1, 255, 10, 0, 3 give
            ' "050001FF0A0003FFFFFFFFFF".
            sDevPara = Hex0(EX_IP_Time_E, 2) & Hex0(EX_IP_Time_D, 2) & Hex0(SPS_Mode, 2)
            sDevPara = sDevPara & Hex0(EX_IP_Time_A, 2) & Hex0(EX_IP_Time_AA, 2) & Hex0(EX_IP_Time_B, 2) & Hex0(ELS_Vers2, 2)
            sDevPara = sDevPara & StringS("F", 10)

            ' The parameters are written only when the built string differs from the reply. The
            ' comparison is a plain string test, so any difference in text or length causes a
            ' write.
            If sDevPara <> info Then
                cmd = DC_CMD_PRO_SETDEVICEPARA
                dalvobex.Set_EpromAddr(12, -1)
                dalvobex.Set_EpromHexBuf(sDevPara)
                If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                    DisplayDebug("Command: Q8 (SetDevicePara) failed.!", True)
                    AppendText(t(45) & vbCrLf) ' DomProtokolError
                    Return False
                End If
            End If

        End If

        DoEvents()
        If (go = False) Then Return False


        ' If this request fails, the error is printed but the run does not stop here. Everything
        ' after it is skipped, including transponders, blacklist, events, soft reset and flag
        ' removal, and the function ends with the final False.
        cmd = DC_CMD_PRO_ACM3_EVTXMODE
        dalvobex.Set_EpromAddr(0, -1)
        If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
            DisplayDebug("Command: 4 (GetEvtXMode) failed.!", True)
            AppendText(t(45) & vbCrLf) ' DomProtokolError
        Else
            ' The reply is read as one hex byte. Values 1 and 2 are put into the message 614
            ' template, and any other value shows message 191.
            nEvtXMode = valHexStrB(info)
            txt = t(613) & ": "   '  PROTECTOR internal events
            Select Case nEvtXMode
                Case 1
                    txt = txt & using1I(t(614), 1)

                Case 2
                    txt = txt & using1I(t(614), 2)

                Case Else
                    txt = txt & t(191) ' internal error
            End Select
            AppendText(txt & vbCrLf)


            DoEvents()
            If (go = False) Then Return False

            Dim sAvalue, stemp As String

            ' ELS_Info is cleared here and reused as the buffer for transponder records. The
            ' device record values it held before are not needed after this point.
            sAvalue = New String(dllChr(0), 21)
            stemp = New String(dllChr(0), 21)
            ELS_Info = New String(dllChr(0), 21)

            If PROGRAM_TRANSPONDERS Then
                Dim tra_id As Integer
                Dim tra_type As Byte
                Dim tra_key As Integer
                Dim user As Byte
                Dim zzone, group, reader As Byte
                Dim UserCode As Byte
                Dim vFrom, vTo As Double
                Dim blocked As Byte
                Dim tra_nr As Integer
                Dim AntennaID As Integer
                Dim nKeyCount As Integer
                Dim nPackets As Integer

                StatusBar(0)
                Pause(100)

                ' All keys on the device are deleted before any are sent, so the upload replaces
                ' the device's list instead of adding to it.
                cmd = DC_CMD_DELETEALLKEYS
                dalvobex.Set_EpromAddr(0, -1)
                If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                    DisplayDebug("Command: H (DeleteAllKeys) failed.!", True)
                    AppendText(t(45) & vbCrLf) ' DomProtokolError
                    Return False
                End If

                AppendText(t(96) & vbCrLf)

                n0 = 0
                TIME_PASSED(0)
                ' Transponder IDs 0 to 2999 are scanned. An ID is kept only if it exists and also
                ' has a location record for this device. sortTRD holds the sort key (type as two
                ' hex digits plus key as eight), and sortID holds the matching database ID.
                For tra_id = 0 To 2999

                    If (ELS_DBgetTransponder(tra_id, tra_type, tra_key, sAvalue, stemp, ELS_Info) = 1 AndAlso ELS_DBreadLOC(devIdx, tra_id, zzone, group, reader, user) = 1) Then
                        sortTRD(n0) = Hex0(tra_type, 2) & Hex0(tra_key, 8)
                        sortID(n0) = tra_id
                        n0 = n0 + 1
                    End If
                    If (TIME_PASSED(800) > 0) Then
                        StatusBar(tra_id / 3000)
                    End If
                Next tra_id

                ' This limit applies only when bModeWritten is set.
                If (bModeWritten And (n0 > 300)) Then
                    AppendText(t(100) & " " & n0)
                    PDA_log("OBG: too many transponders (" & n0 & ") for this device! [0057]")
                    Return False
                End If
                ' n0 is counted by the 3000-step loop above.
                If (n0 > 3000) Then
                    AppendText(t(99) & " " & n0)
                    PDA_log("OBG: too many transponders (" & n0 & ") for this device! [0057]")
                    Return False
                End If

                StatusBar(1)
                Pause(100)

                '' SORTIEREN START
                StatusBar(0)
                Pause(100)

                AppendText(t(97) & "..." & vbCrLf)

                DoEvents()

                ' The collected entries are sorted from index 0 to n0-1, and the following loop
                ' reads sortID in that sorted order.
                LSort_PROTECTOR(0, n0 - 1)

                AppendText(t(13) & "... ")

                StatusBar(0)
                Pause(100)
                '' SORTIEREN END


                '========================================================================================================================
                dalvobex.DeviceCount = 1
                dalvobex.KeyCount = n0
                dalvobex.Set_DevKeyCntBuf(1, n0)

                '================================================================

                For tra_id = 0 To n0 - 1
                    If (ELS_DBreadLOC(devIdx, sortID(tra_id), zzone, group, reader, user) = 1) Then
                        ELS_DBgetTransponder(sortID(tra_id), tra_type, tra_key, sAvalue, stemp, ELS_Info)

                        UserCode = dllMID(ELS_Info, 12)

                        If (tra_type < 255) Then

                            ' The start time is built from record bytes 3, 2, 1 (year, month, day)
                            ' and 4, 5 (hour, minute), with "20" added in front of the two-digit
                            ' year. The end time below uses bytes 8, 7, 6, 9 and 10 in the same
                            ' way.
                            tmp = "20" & str0(dllMID(ELS_Info, 3), 2, False) & "-" & str0(dllMID(ELS_Info, 2), 2, False) & "-" & str0(dllMID(ELS_Info, 1), 2, False) ' shortdate start
                            tmp = tmp & " " & str0(dllMID(ELS_Info, 4), 2, False) & ":" & str0(dllMID(ELS_Info, 5), 2, False)

                            vFrom = ShortDateTimeDbToDouble(tmp)


                            tmp = "20" & str0(dllMID(ELS_Info, 8), 2, False) & "-" & str0(dllMID(ELS_Info, 7), 2, False) & "-" & str0(dllMID(ELS_Info, 6), 2, False) ' shortdate end
                            tmp = tmp & " " & str0(dllMID(ELS_Info, 9), 2, False) & ":" & str0(dllMID(ELS_Info, 10), 2, False)

                            vTo = ShortDateTimeDbToDouble(tmp)


                            ' Record byte 11 sets one high bit in the value passed as AntennaID.
                            ' 128 sets bit 31, 64 sets bit 30, and any other value leaves it 0.
                            blocked = dllMID(ELS_Info, 11)
                            Select Case blocked

                                Case 128
                                    AntennaID = Integer.MinValue ' &H80000000

                                Case 64
                                    AntennaID = &H40000000

                                Case Else '  0: normal
                                    AntennaID = 0

                            End Select

                            ' The number stored with each key is the user value returned by the
                            ' location lookup for this device.
                            tra_nr = user

                            dalvobex.Set_KeyBuf_OEM(1, tra_id + 1, UserCode, vFrom, vTo, tra_nr, AntennaID)
                            dalvobex.Set_KeyBuf(1, tra_id + 1, tra_type, tra_key, zzone)

                            nKeyCount = nKeyCount + 1
                            If ((nKeyCount Mod 5) = 1) Then nPackets = nPackets + 1

                        End If


                    End If

                    ' Progress is updated every 40 entries, starting with entry 0, and go is
                    ' checked at the same time.
                    If tra_id Mod 40 = 0 Then
                        StatusBar(tra_id / n0)

                        DoEvents()
                        If (go = False) Then Return False
                    End If
                Next

                StatusBar(1)
                Pause(100)

                dalvobex.KeyDevice = 1

                ' Packets are sent as blocks 1 to nPackets, so nothing is sent when no keys were
                ' counted. If a send fails with return code -999, or the user answers anything but
                ' Yes, the run ends with False. On Yes the same block is sent again, with no limit
                ' on retries.
                For nBlock = 1 To nPackets
retry_F:
                    If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, DC_CMD_SETTRANSPONDER, nBlock, info) = 0) Then
                        txt = t(625)
                        If (LastDCReturnCode = -999) OrElse (MsgBox1(txt, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes) Then
                            DisplayDebug("Command: F (SetTransponder) failed.!", True)
                            AppendText(t(45) & vbCrLf) ' DomProtokolError
                            Return False
                        End If
                        GoTo retry_F
                    Else
                        Pause(20)
                    End If

                    If (nBlock Mod 5) = 0 Then

                        StatusBar(nBlock / nPackets)

                        DoEvents()
                        If (go = False) Then Return False
                    End If
                Next nBlock

                AppendText(t(88) & "." & vbCrLf)

                AppendText(nKeyCount & " " & t(89) & vbCrLf)

                StatusBar(1)
                Pause(100)

            End If

            DoEvents()
            If (go = False) Then Return False

            ' The blacklist is sent only when transponders are being programmed, the system mode
            ' is 2 and clr is not set.
            If PROGRAM_TRANSPONDERS Then
                If (bCodeKey = True) Then

                    If (clr = False) Then

                        AppendText(t(534) & " ")

                        cmd = DC_CMD_PRO_DELBLACKLIST_ALL
                        dalvobex.Set_EpromAddr(0, -1)
                        If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                            DisplayDebug("Command: W (DelBlackListAll) failed.!", True)
                            AppendText(t(45) & vbCrLf) ' DomProtokolError
                            Return False
                        End If

                        If (clr = True) Then
                            AppendText("(0) " & t(88) & vbCrLf)
                        Else
                            Dim nBL As Integer
                            Dim nBLPacks As Integer
                            ' Blacklist entries are fetched in packs of 20, rounded up, so 45
                            ' entries need 3 packs. Each row has room for 101 bytes, and 100 of
                            ' them (20 entries of 5 bytes) are read. The delete-all command has
                            ' already been sent, so with no entries the list on the device stays
                            ' cleared and "(0)" is printed.
                            nBL = PROTECTOR_getBlackList()
                            If (nBL > 0) Then
                                nBLPacks = nBL \ 20
                                If (nBL Mod 20) <> 0 Then nBLPacks = nBLPacks + 1
                                Dim BL_sorted(nBLPacks, 100) As Byte

                                dalvobex.DeviceCount = 1
                                dalvobex.KeyCount = nBL
                                dalvobex.Set_DevKeyCntBuf(1, nBL)

                                For nBlock = 0 To nBLPacks - 1

                                    PROTECTOR_getBlackList20(nBlock And &HFF, BL_sorted(nBlock, 0))
                                    If (nBlock Mod 10 = 0) Then
                                        StatusBar(nBlock * 0.01F)

                                        DoEvents()
                                        If (go = False) Then Return False

                                    End If
                                Next nBlock

                                Dim nCustomerID As Byte = 255
                                Dim NrOfBytes As Byte = 0
                                Dim cnt0 As Integer = 0
                                Dim KeyType As Byte
                                Dim KeyData As Integer
                                Dim KeyData_s As String
                                Dim TimeFrom As Double
                                Dim TimeTo As Double
                                Dim BL_Nr As Integer
                                Dim BL_Antenna As Integer
                                Dim x As Integer

                                ' Each 5-byte entry is a key type followed by four key bytes in
                                ' big-endian order. For example, 1, 0, 0, 1, 2 gives type 1 and
                                ' key "00000102", which is 258. cnt0 stops the unpacking after nBL
                                ' entries, so unused slots in the last pack are never read. The
                                ' OEM fields are sent with customer 255 and zeros everywhere else.
                                For nBlock = 0 To nBLPacks - 1
                                    For x = 0 To 95 Step 5
                                        cnt0 = cnt0 + 1
                                        If cnt0 > nBL Then Exit For

                                        KeyType = BL_sorted(nBlock, x)
                                        KeyData_s = Hex0(BL_sorted(nBlock, x + 1), 2) & Hex0(BL_sorted(nBlock, x + 2), 2) & Hex0(BL_sorted(nBlock, x + 3), 2) & Hex0(BL_sorted(nBlock, x + 4), 2)
                                        KeyData = valHexStrI(KeyData_s)

                                        dalvobex.Set_KeyBuf(1, cnt0, KeyType, KeyData, NrOfBytes)
                                        dalvobex.Set_KeyBuf_OEM(1, cnt0, nCustomerID, TimeFrom, TimeTo, BL_Nr, BL_Antenna)
                                    Next
                                Next nBlock

                                cmd = DC_CMD_PRO_SETBLACKLIST
                                dalvobex.KeyDevice = 1
                                ' This uses the same retry rule as the transponder packets: -999
                                ' or a No answer ends the run, and Yes sends the same block again.
                                For nBlock = 1 To nBLPacks
retry_V:
                                    If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, nBlock, info) = 0) Then
                                        txt = t(625)
                                        If (LastDCReturnCode = -999) OrElse (MsgBox1(txt, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes) Then
                                            DisplayDebug("Command: V (SetBlacklist) failed.!", True)
                                            AppendText(t(45) & vbCrLf) ' DomProtokolError
                                            Return False
                                        End If
                                        GoTo retry_V
                                    Else
                                        Pause(20)
                                    End If
                                Next

                            End If
                            AppendText("(" & nBL & ") " & t(88) & vbCrLf)
                        End If
                    End If
                End If
            End If
            DoEvents()
            If (go = False) Then Return False

            If READ_EVENTS Then   ' read PROTECTOR events


                AppendText(t(90) & "... ")

                ''===================================================================================
                StatusBar(0)
                Pause(100)

                ' Any open events window is unloaded before the evt array is replaced with new
                ' data.
                If (events2F_loaded = True) Then
                    events2F.Unload()
                End If
                LoopActive = True
                DoEvents()

                Dim idx As Integer
                Dim nEventload As Integer
                Dim nEventPack As Integer
                Dim nRxc As Integer
                Dim nLen As Integer
                Dim ipx As Integer
                Dim idxC As Byte
                Dim nIdx As Integer
                Dim sEvtBlock As String
                Dim nEvtBytes As Byte

                info = ""

                ' evt is sized for 2000 records of 14 characters, which is indexes 0 to 28000. At
                ' most 200 blocks of 140 characters (28000 characters) are stored, so the array
                ' never overflows.
                nEventPack = 2000
                nRxc = nEventPack * 14
                ReDim evt(nRxc)

                idx = (-1)

                dalvobex.Set_EpromAddr(0, -1)
                cnt = 0
                Do
                    If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, DC_CMD_PRO_GETEVENTBLOCK, cnt, info) = 0) Then
                        txt = t(625)

                        ' Before giving up, the same all-zero write that follows a completed read
                        ' is made here, so both ways out of the loop end with that call. After a
                        ' Yes, Continue Do asks for the same block number again.
                        If (LastDCReturnCode = -999) OrElse (MsgBox1(txt, MsgBoxStyle.Question + MsgBoxStyle.YesNo, "") <> MsgBoxResult.Yes) Then
                            Dim nIdx0 As Integer = 0
                            Dim nIdx1 As Integer = 0
                            Dim nCode3 As Integer = 0
                            tmp = Chr(0)
                            ELS_DBwriteProtectorEvents(nIdx0, nIdx1, CShort(nCode3), tmp, 0)

                            DisplayDebug("Command: K8 (GetEventBlock) failed.!", True)
                            AppendText(t(45) & vbCrLf) ' DomProtokolError
                            Return False

                        End If
                        Continue Do
                    Else
                        Pause(20)
                    End If

                    ' Reading stops when a reply is empty, when a reply is not exactly 140
                    ' characters (after storing it), or after block 199.
                    nLen = Len(info)
                    If (nLen = 0) Then Exit Do

                    ' Multiplication binds before And, so this is the record count times 10, which
                    ' is the number of characters copied into sEvtBlock below; a full 140-character
                    ' reply gives 10 records and 100.
                    nEvtBytes = (nLen \ 14) * 10 And &HFF

                    idxC = cnt And &HFF
                    sEvtBlock = New String(dllChr(0), 100)
                    nIdx = 1
                    ' Only the first 10 of every 14 characters are kept for the database. A full
                    ' reply gives ten copies of 10 characters into the 100-character block. For a
                    ' 30-character reply, three copies are made, the last holding only 2
                    ' characters, while nEvtBytes is 20.
                    For ipx = 1 To nLen - 1 Step 14
                        Mid(sEvtBlock, nIdx, 10) = Mid(info, ipx, 10)
                        nIdx = nIdx + 10
                    Next ipx
                    sEvtBlock = ByteArrayToUnicodeString(StringToByteArray(sEvtBlock))

                    ' The block is stored with the current device type and number and with the
                    ' block number as a byte.
                    ELS_DBwriteProtectorEvents(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, idxC, sEvtBlock, nEvtBytes)

                    ' Progress is cnt times 0.005, so 200 blocks reach 1.0. It is updated every 20
                    ' blocks.
                    If cnt > 0 AndAlso (cnt Mod 20 = 0) Then StatusBar(cnt * 0.005F)

                    ' The whole raw reply, including all 14 characters of each record, is also
                    ' appended to evt. idx always points to the last character written.
                    For ipx = 1 To nLen
                        idx = idx + 1
                        evt(idx) = Asc(Mid(info, ipx, 1))
                    Next ipx
                    If nLen <> 140 Then
                        Exit Do
                    End If
                    cnt = cnt + 1
                    If cnt > 199 Then Exit Do
                Loop

                StatusBar(cnt * 0.005F)


                Dim nIdx00 As Integer = 0
                Dim nIdx01 As Integer = 0
                Dim nCode00 As Integer = 0
                tmp = Chr(0)
                ELS_DBwriteProtectorEvents(nIdx00, nIdx01, CShort(nCode00), tmp, 0)


                '==============================================================================================================================================================
                AppendText(t(88) & vbCrLf)

                ' In debug mode the record count is passed to the events window through its Tag as
                ' a string. For example, three full blocks leave idx at 419, which gives 420
                ' characters and 30 records.
                If DO_DEBUGMODE = True Then
                    LoopActive = False
                    Application.DoEvents()
                    idx = idx + 1
                    nEventload = idx \ 14

                    events2F.Tag = CStr(nEventload)
                    events2F.lv1.Tag = DeviceTyp
                    events2F.Show()

                End If


                ''====================================================================================

            End If
            DoEvents()

            ' bSoftReset is set only in the device-parameter step, when the device's sixth
            ' parameter byte was not 0.
            If (bSoftReset = True) Then
                cmd = DC_CMD_SOFTRESET
                dalvobex.Set_EpromAddr(0, -1)
                If (Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, cmd, -1, info) = 0) Then
                    DisplayDebug("Command: H8 (SetTrspMode) failed.!", True)
                    Return False
                End If

            End If

            ' The flag is removed only on this path, after every earlier step has succeeded.
            ELS_DBremoveFlag(devIdx, 1)

            ' Any nonzero battery state triggers the warning, including values above 3 that used
            ' the capacity bands earlier. The icon blinks five times (about 3 seconds) before the
            ' message with the state number appears.
            If (BatWS > 0) Then

                For cnt = 1 To 5

                    Sleep(300)
                    picBatterie.Visible = False
                    DoEvents()
                    Sleep(300)
                    picBatterie.Visible = True
                    DoEvents()
                Next cnt


                MsgBox1(t(539) & " " & t(538) & ": " & BatWS, MsgBoxStyle.Critical, "")

            End If


            ' The hint appears only when the zone had to be written. It uses the whole hours of
            ' the current UTC offset, which are truncated, so an offset of +5:30 shows 5 and one
            ' of -0:30 shows no message.
            If bTzEqual = False Then

                Dim myZone As TimeZone = TimeZone.CurrentTimeZone
                Dim DTS As String = myZone.DaylightName
                Dim UTC As TimeSpan = myZone.GetUtcOffset(DateTime.Now)
                Dim nUtcHours As Integer = UTC.Hours

                If (nUtcHours <> 0) Then
                    txt = using1S(t(626) & ": " & t(627), DTS) & vbCrLf & vbCrLf
                    txt = txt & using1I(t(628), nUtcHours)

                    MsgBox1(txt, MsgBoxStyle.Information, "")


                End If
            End If

            Return True
        End If

        ' This point is reached only when the event-mode request failed.
        Return False
    End Function
#End Region

End Class
