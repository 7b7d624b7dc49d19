' Builds command frames for a reader on the serial link and checks the replies it returns.
' Send_BI_Command finishes an XOR checksum in sendbuf and sends the frame, either plain or through
' THK_Encode_1_15. It then polls Get_CommData under xTimer until enough bytes arrive, copies the
' reply into recvbuf and checks its length, echo, per-command bytes and checksum before taking
' values out. SendToKDS accepts only "M" or "R", fills sendbuf through Build_KDS_Command and hands
' the frame to Send_KDS_Command, which checks an 11-byte reply. Send_ShortAck1_Request is a
' one-character "A"/"a" exchange; all of them share sendbuf and recvbuf, whose element 0 holds the
' byte count.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Public Class dalbevio

    ' Return codes of the BUT/KDS senders, on the library's own scale: -5 timeout or short
    ' reply, -8 bad reply, 2 data refused, 20 reader must re-register the PC (Send_Data_Request
    ' retries on -8/-5/2 and re-registers on 20), -1 command unknown, -4 done without data.
    Private Const ERR_WRONG_LENGTH As Integer = -5
    Private Const ERR_WRONG_CRC As Integer = -8
    Private Const ERR_WRONG_DATA As Integer = 2
    Private Const ERR_PC_ERROR As Integer = 20
    Private Const ERR_NA As Integer = -1
    Private Const ERR_KDS_DISABLE_PROG As Integer = -4

    ''' <summary>
    ''' Sends the frame already prepared in sendbuf and returns True only when the reply passes
    ''' every check, with the extracted value in xdata. Every other path returns False, with retcode
    ''' set from the constants above or from Get_CommData, and retinfo usually holding a hex dump of
    ''' what arrived.
    ''' </summary>
    Private Function Send_BI_Command(ByVal cmd1 As String, _
                                ByVal xwait As Integer, _
                                ByRef retcode As Integer, _
                                ByRef xdata As String, _
                                ByRef retinfo As String) As Boolean


        Dim k, i As Integer

        Dim crcsum As Integer
        Dim rexdata As String
        Dim lenrexdata As Integer
        Dim timeouterror As Boolean
        Dim isReadEvent As Boolean
        Dim waitforbytes As Integer

        Dim rexok As Boolean

        Dim sendstring As String

        Dim message As String
        Dim cryptdata As String

        Dim status As Boolean


        sendstring = ""
        rexdata = ""
        retcode = 0
        xdata = ""

        ' BI_CMD_READ_EVENT (&HA) expects a 12-byte reply and all others expect 6. Its case below
        ' reads bytes 4 to 11 of that reply.
        isReadEvent = sendbuf(1) = BI_CMD_READ_EVENT

        If isReadEvent = True Then
            waitforbytes = 12
        Else : waitforbytes = 6
        End If

        ' The last frame byte is overwritten with the XOR of the bytes before it. For example,
        ' with sendbuf(0)=4 and bytes &H0A, &H01, &H02, the XOR is &H09, which is stored in
        ' sendbuf(4) and sent as the fourth character.
        crcsum = 0
        For k = 1 To sendbuf(0)
            If k < sendbuf(0) Then
                crcsum = crcsum Xor sendbuf(k)
            Else : sendbuf(k) = crcsum
            End If

            sendstring = sendstring & Chr(sendbuf(k))

        Next k

        Clear_Comm()

        ' When TheklaAESIndex is above zero, the whole frame is passed through THK_Encode_1_15,
        ' and replies are decoded only when the buffered text is a multiple of 16 characters long.
        If TheklaAESIndex > 0 Then
            sendstring = THK_Encode_1_15(sendstring)

            Comm_Output = sendstring

            xTimer(xwait, TIMER_START)

            timeouterror = True

            Application.DoEvents()

            cryptdata = ""
            rexdata = ""

            While (1)

                ' Get_CommData is read three ways: a negative result aborts with that value as
                ' retcode and the buffer text as retinfo, a positive result means new data
                ' arrived, and zero just yields to the message loop.
                k = Get_CommData(cryptdata)

                If k < 0 Then
                    retinfo = cryptdata
                    retcode = k
                    Exit Function

                ElseIf k > 0 Then

                    i = Len(cryptdata)

                    ' Both "LEN" and "AES" end the wait as if a reply had come. At 3 characters
                    ' they match neither 6 nor 12, and neither first byte is a listed error code,
                    ' so the call ends in ERR_WRONG_CRC with the marker's hex in retinfo.
                    If i > 240 Then
                        rexdata = "LEN"
                        lenrexdata = Len(rexdata)
                        timeouterror = False
                        Exit While

                    ElseIf i Mod 16 = 0 And 1 = 1 Then
                        message = THK_Decode_1_15(cryptdata, status)

                        If message = "" Then
                            rexdata = "AES"
                            lenrexdata = Len(rexdata)
                            timeouterror = False
                            Exit While

                        Else

                            rexdata = rexdata & message

                            lenrexdata = Len(rexdata)

                            ' cryptdata is cleared only after a successful decode, so a chunk that
                            ' is not a multiple of 16 stays in it and grows on the next read.
                            cryptdata = ""

                            ' Decoded text keeps accumulating until the decoder reports status
                            ' True and enough bytes are present; short or unfinished messages keep
                            ' the loop reading.
                            If status = True Then

                                If lenrexdata >= waitforbytes Then

                                    timeouterror = False

                                    Exit While
                                End If
                            End If

                        End If

                    End If

                    ' Restarting xTimer after every chunk makes xwait a silence limit between
                    ' chunks rather than a limit on the whole reply.
                    xTimer(xwait, TIMER_START)

                Else
                    Application.DoEvents()

                End If

                If xTimer(0, TIMER_DONE) Then Exit While

            End While

        Else

            ' The BI_BeforeSendData and BI_ReceivedData events are raised only on the unencrypted
            ' path and only while _ProgReaderActive is set.
            If _ProgReaderActive Then

                RaiseEvent BI_BeforeSendData(sendstring)

            End If

            Comm_Output = sendstring

            Application.DoEvents()
            xTimer(xwait, TIMER_START)

            timeouterror = True

            rexdata = ""

            While (1)

                k = Get_CommData(rexdata)

                If k < 0 Then
                    retinfo = rexdata
                    retcode = k
                    Exit Function

                ElseIf k > 0 Then

                    lenrexdata = Len(rexdata)

                    If lenrexdata >= waitforbytes Then
                        timeouterror = False
                        Exit While
                    End If
                    xTimer(xwait, TIMER_START)

                Else
                    Application.DoEvents()

                End If

                If xTimer(0, TIMER_DONE) Then Exit While

            End While


            If _ProgReaderActive Then

                RaiseEvent BI_ReceivedData(rexdata)

            End If

        End If

        If timeouterror = True Then

            ' A 6-byte reply to a 12-byte read-event request whose first byte is &H85 is reported
            ' as ERR_PC_ERROR instead of a length error.
            If waitforbytes = 12 And lenrexdata = 6 Then
                If Asc(Mid(rexdata, 1, 1)) = &H85 Then
                    retcode = ERR_PC_ERROR
                    Exit Function
                End If
            End If

            retinfo = HexAsciiStr(rexdata)
            retcode = ERR_WRONG_LENGTH

        Else

            ' recvbuf(0) holds the count, so at most 255 reply bytes are copied even if more
            ' arrived.
            If lenrexdata > 255 Then lenrexdata = 255

            recvbuf(0) = lenrexdata

            For k = 1 To lenrexdata
                recvbuf(k) = Asc(Mid(rexdata, k, 1))
            Next k

            ' The reply passes this stage only if it has exactly the expected length and echoes
            ' the sent command byte.
            rexok = lenrexdata = waitforbytes

            If rexok = True Then
                rexok = recvbuf(1) = sendbuf(1)

            End If

            If rexok = False Then

                ' Only &H85, &H86, &H87 and &H88 map to their own codes. &H81, &H84 and any other
                ' first byte leave rexok False and end as ERR_WRONG_CRC below.
                Select Case recvbuf(1)

                    Case &H81                                       'MESSAGE ERRONEOUS (Unknown Error)

                    Case &H84                                       'MESSAGE CONTRADICTIVE (Already activated?)

                    Case &H85

                        retcode = ERR_PC_ERROR
                        Exit Function

                    Case &H86

                        retcode = ERR_WRONG_DATA
                        Exit Function

                    Case &H87                                       'LOST COMMUNICATION

                        retcode = ERR_WRONG_LENGTH
                        Exit Function

                    Case &H88

                        retcode = ERR_WRONG_DATA
                        Exit Function

                End Select

            End If

            If rexok = True Then
                ' For cmd1 "9", the per-command echo checks are skipped and bytes 2 to 5 become
                ' xdata below.
                If cmd1 = "9" Then                                  'BSL_CMD_READ_VERSION
                Else
                    Select Case sendbuf(1)

                        Case BI_CMD_READ_STG_VERSION

                        Case BI_CMD_WRITE_IDG_TYP

                            ' For this command, reply byte 2 must equal the BI_CMD_TESTMODE_RDR_ON
                            ' constant, not the byte that was sent.
                            rexok = recvbuf(2) = BI_CMD_TESTMODE_RDR_ON

                            If rexok = False Then
                                retcode = ERR_WRONG_DATA
                                Exit Function
                            End If

                        Case BI_CMD_READ_IDG_TYP

                        Case BI_CMD_READ_IDG_PRODDATA

                        ' Visual Basic cases do not fall through, so BI_CMD_WRITE_OBJECT_ID is
                        ' accepted with no check. Only BI_CMD_WRITE_IDG_ID requires byte 2 to be
                        ' one less than the byte sent.
                        Case BI_CMD_WRITE_OBJECT_ID

                        Case BI_CMD_WRITE_IDG_ID

                            rexok = recvbuf(2) = sendbuf(2) - 1

                            If rexok = False Then
                                retcode = ERR_WRONG_DATA
                                Exit Function
                            End If

                        Case BI_CMD_WRITE_IDG_PRODDATA

                            ' Reply byte 2 must echo sent byte 2 exactly.
                            rexok = recvbuf(2) = sendbuf(2)

                            If rexok = False Then
                                retcode = ERR_WRONG_DATA
                                Exit Function
                            End If

                        Case BI_CMD_READ_OBJECT_ID

                        Case BI_CMD_READ_IDG_ID

                        Case Else

                            ' By default both bytes 2 and 3 must echo the sent frame. A mismatch
                            ' leaves rexok False, which later gives ERR_WRONG_CRC rather than
                            ' ERR_WRONG_DATA.
                            rexok = recvbuf(2) = sendbuf(2)
                            If rexok = True Then rexok = recvbuf(3) = sendbuf(3)

                    End Select

                End If

            End If

            If rexok = True Then

                ' The reply checksum mirrors the send side: the XOR of bytes 1 to n-1 must equal
                ' byte n. For a 6-byte reply, bytes 1 to 5 are XORed and compared with recvbuf(6).
                crcsum = 0

                For k = 1 To lenrexdata - 1
                    crcsum = crcsum Xor recvbuf(k)
                Next k

                rexok = recvbuf(lenrexdata) = crcsum

            End If

            If rexok = False Then

                ' retinfo is rebuilt from recvbuf, so it shows at most the 255 clamped bytes.
                rexdata = ""

                For k = 1 To lenrexdata
                    rexdata = rexdata & Chr(recvbuf(k))
                Next k

                retinfo = HexAsciiStr(rexdata)

                retcode = ERR_WRONG_CRC

            Else

                ' Which reply bytes become xdata depends on the command byte; each listed command
                ' reads fixed positions.
                If cmd1 = "9" Then
                    xdata = Chr(recvbuf(2)) & Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))
                Else

                    Select Case sendbuf(1)

                        Case 1, 8

                            xdata = Chr(recvbuf(4))

                        Case BI_CMD_READ_EVENT

                            xdata = Chr(recvbuf(4)) & Chr(recvbuf(5)) & Chr(recvbuf(6)) & Chr(recvbuf(7))
                            xdata = xdata & Chr(recvbuf(8)) & Chr(recvbuf(9)) & Chr(recvbuf(10)) & Chr(recvbuf(11))

                        Case 24

                            ' Command 24 returns only after the xwait window from the last
                            ' received chunk has run out, polling xTimer with DoWait(100) and
                            ' DoEvents.
                            While xTimer(0, TIMER_DONE) = False
                                DoWait(100)
                                Application.DoEvents()
                            End While

                        Case BI_CMD_READ_STG_VERSION

                            xdata = Chr(recvbuf(2)) & Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))

                        Case BI_CMD_READ_IDG_TYP

                            ' The type byte is mapped to a small code: &H20→5, &H40→2 (or 242 when
                            ' byte 5 is &HFF), &H60→3, &H80→4, and &HFF followed by three &HFF
                            ' bytes→1. Any other pattern gives 1 only while _ProgReaderActive is
                            ' set, and otherwise ERR_WRONG_DATA.
                            Select Case recvbuf(2)

                                Case &H20

                                    xdata = Chr(5)

                                Case &H40

                                    xdata = Chr(2)

                                    If recvbuf(5) = &HFF Then xdata = Chr(242)

                                Case &H60

                                    xdata = Chr(3)

                                Case &H80

                                    xdata = Chr(4)

                                Case &HFF

                                    If recvbuf(3) = &HFF And recvbuf(4) = &HFF And recvbuf(5) = &HFF Then
                                        xdata = Chr(1)
                                    Else
                                        If _ProgReaderActive Then
                                            xdata = Chr(1)
                                        Else

                                            retcode = ERR_WRONG_DATA
                                            Exit Function
                                        End If
                                    End If

                                Case Else

                                    If _ProgReaderActive Then
                                        xdata = Chr(1)
                                    Else
                                        retcode = ERR_WRONG_DATA
                                        Exit Function
                                    End If

                            End Select

                        Case BI_CMD_READ_IDG_PRODDATA

                            ' The echoed selector in byte 2 decides the width: selector 1 returns
                            ' bytes 3 to 5, selector 2 returns bytes 3 to 4, and anything else is
                            ' refused.
                            rexok = recvbuf(2) = sendbuf(2)
                            If rexok = True Then
                                If recvbuf(2) = 1 Then

                                    xdata = Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))

                                ElseIf recvbuf(2) = 2 Then

                                    xdata = Chr(recvbuf(3)) & Chr(recvbuf(4))

                                Else
                                    retcode = ERR_WRONG_DATA
                                    Exit Function

                                End If

                            Else
                                retcode = ERR_WRONG_DATA
                                Exit Function

                            End If

                        Case BI_CMD_READ_OBJECT_ID

                            rexok = recvbuf(2) = sendbuf(2) - 1

                            If rexok = True Then

                                ' Bytes 3 to 5 that are all &HFF are returned as an empty xdata
                                ' instead of three characters.
                                If recvbuf(3) = &HFF And recvbuf(4) = &HFF And recvbuf(5) = &HFF Then

                                    xdata = ""
                                Else

                                    xdata = Chr(recvbuf(3)) & Chr(recvbuf(4)) & Chr(recvbuf(5))

                                End If

                            Else
                                retcode = ERR_WRONG_DATA
                                Exit Function

                            End If

                        Case BI_CMD_READ_IDG_ID

                            rexok = recvbuf(2) = sendbuf(2) - 1
                            If rexok = True Then
                                xdata = Chr(recvbuf(3)) & Chr(recvbuf(4))
                            Else
                                retcode = ERR_WRONG_DATA
                                Exit Function
                            End If

                        Case Else

                            xdata = Chr(recvbuf(4)) & Chr(recvbuf(5))

                    End Select

                End If

                ' This is the only place the function becomes True; every Exit Function above
                ' leaves it False.
                Send_BI_Command = True

            End If

        End If

    End Function
    ''' <summary>
    ''' Sends the sendbuf bytes unchanged, because Build_KDS_Command prepares them, and accepts only
    ''' an 11-byte reply that starts with "m", echoes bytes 2 to 6, carries a valid additive
    ''' checksum and ends with sent byte 11. On success, xdata holds reply bytes 7 to 9 formatted by
    ''' hex0.
    ''' </summary>
    Private Function Send_KDS_Command(ByVal cmd1 As String, _
                                  ByVal xwait As Integer, _
                                  ByRef retcode As Integer, _
                                  ByRef xdata As String, _
                                  ByRef retinfo As String) As Boolean


        Dim k As Integer

        Dim crcsum As Integer
        Dim rexdata As String
        Dim lenrexdata As Integer
        Dim replyok As Boolean
        Dim timeouterror As Boolean

        Dim sendstring As String

        sendstring = ""
        rexdata = ""
        retcode = 0
        xdata = ""

        Clear_Comm()


        For k = 1 To sendbuf(0)
            sendstring = sendstring & Chr(sendbuf(k))
        Next k

        Comm_Output = sendstring

        Application.DoEvents()

        xTimer(xwait, TIMER_START)

        timeouterror = True

        rexdata = ""

        While (1)

            k = Get_CommData(rexdata)

            If k < 0 Then
                retinfo = rexdata
                retcode = k
                Exit Function

            ElseIf k > 0 Then

                lenrexdata = Len(rexdata)

                ' The wait ends as soon as 11 or more bytes are buffered. More than 11 still fails
                ' the exact-length check below.
                If lenrexdata > 10 Then
                    timeouterror = False
                    Exit While

                End If

                xTimer(xwait, TIMER_START)
            Else
                Application.DoEvents()

            End If


            If xTimer(0, TIMER_DONE) Then Exit While

        End While

        If timeouterror = True Then

            retinfo = HexAsciiStr(rexdata)
            retcode = ERR_WRONG_LENGTH

            Exit Function

        End If

        If lenrexdata > 255 Then lenrexdata = 255

        recvbuf(0) = lenrexdata

        For k = 1 To lenrexdata
            recvbuf(k) = Asc(Mid(rexdata, k, 1))
        Next k

        replyok = lenrexdata = 11

        If replyok = True Then replyok = recvbuf(1) = Asc("m")

        If replyok = True Then replyok = recvbuf(2) = sendbuf(2)

        If replyok = True Then replyok = recvbuf(3) = sendbuf(3)

        If replyok = True Then replyok = recvbuf(4) = sendbuf(4)

        If replyok = True Then replyok = recvbuf(5) = sendbuf(5)

        If replyok = True Then replyok = recvbuf(6) = sendbuf(6)

        If replyok = True Then
            crcsum = 0
            ' The checksum is the sum of bytes 2 to 9, keeping only the low 8 bits. If those bytes
            ' sum to &H1F3, byte 10 must be &HF3.
            For k = 2 To lenrexdata - 2
                crcsum = crcsum + recvbuf(k)
            Next k
            crcsum = crcsum And &HFF

            replyok = recvbuf(lenrexdata - 1) = crcsum
        End If

        ' The last reply byte must equal sendbuf(11), so the sent frame is expected to have at
        ' least 11 bytes.
        If replyok = True Then replyok = recvbuf(lenrexdata) = sendbuf(11)

        If replyok = False Then

            rexdata = ""

            For k = 1 To lenrexdata
                rexdata = rexdata & Chr(recvbuf(k))
            Next k

            retinfo = HexAsciiStr(rexdata)
            retcode = ERR_WRONG_CRC

        Else

            ' Bytes 7 to 9 each go through hex0 with width 2, and the three results are joined.
            xdata = hex0(recvbuf(7), 2) & hex0(recvbuf(8), 2) & hex0(recvbuf(9), 2)

            Send_KDS_Command = True

        End If

    End Function

    ''' <summary>
    ''' Validates cmd1, builds the frame from DeviceSNr and block, and sends it. Only "R" can return
    ''' True, with the hex value in retinfo; any other cmd1 gets ERR_NA without sending.
    ''' </summary>
    Private Function SendToKDS(ByVal cmd1 As String, _
                   ByVal xwait As Integer, _
                   ByVal block As Integer, _
                   ByVal DeviceSNr As Integer, _
                   ByRef retcode As Integer, _
                   ByRef retinfo As String) As Boolean

        Dim xdata As String
        Dim returnval As Boolean

        xdata = ""

        Select Case cmd1

            Case "M", "R"

            Case Else

                retcode = ERR_NA
                Exit Function

        End Select

        Build_KDS_Command(cmd1, DeviceSNr, block)

        returnval = Send_KDS_Command(cmd1, xwait, retcode, xdata, retinfo)

        ' When the send fails, retcode and retinfo stay as Send_KDS_Command set them.
        If returnval = False Then

        Else

            Select Case cmd1

                Case "M"

                    ' Even an accepted "M" reply returns False, with ERR_KDS_DISABLE_PROG telling
                    ' the caller it was done without data.
                    retcode = ERR_KDS_DISABLE_PROG
                    Exit Function

                Case "R"

                    retinfo = xdata

                Case Else

                    retcode = ERR_NA
                    Exit Function

            End Select

            SendToKDS = True

        End If

    End Function

    ''' <summary>
    ''' Sends "A" and expects exactly "a" back within 400 ms. No reply or a reply of the wrong
    ''' length gives ERR_WRONG_LENGTH, and a single wrong character gives ERR_WRONG_CRC.
    ''' </summary>
    Private Function Send_ShortAck1_Request(ByRef retcode As Integer, ByRef retinfo As String) As Boolean

        Dim k, anzb As Integer
        Dim st As String
        Dim wronglength As Boolean

        anzb = 1

        Application.DoEvents()

        Comm_Output = "A"

        Application.DoEvents()

        ' Unlike the senders above, this 400 ms limit is never restarted when data arrives, so it
        ' bounds the whole exchange.
        xTimer(400, TIMER_START)

        ' wronglength True means no one-character reply has been seen yet.
        wronglength = True

        st = ""
        While xTimer(0, TIMER_DONE) = False

            k = Get_CommData(st)

            If k < 0 Then
                retinfo = st
                retcode = k
                Exit Function

            ElseIf k > 0 Then

                wronglength = Len(st) <> anzb

                If wronglength = False Then Exit While
            Else
                Application.DoEvents()
            End If

        End While

        If wronglength = True Then
            retinfo = HexAsciiStr(st)
            retcode = ERR_WRONG_LENGTH
            Send_ShortAck1_Request = False
        Else
            If st = "a" Then
                Send_ShortAck1_Request = True
            Else
                retinfo = HexAsciiStr(st)
                retcode = ERR_WRONG_CRC
                Send_ShortAck1_Request = False
            End If
        End If

    End Function

End Class
