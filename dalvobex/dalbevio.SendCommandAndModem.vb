' Builds command frames and drives a device link over a serial port, TCP or a Hayes-style modem.
' Send_Command is the entry point. It sorts DeviceTyp into shared family flags, opens the port and
' handles the modem connect and hangup commands. It then scales timeouts and port settings by
' family and link, and sends a short-ack request, a data request, or both. Modem_Connect and
' Modem_Disconnect build on Modem_Send, which writes a line and collects the reply until a
' terminator or a timeout. Option Compare Text makes every string comparison here
' case-insensitive, including reply matching and the command Select Case.
Option Compare Text

Imports System.Windows.Forms

Partial Public Class dalbevio

    ''' <summary>
    ''' Lowest type of the Thekla range; types from here to TYP_THEKLA_F that no earlier case claims
    ''' are flagged IsThekla.
    ''' </summary>
    Const TYP_THEKLA_0 As Integer = &HC0
    ''' <summary>
    ''' Reply wait used while dialling, far longer than the one given to AT commands.
    ''' </summary>
    Const WAIT_CONNECT As Integer = 60000

    Private r As Integer


    ' CF_Funcs
    Private Sub Insert_PTG_LesNr(DeviceSNr As Integer, idx As Integer, ByRef Buffer() As Byte)
        ' Stores only the low byte: serial number 1000 stores 232. A negative number gives a
        ' negative remainder, which CByte rejects.
        Buffer(idx) = CByte(DeviceSNr Mod 256)
    End Sub

    Private Sub Insert_PTG_CustomNr(DeviceSNr As Integer, idx As Integer, ByRef Buffer() As Byte)
        Dim ch As String, h As String
        Dim i As Integer

        ' Only the first four characters of the eight-wide hex0 text are stored, as character
        ' codes. idx is ByVal, so the caller's index does not advance.
        h = hex0(DeviceSNr, 8)
        For i = 1 To 4
            ch = Mid$(h, i, 1)
            Buffer(idx) = CByte(Asc(ch))
            idx = idx + 1
        Next i

    End Sub

    Private Sub Insert_Gueltig(gu As Double, idx As Integer, ByRef Buffer() As Byte)
        Dim pair As String, g As String
        Dim i As Integer

        ' Pads on the left and keeps the last ten characters, then stores five two-digit pairs as
        ' numbers: 2312311200 becomes 23, 12, 31, 12, 0. A pair that is not a number from 0 to 255
        ' makes CByte throw.
        g = Right$(StringS("0", 9) & gu, 10)
        For i = 1 To 10 Step 2
            pair = Mid(g, i, 2)
            Buffer(idx) = CByte(pair)
            idx = idx + 1
        Next i

    End Sub

    Private Sub Insert_DeviceString(sText As String, idx As Integer, ByRef Buffer() As Byte)
        Dim i As Integer

        ' Needs room from idx to idx plus Len minus one; an empty string writes nothing.
        For i = 1 To Len(sText)
            Buffer(idx) = CByte(Asc(Mid(sText, i, 1)))
            idx = idx + 1
        Next i
    End Sub

    Private Sub Insert_BufArray(idx As Integer, dLen As Integer, ByRef sBuf() As Byte, ByRef tBuf() As Byte)
        Dim i As Integer

        ' The source is read from index 1, so element 0 of sBuf is never copied; a dLen of zero
        ' copies nothing.
        For i = 1 To dLen
            tBuf(idx) = sBuf(i)
            idx = idx + 1
        Next i
    End Sub

    Private Function MinI(a As Integer, b As Integer) As Integer
        If (a < b) Then
            MinI = a
        Else
            MinI = b
        End If
    End Function

    Private Function MaxI(a As Integer, b As Integer) As Integer
        If (a > b) Then
            MaxI = a
        Else
            MaxI = b
        End If
    End Function

    Private Sub pause(msec As Integer)
        ' Busy-waits on its own timer while pumping messages so the window stays responsive;
        ' unlike WaitCancel it ignores CancelRequest.
        pTimer(msec, TIMER_START)
        Do Until pTimer(0, TIMER_DONE)
            Application.DoEvents()
        Loop
    End Sub

    Public Sub WaitCancel(msec As Integer)
        wTimer(msec, TIMER_START)
        Do Until wTimer(0, TIMER_DONE)
            ' The flag is checked before each DoEvents pass, so the wait can end early.
            If (CancelRequest) Then Exit Sub
            Application.DoEvents()
        Loop
    End Sub

    Private Function RemoveDblCr(s As String) As String
        Dim pos As Integer
        Dim t As String

        If (s = "") Then
            RemoveDblCr = ""
            Exit Function
        End If

        t = s

        ' Each pass removes one CR of the first CR CR pair, so runs shrink one at a time: A CR CR
        ' CR B becomes A CR B. A pair at the very start is dropped whole.
        Do
            pos = InStr(1, t, vbCr & vbCr)
            If (pos = 0) Then
                Exit Do
            ElseIf (pos = 1) Then
                t = Mid(t, 3)
            Else
                t = Mid(t, 1, pos - 1) & Mid(t, pos + 1)
            End If
        Loop
        RemoveDblCr = t
    End Function

    Private Function RemoveDblCrLf(s As String) As String
        Dim pos As Integer
        Dim t As String

        If (s = "") Then
            RemoveDblCrLf = ""
            Exit Function
        End If

        t = s

        ' Drops the first CRLF of each doubled CRLF: OK CRLF CRLF becomes OK CRLF. A doubled pair
        ' at the start is removed entirely, then runs of CR are collapsed by RemoveDblCr.
        Do
            pos = InStr(1, t, vbCr & vbLf & vbCr & vbLf)
            If (pos = 0) Then
                Exit Do
            ElseIf (pos = 1) Then
                t = Mid(t, 5)
            Else
                t = Mid$(t, 1, pos - 1) & Mid$(t, pos + 2)
            End If
        Loop
        RemoveDblCrLf = RemoveDblCr(t)
    End Function

    ''' <summary>
    ''' Returns True only if recv shows up in the reply. retinfo gets the cleaned reply, the read
    ''' error text, or the runtime error number and description.
    ''' </summary>
    Private Function Modem_Send(send As String, recv As String, xwait As Integer, ByRef retinfo As String) As Boolean
        Dim sLen As Integer, data As String, chkstr As String, chklen As Integer
        Dim ok As Boolean

        retinfo = ""
        If (CancelRequest) Then Exit Function

        Clear_Comm()

        On Error GoTo eh

        ' The Hayes escape needs idle guard time and separate pluses, so they are spaced with
        ' pause and no CRLF follows.
        If (send = "+++") Then
            pause(1400)
            chkstr = send
            Comm_Output = "+"
            pause(300)
            Comm_Output = "+"
            pause(300)
            Comm_Output = "+"
            retinfo = send
        Else
            chkstr = send & vbCrLf
            Comm_Output = chkstr
        End If

        ' For recv OK this is 4: two letters plus CRLF.
        chklen = Len(recv & vbCrLf)

        Do
            ' The first wait lasts xwait; each arrival restarts the timer at 400, so reading ends
            ' after a short silence.
            xTimer(xwait, TIMER_START)
            ok = True

            Application.DoEvents()
            data = ""
            Do
                sLen = Get_CommData(data)
                If (sLen < 0) Then
                    retinfo = data
                    Exit Function
                End If

                If (sLen > 0) Then
                    ' ok False means the terminator was seen, not failure.
                    If (Right$(data, chklen) = recv & vbCrLf) Then
                        ok = False
                        Exit Do
                    End If
                    xTimer(400, TIMER_START)
                Else
                    Application.DoEvents()
                End If

                If xTimer(0, TIMER_DONE) Then Exit Do
                If CancelRequest Then
                    Comm_Output = vbCrLf
                    retinfo = ""
                    Exit Function
                End If
            Loop

            If Not data = "" Then
                ' Appending LF turns an echo of AT CR into AT CRLF, so it can match chkstr below.
                If Right(data, 1) = vbCr Then data = data & vbLf
            End If

            If (ok) Then
                ' If only the modem's echo arrived before the silence ended, the echo is kept and
                ' the loop waits again with a fresh xwait.
                If (data = chkstr) Then
                    retinfo = RemoveDblCrLf(data)
                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If

        Loop
        ' InStr finds an empty recv at position 1, so a call with recv empty returns True once it
        ' gets here.
        If (InStr(1, data, recv) = 0) Then
            retinfo = RemoveDblCrLf(retinfo & data)
            Exit Function
        End If

        retinfo = RemoveDblCrLf(retinfo & data)
        Modem_Send = True

        Exit Function

eh:
        retinfo = Err.Number & ": " & Err.Description
        Modem_Send = False
        Exit Function
    End Function

    Private Function Modem_Connect(DeviceTyp As Byte, ByRef retinfo As String) As Integer
        Dim ats1 As String
        Dim newinfo As String, i As Integer

        newinfo = ""
        ats1 = ""
        retinfo = ""

        ' sendbuf(0) holds the dial string length plus 200: 215 means fifteen characters in
        ' sendbuf(1) to sendbuf(15).
        If (sendbuf(0) <= 200) Then
            Modem_Connect = -20
            Exit Function
        End If

        ' The marker is removed in the shared buffer, so a second call without refilling it fails
        ' with -20.
        sendbuf(0) = CByte(sendbuf(0) - 200)

        For i = 1 To sendbuf(0)
            ats1 = ats1 & Chr(sendbuf(i))
        Next i

        For i = 1 To 3
            If (Modem_Send("AT", "OK", WAIT_OK, retinfo)) Then Exit For
            If (i = 3) Then
                Modem_Connect = -21
                Exit Function
            End If
        Next i

        pause(100)

        If Not Modem_Send(ats1, "CONNECT", WAIT_CONNECT, retinfo) Then
            ' After a failed dial, an empty line collects any further modem output, which is
            ' appended to the reply.
            Call Modem_Send("", "", WAIT_OK, newinfo)
            retinfo = RemoveDblCrLf(retinfo & newinfo)
            Modem_Connect = -22
        Else
            ' IsModem stays set until the next & or % and makes Send_Command scale timeouts for
            ' the modem.
            IsModem = True
            Modem_Connect = 0
        End If

    End Function

    Private Function Modem_Disconnect(DeviceTyp As Byte, ByRef retinfo As String) As Integer
        Dim i As Integer, j As Integer
        Dim msg1 As String, msg2 As String

        msg1 = ""
        msg2 = ""

        ' At most three escapes, each followed by up to three ATH tries. msg1 and msg2 are
        ' overwritten by each attempt, so -23 reports only the last replies.
        For i = 1 To 3
            If (Modem_Send("+++", "OK", 4000, msg1)) Then
                For j = 1 To 3
                    If (Modem_Send("ATH", "OK", WAIT_HANGUP, msg2)) Then
                        retinfo = msg2
                        Modem_Disconnect = 0
                        Exit Function
                    End If
                Next j
            End If
        Next i

        retinfo = RemoveDblCrLf(msg1 & msg2)
        Modem_Disconnect = -23

    End Function

    ''' <summary>
    ''' Returns 0 on success, -9 with no transport object, -6 when the port cannot open, -20 to -23
    ''' for &amp; and %, or the rc from the requests.
    ''' </summary>
    Public Function Send_Command(DeviceTyp As Byte, DeviceSNr As Integer, cmd1 As String, xblock As Integer, timeout1 As Integer, timeout2 As Integer, waitdata As Integer, ShortAck As Boolean, IncludeDataRequest As Boolean, IsHandheld As Boolean, SendViaTCP As Boolean, UseIRDongle As Boolean, ByRef retinfo As String) As Integer
        Dim iwork As Integer, rc As Integer, rcx As Integer, lNr As Integer
        Dim needInit As Boolean, doConnect As Boolean, doDisconnect As Boolean
        Dim newComm As String

        ' These flags are shared state read by the request routines, so each call clears them
        ' first.
        IsOemDevice = False
        IsButReader = False
        IsButDevice = False
        IsKdsDevice = False
        IsPtgDevice = False
        IsThekla = False
        IsProDevice = False
        IsAcmReader = False
        IsAcmDevice = False
        IsAcm3Reader = False
        IsAcm3Device = False

        Select Case (DeviceTyp)
            Case 8, 9
                iwork = 1
            Case Else
                iwork = 0
        End Select

        If (iwork = 0) Then
            If (IsHandheld) Then
                If (HandheldTyp = 8 Or HandheldTyp = 9) Then
                    iwork = 1
                Else
                    iwork = 0
                End If
            End If
        End If

        If (iwork <> 0) Then
            IsOemDevice = True
            GoTo SEND_CONTINUE
        End If

        If (DeviceTyp = TYP_BUTLER_READER) Then
            ' DeviceTyp is a local copy, so later calls see the reader as TYP_STG_BUT.
            DeviceTyp = TYP_STG_BUT
            IsButReader = True
            IsButDevice = True
            GoTo SEND_CONTINUE
        End If

        If (DeviceTyp >= TYP_PRO_0 And DeviceTyp <= TYP_PRO_F) Then
            IsProDevice = True
            GoTo SEND_CONTINUE
        End If

        Select Case (DeviceTyp)
            Case TYP_STG_OEM : IsOemDevice = True
            Case TYP_STG_BUT : IsButDevice = True
            Case TYP_STG_KDS : IsKdsDevice = True
            Case TYP_PTG_RDR : IsPtgDevice = True
            Case 32, TYP_BSL_PRO_21, TYP_BSL_PRO_22
                IsProDevice = True
            Case 49, TYP_ACM2_READER : IsAcmReader = True : IsAcmDevice = True
                IsHandheld = False
            Case 50, TYP_STG_ACM2 : IsAcmDevice = True
            Case TYP_ACM3_READER_35, TYP_ACM3_READER_3B, TYP_ACM3_READER_3D : IsAcmReader = True : IsAcmDevice = True : IsAcm3Reader = True : IsAcm3Device = True
                IsHandheld = False
            Case TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_ACM3_TERMINAL, 63 : IsAcmDevice = True : IsAcm3Device = True
            Case Else
                IsThekla = (DeviceTyp >= TYP_THEKLA_0 And DeviceTyp <= TYP_THEKLA_F)
        End Select
SEND_CONTINUE:

        ' For these families a short ack alone is kept only for > on PRO, ACM and OEM. Otherwise
        ' the call returns 0 before the port is touched, or drops the short ack if a data request
        ' is included.
        If (IsProDevice Or IsAcmDevice Or IsOemDevice Or IsThekla Or IsPtgDevice Or IsButDevice Or IsKdsDevice) Then
            If (ShortAck) Then
                If (IsProDevice Or IsAcmDevice Or IsOemDevice) Then
                    needInit = (cmd1 <> ">")
                Else
                    needInit = True
                End If
                If (needInit) Then
                    If (Not IncludeDataRequest) Then Send_Command = 0 : Exit Function
                    ShortAck = False
                End If
            End If
        End If

        ' IsModem is cleared first, so a failed connect leaves it False.
        If (cmd1 = "&") Then
            doConnect = True
            IsModem = False
        ElseIf (cmd1 = "%") Then
            doDisconnect = True
            IsModem = False
        End If

        retinfo = ""
        Crypto_Handheld = False

        ' Cleared so a cancel from an earlier call does not abort this one.
        CancelRequest = False

        IsTCP = SendViaTCP

        If (IsTCP) Then
            If (TcpObject Is Nothing) Then Send_Command = -9 : Exit Function
        Else
            If (ComObject Is Nothing) Then Send_Command = -9 : Exit Function
        End If

        If Not Comm_PortOpen Then
            If Not Open_Comm(retinfo) Then
                Send_Command = -6
                Exit Function
            End If
            If (IsTCP) Then
                If (cmd1 = ">") Then
                    Call DoWait(2)
                Else
                    Call DoWait(20)
                End If
                Application.DoEvents()
            End If
        End If

        If (doConnect) Then
            Send_Command = Modem_Connect(DeviceTyp, retinfo)
            Exit Function
        End If
        If (doDisconnect) Then
            Send_Command = Modem_Disconnect(DeviceTyp, retinfo)
            Exit Function
        End If

        ' -1 becomes block 0 for the short ack only; the data request gets xblock unchanged.
        If (xblock = -1) Then
            lNr = 0
        Else
            lNr = xblock
        End If

        If (IsModem Or IsTCP) Then
            If (IsModem) Then
                ' Over a modem, timeout1 of 500 becomes 2000. Over TCP the listed families, which
                ' exclude KDS, double only timeout2.
                timeout1 = timeout1 * 4
                timeout2 = timeout2 * 6
            Else
                If (IsTCP) Then
                    If (IsProDevice Or IsAcmDevice Or IsOemDevice Or IsThekla Or IsPtgDevice Or IsButDevice) Then
                        timeout2 = timeout2 * 2
                    Else
                        timeout1 = timeout1 * 2
                        timeout2 = timeout2 * 3
                    End If
                End If
            End If

        Else
            ' Settings follow the family in this ElseIf order and are written only when changed;
            ' unknown types get 9600,e,8,1.
            If (IsOemDevice) Then
                newComm = OEM_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            ElseIf (IsButDevice) Then
                newComm = BUT_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            ElseIf (IsKdsDevice) Then
                newComm = KDS_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            ElseIf (IsPtgDevice) Then
                newComm = PTG_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            ElseIf (IsAcmDevice) Then
                newComm = ACM_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            ElseIf (IsThekla) Then
                newComm = THK_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            ElseIf (IsProDevice) Then
                newComm = PRO_ComSettings
                If (Comm_Settings <> newComm) Then Comm_Settings = newComm
            Else
                If (Comm_Settings <> "9600,e,8,1") Then Comm_Settings = "9600,e,8,1"
            End If

        End If

        If (ShortAck) Then

            If (Not Send_ShortAck_Request(cmd1, lNr, timeout1, DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle, rc, rcx, retinfo)) Then
                ' rc 5 or 8 is tolerated when a data request follows; other failures return rc.
                If (rc = 5 Or rc = 8) Then
                    If (Not IncludeDataRequest) Then
                        Send_Command = rc
                        Exit Function
                    End If
                Else
                    Send_Command = rc
                    Exit Function
                End If
            End If

            If (IncludeDataRequest) Then
                If Not IsHandheld Then
                    Select Case cmd1
                        ' G with waitdata 500 pauses 3500; other commands add rcx, and handhelds
                        ' skip the pause.
                        Case "F" : pause(waitdata + 1000)
                        Case "G" : pause(waitdata + 3000)
                        Case "H" : pause(waitdata + 1200)
                        Case Else
                            pause(waitdata + rcx)
                    End Select
                End If


            Else
                ' With a short ack alone, the code waits rcx if it is positive, otherwise the same
                ' defaults used after opening a TCP link.
                If (rcx > 0) Then
                    DoWait(rcx)
                Else
                    If (cmd1 = ">") Then
                        Call DoWait(2)
                    Else
                        Call DoWait(20)
                    End If
                End If
                Application.DoEvents()
                Send_Command = 0

                Exit Function
            End If

        End If

        If (Send_Data_Request(cmd1, xblock, timeout2, DeviceTyp, DeviceSNr, IsHandheld, UseIRDongle, rc, retinfo)) Then
            Send_Command = 0
        Else
            Send_Command = rc
        End If

    End Function

End Class
