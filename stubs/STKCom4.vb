' Stand-in for STKCom4 (class STKCom4Dll), the driver of the USB radio stick. No stick can be had here: this one finds
' none (FindPortNameAndOpen answers False, PortName stays ""), and the calls to the stick fail with the stick's error
' VCP_NOT_OPENED, which the program's callers turn into error 200.
Namespace STKCom4

    Public Class STKCom4Dll
        Private Const VCP_NOT_OPENED As UInteger = &H20000003UI

        Public ReadOnly Property PortName As String = ""
        Public Property AESKey32 As String

        Public Function FindPortNameAndOpen(ByRef PortName As String) As Boolean
            Return False
        End Function

        Public Function ReadSyncWordX() As UShort
            Return 0
        End Function

        Public Function WriteSyncWord(SyncWord As UShort, ByRef dwErr As UInteger) As Boolean
            dwErr = VCP_NOT_OPENED
            Return False
        End Function

        Public Function SendCmdPacket(Addr As Byte, SendBuf() As Byte, SendLen As Integer, ByRef dwErr As UInteger, RecvBuf() As Byte,
                                      TimeoutMs As UInteger, bWrite As Boolean, RfSeqNr As Byte, AesSeqNr As Integer) As Boolean
            dwErr = VCP_NOT_OPENED
            Return False
        End Function

        ''' <summary>Receiving a broadcast frame needs an open stick: none (Nothing).</summary>
        Public Function ReceiveBroadcast(TimeoutMs As UInteger, CPUid As String, DevTyp As String, ByRef PacketDataError As Boolean, ByRef CrcValid As Boolean,
                                         ByRef IsLong As Boolean, ByRef SyncWord As Integer, ByRef CommandByte As Byte, ByRef dwErr As UInteger) As Byte()
            dwErr = VCP_NOT_OPENED
            Return Nothing
        End Function

        ''' <summary>No receive is pending: nothing to cancel.</summary>
        Public Function CancelReceive(ByRef dwErr As UInteger) As Boolean
            dwErr = 0
            Return True
        End Function
    End Class

End Namespace
