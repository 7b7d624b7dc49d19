''' <summary>
''' Wraps an external device database. It counts the stored devices, seeds demo devices and
''' transponders when none exist, checks and sets a password, and sweeps the database to remove
''' devices, transponders and event files whose type codes are not on fixed accepted lists. Records
''' are reached by index: device slots 0 to 199, transponder slots 0 to 2999 and event lists 0 to
''' 19. Each slot's call reports whether it holds a record. Data passes to and from the library in
''' strings holding one byte per char, built with dllChr and dllSetMID and read with dllMID.
''' create_demo_data runs only when DB_DeviceCount is 0. Every type it writes is on Check_Database's
''' accepted lists, so the seeded data passes the sweep.
''' </summary>
Module DLL_FUNCTIONS
    ''' <summary>
    ''' Probes every device slot from 0 to 199 and counts those for which ELS_DBgetELSdevice returns
    ''' 1. Empty slots between used ones are skipped rather than ending the scan, and an empty
    ''' database yields 0.
    ''' </summary>
    Function DB_DeviceCount() As Integer
        Dim devID As Integer
        Dim devType As Byte
        Dim devSN As Integer
        Dim s As String

        DB_DeviceCount = 0
        devID = 0
        Do
            ' Both buffers are rebuilt as zero bytes on each pass, 41 chars for the name and 21
            ' for the key, so no bytes from the previous slot carry over into the next call.
            s = New String(dllChr(0), 40 + 1)
            Dim dkey As String = New String(dllChr(0), 20 + 1)
            If ELS_DBgetELSdevice(devID, devType, devSN, s, dkey) = 1 Then
                DB_DeviceCount = DB_DeviceCount + 1
            End If
            devID = devID + 1
        Loop Until devID > 199
    End Function
    ''' <summary>
    ''' Seeds demo records only into a database with no devices, so a second run adds nothing. It
    ''' shows progress on statusF between PowerOn and PowerOff, creates thirteen devices and seven
    ''' transponders, and then stores DEMO=TRUE through addReg.
    ''' </summary>
    Sub create_demo_data()
        Dim m As String
        Dim dkey As String
        Dim iELS As Integer
        Dim devID As Integer
        Dim tID As Integer

        If DB_DeviceCount() > 0 Then Exit Sub

        ' Set here and restored to 0 at the end of the routine.
        ScreenMousePointer = 11

        statusF.PowerOn()

        If LG_GR Then
            m = "Demo Daten werden erzeugt ..."
        Else
            m = "Creating demo data ..."
        End If
        statusF.AddMsg(m)

        If LG_GR Then
            m = "Demo-Geräte werden erzeugt ..."
        Else
            m = "Creating dummy devices ..."
        End If
        statusF.AddMsg(m)

        ' Key buffers are 21 zero bytes with chosen 1-based positions overwritten. dkey and dkey34
        ' differ only in byte 2 (1 against 0), and dkey36 is identical to dkey34.
        dkey = New String(dllChr(0), 20 + 1)
        dllSetMID(dkey, 1, 3)
        dllSetMID(dkey, 2, 1)

        Dim dkey34 As String = New String(dllChr(0), 20 + 1)
        dllSetMID(dkey34, 1, 3)
        dllSetMID(dkey34, 2, 0)

        Dim dkey36 As String = New String(dllChr(0), 20 + 1)
        dllSetMID(dkey36, 1, 3)
        dllSetMID(dkey36, 2, 0)

        ' Starts as 21 bytes of 255 and clears only the last position, 21, to 0.
        Dim dkey38 As String = New String(dllChr(255), 20 + 1)
        dllSetMID(dkey38, 20 + 1, 0)

        ' dkeyP is shared by the devices of types 65 to 79 and 33/34. Bytes 10 to 20 are set here,
        ' and the positions not touched stay 0.
        Dim dkeyP As String = New String(dllChr(0), 20 + 1)
        dllSetMID(dkeyP, 1, 0)
        dllSetMID(dkeyP, 10, 5)
        dllSetMID(dkeyP, 11, 255)
        dllSetMID(dkeyP, 12, 255)
        dllSetMID(dkeyP, 17, 255)
        dllSetMID(dkeyP, 18, 255)
        dllSetMID(dkeyP, 19, 0)
        dllSetMID(dkeyP, 20, 1)

        ' Changing dkeyP_BDE leaves dkeyP intact. .NET strings are immutable, and the Mid
        ' statement in dllSetMID assigns a new string to the ByRef variable.
        Dim dkeyP_BDE As String = dkeyP
        dllSetMID(dkeyP_BDE, 1, 255)

        ' create dummy devices
        iELS = -267255808
        ' Each serial is the previous one plus CInt(Rnd() * 1000), a step of 0 to 1000. For
        ' example, Rnd = 0.4567 gives CInt(456.7) = 457. A step that rounds to 0 makes two devices
        ' share a serial.
        iELS = iELS + CInt(Rnd() * 1000)
        ' ELS_DBnewDevice returns the slot ID to fill. ELS_DBsetELSdevice then writes to that
        ' slot, repeating the same type and serial and adding the name padded with 40 spaces and
        ' the key buffer.
        devID = ELS_DBnewDevice(21, iELS)
        ELS_DBsetELSdevice(devID, 21, iELS, "ELS-P" & Space(40), dkey)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(50, iELS)
        ELS_DBsetELSdevice(devID, 50, iELS, "ELS AccessManager 32" & Space(40), dkey34)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(52, iELS)
        ELS_DBsetELSdevice(devID, 52, iELS, "ELS AccessManager 34" & Space(40), dkey36)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(54, iELS)
        ELS_DBsetELSdevice(devID, 54, iELS, "ELS AccessManager 36" & Space(40), dkey38)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(64, iELS)
        ' The names of these devices come from T() text lookups instead of literals. The padding
        ' still guarantees at least 40 chars.
        ELS_DBsetELSdevice(devID, 64, iELS, T(523) & Space(40), dkeyP_BDE)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(65, iELS)
        ELS_DBsetELSdevice(devID, 65, iELS, T(524) & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(71, iELS)
        ELS_DBsetELSdevice(devID, 71, iELS, "ELS Pro" & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(73, iELS)
        ELS_DBsetELSdevice(devID, 73, iELS, T(539) & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(75, iELS)
        ELS_DBsetELSdevice(devID, 75, iELS, T(540) & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(77, iELS)
        ELS_DBsetELSdevice(devID, 77, iELS, T(541) & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(79, iELS)
        ELS_DBsetELSdevice(devID, 79, iELS, T(542) & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(33, iELS)
        ELS_DBsetELSdevice(devID, 33, iELS, T(611) & Space(40), dkeyP)

        iELS = iELS + CInt(Rnd() * 1000)
        devID = ELS_DBnewDevice(34, iELS)
        ELS_DBsetELSdevice(devID, 34, iELS, T(612) & Space(40), dkeyP)

        If LG_GR Then
            m = "Demo-Transponder werden erzeugt ..."
        Else
            m = "Creating dummy transponders ..."
        End If
        statusF.AddMsg(m)

        ' create dummy transponder data
        tID = ELS_DBnewTransponder(1, 1)
        ELS_DBsetTransponder(tID, 1, 1, "Pan" & Space(20), "Peter" & Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(0) & dllChr(0) & New String(dllChr(0), 7) & " ")

        tID = ELS_DBnewTransponder(0, 2)
        ELS_DBsetTransponder(tID, 0, 2, "Duck" & Space(20), "Donald" & Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(0) & dllChr(0) & New String(dllChr(0), 7) & " ")

        tID = ELS_DBnewTransponder(12, 3)
        ELS_DBsetTransponder(tID, 12, 3, "Skywalker" & Space(20), "Luke" & Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(0) & dllChr(0) & New String(dllChr(0), 7) & " ")

        tID = ELS_DBnewTransponder(1, 4)
        ' Differs from the other data strings only in byte 11, which is 128 here and 64 in the
        ' next record.
        ELS_DBsetTransponder(tID, 1, 4, T(227) & Space(20), Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(128) & dllChr(0) & New String(dllChr(0), 7) & " ")

        tID = ELS_DBnewTransponder(1, 5)
        ELS_DBsetTransponder(tID, 1, 5, T(228) & Space(20), Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(64) & dllChr(0) & New String(dllChr(0), 7) & " ")
        tID = ELS_DBnewTransponder(42, 6)
        ELS_DBsetTransponder(tID, 42, 6, "Mouse" & Space(20), "Minni" & Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(0) & dllChr(0) & New String(dllChr(0), 7) & " ")
        tID = ELS_DBnewTransponder(43, 7)
        ELS_DBsetTransponder(tID, 43, 7, "Snoopy" & Space(20), Space(20), _
        dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(0) & dllChr(0) & New String(dllChr(0), 7) & " ")

        addReg("DEMO", "TRUE")

        ' Keeps the status display visible for three seconds before it is powered off.
        Sleep(3000)
        statusF.PowerOff()

        ScreenMousePointer = 0

    End Sub
    'password
    Sub setPassword(ByVal password As String)
        Dim pw As String
        pw = password + New String(dllChr(0), 8)
        DB_SetPassword(pw)
    End Sub
    ''' <summary>
    ''' Returns True at once if PasswordOK is set. Otherwise it tests an eight-zero-byte buffer, and
    ''' only when that is rejected does it prompt for input. The input is padded the same way as in
    ''' setPassword before it is checked. The routine never assigns PasswordOK itself.
    ''' </summary>
    Function checkPassword() As Boolean
        Dim pwInput As String
        Dim pw As String
        checkPassword = False

        If PasswordOK Then
            checkPassword = True
            Exit Function
        End If

        pw = New String(dllChr(0), 8)
        If DB_CheckPassword(pw) > 0 Then
            checkPassword = True
        Else
            pwInput = InputBox(T(236), "[!]")
            pwInput = pwInput + New String(dllChr(0), 8)
            If DB_CheckPassword(pwInput) > 0 Then
                checkPassword = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Runs three passes: devices, transponders and per-device event files. A record whose type is
    ''' not accepted triggers a Yes/No prompt. Answering No, or a failed delete, returns False
    ''' immediately and leaves the remaining records unchecked. True is returned only after all
    ''' three passes finish.
    ''' </summary>
    Public Function Check_Database() As Boolean
        Dim DevID As Integer
        Dim nType As Byte
        Dim devSN As Integer
        Dim nSN As Integer
        Dim sDummy As String
        Dim msg As String
        Dim title As String

        Dim REC As String
        Dim RecCnt As Byte
        Dim eDev As Byte

        Dim s As String
        Dim s_name As String
        Dim s_vorname As String

        ' **************** Devices
        DevID = 0
        Do
            sDummy = New String(dllChr(0), 41)
            Dim dkey As String = New String(dllChr(0), 20 + 1)
            If ELS_DBgetELSdevice(DevID, nType, devSN, sDummy, dkey) = 1 Then

                ' The empty Case branches accept the listed types, and only Case Else acts. These
                ' lists match the device types create_demo_data writes.
                Select Case nType
                    Case 21 'ELS-P
                    Case 33, 34 ' ELC
                    Case 50, 52, 54 ' AM
                    Case 64, 65, 71, 73, 75, 77, 79
                    Case Else
                        ' Keeps the first 40 chars of the 41-char name buffer and trims trailing
                        ' spaces to form the prompt's first line.
                        sDummy = RTrim(Mid(sDummy, 1, 40)) + vbCrLf
                        sDummy = sDummy + hex0(nType, 2) + "." + hex0(devSN, 8) + vbCrLf + vbCrLf + T(182) + Space(10)
                        Dim ret As MsgBoxResult
                        If LG_GR Then
                            title = "Gerät löschen"
                        Else
                            title = "Delete device"
                        End If
                        ret = MsgBox(sDummy, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, title)
                        If ret <> MsgBoxResult.Yes Then
                            Exit Function
                        End If
                        If Not ELS_DBdeleteELSdeviceID(DevID) Then
                            If LG_GR Then
                                MsgBox1("Fehler beim Löschen des Geräts.!", vbExclamation, "")
                            Else
                                MsgBox1("Failed to delete the device.!", vbExclamation, "")
                            End If
                            Exit Function
                        End If
                End Select
            End If

            DevID = DevID + 1

        Loop Until DevID > 199


        ' **************** Transpodner

        DevID = 0
        Do
            ' Each buffer is 21 chars. sDummy is reused here as the data field that
            ' ELS_DBgetTransponder fills.
            sDummy = New String(dllChr(0), 20 + 1)
            s_name = New String(dllChr(0), 20 + 1)
            s_vorname = New String(dllChr(0), 20 + 1)
            If ELS_DBgetTransponder(DevID, nType, nSN, s_name, s_vorname, sDummy) = 1 Then

                Select Case nType
                    ' All the types create_demo_data writes (0, 1, 12, 42 and 43) are accepted
                    ' here.
                    Case 0, 1, 12, 42, 43 ' persönlicher Transponder
                    Case 2, 3 ' Einkaufsliste
                    Case Else
                        s = NameVorname(s_name, s_vorname, 20) + vbCrLf
                        s = s + hex0(nType, 2) + "." + hex0(nSN, 8) + vbCrLf + vbCrLf + T(222) + Space(10)
                        If LG_GR Then
                            title = "Transponder löschen"
                        Else
                            title = "Delete transponder"
                        End If
                        Dim ret As MsgBoxResult
                        ret = MsgBox(s, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, title)
                        If ret <> MsgBoxResult.Yes Then
                            Exit Function
                        End If

                        If Not ELS_DBdeleteTransponderID(DevID) Then
                            If LG_GR Then
                                MsgBox1("Fehler beim Löschen des Transponders.!", vbExclamation, "")
                            Else
                                MsgBox1("Failed to delete the transponder.!", vbExclamation, "")
                            End If
                            Exit Function
                        End If
                End Select
            End If

            DevID = DevID + 1

        Loop Until DevID > 2999

        '***************** Events
        eDev = 0
        Do
            ' read device events from ...
            REC = New String(dllChr(0), 50)
            ' RecCnt is the number of 5-byte entries written into REC for list eDev, and the
            ' 50-char buffer holds at most ten. A count of 0 ends the whole event pass, so later
            ' lists are not read.
            RecCnt = ELS_getEventsDeviceList(eDev, REC)
            If RecCnt = 0 Then Exit Do

            ' DevID is reused here as the entry index. Entry k starts at char 5k + 1. For example,
            ' entry 2 spans chars 11 to 15, with char 11 as the type and chars 12 to 15 as the
            ' serial.
            For DevID = 0 To RecCnt - 1
                Dim DevNrLo As Integer
                Dim DevTypeStr As String
                Dim DevNr As String
                Dim DevType As Byte
                DevNrLo = 5 * DevID + 1
                DevTypeStr = hex0(dllMID(REC, DevNrLo), 2)
                ' The four serial bytes are joined as hex text with the first byte leftmost, so
                ' after HStr2Int the first byte is the most significant. For example, bytes 00 01
                ' 02 03 become "00010203", which is 66051.
                DevNr = hex0(dllMID(REC, DevNrLo + 1), 2) _
                      + hex0(dllMID(REC, DevNrLo + 2), 2) _
                      + hex0(dllMID(REC, DevNrLo + 3), 2) _
                      + hex0(dllMID(REC, DevNrLo + 4), 2)
                DevType = HStr2Byte(DevTypeStr)
                devSN = HStr2Int(DevNr)
                Select Case DevType
                    ' The union of the device types accepted in the device pass above.
                    Case 21, 33, 34, 50, 52, 54, 64, 65, 71, 73, 75, 77, 79
                    Case Else
                        If LG_GR Then
                            msg = "Gerät" + vbCrLf
                            msg = msg + hex0(DevType, 2) + "." + hex0(devSN, 8) + vbCrLf + vbCrLf + "Ereignisse des Geräts löschen.?" + Space(10)
                        Else
                            msg = "Device" + vbCrLf
                            msg = msg + hex0(DevType, 2) + "." + hex0(devSN, 8) + vbCrLf + vbCrLf + "Delete device events.?" + Space(10)
                        End If
                        If LG_GR Then
                            title = "Ereignisse löschen"
                        Else
                            title = "Delete events"
                        End If
                        If MsgBox(msg, vbYesNo Or vbQuestion, title) <> vbYes Then
                            Exit Function
                        Else
                            Dim ret As Byte
                            ' Only a return value of 1 counts as success. Anything else reports
                            ' the error and stops the whole check.
                            ret = ELS_delEvents(DevType, devSN)
                            If ret <> 1 Then
                                If LG_GR Then
                                    MsgBox1("Fehler beim Löschen der Ereignisdatei.!", vbExclamation, "")
                                Else
                                    MsgBox1("Failed to delete the event file.!", vbExclamation, "")
                                End If
                                Exit Function
                            End If
                        End If
                End Select
            Next DevID ' loop deviceIDx
            eDev = eDev + 1
        Loop Until eDev > 19

        Check_Database = True ' everything ok

    End Function

    ' Buffer helpers for the DLL's string buffers, one char per byte (ChrW/AscW, not the ANSI Chr).
    Function dllChr(ByVal b As Integer) As String
        Return ChrW(b And &HFF)
    End Function
    ' The byte at char position pos (1-based); 0 past the end.
    Function dllMID(ByVal s As String, ByVal pos As Integer) As Integer
        If pos > Len(s) Then Return 0
        ' The mask keeps the result in 0..255 even if the char holds a larger code.
        Return AscW(Mid(s, pos, 1)) And &HFF
    End Function
    ' Byte i (0-based) of a buffer packed two bytes a char, low byte first; 0 past the end.
    Function dllMIDB(ByVal s As String, ByVal i As Integer) As Long
        If i \ 2 >= Len(s) Then Return 0
        Return (AscW(s.Chars(i \ 2)) >> (8 * (i Mod 2))) And &HFF
    End Function
    ''' <summary>
    ''' Writes one byte as a char at 1-based position pos. If pos lies past the end, the string is
    ''' first padded with zero chars. For example, writing position 25 into a 21-char buffer grows
    ''' it to 25 chars, and the length never shrinks.
    ''' </summary>
    Sub dllSetMID(ByRef s As String, ByVal pos As Integer, ByVal b As Integer)
        If Len(s) < pos Then s = s & New String(ChrW(0), pos - Len(s))
        Mid(s, pos, 1) = ChrW(b And &HFF)
    End Sub
    ' Byte n of v, n = 0 the least significant.
    Function dllMIDInt(ByVal v As Integer, ByVal n As Integer) As Integer
        Return (v >> (8 * n)) And &HFF
    End Function

End Module
