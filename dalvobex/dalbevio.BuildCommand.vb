Option Compare Text

Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports skwsock4.Socket
Imports System.Timers

Partial Public Class dalbevio

#Region "Build_Command CASE must be number or const without variables"

    ''' <summary>
    ''' Fills sendbuf with one command frame for cmd, then appends checksum and CR, optionally
    ''' inserts the five-byte IR header, and encrypts into sendbufX. Layout: 0 = L, 1 = function
    ''' code, 2 = receiver type, 3-6 = receiver serial, 7 = command byte, 8 = data count n, 9 onward
    ''' = data, L-1 = checksum, L = CR, so L = 10 + n. The meaning of block depends on the command:
    ''' a 1-based page number for record lists, a 0-based start for Chr(196)/Chr(217) on ACM3, or a
    ''' raw byte or 16-bit value elsewhere. Record lists read xKeyBuf and xDevKeyCntBuf through the
    ''' class field xdev, not through DeviceTyp or DeviceSNr.
    ''' </summary>
    Private Sub Build_Command(ByVal cmd As String, ByVal block As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, _
                            ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean)
        '*---------------------------------------------------------------------------------------------*
        '* Beschreibung  : Sendebuffer füllen													        *
        '*---------------------------------------------------------------------------------------------*
        Dim i As Integer
        Dim isacm3c As Boolean
        Dim pruefsumme As Integer
        Dim idx As Integer
        Dim vanf As Integer, vend As Integer
        Dim cryptOfs As Integer
        Dim index As Integer
        Dim bz1 As Byte
        Dim bz2 As Byte
        Dim bz3 As Byte
        Dim bz4 As Byte
        Dim datum, zeit As String
        Dim tag As Byte
        Dim pos_pro_Tag As Integer
        Dim max_Datensaetze_pro_block As Integer
        Dim anzahl As Integer
        Dim laenge As Integer

        ' Case labels are compared under Option Compare Text, so a lower-case letter selects the
        ' same branch as its upper-case label. Asc(cmd) in the branches still writes the code of
        ' the character actually passed in. The Chr(193) to Chr(218) labels are ANSI characters,
        ' and Asc returns their ANSI code.
        Select Case cmd                                                                 ' Schalt- und Funktionscodes von 20-4095 Dez.
            Case ">"                                                                    '                                     62
                ' The ">" frame is taken whole from Eprom_dBuf. The caller has to supply every
                ' byte, including any checksum and terminator, because none are added here.
                sendbuf(0) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' Zeroes the output first so that bytes past this frame never hold leftovers of
                ' the previous frame.
                Array.Clear(sendbufX, 0, sendbufX.Length)                               ' Sendbuffer löschen
                ' Copies L + 1 bytes, from index 0 through L, unencrypted into sendbufX.
                For i = 0 To sendbuf(0)                                                 ' Paket für Datenblock senden
                    sendbufX(i) = sendbuf(i)                                            '
                Next
                ' Leaves before the checksum, CR, IR header and Crypto steps, so this is the only
                ' command whose bytes are sent exactly as given.
                Exit Sub

            Case "0"                                                                    ' Stationsbetrieb Brandanlage aus
                ' Commands "0" to "4" use one layout that differs only in the command byte: L = 10
                ' + Eprom_dLen with the data from byte 9 on. With Eprom_dLen at zero the frame is
                ' just the header, checksum and CR, with L = 10.
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger = Reader
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer reader
                sendbuf(7) = Asc(cmd)                                                   ' Brandanlage ausschalten
                sendbuf(8) = Eprom_dLen                                                 ' Anzahl Datenbytes
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenbytes einsetzen
            Case "1"                                                                    ' Stationsbetrieb Brandanlage an
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger = Reader
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer reader
                sendbuf(7) = Asc(cmd)                                                   ' Brandanlage einschalten
                sendbuf(8) = Eprom_dLen                                                 ' Anzahl Datenbytes
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenbytes einsetzen
            Case "2"                                                                    ' Stationsbetrieb Tastensperre
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger = Reader
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer reader
                sendbuf(7) = Asc(cmd)                                                   ' Tastensperre ein
                sendbuf(8) = Eprom_dLen                                                 ' Anzahl Datenbytes
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenbytes einsetzen
            Case "3"                                                                    ' Stationsbetrieb Tastenfreigabe
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger = Reader
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer reader
                sendbuf(7) = Asc(cmd)                                                   ' Tastenfreigabe ein
                sendbuf(8) = Eprom_dLen                                                 ' Anzahl Datenbytes
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenbytes einsetzen
            Case "4"                                                                    ' Stationsbetrieb Service Request konfigurieren
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger = Reader
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer reader
                sendbuf(7) = Asc(cmd)                                                   ' Funktion ausführen
                sendbuf(8) = Eprom_dLen                                                 ' Anzahl Datenbytes
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenbytes einsetzen
            Case "7"                                                                    ' Block schreiben
                ' 12 = 10 + 2 data bytes, namely the block number as a 16-bit value.
                sendbuf(0) = 12                                                         ' Länge schreiben
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger = Reader
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer reader
                sendbuf(7) = Asc(cmd)                                                   ' Funktion ausführen
                sendbuf(8) = 2                                                          ' Anz. Datenbytes
                ' Low byte first. Block 300 goes out as 44, 1. A negative block or one above 65535
                ' makes CByte throw an OverflowException.
                sendbuf(9) = CByte(block Mod 256)
                sendbuf(10) = CByte(block \ 256)                                       ' Block-Nr.

            Case "B"                                                                    ' E2PROM-Daten lesen
                ' Comparison binds tighter than Or, so this reads as IsOemDevice Or (IsAcmDevice =
                ' True), which for Booleans equals IsOemDevice Or IsAcmDevice. The same test
                ' recurs throughout and chooses the wider OEM/ACM layouts.
                If IsOemDevice Or IsAcmDevice = True Then
                    ' The OEM/ACM layout uses a three-byte address: 9 = data length, 10-12 =
                    ' address, data from 13, so n = 4 + Eprom_dLen. Example: 16 data bytes give n
                    ' = 20, data at 13-28, checksum at 29 and CR at 30.
                    sendbuf(0) = 14 + Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 4 + Eprom_dLen                                         ' Anzahl Datenbytes (E2PROM-Adresse, E2PROM Anzahl Datenbytes und Daten sowie ggf. Checksum
                    sendbuf(9) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_EpromAdr3(10, sendbuf)                                        ' Eppromadresse in Puffer abstellen
                    Insert_BufArray(13, Eprom_dLen, Eprom_dBuf, sendbuf)                ' Datenblock mit Prüfziffer abstellen
                Else
                    ' The other devices use a two-byte address, so the data starts at 12 and every
                    ' length is one less than in the OEM/ACM layout.
                    sendbuf(0) = 13 + Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 3 + Eprom_dLen                                         ' Anzahl Datenbytes (E2PROM-Adresse, E2PROM Anzahl Datenbytes und Daten sowie ggf. Checksum
                    sendbuf(9) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_EpromAdr2(10, sendbuf)                                       ' Eppromadresse in Puffer abstellen
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)                ' Datenblock mit Prüfziffer abstellen
                End If

            Case "C"                                                                    ' E2PROM-Daten schreiben
                If IsOemDevice Or IsAcmDevice = True Then
                    ' Carries no data block. Byte 9 holds Eprom_dLen only as a count, followed by
                    ' the three-byte address, so L is fixed at 14.
                    sendbuf(0) = 14
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 4                                                      ' Anzahl Datenbytes (E2PROM-Adresse und E2PROM Anzahl Datenbytes)
                    sendbuf(9) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_EpromAdr3(10, sendbuf)                                       ' Eppromadresse in Puffer abstellen
                Else
                    ' Fixed 13: the count byte plus a two-byte address, with no data.
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 3                                                      ' Anzahl Datenbytes (E2PROM-Adresse und E2PROM Anzahl Datenbytes)
                    sendbuf(9) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_EpromAdr2(10, sendbuf)                                       ' Eppromadresse in Puffer abstellen
                End If

            Case "H"                                                                    '
                If IsHandheld Then
                    ' Set before the layout is built so that Crypto uses the handheld's key pair
                    ' for this frame.
                    Crypto_Handheld = True
                    ' The handheld becomes the addressee at bytes 2-6. The real target's type and
                    ' serial move into data bytes 9-13, which accounts for the 5 data bytes and L
                    ' = 15.
                    sendbuf(0) = 15
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = HandheldTyp                                            ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                           ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 5                                                      ' 5 Datenbytes
                    sendbuf(9) = DeviceTyp                                              ' DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                            ' Seriennummer Anlageneinheit
                Else
                    ' Sent straight to the device with no data; Crypto_Handheld is not touched
                    ' here.
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 0                                                      ' keine Datenbytes
                End If

            ' These read commands share one empty frame and differ only in the command byte.
            Case "E", "Q", "R", "U", "V", "W"                                           ' Systemzeit lesen
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 0                                                          ' keine Datenbytes

            Case "I", "J"                                                               ' Anzahl Zylindertransaktionen lesen
                If IsOemDevice Or IsAcmDevice = True Then
                    If IsHandheld Then
                        Crypto_Handheld = True
                        ' 17 = 10 + 7: five bytes of target type and serial, then the block as a
                        ' 16-bit value at 14-15.
                        sendbuf(0) = 17
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = HandheldTyp                                        ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                       ' Seriennummer des Handhelds
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 7                                                  ' 7 Datenbytes
                        sendbuf(9) = DeviceTyp                                          ' DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                        ' Seriennummer Anlageneinheit
                        sendbuf(14) = CByte(block Mod 256)
                        sendbuf(15) = CByte(block \ 256)
                    Else
                        ' Direct OEM/ACM frame: the block as two bytes, low first, at 9-10.
                        sendbuf(0) = 12
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 2                                                  ' 2 Datenbytes
                        sendbuf(9) = CByte(block Mod 256)
                        sendbuf(10) = CByte(block \ 256)
                    End If
                Else
                    If IsHandheld Then
                        Crypto_Handheld = True
                        ' The other devices take the block as one byte, so the handheld frame is
                        ' one byte shorter than in the OEM/ACM layout.
                        sendbuf(0) = 16
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = HandheldTyp                                        ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                       ' Seriennummer des Handhelds
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 6                                                  ' 6 Datenbytes
                        sendbuf(9) = DeviceTyp                                          ' DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                        ' Seriennummer Anlageneinheit
                        sendbuf(14) = CByte(block)
                    Else
                        sendbuf(0) = 11
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 1                                                  ' 1 Datenbyte
                        ' CByte throws an OverflowException for a block outside 0-255.
                        sendbuf(9) = CByte(block)
                    End If
                End If

            Case "D"                                                                    '
                If IsOemDevice Or IsAcmDevice = True Then
                    sendbuf(0) = 18
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 8                                                      ' 8 Datenbytes, Datum, Wochentag und Zeit
                    ' DateString is always MM-dd-yyyy, and TimeString is HH:mm:ss on a 24-hour
                    ' clock, whatever the regional settings, so the fixed Mid positions hold.
                    datum = DateString                                                  ' Datum
                    zeit = TimeString                                                   ' Zeit
                    ' Position 4 is the day and position 1 the month. Positions 7 and 9 split the
                    ' four-digit year into its first and last two digits.
                    sendbuf(9) = CByte(Val(Mid$(datum, 4, 2)))                          ' Tag
                    sendbuf(10) = CByte(Val(Mid$(datum, 1, 2)))                         ' Monat
                    sendbuf(11) = CByte(Val(Mid$(datum, 7, 2)))                         ' Jahrhundert
                    sendbuf(12) = CByte(Val(Mid$(datum, 9, 2)))                         ' Jahr
                    ' With Monday as the first day, Weekday gives 1 to 7, so the byte runs from 0
                    ' for Monday to 6 for Sunday.
                    sendbuf(13) = CByte(Weekday(Now, FirstDayOfWeek.Monday) - 1)        ' Wochentag
                    sendbuf(14) = CByte(Val(Mid$(zeit, 1, 2)))                          ' Stunde
                    sendbuf(15) = CByte(Val(Mid$(zeit, 4, 2)))                          ' Minute
                    sendbuf(16) = CByte(Val(Mid$(zeit, 7, 2)))                          ' Sekunde
                Else
                    ' 26 = 10 + 16: eight date and time bytes plus two holidays of four bytes
                    ' each.
                    sendbuf(0) = 26                                                     ' Laenge schreiben
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 16                                                     ' 16 Datenbytes, Datum, Wochentag, Zeit und 2 Feiertage
                    datum = DateString                                                  ' Datum
                    zeit = TimeString                                                   ' Zeit
                    sendbuf(9) = CByte(Val(Mid$(datum, 4, 2)))                          ' Tag
                    sendbuf(10) = CByte(Val(Mid$(datum, 1, 2)))                         ' Monat
                    sendbuf(11) = CByte(Val(Mid$(datum, 7, 2)))                         ' Jahrhundert
                    sendbuf(12) = CByte(Val(Mid$(datum, 9, 2)))                         ' Jahr
                    sendbuf(13) = CByte(Weekday(Now, FirstDayOfWeek.Monday) - 1)        ' Wochentag
                    sendbuf(14) = CByte(Val(Mid$(zeit, 1, 2)))                          ' Stunde
                    sendbuf(15) = CByte(Val(Mid$(zeit, 4, 2)))                          ' Minute
                    sendbuf(16) = CByte(Val(Mid$(zeit, 7, 2)))                          ' Sekunde
                    ' Only entries 1 and 2 of xFTagBuf are sent, since the array is read from
                    ' index 1. Further holidays go out with "K" or Chr(208).
                    index = 17
                    For i = 1 To 2
                        sendbuf(index) = xFTagBuf(i).xtag                               ' Feiertag (1-31), bzw. (0)
                        index = index + 1
                        sendbuf(index) = xFTagBuf(i).monat                              ' Feiertag, Monat (1-12)
                        index = index + 1
                        sendbuf(index) = xFTagBuf(i).jhdrt                              ' Feiertag, laufender 2er Tag (1-182)
                        index = index + 1
                        sendbuf(index) = xFTagBuf(i).jahr                               ' Feiertag, Jahr (00-99)
                        index = index + 1
                    Next
                End If

            Case "F", "G"                                                               '
                If IsOemDevice Or IsAcmDevice = True Then
                    If cmd = "F" Then
                        '---neue Berechtigung-lesen-----------
                        max_Datensaetze_pro_block = 5
                        ' Records in xKeyBuf start at 1, and block is a 1-based page of five.
                        ' Example: 12 records and block 3 give anzahl = 12 - 10 = 2, laenge = 42
                        ' and L = 52. anzahl is capped only from above, so a block past the last
                        ' page drives the length fields below the header size.
                        anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                        If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                        ' 21 bytes per record: type 1, number 4, mode 1, valid-from 5, valid-to 5,
                        ' time zone 1 and four status bytes.
                        laenge = anzahl * 21
                        If IsHandheld Then
                            Crypto_Handheld = True
                            ' Five extra data bytes carry the target type and serial ahead of the
                            ' records, which is why the records start at 14 instead of 9. A full
                            ' page gives 110 data bytes and L = 120.
                            laenge = laenge + 5
                            sendbuf(0) = 10 + laenge
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                        ' Testmodus Trenner aus (Funktion 13)
                            sendbuf(2) = HandheldTyp                                    ' Empfänger: SendeEinheit bzw. Handhelt
                            Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                   ' Seriennummer des Handhelds
                            sendbuf(7) = Asc(cmd)                                       ' Funktionsnummer
                            sendbuf(8) = laenge                                         ' Anzahl Datenbytes
                            sendbuf(9) = DeviceTyp                                      ' DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                    ' Seriennummer Anlageneinheit
                            index = 14
                        Else
                            sendbuf(0) = 10 + laenge
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                        ' Testmodus Trenner aus (Funktion 13)
                            sendbuf(2) = DeviceTyp                                      ' Empfänger: SendeEinheit bzw. Handhelt
                            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                     ' Seriennummer der E-Box
                            sendbuf(7) = Asc(cmd)                                       ' Funktionsnummer
                            sendbuf(8) = laenge
                            index = 9
                        End If
                        ' vanf and vend span the full page, for example 11-15 for block 3. The
                        ' loop below stops at the last stored record, so the bytes written match
                        ' the anzahl used for the length.
                        vanf = (block - 1) * max_Datensaetze_pro_block + 1              '
                        vend = (block - 1) * max_Datensaetze_pro_block + _
                               max_Datensaetze_pro_block                                '
                        For i = vanf To vend
                            If i > xDevKeyCntBuf(xdev) Then Exit For
                            ' xdev, not DeviceSNr, selects which key list is read.
                            sendbuf(index) = xKeyBuf(xdev, i).tTyp
                            index = index + 1
                            Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                            index = index + 4
                            sendbuf(index) = xKeyBuf(xdev, i).tMode
                            index = index + 1
                            ' ACM3 devices use PRO_Insert_Gueltig, with True for the from date and
                            ' False for the to date. Either helper gets five bytes, because index
                            ' advances by 5 whatever it writes.
                            If IsAcm3Device Then
                                PRO_Insert_Gueltig(xKeyBuf(xdev, i).guVon, True, index, sendbuf)
                            Else
                                Insert_Gueltig(xKeyBuf(xdev, i).guVon, index, sendbuf)  ' Gültigkeit von
                            End If
                            index = index + 5
                            If IsAcm3Device Then
                                PRO_Insert_Gueltig(xKeyBuf(xdev, i).guBis, False, index, sendbuf)
                            Else
                                Insert_Gueltig(xKeyBuf(xdev, i).guBis, index, sendbuf)  ' Gültigkeit bis
                            End If
                            index = index + 5
                            sendbuf(index) = xKeyBuf(xdev, i).zzone
                            index = index + 1
                            sendbuf(index) = xKeyBuf(xdev, i).sByte1
                            index = index + 1
                            sendbuf(index) = xKeyBuf(xdev, i).sByte2
                            index = index + 1
                            sendbuf(index) = xKeyBuf(xdev, i).sByte3
                            index = index + 1
                            sendbuf(index) = xKeyBuf(xdev, i).sByte4
                            index = index + 1
                        Next i
                        '---neue Ausschaltberechtigung-lesen----------
                    Else
                        ' Pages of 20 records of 5 bytes each: type plus four-byte number. A full
                        ' page gives 100 data bytes, or 105 when routed through the handheld.
                        max_Datensaetze_pro_block = 20
                        anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                        If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                        laenge = anzahl * 5

                        If IsHandheld Then
                            Crypto_Handheld = True
                            laenge = laenge + 5
                            sendbuf(0) = 10 + laenge
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                        ' Testmodus Trenner aus (Funktion 13)
                            sendbuf(2) = HandheldTyp                                    ' Empfänger: SendeEinheit bzw. Handhelt
                            Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                   ' Seriennummer des Handhelds
                            sendbuf(7) = Asc(cmd)                                       ' Funktionsnummer
                            sendbuf(8) = laenge                                         ' Anzahl Datenbytes
                            sendbuf(9) = DeviceTyp                                      ' DeviceTyp
                            Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                    ' Seriennummer Anlageneinheit
                            index = 14
                        Else
                            sendbuf(0) = 10 + laenge
                            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                        ' Testmodus Trenner aus (Funktion 13)
                            sendbuf(2) = DeviceTyp                                      ' Empfänger: SendeEinheit bzw. Handhelt
                            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                     ' Seriennummer der E-Box
                            sendbuf(7) = Asc(cmd)                                       ' Funktionsnummer
                            sendbuf(8) = laenge
                            index = 9
                        End If
                        vanf = (block - 1) * max_Datensaetze_pro_block + 1              '
                        vend = (block - 1) * max_Datensaetze_pro_block + _
                               max_Datensaetze_pro_block                                '
                        For i = vanf To vend
                            If i > xDevKeyCntBuf(xdev) Then Exit For
                            sendbuf(index) = xKeyBuf(xdev, i).tTyp
                            index = index + 1
                            Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                            index = index + 4
                        Next i
                    End If
                Else
                    '---neue Zeitberechtigung-lesen----------
                    max_Datensaetze_pro_block = 10
                    ' Devices outside the OEM/ACM group get pages of 10 records for both "F" and
                    ' "G". Each record is 6 bytes: type, four-byte number and time zone.
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    laenge = anzahl * 6

                    If IsHandheld Then
                        Crypto_Handheld = True
                        laenge = laenge + 5
                        sendbuf(0) = 10 + laenge
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = HandheldTyp                                        ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                       ' Seriennummer des Handhelds
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = laenge                                             ' Anzahl Datenbytes
                        sendbuf(9) = DeviceTyp                                          ' DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                        ' Seriennummer Anlageneinheit
                        index = 14
                    Else
                        sendbuf(0) = 10 + laenge
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = laenge
                        index = 9
                    End If

                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(index) = xKeyBuf(xdev, i).tTyp
                        index = index + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                        index = index + 4
                        sendbuf(index) = xKeyBuf(xdev, i).zzone
                        index = index + 1
                    Next i
                End If
            Case "K"                                                                    '
                If IsOemDevice Or IsAcmDevice = True Then
                    ' The holiday limit is 32 for OEM/ACM and 16 otherwise.
                    anzahl = 32
                Else
                    anzahl = 16
                End If
                ' Clamps the class field itself, so the reduced count stays in place for later
                ' commands.
                If xFTagCnt > anzahl Then xFTagCnt = anzahl
                ' Four bytes per holiday in both layouts. ACM3 drops jhdrt but adds a trailing
                ' byte, so laenge = xFTagCnt * 4 holds either way. With xFTagCnt at zero the frame
                ' has no data.
                laenge = xFTagCnt * 4
                sendbuf(0) = 10 + laenge
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = laenge
                index = 9
                For i = 1 To anzahl
                    If i > xFTagCnt Then Exit For
                    sendbuf(index) = xFTagBuf(i).xtag                                   ' Feiertag (1-31), bzw. (0)
                    index = index + 1
                    sendbuf(index) = xFTagBuf(i).monat                                  ' Feiertag, Monat (1-12)
                    index = index + 1
                    If Not IsAcm3Device Then
                        sendbuf(index) = xFTagBuf(i).jhdrt                              ' Feiertag, laufender 2er Tag (1-182)
                        index = index + 1
                    End If
                    sendbuf(index) = xFTagBuf(i).jahr                                   ' Feiertag, Jahr (00-99)
                    index = index + 1
                    If IsAcm3Device Then
                        ' The fixed 1 takes the place of jhdrt so that ACM3 entries stay four
                        ' bytes long.
                        sendbuf(index) = 1
                        index = index + 1
                    End If
                Next

            Case "L"                                                                    '---Zeitzonenprogramm schreiben
                ' ACM3 is tested before the OEM/ACM group, so an ACM3 device gets this packed
                ' layout even when it also counts as OEM or ACM. 100 = zone number plus 11 day
                ' rows × 3 intervals × 3 bytes, giving L = 110.
                If IsAcm3Device Then
                    laenge = 10 * 10                                                    ' 100
                    sendbuf(0) = 10 + laenge                                            ' 110
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge                                                 ' Anzahl Datenbytes
                    ' block is 1-based here, while xZzoneBuf starts at 0; block 1 sends zone entry
                    ' 0.
                    sendbuf(9) = xZzoneBuf(block - 1).zznr                              ' Zeitzone
                    index = 10
                    ' Seven weekday rows with three intervals each, followed by four holiday rows
                    ' below.
                    For tag = 1 To 7
                        For pos_pro_Tag = 1 To 3
                            bz1 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).vonZeitHH
                            bz2 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).vonZeitMM
                            bz3 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).bisZeitHH
                            bz4 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).bisZeitMM
                            ' An interval that is all zero counts as unused and is sent as all
                            ' 255. This means 00:00 to 00:00 cannot be sent as a real interval.
                            If bz1 = 0 And bz2 = 0 And bz3 = 0 And bz4 = 0 Then
                                bz1 = 255
                                bz2 = 255
                                bz3 = 255
                                bz4 = 255
                            End If
                            ' Packs one interval into three bytes. Byte one holds the low six bits
                            ' of the from-minute in bits 7-2 and bits 5-4 of the from-hour in bits
                            ' 1-0. Byte two holds the low nibble of the from-hour in its high
                            ' nibble and bits 4-1 of the to-hour in its low nibble. Byte three
                            ' holds bit 0 of the to-hour in bit 7 and the to-minute in bits 6-0.
                            ' Only 6 bits of the from-hour, 6 of the from-minute, 5 of the to-hour
                            ' and 7 of the to-minute reach the frame, and higher bits are dropped
                            ' without notice. Example: 8, 1 to 17, 30 packs to 4, 136, 158, and
                            ' the 255 filler of an empty interval packs to 255, 255, 255.
                            sendbuf(index) = CByte((bz2 And &H3F) * 4 + (bz1 And &H30) \ 16)
                            index = index + 1
                            sendbuf(index) = CByte((bz3 And &H1E) \ 2 + (bz1 And &HF) * 16)
                            index = index + 1
                            sendbuf(index) = CByte((bz4 And &H7F) + (bz3 And &H1) * 128)
                            index = index + 1
                        Next
                    Next
                    ' Only the ACM3 layout carries the four holiday rows from ftag.
                    For tag = 1 To 4
                        For pos_pro_Tag = 1 To 3
                            bz1 = xZzoneBuf(block - 1).ftag(tag).intv(pos_pro_Tag).vonZeitHH
                            bz2 = xZzoneBuf(block - 1).ftag(tag).intv(pos_pro_Tag).vonZeitMM
                            bz3 = xZzoneBuf(block - 1).ftag(tag).intv(pos_pro_Tag).bisZeitHH
                            bz4 = xZzoneBuf(block - 1).ftag(tag).intv(pos_pro_Tag).bisZeitMM
                            If bz1 = 0 And bz2 = 0 And bz3 = 0 And bz4 = 0 Then
                                bz1 = 255
                                bz2 = 255
                                bz3 = 255
                                bz4 = 255
                            End If
                            ' Same packing as the weekday rows.
                            sendbuf(index) = CByte((bz2 And &H3F) * 4 + (bz1 And &H30) \ 16)
                            index = index + 1
                            sendbuf(index) = CByte((bz3 And &H1E) \ 2 + (bz1 And &HF) * 16)
                            index = index + 1
                            sendbuf(index) = CByte((bz4 And &H7F) + (bz3 And &H1) * 128)
                            index = index + 1
                        Next
                    Next
                Else
                    ' 85 = zone number plus 7 days × 3 intervals × 4 unpacked bytes, giving L =
                    ' 95. There are no holiday rows.
                    If IsOemDevice Or IsAcmDevice = True Then
                        laenge = 85                                                     ' 85
                        sendbuf(0) = 10 + laenge                                        ' 95
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = laenge                                             ' Anzahl Datenbytes
                        sendbuf(9) = xZzoneBuf(block - 1).zznr                          ' Zeitzone
                        index = 10
                        For tag = 1 To 7
                            For pos_pro_Tag = 1 To 3
                                bz1 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).vonZeitHH
                                bz2 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).vonZeitMM
                                bz3 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).bisZeitHH
                                bz4 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).bisZeitMM
                                If bz1 = 0 And bz2 = 0 And bz3 = 0 And bz4 = 0 Then
                                    bz1 = 255
                                    bz2 = 255
                                    bz3 = 255
                                    bz4 = 255
                                End If
                                ' This layout sends the four values as they are, including 255 for
                                ' unused intervals, so no bit limits apply.
                                sendbuf(index) = bz1
                                index = index + 1
                                sendbuf(index) = bz2
                                index = index + 1
                                sendbuf(index) = bz3
                                index = index + 1
                                sendbuf(index) = bz4
                                index = index + 1
                            Next
                        Next
                    Else
                        ' 64 = zone number plus 7 days × 3 intervals × 3 packed bytes, giving L =
                        ' 74. There are no holiday rows.
                        laenge = 64                                                     ' 64
                        sendbuf(0) = 10 + laenge                                        ' 74
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = laenge                                             ' Anzahl Datenbytes
                        sendbuf(9) = xZzoneBuf(block - 1).zznr                          ' Zeitzone
                        index = 10
                        For tag = 1 To 7
                            For pos_pro_Tag = 1 To 3
                                bz1 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).vonZeitHH
                                bz2 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).vonZeitMM
                                bz3 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).bisZeitHH
                                bz4 = xZzoneBuf(block - 1).xtag(tag).intv(pos_pro_Tag).bisZeitMM
                                If bz1 = 0 And bz2 = 0 And bz3 = 0 And bz4 = 0 Then
                                    bz1 = 255
                                    bz2 = 255
                                    bz3 = 255
                                    bz4 = 255
                                End If
                                ' Same three-byte packing as the ACM3 branch; an empty interval
                                ' goes out as 255, 255, 255.
                                sendbuf(index) = CByte((bz2 And &H3F) * 4 + (bz1 And &H30) \ 16)
                                index = index + 1
                                sendbuf(index) = CByte((bz3 And &H1E) \ 2 + (bz1 And &HF) * 16)
                                index = index + 1
                                sendbuf(index) = CByte((bz4 And &H7F) + (bz3 And &H1) * 128)
                                index = index + 1
                            Next
                        Next
                    End If
                End If

            Case "M"                                                                    ' Multikeymode aktivieren/deaktivieren
                '-----------------------------------------------------------------------------------------------
                Select Case DeviceTyp
                    '---Sender und Portiergerät
                    Case TYP_STG_ACM2, TYP_STG_ACM3, TYP_PTG_ACM3C, TYP_ACM3_TERMINAL, 63
                        '---Block lesen
                        sendbuf(0) = 10 + Eprom_dLen                                    ' Eprom_dLen hier nur für BATRON/LOXAE
                        ' Device types 52, 54, 60, 62 and 63 get the caller's Eprom data, with L =
                        ' 10 + Eprom_dLen.
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = Eprom_dLen                                         ' Eprom_dLen hier nur für BATRON/LOXAE
                        Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)             ' Datenblock mit Prüfziffer abstellen
                    Case Else
                        ' Every other device type gets a bare frame with no data bytes.
                        sendbuf(0) = 10
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 0                                                  ' keine Datenbytes
                End Select

            Case "N"                                                                    '   DTMF-Tastencodes lesen = Handheld
                ' Always uses the handheld key, whatever IsHandheld says.
                Crypto_Handheld = True
                sendbuf(0) = 10                                                         ' Laenge schreiben
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                ' The receiver is fixed at &HFF and serial -1 rather than taken from DeviceTyp and
                ' DeviceSNr.
                sendbuf(2) = &HFF                                                       ' Empfänger
                Insert_DeviceSNr(-1, 3, sendbuf)                                        ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 0                                                          ' keine Datenbytes

            Case "O"                                                                    '   DTMF-Tastencodes schreiben = Handheld
                ' This is the only branch that can clear Crypto_Handheld.
                Crypto_Handheld = IsHandheld
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenblock mit Prüfziffer abstellen

            Case "P"                                                                    ' Sonderzeichencodes lesen
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenblock mit Prüfziffer abstellen

            Case "S"                                                                    ' zur Schaltergruppe hinzufügen
                If IsAcmDevice Then
                    ' Sends one byte. block 1-256 maps to 0-255 and block 0 maps to 255; anything
                    ' above 256 or below 0 makes CByte throw.
                    sendbuf(0) = 11
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 1
                    ' block is passed ByVal, so the caller's value stays as it was. For example,
                    ' block 1 sends 0.
                    If block = 0 Then
                        block = 255
                    Else
                        block = block - 1
                    End If
                    sendbuf(9) = CByte(block)
                Else
                    ' 45 data bytes: device type at 9, serial at 10-13, Text1 from 14, Text2 from
                    ' 34, checksum at 54. xDescBuf is indexed by block as given, without the
                    ' shift used in the ACM branch.
                    sendbuf(0) = 55                                                     ' Laenge schreiben
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 45                                                     ' Anzahl Datenbytes
                    sendbuf(9) = xDescBuf(block).xTyp                                   ' Device-Typ
                    Insert_DeviceSNr(xDescBuf(block).xSNr, 10, sendbuf)                 ' Seriennummer
                    Insert_DeviceString(xDescBuf(block).Text1, 14, sendbuf)             ' Device-Text 1
                    Insert_DeviceString(xDescBuf(block).Text2, 34, sendbuf)             ' Device-Text 2
                    ' An OEM handheld gets 20 more data bytes for xdata1, which moves the checksum
                    ' to 74.
                    If IsOemDevice And IsHandheld Then
                        sendbuf(0) = 75
                        sendbuf(8) = 65
                        Insert_DeviceString(xDescBuf(block).xdata1, 54, sendbuf)
                        ' Only when HandheldVer2 is 44 or more: xdata2 is added from 74, leaving
                        ' 74-83 before the checksum at 84.
                        If HandheldVer2 >= 44 Then
                            sendbuf(0) = 85
                            sendbuf(8) = 75
                            Insert_DeviceString(xDescBuf(block).xdata2, 74, sendbuf)
                        End If
                    End If
                End If

            Case "T"                                                                    '
                If IsOemDevice Or IsAcmDevice = True Then
                    If IsHandheld Then
                        Crypto_Handheld = True
                        ' Same layout as "I"/"J": a handheld wrapper with the block as two bytes
                        ' at 14-15.
                        sendbuf(0) = 17
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = HandheldTyp                                        ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                       ' Seriennummer des Handhelds
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 7                                                  ' 7 Datenbytes
                        sendbuf(9) = DeviceTyp                                          ' DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                        ' Seriennummer Anlageneinheit
                        sendbuf(14) = CByte(block Mod 256)
                        sendbuf(15) = CByte(block \ 256)
                    Else
                        sendbuf(0) = 12
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 2                                                  ' 2 Datenbytes
                        sendbuf(9) = CByte(block Mod 256)
                        sendbuf(10) = CByte(block \ 256)
                    End If
                Else
                    ' Devices outside the OEM/ACM group take the block as one byte, with the same
                    ' CByte range limit.
                    If IsHandheld Then
                        Crypto_Handheld = True
                        sendbuf(0) = 16
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = HandheldTyp                                                ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                               ' Seriennummer des Handhelds
                        sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                        sendbuf(8) = 6                                                          ' 6 Datenbytes
                        sendbuf(9) = DeviceTyp                                                  ' DeviceTyp
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                                ' Seriennummer Anlageneinheit
                        sendbuf(14) = CByte(block)
                    Else
                        sendbuf(0) = 11
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                        sendbuf(8) = 1                                                          ' 1 Datenbyte
                        sendbuf(9) = CByte(block)
                    End If
                End If

            Case "X"                                                                    '   Setup lesen = Handheld
                sendbuf(0) = 10                                                         ' Laenge schreiben
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 0                                                          ' Anzahl Datenbytes

            Case "Y"                                                                    '   Setup lesen = Handheld
                sendbuf(0) = 11                                                         ' Laenge schreiben
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 1                                                          ' Anzahl Datenbytes
                sendbuf(9) = CByte(block)

            Case "Z"                                                                    ' eigenes Produkt löschen
                If IsAcmDevice Then
                    ' The block byte at 9 comes before the data, so n = 1 + Eprom_dLen.
                    sendbuf(0) = 11 + Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 1 + Eprom_dLen                                         ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(9) = CByte(block)
                    Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)                ' Datenblock mit Prüfziffer abstellen
                Else
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 0                                                      ' keine Datenbytes
                End If

                ' --------------------------------------------------------------------------------------------------------------------
            Case Chr(193)                                                               ' lesen * Hauptschrankennummer zum Dongle schicken 
                ' ACM3 pages of 20 records × 5 bytes with a 1-based block, the same scheme as "G".
                If IsAcm3Device Then
                    '---neue Berechtigung-lesen-----------
                    max_Datensaetze_pro_block = 20
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    laenge = anzahl * 5
                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge
                    index = 9
                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(index) = xKeyBuf(xdev, i).tTyp
                        index = index + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                        index = index + 4
                    Next i
                Else
                    ' Otherwise the block goes out as a 16-bit value, low byte first.
                    sendbuf(0) = 12
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 2
                    sendbuf(9) = CByte(block Mod 256)
                    sendbuf(10) = CByte(block \ 256)
                End If

            Case Chr(194)                                                               ' lesen # Zweitschrankennummer zum Dongle schicken 
                If IsAcm3Device Then

                    max_Datensaetze_pro_block = 20
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    laenge = anzahl * 5

                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge
                    index = 9
                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(index) = xKeyBuf(xdev, i).tTyp
                        index = index + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                        index = index + 4
                    Next i
                Else
                    ' Here the fallback sends the block as one byte.
                    sendbuf(0) = 11
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 1
                    sendbuf(9) = CByte(block)
                End If

            Case Chr(195)                                                               ' schreiben $ Datum und Zeit eintragen
                If IsAcm3Device Then
                    ' ACM3 takes no data bytes; other devices get the caller's Eprom data.
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 0
                Else
                    sendbuf(0) = 10 + Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                 ' Datenblock mit Prüfziffer abstellen
                End If

            Case Chr(196)                                                               ' lesen % Detailierte Monatsberichtspositionen
                If IsAcm3Device Then
                    ' Three data bytes: the record count 20 at 9, then the start index as 16 bits
                    ' at 10-11.
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 3
                    ' block is a 0-based page here. Block 13 gives start 260, sent as 4, 1.
                    idx = block * 20
                    sendbuf(9) = 20                                                     ' Anzahl
                    sendbuf(10) = CByte(idx Mod 256)                                    '
                    sendbuf(11) = CByte(idx \ 256)                                      ' Startnr.

                Else
                    ' ISDN_TA codiert senden ---------------------------------
                    max_Datensaetze_pro_block = 20
                    ' A 1-based page of up to 20 records × 9 bytes: type, number, time zone and
                    ' status bytes 2-4. With the handheld prefix, a full page gives 185 data bytes
                    ' and L = 195.
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    laenge = anzahl * 9
                    ' This branch always wraps the frame for the handheld and uses its key, even
                    ' when IsHandheld is False.
                    Crypto_Handheld = True
                    laenge = laenge + 5
                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = HandheldTyp                                            ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                           ' Seriennummer des Handhelds
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge                                                 ' Anzahl Datenbytes
                    sendbuf(9) = DeviceTyp                                              ' DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                            ' Seriennummer Anlageneinheit
                    index = 14
                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(index) = xKeyBuf(xdev, i).tTyp
                        index = index + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                        index = index + 4
                        sendbuf(index) = xKeyBuf(xdev, i).zzone
                        index = index + 1
                        sendbuf(index) = xKeyBuf(xdev, i).sByte2
                        index = index + 1
                        sendbuf(index) = xKeyBuf(xdev, i).sByte3
                        index = index + 1
                        sendbuf(index) = xKeyBuf(xdev, i).sByte4
                        index = index + 1
                    Next i
                    ' ISDN_TA codiert senden ---------------------------------
                End If

            Case Chr(197)                                                               ' lesen & Code zur Änderung Ausleseadresse
                If IsAcm3Device Then
                    ' isacm3c is True only when DeviceTyp equals TYP_PTG_ACM3C, and it is passed
                    ' on to each Insert_IndexNr2 call.
                    isacm3c = (DeviceTyp = TYP_PTG_ACM3C)
                    ' The page size is 50 records. Each record is two bytes, so laenge =
                    ' anzahl * 2.
                    max_Datensaetze_pro_block = 50
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    laenge = anzahl * 2

                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge
                    index = 9
                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        Insert_IndexNr2(xKeyBuf(xdev, i).tNum, index, sendbuf, isacm3c)
                        index = index + 2
                    Next i
                Else
                    ' Otherwise the block goes out as 16 bits, low byte first.
                    sendbuf(0) = 12
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 2
                    sendbuf(9) = CByte(block Mod 256)
                    sendbuf(10) = CByte(block \ 256)
                End If

            Case Chr(198)                                                               ' auf CMM Stationstestsperre lesen
                If IsOemDevice Or IsAcmDevice = True Then
                    If IsHandheld Then
                        ' Despite IsHandheld, the frame is addressed to the device and
                        ' Crypto_Handheld is not set. SPS_ConfigNr at 9 shifts the count to 10,
                        ' the two-byte address to 11-12 and the data to 13.
                        sendbuf(0) = 14 + Eprom_dLen                                    ' Eprom_dLen hier nur für BATRON/LOXAE
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 4 + Eprom_dLen                                     ' Eprom_dLen hier nur für BATRON/LOXAE
                        sendbuf(9) = SPS_ConfigNr                                       ' E2PROM-Konfiguratinsnummer eintragen
                        sendbuf(10) = Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                        Insert_EpromAdr2(11, sendbuf)                                   ' Eppromadresse in Puffer abstellen
                        Insert_BufArray(13, Eprom_dLen, Eprom_dBuf, sendbuf)            ' Datenblock mit Prüfziffer abstellen
                    Else
                        ' Without the configuration number, every field sits one byte lower and n
                        ' = 3 + Eprom_dLen.
                        sendbuf(0) = 13 + Eprom_dLen                                    ' Eprom_dLen hier nur für BATRON/LOXAE
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 3 + Eprom_dLen                                     ' Eprom_dLen hier nur für BATRON/LOXAE
                        sendbuf(9) = Eprom_dLen                                         ' Eprom_dLen hier nur für BATRON/LOXAE
                        Insert_EpromAdr2(10, sendbuf)                                   ' Eppromadresse in Puffer abstellen
                        Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)            ' Datenblock mit Prüfziffer abstellen
                    End If
                Else
                    sendbuf(0) = 10 + Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                 ' Datenblock mit Prüfziffer abstellen
                End If

            Case Chr(199)                                                               ' auf CMM Stationstestsperre
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 0
                Else
                    If IsOemDevice And IsHandheld Then
                        ' An OEM handheld gets the wrapper: target type and serial at 9-13 and
                        ' data from 14, so n = 5 + Eprom_dLen.
                        Crypto_Handheld = True
                        sendbuf(0) = 15 + Eprom_dLen
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = HandheldTyp                                        ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                       ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 5 + Eprom_dLen                                     ' Eprom_dLen hier nur für BATRON/LOXAE
                        sendbuf(9) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                        ' Seriennummer der E-Box
                        Insert_BufArray(14, Eprom_dLen, Eprom_dBuf, sendbuf)            ' Datenblock mit Prüfziffer abstellen
                    Else
                        sendbuf(0) = 10 + Eprom_dLen                                    ' Eprom_dLen hier nur für BATRON/LOXAE
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = Eprom_dLen                                         ' Eprom_dLen hier nur für BATRON/LOXAE
                        Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)             ' Datenblock mit Prüfziffer abstellen
                    End If

                End If

            Case Chr(200)                                                               ' auf CMM Repeater
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenblock mit Prüfziffer abstellen

            Case Chr(201)                                                               ' auf CMM Repeater lesen
                sendbuf(0) = 10                                                         ' Laenge lesen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 0                                                          ' werden keine Datenbytes

            Case Chr(202)                                                               ' lesen TA Rufnummer
                If IsAcm3Device Then
                    sendbuf(0) = 11
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 1
                    ' Sends exactly one byte from Eprom_dBuf whatever Eprom_dLen is, so L is fixed
                    ' at 11.
                    Insert_BufArray(9, 1, Eprom_dBuf, sendbuf)                          ' Datenblock mit Prüfziffer abstellen
                Else
                    ' Count, two-byte address and data, so n = 3 + Eprom_dLen.
                    sendbuf(0) = 13 + Eprom_dLen                                        ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 3 + Eprom_dLen                                         ' Eprom_dLen hier nur für BATRON/LOXAE
                    sendbuf(9) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_EpromAdr2(10, sendbuf)                                       ' Eppromadresse in Puffer abstellen
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)                ' Datenblock mit Prüfziffer abstellen
                End If

            Case Chr(203)                                                               ' lesen TA Rufnummer
                If IsAcm3Device Then
                    sendbuf(0) = 10
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 0
                Else
                    ' Fixed 13: count and two-byte address only, with no data block.
                    sendbuf(0) = 13
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 3
                    sendbuf(9) = Eprom_dLen                                             ' Eprom_dLen hier nur für BATRON/LOXAE
                    Insert_EpromAdr2(10, sendbuf)                                       ' Eppromadresse in Puffer abstellen
                End If


            Case Chr(204)                                                               ' schreiben TA Rufnummer
                sendbuf(0) = 11
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 1
                sendbuf(9) = CByte(block)

            Case Chr(205)                                                               ' schreiben Name der Protokolldatei (8Byte)
                If IsAcm3Device Then
                    ' ACM3 sends the caller's data as it is; for any length, L = 10 + Eprom_dLen.
                    laenge = Eprom_dLen
                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge
                    Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                  ' setzt namen der Protokolldatei (8byte)

                Else
                    ' Otherwise a 1-based page of 20 records × 5 bytes, the same scheme as "G".
                    max_Datensaetze_pro_block = 20
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    laenge = anzahl * 5

                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge
                    index = 9
                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(index) = xKeyBuf(xdev, i).tTyp
                        index = index + 1
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, index, sendbuf)
                        index = index + 4
                    Next i
                End If

            Case Chr(206)                                                               ' create Protokoll file (LoxAE)
                sendbuf(0) = 10
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 0

            Case Chr(207)
                If IsAcm3Device Then
                    isacm3c = (DeviceTyp = TYP_PTG_ACM3C)
                    max_Datensaetze_pro_block = 20
                    anzahl = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                    If anzahl > max_Datensaetze_pro_block Then anzahl = max_Datensaetze_pro_block
                    ' Five bytes per record: two-byte index from Insert_IndexNr2, sByte1, sByte4
                    ' and the time zone.
                    laenge = anzahl * 5

                    sendbuf(0) = 10 + laenge
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = laenge
                    index = 9
                    vanf = (block - 1) * max_Datensaetze_pro_block + 1                  '
                    vend = (block - 1) * max_Datensaetze_pro_block + _
                           max_Datensaetze_pro_block                                    '
                    For i = vanf To vend
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        Insert_IndexNr2(xKeyBuf(xdev, i).tNum, index, sendbuf, isacm3c)
                        index = index + 2
                        sendbuf(index) = xKeyBuf(xdev, i).sByte1
                        index = index + 1
                        sendbuf(index) = xKeyBuf(xdev, i).sByte4
                        index = index + 1
                        sendbuf(index) = xKeyBuf(xdev, i).zzone
                        index = index + 1
                    Next i
                Else
                    sendbuf(0) = 11
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 1
                    sendbuf(9) = CByte(block)
                End If

            Case Chr(208)                                                               ' Feiertagsdaten schreiben
                Select Case DeviceTyp
                    ' Device types 4 and 5 take only the block as one byte.
                    Case 4, 5                                                           ' (4, 5)
                        sendbuf(0) = 11
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = 1
                        sendbuf(9) = CByte(block)
                    Case Else
                        max_Datensaetze_pro_block = 30
                        ' Caps the class field at 30, so the reduced count stays for later
                        ' commands.
                        If xFTagCnt > max_Datensaetze_pro_block Then xFTagCnt = max_Datensaetze_pro_block
                        ' ACM3 entries are 3 bytes because jhdrt is left out and nothing replaces
                        ' it, unlike "K", which pads ACM3 entries to 4. At most 120 data bytes, L
                        ' = 130.
                        If IsAcm3Device Then
                            laenge = xFTagCnt * 3
                        Else
                            laenge = xFTagCnt * 4
                        End If
                        sendbuf(0) = 10 + laenge
                        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                            ' Testmodus Trenner aus (Funktion 13)
                        sendbuf(2) = DeviceTyp                                          ' Empfänger: SendeEinheit bzw. Handhelt
                        Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                         ' Seriennummer der E-Box
                        sendbuf(7) = Asc(cmd)                                           ' Funktionsnummer
                        sendbuf(8) = laenge
                        index = 9
                        ' Entries start at index 1 of xFTagBuf, and the loop ends after xFTagCnt
                        ' entries.
                        For i = 1 To max_Datensaetze_pro_block
                            If i > xFTagCnt Then Exit For
                            sendbuf(index) = xFTagBuf(i).xtag                           ' Feiertag (1-31), bzw. (0)
                            index = index + 1
                            sendbuf(index) = xFTagBuf(i).monat                          ' Feiertag, Monat (1-12)
                            index = index + 1
                            If IsAcm3Device Then
                            Else
                                sendbuf(index) = xFTagBuf(i).jhdrt                          ' Feiertag, laufender 2er Tag (1-182)
                                index = index + 1
                            End If
                            sendbuf(index) = xFTagBuf(i).jahr                           ' Feiertag, Jahr (00-99)
                            index = index + 1
                        Next

                End Select

            Case Chr(209)                                                               ' lesen Ñ (SVN-Odertyp 50 und Hotelsystem)
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     '

            Case Chr(210)                                                               ' lesen Ò Namen Protokolldatei (8Byte)
                sendbuf(0) = 11
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 1
                sendbuf(9) = CByte(block)

            Case Chr(211)                                                               ' lesen Ó nur bei Eobxw und Überwachen 
                If IsHandheld Then
                    ' 20 = 10 + 10: target type and serial at 9-13, AnlagenTyp at 14 and
                    ' AnlagenSNr at 15-18. The handheld key flag for this command is set after the
                    ' Select, on both transport paths.
                    sendbuf(0) = 20                                                     ' 
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = HandheldTyp                                            ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(HandheldSNr, 3, sendbuf)                           ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 10                                                     ' Anzahl Datenbytes
                    sendbuf(9) = DeviceTyp                                              ' DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 10, sendbuf)                            ' Seriennummer Anlageneinheit
                    sendbuf(14) = AnlagenTyp
                    Insert_DeviceSNr(AnlagenSNr, 15, sendbuf)                           ' 15 - 18
                Else
                    sendbuf(0) = 10                                                     ' Laenge schreiben
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                ' Testmodus Trenner aus (Funktion 13)
                    sendbuf(2) = DeviceTyp                                              ' Empfänger: SendeEinheit bzw. Handhelt
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                             ' Seriennummer der E-Box
                    sendbuf(7) = Asc(cmd)                                               ' Funktionsnummer
                    sendbuf(8) = 0                                                      ' keine Datenbytes
                End If

            Case Chr(212)                                                               ' schreiben Ô (SVN-Odertyp 50 und Hotelsystem)
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenblock mit Prüfziffer abstellen

            Case Chr(213)                                                               ' schreiben Õ (SVN-Odertyp 50 und Hotelsystem) 
                sendbuf(0) = 10 + Eprom_dLen                                            ' Eprom_dLen hier nur für BATRON/LOXAE
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = Eprom_dLen                                                 ' Eprom_dLen hier nur für BATRON/LOXAE
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)                     ' Datenblock mit Prüfziffer abstellen

            Case Chr(214)                                                               ' lesen Ö (SVN-Tiefe der Protokollierung)
                sendbuf(0) = 11
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = 1
                sendbuf(9) = CByte(block)

            Case Chr(215)                                                               ' Ö schreiben
                sendbuf(0) = 10 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                sendbuf(2) = DeviceTyp
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                sendbuf(7) = Asc(cmd)
                sendbuf(8) = Eprom_dLen
                Insert_BufArray(9, Eprom_dLen, Eprom_dBuf, sendbuf)

            Case Chr(216)                                                               ' lesen Ø (SVN-Funktionen in Filter übertragen)
                ' The block byte at 9 comes before the data, so n = 1 + Eprom_dLen.
                sendbuf(0) = 11 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 1 + Eprom_dLen
                sendbuf(9) = CByte(block)
                Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)                    ' Datenblock mit Prüfziffer abstellen

            Case Chr(217)                                                               ' lesen Ù Zylindersummer von XX
                sendbuf(0) = 13
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 3                                                          ' Anzahl Datenbytes
                ' Start index for pages of 28. Block 10 gives 280, sent as 24, 1 after the count
                ' byte 28.
                idx = block * 28
                sendbuf(9) = 28
                sendbuf(10) = CByte(idx Mod 256)
                sendbuf(11) = CByte(idx \ 256)

            Case Chr(218)                                                               ' lesen Ú (SVN-Menü-Text)
                ' The same block byte plus data layout as Chr(216).
                sendbuf(0) = 11 + Eprom_dLen
                sendbuf(1) = BI_CMD_TESTMODE_STG_OFF                                    ' Testmodus Trenner aus (Funktion 13)
                sendbuf(2) = DeviceTyp                                                  ' Empfänger: SendeEinheit bzw. Handhelt
                Insert_DeviceSNr(DeviceSNr, 3, sendbuf)                                 ' Seriennummer der E-Box
                sendbuf(7) = Asc(cmd)                                                   ' Funktionsnummer
                sendbuf(8) = 1 + Eprom_dLen
                sendbuf(9) = CByte(block)
                Insert_BufArray(10, Eprom_dLen, Eprom_dBuf, sendbuf)                    ' 
                '==================================================
            Case Else                                                                   ' Keine Funktion definiert
                ' Any cmd without a matching Case label ends up here, including an empty string.
                RaiseError(100, "DALBEVIO.Build_Command() - Command: '" & cmd & "' not found")
        End Select
        '*-------------------------------------------------------------------------------*
        '*	Sendeinfo für Butler und IR verändern					                    *
        '*-------------------------------------------------------------------------------*
        If (IsOemDevice Or IsAcmDevice) And UseIRDongle And Not IsTCP Then
            ' Moves bytes 7 through L up by five places, starting with the highest. Copying upward
            ' from 7 would overwrite byte 12 before it is moved and repeat bytes 7 to 11 through
            ' the whole frame. Bytes 0 to 6 stay where they are, and bytes 7 to 11 are then
            ' refilled with a type byte and a four-byte serial. For L = 10 the command byte ends
            ' up at 12 and the data count at 13.
            For i = sendbuf(0) To 7 Step -1
                sendbuf(i + 5) = sendbuf(i)
            Next
            ' Chooses the inserted type and serial. A handheld on Chr(211) gets AnlagenTyp with
            ' serial -1 and the handheld key. Any other handheld gets AnlagenTyp and AnlagenSNr.
            ' "N" with HandheldSNr -1 gets the handheld pair. Everything else gets type &H8 with
            ' AnlagenSNr.
            If IsHandheld And cmd = Chr(211) Then
                sendbuf(7) = AnlagenTyp
                Insert_DeviceSNr(-1, 8, sendbuf)
                Crypto_Handheld = True
            ElseIf IsHandheld Then
                sendbuf(7) = AnlagenTyp
                Insert_DeviceSNr(AnlagenSNr, 8, sendbuf)
            ElseIf HandheldSNr = -1 And cmd = "N" Then
                sendbuf(7) = HandheldTyp
                Insert_DeviceSNr(HandheldSNr, 8, sendbuf)
            Else
                sendbuf(7) = &H8
                Insert_DeviceSNr(AnlagenSNr, 8, sendbuf)
            End If
            ' L grows by the five inserted bytes, so the checksum and CR land after the shifted
            ' data. A 10-byte frame becomes 15, with the checksum at 14.
            sendbuf(0) = sendbuf(0) + 5
            ' The start offset handed to Crypto moves by the same five bytes, from 6 to 11.
            cryptOfs = 11
        Else
            If IsHandheld Then
                ' On the direct path, Chr(211) for a handheld also switches to the handheld key,
                ' matching the IR path.
                If cmd = Chr(211) Then Crypto_Handheld = True
            End If
            ' Without the inserted header, the start offset handed to Crypto is 6.
            cryptOfs = 6
        End If
        '*-------------------------------------------------------------------------------*
        '*	Checksumme schreiben und zur Übertragung codieren				            *
        '*-------------------------------------------------------------------------------*
        pruefsumme = 0
        ' Sums from the receiver type at byte 2 up to the last data byte at L-2. The length byte
        ' and the function code at byte 1 are not part of the sum. For a 10-byte frame this covers
        ' bytes 2 to 8; after the IR shift it covers bytes 2 to 13 of a 15-byte frame.
        For i = 2 To sendbuf(0) - 2
            pruefsumme = pruefsumme + sendbuf(i)
        Next
        ' Only the low eight bits are stored, so a sum of 700 writes 188. The Integer sum stays
        ' far from overflow, since even 255 bytes of 255 add up to only 65025.
        sendbuf(sendbuf(0) - 1) = CByte(pruefsumme And 255)
        ' The CR at index L ends the frame, so the buffer holds L + 1 bytes counted from index 0.
        ' The checksum written just above must sit directly before it.
        sendbuf(sendbuf(0)) = &HD                                                       ' CR schreiben
        ' Crypto_Handheld selects the key pair: the handheld type and serial when it is set,
        ' otherwise the target device's pair. Only the "O" branch assigns it from IsHandheld.
        ' Every other path only ever sets it True, so the value it had on entry carries through
        ' for commands that leave it alone.
        If Crypto_Handheld Then
            Crypto(HandheldTyp, HandheldSNr, sendbuf, sendbufX, cryptOfs)                ' sende(2:Relais)Puffer codieren
        Else
            Crypto(DeviceTyp, DeviceSNr, sendbuf, sendbufX, cryptOfs)
        End If

    End Sub

#End Region

End Class
