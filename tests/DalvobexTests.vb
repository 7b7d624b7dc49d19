Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports dalvobex

''' <summary>
''' The dalvobex jobs through dalbevio as the program drives them: PRO radio frames, and each
''' device family's command answered by a device on a loopback port that replies as the
''' library's own parser expects.
''' </summary>
Public Class DalvobexTests

    Private Const TYP As Byte = &H47
    Private Const SNR As Integer = &H1EE38303
    Private Shared ReadOnly SnrBytes() As Byte = {&H1E, &HE3, &H83, &H3}
    Private Const Key32 As String = "000102030405060708090A0B0C0D0E0F"
    Private Shared ReadOnly Key() As Byte = {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15}

    ' The device's CRC: CCITT, reflected, from 0; data followed by its CRC (low byte first) gives 0.
    Private Shared Function Crc(ByVal b() As Byte, ByVal first As Integer, ByVal count As Integer) As Integer
        Dim c As Integer = 0
        For i As Integer = first To first + count - 1
            c = c Xor b(i)
            For k As Integer = 1 To 8
                c = If((c And 1) <> 0, (c >> 1) Xor &H8408, c >> 1)
            Next
        Next
        Return c
    End Function

    Private Shared Function Cipher(ByVal b() As Byte, ByVal first As Integer, ByVal count As Integer, ByVal encrypt As Boolean) As Byte()
        Using a As Aes = Aes.Create()
            a.Mode = CipherMode.ECB
            a.Padding = PaddingMode.None
            a.Key = Key
            Return If(encrypt, a.CreateEncryptor(), a.CreateDecryptor()).TransformFinalBlock(b, first, count)
        End Using
    End Function

    Private Shared Function Sum(ByVal b() As Byte, ByVal first As Integer, ByVal count As Integer) As Byte
        Return CByte(b.Skip(first).Take(count).Sum(Function(x) CInt(x)) And 255)
    End Function

    Private Shared Function Bytes(ByVal s As String) As Byte()
        Return s.Select(Function(c) CByte(AscW(c))).ToArray()
    End Function

    ' Set by Serve when the link ended in a reset rather than a normal close.
    Private Shared sawReset As Boolean

    ' A device on a loopback port: after each chunk it gets every byte not yet answered and
    ' returns its reply (Nothing while the request is incomplete, an empty array for none). A
    ' reset link or a stopped listener ends it.
    Private Shared Sub Serve(ByVal listener As TcpListener, ByVal device As Func(Of Byte(), Byte()))
        Try
            Using c As TcpClient = listener.AcceptTcpClient(), s As NetworkStream = c.GetStream()
                Dim got As New List(Of Byte), b(511) As Byte
                Do
                    Dim r As Integer = s.Read(b, 0, b.Length)
                    If r = 0 Then Return
                    got.AddRange(b.Take(r))
                    Dim ans() As Byte = device(got.ToArray())
                    If ans IsNot Nothing Then got.Clear() : s.Write(ans, 0, ans.Length)
                Loop
            End Using
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException
            sawReset = True
        End Try
    End Sub

    ' Runs job on a dalbevio linked over TCP to device.
    Private Shared Function Run(ByVal device As Func(Of Byte(), Byte()), ByVal job As Func(Of dalbevio, Integer)) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        sawReset = False
        Dim dev As Task = Task.Run(Sub() Serve(listener, device))
        Dim sock As New skwsock4.xsock("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
        Dim dal As New dalbevio()
        dal.SockObject = sock
        Try
            Return job(dal)
        Finally
            sock.PortOpen = False
            listener.Stop()
            dev.Wait()
        End Try
    End Function

    Private Shared Function Send(ByVal dal As dalbevio, ByVal typ As Byte, ByVal cmd As String, ByRef info As String, Optional ByVal shortAck As Boolean = False) As Integer
        Return dal.Send_Command(typ, SNR, cmd, 1, 300, 300, 0, shortAck, True, False, True, False, info)
    End Function

    ' A PRO device: answers a 25-byte "C" request only when its CRC holds, echoing the sequence and
    ' sending 4 data bytes; crcFlip spoils the reply's CRC, replyLen cuts the reply.
    Private Shared Function ProDevice(ByVal crcFlip As Byte, ByVal replyLen As Integer) As Func(Of Byte(), Byte())
        Return Function(req)
                   If req.Length < 25 Then Return Nothing
                   Dim plain() As Byte = Cipher(req, 8, 16, False)
                   If Crc(plain, 0, 16) <> 0 OrElse req(6) <> Asc("C") Then Return {}
                   Dim blk() As Byte = {plain(1), plain(0), &HDE, &HAD, &HBE, &HEF, &H2D, &H2D, &H2D, &H2D, &H2D, &H2D, &H2D, &H2D, 0, 0}
                   Dim crc16 As Integer = Crc(blk, 0, 14)
                   blk(14) = CByte(crc16 And 255) Xor crcFlip
                   blk(15) = CByte(crc16 >> 8)
                   Return New Byte() {&H61, TYP}.Concat(SnrBytes).Concat({CByte(0), CByte(4)}).Concat(Cipher(blk, 0, 16, True)).Concat({CByte(13)}).Take(replyLen).ToArray()
               End Function
    End Function

    Private Shared Function Exchange(ByVal crcFlip As Byte, ByVal replyLen As Integer, ByRef retinfo As String) As Integer
        Dim info As String = ""
        Exchange = Run(ProDevice(crcFlip, replyLen), Function(d)
                                                         d.PRO_SetAESKeyBuf32(Key32, False)
                                                         d.Set_EpromAddr(4, &H100)
                                                         Return Send(d, TYP, "C", info)
                                                     End Function)
        retinfo = info
    End Function

    ' The DOM cipher on a frame as sent (frame byte i at index i-1): bytes 2..6 and 9..L are XORed
    ' with a 40-bit key, type Xor "H" over serial Xor "arry", used from its low byte and rotated
    ' left by 3 bits after every 5 bytes. The same call undoes it.
    Private Shared Function DomCrypt(ByVal f() As Byte, ByVal typ As Byte) As Byte()
        Dim k As Long = (CLng(typ Xor &H48) << 32) Or (CLng(SNR) Xor &H61727279L)
        Dim j As Integer = 2
        For m As Integer = 0 To f.Length - 4
            f(j - 1) = f(j - 1) Xor CByte((k >> (8 * (m Mod 5))) And 255)
            If m Mod 5 = 4 Then k = ((k << 3) Or (k >> 37)) And &HFFFFFFFFFFL
            j = If(j = 6, 9, j + 1)
        Next
        Return f
    End Function

    ' A DOM device of type typ: checks the request's sum and answers "a", type, serial, the command
    ' + &H20, n, the request's sum, status 0, data (from count byte 9 and address byte 10 of the
    ' last real request), sum, CR. With acks a command gets only "z" and "Z" fetches its data.
    Private Shared Function DomDevice(ByVal typ As Byte, ByVal acks As Boolean, Optional ByVal spoil As Byte = 0) As Func(Of Byte(), Byte())
        Dim last() As Byte = Nothing
        Return Function(r)
                   If r.Length < 10 OrElse r.Length < 10 + r(7) Then Return Nothing
                   Dim q() As Byte = DomCrypt(r, typ)
                   If q(r.Length - 2) <> Sum(q, 1, r.Length - 3) Then Return {}
                   If q(6) <> Asc("Z") Then last = q
                   Dim echo As Byte = If(acks AndAlso q(6) <> Asc("Z"), CByte(Asc("z")), CByte(last(6) + 32))
                   Dim f As New List(Of Byte)({CByte(Asc("a")), typ})
                   f.AddRange(SnrBytes)
                   f.AddRange({echo, 2, q(r.Length - 2), 0})
                   If echo <> Asc("z") Then f.AddRange(Enumerable.Range(last(9), last(8)).Select(Function(i) CByte(i)))
                   f(7) = CByte(f.Count - 8)
                   f.Add(Sum(f.ToArray(), 1, f.Count - 1) Xor spoil)
                   f.Add(13)
                   Return DomCrypt(f.ToArray(), typ)
               End Function
    End Function

    ' A BUT (BI) device: 6-byte packets code, 4 bytes, XOR; reads (code 8) return address + &H10,
    ' other codes are echoed. codes logs every packet; reply can replace an answer, spoil its XOR.
    Private Shared Function BiDevice(ByVal codes As List(Of Byte()), Optional ByVal reply As Func(Of Byte(), Byte()) = Nothing, Optional ByVal spoil As Byte = 0) As Func(Of Byte(), Byte())
        Return Function(r)
                   If r.Length < 6 Then Return Nothing
                   codes.Add(r)
                   If r.Take(5).Aggregate(CByte(0), Function(x, y) x Xor y) <> r(5) Then Return {}
                   Dim a() As Byte = If(reply?.Invoke(r), If(r(0) = 8, {r(0), r(1), r(2), CByte(r(1) + &H10), 0}, r.Take(5).ToArray()))
                   Return a.Concat({a.Aggregate(spoil, Function(x, y) x Xor y)}).ToArray()
               End Function
    End Function

    ' A KDS device: answers an 11-byte request whose sum holds with "m", its bytes 2..6, card data
    ' 12 34 56, sum, CR.
    Private Shared Function KdsDevice(Optional ByVal spoil As Byte = 0) As Func(Of Byte(), Byte())
        Return Function(r)
                   If r.Length < 11 OrElse r(9) <> Sum(r, 1, 8) Then Return If(r.Length < 11, Nothing, {})
                   Dim f() As Byte = {CByte(Asc("m")), r(1), r(2), r(3), r(4), r(5), &H12, &H34, &H56, 0, 13}
                   f(9) = Sum(f, 1, 8) Xor spoil
                   Return f
               End Function
    End Function

    ' A PTG reader: a poll in lower case is acknowledged DLE "0", a SOH frame with a good check DLE
    ' "1"; a poll in upper case gets the event as STX, hex length, text, check, ETX, and the
    ' library's DLE "1" an EOT. check = (sum of length and text) And &H3F + &H20.
    Private Shared Function PtgDevice(ByVal ev As String, Optional ByVal spoil As Byte = 0) As Func(Of Byte(), Byte())
        Return Function(r)
                   If r.Length = 6 AndAlso r(0) = 4 AndAlso r(5) = 5 Then
                       If r(1) >= Asc("a") Then Return {16, CByte(Asc("0"))}
                       Dim t() As Byte = Bytes(Hex(ev.Length).PadLeft(2, "0"c) & ev)
                       Return New Byte() {2}.Concat(t).Concat({CByte((Sum(t, 0, t.Length) And &H3F) + &H20) Xor spoil, CByte(3)}).ToArray()
                   End If
                   If r(0) = 1 AndAlso r.Last() = 3 Then
                       Return If(r(r.Length - 2) = (Sum(r, 1, r.Length - 3) And &H3F) + &H20, New Byte() {16, Asc("1")}, {})
                   End If
                   Return If(r.SequenceEqual(New Byte() {16, Asc("1")}), New Byte() {4}, Nothing)
               End Function
    End Function

    ' The THK transport layer: 15-byte pieces behind 15, the last behind &H10 + its length, each
    ' 16-byte block AES-encrypted; unwrapping gives Nothing until the last block is in.
    Private Shared Function ThkWrap(ByVal t() As Byte) As Byte()
        Dim b As New List(Of Byte)
        For i As Integer = 0 To t.Length - 1 Step 15
            Dim n As Integer = Math.Min(15, t.Length - i)
            b.Add(CByte(If(i + 15 >= t.Length, &H10 + n, 15)))
            b.AddRange(t.Skip(i).Take(n).Concat(New Byte(14 - n) {}))
        Next
        Return Cipher(b.ToArray(), 0, b.Count, True)
    End Function

    Private Shared Function ThkUnwrap(ByVal r() As Byte) As Byte()
        If r.Length Mod 16 <> 0 Then Return Nothing
        Dim p() As Byte = Cipher(r, 0, r.Length, False), t As New List(Of Byte)
        For i As Integer = 0 To p.Length - 1 Step 16
            t.AddRange(p.Skip(i + 1).Take(p(i) And 15))
            If p(i) >= &H10 Then Return t.ToArray()
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ProRadioFrame_DecryptsToSequenceDataAndCrc()
        Dim dal As New dalbevio()
        dal.Set_AnlagenDevice(3, 12345)
        dal.PRO_SetAESKeyBuf32(Key32, False)
        dal.Set_EpromAddr(20, -1)
        dal.Set_EpromHexBuf("0102030405060708090A0B0C0D0E0F1011121314")
        Dim buf(255) As Byte, rfSeq As Byte, aesSeq, xwait As Integer
        dal.Build_PRO_RFCommand(TYP, SNR, Asc("4"), 0, &H57F, buf, rfSeq, aesSeq, xwait)

        ' Radio header, then command "4" with 20 data bytes in two AES blocks.
        Assert.Equal(New Byte() {45, 16, 0, rfSeq, 32, 25, 34, 1, 17, 0, 5, &H7F, Asc("4"), 20}, buf.Take(14).ToArray())
        Dim plain() As Byte = Cipher(buf, 14, 32, False)
        Assert.Equal(aesSeq, plain(0) * 256 + plain(1))
        Assert.Equal(New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 20}, plain.Skip(2).Take(20).ToArray())
        Assert.Equal(0, Crc(plain, 0, 32))
    End Sub

    <Fact>
    Public Sub ProRadioFrame_KeysFromTheKeyBuffers()
        Dim dal As New dalbevio()
        dal.PRO_SetAESKeyBuf32(Key32, False)
        dal.DeviceCount = 1
        dal.KeyCount = 1
        dal.KeyDevice = 1
        dal.Set_DevKeyCntBuf(1, 1)
        dal.Set_KeyBuf(1, 1, 3, &H1020304, 5)
        dal.Set_KeyBuf_OEM(1, 1, 7, 2401011230.0, 2512312359.0, &H123456, &HAB000000)
        Dim buf(255) As Byte, rfSeq As Byte, aesSeq, xwait As Integer
        dal.Build_PRO_RFCommand(TYP, SNR, Asc("F"), 1, 0, buf, rfSeq, aesSeq, xwait)

        ' One 19-byte key: type, number, mode, valid from/to (minutes rounded down), sByte1, sByte4, zone.
        Assert.Equal(New Byte() {Asc("F"), 19}, buf.Skip(12).Take(2).ToArray())
        Assert.Equal(New Byte() {3, 1, 2, 3, 4, 7, 24, 1, 1, 12, 30, 25, 12, 31, 23, 50, &HAB, &H56, 5}, Cipher(buf, 14, 32, False).Skip(2).Take(19).ToArray())
    End Sub

    <Fact>
    Public Sub SendCommand_OverTcp_ReturnsTheDeviceData()
        Dim retinfo As String = ""
        Assert.Equal(0, Exchange(0, 25, retinfo))
        Assert.Equal("DEADBEEF", retinfo)
    End Sub

    <Fact>
    Public Sub SendCommand_ReplyWithWrongCrc_IsRejected()
        Dim retinfo As String = ""
        Assert.Equal(-8, Exchange(1, 25, retinfo))
        Assert.StartsWith("[25] 61.47.1E.E3.83.03.00.04", retinfo)
    End Sub

    <Fact>
    Public Sub SendCommand_ReplyCutShort_TimesOut()
        Dim retinfo As String = ""
        Assert.Equal(-5, Exchange(0, 24, retinfo))
        Assert.StartsWith("[24] 61.47", retinfo)
    End Sub

    <Fact>
    Public Sub SendCommand_WithoutLinkOrReachableDevice_Fails()
        Dim dal As New dalbevio(), info As String = ""
        Assert.Equal(-9, Send(dal, TYP, "E", info))
        Dim closed As New TcpListener(IPAddress.Loopback, 0)
        closed.Start()
        dal.SockObject = New skwsock4.xsock("127.0.0.1", CType(closed.LocalEndpoint, IPEndPoint).Port)
        closed.Stop()
        Assert.Equal(-6, Send(dal, TYP, "E", info))
    End Sub

    <Fact>
    Public Sub Dom_OemReadsEeprom()
        Dim info As String = ""
        Assert.Equal(0, Run(DomDevice(21, False), Function(d)
                                                      d.Set_EpromAddr(4, &H1A0)
                                                      Return Send(d, 21, "C", info)
                                                  End Function))
        Assert.Equal("A0A1A2A3", info)
    End Sub

    <Fact>
    Public Sub Dom_OtherTypeAcksTheCommandAndIsAskedWithZ()
        Dim info As String = ""
        Assert.Equal(0, Run(DomDevice(20, True), Function(d)
                                                     d.Set_EpromAddr(2, &H1A0)
                                                     Return Send(d, 20, "C", info, True)
                                                 End Function))
        Assert.Equal("A0A1", info)
    End Sub

    <Fact>
    Public Sub Dom_ReplyWithWrongSum_IsRejected()
        Dim info As String = ""
        Assert.Equal(-8, Run(DomDevice(21, False, 1), Function(d) Send(d, 21, "C", info)))
        Assert.StartsWith("[12] 61.15.1E.E3.83.03.63.02", info)
    End Sub

    <Fact>
    Public Sub Dom_TimeZoneProgramPacksEachIntervalIntoThreeBytes()
        Dim info As String = "", sent() As Byte = Nothing, dev = DomDevice(20, True)
        Assert.Equal(-4, Run(Function(r)
                                Dim a() As Byte = dev(r)
                                If a IsNot Nothing AndAlso sent Is Nothing Then sent = r
                                Return a
                            End Function, Function(d)
                                              Dim z(7, 3, 4) As Byte
                                              z(1, 1, 1) = 8 : z(1, 1, 2) = 30 : z(1, 1, 3) = 17 : z(1, 1, 4) = 30
                                              d.ZZoneCount = 1
                                              d.Set_ZZoneBuf7(0, 0, z)
                                              Return Send(d, 20, "L", info, True)
                                          End Function))
        ' zone 0, then 08:30 to 17:30 as 30 << 2 + 0, 8 << 4 + 17 >> 1, 128 + 30; an empty interval is all 255
        Assert.Equal(New Byte() {0, 120, 136, 158, 255, 255, 255}, sent.Skip(8).Take(7).ToArray())
    End Sub

    <Fact>
    Public Sub But_ReadsSerialNumberPacketByPacket()
        Dim codes As New List(Of Byte()), info As String = ""
        Assert.Equal(0, Run(BiDevice(codes), Function(d) Send(d, 22, "N", info)))
        Assert.Equal("162D2C2B2A", info)
        Assert.Equal(New Byte() {&H1A, &H1B, &H1C, &H1D}, codes.Select(Function(c) c(1)).ToArray())
    End Sub

    <Fact>
    Public Sub But_BadReplyIsSentAgainOnce()
        Dim codes As New List(Of Byte()), info As String = ""
        Assert.Equal(-8, Run(BiDevice(codes, spoil:=1), Function(d) Send(d, 22, "N", info)))
        Assert.Equal(2, codes.Count)
    End Sub

    <Fact>
    Public Sub But_PcErrorReRegistersThePc()
        Dim codes As New List(Of Byte()), info As String = ""
        Assert.Equal(20, Run(BiDevice(codes, Function(r) If(r(0) = 8, New Byte() {&H85, 0, 0, 0, 0}, Nothing)), Function(d) Send(d, 22, "N", info)))
        Assert.Equal(New Byte() {8, 21, 20}, codes.Select(Function(c) c(0)).ToArray())
        Assert.Equal(New Byte() {1, 2, 3, 4}, codes(2).Skip(1).Take(4).ToArray())
    End Sub

    <Fact>
    Public Sub But_ProgReaderEventsCarryEachPacket()
        Dim codes As New List(Of Byte()), info As String = "", sent As String = "", got As String = ""
        Assert.Equal(-4, Run(BiDevice(codes), Function(d)
                                                  d.ProgReaderActive = True
                                                  AddHandler d.BI_BeforeSendData, Sub(s) sent &= s
                                                  AddHandler d.BI_ReceivedData, Sub(s) got &= s
                                                  Return Send(d, 22, "0", info)
                                              End Function))
        Dim packet As String = Chr(21) & New String(Chr(0), 4) & Chr(21)
        Assert.Equal(packet, sent)
        Assert.Equal(packet, got)
    End Sub

    <Fact>
    Public Sub Kds_ReadsAndMovesCard()
        Dim info As String = ""
        Assert.Equal(0, Run(KdsDevice(), Function(d) Send(d, 23, "R", info)))
        Assert.Equal("123456", info)
        Assert.Equal(-4, Run(KdsDevice(), Function(d) Send(d, 23, "M", info)))
        Assert.Equal(-8, Run(KdsDevice(1), Function(d) Send(d, 23, "R", info)))
    End Sub

    <Fact>
    Public Sub Ptg_LowCommandAndEvent()
        Dim info As String = ""
        Assert.Equal(0, Run(PtgDevice("I3C02123000"), Function(d) Send(d, 24, "Q", info)))
        Assert.Equal("..........", info)
        Assert.Equal(0, Run(PtgDevice("I3C02123000"), Function(d) Send(d, 24, "V", info)))
        Assert.Equal(New Byte() {&HE9, 1, 3, 20, 1, 12, 30, 255, 255, 255}, Bytes(info))
        Assert.Equal(-8, Run(PtgDevice("I3C02123000", 1), Function(d) Send(d, 24, "V", info)))
        ' setting the clock is a low command too: sent and acknowledged, it succeeds
        Assert.Equal(0, Run(PtgDevice("I3C02123000"), Function(d) Send(d, 24, "D", info)))
        ' a lower-case "t" is a product-table event (sub-op 1 unknown: F7), not a Thekla one (F0)
        Assert.Equal(0, Run(PtgDevice("t3C0212300100"), Function(d) Send(d, 24, "V", info)))
        Assert.Equal(&HF7, AscW(info(0)))
    End Sub

    <Fact>
    Public Sub Thk_SendsHexCommandAndResetsLink()
        Dim info As String = "", reset As String = ""
        Assert.Equal(0, Run(Function(r) If(r.Last() = 13, r, Nothing), Function(d)
                                                                            d.Set_EpromHexBuf("0102")
                                                                            Dim rc As Integer = Send(d, &HC1, "U", info)
                                                                            Send(d, &HC1, "X", reset)
                                                                            Return rc
                                                                        End Function))
        Assert.Equal("55C11EE383030102", info)
        Assert.Equal("[RST] OK", reset)
        Assert.True(sawReset)
    End Sub

    <Fact>
    Public Sub Thk_AesIndexWrapsEveryExchange()
        Dim info As String = ""
        Assert.Equal(0, Run(Function(r) If(ThkUnwrap(r) Is Nothing, Nothing, ThkWrap(ThkUnwrap(r))),
                            Function(d)
                                d.THK_AESCount = 1
                                d.THK_AESIndex = 1
                                d.THK_SetAESKeyBuf32(Key32)
                                d.Set_EpromHexBuf("0102")
                                Return Send(d, &HC1, "U", info)
                            End Function))
        Assert.Equal("55C11EE383030102", info)
    End Sub

    <Fact>
    Public Sub Modem_DialsAndHangsUp()
        Dim info As String = ""
        Dim modem As Func(Of Byte(), Byte()) =
            Function(r)
                Dim s As String = New String(r.Select(Function(b) ChrW(b)).ToArray())
                If s = "+++" Then Return Bytes("OK" & vbCrLf)
                If Not s.EndsWith(vbCrLf) Then Return Nothing
                Return Bytes(If(s.StartsWith("ATD"), "CONNECT", "OK") & vbCrLf)
            End Function
        Assert.Equal(0, Run(modem, Function(d)
                                       Assert.Equal(-20, Send(d, TYP, "&", info))
                                       d.DialNumber = "ATD0123"
                                       Assert.Equal(0, Send(d, TYP, "&", info))
                                       Assert.Contains("CONNECT", info)
                                       Return Send(d, TYP, "%", info)
                                   End Function))
    End Sub

End Class
