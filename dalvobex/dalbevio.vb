' Acts as a COM-visible device link that sends traffic over either a serial control or a socket
' control, chosen by IsTCP. It also holds the configuration that callers load before talking to a
' device: port settings per device family, device identities, key tables, time zones, holiday
' tags, descriptions, EEPROM address and data, and Thekla AES keys. The count properties
' (DeviceCount, KeyCount, FTagCount, ZZoneCount, DescCount, THK_AESCount) reallocate their arrays
' and wipe them. Set them before the matching Set_ methods. DeviceCount must come before KeyCount.
' A reflected CCITT CRC-16 helper works one byte at a time.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Runtime.InteropServices
<ProgId("dalbevio_NET.dalbevio")> _
Partial Public Class dalbevio
    Public Event BI_BeforeSendData As BI_BeforeSendDataEventHandler
    Public Event BI_ReceivedData As BI_ReceivedDataEventHandler

    ''' <summary>
    ''' Blocks the calling thread for the whole interval, so nothing else on that thread runs
    ''' meanwhile.
    ''' </summary>
    Private Sub DoWait(ByVal dwMilliseconds As Integer)
        Threading.Thread.Sleep(dwMilliseconds)
    End Sub

    ''' <summary>
    ''' M16C CRC-16: CCITT polynomial, reflected (&amp;H8408), one byte per call. Callers start at 0
    ''' and send the low byte first, so the data followed by its CRC gives 0.
    ''' </summary>
    Private Function M16C_crc16(ByVal bInput As Byte, ByVal iCrc_buff As Short) As Short
        ' A negative Short widens to a negative Integer, so masking with &HFFFF keeps only the 16
        ' CRC bits before the input byte is folded in. For example, -1 becomes 65535.
        Dim crc As Integer = (iCrc_buff And &HFFFF) Xor bInput
        ' Eight shift steps per byte. Worked example: byte &H01 from CRC 0 goes &H8408, &H4204,
        ' &H2102, &H1081, &H8C48, &H4624, &H2312 and ends at &H1189.
        For k As Integer = 1 To 8
            crc = If((crc And 1) <> 0, (crc >> 1) Xor &H8408, crc >> 1)
        Next
        ' CShort of an Integer above &H7FFF would overflow. Subtracting &H10000 maps the unsigned
        ' value to the same 16 bits as a signed Short, so &H8408 is returned as -31736.
        Return CShort(crc - If(crc > &H7FFF, &H10000, 0))
    End Function
    ''' <summary>
    ''' Only one of these two transport objects is used at a time, chosen by IsTCP. Both are
    ''' injected through CommObject and SockObject, not created here.
    ''' </summary>
    Private ComObject As skwcomm4.xcomm 'Communications Control
    Private TcpObject As skwsock4.xsock
    Private IsTCP As Boolean
    Private AES As AES128
    Private Const TIMER_START = 1
    Private Const TIMER_DONE = 2
    Private Const WAIT_CANCEL = 4000
    Private Const WAIT_HANGUP = 4000
    Private Const TTYP_BUTLER = 10
    Private CancelRequest As Boolean
    Private IsModem As Boolean

    Private Const TYP_PC_03 = 3
    Private Const TYP_HHELD_04 = 4
    Private Const TYP_HHELD_05 = 5
    Private Const TYP_HHELD_06 = 6
    Private Const TYP_HHELD_07 = 7
    Private Const TYP_HHELD_08 = 8
    Private Const TYP_HHELD_09 = 9
    Private Const TYP_MODEM = 10

    Private Const TYP_STG_V10 = 20
    Private Const TYP_STG_OEM = 21
    Private Const TYP_STG_BUT = 22
    Private Const TYP_STG_KDS = 23
    Private Const TYP_PTG_RDR = 24

    Private Const TYP_ACM3_READER_35 = 53
    Private Const TYP_STG_ACM3 = 54
    Private Const TYP_ACM3_READER_3D = 61   '0x3D
    Private Const TYP_ACM3_TERMINAL = 62    '0x3E

    ''' <summary>
    ''' Every type code from &amp;H40 through &amp;H4F belongs to the PRO family range bounded by
    ''' these two values.
    ''' </summary>
    Private Const TYP_PRO_0 = &H40
    Private Const TYP_PRO_F = &H4F

    Private Const BI_CMD_READ_RAM_16 = &H0
    Private Const BI_CMD_READ_RAM_8 = &H1
    Private Const BI_CMD_WRITE_RAM_16 = &H2
    Private Const BI_CMD_WRITE_RAM_8 = &H3
    Private Const BI_CMD_READ_EEPROM_8 = &H8
    Private Const BI_CMD_WRITE_EEPROM_8 = &H9
    Private Const BI_CMD_READ_EVENT = &HA
    Private Const BI_CMD_LOGIN = &H14
    Private Const BI_CMD_LOGOUT = &H15
    Private Const BI_CMD_SET_HARDWARE = &H16
    Private Const BI_CMD_READ_INPUTS = &H17
    Private Const BI_CMD_DEL_ALLKEYS = &H18

    Private Const BI_CMD_TESTMODE_STG_ON = &H40
    Private Const BI_CMD_TESTMODE_RDR_ON = &H42
    Private Const BI_CMD_TESTMODE_RDR_OFF = &H43
    Private Const BI_CMD_READ_STG_VERSION = &H46
    Private Const BI_CMD_WRITE_IDG_PRODDATA = &H50
    Private Const BI_CMD_READ_IDG_PRODDATA = &H51
    Private Const BI_CMD_WRITE_IDG_TYP = &H55
    Private Const BI_CMD_READ_IDG_TYP = &H56
    Private Const BI_CMD_READ_MID_COUNTER = &H59
    Private Const BI_CMD_WRITE_OBJECT_ID_5B = &H5B
    Private Const BI_CMD_WRITE_OBJECT_ID = &H5C
    Private Const BI_CMD_READ_OBJECT_ID = &H5D
    Private Const BI_CMD_WRITE_IDG_ID = &H5E
    Private Const BI_CMD_READ_IDG_ID = &H5F
    Private Const BI_CMD_WRITE_SECRETKEY = &H60
    Private Const BI_CMD_WRITE_MASTER_ID = &H65
    Private Const BI_CMD_READ_MASTER_ID = &H66
    Private Const BI_CMD_READ_RDR_VERSION = &H71
    Private Const BI_CMD_READ_RDR_SW_VERSION = &H72
    Private Const BI_CMD_INITIALIZE_RDR = &H79

    Dim _ProgReaderActive As Boolean
    Public Property ProgReaderActive() As Boolean
        Get
            ProgReaderActive = _ProgReaderActive
        End Get
        Set(ByVal Value As Boolean)
            _ProgReaderActive = Value
        End Set
    End Property

    Dim _TestModeRandomCmd As Boolean
    Public Property TestModeRandomCmd() As Boolean
        Get
            TestModeRandomCmd = _TestModeRandomCmd
        End Get
        Set(ByVal Value As Boolean)
            _TestModeRandomCmd = Value
        End Set
    End Property

    Private Function StringC(ByVal c As Char, ByVal count As Integer) As String
        Return New String(c, count)
    End Function

    Private Function StringS(ByVal s As String, ByVal count As Integer) As String
        Return New String(CChar(s), count)
    End Function

    ''' <summary>
    ''' Each Comm_ property forwards to the socket object when IsTCP is set and to the serial object
    ''' otherwise. The object not in use is never touched, so only the active one has to be
    ''' assigned.
    ''' </summary>
    Private Property Comm_Settings() As String
        Get
            If IsTCP Then
                Comm_Settings = TcpObject.Settings
            Else
                Comm_Settings = ComObject.Settings
            End If
        End Get
        Set(ByVal Value As String)
            If IsTCP Then
                TcpObject.Settings = Value
            Else
                ComObject.Settings = Value
            End If
        End Set
    End Property

    Private Property Comm_PortOpen() As Boolean
        Get
            If IsTCP Then
                Comm_PortOpen = TcpObject.PortOpen
            Else
                Comm_PortOpen = ComObject.PortOpen
            End If
        End Get
        Set(ByVal Value As Boolean)
            If IsTCP Then
                TcpObject.PortOpen = Value
            Else
                ComObject.PortOpen = Value
            End If
        End Set
    End Property

    Private ReadOnly Property Comm_InBufferCount() As Integer
        Get
            If IsTCP Then
                Comm_InBufferCount = TcpObject.InBufferCount
            Else
                Comm_InBufferCount = ComObject.InBufferCount
            End If
        End Get
    End Property

    Private ReadOnly Property Comm_Input() As String
        Get
            If IsTCP Then
                ' The socket control exposes its received text as xInput, while the serial control
                ' uses Input. This property hides that difference.
                Comm_Input = TcpObject.xInput
            Else
                Comm_Input = ComObject.Input
            End If
        End Get
    End Property

    Private WriteOnly Property Comm_Output() As String
        Set(ByVal Value As String)
            If IsTCP Then
                TcpObject.Output = Value
            Else
                ComObject.Output = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only stores the reference. It does not change IsTCP, so the transport choice is made
    ''' separately.
    ''' </summary>
    Public WriteOnly Property CommObject() As skwcomm4.xcomm
        Set(ByVal Value As skwcomm4.xcomm)
            ComObject = Value
        End Set
    End Property

    Public WriteOnly Property SockObject() As skwsock4.xsock
        Set(ByVal Value As skwsock4.xsock)
            TcpObject = Value
        End Set
    End Property

    ''' <summary>
    ''' If the backing string is empty, the getter returns 38400,n,8,1. Assigning an empty string
    ''' therefore restores the default. The KDS and PTG variants below default to 4800 instead.
    ''' </summary>
    Public Property OEM_ComSettings() As String
        Get
            If OEMComSettings = "" Then
                OEM_ComSettings = "38400,n,8,1"
            Else
                OEM_ComSettings = OEMComSettings
            End If
        End Get
        Set(ByVal Value As String)
            OEMComSettings = Value
        End Set
    End Property

    Public Property BUT_ComSettings() As String
        Get
            If BUTComSettings = "" Then
                BUT_ComSettings = "38400,n,8,1"
            Else
                BUT_ComSettings = BUTComSettings
            End If
        End Get
        Set(ByVal Value As String)
            BUTComSettings = Value
        End Set
    End Property

    Public Property KDS_ComSettings() As String
        Get
            If KDSComSettings = "" Then
                KDS_ComSettings = "4800,n,8,1"
            Else
                KDS_ComSettings = KDSComSettings
            End If
        End Get
        Set(ByVal Value As String)
            KDSComSettings = Value
        End Set
    End Property

    Public Property PTG_ComSettings() As String
        Get
            If PTGComSettings = "" Then
                PTG_ComSettings = "4800,n,8,1"
            Else
                PTG_ComSettings = PTGComSettings
            End If
        End Get
        Set(ByVal Value As String)
            PTGComSettings = Value
        End Set
    End Property

    Public Property ACM_ComSettings() As String
        Get
            If ACMComSettings = "" Then
                ACM_ComSettings = "38400,n,8,1"
            Else
                ACM_ComSettings = ACMComSettings
            End If
        End Get
        Set(ByVal Value As String)
            ACMComSettings = Value
        End Set
    End Property

    Public Property PRO_ComSettings() As String
        Get
            If PROComSettings = "" Then
                PRO_ComSettings = "38400,n,8,1"
            Else
                PRO_ComSettings = PROComSettings
            End If
        End Get
        Set(ByVal Value As String)
            PROComSettings = Value
        End Set
    End Property

    Public Property THK_ComSettings() As String
        Get
            If THKComSettings = "" Then
                THK_ComSettings = "38400,n,8,1"
            Else
                THK_ComSettings = THKComSettings
            End If
        End Get
        Set(ByVal Value As String)
            THKComSettings = Value
        End Set
    End Property

    Public Property PTG_CustomData() As Integer
        Get
            ' The value is kept as the 4-character hex text that hex0 produced, so reading it
            ' parses that text back as a hex number.
            PTG_CustomData = CInt(Val("&H" & PTGCustomData4.Value))
        End Get
        Set(ByVal Value As Integer)
            PTGCustomData4.Value = hex0(Value, 4)
        End Set
    End Property

    Dim PTGUnknownData As String
    Public ReadOnly Property PTG_UnknownData() As String
        Get
            PTG_UnknownData = PTGUnknownData
        End Get
    End Property

    Dim HandheldTyp, AnlagenTyp As Byte
    Dim HandheldSNr, AnlagenSNr As Integer
    Dim HandheldVer2 As Integer 'Int32 fuer Thekla
    Dim Eprom_dLen As Byte
    Dim Eprom_dAdr As Integer
    Dim MaxPtgCardNr As Integer

    ''' <summary>
    ''' Holds one 16-character key per index, from 0 up to TheklaAESCount inclusive. Each key is
    ''' written by THK_SetAESKeyBuf32 at the current TheklaAESIndex.
    ''' </summary>
    Dim TheklaAESKey16Buf() As String
    Public WriteOnly Property THK_AESIndex() As Integer
        Set(ByVal Value As Integer)
            ' An index equal to the count is accepted because the key array's upper bound is the
            ' count itself.
            If Value > TheklaAESCount Then
                RaiseError(100, "DALBEVIO.DeviceAESIndex(" & Value & ") - Overflow.!")
            End If
            TheklaAESIndex = Value
        End Set
    End Property

    Public WriteOnly Property THK_AESCount() As Integer
        Set(ByVal Value As Integer)
            ' Setting the count reallocates the key array, which discards all stored keys, and
            ' resets the index to 0. Set it before loading any keys.
            TheklaAESCount = Value
            TheklaAESIndex = 0
            If TheklaAESCount = 0 Then
                ReDim TheklaAESKey16Buf(0)
            Else
                ReDim TheklaAESKey16Buf(TheklaAESCount)
            End If
        End Set
    End Property

    Public WriteOnly Property KeyDevice() As Integer
        Set(ByVal Value As Integer)
            xdev = Value
        End Set
    End Property

    ''' <summary>
    ''' With zero devices this also forces KeyCount to 1 and allocates a 2-by-2 key buffer. With a
    ''' nonzero count, only the per-device key-count array is resized, so KeyCount must be set
    ''' afterwards to size xKeyBuf for the new device count.
    ''' </summary>
    Public WriteOnly Property DeviceCount() As Integer
        Set(ByVal Value As Integer)
            xDevCnt = Value
            If xDevCnt = 0 Then
                ReDim xDevKeyCntBuf(1)
                xTrsCnt = 1
                ReDim xKeyBuf(1, 1)
            Else
                ReDim xDevKeyCntBuf(xDevCnt)
            End If
        End Set
    End Property

    Public ReadOnly Property DeviceKeyCount() As Integer
        Get
            ' Reads the slot chosen earlier through KeyDevice, so KeyDevice has to be set first.
            DeviceKeyCount = xDevKeyCntBuf(xdev)
        End Get
    End Property

    Private TheklaAESCount As Integer
    Private TheklaAESIndex As Integer

    Private xKeyBuf(,) As xKeyType
    Private xFTagBuf() As xFTagType
    Private xZzoneBuf() As xZzoneType
    Private xDescBuf() As xDescType

    Private xDevKeyCntBuf() As Integer
    Private xFTagCnt As Integer
    Private xZzoneCnt As Integer
    Private xDescCnt As Integer
    Private xDevCnt As Integer
    Private xTrsCnt As Integer
    Private xdev As Integer
    Public Property KeyCount() As Integer
        Get
            KeyCount = xTrsCnt
        End Get
        Set(ByVal Value As Integer)
            xTrsCnt = Value
            ' Reallocates the key table with xDevCnt as its first bound. This discards every entry
            ' set through Set_KeyBuf or Set_KeyBuf_OEM.
            ReDim xKeyBuf(xDevCnt, Value)
        End Set
    End Property

    Public Property FTagCount() As Integer
        Get
            FTagCount = xFTagCnt
        End Get
        Set(ByVal Value As Integer)
            xFTagCnt = Value
            ' A count of zero still allocates two slots, so index 0 and 1 stay addressable.
            If xFTagCnt = 0 Then
                ReDim xFTagBuf(1)
            Else
                ReDim xFTagBuf(xFTagCnt)
            End If
        End Set
    End Property

    Public WriteOnly Property ZZoneCount() As Integer
        Set(ByVal Value As Integer)
            ' The count is clamped to 0..31, and count+1 zones are allocated. Example: 40 becomes
            ' 31, giving zones 0 through 31. Each zone then gets its day-tag and holiday-tag
            ' arrays, plus the interval arrays inside them, initialized so that Set_ZZoneBuf7 and
            ' Set_ZZoneBuf4 can write into them.
            If Value < 0 Then
                Value = 0
            ElseIf Value > 31 Then
                Value = 31
            End If
            xZzoneCnt = Value
            ReDim xZzoneBuf(xZzoneCnt)
            For i As Integer = 0 To Value
                Call xZzoneBuf(i).Initialize_xtag7()
                For j As Integer = 0 To 7
                    Call xZzoneBuf(i).xtag(j).Initialize_intv3()
                Next j
                Call xZzoneBuf(i).Initialize_ftag4()
                For j As Integer = 0 To 4
                    Call xZzoneBuf(i).ftag(j).Initialize_intv3()
                Next j
            Next i
        End Set
    End Property

    Public WriteOnly Property DescCount() As Integer
        Set(ByVal Value As Integer)
            ' Negative counts become 0, which still allocates one description slot.
            If Value < 0 Then Value = 0
            xDescCnt = Value
            ReDim xDescBuf(xDescCnt)
        End Set
    End Property

    Public WriteOnly Property DialNumber() As String
        Set(ByVal Value As String)
            Dim i, k As Integer
            ' Clears any earlier frame content before the number is written. Byte 0 holds 200 plus
            ' the digit count, and the characters follow from byte 1. Example: "123" gives 203,
            ' 49, 50, 51.
            Array.Clear(sendbuf, 0, sendbuf.Length)
            k = Len(Value)
            sendbuf(0) = CByte(200 + k)
            For i = 1 To k
                ' Only the low 8 bits of each character code are kept.
                sendbuf(i) = CByte(Asc(Mid(Value, i, 1)) And &HFFS)
            Next i
        End Set
    End Property

    Public Property Cancel_Request() As Boolean
        Get
            Cancel_Request = CancelRequest
        End Get
        Set(ByVal Value As Boolean)
            CancelRequest = Value
        End Set
    End Property

    Public Sub THK_SetAESKeyBuf32(ByVal AESKey32 As String, Optional ByVal DecryptWithELS2Key As Boolean = False)
        Dim AESKey16 As VB6.FixedLengthString
        Dim keyBuf(15) As Byte
        AESKey16 = New VB6.FixedLengthString(16)
        Dim i, k As Integer
        ' The 32-character hex string is read as 16 byte pairs. With the flag set, the bytes are
        ' first decrypted with AES.ELS2Key and then stored as characters. Without it, they are
        ' stored as-is. Either way the key lands at the current TheklaAESIndex, so set the index
        ' before calling. Example: a pair "0A" becomes Chr(10).
        If DecryptWithELS2Key Then
            k = 0
            For i = 1 To 32 Step 2
                keyBuf(k) = CByte(Val("&H" & Mid(AESKey32, i, 2)))
                k = k + 1
            Next i
            AES.Decrypt4(keyBuf, AES.ELS2Key, 10)
            k = 1
            For i = 0 To 15
                Mid(AESKey16.Value, k, 1) = Chr(keyBuf(i))
                k = k + 1
            Next i
            TheklaAESKey16Buf(TheklaAESIndex) = AESKey16.Value
        Else
            k = 1
            For i = 1 To 32 Step 2
                Mid(AESKey16.Value, k, 1) = Chr(CByte(Val("&H" & Mid(AESKey32, i, 2))))
                k = k + 1
            Next i
            TheklaAESKey16Buf(TheklaAESIndex) = AESKey16.Value
        End If
    End Sub

    Public Sub Set_AnlagenDevice(ByVal hTyp As Byte, ByVal hNum As Integer)
        AnlagenTyp = hTyp
        AnlagenSNr = hNum
    End Sub

    Public Sub Set_HandheldDevice(ByVal hTyp As Byte, ByVal hNum As Integer)
        ' Resetting the version to 0 means Set_HandheldVersion must be called after this method,
        ' not before.
        HandheldTyp = hTyp
        HandheldSNr = hNum
        HandheldVer2 = 0
    End Sub

    Public Sub Set_HandheldVersion(ByVal hVer2 As Integer)
        HandheldVer2 = hVer2
    End Sub

    Public Sub Get_HandheldDevice(ByRef hTyp As Byte, ByRef hNum As Integer, ByRef hVer2 As Integer)
        hTyp = HandheldTyp
        hNum = HandheldSNr
        hVer2 = HandheldVer2
    End Sub

    Public Sub Set_SPS_ConfigNr(ByVal New_SPS_ConfigNr As Byte)
        SPS_ConfigNr = New_SPS_ConfigNr
    End Sub

    Public Sub Set_EpromAddr(ByVal dLen As Byte, ByVal dAdr As Integer)
        Eprom_dLen = dLen
        Eprom_dAdr = dAdr
    End Sub

    Public Sub Set_EpromHexBuf(ByVal hBuf As String)
        Dim i As Integer
        Dim k As Integer = 0
        ' The buffer is cleared and then filled from index 1, leaving index 0 unused. Example:
        ' "0A1B" puts 10 in slot 1 and 27 in slot 2. With an odd length, the last single hex digit
        ' is parsed by itself.
        Array.Clear(Eprom_dBuf, 0, Eprom_dBuf.Length)
        For i = 1 To Len(hBuf) Step 2
            k = k + 1
            Eprom_dBuf(k) = CByte(Val("&H" & Mid(hBuf, i, 2)))
        Next i
    End Sub

    Public Sub Get_EpromAddr(ByRef dataLen As Byte, ByRef dataAdr As Integer)
        dataLen = Eprom_dLen
        dataAdr = Eprom_dAdr
    End Sub

    Public Sub Get_EpromHexBuf(ByVal dataLen As Integer, ByRef xdata() As Byte)
        Dim i As Integer
        ' Copies slots 1..dataLen, so the caller's array needs an upper bound of at least dataLen.
        ' Index 0 is not written.
        For i = 1 To dataLen
            xdata(i) = Eprom_dBuf(i)
        Next i
    End Sub

    Public Sub Get_RecvBuf(ByVal dataLen As Integer, ByRef xdata() As Byte)
        Dim i As Integer
        For i = 1 To dataLen
            ' Uses the same 1-based copy as Get_EpromHexBuf, but reads from the receive buffer.
            xdata(i) = recvbuf(i)
        Next i
    End Sub

    Public Sub Set_DevKeyCntBuf(ByVal i As Integer, ByVal vdata As Integer)
        xDevKeyCntBuf(i) = vdata
    End Sub

    Public Sub Set_KeyBuf(ByVal x As Integer, ByVal i As Integer, ByVal tTyp As Byte, ByVal tNum As Integer, ByVal zzone As Byte)
        xKeyBuf(x, i).tNum = tNum
        xKeyBuf(x, i).tTyp = tTyp
        xKeyBuf(x, i).zzone = zzone
    End Sub

    Public Sub Set_KeyBuf_OEM(ByVal x As Integer, ByVal i As Integer, ByVal tMode As Byte, ByVal guVon As Double, ByVal guBis As Double, ByVal sBytesDevice As Integer, ByVal sBytesStamm As Integer)
        Dim sBytes As String
        xKeyBuf(x, i).tMode = tMode
        xKeyBuf(x, i).guVon = guVon
        xKeyBuf(x, i).guBis = guBis
        ' And binds tighter than Or, so the low 24 bits come from sBytesDevice and the top 8 from
        ' sBytesStamm. The 8-digit text from hex0 is then cut into four bytes, most significant
        ' first. Example: device &H123456 with stamm &H7F000000 gives "7F123456", so sByte1 is
        ' &H7F and sByte4 is &H56.
        sBytes = hex0(sBytesDevice And &HFFFFFF Or sBytesStamm And &HFF000000, 8)
        xKeyBuf(x, i).sByte1 = CByte(Val("&H" & Mid(sBytes, 1, 2)))
        xKeyBuf(x, i).sByte2 = CByte(Val("&H" & Mid(sBytes, 3, 2)))
        xKeyBuf(x, i).sByte3 = CByte(Val("&H" & Mid(sBytes, 5, 2)))
        xKeyBuf(x, i).sByte4 = CByte(Val("&H" & Mid(sBytes, 7, 2)))
    End Sub

    Public Sub Get_FTagBuf(ByVal i As Integer, ByRef xtag As Byte, ByRef monat As Byte, ByRef jhdrt As Byte, ByRef jahr As Byte)
        jahr = xFTagBuf(i).jahr
        jhdrt = xFTagBuf(i).jhdrt
        monat = xFTagBuf(i).monat
        xtag = xFTagBuf(i).xtag
    End Sub

    Public Sub Set_FTagBuf(ByVal i As Integer, ByVal xtag As Byte, ByVal monat As Byte, ByVal jhdrt As Byte, ByVal jahr As Byte)
        xFTagBuf(i).jahr = jahr
        xFTagBuf(i).jhdrt = jhdrt
        xFTagBuf(i).monat = monat
        xFTagBuf(i).xtag = xtag
    End Sub

    Public Sub Set_ZZoneBuf7(ByVal zznr As Byte, ByVal i As Integer, ByRef ZzoneArray7(,,) As Byte)
        Dim t, k As Integer
        xZzoneBuf(i).zznr = zznr
        ' For each weekday 1..7 and interval 1..3, the last array index 1..4 supplies the
        ' from-hour, from-minute, to-hour and to-minute. Day and interval index 0 are left as
        ' initialized.
        For t = 1 To 7
            For k = 1 To 3
                xZzoneBuf(i).xtag(t).intv(k).vonZeitHH = ZzoneArray7(t, k, 1)
                xZzoneBuf(i).xtag(t).intv(k).vonZeitMM = ZzoneArray7(t, k, 2)
                xZzoneBuf(i).xtag(t).intv(k).bisZeitHH = ZzoneArray7(t, k, 3)
                xZzoneBuf(i).xtag(t).intv(k).bisZeitMM = ZzoneArray7(t, k, 4)
            Next k
        Next t
    End Sub

    Public Sub Set_ZZoneBuf4(ByVal i As Integer, ByRef ZzoneArray4(,,) As Byte)
        Dim t, k As Integer
        ' Uses the same layout as Set_ZZoneBuf7 but for the four holiday tags. It leaves zznr
        ' unchanged, so the zone number comes only from Set_ZZoneBuf7.
        For t = 1 To 4
            For k = 1 To 3
                xZzoneBuf(i).ftag(t).intv(k).vonZeitHH = ZzoneArray4(t, k, 1)
                xZzoneBuf(i).ftag(t).intv(k).vonZeitMM = ZzoneArray4(t, k, 2)
                xZzoneBuf(i).ftag(t).intv(k).bisZeitHH = ZzoneArray4(t, k, 3)
                xZzoneBuf(i).ftag(t).intv(k).bisZeitMM = ZzoneArray4(t, k, 4)
            Next k
        Next t
    End Sub

    Public Sub Set_DescBuf(ByVal i As Integer, ByVal xTyp As Byte, ByVal xSNr As Integer, ByVal xDesc1 As String, ByVal xDesc2 As String, ByVal xdata1 As String, ByVal xdata2 As String)
        xDescBuf(i).xTyp = xTyp
        xDescBuf(i).xSNr = xSNr
        xDescBuf(i).Text1 = xDesc1
        xDescBuf(i).Text2 = xDesc2
        xDescBuf(i).xdata1 = xdata1
        xDescBuf(i).xdata2 = xdata2
    End Sub

    Private Function HexAsciiStr(ByVal s As String) As String
        Dim c, i As Integer
        ' Builds a debug string: the length in brackets, then each character code as two hex
        ' digits, with a space before the first and a dot before the rest. Example: "AB" gives
        ' "[2] 41.42". An empty string gives just "[0]".
        Dim t As String = "[" & Len(s) & "]"
        For i = 1 To Len(s)
            c = Asc(Mid(s, i, 1))
            If i = 1 Then
                t = t & " "
            Else
                t = t & "."
            End If
            t = t & hex0(c, 2)
        Next i
        Return t
    End Function

    Dim ProtectorAESKey As String
    Dim IsOemDevice As Boolean
    Dim IsButReader As Boolean
    Dim IsButDevice As Boolean
    Dim IsKdsDevice As Boolean
    Dim IsPtgDevice As Boolean
    Dim IsAcmReader As Boolean
    Dim IsAcmDevice As Boolean
    Dim IsAcm3Reader As Boolean
    Dim IsAcm3Device As Boolean
    Dim IsThekla As Boolean
    Dim IsProDevice As Boolean
    Dim DisableProSNrCheck As Boolean
    Dim ProTestModeEnabled As Boolean
    Dim Crypto_Handheld As Boolean

    Dim sendbufXLen As Integer
    Dim SequenceNr As Integer
    Dim RFSequenceNr As Integer

    Dim SPS_ConfigNr As Byte
End Class
