' Stand-in for skwcomm4 (the serial communications control xcomm, MSComm style), not to be had
' here: xcomm on System.IO.Ports.SerialPort with only the members the dalvobex library calls. Bytes
' travel one Char per byte (VB Chr/Asc). The modules exist only so the library's Imports resolve.
Imports System.IO.Ports

Namespace skwcomm4

    Public Module GlobalSection
    End Module

    Public Module comm
    End Module

    Public Module TAPI
    End Module

    Public Class xcomm
        Private ReadOnly port As SerialPort
        Private _settings As String

        Public Sub New(ByVal portName As String)
            port = New SerialPort(portName)
            Settings = "9600,n,8,1"
        End Sub

        ''' <summary>
        ''' "baud,parity,data,stop" as MSComm writes it (parity n/o/e/m/s, stop 1/1.5/2); applied at
        ''' once, also to an open port.
        ''' </summary>
        Public Property Settings() As String
            Get
                Return _settings
            End Get
            Set(ByVal value As String)
                Dim p() As String = value.Split(","c)
                port.BaudRate = CInt(p(0))
                port.Parity = CType(InStr("noems", LCase(p(1))) - 1, Parity)
                port.DataBits = CInt(p(2))
                port.StopBits = If(p(3) = "2", StopBits.Two, If(p(3) = "1.5", StopBits.OnePointFive, StopBits.One))
                _settings = value
            End Set
        End Property

        Public Property PortOpen() As Boolean
            Get
                Return port.IsOpen
            End Get
            Set(ByVal value As Boolean)
                If value Then port.Open() Else port.Close()
            End Set
        End Property

        Public ReadOnly Property InBufferCount() As Integer
            Get
                Return port.BytesToRead
            End Get
        End Property

        ''' <summary>Everything received so far ("" when nothing waits); reading empties it.</summary>
        Public ReadOnly Property Input() As String
            Get
                Dim b(port.BytesToRead - 1) As Byte
                Dim n As Integer = port.Read(b, 0, b.Length)
                Return New String(Array.ConvertAll(b, Function(x) Chr(x)), 0, n)
            End Get
        End Property

        Public WriteOnly Property Output() As String
            Set(ByVal value As String)
                Dim b() As Byte = Array.ConvertAll(value.ToCharArray(), Function(c) CByte(Asc(c)))
                port.Write(b, 0, b.Length)
            End Set
        End Property
    End Class

End Namespace
