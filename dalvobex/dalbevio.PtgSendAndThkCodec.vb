' Exchanges commands with addressed devices over a serial link using a character-framed protocol,
' and builds the hex command text for those devices. Send_PTG_LowCmd writes the length-prefixed
' records in sendbuf, while Send_PTG_HighCmd polls one device, checks the framed reply and
' acknowledges it. Both send through Comm_Output, read through Get_CommData, limit silence with
' xTimer, and copy each reply into recvbuf with its length at index 0. When TheklaAESIndex is
' above zero, every outgoing string goes through THK_Encode_1_15 and every incoming one through
' DecodeAES and THK_Decode_1_15. Build_THK_Command turns a command letter and the bytes in
' Eprom_dBuf into hex text.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO.Ports
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports skwcomm4
Imports skwsock4

Partial Public Class dalbevio


    ''' <summary>
    ''' sendbuf(0) holds the device address and sendbuf(1..) holds records, each a length byte
    ''' followed by that many bytes, ended by a zero length byte. For each record the header is sent
    ''' and must be answered by 16 then "0", then the record frame is sent and must be answered by
    ''' 16 then "1". It returns True only after every record is acknowledged; otherwise it returns
    ''' False with retcode and retinfo set.
    ''' </summary>
    Private Function Send_PTG_LowCmd(ByVal xwait As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean

        Dim DataByteCount As Integer
        Dim i As Integer
        Dim n As Integer
        Dim recv As String = ""
        Dim RecvStringEnc As String
        Dim rechbuf As String
        Dim checksum As Integer
        Dim NewCmd As Boolean = True
        Dim D1 As String
        Dim D2 As String
        Dim sendstr As String
        Dim send2str As String
        Dim AckCount As Integer
        Dim StartAckTimeout As Boolean

        retcode = 0
        Clear_Comm()

        ' The address minus one is split into two letters, the high part counting up from "a" and
        ' the remainder from "a". For example, address 20 gives 19\16 = 1 ("b") and 19 Mod 16 = 3
        ' ("d"), so the header is Chr(4) "bbdd" Chr(5).
        D1 = Chr(((sendbuf(0) - 1) \ 16) + Asc("a"))
        D2 = Chr(((sendbuf(0) - 1) Mod 16) + Asc("a"))

        sendstr = Chr(4) & D1 & D1 & D2 & D2 & Chr(5)
        i = 1
        'command assembling
        While NewCmd
            ' A zero length byte ends the list, so the While loop stops and the function returns
            ' True.
            If sendbuf(i) = 0 Then
                NewCmd = False
            Else
                ' The record text starts with its own length as written by hex0 with two places,
                ' followed by the record bytes.
                rechbuf = hex0(sendbuf(i), 2)
                For n = i + 1 To i + sendbuf(i)
                    rechbuf = rechbuf & Chr(sendbuf(n))
                Next n
                ' After the For loop n is one past the last copied index, so i lands on the next
                ' record's length byte. For example, if sendbuf(1) = 3, bytes 2..4 are copied and
                ' i becomes 5.
                i = n
                'command checksum
                checksum = 0
                For n = 1 To Len(rechbuf)
                    checksum = checksum + Asc((Mid(rechbuf, n, 1)))
                Next n
                ' Sum of the record's characters, kept to 6 bits and moved into the printable
                ' range 32..95 by the mask &H3F and the offset &H20.
                ' Example "01A": 48+49+65 = 162, 162 And 63 = 34, plus 32 = 66 ("B").
                checksum = (((checksum Mod 256) And &H3F) + &H20) ' 3F & in vB
                'send command
                send2str = Chr(1) & rechbuf & Chr(checksum) & Chr(3)
                ' Counts how many times the header has been resent after a reply of 22, which
                ' allows up to 10 resends per record.
                AckCount = 0

START:
                ' The header is encoded again on every pass because GoTo START comes back here to
                ' resend it.
                If TheklaAESIndex > 0 Then
                    rechbuf = THK_Encode_1_15(sendstr)
                Else
                    rechbuf = sendstr
                End If
                Comm_Output = rechbuf
                Application.DoEvents()
                ' Teil-Timeout
                xTimer(xwait, TIMER_START)
                StartAckTimeout = True '     ' Ack/TimeOut
                recv = ""
                RecvStringEnc = ""
                Do
                    If TheklaAESIndex > 0 Then
                        ' With encryption the raw bytes are gathered in RecvStringEnc and only the
                        ' decoded text is added to recv.
                        n = Get_CommData(RecvStringEnc)
                    Else
                        n = Get_CommData(recv)
                    End If
                    ' A negative count from Get_CommData is handed back as retcode, and the
                    ' function ends with False.
                    If (n < 0) Then
                        retinfo = recv
                        retcode = n
                        Exit Function
                    ElseIf (n > 0) Then
                        Dim CheckRecvString As Boolean = True
                        If TheklaAESIndex > 0 Then
                            If Not DecodeAES(RecvStringEnc, CheckRecvString, retcode, recv, retinfo) Then
                                Exit Function
                            End If
                        End If
                        ' CheckRecvString is False while an encrypted reply is still partial, so
                        ' the loop keeps reading until the last block has been decoded.
                        If CheckRecvString Then
                            DataByteCount = Len(recv)
                            If (DataByteCount = 1) Then
                                Select Case recv

                                    ' A lone 16 has an empty branch, so the loop keeps waiting
                                    ' with a fresh timer.
                                    Case Chr(16)
                                    ' A lone 21 ends the wait with StartAckTimeout still True, so
                                    ' it is reported as ERR_WRONG_LENGTH after a pause of xwait.
                                    Case Chr(21)
                                        DoWait(xwait)
                                        Application.DoEvents()
                                        Exit Do

                                    Case Chr(22)
                                        ' A lone 22 clears the port and resends the header, at
                                        ' most 10 times; after that it is treated like any other
                                        ' bad reply.
                                        If (AckCount < 10) Then
                                            AckCount = AckCount + 1
                                            DoWait(xwait)
                                            Application.DoEvents()
                                            Clear_Comm()
                                            GoTo START
                                        Else
                                            Exit Do
                                        End If

                                    Case Else
                                        Exit Do
                                End Select
                            ElseIf (DataByteCount = 2) Then
                                StartAckTimeout = False
                                Exit Do
                            Else
                                ' Replies longer than two characters leave StartAckTimeout set and
                                ' are reported as ERR_WRONG_LENGTH.
                                Exit Do
                            End If
                        End If
                        xTimer(xwait, TIMER_START)
                    Else ' no RecvData
                        Application.DoEvents()
                    End If
                    If xTimer(0, TIMER_DONE) Then
                        Exit Do
                    End If
                Loop ' receive data
                ' This catches a timeout and every early exit except a two-character reply.
                If StartAckTimeout Then
                    retinfo = HexAsciiStr(recv)
                    retcode = ERR_WRONG_LENGTH 'TIMEOUT ACK
                    Exit Function
                End If
                recvbuf(0) = CByte(DataByteCount)
                For n = 1 To DataByteCount
                    recvbuf(n) = CByte(Asc(Mid(recv, n, 1)))
                Next n
                ' The header must be acknowledged by 16 followed by "0" (&H30). Any other pair
                ' gives ERR_WRONG_CRC.
                NewCmd = recvbuf(1) = 16
                If NewCmd Then
                    NewCmd = recvbuf(2) = &H30
                End If
                If Not (NewCmd) Then
                    retinfo = HexAsciiStr(recv)
                    retcode = ERR_WRONG_CRC ' WRONG RECEIVE DATA
                    Exit Function
                End If

                ' The record frame is encoded only now, after the header has been accepted.
                If TheklaAESIndex > 0 Then
                    send2str = THK_Encode_1_15(send2str)
                End If
                Comm_Output = send2str
                ' Kommando senden
                Application.DoEvents()
                ' Teil-Timeout
                xTimer(xwait, TIMER_START)
                StartAckTimeout = True '     ' Ack/TimeOut
                recv = ""
                RecvStringEnc = ""
                Do
                    If TheklaAESIndex > 0 Then
                        n = Get_CommData(RecvStringEnc)
                    Else
                        n = Get_CommData(recv)
                    End If
                    If (n < 0) Then
                        retinfo = recv
                        retcode = n
                        Exit Function
                    ElseIf (n > 0) Then
                        Dim CheckRecvString As Boolean = True
                        If TheklaAESIndex > 0 Then
                            If Not DecodeAES(RecvStringEnc, CheckRecvString, retcode, recv, retinfo) Then
                                Exit Function
                            End If
                        End If
                        If CheckRecvString Then
                            DataByteCount = Len(recv)
                            If (DataByteCount = 1) Then
                                ' In this phase a lone 16 is also ignored and the wait goes on;
                                ' any other single character ends the wait as an error.
                                If (recv <> Chr(16)) Then
                                    Exit Do
                                End If
                            ElseIf (DataByteCount = 2) Then
                                StartAckTimeout = False
                                Exit Do
                            Else
                                Exit Do
                            End If
                        End If
                        xTimer(xwait, TIMER_START)
                    Else ' no RecvData
                        Application.DoEvents()
                    End If
                    If xTimer(0, TIMER_DONE) Then
                        Exit Do
                    End If
                Loop ' receive data

                ' Wait for ACK
                If StartAckTimeout Then
                    retinfo = HexAsciiStr(recv)
                    retcode = ERR_WRONG_LENGTH 'TIMEOUT ACK
                    Exit Function
                End If
                ' copy Received
                recvbuf(0) = CByte(DataByteCount)
                For n = 1 To DataByteCount
                    recvbuf(n) = CByte(Asc(Mid(recv, n, 1)))
                Next n
                NewCmd = recvbuf(1) = 16
                If NewCmd Then
                    ' The record itself must be acknowledged by 16 followed by "1" (&H31). The
                    ' header acknowledgement uses "0", so the two phases cannot be mixed up.
                    NewCmd = recvbuf(2) = &H31
                End If
                If Not (NewCmd) Then
                    retinfo = HexAsciiStr(recv)
                    retcode = ERR_WRONG_CRC ' WRONG RECEIVE DATA
                    Exit Function
                End If
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' If eventbuf already holds text for the address, that text is returned with retcode 255 and
    ''' False, and the device is not contacted. Otherwise the device is polled with the same header
    ''' as Send_PTG_LowCmd and a frame is read: 2, two hex length digits, the data, a checksum
    ''' character and a terminator of 3 or 23. After the frame checks out it sends 16 "1" and needs
    ''' a lone 4 back; retinfo then holds only the data part.
    ''' </summary>
    Private Function Send_PTG_HighCmd(ByVal xwait As Integer, _
                   ByRef retcode As Integer, _
                   ByRef retinfo As String) As Boolean


        Dim rebuffer As String = ""
        Dim RecvString As String
        Dim sendstr As String
        Dim AckRecvString As String
        Dim i As Integer
        Dim NoTimeout As Boolean
        Dim sum As Integer
        Dim isFrame As Boolean
        Dim Len_recv As Integer = 0
        Dim DataByteCount As Integer
        Dim D1 As String
        Dim D2 As String
        Dim AckString As String
        Dim PtgAddr As Integer

        PtgAddr = sendbuf(0)
        If eventbuf(PtgAddr) <> "" Then
            retinfo = eventbuf(PtgAddr)
            retcode = 255
            Exit Function
        End If
        retcode = 0

        ' Same address-to-letter split as in Send_PTG_LowCmd, but counting up from the constant
        ' BI_CMD_TESTMODE_STG_OFF.
        D1 = Chr(((PtgAddr - 1) \ 16) + BI_CMD_TESTMODE_STG_OFF)
        D2 = Chr(((PtgAddr - 1) Mod 16) + BI_CMD_TESTMODE_STG_OFF)

        sendstr = Chr(4) & D1 & D1 & D2 & D2 & Chr(5)

        Clear_Comm()
        If TheklaAESIndex > 0 Then
            sendstr = THK_Encode_1_15(sendstr)
        End If
        Comm_Output = sendstr
        Application.DoEvents()
        xTimer(xwait, TIMER_START)
        NoTimeout = True
        RecvString = ""
        Len_recv = 0
        Do
            If TheklaAESIndex > 0 Then
                i = Get_CommData(rebuffer)
            Else
                i = Get_CommData(RecvString)
            End If
            If (i < 0) Then
                retinfo = RecvString
                retcode = i
                Exit Function
            ElseIf (i > 0) Then
                Dim CheckRecvString As Boolean = True
                If TheklaAESIndex > 0 Then
                    If Not DecodeAES(rebuffer, CheckRecvString, retcode, RecvString, retinfo) Then
                        Exit Function
                    End If
                End If
                If CheckRecvString Then
                    ' The first character is checked only once, before any length is known. A
                    ' leading 2 goes on; 4, 21 or 22 alone give retcode -4, and with more text
                    ' they give ERR_WRONG_CRC. Other leading characters are not rejected here.
                    If (Len_recv = 0) Then
                        AckString = Mid(RecvString, 1, 1)
                        Select Case AckString
                            Case Chr(2)

                            Case Chr(4), Chr(21), Chr(22)
                                If Len(RecvString) = 1 Then
                                    retcode = -4
                                Else
                                    retinfo = HexAsciiStr(RecvString)
                                    retcode = ERR_WRONG_CRC ' WRONG RECEIVE DATA
                                End If
                                Exit Function

                        End Select '                ' TEST AckString
                    End If
                    Len_recv = Len(RecvString)
                    If DataByteCount = 0 Then
                        If Len_recv >= 3 Then
                            ' The data length is read from characters 2 and 3 as hex, once at
                            ' least three characters are present.
                            DataByteCount = CByte(Val("&H" & Mid(RecvString, 2, 2)))
                        End If
                    End If
                    If DataByteCount > 0 Then
                        ' A complete frame is the start character, two length digits, the data, a
                        ' checksum and a terminator, which is the data count plus 5. For example,
                        ' a length of "05" completes at 10 characters.
                        If Len_recv = DataByteCount + 5 Then
                            NoTimeout = False
                            Exit Do
                        End If
                    End If
                    ' Text longer than 255 characters is cut to 255 for recvbuf and ends the wait
                    ' with NoTimeout still set, so it is reported as ERR_WRONG_LENGTH.
                    If Len_recv > 255 Then
                        Len_recv = 255
                        Exit Do
                    End If
                End If
                xTimer(xwait, TIMER_START)
            Else
                Application.DoEvents()
            End If
            If xTimer(0, TIMER_DONE) Then
                Exit Do
            End If
        Loop '                                   ' Repeat until NoTimeout = FALSE
        If NoTimeout Then
            retinfo = HexAsciiStr(RecvString)
            retcode = ERR_WRONG_LENGTH ' TIMEOUT MESSAGE
            Exit Function
        End If
        ' TIMEOUT
        recvbuf(0) = CByte(Len_recv)
        For i = 1 To Len_recv
            recvbuf(i) = CByte(Asc(Mid(RecvString, i, 1)))
        Next i

        ' The last byte must be a terminator of 3 or 23 before the checksum is tested.
        isFrame = (recvbuf(Len_recv) = 3)
        If Not isFrame Then
            isFrame = (recvbuf(Len_recv) = 23)
        End If
        If isFrame Then
            sum = 0
            ' The sum covers the length digits and the data, from byte 2 up to the byte before the
            ' checksum, and uses the same 6-bit printable formula as Send_PTG_LowCmd. For example,
            ' the frame 2 "01" "A" "B" 3 sums "01A" to 162, which gives "B" and matches.
            For i = 2 To Len_recv - 2
                sum = sum + recvbuf(i)
            Next i
            sum = (((sum Mod 256) And &H3F) + &H20) ' 3F & in vB
            isFrame = (recvbuf(Len_recv - 1) = sum)
        End If
        If Not (isFrame) Then
            retinfo = HexAsciiStr(RecvString)
            retcode = ERR_WRONG_CRC ' WRONG RECEIVE DATA
            Exit Function
        End If

        ''  SEND ACK
        sendstr = Chr(16) & "1"
        If TheklaAESIndex > 0 Then
            sendstr = THK_Encode_1_15(sendstr)
        End If
        Comm_Output = sendstr '   ' SEND ACK
        Application.DoEvents()
        xTimer(xwait, TIMER_START)
        NoTimeout = True
        rebuffer = ""
        AckRecvString = ""
        ' Any decoded reply ends this wait, but only a single character clears NoTimeout.
        Do
            If TheklaAESIndex > 0 Then
                i = Get_CommData(rebuffer)
            Else
                ' Without AES the reply is read straight into AckRecvString, which then holds
                ' plain text.
                i = Get_CommData(AckRecvString)
            End If
            If (i < 0) Then
                retinfo = AckRecvString
                retcode = i
                Exit Function
            ElseIf (i > 0) Then
                Dim CheckRecvString As Boolean = True
                If TheklaAESIndex > 0 Then
                    If Not DecodeAES(rebuffer, CheckRecvString, retcode, AckRecvString, retinfo) Then
                        Exit Function
                    End If
                End If
                If CheckRecvString Then
                    Len_recv = Len(AckRecvString)
                    If (Len_recv = 1) Then
                        NoTimeout = False
                    End If
                    Exit Do
                End If
            Else
                Application.DoEvents()
            End If
            If xTimer(0, TIMER_DONE) Then
                Exit Do
            End If
        Loop '                 ' Repeat until NoTimeout = FALSE
        If NoTimeout Then
            ' Error reports carry the data frame and the acknowledgement reply together in hex
            ' form.
            retinfo = HexAsciiStr(RecvString + AckRecvString)
            retcode = ERR_WRONG_LENGTH ' TIMEOUT ACK
            Exit Function
        End If
        ' TIMEOUT

        recvbuf(0) = CByte(Len_recv)
        For i = 1 To Len_recv
            recvbuf(i) = CByte(Asc(Mid(AckRecvString, i, 1)))
        Next i

        ' The acknowledgement reply must be character 4. Any other single character gives
        ' ERR_WRONG_CRC.
        isFrame = (recvbuf(1) = 4)
        If Not (isFrame) Then
            retinfo = HexAsciiStr(RecvString + AckRecvString)
            retcode = ERR_WRONG_CRC ' WRONG RECEIVE DATA
            Exit Function
        End If
        ' The data starts at character 4, after the start character and the two length digits.
        retinfo = Mid(RecvString, 4, DataByteCount)
        Return True

    End Function
    ''' <summary>
    ''' It returns False only on a hard error, which sets retcode -10 and sets retinfo to "LEN" or
    ''' "AES"; callers then leave at once. If encData is not yet a whole number of 16-byte blocks it
    ''' is kept for more reads and CheckRecvString is set to False. Otherwise the blocks are decoded
    ''' and added to recv, encData is cleared, and CheckRecvString tells whether the final block has
    ''' arrived.
    ''' </summary>
    Private Function DecodeAES(ByRef encData As String, ByRef CheckRecvString As Boolean, _
                                ByRef retcode As Integer, ByRef recv As String, ByRef retinfo As String) As Boolean

        Dim plen As Integer = Len(encData)

        ' 240 characters is 15 blocks of 16, the most one encrypted reply may collect before it
        ' counts as overflow.
        If plen > 240 Then 'overflow
            retinfo = "LEN"
            retcode = -10
            Exit Function
        End If

        Dim DecString As String
        Dim LastBlockDone As Boolean

        If (plen Mod 16) = 0 Then
            DecString = THK_Decode_1_15(encData, LastBlockDone)
            ' THK_Decode_1_15 signals any length or block-marker error with an empty string, so an
            ' empty result is treated as a failure here.
            If DecString = "" Then
                retinfo = "AES"
                retcode = -10
                Exit Function
            End If
            recv = recv + DecString
            encData = ""
            CheckRecvString = LastBlockDone
        Else
            CheckRecvString = False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The input is cut into 15-character pieces, padded with Chr(0). Each piece gets a leading
    ''' marker byte to make a 16-byte block, which AES.Encrypt4 encrypts with the key selected by
    ''' TheklaAESIndex. Non-final blocks carry 15 as their marker, and the final block carries 16
    ''' plus the number of real characters left in it. For example, 20 characters become two blocks
    ''' with markers 15 and 21 (&amp;H15), giving 32 output characters.
    ''' </summary>
    Private Function THK_Encode_1_15(ByVal sData1 As String) As String

        Dim KeyBuf(15) As Byte
        Dim AESKey As String
        Dim sData As String
        Dim sLen As Integer
        Dim PushKeyCount As Integer
        Dim sOut As String
        Dim BlockCount As Integer
        Dim TempIndex As Integer
        Dim TempIndex2 As Integer
        Dim TempLen As Integer
        Dim y As Integer

        AESKey = TheklaAESKey16Buf(TheklaAESIndex)

        sData = sData1

        sLen = Len(sData)
        TempLen = sLen
        ' An empty input stays at length 0, so no blocks are built and the result is an empty
        ' string.
        While (sLen Mod 15 <> 0)
            sData = sData & Chr(0) 'fill with 0
            sLen = Len(sData)
        End While
        sOut = ""
        BlockCount = sLen \ 15
        PushKeyCount = 0
        For TempIndex = 1 To sLen Step 15
            PushKeyCount = PushKeyCount + 1
            If PushKeyCount = BlockCount Then
                ' At the last block TempLen holds the characters still left, so the high nibble 1
                ' marks the end and the low nibble holds the length; THK_Decode_1_15 relies on
                ' this layout.
                KeyBuf(0) = CByte(16 + TempLen)
            Else
                KeyBuf(0) = 15
                TempLen = TempLen - 15
            End If
            y = 1
            For TempIndex2 = 0 To 14
                KeyBuf(y) = CByte(Asc(Mid(sData, TempIndex + TempIndex2, 1)))
                y = y + 1
            Next TempIndex2
            ' Encrypt
            AES.Encrypt4(KeyBuf, AESKey, 10)
            ' copy enc Data
            For TempIndex2 = 0 To 15
                sOut = sOut & Chr(KeyBuf(TempIndex2))
            Next TempIndex2
        Next TempIndex
        Return sOut
    End Function
    ''' <summary>
    ''' The input must be a non-empty multiple of 16 characters. Each block is decrypted and its
    ''' first byte is read as a marker. Non-final blocks must carry 15. A final marker of &amp;H1x
    ''' yields x characters and marks the message as complete, while a final marker of 15 yields 15
    ''' characters and sets LastAESBlockDone to False so that the caller waits for more. Any other
    ''' marker returns an empty string.
    ''' </summary>
    Private Function THK_Decode_1_15(ByVal rData1 As String, ByRef LastAESBlockDone As Boolean) As String
        Dim AESKey As String
        Dim rData As String
        Dim rLen As Integer
        Dim j As Integer
        Dim KeyBuf(15) As Byte
        Dim BlockCount As Integer
        Dim rOut As String
        Dim i As Integer
        Dim TempIndex As Integer
        Dim BlockLen As Integer
        Dim PushKeyCount As Integer

        AESKey = TheklaAESKey16Buf(TheklaAESIndex)

        rData = rData1
        ' It starts as True and is cleared only when the final block carries the plain marker 15.
        LastAESBlockDone = True
        rLen = Len(rData)
        If (rLen Mod 16 <> 0) Or (rLen = 0) Then
            'error
            Return ""
        Else
            rOut = ""
            BlockCount = rLen \ 16
            PushKeyCount = 0
            For TempIndex = 1 To rLen Step 16
                j = 0
                While j <= 15
                    KeyBuf(j) = CByte(Asc(Mid(rData, TempIndex + j, 1)))
                    j = j + 1
                End While
                ' decrypt
                AES.Decrypt4(KeyBuf, AESKey, 10)
                PushKeyCount = PushKeyCount + 1
                BlockLen = KeyBuf(0)
                If PushKeyCount = BlockCount Then
                    If (BlockLen And &HF0) <> &H10 Then ' letzter Datenblock < 15
                        If (BlockLen <> &HF) Then 'nur Decrypt
                            'error LastblockMarker
                            Return ""
                        End If
                        LastAESBlockDone = False
                    End If
                    ' Only the low nibble is kept as the payload length. For example, a final
                    ' marker of &H15 yields 5 characters.
                    BlockLen = BlockLen And &HF
                Else
                    If (BlockLen <> &HF) Then
                        'error Len von "Blockmarker"
                        Return ""
                    End If
                    BlockLen = &HF
                End If
                For i = 1 To BlockLen
                    rOut = rOut & Chr(KeyBuf(i))
                Next i
            Next TempIndex
            Return rOut
        End If
    End Function


    ''' <summary>
    ''' The text starts with the command character's code in two hex places, the device type in two
    ''' places and the serial number in eight places. Most commands then add
    ''' Eprom_dBuf(1..Eprom_dLen), two hex places per byte. "0" and "V" replace that start with the
    ''' command code alone, and "H", "I", "J" and "R" add nothing. An unknown command calls
    ''' RaiseError with 100. The header uses only the first character of cmd.
    ''' </summary>
    Private Function Build_THK_Command(ByVal cmd As String, ByVal DeviceTyp As Byte, _
                   ByVal DeviceSNr As Integer) As String
        Dim i As Integer
        Dim j2 As String
        Dim sBuf As String
        Dim sBuf8 As String
        Dim i2 As Integer

        sBuf = hex0(Asc(cmd), 2)
        sBuf = sBuf & hex0(DeviceTyp, 2)
        sBuf = sBuf & hex0(DeviceSNr, 8)
        Select Case cmd

            Case "0" ' Ausgangsrelais
                sBuf = hex0(Asc(cmd), 2) ' ID
                ' The buffer is pre-filled with Eprom_dLen*2 null characters and then overwritten
                ' in place by the Mid statement, two characters per byte. Eprom_dBuf is read from
                ' index 1 here.
                sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                i = 1
                For i2 = 1 To Eprom_dLen * 2 Step 2
                    Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & sBuf8

            Case "1" ' Eingänge
                sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                i = 1
                For i2 = 1 To Eprom_dLen * 2 Step 2
                    Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & sBuf8

            Case "A" ' Türschloßmodus
                ' Type 193 adds the payload, and other device types add nothing for "A".
                If DeviceTyp = 193 Then
                    sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                    i = 1
                    For i2 = 1 To Eprom_dLen * 2 Step 2
                        Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                        i = i + 1
                    Next i2
                    sBuf = sBuf & sBuf8
                End If

            Case "B" '  Relais-Selbsthalte
                If DeviceTyp = 193 Then
                    sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                    i = 1
                    For i2 = 1 To Eprom_dLen * 2 Step 2
                        Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                        i = i + 1
                    Next i2
                    sBuf = sBuf & sBuf8
                Else
                    ' For types other than 193, "B" adds only the first byte of Eprom_dBuf.
                    sBuf = sBuf & hex0(Eprom_dBuf(1), 2) ' subtype Alarmanlage
                End If

            Case "G" ' TCS/Office
                If DeviceTyp = 193 Then
                    sBuf = sBuf & hex0(Eprom_dBuf(1), 2) ' subtype 5=Officeterminal
                End If

            Case "H", "I", "J" ' Codesperre, öffnen-sperren, Sonderrecht
            Case "K" ' Code  = 32
                ' "K" always sends 16 bytes (32 hex characters) whatever Eprom_dLen is.
                j2 = StringC(CChar(vbNullChar), 32)
                i = 1
                For i2 = 1 To 32 Step 2
                    Mid(j2, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & j2

            Case "L" ' Ausgangsmatrix 16 Bit
                sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                i = 1
                For i2 = 1 To Eprom_dLen * 2 Step 2
                    Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & sBuf8

            Case "O" ' Bereicherstatusänderung
                sBuf = sBuf & hex0(Eprom_dBuf(1), 2)

            Case "Q" ' Ausgangsmatrix 128 Bit
                sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                i = 1
                For i2 = 1 To Eprom_dLen * 2 Step 2
                    Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & sBuf8

            Case "R" ' Akustikmeldungen
            Case "S" ' Fingerid Enable Disable  Konfigurationsparameter * 2            (OTA)
                ' "S" adds the payload only for device types other than 193, the opposite of "A".
                If DeviceTyp <> 193 Then
                    sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                    i = 1
                    For i2 = 1 To Eprom_dLen * 2 Step 2
                        Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                        i = i + 1
                    Next i2
                    sBuf = sBuf & sBuf8
                End If

            Case "T" ' virtuelle Relais
                sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                i = 1
                For i2 = 1 To Eprom_dLen * 2 Step 2
                    Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & sBuf8

            Case "U" ' System.ON, Manage-In/out
                ' "U" always adds exactly the first two bytes of Eprom_dBuf, whatever Eprom_dLen
                ' is.
                sBuf = sBuf & hex0(Eprom_dBuf(1), 2) & hex0(Eprom_dBuf(2), 2)

            Case "V"
                sBuf = hex0(Asc(cmd), 2)

            Case "W"
                sBuf8 = StringC(CChar(vbNullChar), Eprom_dLen * 2)
                i = 1
                For i2 = 1 To Eprom_dLen * 2 Step 2
                    Mid(sBuf8, i2, 2) = hex0(Eprom_dBuf(i), 2)
                    i = i + 1
                Next i2
                sBuf = sBuf & sBuf8

            Case Else
                RaiseError(100, "DALBEVIO.Build_THK_Command() - Command: '" & cmd & "' not found")

        End Select
        Return sBuf
    End Function

End Class
