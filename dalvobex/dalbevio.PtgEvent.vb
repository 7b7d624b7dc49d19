' Translates a text event received for a reader into a fixed ten-character telegram, and exposes
' the configurable upper card-number limit. TranslatePtgEvent dispatches on the first character
' and checks the exact length that kind of event needs. It then fills telegram bytes from date,
' time, hex sub-operation and card fields, and for some events updates the per-reader status bits
' in pstatbuf. Malformed input is answered by CreateUndefEvent instead. Option Compare Text makes
' every string comparison here case-insensitive, so an op such as "n" or "q" is handled exactly
' like "N" or "Q".
Option Compare Text

Imports System
Imports System.Runtime.InteropServices
Imports skwsock4.socket
Imports skwcomm4.comm
Imports Microsoft.VisualBasic
Imports Microsoft.Win32

Partial Public Class dalbevio


    ''' <summary>
    ''' Byte slots 1 to 10 form the telegram and slot 0 is never used. Apart from the hex-led
    ''' events, every event uses one layout: op at position 1, four date characters at 2–5 decoded
    ''' into bytes 2–5, and four time characters at 6–9 decoded into bytes 6–7. Sub-op and card
    ''' fields follow where the event has them.
    ''' </summary>
    Private Function TranslatePtgEvent(ByVal LesNr As Byte, ByVal PtgEvent As String) As String

        Dim i, SubOp As Integer
        Dim bTslNachricht(10) As Byte
        Dim ReturnBuf As String
        Dim Op As String
        Dim TslLen As Integer
        Dim Str1 As String

        ' The raw event is stored before any check, so it is set even when the result comes from
        ' CreateUndefEvent.
        PTGUnknownData = PtgEvent
        ' FF in bytes 8 to 10 is the default for events whose branch does not write card data.
        bTslNachricht(8) = &HFF
        bTslNachricht(9) = &HFF
        bTslNachricht(10) = &HFF

        TslLen = Len(PtgEvent)
        Op = Mid(PtgEvent, 1, 1)
        ' Text comparison cannot tell "t" from "T", so the lowercase product-table op gets its own key.
        If String.CompareOrdinal(Op, "t") = 0 Then Op = "tp"

        Select Case Op
            ' Under text comparison lowercase a to f match here as well. Op is widened to two
            ' characters but never consulted again; only the third character decides.
            Case "8", "9", "A", "B", "C", "D", "E", "F"
                Op = Mid(PtgEvent, 1, 2)

                Str1 = Mid(PtgEvent, 3, 1)
                If (Str1 = "f") Then

                    ' Thirteen characters: two op characters, "f" or "F", then five hex pairs at
                    ' 4, 6, 8, 10 and 12. For example "9f0A0B0C0D0E" yields E8 0A 0B 0C FF 0D 0E
                    ' FF FF FF.
                    If TslLen <> 13 Then
                        Return CreateUndefEvent()
                    End If

                    bTslNachricht(1) = &HE8 : bTslNachricht(2) = Val("&H" + Mid(PtgEvent, 4, 2))
                    bTslNachricht(3) = Val("&H" + Mid(PtgEvent, 6, 2))
                    bTslNachricht(4) = Val("&H" + Mid(PtgEvent, 8, 2))
                    bTslNachricht(5) = &HFF
                    bTslNachricht(6) = Val("&H" + Mid(PtgEvent, 10, 2))
                    bTslNachricht(7) = Val("&H" + Mid(PtgEvent, 12, 2))
                Else
                    Return CreateUndefEvent()
                End If

            Case "I"
                ' Eleven characters: op, date, time and sub-op hex at 10–11. There is no card
                ' field, so bytes 8–10 stay FF.
                If TslLen <> 11 Then
                    Return CreateUndefEvent()
                End If

                GetTslDate(Mid(PtgEvent, 2, 4), bTslNachricht(2), bTslNachricht(3), bTslNachricht(4), bTslNachricht(5))
                GetTslTime(Mid(PtgEvent, 6, 4), bTslNachricht(6), bTslNachricht(7))
                'Inbetriebnahme- bzw Abschaltmeldung

                SubOp = Val("&H" + Mid(PtgEvent, 10, 2))
                ' Any sub-op other than 0, 1 or 4 gives EC.
                Select Case SubOp
                    Case 0
                        bTslNachricht(1) = &HE9 'Warnmeldung
                    Case 1
                        bTslNachricht(1) = &H30 'Parameteradressdaten korrigieren
                    Case 4
                        bTslNachricht(1) = &HEA 'Schichtbetrieb (Motorola)
                    Case Else
                        bTslNachricht(1) = &HEC 'Anlage eingerichtet
                End Select

            Case "N"
                ' Seventeen characters: the same header as I, plus a six-character card field at
                ' 12–17.
                If TslLen <> 17 Then
                    Return CreateUndefEvent()
                End If

                'Zylindermeldung
                GetTslDate(Mid(PtgEvent, 2, 4), bTslNachricht(2), bTslNachricht(3), bTslNachricht(4), bTslNachricht(5))
                GetTslTime(Mid(PtgEvent, 6, 4), bTslNachricht(6), bTslNachricht(7))
                SubOp = Val("&H" + Mid(PtgEvent, 10, 2))
                Select Case SubOp
                    Case 0
                        bTslNachricht(1) = &H80 'Zyl. in Normallage
                    Case 2
                        bTslNachricht(1) = &HED 'Parameterdaten ungültig
                    Case Else
                        bTslNachricht(1) = &HEF 'Zyl. befindet sich im Einführschacht
                End Select
                ' Outputs are passed as bytes 8, 10, 9 in that order, so the second result lands
                ' in byte 10 and the third in byte 9.
                GetTslCard(Mid(PtgEvent, 12, 6), bTslNachricht(8), bTslNachricht(10), bTslNachricht(9))
                ' An all-zero card on a normal-position event turns it into A3 and resets the card
                ' bytes to FF. For ED and EF the zero bytes are sent as they are.
                If (bTslNachricht(10) = 0) And (bTslNachricht(9) = 0) And (bTslNachricht(8) = 0) Then
                    If (bTslNachricht(1) = &H80) Then
                        bTslNachricht(1) = &HA3
                        bTslNachricht(8) = &HFF : bTslNachricht(9) = &HFF : bTslNachricht(10) = &HFF
                    End If
                End If

            Case "Q" 'Hifi Version read answer
                ' Fifteen characters: date, time, then the card field at 10–15, with no sub-op.
                If TslLen <> 15 Then
                    Return CreateUndefEvent()
                End If

                'Hifi Version read answer
                GetTslDate(Mid(PtgEvent, 2, 4), bTslNachricht(2), bTslNachricht(3), bTslNachricht(4), bTslNachricht(5))
                GetTslTime(Mid(PtgEvent, 6, 4), bTslNachricht(6), bTslNachricht(7))

                bTslNachricht(1) = &H52
                ' Or 3 then Xor 2 sets bit 0 and clears bit 1 whatever they held, leaving other
                ' bits untouched. For example, 2 becomes 3 then 1, and 6 becomes 7 then 5.
                pstatbuf(LesNr) = pstatbuf(LesNr) Or 3
                pstatbuf(LesNr) = pstatbuf(LesNr) Xor 2

                GetTslCard(Mid(PtgEvent, 10, 6), bTslNachricht(8), bTslNachricht(10), bTslNachricht(9))
                ' Unlike N, a zero card is always replaced with FF here, whatever the event code.
                If (bTslNachricht(10) = 0) And (bTslNachricht(9) = 0) And (bTslNachricht(8) = 0) Then
                    bTslNachricht(8) = &HFF : bTslNachricht(9) = &HFF : bTslNachricht(10) = &HFF
                End If

            Case "T"
                ' Thirteen characters: date, time, sub-op hex at 10–11, and a two-character
                ' qualifier at 12–13 compared as text.
                If TslLen <> 13 Then
                    Return CreateUndefEvent()
                End If

                'Thekla-Meldung
                GetTslDate(Mid(PtgEvent, 2, 4), bTslNachricht(2), bTslNachricht(3), bTslNachricht(4), bTslNachricht(5))
                GetTslTime(Mid(PtgEvent, 6, 4), bTslNachricht(6), bTslNachricht(7))
                SubOp = Val("&H" + Mid(PtgEvent, 10, 2))
                Select Case SubOp
                    Case 0
                        If (Mid(PtgEvent, 12, 2) = "00") Then
                            'Produktdatenzugriff OK bzw. fehlerfrei beendet
                            bTslNachricht(1) = &H53
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or 3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor 2

                        Else
                            'Produktdatenzugriff läuft
                            bTslNachricht(1) = &H50
                            ' This is the mirror of the completed case: bit 1 ends set and bit 0
                            ' cleared.
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or 3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor 1

                        End If

                    Case 1
                        If (Mid(PtgEvent, 12, 2) = "00") Then
                            bTslNachricht(1) = &HF0 'BDE-Anmeldung wegen Kartennummer
                        Else
                            bTslNachricht(1) = &HF1 'BDE-Anmeldung wegen Datum
                        End If
                    Case 2
                        If (Mid(PtgEvent, 12, 2) = "01") Then
                            bTslNachricht(1) = &HC0 'Anmeldung nach Kartenherausgabe
                            ' Or 12 with Xor 8 leaves bit 2 set and bit 3 clear. The else branch,
                            ' with Xor 4, leaves bit 3 set and bit 2 clear.
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or 12
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor 8
                        Else
                            bTslNachricht(1) = &HC1 'Anmeldung mit Karte ohne utcb
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or 12
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor 4
                        End If
                    Case 3
                        If (Mid(PtgEvent, 12, 2) = "01") Then
                            bTslNachricht(1) = &HF2                'Änderungsdial. geöffnet
                        Else
                            bTslNachricht(1) = &HF3                'Änderungsdial. geschlossen
                        End If
                    ' F6 marks an unknown T sub-op, while the tp branch uses F7, so the telegram
                    ' shows which op it came from.
                    Case Else
                        bTslNachricht(1) = &HF6                'Unbekanntes Kommando
                End Select

            ' Reached only through the ordinal remap of a lowercase "t". Sub-op 0 mirrors the T
            ' handling, including the pstatbuf update; any other sub-op yields F7.
            Case "tp"
                If TslLen <> 13 Then
                    Return CreateUndefEvent()
                End If

                'Produkttabellenkommando
                GetTslDate(Mid(PtgEvent, 2, 4), bTslNachricht(2), bTslNachricht(3), bTslNachricht(4), bTslNachricht(5))
                GetTslTime(Mid(PtgEvent, 6, 4), bTslNachricht(6), bTslNachricht(7))
                SubOp = Val("&H" + Mid(PtgEvent, 10, 2))
                Select Case SubOp
                    Case 0
                        If (Mid(PtgEvent, 12, 2) = "00") Then
                            'Produktdatenzugriff OK bzw. fehlerfrei beendet
                            bTslNachricht(1) = &H53
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or 3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor 2
                        Else
                            'Produktdatenzugriff läuft
                            bTslNachricht(1) = &H50
                            pstatbuf(LesNr) = pstatbuf(LesNr) Or 3
                            pstatbuf(LesNr) = pstatbuf(LesNr) Xor 1
                        End If
                    Case Else
                        'Unbekanntes Kommando
                        bTslNachricht(1) = &HF7
                End Select

            Case "|"
                ' Seventeen characters, like N. Here the card field at 12–17 is copied without the
                ' zero-to-FF substitution used by N and Q.
                If (TslLen <> 17) Then
                    Return CreateUndefEvent()
                End If

                'Zylindermeldung
                GetTslDate(Mid(PtgEvent, 2, 4), bTslNachricht(2), bTslNachricht(3), bTslNachricht(4), bTslNachricht(5))
                GetTslTime(Mid(PtgEvent, 6, 4), bTslNachricht(6), bTslNachricht(7))
                SubOp = Val("&H" + Mid(PtgEvent, 10, 2))
                Select Case SubOp
                    Case 0
                        bTslNachricht(1) = &HF8 'Bit-Lücke erkannt
                    Case 2
                        bTslNachricht(1) = &HF9 'Keine Motorola Meldung
                    Case 3
                        ' Sub-ops 3, 4 and 5 all map to 93, so the telegram alone cannot tell them
                        ' apart.
                        bTslNachricht(1) = &H93 'ABORT: Exception-Error
                    Case 4
                        bTslNachricht(1) = &H93 'ABORT: Bit Lücke
                    Case 5
                        bTslNachricht(1) = &H93 'ABORT: Timing-Error
                    Case 6
                        bTslNachricht(1) = &H92 'ABORT auf Input
                    Case 7
                        bTslNachricht(1) = &HFA 'Länge der Motorola Meldung falsch
                    Case Else
                        'Unbekanntes Kommando.
                        bTslNachricht(1) = &HFD
                End Select
                'Nummernmatching und Kartentyp:
                GetTslCard(Mid(PtgEvent, 12, 6), bTslNachricht(8), bTslNachricht(10), bTslNachricht(9))

            ' Any other first character, including an empty event where Mid returns "", gives
            ' CreateUndefEvent.
            Case Else
                Return CreateUndefEvent()
        End Select

        'Telegramm zusammenbauen:
        ReturnBuf = ""
        ' Each byte becomes one character, so an accepted event always yields ten characters. Chr
        ' maps values above 127 through the system ANSI code page, so bytes such as E8 or FF
        ' depend on that setting.
        For i = 1 To 10
            ReturnBuf = ReturnBuf & Chr(bTslNachricht(i))
        Next i

        Return ReturnBuf
    End Function


    ''' <summary>
    ''' Reads return 20000 while the field is still 0. Writes outside 16383 (&amp;H3FFF) to 65000
    ''' inclusive raise error 100 and leave the stored value unchanged, so this setter can never put
    ''' it back to 0.
    ''' </summary>
    Public Property Max_Ptg_CardNr() As Integer
        Get
            If MaxPtgCardNr = 0 Then
                MaxPtgCardNr = 20000
            End If
            Max_Ptg_CardNr = MaxPtgCardNr
        End Get
        Set(ByVal Value As Integer)
            If (Value < &H3FFF) Or (Value > 65000) Then
                RaiseError(100, "DALBEVIO.Max_Ptg_CardNr() - NewMaxPtgCardNr: " & Value & " is not valid.!")
            Else
                MaxPtgCardNr = Value
            End If
        End Set
    End Property

End Class
