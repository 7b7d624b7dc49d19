Module dalvobexe
''' <summary>
''' Both buffers are shared by every unpack call and use index 0 for a length byte, so calls must
''' not overlap and packet data has at most 255 bytes.
''' </summary>
Private Const bufLen As Integer = 256
Private recvbuf(bufLen - 1) As Byte
Private recvbufX(bufLen - 1) As Byte
'###############################################################################################################################
Public Property DLL_Mode() As Integer
    Get
        Return _DLL_Mode
    End Get
    Set(ByVal value As Integer)
        Select Case value
            Case 0, 1, 2
                _DLL_Mode = value
            Case Else
                ' Any value outside 0-2 raises vbObjectError + 100 and leaves the previous mode
                ' unchanged.
                RaiseError(100, "Valid range for DLL_Mode: 0-2")
        End Select
    End Set
End Property
Public Property RTI_PublicKey32() As String   'public key (Curve 25519)
    Get
        Return _RTI_PublicKey32
    End Get
    Set(ByVal value As String)
        _RTI_PublicKey32 = value
    End Set
End Property
Dim _RTI_PublicKey32 As String
Public Property RTI_SharedKey32() As String   'shared key for basic sign and encryption (to support OLD ELS devices)
    Get
        Return _RTI_SharedKey32
    End Get
    Set(ByVal value As String)
        _RTI_SharedKey32 = value
    End Set
End Property
Dim _RTI_SharedKey32 As String
Public Property RTI_AutoIncrPacketCounter() As Boolean   'true: auto increment packet counter source device
    Get
        Return _RTI_AutoIncrPacketCounter
    End Get
    Set(ByVal value As Boolean)
        _RTI_AutoIncrPacketCounter = value
    End Set
End Property
Dim _RTI_AutoIncrPacketCounter As Boolean
Public Function Get_SourceDevice() As String
    Return hex0(SourceTyp, 2) & "." & hex0(SourceSNr, 8)
End Function
Dim SourceTyp As Byte
Dim SourceSNr As Integer
Public Sub Get_SourceDevice(ByRef sTyp As Byte, ByRef sNum As Integer)
    sTyp = SourceTyp
    sNum = SourceSNr
End Sub
Public Sub Set_SourceDevice(ByVal sTyp As Byte, ByVal sNum As Integer)
    SourceTyp = sTyp
    SourceSNr = sNum
    ' The rights byte comes only from the source type: type 1 gives 1, &H90 gives 0, any other
    ' type gives 2.
    Select Case SourceTyp
        Case 1 : _RTI_Rights = 1
        Case &H90 : _RTI_Rights = 0
        Case Else : _RTI_Rights = 2
    End Select
End Sub
Dim _DLL_Mode As Integer
Dim _RTI_AliveTime As Integer
Dim _RTI_Crypto As Byte
Dim _RTI_Signature As Byte
Dim _RTI_NonceEnabled As Boolean
Dim _RTI_Rights As Byte
Public Property RTI_Crypto() As Byte   'reserved for future use
    Get
        Return _RTI_Crypto
    End Get
    Set(ByVal value As Byte)
        _RTI_Crypto = value
    End Set
End Property
Public Property RTI_Signature() As Byte  'reserved for future use
    Get
        Return _RTI_Signature
    End Get
    Set(ByVal value As Byte)
        _RTI_Signature = value
    End Set
End Property
Public Property RTI_NonceEnabled() As Boolean   'reserved for future use
    Get
        Return _RTI_NonceEnabled
    End Get
    Set(ByVal value As Boolean)
        _RTI_NonceEnabled = value
    End Set
End Property
Public Property RTI_AliveTime() As Integer     'delta secs from package send time until destination device should ignore this packet
    Get
        Return _RTI_AliveTime
    End Get
    Set(ByVal value As Integer)
        _RTI_AliveTime = value
    End Set
End Property
Public Property RTI_Interface() As Byte      'translated from channel tag from destination ELS device
    Get
        Return _RTI_Interface
    End Get
    Set(ByVal value As Byte)
        _RTI_Interface = value
    End Set
End Property
Dim _RTI_Interface As Byte
Public Property RTI_InterfaceData6() As String 'interface specific 6 byte data ("front" part: remote info, "back" part: local info)
    Get
        Return _RTI_InterfaceData6
    End Get
    Set(ByVal value As String)
        _RTI_InterfaceData6 = value
    End Set
End Property
Dim _RTI_InterfaceData6 As String
Private Sub Set_Interface(ByVal DeviceTyp As String, ByVal DeviceSNr As String)
    Const iface As Byte = 0
    'in case of RF this info is used for routing the replied packet via that RF-chain entry to the source device.
    'length of RTI_InterfaceData6 always has to be 6 bytes independent from used ELSinterfaces
    Dim ifacedata As String
    ' This builds 12 hex chars (6 bytes) with chars 7-8 before chars 5-6, e.g. DeviceSNr
    ' "00A1B2C3" gives "0100C3B20000".
    ifacedata = "0100" & Mid(DeviceSNr, 7, 2) & Mid(DeviceSNr, 5, 2) & "0000" 'Last usable ELS radio address (e.g. for checking room acceptance with ELS-WRSA)
    RTI_Interface = iface
    RTI_InterfaceData6 = ifacedata
End Sub
Public Sub Set_DefaultService(ByVal DeviceTyp As String, ByVal DeviceSNr As String)
    Dim anl_nr As String
    Dim d As String = TimeString & " - Set_DefaultService - " & DeviceTyp & "." & DeviceSNr
    Dim srcDev As String = Get_SourceDevice()
    ' The first 8 chars of ANLAGEN_NR are read as a hex serial for source type 1.
    anl_nr = str0(ANLAGEN_NR, 8, False)
    Dim CSsNum As Integer = valHexStrI(anl_nr)
    Set_SourceDevice(&H1, CSsNum)
    ' 64 hex chars fill the 32-byte key field that Build_RoutingInfo reads.
    RTI_PublicKey32 = StringS("0", 64)
    RTI_SharedKey32 = StringS("0", 64)
    RTI_Crypto = 0 'reserved for future use
    RTI_Signature = 0  'reserved for future use
    RTI_NonceEnabled = False  'reserved for future use
    RTI_AliveTime = 0         'delta secs from send time until "dest" device should ignore this packet (even if in queue); set to 0 using "standard" client to indicate NO TIMEOUT (if set to 0 using ELS_Connector Then Default is 120 sec)
    RTI_AutoIncrPacketCounter = False 'New in version 1.7.4: not used by DLL v5 (obsolete lines removed)
    Set_Interface(DeviceTyp, DeviceSNr)
End Sub
Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
    Err.Raise(vbObjectError + eNumber, CStr(eNumber), eDesc)
End Sub
Public Function Get_DateTimeS_1970(ByVal SecondsSince1970 As Double) As String
    Dim year As String
    Dim month As String
    Dim day As String
    Dim wTag As String
    Dim hour As String
    Dim minute As String
    Dim secund As String
    Dim DT_1970 As Date = #1/1/1970#
    Dim dt As Date
    Dim wt As Integer

    ' Negative input is shown as 01.01.1970 00:00.
    If SecondsSince1970 < 0 Then SecondsSince1970 = 0
    ' Larger values are added in two steps of at most Integer.MaxValue each, so the total is
    ' capped at 2 x Integer.MaxValue seconds.
    If SecondsSince1970 >= Integer.MaxValue + 1.0 Then
        Dim sec1 As Double = Integer.MaxValue
        'AddSeconds requires "double", but converts to int before adding
        dt = DateAdd(DateInterval.Second, sec1, DT_1970)
        Dim sec2 As Double = SecondsSince1970 - sec1
        If sec2 >= Integer.MaxValue + 1.0 Then sec2 = Integer.MaxValue
        dt = DateAdd(DateInterval.Second, sec2, dt)
    Else
        dt = DateAdd(DateInterval.Second, SecondsSince1970, DT_1970)
    End If
    ' With Monday first, Weekday returns 1-7, which maps to wTag index 0-6.
    wt = Weekday(dt, FirstDayOfWeek.Monday)
    wTag = ELS_MOBILE.wTag(wt - 1)
    day = str0(dt.Day, 2, False)
    month = str0(dt.Month, 2, False)
    year = str0(dt.Year, 4, False)
    hour = str0(dt.Hour, 2, False)
    minute = str0(dt.Minute, 2, False)
    secund = str0(dt.Second, 2, False)

    Return (wTag & " " & day & "." & month & "." & year & " " & hour & ":" & minute)
End Function
Private Function Set_DateTimeL_1970(ByVal dt As Date) As Long 'DateTime:= Local date/time; returns seconds since 01.01.1970 (UTC);
    Dim DT_1970 As Date = #1/1/1970#
    Dim secs As Long = DateDiff(DateInterval.Second, DT_1970, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
    If (secs < 0) Then Return (0) 'return 0 if date < 1970
    Return (secs)
End Function
Public Function Set_DateTimeI_1970(ByVal dt As Date) As Integer 'DateTime:= Local date/time; returns seconds since 01.01.1970 (UTC);
    Dim DT_1970 As Date = #1/1/1970#
    Dim secs As Long = DateDiff(DateInterval.Second, DT_1970, dt, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
    If (secs < 0) Then Return (0) 'return 0 if date < 1970
    Return CType(secs And &HFFFFFFFF, Integer)
End Function
''' <summary>
''' Reads 2 * dLen hex chars from str and writes dLen bytes starting at tBuf(idx).
''' </summary>
Private Sub Insert_HexAscii(ByVal idx As Integer, ByVal dLen As Integer, ByVal str As String, ByRef tBuf() As Byte)
    Dim idx2 As Integer = 1
    For i As Integer = 1 To dLen
        tBuf(idx) = valHexStrB(Mid(str, idx2, 2))
        idx = idx + 1
        idx2 = idx2 + 2
    Next i
End Sub
''' <summary>
''' Writes the value little-endian, e.g. &amp;H12345678 gives 78 56 34 12.
''' </summary>
Private Sub Insert_Int32LoHi(ByVal value As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
    Dim hexstr As String = hex0(value, 8)
    For i As Integer = 7 To 1 Step -2
        Dim str As String = Mid(hexstr, i, 2)
        Buffer(idx) = CType(Val("&H" & str), Byte)
        idx = idx + 1
    Next i
End Sub
''' <summary>
''' Writes the serial big-endian, e.g. &amp;H12345678 gives 12 34 56 78.
''' </summary>
Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
    Dim hexstr As String = hex0(DeviceSNr, 8)
    For i As Integer = 1 To 8 Step 2
        Dim str As String = Mid(hexstr, i, 2)
        Buffer(idx) = CType(Val("&H" & str), Byte)
        idx = idx + 1
    Next i
End Sub
''' <summary>
''' Builds 84 bytes: 0 type, 1-4 serial, 5-36 public key, 37-40 alive time, 41-43
''' crypto/signature/nonce, 44 rights, 45 interface, 46-51 interface data, 52-83 shared key.
''' </summary>
Private Function Build_RoutingInfo(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, Optional ByVal pkt_type As Byte = 0) As Byte()
    Dim ret(83) As Byte
    ret(0) = DeviceTyp
    Insert_DeviceSNr(DeviceSNr, 1, ret)  'Byte 1-4 -> 32 bit
    Insert_HexAscii(5, 32, RTI_PublicKey32, ret) '32 Byte (x 2 hex-chars) Key
    Insert_Int32LoHi(RTI_AliveTime, 37, ret) ' 4 byte int32
    ' For packet type &H20, bytes 41-43 are always zero.
    If pkt_type = &H20 Then
        ret(41) = 0 'reserved for future use
        ret(42) = 0  'reserved for future use
        ret(43) = 0
    Else
    ret(41) = RTI_Crypto 'reserved for future use
    ret(42) = RTI_Signature  'reserved for future use
    If RTI_NonceEnabled Then ret(43) = 1 Else ret(43) = 0  'reserved for future use
    End If

    ret(44) = _RTI_Rights
    ret(45) = RTI_Interface
    Insert_HexAscii(46, 6, RTI_InterfaceData6, ret)
    Insert_HexAscii(52, 32, RTI_SharedKey32, ret)
    Return (ret)
End Function
Private Function UnpackPacket_RF(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer) As Integer
    Dim nrets As Integer
    Dim pkt_data() As Byte = Build_RoutingInfo(DeviceTyp, DeviceSNr, 0)
    Dim SrcRoute(4) As Byte
    SrcRoute(0) = SourceTyp
    Insert_DeviceSNr(SourceSNr, 1, SrcRoute)
    Dim seconds_since_1970 As Long = Set_DateTimeL_1970(DateTime.UtcNow)
    Dim rLen As Integer = recvbufX(0)  'VB6 -> byt auto add one
    ' The output capacity is 250 bytes, so indices 1-250 are cleared before the native call writes
    ' from recvbuf(1).
    Dim d As Integer = recvbuf.Length - 6
    Array.Clear(recvbuf, 1, d)
    nrets = DIALOGS_unpackPacket3(recvbuf(1), d, recvbufX(1), rLen, pkt_data(0), seconds_since_1970, nrets, SrcRoute(0))
    Return (nrets)
End Function
Public Function Unpack_PacketData(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal pktData As String, ByRef bCmd As Byte, ByRef bStat As Byte, ByRef retinfo As String) As Integer
    If _DLL_Mode <> 1 Then Err.Raise(5)
    Dim sCmd As Byte
    ' An odd trailing hex char is ignored, and d must fit in the length byte recvbufX(0).
    Dim d As Integer = Len(pktData) \ 2
    If d > bufLen - 1 Then Err.Raise(5)
    recvbuf(0) = 0
    recvbufX(0) = CType(d And &HFF, Byte)
    Insert_HexAscii(1, d, pktData, recvbufX)
    Dim nrets As Integer = UnpackPacket_RF(DeviceTyp, DeviceSNr)
    ' nrets is the index of the last output byte, so anything outside 0-255 is reported as error
    ' -3.
    If nrets < 0 Or nrets > recvbuf.Length - 1 Then retinfo = "Unpack error code: " & nrets : Return (-3)
    bCmd = recvbuf(1)
    sCmd = recvbuf(2)
    Dim start As Integer
    ' bStat is also an input: if the caller passes &H80, there is no status byte and the payload
    ' starts at recvbuf(3).
    If bStat = &H80 Then start = 3 Else bStat = recvbuf(3) : start = 4
    retinfo = ""
    For i As Integer = start To nrets
        retinfo = retinfo & hex0(recvbuf(i), 2)
    Next i
    Return 0
End Function
End Module
