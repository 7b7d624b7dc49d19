Imports System.Linq
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Threading.Tasks
Imports dalvobex

''' <summary>
''' The dalvobex jobs through dalbevio as the program drives them: a PRO radio frame, and a PRO
''' command over TCP answered by a device on a loopback port.
''' </summary>
Public Class DalvobexTests

    Private Const TYP As Byte = &H47
    Private Const SNR As Integer = &H1EE38303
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

    ' A PRO device: takes one 25-byte request, answers only when its CRC holds, echoing the
    ' sequence and sending 4 data bytes; crcFlip spoils the reply's CRC, replyLen cuts the reply.
    Private Shared Sub Device(ByVal listener As TcpListener, ByVal crcFlip As Byte, ByVal replyLen As Integer)
        Using c As TcpClient = listener.AcceptTcpClient(), s As NetworkStream = c.GetStream()
            Dim req(24) As Byte, n As Integer
            Do While n < 25
                Dim r As Integer = s.Read(req, n, 25 - n)
                If r = 0 Then Return
                n += r
            Loop
            Dim plain() As Byte = Cipher(req, 8, 16, False)
            If Crc(plain, 0, 16) <> 0 OrElse req(6) <> Asc("C") Then Return
            Dim blk() As Byte = {plain(1), plain(0), &HDE, &HAD, &HBE, &HEF, &H2D, &H2D, &H2D, &H2D, &H2D, &H2D, &H2D, &H2D, 0, 0}
            Dim crc16 As Integer = Crc(blk, 0, 14)
            blk(14) = CByte(crc16 And 255) Xor crcFlip
            blk(15) = CByte(crc16 >> 8)
            Dim reply() As Byte = New Byte() {&H61, TYP, &H1E, &HE3, &H83, &H3, 0, 4}.Concat(Cipher(blk, 0, 16, True)).Concat({CByte(13)}).ToArray()
            s.Write(reply, 0, replyLen)
        End Using
    End Sub

    Private Shared Function Exchange(ByVal crcFlip As Byte, ByVal replyLen As Integer, ByRef retinfo As String) As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim dev As Task = Task.Run(Sub() Device(listener, crcFlip, replyLen))
        Dim sock As New skwsock4.xsock("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
        Dim dal As New dalbevio()
        dal.SockObject = sock
        dal.PRO_SetAESKeyBuf32(Key32, False)
        dal.Set_EpromAddr(4, &H100)
        Exchange = dal.Send_Command(TYP, SNR, "C", 0, 500, 250, 0, False, True, False, True, False, retinfo)
        sock.PortOpen = False
        listener.Stop()
        dev.Wait()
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

End Class
