Option Strict Off
Option Explicit On

Imports ELSmobile53.FUNCTIONS1
Imports ELSmobile53.ELS_MOBILE
Imports ELSmobile53.API_DECLARES
Imports ELSmobile53.DLL_DECLARES
Imports ELSmobile53.USINGX


Partial Friend Class onebuttongoF
    Inherits System.Windows.Forms.Form

    Private Function GO_FOR_PROTECTOR_OR_GUARDIAN(Optional IsGuardian As Boolean = False) As Boolean


        Dim c As Byte

        Dim a, b, e, f, h, i, k As Byte

        Dim m As Boolean

        Dim p, s, v, x, y As Byte

        Dim cv, bs, bt As Byte

        Dim ay As Byte

        Dim bc As Integer
        Dim bd As Byte
        Dim be As Integer
        Dim bf, bg As String

        Dim bj As Byte
        Dim bk As Byte
        Dim bl As Integer
        Dim bn() As Byte
        Dim bo As Boolean
        Dim bp As Boolean
        Dim bw As String
        Dim bx As Integer
        Dim cb As Boolean
        Dim cc As Byte
        Dim cd As Byte

        Dim ch As Boolean
        Dim ci As Boolean
        Dim cj As Integer
        Dim ck As Byte
        Dim cl As Byte
        Dim cm As Byte
        Dim cn As Byte
        Dim co As String
        Dim cp As Integer
        Dim cq As Byte
        Dim cr As Byte
        Dim ct As String
        Dim cz As Byte
        Dim da() As Byte
        Dim dc() As Byte
        Dim dd, df As String

        Dim ac As String
        Dim ax As String
        Dim aw As String
        Dim aq5Byte1 As Byte
        Dim aq5Byte2 As Byte

        Dim db As Integer

        Dim n As String

        Dim aqErr As Byte
        Dim aqX As Integer

        Dim aaa As String

        Dim av1Byte1 As Byte
        Dim av1Byte2 As Byte
        Dim av1Byte3 As Byte
        Dim av1Byte4 As Byte
        Dim av1Byte5 As Byte

        Dim ax5val As Integer
        Dim ay5val As Integer
        Dim az5val As Integer

        Dim dp As Integer
        Dim aq10Byte1 As Byte

        Dim cv5Byte1 As Byte
        Dim cv5Byte2 As Byte
        Dim cv5Byte3 As Byte
        Dim cv5Byte4 As Byte

        Dim cx5Byte1 As Byte
        Dim cx5Byte2 As Byte
        Dim cx5Byte3 As Byte

        Dim holProtector As Boolean

        Dim aThing As String
        Dim thing As String

        Dim aar As String

        Dim strProtector As String

        If IsGuardian Then
            strProtector = "ELS Guardian"
        Else
            strProtector = "ELS Protector"
        End If

        ' Every early Exit Function from here on returns False. Only the device-not-found branch
        ' and the full run to the end return True.
        GO_FOR_PROTECTOR_OR_GUARDIAN = False

        dp = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)


        ' A lookup result of 200 ends the run with True before the handheld sends any command to
        ' the device.
        If dp = 200 Then
            AppendText(AddHdLR(t(98)) & vbNewLine)
            AppendText(t(80) & vbNewLine)
            GO_FOR_PROTECTOR_OR_GUARDIAN = True
            Exit Function
        Else
            aar = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8)
            AppendText(AddChr34(aar) & vbNewLine & vbNewLine)

            ' The buffers must be pre-sized for the DLL to fill. Only the first 40 characters of
            ' the 41-character name buffer are shown.
            aaa = New String(dllChr(0), 41)
            ax = New String(dllChr(0), 21)
            AppendText(t(53) & ": ")
            If ELS_DBgetELSdevice(dp, bd, bc, aaa, ax) = 1 Then
                AppendText(AddChr34(RTrim(Mid(aaa, 1, 40))) & vbNewLine)
            Else
                AppendText(AddHdLR(t(98)) & vbNewLine)
            End If
        End If


        ' If the battery query fails, c stays 0 and aq5Byte2 stays 0. The device record then
        ' stores 0, and the battery image follows the default y of 0.
        If PROTECTOR_getBattery(aq5Byte2, y, cv, bs, bt) > 0 Then

            ' Codes 1 to 3 become states 5 to 7. Otherwise the level is banded, for example y = 80
            ' gives 1, 60 gives 2, 30 gives 3 and 10 gives 4.
            Select Case aq5Byte2
                Case 1
                    c = 5
                Case 2
                    c = 6
                Case 3
                    c = 7
                Case Else
                    If y >= 75 Then
                        c = 1
                    Else
                        If y >= 50 Then
                            c = 2
                        Else
                            If y >= 25 Then
                                c = 3
                            Else
                                c = 4
                            End If
                        End If
                    End If
            End Select

        End If

        Select Case aq5Byte2
            Case 1, 2, 3
                picBatterie.Image = picBatterie2.ErrorImage
            Case Else
                If y >= 50 Then
                    picBatterie.Image = picBatterie2.InitialImage
                Else
                    picBatterie.Image = picBatterie2.Image
                End If
        End Select
        picBatterie.Visible = True

        DoEvents()
        ' The battery state goes into byte 20 of the device record and is saved before any other
        ' step, so it is kept even if the run stops later.
        dllSetMID(ax, 20, c)
        ELS_DBsetELSdevice(dp, bd, bc, aaa, ax)

        DoEvents()
        ' go is checked between steps. Clearing it stops the run at the next check, and the
        ' function returns False.
        If go = False Then Exit Function


        ' Mode values above 2 are treated as 0, the unknown mode.
        ay = dllMID(ax, 1)
        If ay > 2 Then ay = 0
        av1Byte1 = DB_GetDbMode()
        If av1Byte1 > 2 Then av1Byte1 = 0

        holProtector = (av1Byte1 = 2)

        ' The IDs are big-endian. For example, bytes 01 02 03 give 65536 + 512 + 3 = 66051. bx is
        ' 16 bits wide, and az5val is built from bytes 13 to 16 as 32 bits.
        ay5val = dllMID(ax, 2) * 65536 + dllMID(ax, 3) * 256 + dllMID(ax, 4)
        ax5val = dllMID(ax, 5) * 65536 + dllMID(ax, 6) * 256 + dllMID(ax, 7)
        bx = dllMID(ax, 8) * 256 + dllMID(ax, 9)
        az5val = valHexStrI(hex0(dllMID(ax, 13), 2) & hex0(dllMID(ax, 14), 2) & hex0(dllMID(ax, 15), 2) & hex0(dllMID(ax, 16), 2))

        ' bp marks a record whose ax5val is FFFF42 and bx is FFFF. It routes the device to the
        ' reset path and later limits the blacklist step to erasing.
        bp = (ax5val = &HFFFF42) And (bx = &HFFFF)
        bo = (CURRENT_DEVICE_TYPE = 64)

        ' The stored IDs and mode are written (subD02) only when the system mode is nonzero, bp is
        ' not set and the device type is not 64. Every other case falls into adam.
        If av1Byte1 Then
            If bp Then
                GoTo adam
            End If

            If Not bo Then
                GoTo subD02
            End If
        End If
adam:

        ' This path overwrites the device IDs with all-ones and sets mode 0.
        ay5val = &HFFFFFF
        ax5val = &HFFFFFF
        bx = &HFFFF
        az5val = -1

        aqErr = PROTECTOR_setIDs(ay5val, ax5val, bx, az5val)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

        AppendText(t(525) & ": " & t(526) & "... ") 'Device mode: unknown
        aqErr = PROTECTOR_setDBMode(0)
        If aqErr = 0 Then
            AppendText(t(45) & vbNewLine)
            Exit Function
        Else
            AppendText(t(88) & vbNewLine)
        End If

        GoTo neuw
subD02:
        aqErr = PROTECTOR_setIDs(ay5val, ax5val, bx, az5val)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

        If av1Byte1 = 1 Then AppendText(t(525) & ": " & t(527) & "... ") 'Device mode: always
        If av1Byte1 = 2 Then AppendText(t(525) & ": " & t(528) & "... ") 'Device mode: holidays
        aqErr = PROTECTOR_setDBMode(av1Byte1)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function
        AppendText(t(88) & vbNewLine)

        ' m is set only on the stored-IDs path. Later it caps the transponder count at 300.
        m = True

neuw:
        DoEvents()
        If go = False Then Exit Function


        Select Case av1Byte1
            Case 1
                aThing = t(527)
            Case 2
                aThing = t(528)
            Case Else
                aThing = t(526)
        End Select

        Select Case ay
            Case 1
                ac = t(527)
            Case 2
                ac = t(528)
            Case Else
                ac = t(526)
        End Select

        ' The mismatch warning is suppressed for type 64 devices and for bp records, because both
        ' are reset to mode 0 on purpose.
        If ay <> av1Byte1 Then
            If bo = False Then
                If bp = False Then
                    aw = using2S("Warning: Device DbMode (#) is different from System DbMode (#).!", ac, aThing)
                    AppendText(aw & vbNewLine)
                End If

            End If
        End If

        aqErr = PROTECTOR_getDeviceFirmware(aq5Byte1, cv5Byte1, cv5Byte4, cv5Byte2)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

        bw = Mid(Hex(cv5Byte2), 1, 1) & "." & hex0(cv5Byte2, 1) & " - " & hex0(aq5Byte1, 2) & "." & hex0(cv5Byte1, 2) & ".20" & hex0(cv5Byte4, 2)
        AppendText(t(51) & ": " & AddChr34(bw) & vbNewLine) 'Firmware

        ReDim bn(9)
        ELS_DBgetELSdevice2(dp, bn(0))
        ' bn(0) caches the firmware version in the DB and is rewritten only when it changes. bn(1)
        ' and bn(2) are read later for the event read mode and free access.
        If bn(0) <> cv5Byte2 Then
            bn(0) = cv5Byte2
            ELS_DBsetELSdevice2(dp, bn(0))
        End If

        DoEvents()
        If go = False Then Exit Function

        If PROGRAM_TIMEANDDATE = True Then
            PDA_getSystemDateTime(cv5Byte3, aq5Byte1, cv5Byte1, aq10Byte1, cv5Byte4, cx5Byte1, cx5Byte2, cx5Byte3)

            If PROTECTOR_setDateAndTime(aq5Byte1, cv5Byte1, aq10Byte1, cv5Byte4, cv5Byte3, cx5Byte1, cx5Byte2, cx5Byte3) = 1 Then
                AppendText(t(81) & ": " & str0(aq5Byte1, 2, False) & "." & str0(cv5Byte1, 2, False) & ".20" & str0(cv5Byte4, 2, False) & vbNewLine)
                AppendText(t(82) & ": " & str0(cx5Byte1, 2, False) & ":" & str0(cx5Byte2, 2, False) & ":" & str0(cx5Byte3, 2, False) & vbNewLine)
            Else
                AppendText(t(83) & vbNewLine)
                Exit Function
            End If

            thing = String.Format("OBG: wrote time and date to {0} [0047]", strProtector)
            PDA_log(thing)
        End If

        DoEvents()
        If go = False Then Exit Function

        ct = New String(dllChr(0), 84)
        If PROGRAM_TIMEZONES = True Then
            AppendText(t(6) & " ")
            DoEvents()

            ' All 31 slots are always written. A slot missing from the DB is overwritten with 84
            ' bytes of 255 so that the device drops it.
            For a = 1 To 31

                If ELS_DBreadTim(a, ct) = 1 Then
                    If PROTECTOR_writeTimezone(a, ct) <> 1 Then
                        AppendText(vbNewLine & t(85) & " " & t(7) & " " & a & vbNewLine)
                        Exit Function
                    End If
                Else ' erase (255)

                    ct = New String(dllChr(255), 84)

                    If PROTECTOR_writeTimezone(a, ct) <> 1 Then
                        AppendText(vbNewLine & t(85) & " " & t(7) & " " & a & vbNewLine)
                        Exit Function
                    End If
                End If

                ' The status bar updates on every fifth slot, for example a = 10 shows 10/31.
                If (a Mod 5 = 0) Then StatusBar(a / 31)
                DoEvents()
                If go = False Then Exit Function

            Next a

            AppendText(" " & t(84) & vbNewLine)

            thing = String.Format("OBG: wrote timzones to {0} [0048]", strProtector)
            PDA_log(thing)
        End If

        DoEvents()
        If go = False Then Exit Function


        If PROGRAM_HOLIDAYS = True Then
            AppendText(t(9) & " ")

            DoEvents()

            ' Clearing first means that holiday slots 0 to 31 absent from the DB end up empty on
            ' the device. The vacation slots 0 to 14 below work the same way.
            ELS_P_clearHolidays()

            For bj = 0 To 31

                If ELS_DBreadHol(bj, h, p, e, v) = 1 Then
                    ELS_P_setHoliday(bj, h, p, e, v)
                End If

            Next bj

            'decide if holidays can be written or not
            If PROTECTOR_writeHolidays() <> 1 Then
                AppendText(vbNewLine & t(85) & " " & t(9) & vbNewLine)
                Exit Function
            Else
                AppendText(t(84) & vbNewLine)
            End If

            thing = "OBG: wrote holidays to ELS-P/AccessManager [0049]"
            PDA_log(thing)
        End If


        DoEvents()
        If go = False Then Exit Function

        If PROGRAM_VACATIONS = True Then
            AppendText(t(8) & " ")

            ELS_P_clearVacation()

            For bk = 0 To 14

                If ELS_DBreadVac(bk, h, p, e, v, i, s, f, x) = 1 Then

                    ELS_P_setVacation(bk, h, p, e, v, i, s, f, x)
                End If

            Next bk

            'decide if vacations can be written or not
            If PROTECTOR_writeVacation() <> 1 Then
                AppendText(vbNewLine & t(85) & " " & t(8) & vbNewLine)
                Exit Function
            Else
                AppendText(" " & t(84) & vbNewLine)
            End If

            thing = String.Format("OBG: wrote vacations to {0} [0050]", strProtector)
            PDA_log(thing)
        End If

        DoEvents()
        If go = False Then Exit Function

        If PROGRAM_SPS Then

            'SPS Settings
            ' byte 10: Relais time
            ' byte 11: Passage mode time
            ' byte 12: arming time

            av1Byte2 = dllMID(ax, 10)
            ' Any value outside its accepted range is sent as 255. The ranges are: relay time 1 to
            ' 30, passage 0 to 31, arming 0 to 4, A and B 0 to 32. Byte 19 is sent as 2, or as 0
            ' otherwise.
            If av1Byte2 >= 1 And av1Byte2 <= 30 Then
                AppendText(t(529) & ": " & av1Byte2 & " " & t(199) & vbNewLine) 'Relais time
            Else
                av1Byte2 = 255
            End If

            av1Byte3 = dllMID(ax, 11)
            If av1Byte3 <= 31 Then
                AppendText(t(530) & ": " & av1Byte3 & vbNewLine) 'Passage mode time
            Else
                av1Byte3 = 255
            End If

            av1Byte4 = dllMID(ax, 12)
            If av1Byte4 <= 4 Then
                AppendText(t(531) & ": " & av1Byte4 & vbNewLine) 'arming time
            Else
                av1Byte4 = 255
            End If

            cc = dllMID(ax, 17)
            If cc <= 32 Then
                AppendText(t(599) & " <A>: " & cc & vbNewLine)
            Else
                cc = 255
            End If

            cd = dllMID(ax, 18)
            If cd <= 32 Then
                AppendText(t(599) & " <B>: " & cd & vbNewLine)
            Else
                cd = 255
            End If

            av1Byte5 = dllMID(ax, 19)
            If av1Byte5 = 2 Then
                AppendText(t(595) & ": " & t(190) & vbNewLine)
            Else
                AppendText(t(595) & ": " & t(191) & vbNewLine)
                av1Byte5 = 0
            End If

            '----- here the best place to write Free Access = Codelock (GUARDIAN only!) --------

            If IsGuardian Then
                cz = bn(2) 'Free Access = Codelock (GUARDIAN only)
            Else
                cz = 255 'undefined for the Protector
            End If

            'It does not make sense to read EXISTING Values of the device here to put on the device again. It behaves like NMC.
            'It is better in THIS case to read EXISTING Values of the DB (not the device!) to put on the device again.

            ReDim da(6)

            'see what's going to change
            aqErr = PROTECTOR_getParameters(da(0), da(1), da(2), da(3), da(4), da(5), da(6))
            If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function
            ' A change in byte 19 triggers a soft reset at the end instead of a plain disconnect.
            If av1Byte5 <> da(5) Then ch = True 'graphic display restart

            aqErr = PROTECTOR_setParameters(av1Byte2, av1Byte3, av1Byte4, cc, cd, av1Byte5, cz)
            If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function
        End If

        DoEvents()
        If go = False Then Exit Function

        '----------- EVTXMODE ----------------------------

        If IsGuardian Then
            ' EVTXMODE is read only from firmware &H31 on a Guardian and from &H21 on a Protector.
            ' For example, a Protector with &H25 qualifies.
            cb = (cv5Byte2 >= &H31)
        Else
            cb = (cv5Byte2 >= &H21)
        End If

        If cb = True Then
            aqErr = PROTECTOR_ReadEVTXMODE(k)
            If aqErr <> 1 Then Call AppendText(t(45) & vbNewLine) : Exit Function

            Thing = t(613) & ": "
            Select Case k
                Case 1
                    Thing = Thing & using1I(t(614), 1)
                Case 2
                    Thing = Thing & using1I(t(614), 2)
                Case Else
                    Thing = Thing & t(191)
            End Select
            Call AppendText(Thing & vbNewLine)

            DoEvents()
            If go = False Then Exit Function

        End If

        If IsGuardian = False Then
            'Event Read Mode Protector only ----------------------------

            cb = (cv5Byte2 >= &H25)
            If cb = True Then
                ' bn(1) is 0-based. It is shown as #1 to #4.
                db = bn(1) '0 to 3 ,1 to 4 in NMC

                ReDim dc(6)

                Call ELS_DBgetELSdevDB1(db, dc(1))
                n = ""
                For bl = 1 To 6
                    n = n & hex0(dc(bl), 2)
                Next bl

                dd = New String(dllChr(0), 3)
                ' Six bytes at &H81 are compared as hex text with the DB copy. On a mismatch,
                ' dc(0) carries the address &H81 ahead of the six data bytes, so seven bytes are
                ' written.
                aqErr = PROTECTOR_ReadVEEPROM(&H81, 6, dd)

                If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

                df = ""
                For bl = 0 To 5
                    df = df & hex0(dllMIDB(dd, bl), 2)
                Next bl

                If n <> df Then
                    dc(0) = &H81
                    aqErr = PROTECTOR_WriteVEEPROM(7, dc(0))

                    ' A successful rewrite sets ci, which forces the soft reset at the end.
                    If aqErr = 1 Then ci = True
                End If

                Thing = t(619) & ": "
                Select Case db
                    Case 0, 1, 2, 3
                        Thing = Thing & Format2("#" & db + 1, n)
                    Case Else
                        Thing = Thing & t(191)
                End Select


                If ci = True Then
                    Thing = Thing & " " & "[+]"
                End If

                Call AppendText(Thing & vbNewLine)

                DoEvents()
                If go = False Then Exit Function

            End If

        End If

        ' ax is reused from here on as the transponder buffer. Any device-record field must
        ' therefore be read before this point.
        co = New String(dllChr(0), 21)
        bg = New String(dllChr(0), 21)
        ax = New String(dllChr(0), 21)

        If PROGRAM_TRANSPONDERS Then

            PROTECTOR_flushAuthorisations()

            aqErr = PROTECTOR_delAllAuthorisations()
            If aqErr <> 1 Then AppendText(t(45) & vbNewLine) : Exit Function

            aqX = 0

            AppendText(t(96) & vbNewLine)

            cj = 0

            TIME_PASSED(0)

            ' DB IDs 0 to 2999 are scanned. Only transponders with a LOC entry for this device are
            ' kept. The sort key is the 2-digit type followed by the 8-digit number, for example
            ' cq = 1 and cp = &H1A2B give "010000001A2B".
            For bl = 0 To 2999

                If ELS_DBgetTransponder(bl, cq, cp, co, bg, ax) = 1 Then

                    If ELS_DBreadLOC(dp, bl, cm, cl, cn, ck) = 1 Then

                        sortTRD(cj) = hex0(cq, 2) & hex0(cp, 8)
                        sortID(cj) = bl
                        cj += 1

                    End If
                End If

                ' During the scan the device firmware is queried periodically. A failed query ends
                ' the run before any authorisation is added.
                If TIME_PASSED(800) > 0 Then

                    aqErr = PROTECTOR_getDeviceFirmware(aq5Byte1, cv5Byte1, cv5Byte4, cv5Byte2)
                    If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

                    StatusBar(bl / 3000)
                End If
            Next bl

            ' The limits are 300 on the stored-IDs path, 1000 when bd is &H40, and 3000 in every
            ' case.
            If m And cj > 300 Then
                AppendText(t(100) & " " & cj)
                thing = "OBG: too many transponders (" & cj & ") for this device! [0057]"
                PDA_log(thing)
                Exit Function
            End If

            If bd = &H40 And cj > 1000 Then
                AppendText(t(101) & " " & cj)
                thing = "OBG: too many transponders (" & cj & ") for this device! [0057]"
                PDA_log(thing)
                Exit Function
            End If

            If cj > 3000 Then
                AppendText(t(99) & " " & cj)
                thing = "OBG: too many transponders (" & cj & ") for this device! [0057]"
                PDA_log(thing)
                Exit Function
            End If

            aqErr = PROTECTOR_getDeviceFirmware(aq5Byte1, cv5Byte1, cv5Byte4, cv5Byte2)
            If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

            StatusBar(1)

            AppendText(t(97) & " ..." & vbNewLine)
            DoEvents()

            'sort by value of authorization (TRD)
            LSort_PROTECTOR(0, cj - 1)

            AppendText(t(13) & " ")

            For bl = 0 To cj - 1 'j can be 0 (if all keys expired in past)

                If ELS_DBreadLOC(dp, sortID(bl), cm, cl, cn, ck) = 1 Then
                    ELS_DBgetTransponder(sortID(bl), cq, cp, co, bg, ax)
                    b = dllMID(ax, 12)

                    ' A type of 255 is skipped without being counted.
                    If cq < 255 Then

                        cr = PROTECTOR_addAuthorisation(cq, cp, b, dllMID(ax, 1), dllMID(ax, 2), dllMID(ax, 3), dllMID(ax, 4), dllMID(ax, 5), dllMID(ax, 6), dllMID(ax, 7), dllMID(ax, 8), dllMID(ax, 9), dllMID(ax, 10), cm, dllMID(ax, 11), ck)
                        ' Only result 1 is counted. Results 0 and 2 abort the run. Any other value
                        ' is neither counted nor fatal.
                        Select Case cr

                            Case 0

                                AppendText(t(87) & " - ID=" & sortID(bl) & vbNewLine)
                                AppendText(t(45) & vbNewLine)
                                Exit Function

                            Case 1

                                aqX += 1

                            Case 2

                                AppendText(t(86) & " - ID=" & sortID(bl) & vbNewLine)

                                AppendText(t(45) & vbNewLine)
                                Exit Function

                        End Select

                    End If
                End If

                If (bl Mod 40 = 0) Then
                    StatusBar(bl / cj)
                    DoEvents()
                    If go = False Then Exit Function
                End If

            Next bl

            ' The final flush decides the outcome. 1 is logged as success, while 2 (denied) and 0
            ' (connection) abort.
            cr = PROTECTOR_flushAuthorisations()
            If cr = 1 Then
                AppendText(t(88) & "." & vbNewLine)
                AppendText(aqX & " " & t(89) & vbNewLine)

                thing = String.Format("OBG: wrote transponder rights to {0} [0059]", strProtector)
                PDA_log(thing)

            End If

            If cr = 2 Then
                AppendText(t(86) & vbNewLine)
                thing = String.Format("OBG: writing transponders: denied by {0} [0060]", strProtector)
                PDA_log(thing)
                AppendText(t(45) & vbNewLine)
                Exit Function
            End If

            If cr = 0 Then
                AppendText(t(87) & vbNewLine)
                thing = String.Format("OBG: writing transponders: connection problem to {0} [0061]", strProtector)
                PDA_log(thing)
                AppendText(t(45) & vbNewLine)
                Exit Function
            End If
        End If

        DoEvents()
        If go = False Then Exit Function

        bf = New String(dllChr(0), 100)
        be = 0


        If READ_EVENTS = True Then
            AppendText(t(90) & " ")

            ' Up to 200 blocks of 100 characters are read. A return of 1 is the error case, 0
            ' marks the last block, and any other value continues the loop.
            For a = 0 To 199

                aqErr = PROTECTOR_getEventsBlockwise(bf, a)

                If aqErr = 1 Then

                    AppendText(vbNewLine & t(91) & " " & a & vbNewLine)
                    thing = "OBG: error reading block " & a & " of " & strProtector & " [0162]"
                    PDA_log(thing)
                    AppendText(t(45) & vbNewLine)
                    ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
                    Exit Function
                Else
                    ELS_DBwriteProtectorEvents(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, a, Mid(bf, 1, 100), aqErr)
                    If aqErr = 0 Then Exit For
                End If

                If (a Mod 10 = 0) Then
                    ' a * 0.005 equals a / 200. For example, block 100 shows half progress.
                    StatusBar(a * 0.005)
                    DoEvents()
                    If go = False Then ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0) : Exit Function
                End If

            Next a

            AppendText(t(88) & vbNewLine)

            Thing = String.Format("OBG: finished reading events of {0} [0063]", strProtector)
            PDA_log(thing)

            ' The all-zero call closes the event write after the loop ends.
            ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
        End If

        DoEvents()
        If go = False Then Exit Function

        'decide if blacklist can be erased and rewritten or not
        If PROGRAM_TRANSPONDERS = True Then
            ' The blacklist is refreshed only in system mode 2 and never on type 64 devices. A bp
            ' record is only erased and reports 0 entries.
            If holProtector = True Then
                If bo = True Then GoTo passe1
                AppendText(t(534) & " ") 'Erasing Black List
                aqErr = PROTECTOR_delBlackList()
                If aqErr <> 1 Then
                    AppendText(t(45) & vbNewLine)
                    Thing = "OBG: error deleting BlackList"
                    PDA_log(Thing)
                    ELS_DBwriteEvents(0, 0, 0, 0, 0)
                    Exit Function
                End If
                If bp = True Then
                    AppendText("(0) " & t(88) & vbNewLine)
                Else

                    For a = 0 To 99
                        If PROTECTOR_writeBlackList(a) <> 1 Then

                            Thing = String.Format("OBG: error writing BL block " & a & " of {0} [0199]", strProtector)
                            PDA_log(Thing)
                            AppendText(t(45) & vbNewLine)
                            ELS_DBwriteEvents(0, 0, 0, 0, 0)
                            Exit Function
                        End If

                        If (a Mod 10 = 0) Then
                            StatusBar(a * 0.01)
                            DoEvents()
                            If go = False Then ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0) : Exit Function
                        End If
                    Next a
                    AppendText("(" & PROTECTOR_getBlackList() & ") " & t(88) & vbNewLine)

                End If
            End If
        End If


passe1:

        DoEvents()

        ' A soft reset is chosen when the display setting or the event read mode changed.
        ' Otherwise disconnect is tried up to three times.
        If ch = True Or ci = True Then

            aqErr = PROTECTOR_SoftReset()

        Else
            If PROTECTOR_disconnect() <> 1 Then
                If PROTECTOR_disconnect() <> 1 Then PROTECTOR_disconnect()
            End If
        End If

        ' The flag is cleared only after a run that reached this point.
        ELS_DBremoveFlag(dp, 1)

        ' A nonzero battery error code blinks the image five times, about 3 seconds in all, before
        ' the message box appears.
        If aq5Byte2 > 0 Then
            For a = 1 To 5
                Sleep(300)
                picBatterie.Visible = False
                DoEvents()
                Sleep(300)
                picBatterie.Visible = True
                DoEvents()

            Next a

            MsgBox1(t(539) & " " & t(538) & ": " & aq5Byte2, MsgBoxStyle.Critical, "")
        End If

        GO_FOR_PROTECTOR_OR_GUARDIAN = True

    End Function

End Class
