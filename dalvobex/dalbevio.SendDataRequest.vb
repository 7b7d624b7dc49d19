' Sends one command to a field device and turns its reply into a result string, reporting status
' through the ByRef retcode and retinfo. Three device families are handed off at once to their own
' senders. Button devices are driven packet by packet through Send_BI_Command, and their collected
' replies are formatted per command. All other devices get a frame built into the shared sendbufX,
' written to Comm_Output and read back by polling Get_CommData until the announced length arrives
' or the timer expires. The raw reply is then copied into the shared recvbufX and recvbuf,
' decrypted, validated and formatted.
Option Compare Text
Option Strict Off
Option Explicit On

Imports skwcomm4.comm
Imports skwcomm4.TAPI
Imports skwsock4.sock
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports System.Environment

Partial Public Class dalbevio

#Region "Methodes"

    '### LOCAL

    Private Function Send_Data_Request(ByVal cmd1 As String, ByVal block As Integer, ByVal xwait As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean, ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        'LOCAL:
        Dim result As Integer
        ' Apart from the three early hand-offs, the function is True only where Send_Data_Request
        ' is set to True: after a Button command is formatted, after a PRO reply is accepted and
        ' formatted, or after a standard reply is formatted. Every Exit Function and every GoTo
        ' tryen_ende before those points returns False, with retcode carrying the reason.
        Dim msg As String
        Dim retinfoprev As String,
            crc16 As Short,
            crcLo, crcHi As Byte
        Dim i, K, x, wtime, len1, RecvLen, timerval, aesMode As Integer
        Dim tout_flag As Boolean
        Dim ProtSent As Boolean,
            RemassCmd, VersionCmd As Boolean,
            CmpTerminalIdFlag As Boolean,
            WriteIdCmd As Boolean,
            But_IntArgCmd As Boolean,
            IdgTestCmd As Boolean,
            DateTimeCmd As Boolean,
            SerialNoCmd As Boolean,
            ReadKeysCmd As Boolean,
            ReplyOk, StatusReported As Boolean,
            retcodeprev, padLen As Integer,
            ReplyLen As Integer,
            TK1_15_prev_packet As Boolean,
            CommBuf As String = ""
        Dim BIcode As Byte,
            BUT_ct0 As Boolean
        Dim AnzPack As Integer,
            retinfoST, retinfoAll, ComReadBuf, decoded As String
        Dim aesblock() As Byte
        ' retcode starts at 0 so no status from an earlier call survives, while retinfo is left as
        ' the caller passed it until some path assigns it.
        retinfoST = "" : retinfoAll = "" : retinfoprev = "" : ComReadBuf = "" : decoded = "" : retcode = 0

        wtime = xwait

        ' The receive buffers are cleared before the device-specific early returns, so those
        ' senders also start with zeroed buffers.
        Array.Clear(recvbuf, 0, recvbuf.Length)
        Array.Clear(recvbufX, 0, recvbufX.Length)

        ' The early hand-offs are tested in this order, so if several family flags are set the KDS
        ' sender wins, then PTG, then Thekla. Unlike the paths below, block is passed on with its
        ' sign.
        If IsKdsDevice Then
            Return SendToKDS(cmd1, xwait, block, DeviceSNr, retcode, retinfo)
        End If

        If IsPtgDevice Then
            Return SendToPTG(cmd1, xwait, block, DeviceSNr, retcode, retinfo)
        End If

        If IsThekla Then
            Return SendToTHK(cmd1, xwait, DeviceTyp, DeviceSNr, retcode, retinfo)
        End If

        Clear_Comm()

        ' The flag is True unless the type is 21 or the device is ACM or PRO. Later, for a device
        ' that is not a handheld, it makes Build_Command build a "Z" frame with block 0 instead of
        ' cmd1. The reply is still checked against cmd1.
        CmpTerminalIdFlag = Not (DeviceTyp = 21 Or IsAcmDevice Or IsProDevice)

        ' PRO devices bypass the Button handling and the default len1 of 10; ProModule sets its
        ' own len1.
        If IsProDevice Then GoTo ProModule

        ' len1 is the frame overhead added to the data-length byte to get the total reply length.
        ' For example, a length byte of 5 gives an expected reply of 15 characters.
        len1 = 10

        ' Under Option Compare Text, string Select Case and "=" on cmd1 ignore case, so "r" takes
        ' the same branch as "R". R, CA and CB clear the terminal-id flag for every device family.
        ' The other cases only set Button-specific flags.
        Select Case cmd1
            Case "4" : If IsButDevice Then WriteIdCmd = True
            Case "B" : If IsButDevice Then But_IntArgCmd = True
            Case "D" : If IsButDevice Then But_IntArgCmd = True
            Case "E" : If IsButDevice Then DateTimeCmd = True
            Case "M" : If IsButDevice Then IdgTestCmd = True
            Case "N" : If IsButDevice Then SerialNoCmd = True
            Case "Q" : If IsButDevice Then VersionCmd = True
            Case "R" : CmpTerminalIdFlag = False : If IsButDevice Then RemassCmd = True
            Case "U" : If IsButDevice Then ReadKeysCmd = True
            Case Chr(&HCA) : CmpTerminalIdFlag = False
            Case Chr(&HCB) : CmpTerminalIdFlag = False
        End Select

        ' Build_BI_Command fills sendbufX and the starting BIcode. The loop then sends sendbufX in
        ' four-byte groups from index 1, one packet per group.
        If IsButDevice Then

            Build_BI_Command(cmd1, DeviceSNr, Math.Abs(block), BIcode)
            retinfoAll = ""

            For x = 1 To sendbufXLen Step 4

                ' AnzPack is the 1-based packet number: x = 1 gives 1, x = 5 gives 2, x = 9 gives
                ' 3.
                AnzPack = (x + 3) \ 4

                If WriteIdCmd Then
                    Select Case AnzPack
                        Case 1 : xwait = WAIT_OK : BIcode = BI_CMD_WRITE_OBJECT_ID
                        Case 2 : DoWait(200) : Application.DoEvents() : BIcode = BI_CMD_WRITE_IDG_ID
                    End Select
                ElseIf ReadKeysCmd Then
                    Select Case AnzPack
                        Case 1 : xwait = WAIT_OK : BIcode = BI_CMD_READ_IDG_TYP
                        ' For the key read, packets pair up. Even packets put AnzPack \ 2 into the
                        ' first data byte and odd packets put (AnzPack - 1) \ 2, so packets 4 and
                        ' 5 both carry index 2: first BI_CMD_READ_OBJECT_ID, then
                        ' BI_CMD_READ_IDG_ID.
                        Case 2, 4, 6, 8, 10, 12, 14, 16, 18, 20 : DoWait(20) : Application.DoEvents() : sendbufX(x + 0) = AnzPack \ 2 : BIcode = BI_CMD_READ_OBJECT_ID
                        Case 3, 5, 7, 9, 11, 13, 15, 17, 19, 21 : DoWait(20) : Application.DoEvents() : sendbufX(x + 0) = (AnzPack - 1) \ 2 : BIcode = BI_CMD_READ_IDG_ID
                    End Select
                ElseIf IdgTestCmd Then
                    Select Case AnzPack
                        Case 1 : BIcode = 20
                        Case 2 : BIcode = BI_CMD_TESTMODE_RDR_ON
                        ' From packet 3 of the test sequence, BUT_ct0 makes a failed send skip
                        ' ahead instead of aborting the whole command.
                        Case 3 : DoWait(100) : Application.DoEvents() : BUT_ct0 = True : BIcode = BI_CMD_SET_DOORSTATE
                        Case 4 : BIcode = BI_CMD_TESTMODE_RDR_OFF
                    End Select
                ElseIf VersionCmd Then
                    Select Case AnzPack
                        Case 1 : BIcode = 8
                        Case 3 : BIcode = BI_CMD_READ_STG_VERSION
                    End Select
                End If

                ' Some packet positions get extra pauses, with Application.DoEvents keeping the UI
                ' responsive during the wait.
                Select Case AnzPack
                    Case 1
                        If RemassCmd Then DoWait(100) : Application.DoEvents()
                    Case 2
                        If RemassCmd Then BIcode = 21
                        If DateTimeCmd Then DoWait(200) : Application.DoEvents()
                    Case 7
                        If But_IntArgCmd Then DoWait(200) : Application.DoEvents()
                End Select

                If But_IntArgCmd Then DoWait(10) : Application.DoEvents()

                ' Each packet is a six-byte frame: a fixed 6, the BIcode, then the four data bytes
                ' of the current group.
                sendbuf(0) = 6
                sendbuf(1) = BIcode
                sendbuf(2) = sendbufX(x + 0)
                sendbuf(3) = sendbufX(x + 1)
                sendbuf(4) = sendbufX(x + 2)
                sendbuf(5) = sendbufX(x + 3)

                ' tout_flag allows one resend per packet when the failure is a CRC, length or data
                ' error. The resend is skipped when BIcode is 23, and a second failure of the same
                ' packet falls through to the handling below.
                tout_flag = True

                Do While True
                    If Not Send_BI_Command(cmd1, xwait, retcode, retinfoST, retinfo) Then

                        If tout_flag _
                            AndAlso (retcode = ERR_WRONG_CRC OrElse retcode = ERR_WRONG_LENGTH OrElse retcode = ERR_WRONG_DATA) Then

                            tout_flag = False

                            If (BIcode <> 23) Then

                                Continue Do

                            End If

                        End If

                        ' After a test-mode failure, x is set to sendbufXLen - 7 so the Next step
                        ' lands on the last group. For example, with sendbufXLen 16, x becomes 9,
                        ' Next gives 13 and AnzPack 4, which sends the reader-test-off packet. The
                        ' failing status is kept for the "M" result.
                        If BUT_ct0 Then

                            retcodeprev = retcode
                            retinfoprev = retinfo

                            x = sendbufXLen - 7
                            retinfoAll = "" : retinfoST = ""

                        Else

                            ' On ERR_PC_ERROR, two "9" BI commands are sent to reset the mode and
                            ' set the reader. The function then returns False with -4 for "0" or
                            ' with ERR_PC_ERROR for other commands. Any other failure returns at
                            ' once with the status from Send_BI_Command.
                            If retcode = ERR_PC_ERROR Then

                                sendbuf(1) = 21     ' set_cmod
                                sendbuf(2) = 0      ' con
                                sendbuf(3) = 0      ' off
                                sendbuf(4) = 0      ' off
                                sendbuf(5) = 0      ' off
                                Send_BI_Command("9", xwait, retcode, retinfoST, retinfo)
                                DoWait(100) : Application.DoEvents()

                                sendbuf(1) = 20 ' set_crdr

                                If SerialNoCmd Then

                                    sendbuf(2) = 1
                                    sendbuf(3) = 2
                                    sendbuf(4) = 3
                                    sendbuf(5) = 4

                                Else

                                    Insert_DeviceSNr(BI_EncodeSerialNr(DeviceSNr), 2, sendbuf)

                                End If

                                ' If the second recovery command fails, its own retcode and
                                ' retinfo are what the caller sees.
                                If Not Send_BI_Command("9", xwait, retcode, retinfoST, retinfo) _
                                    Then Exit Function

                                If cmd1 = "0" Then
                                    retcode = -4
                                Else
                                    retcode = ERR_PC_ERROR
                                End If

                                DoWait(100) : Application.DoEvents()
                                Exit Function
                            Else
                                Exit Function
                            End If
                        End If
                    End If
                    Exit Do
                Loop

                ' An empty reply to an object-id read ends the packet loop early, so only the key
                ' pairs read so far reach Build_Key_BUT.
                Select Case BIcode
                    Case 20, 21
                        DoWait(100) : Application.DoEvents()
                    Case BI_CMD_TESTMODE_RDR_ON, BI_CMD_TESTMODE_RDR_OFF
                        DoWait(100) : Application.DoEvents()
                    Case BI_CMD_READ_OBJECT_ID
                        If retinfoST = "" Then Exit For
                        retinfoAll &= retinfoST
                    Case Else
                        retinfoAll &= retinfoST
                End Select

                If cmd1 = "I" Or cmd1 = "W" Then retinfoAll &= Chr(sendbufX(x + 0)) & Chr(sendbufX(x + 1))

            Next

            ' Commands with no data result end here with retcode -4 and a False return. The others
            ' format retinfoAll and fall through to the True return.
            Select Case cmd1

                Case "0" : retcode = -4 : GoTo tryen_ende

                Case "1" : retcode = -4 : GoTo tryen_ende

                Case "2" : retcode = -4 : GoTo tryen_ende

                Case "3" : retinfo = retinfoAll

                Case "4" : retcode = -4 : GoTo tryen_ende

                Case "5" : retcode = -4 : GoTo tryen_ende

                Case "6" : retcode = -4 : GoTo tryen_ende

                Case "9" : retinfo = retinfoAll

                Case "B" : retcode = -4 : GoTo tryen_ende

                Case "C" : retinfo = Build_EpromData_BUT(retinfoAll)

                Case "D" : retcode = -4 : GoTo tryen_ende

                Case "E" : retinfo = Build_DateTime_BUT(retinfoAll)

                Case "F" : retcode = -4 : GoTo tryen_ende

                Case "G" : retcode = -4 : GoTo tryen_ende

                Case "H" : retcode = -4 : GoTo tryen_ende

                Case "I" : retinfo = retinfoAll

                Case "K" : retcode = -4 : GoTo tryen_ende

                ' A status saved after a test-mode failure takes priority over the plain -4
                ' result.
                Case "M"
                    If retcodeprev <> 0 Then
                        retcode = retcodeprev : retinfo = retinfoprev
                    Else
                        retcode = -4
                    End If
                    GoTo tryen_ende

                Case "N" : retinfo = Build_SerialNo_BUT(retinfoAll)

                Case "L" : retcode = -4 : GoTo tryen_ende

                Case "Q" : retinfo = Build_Version_BUT(retinfoAll)

                Case "R" : retinfo = Build_EpromData_BUT(retinfoAll)

                Case "T" : retinfo = retinfoAll

                ' An empty key list turns into retcode 2 and a False return.
                Case "U" : retinfo = Build_Key_BUT(retinfoAll) : If retinfo = "" Then retcode = 2 : GoTo tryen_ende

                Case "V" : retinfo = Build_Pointer_BUT(retinfoAll)

                Case "W" : retinfo = retinfoAll

                Case Chr(&HD0) : retcode = -4 : GoTo tryen_ende

                ' In this single-line If, everything after Else belongs to the Else branch. The
                ' jump to tryen_ende therefore happens only when Eprom_dLen is nonzero.
                Case Chr(&HD1) : If Eprom_dLen = 0 Then retinfo = retinfoAll Else retcode = -4 : GoTo tryen_ende

                ' An unknown Button command returns False with ERR_NA.
                Case Else : retcode = ERR_NA : GoTo tryen_ende

            End Select

            Send_Data_Request = True
            GoTo tryen_ende
        End If

' PRO test mode uses a six-byte overhead and its own builder. Normal PRO frames use nine bytes of
' overhead.
ProModule:
        If IsProDevice Then
            If ProTestModeEnabled Then
                len1 = 6
                Build_PRO_TestCmd(cmd1, xwait)
            Else
                len1 = 9
                Build_PRO_Command(cmd1, Math.Abs(block), DeviceTyp, DeviceSNr)
            End If
        Else
            If CmpTerminalIdFlag And Not IsHandheld Then
                Build_Command("Z", 0, DeviceTyp, DeviceSNr, False, UseIRDongle)
            Else
                Build_Command(cmd1, Math.Abs(block), DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle)
            End If
        End If

        'AES-Verschlüsselung

        For x = 1 To sendbufX(0)
            ' sendbufX(0) holds the frame length, and the characters from index 1 up to that
            ' length form the string that is sent.
            CommBuf &= Chr(sendbufX(x))
        Next

        ' With TheklaAESIndex above zero, the frame is encoded before sending and the reply is
        ' decoded in 16-byte units. The loop finishes when TK1_15_prev_packet is set and the
        ' decoded length equals the announced length.
        If TheklaAESIndex > 0 Then 'thekla mit Verschlüsselung
            CommBuf = THK_Encode_1_15(CommBuf)
            Comm_Output = CommBuf
            StopTimer1(1)
            Application.DoEvents()
            xTimer(xwait, TIMER_START)
            ProtSent = True
            ReplyLen = -1
            ComReadBuf = ""
            CommBuf = ""
            Do While True
                result = Get_CommData(ComReadBuf)
                If result < 0 Then
                    retinfo = ComReadBuf
                    retcode = result
                    Exit Function
                ElseIf result > 0 Then
                    x = Len(ComReadBuf)
                    ' More than 240 raw characters, or a block that fails to decode, ends the loop
                    ' with a three-character marker in CommBuf. Its first character is not "a", so
                    ' the header check fails. The marker then appears hex-encoded in retinfo with
                    ' a checksum error code.
                    If x > 240 Then
                        CommBuf = "LEN"
                        RecvLen = Len(CommBuf)
                        ProtSent = False
                        Exit Do
                    End If
                    If x Mod 16 = 0 Then
                        decoded = THK_Decode_1_15(ComReadBuf, TK1_15_prev_packet)
                        If decoded = "" Then
                            CommBuf = "AES"
                            RecvLen = Len(CommBuf)
                            ProtSent = False
                            Exit Do
                        End If
                        CommBuf &= decoded
                        RecvLen = Len(CommBuf)
                        ComReadBuf = ""
                        If ReplyLen = -1 Then
                            If RecvLen > 7 Then
                                ' The expected length is read once, from the eighth decoded
                                ' character plus len1.
                                ReplyLen = Asc(Mid(CommBuf, 8, 1)) + len1
                            End If
                        End If
                        If TK1_15_prev_packet Then
                            If RecvLen = ReplyLen Then
                                ProtSent = False
                                Exit Do
                            End If
                        End If
                    End If
                    ' Restarting the timer after each received chunk makes xwait an inactivity
                    ' limit, not a limit on the total reply time.
                    xTimer(xwait, TIMER_START)
                Else
                    Application.DoEvents()
                End If
                If xTimer(0, TIMER_DONE) Then Exit Do
            Loop
            GoTo endloop1

        End If

        ' Before the frame is written, handheld type 4 or 5 first needs Send_ShortAck1_Request. A
        ' failure there returns False with that call's status.
        If IsHandheld Then
            Select Case DeviceTyp
                Case 4, 5
                    ProtSent = Send_ShortAck1_Request(retcode, retinfo)
                    If Not ProtSent Then Exit Function
                Case Else
                    If HandheldTyp = 4 Or HandheldTyp = 5 Then
                        ProtSent = Send_ShortAck1_Request(retcode, retinfo)
                        If Not ProtSent Then Exit Function
                    End If
            End Select
        End If

        Comm_Output = CommBuf

        If IsProDevice Then
            If ProTestModeEnabled Then
                ' In PRO test mode, the "µ" command is written but no reply is awaited; the
                ' function returns -4 at once.
                If cmd1 = "µ" Then Application.DoEvents() : retcode = -4 : Exit Function
            End If
        End If
        ' StopTimer1 is called with 1 before sending and with 2 after a reply is taken. The value
        ' from the second call is stored in the receive buffer.
        StopTimer1(1)
        Application.DoEvents()
        xTimer(xwait, TIMER_START)
        ProtSent = True
        ReplyLen = -1
        CommBuf = ""

        ' This receive loop ends in one of three ways: the announced length is matched, more than
        ' 255 characters arrive, or the inactivity timer expires. ProtSent stays True only in the
        ' timeout case.
        Do While True
            result = Get_CommData(CommBuf)
            If result < 0 Then
                retinfo = CommBuf
                retcode = result
                Exit Function
            ElseIf result > 0 Then
                RecvLen = Len(CommBuf)
                If RecvLen > 255 Then
                    ProtSent = False
                    Exit Do
                End If
                If IsProDevice Then 'thekla
                    If ProTestModeEnabled Then
                        If RecvLen > 2 Then
                            If ReplyLen = -1 Then
                                ' In PRO test mode, the third character holds the data length, and
                                ' len1 (6) is added to it.
                                ReplyLen = Asc(Mid(CommBuf, 3, 1))
                                ReplyLen += len1
                            End If
                            If RecvLen = ReplyLen Then
                                ProtSent = False
                                Exit Do
                            End If
                        End If
                    Else
                        If RecvLen > 7 Then
                            If ReplyLen = -1 Then
                                ' A normal PRO data length is padded to whole AES blocks after
                                ' adding four bytes, and 0 is treated as one block. For example, a
                                ' length of 10 gives padLen 14, rounded up to 16, so ReplyLen is
                                ' 25. A length of 13 gives padLen 17, rounded up to 32, so
                                ' ReplyLen is 41.
                                ReplyLen = Asc(Mid(CommBuf, 8, 1))
                                If ReplyLen = 0 Then
                                    ReplyLen = 16
                                Else
                                    padLen = (2 + ReplyLen) + 2
                                    If padLen Mod 16 = 0 Then
                                        ReplyLen = (padLen \ 16) * 16
                                    Else
                                        ReplyLen = ((padLen \ 16) + 1) * 16
                                    End If
                                End If
                                ReplyLen += len1
                            End If
                            If RecvLen = ReplyLen Then
                                ProtSent = False
                                Exit Do
                            End If
                        End If
                    End If
                Else
                    If RecvLen > 7 Then

                        If ReplyLen = -1 Then ReplyLen = Asc(Mid(CommBuf, 8, 1)) + len1
                        If RecvLen = ReplyLen Then ProtSent = False : Exit Do

                    End If

                    ' A lone "a" from a handheld cuts the wait for further bytes to at most 400
                    ' ms. If nothing more arrives, the timeout below reports -7.
                    If IsHandheld AndAlso RecvLen = 1 Then
                        If CommBuf = "a" Then
                            If xwait > 400 Then xwait = 400
                        End If
                    End If
                End If
                xTimer(xwait, TIMER_START)
            Else
                Application.DoEvents()
            End If

            If xTimer(0, TIMER_DONE) Then Exit Do
        Loop

endloop1:

        ' More bytes than expected mean RecvLen never equals ReplyLen, so the loop ends by timeout.
        ' Here the reply is cut to the expected length and checked instead of being reported as a
        ' timeout.
        If ProtSent AndAlso IsAcmDevice AndAlso UseIRDongle AndAlso Not IsTCP Then
            If RecvLen > 12 AndAlso ReplyLen >= 12 AndAlso RecvLen > ReplyLen Then
                msg = "Zuviele Zeichen über IR empfangen."
                msg &= "!" & Chr(13) & Chr(10)
                msg &= "Die Auswertung wird fortgesetzt mit dem erwarteten Datenanteil."
                Application.DoEvents()
                ' MsgBox is modal, so the user must close the warning before evaluation goes on.
                MsgBox(msg, MsgBoxStyle.Exclamation)
                Application.DoEvents()
                RecvLen = ReplyLen
                ProtSent = False
            End If
        End If

        ' On timeout, retinfo gets the hex of the raw characters received. The retcode depends on
        ' the device family.
        If ProtSent Then

            If IsHandheld AndAlso CommBuf = "a" Then
                retinfo = CommBuf
                retcode = -7
                Exit Function
            End If

            retinfo = HexAsciiStr(CommBuf)

            If IsProDevice OrElse IsAcmDevice OrElse IsOemDevice Then
                retcode = ERR_WRONG_LENGTH
            Else
                retcode = -2
            End If

        Else

            timerval = StopTimer1(2)

            ' The timer value is stored from recvbuf(251) upward, past the 250-byte cap applied
            ' below, so copied reply bytes do not overwrite it. The cap also covers the over-255
            ' exit of the receive loop.
            Insert_DeviceSNr(timerval, 251, recvbuf)
            If Not IsProDevice Then DoWait(20)
            Application.DoEvents()

            If RecvLen > 250 Then

                ' Begrenzung auf 250 statt 255 Zeichen
                RecvLen = 250

            End If

            ' Index 0 of both buffers holds the length. recvbufX keeps the raw reply, and recvbuf
            ' receives the decrypted bytes.
            recvbuf(0) = RecvLen
            recvbufX(0) = RecvLen

            For x = 1 To RecvLen

                recvbuf(x) = Asc(Mid(CommBuf, x, 1))
                recvbufX(x) = recvbuf(x)

            Next

            If IsProDevice Then

                If ProTestModeEnabled Then

                    ' Test-mode replies are not decrypted. Their status sits at index 2, and the
                    ' type and serial checks are switched off for this reply.
                    DisableProSNrCheck = True
                    i = 2

                Else

                    ' In a normal PRO reply, the status byte is at index 7. Every 16-byte block
                    ' from index 9 up to RecvLen - 1 is decrypted from recvbufX into recvbuf. For
                    ' example, with RecvLen 25, one block covers bytes 9 to 24 and byte 25 is left
                    ' for the carriage return.
                    i = 7
                    For x = 9 To (RecvLen - 1) Step 16
                        aesblock = New Byte(15) {}
                        For len1 = 0 To 15
                            aesblock(len1) = recvbufX(x + len1)
                        Next
                        ' Commands N, O, R, 202 and 218 decrypt with AES.ProKey(False) in mode 10.
                        ' The others use ProtectorAESKey in mode 2, or in mode 10 over TCP.
                        Select Case cmd1
                            Case "N", "O", "R", Chr(202), Chr(218)
                                AES.Decrypt4(aesblock, AES.ProKey(False), 10)
                            Case Else
                                aesMode = 2 : If IsTCP Then aesMode = 10
                                AES.Decrypt4(aesblock, ProtectorAESKey, aesMode)
                        End Select
                        For len1 = 0 To 15
                            recvbuf(x + len1) = aesblock(len1)
                        Next
                    Next

                End If

                ReplyOk = recvbuf(1) = Asc("a")

                If ReplyOk AndAlso Not DisableProSNrCheck Then
                    ReplyOk = recvbuf(2) = DeviceTyp
                End If

                If ReplyOk AndAlso Not DisableProSNrCheck Then
                    ReplyOk = DeviceSNr = Extract_DeviceSNr(3, recvbuf)
                End If

                ' The flag is cleared right after the checks, so a True value affects only the
                ' current reply.
                DisableProSNrCheck = False

                If ReplyOk Then
                    If ProTestModeEnabled Then
                        ' Test mode accepts status 0 or 2, while normal mode accepts 0, 1 or 2. A
                        ' nonzero accepted status becomes retcode and later ends the call with
                        ' False.
                        Select Case recvbuf(i)
                            Case 0
                            Case 2
                                retcode = recvbuf(i)
                                StatusReported = True
                            Case Else
                                ReplyOk = False
                        End Select

                    Else

                        Select Case recvbuf(i)
                            Case 0
                            Case 1, 2
                                retcode = recvbuf(i)
                                StatusReported = True
                            Case Else
                                ReplyOk = False
                        End Select
                    End If
                End If

                i += 1
                ' The byte after the status holds the data length: index 3 in test mode, index 8
                ' otherwise. The data or CRC range starts right after it.
                ReplyLen = recvbuf(i)

                If Not ProTestModeEnabled Then
                    ' Two echoed command bytes must come back swapped: recvbuf(9) against
                    ' sendbuf(10) and recvbuf(10) against sendbuf(9).
                    If ReplyOk Then ReplyOk = recvbuf(9) = sendbuf(10)
                    If ReplyOk Then ReplyOk = recvbuf(10) = sendbuf(9)
                End If

                i += 1

                If ReplyOk Then
                    crc16 = 0
                    ' The CRC runs over the data and then the two stored CRC bytes. The reply
                    ' passes only if the final value is 0.
                    For x = i To (RecvLen - 3)
                        crc16 = M16C_crc16(recvbuf(x), crc16)
                    Next
                    crcLo = recvbuf(RecvLen - 2)
                    crcHi = recvbuf(RecvLen - 1)
                    crc16 = M16C_crc16(crcLo, crc16)
                    crc16 = M16C_crc16(crcHi, crc16)
                    ReplyOk = (crc16 = 0)
                End If

                If ReplyOk Then ReplyOk = ((recvbuf(RecvLen)) = 13) '(bcc sowie <cr> stimmt)

            Else

                ' Crypto gets both buffers and offset 6. With Crypto_Handheld set, the handheld's
                ' type and serial are used both for decryption and for the header checks.
                x = 6
                If Crypto_Handheld Then
                    Crypto(HandheldTyp, HandheldSNr, recvbufX, recvbuf, x)
                Else
                    Crypto(DeviceTyp, DeviceSNr, recvbufX, recvbuf, x)
                End If
                ReplyOk = (recvbuf(1) = Asc("a")) 'Format1
                If ReplyOk Then
                    If Crypto_Handheld Then
                        ReplyOk = recvbuf(2) = HandheldTyp
                    Else
                        ReplyOk = recvbuf(2) = DeviceTyp 'auch wenn kein HH-Crypto, ist auch DeviceTyp korrekt
                    End If
                End If

                If ReplyOk Then
                    If Crypto_Handheld Then
                        ReplyOk = (HandheldSNr = Extract_DeviceSNr(3, recvbuf))
                    Else
                        ReplyOk = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
                    End If
                End If

                ' The echoed command code is cmd1's code plus &H20. For example, "C" (67) must
                ' come back as 99.
                If ReplyOk Then ReplyOk = (recvbuf(7) = Asc(cmd1) + &H20) '(Protcode stimmt)
                ' Byte 8 must equal the data length, that is, the total length minus the len1
                ' overhead.
                If ReplyOk Then ReplyOk = (recvbuf(8) = RecvLen - len1)         '(Datenlänge stimmt)
                ' Byte 9 must equal the byte at index sendbuf(0) - 1 of the sent frame.
                If ReplyOk Then ReplyOk = (recvbuf(9) = sendbuf(sendbuf(0) - 1))   '(Original Komando stimmt)

                If ReplyOk Then
                    Select Case recvbuf(10)
                        Case 0 : 'ja : ok
                        Case 1, 2
                            retcode = recvbuf(10)
                            StatusReported = True
                        Case Else : ReplyOk = False
                    End Select
                End If

                ' The checksum is the low byte of the sum of bytes 2 to RecvLen-2. For example, a
                ' sum of 0x1F3 must match 0xF3 at RecvLen-1.
                If ReplyOk Then
                    K = 0
                    For x = 2 To RecvLen - 2
                        K = K + recvbuf(x)
                    Next
                    K = K And 255
                    ReplyOk = (recvbuf(RecvLen - 1) = K)
                End If

                If ReplyOk Then
                    ReplyOk = (recvbuf(RecvLen) = 13) '(bcc sowie <cr> stimmt)
                    If Not ReplyOk Then
                        ' For command D2, a reply that fails only the final carriage-return check
                        ' is still accepted.
                        If cmd1 = Chr(&HD2) Then ReplyOk = True
                    End If

                End If

            End If

            If Not ReplyOk Then

                ' The reply is rebuilt from recvbuf, so retinfo shows the decrypted bytes rather
                ' than the raw ones.
                CommBuf = ""
                For x = 1 To RecvLen
                    CommBuf = CommBuf + Chr(recvbuf(x))
                Next
                retinfo = HexAsciiStr(CommBuf)

                If IsProDevice OrElse IsAcmDevice OrElse IsOemDevice Then
                    retcode = ERR_WRONG_CRC
                Else
                    retcode = -3
                End If

            Else
                ' A reported device status ends the call with False and retcode 1 or 2; no data is
                ' formatted.
                If StatusReported Then
                    GoTo tryen_ende

                ElseIf IsProDevice Then

                    If ProTestModeEnabled Then

                        ' A test-mode reply with no data yields the fixed text and -4. Otherwise
                        ' ReplyLen bytes from index 4 are hex-encoded: for example, a length of 3
                        ' takes bytes 4, 5 and 6.
                        If ReplyLen = 0 Then
                            retinfo = "(Dialog: OK)" : retcode = -4
                            GoTo tryen_ende
                        Else
                            retinfo = hex0(recvbuf(4), 2)
                            For x = 2 To ReplyLen
                                retinfo &= hex0(recvbuf(3 + x), 2)
                            Next
                        End If

                    Else

                        ' A normal PRO reply without data ends with -4, except for "R", which is
                        ' still formatted.
                        If ReplyLen = 0 Then
                            If cmd1 <> "R" Then
                                retcode = -4
                                GoTo tryen_ende
                            End If
                        End If

                        retinfo = Build_PRO_ReturnData(cmd1, ReplyLen)

                    End If
                    Send_Data_Request = True

                ElseIf RecvLen = 12 Then
                    ' A 12-character reply carries nothing to format here. An OEM "U" maps to 2
                    ' and every other case to -4, and the function returns False.
                    If IsOemDevice And cmd1 = "U" Then
                        retcode = 2
                        'fuer 'U' und comp. Key
                    Else
                        retcode = -4
                    End If

                Else

                    ' Each command's data is formatted from recvbuf by its own builder. An
                    ' unlisted command returns False with ERR_NA.
                    Select Case cmd1
                        Case "3" : retinfo = Build_HexBufData(recvbuf)
                        Case "4" : retinfo = Build_HexBufData(recvbuf)
                        Case "7" : retinfo = Build_DeviceInfo75(recvbuf)
                        Case "C" : retinfo = Build_EpromData(recvbuf)
                        Case "E" : retinfo = Build_DateTime(recvbuf)
                        Case "I", "V" : retinfo = Build_X_Level(recvbuf)
                        Case "J", "W" : retinfo = Build_X_Level(recvbuf)
                        Case "M" : retinfo = Build_HexBufData(recvbuf)
                        Case "N" : retinfo = Build_HexBufData(recvbuf)
                        Case "R"
                            ' For "R", the hex of bytes 11 and 12 is always returned, and ACM and
                            ' OEM devices add bytes 13 to 16.
                            retinfo = hex0(recvbuf(11), 2) & hex0(recvbuf(12), 2)
                            If IsAcmDevice OrElse IsOemDevice Then
                                retinfo &= hex0(recvbuf(13), 2) & hex0(recvbuf(14), 2)
                                retinfo &= hex0(recvbuf(15), 2) & hex0(recvbuf(16), 2)
                            End If
                        Case "Q" : retinfo = Build_Version(recvbuf)
                        Case "S" : retinfo = Build_HexBufData(recvbuf)
                        Case "T" : If IsAcmDevice OrElse IsOemDevice Then retinfo = Build_Keys_OEM(recvbuf) Else retinfo = Build_Keys(recvbuf)
                        Case "U" : retinfo = Build_Key(recvbuf)
                        Case "Y" : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HC1) : retinfo = Build_DeviceInfo65(recvbuf)
                        Case Chr(&HC2) : retinfo = Build_Devices_5X(recvbuf)
                        Case Chr(&HC4) : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HC5) : retinfo = Build_TransponderInfo(recvbuf)
                        Case Chr(&HC8) : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HC9) : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HCB)
                            ' CB is formatted as plain hex on ACM3 devices and as EPROM data on
                            ' all others.
                            If IsAcm3Device Then
                                retinfo = Build_HexBufData(recvbuf)
                            Else
                                retinfo = Build_EpromData(recvbuf)
                            End If
                        Case Chr(&HCC) : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HCE) : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HCF) : retinfo = Build_Devices_5X(recvbuf)
                        Case Chr(&HD0) : retinfo = Build_Devices_6X(recvbuf)
                        Case Chr(&HD1) : retinfo = Build_ServiceData(recvbuf)
                        Case Chr(&HD3) : retinfo = Build_AddOnConfigData(recvbuf)
                        Case Chr(&HD6) : retinfo = Build_HexBufData(recvbuf)
                        Case Chr(&HD9) : retinfo = Build_HexBufData(recvbuf)
                        Case Else
                            retcode = ERR_NA
                            GoTo tryen_ende
                    End Select
                    Send_Data_Request = True
                End If
            End If
        End If

' Every GoTo target ends here. The function value stays False unless one of the True assignments
' above was reached.
tryen_ende:

    End Function

#End Region

End Class
