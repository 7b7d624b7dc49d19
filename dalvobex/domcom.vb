' Adds x to a 16-bit value split into low and high bytes, carrying into the high byte and wrapping
' to zero after 65535.
Option Explicit On

Imports skwcomm4.GlobalSection
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class dalbevio
    'increment a UINT16 where x is the number of increments
    Public Sub IncrLoHi(ByRef lo As Byte, ByRef hi As Byte, ByVal x As Integer)
        Dim ihi As Integer
        Dim ilo As Integer
        ilo = lo
        ihi = hi

        ' Zero or negative x skips the loop, leaving both bytes unchanged.
        For i = 1 To x
            ilo = ilo + 1
            If ilo = 256 Then
                ilo = 0
                ihi = ihi + 1
                If ihi = 256 Then
                    ihi = 0
                End If
            End If
        Next

        lo = CByte(ilo)
        hi = CByte(ihi)
    End Sub

End Class
