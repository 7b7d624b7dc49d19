' Holds the shared state of the partial class: fixed byte buffers for outgoing and incoming
' frames, per-device communication setting strings, and private record structures for time
' intervals, descriptions and keys. The constructor creates the AES helper, and Terminate_Class
' releases the com, tcp and AES objects. Build_PRO_ReturnData turns the frame in recvbuf into a
' result string, as raw characters, as hex pairs, or through the date/time and version builders.
' Option Compare Text makes string comparisons case-insensitive, so the Select Case on command
' letters also matches lower case.
Option Compare Text

Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms
Imports System.Timers
Imports Microsoft.Win32
Imports System.Security.Cryptography

Partial Public Class dalbevio

    Private eventbuf(255) As String
    Private pstatbuf(255) As Byte

    ''' <summary>
    ''' Send buffers hold 512 bytes (0 to 511); receive buffers hold 256 (0 to 255).
    ''' </summary>
    Private sendbuf(511) As Byte
    Private sendbufX(511) As Byte
    Private recvbuf(255) As Byte
    Private recvbufX(255) As Byte

    ''' <summary>
    ''' Upper bound 256 gives 257 elements, index 0 to 256.
    ''' </summary>
    Private Eprom_dBuf(256) As Byte

    Private OEMComSettings As String = ""
    Private BUTComSettings As String = ""
    Private KDSComSettings As String = ""
    Private PTGComSettings As String = ""
    Private ACMComSettings As String = ""
    Private THKComSettings As String = ""
    Private PROComSettings As String = ""
    ''' <summary>
    ''' Always exactly 4 characters: shorter values are padded, longer ones cut.
    ''' </summary>
    Private PTGCustomData4 As New Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString(4)

    Public Sub New()
        MyBase.New()
        Initialize_Class()
    End Sub

    ''' <summary>
    ''' Payload starts at recvbuf(11); the loop reads recvbuf(12) to recvbuf(10 + DataLen), so
    ''' DataLen 3 returns the characters of bytes 11, 12 and 13. DataLen 0 or 1 still returns one
    ''' character, and DataLen above 245 runs past the buffer.
    ''' </summary>
    Private Function Build_PRO_ReturnString(ByVal DataLen As Integer) As String
        Dim a As Integer
        Dim b As String = Chr(recvbuf(11))
        For a = 2 To DataLen
            b &= Chr(recvbuf(10 + a))
        Next a
        Return b
    End Function

    Private Function Build_PRO_ReturnData(ByVal cmd As String, ByVal dataLen As Integer) As String
        Dim a As Integer
        Dim b As String = ""
        ' With no payload only "R" yields data, taken from header bytes 2 to 6 as five hex0 pairs.
        If dataLen = 0 Then
            Select Case cmd
                Case "R"
                    b = hex0(recvbuf(2), 2)
                    For a = 3 To 6
                        b &= hex0(recvbuf(a), 2)
                    Next a
                    Return b
                Case Else
                    Return ""
            End Select
        Else
            ' Test mode skips the command-specific decoding and always returns the payload through
            ' hex0.
            If _TestModeRandomCmd Then
                b = hex0(recvbuf(11), 2)
                For a = 2 To dataLen
                    b &= hex0(recvbuf(10 + a), 2)
                Next a
                Return b
            Else
                Select Case cmd
                    Case "E"
                        b = Build_DateTime(recvbuf)
                    Case "I"
                        b = Build_PRO_ReturnString(dataLen)
                    Case "Q"
                        b = Build_Version(recvbuf)
                    Case "T"
                        b = Build_PRO_ReturnString(dataLen)
                    ' Handled as text, like "I" and "T".
                    Case Chr(203)
                        b = Build_PRO_ReturnString(dataLen)
                    Case Else
                        ' Default path: dataLen 2 passes bytes 11 and 12 through hex0 with width
                        ' 2.
                        b = hex0(recvbuf(11), 2)
                        For a = 2 To dataLen
                            b &= hex0(recvbuf(10 + a), 2)
                        Next a
                End Select
                Return b
            End If
        End If
    End Function

    Private Sub RaiseError(ByVal eNumber As Integer, ByVal eDesc As String)
        ' The description is passed as given; the source field carries the number as text.
        Err.Raise(vbObjectError + eNumber, CStr(eNumber), eDesc)
    End Sub

    Private Sub Initialize_Class()
        ' Only creates the helper when none exists, so a repeated call keeps the current instance.
        If AES Is Nothing Then AES = New AES128()
    End Sub

    Private Sub Terminate_Class()
        ComObject = Nothing
        TcpObject = Nothing
        AES = Nothing
    End Sub

#Region "  Struct "

    Public Delegate Sub BI_ReceivedDataEventHandler(ByVal ReceivedData As String)
    Public Delegate Sub BI_BeforeSendDataEventHandler(ByVal SendData As String)


    Private Structure VonBisType
        Dim vonZeitHH As Byte
        Dim vonZeitMM As Byte
        Dim bisZeitHH As Byte
        Dim bisZeitMM As Byte
    End Structure

    ''' <summary>
    ''' Arrays inside a structure start as Nothing; ReDim intv(3) gives four intervals, 0 to 3.
    ''' </summary>
    Private Structure IntervalType
        Dim intv() As VonBisType

        Friend Sub Initialize_intv3()
            ReDim intv(3)
        End Sub
    End Structure

    Private Structure xZzoneType
        Dim zznr As Byte
        Dim xtag() As IntervalType
        Dim ftag() As IntervalType

        ''' <summary>
        ''' Eight entries, 0 to 7; ftag gets five, 0 to 4. Both must be called before the arrays are
        ''' used.
        ''' </summary>
        Friend Sub Initialize_xtag7()
            ReDim xtag(7)
        End Sub

        Friend Sub Initialize_ftag4()
            ReDim ftag(4)
        End Sub
    End Structure

    Private Structure xDescType
        Dim xTyp As Byte
        Dim x1 As Byte
        Dim xSNr As Integer

        Friend Property Text1() As String
            Get
                ' The field starts as Nothing in a new structure, so the getter fills it with 20
                ' spaces on first read.
                If Text1_20 Is Nothing Then Text1_20 = Space(20)
                Return Text1_20
            End Get
            Set(ByVal Value As String)
                ' Pads and cuts to 20 characters: "AB" becomes AB followed by 18 spaces.
                Text1_20 = Left(Value & New String(CChar(" "), 20), 20)
            End Set
        End Property
        Friend Property Text2() As String
            Get
                If Text2_20 Is Nothing Then Text2_20 = Space(20)
                Return Text2_20
            End Get
            Set(ByVal Value As String)
                Text2_20 = Left(Value & New String(CChar(" "), 20), 20)
            End Set
        End Property
        Private Text1_20 As String
        Private Text2_20 As String

        Friend Property xdata1() As String
            Set(ByVal Value As String)
                xdata_20 = Left(Value & New String(CChar(" "), 20), 20)
            End Set
            Get
                If xdata_20 Is Nothing Then xdata_20 = Space(20)
                Return xdata_20
            End Get
        End Property
        Friend Property xdata2() As String
            Set(ByVal Value As String)
                ' Unlike the other text fields, pads with Chr(255) and keeps 10 characters.
                xdata_10 = Left(Value & New String(Chr(255), 10), 10)
            End Set
            Get
                If xdata_10 Is Nothing Then xdata_10 = New String(Chr(255), 10)
                Return xdata_10
            End Get
        End Property
        Private xdata_20 As String
        Private xdata_10 As String
    End Structure

    Private Structure xFTagType
        Dim xtag As Byte
        Dim monat As Byte
        Dim jhdrt As Byte
        Dim jahr As Byte
    End Structure

    Private Structure xKeyType
        Dim tTyp As Byte      'Typ
        Dim x1 As Byte      'x1-Byte (Spare)
        Dim tNum As Integer      'Schlüssel-Nummer / Seriennummer
        Dim x2 As Byte      'x2-Byte (Spare)
        Dim tMode As Byte      'Berechtigungen und Optionen
        Dim guVon As Double     'Gültig-von-Datum
        Dim guBis As Double     'Gültig-bis-Datum
        Dim zzone As Byte      'Zeitzonen-Nummer
        Dim x3 As Byte      'x3-Byte (Spare)
        Dim sByte1 As Byte
        Dim sByte2 As Byte
        Dim sByte3 As Byte
        Dim sByte4 As Byte
    End Structure

#End Region
End Class
