' Sends single-character THK commands to a device as hex text ended by CR, optionally wrapped in
' THK-AES, and waits for the reply line. The path runs SendToTHK, then Build_THK_Command, then
' Send_THK_Command, whose read loop is paced by xTimer and Application.DoEvents. Send_THK_Command
' leaves the reply in the shared recvbuf, and Get_RecvBufDebug later formats it as a hex/ASCII
' dump and clears it. Other helpers parse hex, measure time, round to 16, load the protector AES
' key and pack validity values into a byte buffer.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports skwsock4

Partial Public Class dalbevio

    ''' <summary>
    ''' Returns False, by falling out with the default value, whenever retcode is set to -1 or -4 or
    ''' the send fails.
    ''' </summary>
    Private Function SendToTHK(cmd1 As String, xwait As Integer, DeviceTyp As Byte, DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean

        Select Case cmd1
            Case "0", "1", "A", "B", "G", "H", "I", "J", "K", "L", "O", "Q", "R", "S", "T", "U"
            ' "V" is refused with -1 on a TCP link but goes through the normal send path
            ' otherwise.
            Case "V" : If IsTCP Then retcode = -1 : Return False
            Case "W"
            Case "X"
                ' "X" never sends anything; it sets a zero-timeout linger before closing, so the
                ' socket is reset rather than closed gracefully.
                Try
                    Me.TcpObject.LingerState = New LingerOption(True, 0)
                    Me.TcpObject.PortOpen = False
                    retinfo = "[RST] OK"
                    retcode = 0
                    Return True
                Catch ex As Exception
                    retinfo = ex.Message
                    ' retcode stays 0 even on failure, so callers must check the Boolean result
                    ' and retinfo rather than retcode.
                    retcode = 0
                    Return False
                End Try

            Case Else
                retcode = -1
                Exit Function
        End Select

        Dim cmd2 As String
        cmd2 = Build_THK_Command(cmd1, DeviceTyp, DeviceSNr)

        ' Send_THK_Command has already set retcode and retinfo when it fails.
        If Send_THK_Command(cmd1, cmd2, xwait, retcode, retinfo) = False Then Exit Function

        Select Case cmd1
            Case "0", "1", "A", "B", "G", "H", "I", "J", "K", "L", "O", "Q", "R", "S", "T", "U", "V", "W"
                ' ok
            Case Else
                retcode = -4
                Exit Function
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Sends the hex text cmd2 closed by CR (THK-AES wrapped when TheklaAESIndex > 0) and reads the
    ''' reply up to its CR, or its last AES block. Returns True with the reply, without the CR, in
    ''' retinfo; otherwise False with ERR_WRONG_LENGTH (timeout), ERR_WRONG_CRC (no CR), -10 (AES)
    ''' or a negative Get_CommData code.
    ''' </summary>
    Private Function Send_THK_Command(ByVal cmd1 As String, ByVal cmd2 As String, ByVal xwait As Integer, _
                                      ByRef retcode As Integer, ByRef retinfo As String) As Boolean
        Dim k As Integer
        Dim sendstr As String = cmd2 & vbCr
        Dim rebuffer As String = ""
        Dim rexdata As String = ""
        Dim complete As Boolean

        retcode = 0
        retinfo = ""
        Clear_Comm()
        If TheklaAESIndex > 0 Then sendstr = THK_Encode_1_15(sendstr)
        Comm_Output = sendstr
        Application.DoEvents()
        ' The timer restarts after each received chunk, so xwait limits the silence between
        ' chunks, not the whole reply.
        xTimer(xwait, TIMER_START)
        Do
            If TheklaAESIndex > 0 Then
                ' In AES mode the raw bytes collect in rebuffer and DecodeAES fills rexdata; in
                ' plain mode the bytes go straight to rexdata.
                k = Get_CommData(rebuffer)
            Else
                k = Get_CommData(rexdata)
            End If
            If k < 0 Then
                retinfo = rexdata & rebuffer
                retcode = k
                Return False
            ElseIf k > 0 Then
                If TheklaAESIndex > 0 Then
                    If Not DecodeAES(rebuffer, complete, retcode, rexdata, retinfo) Then Return False
                Else
                    complete = rexdata.EndsWith(vbCr)
                End If
                If complete Then Exit Do
                xTimer(xwait, TIMER_START)
            Else
                Application.DoEvents()
            End If
            If xTimer(0, TIMER_DONE) Then Exit Do
        Loop
        If Not complete Then
            retinfo = HexAsciiStr(rexdata)
            retcode = ERR_WRONG_LENGTH
            Return False
        End If
        ' recvbuf keeps the reply for Get_RecvBufDebug, capped at 250 like the other senders.
        recvbuf(0) = CByte(Math.Min(Len(rexdata), 250))
        For k = 1 To recvbuf(0)
            recvbuf(k) = CByte(Asc(Mid(rexdata, k, 1)))
        Next k
        ' In plain mode a complete reply always ends with CR, so only a decoded AES reply can end
        ' up here.
        If Not rexdata.EndsWith(vbCr) Then
            retinfo = HexAsciiStr(rexdata)
            retcode = ERR_WRONG_CRC
            Return False
        End If
        ' A reply of 41 42 0D leaves "AB" in retinfo.
        retinfo = Left(rexdata, Len(rexdata) - 1)
        Return True
    End Function


    ''' <summary>
    ''' Any parse error resumes at L0 and returns the default 0, so "1F" gives 31, while "ZZ" and
    ''' "100" both give 0.
    ''' </summary>
    Private Function valHexStrB(ByVal v As String) As Byte
        On Error GoTo L1
        valHexStrB = CByte("&H" & v)
L0:
        Exit Function
L1:
        Resume L0
    End Function


    Private Function Get_TickCount() As Integer
        Get_TickCount = My.Computer.Clock.TickCount
        ' Masking to 30 bits keeps the value non-negative; it wraps back to 0 after about 12.4
        ' days.
        Get_TickCount = Get_TickCount And &H3FFFFFFF
    End Function

    Private m As Stopwatch
    ''' <summary>
    ''' Action 1 resets and starts the shared stopwatch and returns 0. Any other action returns the
    ''' elapsed milliseconds and stops it, or returns -1 if it was never started.
    ''' </summary>
    Private Function StopTimer1(action As Integer) As Integer
        If action = 1 Then
            If m Is Nothing Then
                m = New Stopwatch
            End If
            m.Reset()
            m.Start()
        Else
            If m Is Nothing Then
                StopTimer1 = -1
            Else
                StopTimer1 = m.ElapsedMilliseconds And &HFFFFFFFF
                m.Stop()
            End If
        End If
    End Function


    ''' <summary>
    ''' sendbuf(0) holds the byte count and sendbuf(1..n) holds the bytes.
    ''' </summary>
    Public Function Get_SendBufDebug() As String
        On Error Resume Next
        Dim i, j, n As Integer
        Dim xs As String
        Dim xs1 As String
        n = sendbuf(0)
        If n = 0 Then Return "<no data>"
        ' Each byte takes three characters: two hex digits and a "." separator that stays in
        ' place.
        xs = StringS(".", n * 3)
        xs1 = StringS(".", n)
        j = 1
        n = 1
        For i = 1 To sendbuf(0)
            ' Bytes below 32 stay "." in the ASCII column, and bytes below 16 get a leading zero.
            If sendbuf(i) < 16 Then
                Mid(xs, j, 1) = "0"
                Mid(xs, j + 1, 1) = Hex(sendbuf(i))
            Else
                Mid(xs, j, 2) = Hex(sendbuf(i))
                If sendbuf(i) > 31 Then
                    Mid(xs1, n, 1) = Chr(sendbuf(i))
                End If
            End If
            j = j + 3
            n = n + 1
        Next i
        ' The buffer is cleared after formatting, so a second call returns "<no data>".
        Array.Clear(sendbuf, 0, sendbuf.Length)
        ' Cutting at j-2 drops the trailing separator; bytes 41 0D give "41.0D  <A.>".
        Return Mid(xs, 1, j - 2) + "  <" + xs1 + ">"
    End Function

    Public Function Get_RecvBufDebug() As String
        On Error Resume Next
        Dim i, j, n As Integer
        Dim xs As String
        Dim xs1 As String
        Dim elapsedMs As Integer
        n = recvbuf(0)
        If n = 0 Then Return "<no data>"
        xs = StringS(".", n * 3)
        xs1 = StringS(".", n)
        j = 1
        n = 1
        For i = 1 To recvbuf(0)
            If recvbuf(i) < 16 Then
                Mid(xs, j, 1) = "0"
                Mid(xs, j + 1, 1) = Hex(recvbuf(i))
            Else
                Mid(xs, j, 2) = Hex(recvbuf(i))
                If recvbuf(i) > 31 Then
                    Mid(xs1, n, 1) = Chr(recvbuf(i))
                End If
            End If
            j = j + 3
            n = n + 1
        Next i
        ' The value shown as milliseconds is read from index 251 of the buffer, outside the
        ' 250-byte range the reply copy fills.
        elapsedMs = Extract_DeviceSNr(251, recvbuf)
        Array.Clear(recvbuf, 0, recvbuf.Length)
        Return "[" + CStr(elapsedMs) + "ms] " + Mid(xs, 1, j - 2) + "  <" + xs1 + ">"
    End Function

    Public Function Get_RecvBufXDebug() As String
        On Error Resume Next
        Dim i, j, n As Integer
        Dim xs As String
        Dim xs1 As String
        Dim elapsedMs As Integer
        n = recvbufX(0)
        If n = 0 Then Return "<no data>"
        xs = StringS(".", n * 3)
        xs1 = StringS(".", n)
        j = 1
        n = 1
        For i = 1 To recvbufX(0)
            If recvbufX(i) < 16 Then
                Mid(xs, j, 1) = "0"
                Mid(xs, j + 1, 1) = Hex(recvbufX(i))
            Else
                Mid(xs, j, 2) = Hex(recvbufX(i))
                If recvbufX(i) > 31 Then
                    Mid(xs1, n, 1) = Chr(recvbufX(i))
                End If
            End If
            j = j + 3
            n = n + 1
        Next i
        ' This works like Get_RecvBufDebug but reads the separate recvbufX.
        elapsedMs = Extract_DeviceSNr(251, recvbufX)
        Array.Clear(recvbufX, 0, recvbufX.Length)
        Return "[" + CStr(elapsedMs) + "ms] " + Mid(xs, 1, j - 2) + "  <" + xs1 + ">"
    End Function

    ''' <summary>
    ''' Rounds up to the next multiple of 16 and keeps the low byte: 17 gives 32 and 16 stays 16,
    ''' but 250 rounds to 256 and returns 0.
    ''' </summary>
    Private Function MOD16(ByVal value As Integer) As Byte
        While (value Mod 16) <> 0
            value += 1
        End While
        Return value And &HFF
    End Function

    Public Property PRO_PruefModus() As Boolean
        Get
            Return ProTestModeEnabled
        End Get
        Set(ByVal Value As Boolean)
            ProTestModeEnabled = Value
        End Set
    End Property

    Public WriteOnly Property PRO_DisableSNrCheck() As Boolean
        Set(ByVal Value As Boolean)
            DisableProSNrCheck = Value
        End Set
    End Property

    ''' <summary>
    ''' AESKey32 is 32 hex characters, read as 16 byte pairs; each byte becomes one character of the
    ''' 16-character ProtectorAESKey.
    ''' </summary>
    Public Sub PRO_SetAESKeyBuf32(ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)
        Dim b As Byte
        Dim tempKeyBuf(15) As Byte
        Dim tempKey As New FixedLengthString(16)
        If DecryptWithELS2Key Then
            Dim j As Integer = 0
            For i As Integer = 1 To 32 Step 2
                b = Val("&H" & Mid(AESKey32, i, 2))
                tempKeyBuf(j) = b
                j += 1
            Next
            ' With DecryptWithELS2Key set, the 16 bytes are first decrypted in place with
            ' AES.ELS2Key before being turned into characters.
            AES.Decrypt4(tempKeyBuf, AES.ELS2Key, 10)
            j = 1
            For i As Integer = 0 To 15
                With tempKey
                    Mid(.Value, j, 1) = Chr(tempKeyBuf(i))
                End With
                j += 1
            Next
            ProtectorAESKey = tempKey.Value
        Else
            Dim j As Integer = 1
            For i As Integer = 1 To 32 Step 2
                b = Val("&H" & Mid(AESKey32, i, 2))
                With tempKey
                    Mid(.Value, j, 1) = Chr(b)
                End With
                j += 1
            Next
            ProtectorAESKey = tempKey.Value
        End If

    End Sub

    Private Function xLastDay(monat As Integer, jahr As Integer) As Integer
        Select Case monat
            Case 2
                ' February has 29 days whenever jahr is divisible by 4, with no other leap-year
                ' rule applied.
                If (jahr Mod 4) = 0 Then xLastDay = 29 Else xLastDay = 28
            Case 4, 6, 9, 11
                Return 30
            Case Else
                Return 31
        End Select
    End Function

    Public Sub PRO_Insert_Gueltig(gu As Double, IsGUvon As Boolean, idx As Integer, ByRef Buffer() As Byte)
        Dim x As String
        Dim i, n As Integer
        ' gu is zero-padded to ten digits, and if it is longer only its last ten characters are
        ' kept.
        Dim y As String = Right(StringS("0", 9) & gu, 10)
        n = Val(Right(y, 2))
        Select Case n
            Case 0, 10, 15, 20, 30, 40, 45, 50
            Case Else
                ' Any other last pair is rounded down to 00, 10, 15, 20, 30, 40, 45 or 50, and
                ' anything from 51 up gives 50; for example, 19 checks as 18 and gives "15".
                Select Case n - 1
                    Case 0 To 8 : Mid(y, 9, 2) = "00"
                    Case 10 To 13 : Mid(y, 9, 2) = "10"
                    Case 15 To 18 : Mid(y, 9, 2) = "15"
                    Case 20 To 28 : Mid(y, 9, 2) = "20"
                    Case 30 To 38 : Mid(y, 9, 2) = "30"
                    Case 40 To 43 : Mid(y, 9, 2) = "40"
                    Case 45 To 48 : Mid(y, 9, 2) = "45"
                    Case Else : Mid(y, 9, 2) = "50"
                End Select
        End Select
        ' Writes five bytes from idx on, each made from two decimal digits, so 1234567819 gives
        ' 12, 34, 56, 78, 15. idx is passed ByVal, so the caller's index does not move.
        For i = 1 To 10 Step 2
            x = Mid(y, i, 2)
            Buffer(idx) = x
            idx += 1
        Next i
    End Sub

End Class
