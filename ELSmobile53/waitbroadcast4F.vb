''' <summary>
''' Modal wait dialog whose Shown handler calls Wait_BroadcastPacket4 and processes the frame it
''' returns, while Timer1 counts a progress bar down from 100. Callers set the timeout, CPU id and
''' device type through the properties, and optionally a Tag, before showing it. A received frame is
''' brought to the 71-byte identification layout (72 with an RF channel byte), checked for length
''' and command byte 0x61, and unpacked into domcom.xBroadcastData, AnlagenNr and BroadcastDotData.
''' DialogResult ends as OK only on that path; an empty, one-byte, faulty or throwing receive ends
''' as Cancel.
''' </summary>
Public Class waitbroadcast4F

    ''' <summary>
    ''' Stays "--------" until a frame is parsed; it then holds either "FFFFFFFF" or the four serial
    ''' bytes after the destination type.
    ''' </summary>
    Dim _AnlagenNr$ = "--------"
    Dim _BroadcastData As ELS_CONSTS_FCTS.BroadcastDataType
    Private _BroadcastDotData$ = ""
    Private _BroadcastCPUid$ = ""
    Private _BroadcastDeviceTyp$ = ""
    ''' <summary>
    ''' The initial &amp;HFFFF is replaced by the syncword reported with each parsed frame.
    ''' </summary>
    Private _BroadcastSyncword% = &HFFFF
    ''' <summary>
    ''' Counted in the timer's unit: Timer1 subtracts 100 from the budget on each 100 ms tick.
    ''' </summary>
    Private _BroadcastWaitTimeout% = 12000
    Private _DeviceTyp$ = ""

    ''' <summary>
    ''' FormLoaded stops the one-time setup in Load from repeating until the form is disposed; iWait
    ''' is the total wait budget and iWaitX the part still left, counted down by Timer1.
    ''' </summary>
    Dim FormLoaded As Boolean, iWaitX%, iWait%

    Public Sub Unload()
        Me.pic.Image = Nothing
        Me.Close()
    End Sub

    Public Property Broadcast_WaitTimeout%()
        Get
            Broadcast_WaitTimeout = _BroadcastWaitTimeout
        End Get
        Set(ByVal Value%)
            _BroadcastWaitTimeout = Value
        End Set
    End Property
    Public Property DeviceTyp$()
        Get
            DeviceTyp = _DeviceTyp
        End Get
        Set(ByVal Value$)
            _DeviceTyp = Value
        End Set
    End Property


    Public Property Broadcast_Syncword%()
        Get
            Broadcast_Syncword = _BroadcastSyncword
        End Get
        Set(ByVal Value%)
            _BroadcastSyncword = Value
        End Set
    End Property

    Public Property Broadcast_CPUid$()
        Get
            Broadcast_CPUid = _BroadcastCPUid
        End Get
        Set(ByVal Value$)
            _BroadcastCPUid = Value
        End Set
    End Property

    Public Property Broadcast_DeviceTyp$()
        Get
            Broadcast_DeviceTyp = _BroadcastDeviceTyp
        End Get
        Set(ByVal Value$)
            _BroadcastDeviceTyp = Value
        End Set
    End Property

    Public ReadOnly Property AnlagenNr$()
        Get

            Return _AnlagenNr
        End Get
    End Property

    Public ReadOnly Property BroadcastDotData$()
        Get
            Return _BroadcastDotData
        End Get
    End Property
    Private Sub cmdEsc_Click(sender As System.Object, e As System.EventArgs) Handles cmdEsc.Click
        Dim dwErr As UInteger
        ' Asks the communication layer to abort the pending receive; the result and error code are
        ' not evaluated here.
        Dim bOK As Boolean = STKCOM_4.stkcom4.CancelReceive(dwErr)
        ' None keeps the button from closing the form, so the outcome is still set by the Shown
        ' handler.
        Me.DialogResult = DialogResult.None
    End Sub

    Private Sub waitbroadcast4F_Shown(sender As System.Object, e As System.EventArgs) Handles MyBase.Shown
        ' A missing Tag becomes an empty string, so CStr works and the Select falls through to the
        ' default prompt.
        If Me.Tag Is Nothing Then Me.Tag = ""
        Select Case CStr(Me.Tag)
            Case "WAITRESET"
                lblInfo.Text = t(116) & " ..." '"Wait for reset of new connected computer"
            Case "TIMEOUT"
                lblInfo.Text = "Please power device off/on"
            Case Else
                lblInfo.Text = t(118) & "..." & vbCrLf & t(119)  '"Wait for identification of connected computer"  and "Please start initialisation new device now"
        End Select
        ' Brings the dialog to the front and lets it paint before the receive call.
        SetForegroundWindow(Me.Handle.ToInt32)
        DoEvents()

        ' SERVICE für die Rückmeldung (z.B. COREID ) und die korrekte Quelle
        Set_DefaultService("47", "FFFFFFFF")

        ' Adds 1200 to the configured timeout with a floor of 2000: the default 12000 gives 13200,
        ' while a timeout of 500 gives 1700 and is raised to 2000.
        iWait = _BroadcastWaitTimeout + 1200
        If iWait < 2000 Then iWait = 2000
        iWaitX = iWait
        Timer1.Interval = 100
        Timer1.Start()

        Dim bFrame() As Byte
        Dim ByteArrayLength%, iSync%
        Dim FrameHexStr As String, CommandByte As Byte
        Dim bPacketDataError As Boolean, bIsLong As Boolean, bReceivedCrcValid As Boolean, bReceivedIsLong As Boolean
        Try

            ' The error, CRC and long flags, the syncword and the command byte used below are
            ' taken from this call's arguments.
            bFrame = Wait_BroadcastPacket4(iWait, _BroadcastCPUid, _BroadcastDeviceTyp, bPacketDataError, bReceivedCrcValid, bReceivedIsLong, iSync, CommandByte)

            Timer1.Enabled = False
            pb1.Value = 0
            ' No frame and a one-byte frame both leave through Exit Try and reach the Cancel
            ' result.
            If bFrame Is Nothing Then Exit Try

            ByteArrayLength = bFrame.Length

            If ByteArrayLength = 1 Then Exit Try

            FrameHexStr = ELS_CONSTS_FCTS.ByteArrayToHexAscii(bFrame)
            ' The dotted form is used for debug output, error messages and BC_DOT_DATA;
            ' FrameHexStr is the plain string that the Mid offsets below index, two characters per
            ' byte, starting at 1.
            _BroadcastDotData = ELS_CONSTS_FCTS.ByteArrayToHexAscii(bFrame, True)
            DisplayDebug("Broadcast received: " & _BroadcastDotData, True)

            If bPacketDataError Then
                Dim sMsg As String = "Fehlerhafte Broadcastdaten (PacketDataError) empfangen: " & _BroadcastDotData
                FUNCTIONS1.MsgBox1(sMsg, vbExclamation)
                Exit Try
            End If

            ' A 117-byte frame carries a trailing RF channel byte; it is flagged long and counted
            ' as 116 so the next check applies.
            If ByteArrayLength = 117 Then
                bIsLong = True
                ByteArrayLength = 116
            End If

            ' A long 116-byte frame is repacked: characters 1-20 and 79-200 give 142 hex
            ' characters, which is 71 bytes, plus 2 characters for the RF channel when bIsLong,
            ' giving 72. The command byte is read from byte 37 of the received frame.
            If bReceivedIsLong AndAlso ByteArrayLength = 116 Then
                ' BROADCASTRESET in long umwandeln!
                CommandByte = valHexStrB(Mid(FrameHexStr, 75, 2))  ' Commandbyte
                Dim TempStringX$ = Mid(FrameHexStr, 1, 20) ' 0-9 DEST_TYP_SNR + SOURCE_TYP_SNR
                TempStringX &= Mid(FrameHexStr, 79, 10)    ' DEVICE_TYP_SNR
                TempStringX &= Mid(FrameHexStr, 89, 24)   ' CPU_ID
                TempStringX &= Mid(FrameHexStr, 113, 64)   ' KEY_DEV_PUB  --  RF_CHANNEL
                TempStringX &= Mid(FrameHexStr, 177, 24)   ' "CNT_SM_DL;"CRYPTO; SIGNATURE; NONCE"
                If bIsLong Then
                    TempStringX &= Mid(FrameHexStr, 201, 2)  ' RF_CHANNEL
                End If
                ByteArrayLength = TempStringX.Length \ 2    ' 71 bzw. 72
                FrameHexStr = TempStringX
            End If
            ' 72 bytes means the RF channel byte is present; flagging the frame long lets the
            ' 71-byte check pass and field 11 read that byte.
            If ByteArrayLength = 72 Then
                bIsLong = True
                ByteArrayLength = 71
            End If

            Dim iBROADCASTIDENT_LEN As Integer = 71
            If ByteArrayLength <> iBROADCASTIDENT_LEN Then
                Dim sMsg As String = "Fehlerhafte Broadcastdaten (LengthError) empfangen: " & _BroadcastDotData
                FUNCTIONS1.MsgBox1(sMsg, vbExclamation)
                Exit Try
            End If

            ' In the short layout CommandByte is the value returned by the receive call.
            If CommandByte <> &H61 Then
                Dim sMsg As String = using1S("Fehlerhafte Broadcastdaten (CommandError) empfangen: Exp.: 0x61 - Got: 0x#", hex0(CommandByte, 2))
                FUNCTIONS1.MsgBox1(sMsg, vbExclamation)
                Exit Try
            End If

            _AnlagenNr = "FFFFFFFF"
            ' Destination 01FFFFFFFF keeps FFFFFFFF; any other destination yields its bytes 1-4,
            ' so 0112345678 gives 12345678.
            If Mid(FrameHexStr, 1, 10) <> "01FFFFFFFF" Then
                _AnlagenNr = Mid(FrameHexStr, 3, 8)
            End If


            ' Byte offsets: destination 0-4, source 5-9, device 10-14, CPU id 15-26, public key
            ' 27-58, routing 59, counters 60-63 and 64-67, crypto 68, signature 69, nonce 70, and
            ' the RF channel at 71 only in long frames.
            domcom.xBroadcastData._00_DEST_TYP_SNR = Mid(FrameHexStr, 1, 10)
            domcom.xBroadcastData._01_SOURCE_TYP_SNR = Mid(FrameHexStr, 11, 10)
            domcom.xBroadcastData._02_DEVICE_TYP_SNR = Mid(FrameHexStr, 21, 10)
            domcom.xBroadcastData._03_CPU_ID = Mid(FrameHexStr, 31, 24)
            domcom.xBroadcastData._04_KEY_DEV_PUB = Mid(FrameHexStr, 55, 64) ' KEY_DEV_PUB
            domcom.xBroadcastData._05_ROUTING_NO = valHexStrI(Mid(FrameHexStr, 119, 2))
            domcom.xBroadcastData._06_CNT_SM_DL = valH8ILoHi(Mid(FrameHexStr, 121, 8))
            domcom.xBroadcastData._07_CNT_SM_UL = valH8ILoHi(Mid(FrameHexStr, 129, 8))
            domcom.xBroadcastData._08_CRYPTO = valHexStrI(Mid(FrameHexStr, 137, 2))
            domcom.xBroadcastData._09_SIGNATURE = valHexStrI(Mid(FrameHexStr, 139, 2))
            domcom.xBroadcastData._10_NONCE = valHexStrI(Mid(FrameHexStr, 141, 2))
            _BroadcastSyncword = iSync ' broadcast syncword 16 bit 057F // 57FF
            If bIsLong Then
                domcom.xBroadcastData._11_RF_CHANNEL = valHexStrI(Mid(FrameHexStr, 143, 2))
            Else
                domcom.xBroadcastData._11_RF_CHANNEL = 0
            End If
            domcom.xBroadcastData._12_SYNCWORD = _BroadcastSyncword
            domcom.xBroadcastData._13_BC_DOT_DATA = _BroadcastDotData
            ' Exit Sub skips the Cancel assignment below, which every other path reaches.
            Me.DialogResult = vbOK
            Exit Sub

        Catch ex As Exception
            FUNCTIONS1.MsgBox1(ex.Message, vbExclamation)
        End Try
        Me.DialogResult = vbCancel

    End Sub


    Private Sub waitbroadcast4F_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Settings are restored on every load, but the texts and the bar are reset only once until
        ' Disposed clears FormLoaded.
        LoadFormSettings(Me)
        If FormLoaded Then Exit Sub
        FormLoaded = True
        Me.Text = t(117) & " ..." '"Wait for power on ..."
        frm1.Text = ""
        lblInfo.Text = ""
        ' The bar starts full and Timer1 counts it down.
        pb1.Value = 100
        cmdEsc.Top = 30

    End Sub

    Private Sub waitbroadcast4F_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveFormSettings(Me)
    End Sub

    Private Sub waitbroadcast4F_Disposed(sender As Object, e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub

    Private Sub Timer1_Tick(sender As System.Object, e As System.EventArgs) Handles Timer1.Tick
        ' A Static local lives with the form instance, so the last shown percentage survives
        ' between ticks.
        Static iLastPercentage% = 0
        iWaitX -= 100
        ' Remaining share of the wait in whole percent; with iWait 13200, six ticks leave 12600,
        ' and 1260000 \ 13200 = 95.
        Dim iNewPercentage% = (iWaitX * 100) \ iWait
        If iNewPercentage <> iLastPercentage Then
            iLastPercentage = iNewPercentage
            ' The bar moves only in 5-percent steps and never leaves the 0 to 100 range.
            If (iLastPercentage >= 0 And iLastPercentage <= 100) AndAlso iLastPercentage Mod 5 = 0 Then
                pb1.Value = iLastPercentage
            End If
        End If

        ' The timer stops itself once the budget is used up, whether or not the receive call has
        ' returned.
        If iLastPercentage <= 0 Then Timer1.Enabled = False
    End Sub

End Class
