Option Compare Text
Option Explicit On
Partial Public Class dalbevio

#Region "Constants and Declarations"
    Private Const TYP_THEKLA_F As Integer = &HCF


    Private Const WAIT_OK As Integer = 2000

#End Region

#Region "helper functions"
    ' Strang Prüfsumme-16 nach M16C (16-Bit) für eine Bytefolge (Array) berechnen

    ''' <summary>
    ''' Builds a test frame in sendbuf: length, test-mode code, command, data length, data, checksum
    ''' and CR. It also returns the device wait time in ms through xwait.
    ''' </summary>
    Private Sub Build_PRO_TestCmd(ByVal cmd As String, ByRef xwait As Integer)
        Array.Clear(sendbuf, 0, sendbuf.Length)

        Dim crc16 As Short
        Dim sHi As Byte
        Dim sLo As Byte
        Dim i As Integer
        Dim xcmdCnt As Integer
        Dim sbuf As String

        ' Ermitteln der Wartezeit
        Select Case cmd
            Case "B"   ' Statusmitteilung anfordern
                xwait = WAIT_OK
            Case "F"   ' Adresse holen
                xwait = Eprom_dBuf(1) * 15 + 600
            Case "G"   ' Initialisierung starten
                xwait = 2400
            Case "K"   ' DAC Abgleich
                ' Bytes 1 and 2 of Eprom_dBuf form a 16-bit extra wait. For example, 1 and 3 give
                ' 256 + 3 + 2000 = 2259 ms. Eprom_dBuf must be filled before the call.
                xwait = Eprom_dBuf(1) * 256 + Eprom_dBuf(2) + WAIT_OK
            Case "L"   '  Speicherung des Potentiometerwertes
                xwait = WAIT_OK
            Case "M"   '  Masseschluß abgleichen für DAC-Abgleich
                xwait = WAIT_OK
            Case "V"   '  Ponilist abarbeiten
                xwait = Eprom_dBuf(1) * 10 + 600
            Case "Z"   '  Ergebnis der Initialisierung und Kommunikation abfragen
                xwait = WAIT_OK
            Case Chr(202)   '  I2C-Device schreiben
                xwait = 8000
            Case Chr(203)   '  I2C-Device lesen
                xwait = Eprom_dBuf(1) * 10 + 600
            Case Chr(205)   '  SPI-Datenaustausch mit Address
                xwait = Eprom_dBuf(1) * 20 + 1900   '1900 msec minimum waittime
            Case Else
                ' Für alle Comandos
                xwait = 600                 ' 600ms
        End Select

        ' Option Compare Text makes these matches case-insensitive, but Asc(cmd) still writes the
        ' caller's exact character.
        Select Case cmd
            Case "A"   '  Programmversion abfragen
                GoTo Command6Len
            Case "B"   '  Statusmitteilung anfordern
                GoTo Command6Len
            Case "C"   '  Programm starten
                GoTo Command6Len
            Case "D"   '  Programm Disconnekt
                GoTo Command6Len
            Case "E"   '  Adresse holen
                GoTo Command6Len
            Case "G"   '  Initialisierung starten
                GoTo Command6Len
            Case "I"   '  Keine Funktion implementiert!
                GoTo Command6Len
            Case "J"   '  Vorwiderstand einlesen und berechnen
                GoTo Command6Len
            Case "L"   '  Speicherung des Potentiometerwertes
                GoTo Command6Len
            Case "M"   '  Masseschluß abgleichen für DAC-Abgleich
                GoTo Command6Len
            Case "O"   '  Rückgabe aktueller Wert ACB, ADA
                GoTo Command6Len
            Case "Q"   '  Rückgabe aktueller Wert des Potentiometer
                GoTo Command6Len
            Case "S"   '  Rückgabe aktuelle Temperatur des Sensors
                GoTo Command6Len
            Case "T"   '  Batteriespannung auslesen.
                GoTo Command6Len
            Case "U"
                GoTo Command6Len
            Case "X"   '  Xilinnx-CPLD aktivieren
                GoTo Command6Len
            Case "Z"   '  Ergebnis der Initialisierung und Kommunikation abfragen
                GoTo Command6Len
            Case Chr(193)   '  Verzögerung einstellen für Spannungsumschaltung
                GoTo Command6Len
            Case Chr(194)   '  ADC-Wandler einstellen für Spannungsumschaltung
                GoTo Command6Len
            Case Chr(196)   '  Schreiben des Fhex-Wertes in den EEPROM
                GoTo Command6Len
            Case Chr(197)   '  Spannung abschalten am Signal xxxx
                GoTo Command6Len
            Case Chr(199)   '  Fiso-Ausgang schalten
                GoTo Command6Len
            Case Chr(200)   '  Fhex-Ausgang schalten
                GoTo Command6Len
            Case Chr(202)   '  I2C-Device schreiben
                GoTo Command6Len
            Case Chr(206)
                GoTo Command6Len
            Case Chr(207)   '  PWM-Device einstellen
                GoTo Command6Len
            Case Chr(209)   '  Schalter eines Devices einstellen
                GoTo Command6Len
            Case Chr(210)   '  Prüfung der Schalterstellungen eines Devices auf definierten Zustand
                GoTo Command6Len
            Case Chr(211)   '  Schalterstellung eines Devices abfragen
                GoTo Command6Len
        End Select

        Select Case cmd
            Case "F"   '  Adresse einstellen
                GoTo CommandVariableLen
            Case "H"   '  Fiso einstellen und Abgleichkontrolle
                GoTo CommandVariableLen
            Case "K"   '  DAC-Abgleich
                GoTo CommandVariableLen
            Case "N"   '  Device abgleichen
                GoTo CommandVariableLen
            Case "P"   '  Stoppzeit ermitteln und ausgeben
                GoTo CommandVariableLen
            Case "R"   '  Messwerte nach Voreinstellung testen
                GoTo CommandVariableLen
            Case "V"   '  Ponilist abarbeiten
                GoTo CommandVariableLen
            Case "W"   '  Division Impulsdauerprüfung
                GoTo CommandVariableLen
            Case "Y"   '  Spannung 1 oder 2 des Moduls einstellen
                GoTo CommandVariableLen
            Case "µ"   '  Version des I2C-Devices lesen
                GoTo CommandReadVersion
            Case Chr(195)   '  Strom muss im Toleranzbereich fliessen
                GoTo CommandVariableLen
            Case Chr(198)   '  EEPROM-Daten schreiben
                GoTo CommandVariableLen
            Case Chr(201)   '  Messverstärker einstellen
                GoTo CommandVariableLen
            Case Chr(203)   '  I2C-Device lesen
                GoTo CommandVariableLen
            Case Chr(204)   '  I2C-Interfaceversion lesen
                GoTo CommandVariableLen
            Case Chr(205)   '  SPI-Datenaustausch mit Address
                GoTo CommandVariableLen
            Case Chr(208)   '  Device auslesen
                GoTo CommandVariableLen
            Case Else  'andere
                RaiseError(100, "DALBEVIO.Build_PRO_TestCmd() - Command: '" & cmd & "' not found")
                GoTo lblContinue
        End Select

Command6Len:
        sendbuf(0) = 6
        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
        sendbuf(2) = Asc(cmd)
        sendbuf(3) = 0
        GoTo lblContinue

CommandReadVersion:
        ' "µ" goes out with BI_CMD_READ_STG_VERSION in byte 2 instead of its own character code.
        sendbuf(0) = 6 + Eprom_dLen
        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
        sendbuf(2) = BI_CMD_READ_STG_VERSION
        sendbuf(3) = Eprom_dLen
        Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)
        GoTo lblContinue

CommandVariableLen:
        sendbuf(0) = 6 + Eprom_dLen
        sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
        sendbuf(2) = Asc(cmd)
        sendbuf(3) = Eprom_dLen
        Insert_BufArray(4, Eprom_dLen, Eprom_dBuf, sendbuf)

lblContinue:
        ' Prüfsumme
        ' --------
        xcmdCnt = 0
        crc16 = 0
        ' For a 6-byte frame this loop runs from 4 to 3, so it never executes and the checksum
        ' bytes stay 0. With Eprom_dLen = 3 the length byte is 9, and the loop covers only the
        ' data bytes 4..6.
        For i = 4 To sendbuf(0) - 3
            crc16 = M16C_crc16(sendbuf(i), crc16)
            xcmdCnt = xcmdCnt + 1
        Next i
        sbuf = hex0(crc16, 4)
        sHi = valHexStrB(Mid$(sbuf, 1, 2))
        sLo = valHexStrB(Mid$(sbuf, 3, 2))
        ' The checksum is stored low byte first. For example, crc16 = &H1A2B puts &H2B at length-2
        ' and &H1A at length-1.
        sendbuf(sendbuf(0) - 2) = sLo
        sendbuf(sendbuf(0) - 1) = sHi

        ' Trennzeichen
        sendbuf(sendbuf(0)) = &HD
        ' sendbufX must be at least as long as sendbuf. Build_PRO_RFCommand reads the frame from
        ' sendbufX.
        Array.Copy(sendbuf, sendbufX, sendbuf.Length)
    End Sub

    ' Integerwert als MSB/LSB in den Puffer einfügen
    Private Sub Insert_UInt16(ByVal wValue As Integer, _
                             ByVal idx As Integer, _
                             ByRef Buffer() As Byte)
        ' byte 1 of  integer number
        Buffer(idx + 0) = ((wValue \ 256) And 255)
        ' byte 2 of  integer number
        Buffer(idx + 1) = (wValue And 255)
    End Sub

    Private Sub Insert_RF_SequenceNr(ByVal idx As Integer, _
                                  ByRef Buffer() As Byte)
        ' On first use the counter starts from a random value in 0..255 and is then incremented on
        ' every call.
        If RFSequenceNr = 0 Then
            Randomize()
            RFSequenceNr = CByte(CInt(Rnd(0) * 255) And 255)
        End If
        If RFSequenceNr > 255 Then
            RFSequenceNr = 1
        Else
            RFSequenceNr = RFSequenceNr + 1
        End If
        ' A value of 256 is written as byte 0 and becomes 1 on the next call. The bytes therefore
        ' run ..., 254, 255, 0, 1, and RF_SequenceNr reports the same masked value.
        Buffer(idx) = RFSequenceNr And 255
    End Sub

    ''' <summary>
    ''' Wraps the frame from Build_PRO_Command into a radio frame. Bytes 0..11 are the header, and
    ''' the payload from sendbufX index 7 onward starts at index 12.
    ''' </summary>
    Public Sub Build_PRO_RFCommand(ByVal dTypB As Byte, _
                                   ByVal dSNrI As Integer, _
                                   ByVal bCmd As Byte, _
                                   ByVal xblock As Integer, _
                                   ByVal wSyncWord As Integer, _
                                   ByRef bSendBuf() As Byte, _
                                   ByRef RF_SequenceNr As Byte, _
                                   ByRef AES_SequenceNr As Integer, _
                                   ByRef xwait As Integer)
        Dim scmd As String
        Dim datalen As Integer
        Dim i As Integer
        Dim xblk As Integer
        Dim RF_Kanal As Byte

        scmd = Chr(bCmd)

        ' A negative block number is sent as block 0.
        If xblock < 0 Then
            xblk = 0
        Else
            xblk = xblock
        End If

        ' In test mode the method returns before writing bSendBuf or any ByRef output.
        If ProTestModeEnabled Then
            RaiseError(5, "<Testmode is not implemented.!>")
            Exit Sub
        End If

        IsTCP = True
        Build_PRO_Command(scmd, xblk, dTypB, dSNrI)
        datalen = sendbufX(0) - 7
        ' bSendBuf must hold at least 12 + datalen bytes.
        Array.Copy(sendbufX, 7, bSendBuf, 12, datalen)
        i = (datalen - 2) \ 16
        ' datalen 66..113 selects 47 and datalen 114..161 selects 63. Any other length, including
        ' short frames, selects 17.
        Select Case i
            Case 4, 5, 6
                RF_Kanal = 47
            Case 7, 8, 9
                RF_Kanal = 63 '(&H3F = 63)
            Case Else
                RF_Kanal = 17 ' (17 = &H11)
        End Select

        ' sendbuf(0) + 4 is an Integer assigned to a Byte, so sendbuf(0) above 251 raises an
        ' OverflowException.
        bSendBuf(0) = sendbuf(0) + 4
        bSendBuf(1) = 16        ' &H10
        bSendBuf(2) = 0
        Insert_RF_SequenceNr(3, bSendBuf)
        bSendBuf(4) = 32
        bSendBuf(5) = 25
        ' Payload lengths above 255 keep only their low byte here.
        bSendBuf(6) = datalen And 255
        bSendBuf(7) = 1     ' &H1
        bSendBuf(8) = RF_Kanal
        bSendBuf(9) = 0
        Insert_UInt16(wSyncWord, 10, bSendBuf)
        RF_SequenceNr = CByte(RFSequenceNr And 255)
        AES_SequenceNr = SequenceNr

        StopTimer1(1)
    End Sub

    ''' <summary>
    ''' Copies a radio reply into recvbufX and recvbuf, adds the device number to both, and returns
    ''' the text built by Build_PRO_ReturnData.
    ''' </summary>
    Public Function Build_PRO_RFReturnData(ByVal bCmd As Byte,
                                           ByVal bRecvBuf() As Byte,
                                           ByVal dataLen As Integer) As String
        Dim recvLen As Integer
        Dim elapsedMs As Integer
        Dim scmd As String
        Dim i As Integer

        ' An empty or missing reply returns "" after raising error 100.
        If bRecvBuf Is Nothing OrElse bRecvBuf.Length = 0 Then
            RaiseError(100, "DALBEVIO.Build_PRO_RFReturnData() - no receive data")
            Return ""
        End If
        recvLen = bRecvBuf(0) + 1
        ' Byte 0 counts the bytes after itself. The copy below ends at index dataLen+4 of bRecvBuf
        ' and at index dataLen+10 of recvbuf. With dataLen 20, bRecvBuf needs 25 bytes and recvbuf
        ' needs 31.
        If recvLen > bRecvBuf.Length OrElse recvLen > recvbufX.Length _
           OrElse dataLen < 0 _
           OrElse dataLen + 5 > bRecvBuf.Length _
           OrElse dataLen + 11 > recvbuf.Length Then
            RaiseError(100, "DALBEVIO.Build_PRO_RFReturnData() - invalid data length")
            Return ""
        End If
        Array.Copy(bRecvBuf, 0, recvbufX, 0, recvLen)
        Array.Copy(bRecvBuf, 1, recvbuf, 7, dataLen + 4)
        For i = 1 To 6
            recvbuf(i) = &HFF
        Next i
        ' The length byte equals the last used index. With dataLen 20 it is 30, the last byte
        ' copied, and bytes 1..6 are filled with &HFF.
        recvbuf(0) = ((10 + dataLen) And 255)

        elapsedMs = StopTimer1(2)
        Insert_DeviceSNr(elapsedMs, 251, recvbuf)
        Insert_DeviceSNr(elapsedMs, 251, recvbufX)

        IsProDevice = True
        scmd = Chr(bCmd)
        Return Build_PRO_ReturnData(scmd, dataLen)
    End Function
#End Region

End Class
