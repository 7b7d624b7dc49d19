' Runs the one-button transfer for a single ELS Protector or Guardian. It finds the current device
' in the DB, stores its battery state, writes IDs and database mode, and shows the firmware. Then,
' in a fixed order and as the PROGRAM_ and READ_EVENTS flags allow, it sends date and time, time
' zones, holidays, vacations, SPS parameters, event modes, transponder authorisations and the
' blacklist, and reads events back. The order matters for two reasons: ELS_Info first holds the
' device record and is later reused as the transponder buffer, and flags set early (bResetIDs,
' bModeWritten, bParamChanged, bEvtModeWritten) decide later steps. The shared go flag is checked
' after DoEvents between steps, and most device failures exit at once, so the function returns
' True only when the DB lookup gives 200 or after the closing reset or disconnect.
Option Strict Off
Option Explicit On

Imports ELSmobile53.FUNCTIONS1
Imports ELSmobile53.ELS_MOBILE
Imports ELSmobile53.API_DECLARES
Imports ELSmobile53.DLL_DECLARES
Imports ELSmobile53.USINGX


Partial Friend Class onebuttongoF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' IsGuardian picks the label used in log lines and switches the Guardian-only codelock byte,
    ''' the firmware threshold for the event transmit mode, and the Protector-only event read mode
    ''' step.
    ''' </summary>
    Private Function GO_FOR_PROTECTOR_OR_GUARDIAN(Optional IsGuardian As Boolean = False) As Boolean


        Dim btrLvl As Byte

        Dim a, channel, hCentury, eCentury, hDay, eDay, evtxMode As Byte

        Dim bModeWritten As Boolean

        Dim hMonth, eMonth, hYY, eYY, BatCap As Byte

        Dim BatLoad, BatM1, BatM2 As Byte

        Dim devDbMode As Byte

        Dim devNr As Integer
        Dim devTyp As Byte
        Dim be As Integer
        Dim evtBlock, name2 As String

        Dim bj As Byte
        Dim bk As Byte
        Dim bl As Integer
        Dim devInfo2() As Byte
        Dim bIsType64 As Boolean
        Dim bResetIDs As Boolean
        Dim fwText As String
        Dim bx As Integer
        Dim bFwOk As Boolean
        Dim overrideA As Byte
        Dim overrideB As Byte

        Dim bParamChanged As Boolean
        Dim bEvtModeWritten As Boolean
        Dim trCount As Integer
        Dim loc3 As Byte
        Dim loc1 As Byte
        Dim trTz As Byte
        Dim loc2 As Byte
        Dim name1 As String
        Dim trNum As Integer
        Dim trType As Byte
        Dim addResult As Byte
        Dim tzData As String
        Dim cz As Byte
        Dim curParams() As Byte
        Dim profileBytes() As Byte
        Dim veepromBuf, sDevHex As String

        Dim sDevMode As String
        Dim ELS_Info As String
        Dim txt As String
        Dim lbDAY As Byte
        Dim BatWS As Byte

        Dim evtReadMode As Integer

        Dim sDbHex As String

        Dim aqErr As Byte
        Dim nKeyCount As Integer

        Dim ELS_Device As String

        Dim dbMode As Byte
        Dim relayTime As Byte
        Dim freeOpenTZ As Byte
        Dim specialFn As Byte
        Dim lowPower As Byte

        Dim ax5val As Integer
        Dim ay5val As Integer
        Dim az5val As Integer

        Dim devIdx As Integer
        Dim lbDAYOFWEEK As Byte

        Dim lbMONTH As Byte
        Dim fwVersion As Byte
        Dim lbCENTURY As Byte
        Dim lbYEARshort As Byte

        Dim lbHOURS As Byte
        Dim lbMINUTES As Byte
        Dim lbSECONDS As Byte

        Dim bCodeKey As Boolean

        Dim sSysMode As String
        Dim thing As String

        Dim devKey As String

        Dim strProtector As String

        If IsGuardian Then
            strProtector = "ELS Guardian"
        Else
            strProtector = "ELS Protector"
        End If

        ' Every Exit Function before the end leaves this False, so a caller can tell an aborted,
        ' failed or cancelled transfer from a finished one.
        GO_FOR_PROTECTOR_OR_GUARDIAN = False

        ' The DB lookup and devKey both read the globals CURRENT_DEVICE_TYPE and
        ' CURRENT_DEVICE_NUMBER, which have to be set before the call.
        devIdx = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)


        ' A lookup result of 200 is reported with t(98) and t(80) and returns True, so nothing is
        ' sent to the device and the caller does not see a failure.
        If devIdx = 200 Then
            AppendText(AddHdLR(t(98)) & vbNewLine)
            AppendText(t(80) & vbNewLine)
            GO_FOR_PROTECTOR_OR_GUARDIAN = True
            Exit Function
        Else
            ' The key is the type as two hex digits, a point, and the number as eight hex digits,
            ' for example type 64 and number 300 give 40.0000012C.
            devKey = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8)
            AppendText(AddChr34(devKey) & vbNewLine & vbNewLine)

            ' The DLL fills these fixed-length buffers in place, so they are preallocated with
            ' zero characters: 41 for the name, of which the first 40 are shown trimmed, and 21
            ' for the info bytes that are read later by position with dllMID.
            ELS_Device = New String(dllChr(0), 41)
            ELS_Info = New String(dllChr(0), 21)
            AppendText(t(53) & ": ")
            If ELS_DBgetELSdevice(devIdx, devTyp, devNr, ELS_Device, ELS_Info) = 1 Then
                AppendText(AddChr34(RTrim(Mid(ELS_Device, 1, 40))) & vbNewLine)
            Else
                AppendText(AddHdLR(t(98)) & vbNewLine)
            End If
        End If


        ' If the battery query fails, btrLvl stays 0 and BatWS stays 0. The device record then
        ' stores 0, and the battery image follows the default BatCap of 0.
        If PROTECTOR_getBattery(BatWS, BatCap, BatLoad, BatM1, BatM2) > 0 Then

            ' Codes 1 to 3 become states 5 to 7. Otherwise the level is banded, for example BatCap = 80
            ' gives 1, 60 gives 2, 30 gives 3 and 10 gives 4.
            Select Case BatWS
                Case 1
                    btrLvl = 5
                Case 2
                    btrLvl = 6
                Case 3
                    btrLvl = 7
                Case Else
                    If BatCap >= 75 Then
                        btrLvl = 1
                    Else
                        If BatCap >= 50 Then
                            btrLvl = 2
                        Else
                            If BatCap >= 25 Then
                                btrLvl = 3
                            Else
                                btrLvl = 4
                            End If
                        End If
                    End If
            End Select

        End If

        ' The image uses BatWS and BatCap directly, not btrLvl: codes 1 to 3 show the error image,
        ' otherwise BatCap of 50 or more shows the initial image and less shows the plain image;
        ' picBatterie2 only supplies the three images.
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
        ' Position 20 of ELS_Info receives btrLvl and the whole record is written back, so the DB
        ' keeps the last battery state of this device.
        dllSetMID(ELS_Info, 20, btrLvl)
        ELS_DBsetELSdevice(devIdx, devTyp, devNr, ELS_Device, ELS_Info)

        DoEvents()
        ' go is the shared cancel flag; DoEvents lets the UI change it, and each check after a
        ' step ends the run with False.
        If go = False Then Exit Function


        ' Modes above 2 are clamped to 0 on both sides, so the mode texts and comparisons below
        ' only ever see 0, 1 or 2.
        devDbMode = dllMID(ELS_Info, 1)
        If devDbMode > 2 Then devDbMode = 0
        dbMode = DB_GetDbMode()
        If dbMode > 2 Then dbMode = 0

        ' bCodeKey is True only for system mode 2, and it alone enables the blacklist refresh near
        ' the end.
        bCodeKey = (dbMode = 2)

        ' The IDs are stored big-endian in the device record: three bytes each for ay5val (2 to 4)
        ' and ax5val (5 to 7), and two for bx (8 to 9). For example, bytes 01 02 03 give 1*65536 +
        ' 2*256 + 3 = 66051.
        ay5val = dllMID(ELS_Info, 2) * 65536 + dllMID(ELS_Info, 3) * 256 + dllMID(ELS_Info, 4)
        ax5val = dllMID(ELS_Info, 5) * 65536 + dllMID(ELS_Info, 6) * 256 + dllMID(ELS_Info, 7)
        bx = dllMID(ELS_Info, 8) * 256 + dllMID(ELS_Info, 9)
        ' az5val is built from bytes 13 to 16 as an eight-digit hex text and converted by
        ' valHexStrI, for example bytes 00 00 01 2C give the text 0000012C.
        az5val = valHexStrI(hex0(dllMID(ELS_Info, 13), 2) & hex0(dllMID(ELS_Info, 14), 2) & hex0(dllMID(ELS_Info, 15), 2) & hex0(dllMID(ELS_Info, 16), 2))

        ' bResetIDs marks a record whose ax5val is FFFF42 and bx is FFFF. It routes the device to the
        ' reset path and later limits the blacklist step to erasing.
        bResetIDs = (ax5val = &HFFFF42) And (bx = &HFFFF)
        bIsType64 = (CURRENT_DEVICE_TYPE = 64)

        ' The stored IDs and mode are written (WRITE_IDS) only when the system mode is nonzero, bResetIDs is
        ' not set and the device type is not 64. Every other case falls into RESET_IDS.
        If dbMode Then
            If bResetIDs Then
                GoTo RESET_IDS
            End If

            If Not bIsType64 Then
                GoTo WRITE_IDS
            End If
        End If
RESET_IDS:

        ' The reset path sends all-ones IDs (FFFFFF, FFFFFF, FFFF and -1) and then device mode 0,
        ' whatever the record held.
        ay5val = &HFFFFFF
        ax5val = &HFFFFFF
        bx = &HFFFF
        az5val = -1

        aqErr = PROTECTOR_setIDs(ay5val, ax5val, bx, az5val)
        ' For PROTECTOR_setIDs and most device calls below, a result of 0 means failure: t(45) is
        ' shown and the run ends with False.
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

        AppendText(t(525) & ": " & t(526) & "... ") 'Device mode: unknown
        aqErr = PROTECTOR_setDBMode(0)
        If aqErr = 0 Then
            AppendText(t(45) & vbNewLine)
            Exit Function
        Else
            AppendText(t(88) & vbNewLine)
        End If

        ' Jumping over WRITE_IDS leaves bModeWritten False, so the 300-transponder limit does not
        ' apply after a reset.
        GoTo IDS_DONE
WRITE_IDS:
        aqErr = PROTECTOR_setIDs(ay5val, ax5val, bx, az5val)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

        ' dbMode is 1 or 2 here, because mode 0 always takes the reset path.
        If dbMode = 1 Then AppendText(t(525) & ": " & t(527) & "... ") 'Device mode: always
        If dbMode = 2 Then AppendText(t(525) & ": " & t(528) & "... ") 'Device mode: holidays
        aqErr = PROTECTOR_setDBMode(dbMode)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function
        AppendText(t(88) & vbNewLine)

        ' bModeWritten is set only on the stored-IDs path. Later it caps the transponder count at 300.
        bModeWritten = True

IDS_DONE:
        DoEvents()
        If go = False Then Exit Function


        ' System and device modes are turned into the same three texts, t(527), t(528) or t(526),
        ' for the mismatch warning below.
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

        ' The mismatch warning is suppressed for type 64 devices and for bResetIDs records, because both
        ' are reset to mode 0 on purpose.
        If devDbMode <> dbMode Then
            If bIsType64 = False Then
                If bResetIDs = False Then
                    txt = using2S("Warning: Device DbMode (#) is different from System DbMode (#).!", sDevMode, sSysMode)
                    AppendText(txt & vbNewLine)
                End If

            End If
        End If

        ' This query supplies fwVersion, which gates the event transmit mode and event read mode
        ' steps further down.
        aqErr = PROTECTOR_getDeviceFirmware(lbDAY, lbMONTH, lbYEARshort, fwVersion)
        If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

        ' The version is shown as the first digit of Hex(fwVersion), a point, and hex0 of the
        ' version with width 1. Each date byte is printed as two hex digits, so &H15 shows as 15.
        fwText = Mid(Hex(fwVersion), 1, 1) & "." & hex0(fwVersion, 1) & " - " & hex0(lbDAY, 2) & "." & hex0(lbMONTH, 2) & ".20" & hex0(lbYEARshort, 2)
        AppendText(t(51) & ": " & AddChr34(fwText) & vbNewLine) 'Firmware

        ' devInfo2 is sized to ten bytes and passed by its first element for the DB call to fill.
        ReDim devInfo2(9)
        ELS_DBgetELSdevice2(devIdx, devInfo2(0))
        ' devInfo2(0) caches the firmware version in the DB and is rewritten only when it changes. devInfo2(1)
        ' and devInfo2(2) are read later for the event read mode and free access.
        If devInfo2(0) <> fwVersion Then
            devInfo2(0) = fwVersion
            ELS_DBsetELSdevice2(devIdx, devInfo2(0))
        End If

        DoEvents()
        If go = False Then Exit Function

        ' Date and time come from PDA_getSystemDateTime; only a device result of 1 counts as
        ' success, and any other value ends the run after t(83).
        If PROGRAM_TIMEANDDATE = True Then
            PDA_getSystemDateTime(lbCENTURY, lbDAY, lbMONTH, lbDAYOFWEEK, lbYEARshort, lbHOURS, lbMINUTES, lbSECONDS)

            If PROTECTOR_setDateAndTime(lbDAY, lbMONTH, lbDAYOFWEEK, lbYEARshort, lbCENTURY, lbHOURS, lbMINUTES, lbSECONDS) = 1 Then
                AppendText(t(81) & ": " & str0(lbDAY, 2, False) & "." & str0(lbMONTH, 2, False) & ".20" & str0(lbYEARshort, 2, False) & vbNewLine)
                AppendText(t(82) & ": " & str0(lbHOURS, 2, False) & ":" & str0(lbMINUTES, 2, False) & ":" & str0(lbSECONDS, 2, False) & vbNewLine)
            Else
                AppendText(t(83) & vbNewLine)
                Exit Function
            End If

            PDA_log(String.Format("OBG: wrote time and date to {0} [0047]", strProtector))
        End If

        DoEvents()
        If go = False Then Exit Function

        ' Each time zone is an 84-character block. Slots 1 to 31 are written from the DB, or
        ' filled with 255 when the DB read for that slot does not return 1, so every slot on the
        ' device is written.
        tzData = New String(dllChr(0), 84)
        If PROGRAM_TIMEZONES = True Then
            AppendText(t(6) & " ")
            DoEvents()

            For a = 1 To 31

                If ELS_DBreadTim(a, tzData) = 1 Then
                    If PROTECTOR_writeTimezone(a, tzData) <> 1 Then
                        AppendText(vbNewLine & t(85) & " " & t(7) & " " & a & vbNewLine)
                        Exit Function
                    End If
                Else ' erase (255)

                    tzData = New String(dllChr(255), 84)

                    If PROTECTOR_writeTimezone(a, tzData) <> 1 Then
                        AppendText(vbNewLine & t(85) & " " & t(7) & " " & a & vbNewLine)
                        Exit Function
                    End If
                End If

                ' Progress moves every fifth slot, for example a = 10 gives 10/31, about 0.32.
                If (a Mod 5 = 0) Then StatusBar(a / 31)
                DoEvents()
                If go = False Then Exit Function

            Next a

            AppendText(" " & t(84) & vbNewLine)

            PDA_log(String.Format("OBG: wrote timzones to {0} [0048]", strProtector))
        End If

        DoEvents()
        If go = False Then Exit Function


        If PROGRAM_HOLIDAYS = True Then
            AppendText(t(9) & " ")

            DoEvents()

            ' The holiday list is cleared and then filled from DB slots 0 to 31. A slot the DB
            ' read does not return is left empty, and the whole list goes to the device in one
            ' PROTECTOR_writeHolidays call.
            ELS_P_clearHolidays()

            For bj = 0 To 31

                If ELS_DBreadHol(bj, hDay, hMonth, hCentury, hYY) = 1 Then
                    ELS_P_setHoliday(bj, hDay, hMonth, hCentury, hYY)
                End If

            Next bj

            'decide if holidays can be written or not
            If PROTECTOR_writeHolidays() <> 1 Then
                AppendText(vbNewLine & t(85) & " " & t(9) & vbNewLine)
                Exit Function
            Else
                AppendText(t(84) & vbNewLine)
            End If

            PDA_log("OBG: wrote holidays to ELS-P/AccessManager [0049]")
        End If


        DoEvents()
        If go = False Then Exit Function

        If PROGRAM_VACATIONS = True Then
            AppendText(t(8) & " ")

            ' Vacations follow the same clear, fill and single-write pattern with 15 slots, 0 to
            ' 14, each with a start date and an end date.
            ELS_P_clearVacation()

            For bk = 0 To 14

                If ELS_DBreadVac(bk, hDay, hMonth, hCentury, hYY, eDay, eMonth, eCentury, eYY) = 1 Then

                    ELS_P_setVacation(bk, hDay, hMonth, hCentury, hYY, eDay, eMonth, eCentury, eYY)
                End If

            Next bk

            'decide if vacations can be written or not
            If PROTECTOR_writeVacation() <> 1 Then
                AppendText(vbNewLine & t(85) & " " & t(8) & vbNewLine)
                Exit Function
            Else
                AppendText(" " & t(84) & vbNewLine)
            End If

            PDA_log(String.Format("OBG: wrote vacations to {0} [0050]", strProtector))
        End If

        DoEvents()
        If go = False Then Exit Function

        If PROGRAM_SPS Then

            'SPS Settings
            ' byte 10: Relais time
            ' byte 11: Passage mode time
            ' byte 12: arming time

            relayTime = dllMID(ELS_Info, 10)
            ' Each SPS value from the device record is range-checked, and out-of-range values are
            ' sent as 255 without being shown: relay time 1 to 30, passage mode 0 to 31, arming 0
            ' to 4, and overrides A and B 0 to 32.
            If relayTime >= 1 And relayTime <= 30 Then
                AppendText(t(529) & ": " & relayTime & " " & t(199) & vbNewLine) 'Relais time
            Else
                relayTime = 255
            End If

            freeOpenTZ = dllMID(ELS_Info, 11)
            If freeOpenTZ <= 31 Then
                AppendText(t(530) & ": " & freeOpenTZ & vbNewLine) 'Passage mode time
            Else
                freeOpenTZ = 255
            End If

            specialFn = dllMID(ELS_Info, 12)
            If specialFn <= 4 Then
                AppendText(t(531) & ": " & specialFn & vbNewLine) 'arming time
            Else
                specialFn = 255
            End If

            overrideA = dllMID(ELS_Info, 17)
            If overrideA <= 32 Then
                AppendText(t(599) & " <A>: " & overrideA & vbNewLine)
            Else
                overrideA = 255
            End If

            overrideB = dllMID(ELS_Info, 18)
            If overrideB <= 32 Then
                AppendText(t(599) & " <B>: " & overrideB & vbNewLine)
            Else
                overrideB = 255
            End If

            lowPower = dllMID(ELS_Info, 19)
            ' Low power acts as a flag: only 2 is kept, and every other value is shown as t(191)
            ' and sent as 0.
            If lowPower = 2 Then
                AppendText(t(595) & ": " & t(190) & vbNewLine)
            Else
                AppendText(t(595) & ": " & t(191) & vbNewLine)
                lowPower = 0
            End If

            '----- here the best place to write Free Access = Codelock (GUARDIAN only!) --------

            If IsGuardian Then
                cz = devInfo2(2) 'Free Access = Codelock (GUARDIAN only)
            Else
                cz = 255 'undefined for the Protector
            End If

            'It does not make sense to read EXISTING Values of the device here to put on the device again. It behaves like NMC.
            'It is better in THIS case to read EXISTING Values of the DB (not the device!) to put on the device again.

            ReDim curParams(6)

            'see what's going to change
            aqErr = PROTECTOR_getParameters(curParams(0), curParams(1), curParams(2), curParams(3), curParams(4), curParams(5), curParams(6))
            ' The current parameters are fetched only to compare the low-power byte, curParams(5);
            ' a change sets bParamChanged, so the run ends with a soft reset instead of a
            ' disconnect.
            If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function
            If lowPower <> curParams(5) Then bParamChanged = True 'graphic display restart

            ' All seven values are sent together and come from the DB record and devInfo2, not
            ' from curParams.
            aqErr = PROTECTOR_setParameters(relayTime, freeOpenTZ, specialFn, overrideA, overrideB, lowPower, cz)
            If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function
        End If

        DoEvents()
        If go = False Then Exit Function

        '----------- EVTXMODE ----------------------------

        If IsGuardian Then
            ' The event transmit mode step needs firmware &H31 or newer on a Guardian and &H21 or
            ' newer on a Protector, for example fwVersion = &H25 passes only on a Protector.
            bFwOk = (fwVersion >= &H31)
        Else
            bFwOk = (fwVersion >= &H21)
        End If

        If bFwOk = True Then
            aqErr = PROTECTOR_ReadEVTXMODE(evtxMode)
            ' Here only a result of 1 counts as success; any other value ends the run.
            If aqErr <> 1 Then Call AppendText(t(45) & vbNewLine) : Exit Function

            Thing = t(613) & ": "
            ' Modes 1 and 2 are shown by number through t(614); 0 and every other value show
            ' t(191).
            Select Case evtxMode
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

            bFwOk = (fwVersion >= &H25)
            ' The event read mode step runs only on a Protector with firmware &H25 or newer.
            If bFwOk = True Then
                ' devInfo2(1) is 0-based. It is shown as #1 to #4.
                evtReadMode = devInfo2(1) '0 to 3 ,1 to 4 in NMC

                ReDim profileBytes(6)

                ' The DB profile for the chosen mode is written into profileBytes from index 1,
                ' which keeps index 0 free for the VEEPROM address.
                Call ELS_DBgetELSdevDB1(evtReadMode, profileBytes(1))
                sDbHex = ""
                For bl = 1 To 6
                    sDbHex = sDbHex & hex0(profileBytes(bl), 2)
                Next bl

                veepromBuf = New String(dllChr(0), 3)
                ' Six bytes at &H81 are compared as hex text with the DB copy. On a mismatch,
                ' profileBytes(0) carries the address &H81 ahead of the six data bytes, so seven bytes are
                ' written.
                aqErr = PROTECTOR_ReadVEEPROM(&H81, 6, veepromBuf)

                If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

                ' The device bytes are taken from veepromBuf with dllMIDB at offsets 0 to 5 and
                ' turned into the same 12-digit hex text as sDbHex, so the two strings compare
                ' byte for byte.
                sDevHex = ""
                For bl = 0 To 5
                    sDevHex = sDevHex & hex0(dllMIDB(veepromBuf, bl), 2)
                Next bl

                If sDbHex <> sDevHex Then
                    profileBytes(0) = &H81
                    aqErr = PROTECTOR_WriteVEEPROM(7, profileBytes(0))

                    ' A successful rewrite sets bEvtModeWritten, which forces the soft reset at the end.
                    If aqErr = 1 Then bEvtModeWritten = True
                End If

                Thing = t(619) & ": "
                Select Case evtReadMode
                    Case 0, 1, 2, 3
                        ' The mode is shown one-based, for example evtReadMode = 2 gives "#3",
                        ' because + binds tighter than &.
                        Thing = Thing & Format2("#" & evtReadMode + 1, sDbHex)
                    Case Else
                        Thing = Thing & t(191)
                End Select


                If bEvtModeWritten = True Then
                    Thing = Thing & " " & "[+]"
                End If

                Call AppendText(Thing & vbNewLine)

                DoEvents()
                If go = False Then Exit Function

            End If

        End If

        ' ELS_Info is reused from here on as the transponder buffer. Any device-record field must
        ' therefore be read before this point.
        name1 = New String(dllChr(0), 21)
        name2 = New String(dllChr(0), 21)
        ELS_Info = New String(dllChr(0), 21)

        If PROGRAM_TRANSPONDERS Then

            ' Pending authorisations are flushed and then all are deleted on the device before the
            ' sorted list is sent; a delete result other than 1 ends the run.
            PROTECTOR_flushAuthorisations()

            aqErr = PROTECTOR_delAllAuthorisations()
            If aqErr <> 1 Then AppendText(t(45) & vbNewLine) : Exit Function

            nKeyCount = 0

            AppendText(t(96) & vbNewLine)

            trCount = 0

            ' TIME_PASSED(0) starts the timer that is checked during the scan below.
            TIME_PASSED(0)

            ' DB IDs 0 to 2999 are scanned. Only transponders with a LOC entry for this device are
            ' kept. The sort key is the 2-digit type followed by the 8-digit number, for example
            ' trType = 1 and trNum = &H1A2B give "010000001A2B".
            For bl = 0 To 2999

                ' ELS_Info is the buffer for each transponder record here. Only transponders found
                ' in the DB that also have a LOC entry for devIdx fill sortTRD and sortID, which
                ' are arrays not declared in this method and are indexed from 0.
                If ELS_DBgetTransponder(bl, trType, trNum, name1, name2, ELS_Info) = 1 Then

                    If ELS_DBreadLOC(devIdx, bl, trTz, loc1, loc2, loc3) = 1 Then

                        sortTRD(trCount) = hex0(trType, 2) & hex0(trNum, 8)
                        sortID(trCount) = bl
                        trCount += 1

                    End If
                End If

                ' Whenever TIME_PASSED(800) is positive, a firmware query is sent and progress
                ' moves, for example bl = 1500 gives 0.5; a failed query ends the run.
                If TIME_PASSED(800) > 0 Then

                    aqErr = PROTECTOR_getDeviceFirmware(lbDAY, lbMONTH, lbYEARshort, fwVersion)
                    If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

                    StatusBar(bl / 3000)
                End If
            Next bl

            ' The limits are 300 on the stored-IDs path, 1000 when devTyp is &H40, and 3000 in every
            ' case.
            If bModeWritten And trCount > 300 Then
                AppendText(t(100) & " " & trCount)
                PDA_log("OBG: too many transponders (" & trCount & ") for this device! [0057]")
                Exit Function
            End If

            If devTyp = &H40 And trCount > 1000 Then
                AppendText(t(101) & " " & trCount)
                PDA_log("OBG: too many transponders (" & trCount & ") for this device! [0057]")
                Exit Function
            End If

            If trCount > 3000 Then
                AppendText(t(99) & " " & trCount)
                PDA_log("OBG: too many transponders (" & trCount & ") for this device! [0057]")
                Exit Function
            End If

            ' One more firmware query follows the scan, and a failure ends the run before any
            ' authorisation is added.
            aqErr = PROTECTOR_getDeviceFirmware(lbDAY, lbMONTH, lbYEARshort, fwVersion)
            If aqErr = 0 Then AppendText(t(45) & vbNewLine) : Exit Function

            StatusBar(1)

            AppendText(t(97) & " ..." & vbNewLine)
            DoEvents()

            'sort by value of authorization (TRD)
            LSort_PROTECTOR(0, trCount - 1)

            ' The add loop reads sortID in index order, so authorisations reach the device in the
            ' order LSort_PROTECTOR leaves in sortID. With trCount = 0, the sort receives 0 and -1
            ' and the loop does not run.
            AppendText(t(13) & " ")

            For bl = 0 To trCount - 1 'j can be 0 (if all keys expired in past)

                ' LOC and the transponder record are read again for each sorted ID, because the
                ' scan variables only hold the last record scanned; the channel comes from byte
                ' 12, and bytes 1 to 11 are passed on as they stand.
                If ELS_DBreadLOC(devIdx, sortID(bl), trTz, loc1, loc2, loc3) = 1 Then
                    ELS_DBgetTransponder(sortID(bl), trType, trNum, name1, name2, ELS_Info)
                    channel = dllMID(ELS_Info, 12)

                    ' Type 255 entries are skipped and not counted.
                    If trType < 255 Then

                        addResult = PROTECTOR_addAuthorisation(trType, trNum, channel, dllMID(ELS_Info, 1), dllMID(ELS_Info, 2), dllMID(ELS_Info, 3), dllMID(ELS_Info, 4), dllMID(ELS_Info, 5), dllMID(ELS_Info, 6), dllMID(ELS_Info, 7), dllMID(ELS_Info, 8), dllMID(ELS_Info, 9), dllMID(ELS_Info, 10), trTz, dllMID(ELS_Info, 11), loc3)
                        ' A result of 1 counts a key, while 0 and 2 end the run with t(87) or
                        ' t(86). The flush logs below describe these as a connection problem and a
                        ' denial. Any other value is ignored.
                        Select Case addResult

                            Case 0

                                AppendText(t(87) & " - ID=" & sortID(bl) & vbNewLine)
                                AppendText(t(45) & vbNewLine)
                                Exit Function

                            Case 1

                                nKeyCount += 1

                            Case 2

                                AppendText(t(86) & " - ID=" & sortID(bl) & vbNewLine)

                                AppendText(t(45) & vbNewLine)
                                Exit Function

                        End Select

                    End If
                End If

                ' Every 40th entry updates progress and checks go; bl / trCount cannot divide by
                ' zero, because the loop only runs when trCount is at least 1.
                If (bl Mod 40 = 0) Then
                    StatusBar(bl / trCount)
                    DoEvents()
                    If go = False Then Exit Function
                End If

            Next bl

            ' The final flush decides the outcome: 1 reports nKeyCount, 2 and 0 end the run, and
            ' any other value continues without a message.
            addResult = PROTECTOR_flushAuthorisations()
            If addResult = 1 Then
                AppendText(t(88) & "." & vbNewLine)
                AppendText(nKeyCount & " " & t(89) & vbNewLine)

                PDA_log(String.Format("OBG: wrote transponder rights to {0} [0059]", strProtector))

            End If

            If addResult = 2 Then
                AppendText(t(86) & vbNewLine)
                PDA_log(String.Format("OBG: writing transponders: denied by {0} [0060]", strProtector))
                AppendText(t(45) & vbNewLine)
                Exit Function
            End If

            If addResult = 0 Then
                AppendText(t(87) & vbNewLine)
                PDA_log(String.Format("OBG: writing transponders: connection problem to {0} [0061]", strProtector))
                AppendText(t(45) & vbNewLine)
                Exit Function
            End If
        End If

        DoEvents()
        If go = False Then Exit Function

        ' Events are read in up to 200 blocks of 100 characters. Unlike most calls here, a result
        ' of 1 from PROTECTOR_getEventsBlockwise is the error, while 0 stores the block and stops
        ' the loop. ELS_DBwriteProtectorEvents is called with all zeros on error, cancel and
        ' completion.
        evtBlock = New String(dllChr(0), 100)
        be = 0


        If READ_EVENTS = True Then
            AppendText(t(90) & " ")

            For a = 0 To 199

                aqErr = PROTECTOR_getEventsBlockwise(evtBlock, a)

                If aqErr = 1 Then

                    AppendText(vbNewLine & t(91) & " " & a & vbNewLine)
                    PDA_log("OBG: error reading block " & a & " of " & strProtector & " [0162]")
                    AppendText(t(45) & vbNewLine)
                    ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
                    Exit Function
                Else
                    ELS_DBwriteProtectorEvents(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, a, Mid(evtBlock, 1, 100), aqErr)
                    If aqErr = 0 Then Exit For
                End If

                If (a Mod 10 = 0) Then
                    ' a * 0.005 maps the 200 blocks onto 0 to 1, for example block 100 gives 0.5.
                    StatusBar(a * 0.005)
                    DoEvents()
                    If go = False Then ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0) : Exit Function
                End If

            Next a

            AppendText(t(88) & vbNewLine)

            PDA_log(String.Format("OBG: finished reading events of {0} [0063]", strProtector))

            ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
        End If

        DoEvents()
        If go = False Then Exit Function

        'decide if blacklist can be erased and rewritten or not
        If PROGRAM_TRANSPONDERS = True Then
            ' The blacklist is refreshed only in system mode 2 and never on type 64 devices. A bResetIDs
            ' record is only erased and reports 0 entries.
            If bCodeKey = True Then
                ' Type 64 devices jump past the whole blacklist step, including the erase.
                If bIsType64 = True Then GoTo SKIP_BLACKLIST
                AppendText(t(534) & " ") 'Erasing Black List
                aqErr = PROTECTOR_delBlackList()
                If aqErr <> 1 Then
                    AppendText(t(45) & vbNewLine)
                    PDA_log("OBG: error deleting BlackList")
                    ELS_DBwriteEvents(0, 0, 0, 0, 0)
                    Exit Function
                End If
                If bResetIDs = True Then
                    AppendText("(0) " & t(88) & vbNewLine)
                Else

                    ' Blacklist blocks 0 to 99 are written one at a time, and any result other
                    ' than 1 ends the run; the count shown afterwards comes from
                    ' PROTECTOR_getBlackList.
                    For a = 0 To 99
                        If PROTECTOR_writeBlackList(a) <> 1 Then

                            PDA_log(String.Format("OBG: error writing BL block " & a & " of {0} [0199]", strProtector))
                            AppendText(t(45) & vbNewLine)
                            ELS_DBwriteEvents(0, 0, 0, 0, 0)
                            Exit Function
                        End If

                        If (a Mod 10 = 0) Then
                            ' a * 0.01 maps the 100 blocks onto 0 to 1, for example block 50 gives
                            ' 0.5.
                            StatusBar(a * 0.01)
                            DoEvents()
                            If go = False Then ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0) : Exit Function
                        End If
                    Next a
                    AppendText("(" & PROTECTOR_getBlackList() & ") " & t(88) & vbNewLine)

                End If
            End If
        End If


SKIP_BLACKLIST:

        DoEvents()

        ' A changed low-power byte or a rewritten event profile ends with PROTECTOR_SoftReset,
        ' whose result is not checked. Otherwise up to three disconnects are tried, stopping at
        ' the first that returns 1.
        If bParamChanged = True Or bEvtModeWritten = True Then

            aqErr = PROTECTOR_SoftReset()

        Else
            If PROTECTOR_disconnect() <> 1 Then
                If PROTECTOR_disconnect() <> 1 Then PROTECTOR_disconnect()
            End If
        End If

        ' Flag 1 is removed from the device record only here, after all enabled steps; no earlier
        ' exit reaches this call.
        ELS_DBremoveFlag(devIdx, 1)

        ' Any nonzero BatWS flashes the battery image five times, about three seconds of Sleep in
        ' total, and then shows a critical message with the code.
        If BatWS > 0 Then
            For a = 1 To 5
                Sleep(300)
                picBatterie.Visible = False
                DoEvents()
                Sleep(300)
                picBatterie.Visible = True
                DoEvents()

            Next a

            MsgBox1(t(539) & " " & t(538) & ": " & BatWS, MsgBoxStyle.Critical, "")
        End If

        ' This is reached only when every enabled step succeeded and the run was not cancelled.
        GO_FOR_PROTECTOR_OR_GUARDIAN = True

    End Function

End Class
