Module STKCOM_4

    Public stkcom4 As STKCom4.STKCom4Dll   ' the USB radio stick, created on first use
    Public DestSyncWord As Integer = &HFFFF ' sync word of the device that answered the last broadcast

    ''' <summary>
    ''' Opens the stick and waits (waitbroadcast4F) for a device to announce itself. On success
    ''' domcom.xBroadcastData holds its ident, and the next send uses its sync word without a new
    ''' broadcast.
    ''' </summary>
    Public Function Handle_DeviceBroadcast4(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal SessionId As String, ByVal flag As Boolean) As Boolean
        If stkcom4 Is Nothing Then stkcom4 = New STKCom4.STKCom4Dll
        If stkcom4.PortName = "" AndAlso Not stkcom4.FindPortNameAndOpen("") Then
            MsgBox1(t(122), MsgBoxStyle.Exclamation)
            Return False
        End If
        Using f As New waitbroadcast4F
            If f.ShowDialog() <> DialogResult.OK Then Return False
        End Using
        DestSyncWord = xBroadcastData._12_SYNCWORD
        Set_LastRFTickCount4()
        Return True
    End Function

    ''' <summary>
    ''' Waits for one broadcast frame from the stick, until TimeoutMs or stkcom4.CancelReceive,
    ''' while the window keeps working. Nothing when no frame came.
    ''' </summary>
    Public Function Wait_BroadcastPacket4(ByVal TimeoutMs As Integer, ByVal CPUid As String, ByVal DevTyp As String, ByRef PacketDataError As Boolean, ByRef CrcValid As Boolean, ByRef IsLong As Boolean, ByRef SyncWord As Integer, ByRef CommandByte As Byte) As Byte()
        Dim pe, cv, il As Boolean, sw As Integer, cb As Byte, dwErr As UInteger
        Dim rx = Threading.Tasks.Task.Run(Function() stkcom4.ReceiveBroadcast(CUInt(TimeoutMs), CPUid, DevTyp, pe, cv, il, sw, cb, dwErr))
        Do Until rx.Wait(20)
            DoEvents()
        Loop
        PacketDataError = pe : CrcValid = cv : IsLong = il : SyncWord = sw : CommandByte = cb
        Return rx.Result
    End Function

End Module
