' Stand-in for skwsock4 (the TCP socket control xsock), not to be had here: xsock on
' System.Net.Sockets.TcpClient with only the members the dalvobex library calls. Bytes travel one
' Char per byte (VB Chr/Asc). The modules exist only so the library's Imports resolve.
Imports System.Net.Sockets

Namespace skwsock4

    Public Module sock
    End Module

    Public Module socket
    End Module

    Public Class xsock
        Private ReadOnly host As String
        Private ReadOnly port As Integer
        Private client As TcpClient

        Public Sub New(ByVal remoteHost As String, ByVal remotePort As Integer)
            host = remoteHost
            port = remotePort
        End Sub

        ''' <summary>Kept only: a TCP link has no line settings.</summary>
        Public Property Settings() As String

        ''' <summary>True connects to host:port (synchronously), False closes the link.</summary>
        Public Property PortOpen() As Boolean
            Get
                Return client IsNot Nothing AndAlso client.Connected
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    client = New TcpClient()
                    client.Connect(host, port)
                ElseIf client IsNot Nothing Then
                    client.Client.Close()   ' the socket itself, so a linger of 0 resets the link
                    client.Close()
                    client = Nothing
                End If
            End Set
        End Property

        ''' <summary>Applied to the open connection; (True, 0) makes the next close a TCP reset.</summary>
        Public WriteOnly Property LingerState() As LingerOption
            Set(ByVal value As LingerOption)
                client.LingerState = value
            End Set
        End Property

        Public ReadOnly Property InBufferCount() As Integer
            Get
                Return client.Available
            End Get
        End Property

        ''' <summary>Everything received so far ("" when nothing waits); reading empties it.</summary>
        Public ReadOnly Property xInput() As String
            Get
                Dim b(client.Available - 1) As Byte
                Dim n As Integer = client.GetStream().Read(b, 0, b.Length)
                Return New String(Array.ConvertAll(b, Function(x) Chr(x)), 0, n)
            End Get
        End Property

        Public WriteOnly Property Output() As String
            Set(ByVal value As String)
                Dim b() As Byte = Array.ConvertAll(value.ToCharArray(), Function(c) CByte(Asc(c)))
                client.GetStream().Write(b, 0, b.Length)
            End Set
        End Property
    End Class

End Namespace
