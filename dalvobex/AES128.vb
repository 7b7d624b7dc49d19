Option Strict Off
Option Explicit On

Imports System.Security.Cryptography

''' <summary>
''' AES-128, ECB, no padding, applied in place to each 16-byte block of a buffer. A key is a
''' 16-character string, one character per key byte (built with Chr).
''' </summary>
Public Class AES128

    ' Mode is 10, or 2 for PRO over serial ("low-level-ack" at the caller); it does not change the
    ' cipher.
    Public Sub Encrypt4(ByVal buf() As Byte, ByVal Key As String, ByVal Mode As Integer)
        Transform(buf, Key, True)
    End Sub

    Public Sub Decrypt4(ByVal buf() As Byte, ByVal Key As String, ByVal Mode As Integer)
        Transform(buf, Key, False)
    End Sub

    ''' <summary>
    ''' Decrypts 32 hex characters (one block) and returns the result as 32 hex characters.
    ''' </summary>
    Public Function Decrypt4_32(ByVal Hex32 As String, ByVal Key As String) As String
        Dim buf(15) As Byte
        For i As Integer = 0 To 15
            buf(i) = CByte(Val("&H" & Mid(Hex32, i * 2 + 1, 2)))
        Next i
        Decrypt4(buf, Key, 10)
        Return BitConverter.ToString(buf).Replace("-", "")
    End Function

    ' PLACEHOLDER: the factory keys are not included; ProKey and ELS2Key give 16 zero
    ' bytes until the real keys are supplied.
    Public Function ProKey(ByVal b As Boolean) As String
        Return New String(Chr(0), 16)
    End Function

    Public ReadOnly Property ELS2Key() As String
        Get
            Return New String(Chr(0), 16)
        End Get
    End Property

    Private Sub Transform(ByVal buf() As Byte, ByVal Key As String, ByVal encrypt As Boolean)
        Using a As Aes = Aes.Create()
            a.Mode = CipherMode.ECB
            a.Padding = PaddingMode.None
            a.Key = Array.ConvertAll(Key.ToCharArray(), Function(c) CByte(Asc(c)))
            Using t As ICryptoTransform = If(encrypt, a.CreateEncryptor(), a.CreateDecryptor())
                For i As Integer = 0 To buf.Length - 16 Step 16
                    Array.Copy(t.TransformFinalBlock(buf, i, 16), 0, buf, i, 16)
                Next i
            End Using
        End Using
    End Sub

End Class
