' Builds one outgoing frame for a device command in the shared sendbuf, then produces its
' transmitted form in sendbufX. The header goes in first: end index, a fixed byte, device type,
' serial number, command code, payload length and sequence number. The cmd character then picks
' the payload, taken from shared state the caller must prepare beforehand: Eprom_dBuf and
' Eprom_dLen, the key tables selected by xdev, the holiday list, the time-zone table or the clock.
' After that the frame is padded, a CRC is appended and a terminator is set. Bytes 9 up to the CRC
' are encrypted, and the result is copied into sendbufX behind the plain header.
Option Compare Text

Imports skwcomm4

Partial Public Class dalbevio
    '##############################################################################################
    Private Sub Build_PRO_Command(ByVal cmd As String, ByVal block As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer)
        ' Zeroes the whole frame so nothing from the previous command survives. Payload bytes a
        ' case does not write stay 0, and bytes beyond the terminator are 0 as well.
        Array.Clear(sendbuf, 0, sendbuf.Length)

        ' In random test mode cmd is not checked against the list below. Any character is sent as
        ' the command code, with Eprom_dBuf as the payload. The unknown-command error is never
        ' raised on this path.
        If _TestModeRandomCmd Then
            Dim dLen As Integer = Eprom_dLen
            ' sendbuf(0) is the index of the terminator byte. Nine header bytes (0 to 8) precede
            ' an encrypted span of MOD16(dLen + 4) bytes at 9 to sendbuf(0)-1. The 4 counts the
            ' two sequence bytes before the payload and the two CRC bytes after it. A fixed frame
            ' of 25 gives a span of 16 bytes.
            sendbuf(0) = 9 + MOD16(dLen + 4)
            sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
            sendbuf(2) = DeviceTyp
            ' The serial number fills bytes 3 to 6, which is why the command code goes in byte 7.
            Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
            sendbuf(7) = Asc(cmd)
            sendbuf(8) = dLen
            ' The sequence number takes bytes 9 and 10, so every payload starts at byte 11. It is
            ' the first byte included in the CRC and the encryption.
            Insert_SequenceNr2(9, sendbuf)
            Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
        Else

            ' Because of Option Compare Text this string Select Case ignores case, so a lowercase
            ' letter selects the case of its capital. Byte 7 still receives the lowercase code
            ' from Asc(cmd).
            Select Case cmd
                Case "5"
                    ' Fixed-size frames use 25 as the end index.
                    ' Their payload length in byte 8 must fit before the two checksum bytes.
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    ' Unlike the other cases, the command code byte here is the fixed value 176
                    ' rather than Asc(cmd). The payload is one byte.
                    sendbuf(7) = 176
                    sendbuf(8) = 1
                    Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = 1 'setzen   ersetzt der Tag, der bei der Elektronik dem gextern. Schlüssel zugeordnet ist
                Case "4"
                    Dim dLen As Integer = Eprom_dLen
                    ' The payload is the raw Eprom_dBuf contents. With an Eprom_dLen of 10, bytes
                    ' 11 to 20 carry data and the length byte says 10.
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "B"
                    ' Three extra bytes carry the EEPROM address ahead of the data. The data is
                    ' copied from byte 14, 3 past the address at byte 11.
                    Dim dLen As Integer = 3 + Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    ' The three address bytes are filled from state read by Insert_EpromAdr3, not
                    ' from a parameter of this method.
                    Insert_EpromAdr3(11, sendbuf)
                    Insert_BufArray(14, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "C"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    ' Four payload bytes: the requested byte count at 11, followed by the
                    ' three-byte address at 12 to 14. The frame stays fixed at 25.
                    sendbuf(8) = 4
                    Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = Eprom_dLen
                    Insert_EpromAdr3(12, sendbuf)
                Case "D"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    ' Eight payload bytes at 11 to 18: day, month, century digits, two-digit year,
                    ' weekday, hour, minute, second.
                    sendbuf(8) = 4 * 2
                    Insert_SequenceNr2(9, sendbuf)

                    Dim Zeit As String
                    Dim Datum As String
                    ' Device type 71 gets the UTC clock. It is formatted by hand as MM-DD-YYYY and
                    ' HH:MM:SS, the same layout DateString and TimeString produce, so one set of
                    ' Mid offsets below serves both branches.
                    If DeviceTyp = 71 Then
                        Dim tempTime As DateTime
                        tempTime = DateTime.UtcNow()
                        Datum = str0(tempTime.Month, 2) & "-" & str0(tempTime.Day, 2) & "-" & str0(tempTime.Year, 4)
                        Zeit = str0(tempTime.Hour, 2) & ":" & str0(tempTime.Minute, 2) & ":" & str0(tempTime.Second, 2)
                    Else
                        Datum = DateString
                        Zeit = TimeString
                    End If
                    ' The day is taken from characters 4 and 5 and the month from characters 1 and
                    ' 2, so the device receives day before month.
                    sendbuf(11) = Val(Mid(Datum, 4, 2))
                    sendbuf(12) = Val(Mid(Datum, 1, 2))
                    ' The four-digit year is split in two. Byte 13 gets its first two digits and
                    ' byte 14 its last two.
                    sendbuf(13) = Val(Mid(Datum, 7, 2))
                    sendbuf(14) = Val(Mid(Datum, 9, 2))
                    ' The weekday always comes from the local Now, in both branches. Monday is 0
                    ' and Sunday is 6.
                    sendbuf(15) = Weekday(Now, FirstDayOfWeek.Monday) - 1
                    sendbuf(16) = Val(Mid(Zeit, 1, 2))
                    sendbuf(17) = Val(Mid(Zeit, 4, 2))
                    sendbuf(18) = Val(Mid(Zeit, 7, 2))
                Case "E"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "F"
                    Dim dCnt As Integer = 5
                    ' Keys are sent five per block and block counts from 1. With 12 keys for the
                    ' device, block 3 leaves 12 - 10 = 2 keys, giving a dLen of 38. Block 1 and
                    ' block 2 are capped at 5 keys and 95 bytes.
                    Dim keysLeft As Integer = xDevKeyCntBuf(xdev) - (block - 1) * dCnt

                    If (keysLeft > dCnt) Then keysLeft = dCnt
                    Dim dLen As Integer = keysLeft * 19
                    ' Each key written below takes 1+4+1+5+5+1+1+1 = 19 bytes. The factor 19
                    ' must match that, or the length byte and the bytes written disagree. Five
                    ' keys give 95 bytes.
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx2 As Integer = 11
                    ' Walks the 1-based key indices of this block, for example 11 to 15 for block
                    ' 3. It stops early once it passes the device's key count, so the bytes
                    ' written match keysLeft.
                    For i As Integer = (block - 1) * dCnt + 1 To (block - 1) * dCnt + dCnt
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pTx2) = xKeyBuf(xdev, i).tTyp : pTx2 = pTx2 + 1 'OK41018

                        ' The key number takes four bytes, the same layout as a device serial
                        ' number.
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, pTx2, sendbuf)
                        pTx2 = pTx2 + 4
                        sendbuf(pTx2) = xKeyBuf(xdev, i).tMode : pTx2 = pTx2 + 1
                        ' Two five-byte validity fields, "from" first and then "until". The
                        ' Boolean tells PRO_Insert_Gueltig which of the two it is writing.
                        PRO_Insert_Gueltig(xKeyBuf(xdev, i).guVon, True, pTx2, sendbuf) : pTx2 = pTx2 + 5
                        PRO_Insert_Gueltig(xKeyBuf(xdev, i).guBis, False, pTx2, sendbuf) : pTx2 = pTx2 + 5
                        sendbuf(pTx2) = xKeyBuf(xdev, i).sByte1 : pTx2 = pTx2 + 1
                        sendbuf(pTx2) = xKeyBuf(xdev, i).sByte4 : pTx2 = pTx2 + 1
                        sendbuf(pTx2) = xKeyBuf(xdev, i).zzone : pTx2 = pTx2 + 1
                    Next
                Case "G"
                    Dim dCnt As Integer = 20
                    ' Twenty keys per block at five bytes each: one type byte and four number
                    ' bytes. A full block is 100 bytes. With 45 keys, block 3 holds 5 keys and 25
                    ' bytes.
                    Dim keysLeft As Integer = xDevKeyCntBuf(xdev) - (block - 1) * dCnt

                    If (keysLeft > dCnt) Then keysLeft = dCnt
                    Dim dLen As Integer = keysLeft * 5
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx2 As Integer = 11
                    For i As Integer = (block - 1) * dCnt + 1 To (block - 1) * dCnt + dCnt
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pTx2) = xKeyBuf(xdev, i).tTyp : pTx2 = pTx2 + 1 'OK41018
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, pTx2, sendbuf)
                        pTx2 = pTx2 + 4
                    Next
                Case "H"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "I"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "J"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "K"
                    Dim cntX2_Tag As Integer = 32
                    ' The shared holiday count is clamped in place. Anything that reads xFTagCnt
                    ' after this call sees at most 32.
                    If (xFTagCnt > cntX2_Tag) Then xFTagCnt = cntX2_Tag
                    ' Four bytes per holiday, so at most 32 x 4 = 128 payload bytes.
                    Dim dLen As Integer = xFTagCnt * 4
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx1 As Integer = 11
                    For i As Integer = 1 To cntX2_Tag
                        If i > xFTagCnt Then Exit For
                        sendbuf(pTx1) = xFTagBuf(i).xtag : pTx1 = pTx1 + 1 'OK41018
                        sendbuf(pTx1) = xFTagBuf(i).monat : pTx1 = pTx1 + 1
                        sendbuf(pTx1) = xFTagBuf(i).jahr : pTx1 = pTx1 + 1
                        ' The fourth byte of each holiday entry is always the constant 1.
                        sendbuf(pTx1) = 1 : pTx1 = pTx1 + 1
                    Next
                Case "L"
                    ' Zeitzonen
                    Dim dLen As Integer = 100
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    ' Here block selects the zone itself, and xZzoneBuf is indexed from 0, so
                    ' block 1 sends entry 0.
                    sendbuf(11) = xZzoneBuf(block - 1).zznr
                    Dim pTx1 As Integer = 12
                    For i As Integer = 1 To 7
                        For k As Integer = 1 To 3
                            Dim b1 As Byte = xZzoneBuf(block - 1).xtag(i).intv(k).vonZeitHH
                            Dim b2 As Byte = xZzoneBuf(block - 1).xtag(i).intv(k).vonZeitMM
                            Dim b3 As Byte = xZzoneBuf(block - 1).xtag(i).intv(k).bisZeitHH
                            Dim b4 As Byte = xZzoneBuf(block - 1).xtag(i).intv(k).bisZeitMM
                            ' An interval that is all zero is sent as all ones. After packing this
                            ' gives FF FF FF, so the device can tell an unused slot from a real
                            ' 00:00 to 00:00 interval.
                            If b1 = 0 And b2 = 0 And b3 = 0 And b4 = 0 Then
                                b1 = 255 : b2 = 255 : b3 = 255 : b4 = 255
                            End If
                            ' The two times are packed into three bytes. Byte one holds the
                            ' from-minute in bits 2-7 and bits 4-5 of the from-hour in bits 0-1.
                            ' Byte two holds the low nibble of the from-hour high and bits 1-4 of
                            ' the until-hour low. Byte three holds the until-minute in bits 0-6
                            ' and bit 0 of the until-hour in bit 7. Example: 08:30 to 17:45 gives
                            ' 120, 136, 173.
                            sendbuf(pTx1) = ((b2 And 63) * 4) + ((b1 And 48) \ 16) : pTx1 = pTx1 + 1
                            sendbuf(pTx1) = ((b3 And 30) \ 2) + ((b1 And 15) * 16) : pTx1 = pTx1 + 1
                            sendbuf(pTx1) = (b4 And 127) + ((b3 And 1) * 128) : pTx1 = pTx1 + 1
                        Next
                    Next
                    ' The same packing is repeated for the four holiday day types, filling bytes
                    ' 75 to 110.
                    For i As Integer = 1 To 4
                        For k As Integer = 1 To 3
                            Dim b1 As Byte = xZzoneBuf(block - 1).ftag(i).intv(k).vonZeitHH
                            Dim b2 As Byte = xZzoneBuf(block - 1).ftag(i).intv(k).vonZeitMM
                            Dim b3 As Byte = xZzoneBuf(block - 1).ftag(i).intv(k).bisZeitHH
                            Dim b4 As Byte = xZzoneBuf(block - 1).ftag(i).intv(k).bisZeitMM
                            If b1 = 0 And b2 = 0 And b3 = 0 And b4 = 0 Then
                                b1 = 255 : b2 = 255 : b3 = 255 : b4 = 255
                            End If
                            sendbuf(pTx1) = ((b2 And 63) * 4) + ((b1 And 48) \ 16) : pTx1 = pTx1 + 1
                            sendbuf(pTx1) = ((b3 And 30) \ 2) + ((b1 And 15) * 16) : pTx1 = pTx1 + 1
                            sendbuf(pTx1) = (b4 And 127) + ((b3 And 1) * 128) : pTx1 = pTx1 + 1
                        Next
                    Next
                Case "M" '#################### Schließpläne     OK37637
                    Dim dCnt As Integer = 20
                    Dim keysLeft As Integer = xDevKeyCntBuf(xdev) - (block - 1) * dCnt

                    If (keysLeft > dCnt) Then keysLeft = dCnt
                    ' Five bytes per key: a two-byte index, then the three settings bytes sByte1,
                    ' sByte4 and zzone. Twenty keys fill 100 bytes.
                    Dim dLen As Integer = keysLeft * 5
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx2 As Integer = 11
                    For i As Integer = (block - 1) * dCnt + 1 To (block - 1) * dCnt + dCnt
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        ' The key number is written as a two-byte index rather than the four-byte
                        ' form used by the other key commands.
                        Insert_IndexNr2(xKeyBuf(xdev, i).tNum, pTx2, sendbuf, False)
                        pTx2 = pTx2 + 2   'OK44515
                        sendbuf(pTx2) = xKeyBuf(xdev, i).sByte1 : pTx2 = pTx2 + 1 '"stg_A4" (gültig in Tagen)
                        sendbuf(pTx2) = xKeyBuf(xdev, i).sByte4 : pTx2 = pTx2 + 1 '"stg_A7" (Türventil gültig)    OK39632
                        sendbuf(pTx2) = xKeyBuf(xdev, i).zzone : pTx2 = pTx2 + 1 'OK39903
                    Next
                Case "N"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    ' The five bytes at 2 to 6, normally device type and serial, are copied from
                    ' the start of Eprom_dBuf. DeviceTyp and DeviceSNr are ignored here.
                    Insert_BufArray(2, 5, Eprom_dBuf, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    Insert_SequenceNr2(9, sendbuf)
                    ' Five payload bytes: the fixed status value 8, then AnlagenSNr in four bytes
                    ' at 12 to 15.
                    sendbuf(11) = 8 'xstatus
                    Insert_DeviceSNr(AnlagenSNr, 12, sendbuf)
                Case "O"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    ' The length byte is fixed at 4, so the fill loop below starts at byte 15
                    ' whatever Eprom_dLen is.
                    sendbuf(8) = 4
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "P"
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case "Q"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "R"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    ' Same layout as "N". This command also goes through the whole-buffer
                    ' encryption with the alternate key further down.
                    Insert_BufArray(2, 5, Eprom_dBuf, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = 8 ' xstatus
                    Insert_DeviceSNr(AnlagenSNr, 12, sendbuf)
                Case "S"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    Insert_SequenceNr2(9, sendbuf)
                    ' The start address is block x 28, stored low byte first. Block 10 gives 280,
                    ' sent as 24 and 1. The count byte at 11 is 28.
                    Dim sAdr As Integer = block * 28
                    sendbuf(11) = 28
                    sendbuf(12) = sAdr Mod 256
                    sendbuf(13) = sAdr \ 256
                Case "T"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    Insert_SequenceNr2(9, sendbuf)
                    ' Same layout as "S" with a step of 5. Block 60 gives 300, sent as 44 and 1.
                    Dim sAdr As Integer = block * 5
                    sendbuf(11) = 5
                    sendbuf(12) = sAdr Mod 256
                    sendbuf(13) = sAdr \ 256
                Case "U"
                    Dim dCnt As Integer = 20
                    ' Same five-bytes-per-key layout as "G", 20 keys per block.
                    Dim keysLeft As Integer = xDevKeyCntBuf(xdev) - (block - 1) * dCnt

                    If (keysLeft > dCnt) Then keysLeft = dCnt
                    Dim dLen As Integer = keysLeft * 5
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx2 As Integer = 11
                    For i As Integer = (block - 1) * dCnt + 1 To (block - 1) * dCnt + dCnt
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pTx2) = xKeyBuf(xdev, i).tTyp : pTx2 = pTx2 + 1 'OK41018

                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, pTx2, sendbuf)
                        pTx2 = pTx2 + 4
                    Next
                Case "V"
                    Dim dCnt As Integer = 20
                    ' Same five-bytes-per-key layout as "G", 20 keys per block.
                    Dim keysLeft As Integer = xDevKeyCntBuf(xdev) - (block - 1) * dCnt

                    If (keysLeft > dCnt) Then keysLeft = dCnt
                    Dim dLen As Integer = keysLeft * 5
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx2 As Integer = 11
                    For i As Integer = (block - 1) * dCnt + 1 To (block - 1) * dCnt + dCnt
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        sendbuf(pTx2) = xKeyBuf(xdev, i).tTyp : pTx2 = pTx2 + 1 'OK41018
                        Insert_DeviceSNr(xKeyBuf(xdev, i).tNum, pTx2, sendbuf)
                        pTx2 = pTx2 + 4
                    Next
                Case "W"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "X"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case "Y"
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 3
                    Insert_SequenceNr2(9, sendbuf)
                    ' Same layout as "S" with a step of 20. Block 13 gives 260, sent as 4 and 1.
                    Dim sAdr As Integer = block * 20
                    sendbuf(11) = 20
                    sendbuf(12) = sAdr Mod 256
                    sendbuf(13) = sAdr \ 256
                Case "Z"
                    Dim dCnt As Integer = 50
                    ' With 50 keys per block, 120 keys give 50, 50 and 20 keys for blocks 1, 2 and
                    ' 3. The last block has a dLen of 40.
                    Dim keysLeft As Integer = xDevKeyCntBuf(xdev) - (block - 1) * dCnt

                    If (keysLeft > dCnt) Then keysLeft = dCnt
                    Dim dLen As Integer = keysLeft * 2
                    ' Only the 2-byte index is sent per key, 50 keys per block.
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx2 As Integer = 11
                    For i As Integer = (block - 1) * dCnt + 1 To (block - 1) * dCnt + dCnt
                        If i > xDevKeyCntBuf(xdev) Then Exit For
                        Insert_IndexNr2(xKeyBuf(xdev, i).tNum, pTx2, sendbuf, False) : pTx2 = pTx2 + 2 'OK47083
                    Next
                Case Chr(178)
                    ' Frames with a payload length of 0 carry only the header and sequence number.
                    ' Bytes 11 to 22 become filler before the CRC at 23 and 24.
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(181) 'Service Pin 
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(182)
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(183)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(184)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(193) 'Service Modus
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(194)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(195)
                    ' One extra payload byte in front of the data holds the low byte of block.
                    ' Block 300 sends 44.
                    Dim dLen As Integer = 1 + Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = (block And 255)
                    Insert_BufArray(12, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(196)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 2
                    Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = (block And 255)
                    ' Two payload bytes: the low byte of block, then Eprom_dLen.
                    sendbuf(12) = Eprom_dLen
                Case Chr(197)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(198) 'Test Pin 
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(199)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(200)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Insert_SequenceNr2(9, sendbuf)
                    ' Only the first byte of Eprom_dBuf is sent.
                    Insert_BufArray(11, 1, Eprom_dBuf, sendbuf)
                Case Chr(201)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(202)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    ' The type and serial bytes are all set to FF instead of a specific device's
                    ' values.
                    sendbuf(2) = &HFF
                    sendbuf(3) = &HFF
                    sendbuf(4) = &HFF
                    sendbuf(5) = &HFF
                    sendbuf(6) = &HFF
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 5
                    Insert_SequenceNr2(9, sendbuf)
                    ' Five fixed payload bytes at 11 to 15, matching the length byte of 5.
                    sendbuf(11) = &H50
                    sendbuf(12) = &H69
                    sendbuf(13) = 110
                    sendbuf(14) = 103
                    sendbuf(15) = 63
                Case Chr(203) 'Reinit Chip Id von BSL
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Insert_SequenceNr2(9, sendbuf)
                    sendbuf(11) = CByte(block Mod 256) ' 0 - alle Byte auf 0 setzen und bzw 255     255(FF) nur Chip ID löschen 0xFF
                Case Chr(204)
                    ' Same layout as the other Eprom_dBuf commands, written without the local
                    ' dLen.
                    sendbuf(0) = 9 + MOD16(Eprom_dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(205)
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(206)
                    'Nur beim IDG-Chip !
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(207)
                    'Nur beim IDG-Chip !
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = Eprom_dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(208) 'Feiertage einlesen
                    Dim cntX3_Tag As Integer = 30
                    ' The shared holiday count is clamped in place to 30. At three bytes per
                    ' holiday the payload is at most 90 bytes, with no fourth constant byte as in
                    ' "K".
                    If (xFTagCnt > cntX3_Tag) Then xFTagCnt = cntX3_Tag
                    Dim dLen As Integer = xFTagCnt * 3
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Dim pTx1 As Integer = 11
                    For i As Integer = 1 To cntX3_Tag
                        If i > xFTagCnt Then Exit For
                        sendbuf(pTx1) = xFTagBuf(i).xtag : pTx1 = pTx1 + 1 'OK41018
                        sendbuf(pTx1) = xFTagBuf(i).monat : pTx1 = pTx1 + 1
                        sendbuf(pTx1) = xFTagBuf(i).jahr : pTx1 = pTx1 + 1
                    Next
                Case Chr(209)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 12
                    Insert_SequenceNr2(9, sendbuf)
                    ' Twelve bytes exactly fill a fixed 25 frame: payload 11 to 22, CRC at 23 and
                    ' 24.
                    Insert_BufArray(11, 12, Eprom_dBuf, sendbuf)
                Case Chr(210)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(211)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 1
                    Insert_SequenceNr2(9, sendbuf)
                    ' One payload byte, the low byte of block.
                    sendbuf(11) = (block And 255)
                Case Chr(212)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(213)
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(214)
                    sendbuf(0) = 25
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = 0
                    Insert_SequenceNr2(9, sendbuf)
                Case Chr(215)
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)
                Case Chr(218)
                    Dim dLen As Integer = Eprom_dLen
                    sendbuf(0) = 9 + MOD16(dLen + 4)
                    sendbuf(1) = BI_CMD_TESTMODE_STG_OFF
                    sendbuf(2) = DeviceTyp
                    Insert_DeviceSNr(DeviceSNr, 3, sendbuf)
                    sendbuf(7) = Asc(cmd)
                    sendbuf(8) = dLen
                    Insert_SequenceNr2(9, sendbuf)
                    Insert_BufArray(11, Eprom_dLen, Eprom_dBuf, sendbuf)

                Case Else
                    ' An unrecognised cmd is reported through RaiseError with code 100, naming the
                    ' command in the message.
                    RaiseError(100, "DALBEVIO.Build_PRO_Command() - Command: '" & cmd & "' not found")
            End Select
        End If

        '# fill all unused bytes
        For i As Integer = 11 + sendbuf(8) To sendbuf(0) - 3
            ' Pads from the end of the declared payload up to just before the two CRC bytes. For a
            ' 25 frame with payload length 1, bytes 12 to 22 get &H2D. The padding is part of the
            ' CRC and the encryption.
            sendbuf(i) = &H2D
        Next i

        ' buf has sendbuf(0) - 9 elements, the size of the encrypted span. For a 25 frame that is
        ' 16: 14 bytes from sendbuf plus 2 CRC bytes.
        Dim buf(sendbuf(0) - 10) As Byte
        Dim pTx As Integer = 0
        Dim crc As Short = 0
        Dim hexstr As String
        Dim LowByte, HighByte As Byte
        Dim aesMode As Integer

        'building the data to be encrypted in buf()

        For i As Integer = 9 To sendbuf(0) - 3
            ' The CRC starts at 0 and runs over bytes 9 to sendbuf(0)-3: sequence number, payload
            ' and filler, but not the header. The same bytes are copied into buf in order.
            crc = M16C_crc16(sendbuf(i), crc)
            buf(pTx) = sendbuf(i) : pTx = pTx + 1
        Next

        '# here we have the data before encryption in buf(). 

        hexstr = hex0(crc, 4)
        ' The CRC is split through its four-digit hex text. For &H1A2B, HighByte is &H1A and
        ' LowByte is &H2B.
        HighByte = valHexStrB(Mid(hexstr, 1, 2))
        LowByte = valHexStrB(Mid(hexstr, 3, 2))
        ' The low byte goes first. After this, pTx is the last index of buf, so a 16-element buf
        ' leaves pTx at 15.
        buf(pTx) = LowByte : pTx = pTx + 1
        buf(pTx) = HighByte
        '# Checksum added
        sendbuf(sendbuf(0) - 2) = LowByte
        ' The plain copy of the frame gets the same CRC bytes in the same order, at the two
        ' positions before the terminator.
        sendbuf(sendbuf(0) - 1) = HighByte


        ' The terminator sits at index sendbuf(0). It is outside buf and is never encrypted.
        sendbuf(sendbuf(0)) = &HD
        '# the unencrypted packet was built. 

        Select Case cmd
            ' These commands encrypt the whole buffer in one call with AES.ProKey(False) and mode
            ' 10. They ignore IsTCP and ProtectorAESKey.
            Case "N", "O", "R", Chr(202), Chr(218)
                ' encrypt whole buffer like (TypeII keys)
                AES.Encrypt4(buf, AES.ProKey(False), 10)

            Case Else
                ' Encrypt each 16 byte block 

                aesMode = 2  '# low-level-ack to be expected in response
                If (IsTCP = True) Then
                    aesMode = 10  '# final-ack to be expected in response
                End If
                ' A 25 frame gives pTx 15, so its single 16-byte block is encrypted in one call.
                If pTx < 16 Then

                    AES.Encrypt4(buf, ProtectorAESKey, aesMode)
                Else
                    ' Each pass copies 16 bytes starting at i, so the buffer length must be a
                    ' multiple of 16. pTx is the last index, not the count: 32 bytes give pTx = 31
                    ' and chunks at 0 and 16. Every chunk is encrypted on its own with the same
                    ' key and aesMode.
                    For i As Integer = 0 To pTx Step 16
                        ' Each chunk is copied out, encrypted through TempBuf and copied back into
                        ' the same position in buf.
                        Dim TempBuf(15) As Byte
                        For g As Integer = 0 To 15
                            TempBuf(g) = buf(i + g)
                        Next

                        AES.Encrypt4(TempBuf, ProtectorAESKey, aesMode)

                        For g As Integer = 0 To 15
                            buf(i + g) = TempBuf(g)
                        Next

                    Next


                End If

        End Select

        ' sendbufX receives the transmitted form. sendbuf keeps the unencrypted frame, plain CRC
        ' included.
        Array.Clear(sendbufX, 0, sendbufX.Length)
        ' Bytes 0 to 8, which hold the end index, type, serial, command code and length, travel
        ' unencrypted.
        For i As Integer = 0 To 8
            sendbufX(i) = sendbuf(i)
        Next
        Dim pRx As Integer = 0
        ' Copies the encrypted span from buf, including the encrypted CRC bytes, into positions 9
        ' to sendbuf(0)-1.
        For i As Integer = 9 To sendbuf(0) - 1
            sendbufX(i) = buf(pRx) : pRx = pRx + 1
        Next
        ' sendbufX(0) was copied from sendbuf(0) above, so the terminator lands at the same index
        ' in both buffers.
        sendbufX(sendbufX(0)) = sendbuf(sendbuf(0))

        '# crc bytes already inside buffer

    End Sub

End Class
