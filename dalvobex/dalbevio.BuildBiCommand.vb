' Builds one outgoing command frame. The cmd code picks a case, which sets the command byte
' returned through BI_Cmd and fills the shared sendbufX buffer (used 1-based) and its length
' sendbufXLen. Each call first resets BI_Cmd to 255, clears the buffer and sets the length to 0,
' so any byte a case leaves unset goes out as zero. Most write and clear cases emit 4-byte records
' of address low, address high, value and a zero byte, and step the address pair with IncrLoHi. In
' those record cases BI_Cmd 9 carries records with values and BI_Cmd 8 carries records whose
' values stay zero. Input comes from class-level state: Eprom_dLen and Eprom_dBuf (staged through
' the sendbuf scratch array), and the key, holiday-date and zone tables; block acts as a selector,
' page number or zone slot depending on the case.
Option Compare Text
Option Strict Off
Option Explicit On 

Partial Public Class dalbevio

    ''' <summary>
    ''' Returns the command byte through BI_Cmd and leaves the payload in sendbufX and sendbufXLen.
    ''' DeviceSNr is read only by case "M". With Option Compare Text in force, the Select Case
    ''' matches letter codes without regard to case, so "b" selects the same branch as "B".
    ''' </summary>
    Private Sub Build_BI_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer, ByRef BI_Cmd As Byte)
        Dim sDate As String
        Dim sTime As String
        Dim loByte As Byte
        Dim tagByte As Byte
        Dim monatByte As Byte
        Dim k As Integer
        Dim hiByte As Byte
        Dim Year As Byte
        Dim idglow As Byte
        Dim idghigh As Byte
        Dim varTmp As Integer
        Dim varTmp2 As Integer
        Dim idx As Integer
        Dim n As Integer
        Dim iv As Integer
        Dim maxCnt As Integer
        Dim tagCnt As Integer
        Dim max_Datensaetze_pro_block As Integer
        Dim id2low As Byte
        Dim id2high As Byte
        Dim sumbyte As Integer
        Dim vonHH As Byte
        Dim vonmin As Byte
        Dim bisHH As Byte
        Dim bismin As Byte

        ' 255 is the default command byte. Case "Q" never assigns BI_Cmd, so it sends 255.
        BI_Cmd = 255
        sendbufXLen = 0
        ' Cases "0", "R" and "U" rely on this clear for their all-zero payloads. Record cases that
        ' set only the address bytes, such as "N", rely on it for their zero values.
        Array.Clear(sendbufX, 0, sendbufX.Length)

        Select Case cmd

            Case "0"
                ' BI_Reader_Tests_on ####################################
                BI_Cmd = 21
                sendbufXLen = 4

            Case "1"
                ' BI_Reader_Tests_off ####################################
                sendbufXLen = 4
                ' block only chooses between the storage and reader variants. Both variants send
                ' four zero bytes.
                If block = BI_CMD_TESTMODE_STG_OFF Then
                    BI_Cmd = BI_CMD_TESTMODE_STG_OFF
                Else
                    BI_Cmd = BI_CMD_TESTMODE_RDR_OFF
                End If

            Case "2"
                ' BI_Reader_Tests_on ####################################
                sendbufXLen = 4

                ' In both branches, block decides which fixed 4-byte pattern fills bytes 1 to 4.
                If block = BI_CMD_TESTMODE_STG_ON Then
                    BI_Cmd = BI_CMD_TESTMODE_STG_ON
                    sendbufX(1) = &HBA
                    sendbufX(2) = &H24
                    sendbufX(3) = &H4D
                    sendbufX(4) = &H58
                Else
                    BI_Cmd = BI_CMD_TESTMODE_RDR_ON
                    sendbufX(1) = BI_CMD_TESTMODE_RDR_ON
                    sendbufX(2) = BI_CMD_TESTMODE_RDR_ON
                    sendbufX(3) = &HAB
                    sendbufX(4) = &HCD
                End If

            Case "3"
                ' Read object data ####################################
                BI_Cmd = BI_CMD_READ_IDG_PRODDATA
                sendbufXLen = 8
                ' Builds two 4-byte records, marked by selectors 1 and 2 in their first bytes. All
                ' other bytes are zero.
                sendbufX(1) = &H1
                sendbufX(5) = &H2

            Case "4"
                ' Write Idgine identcode ####################################
                BI_Cmd = BI_CMD_WRITE_OBJECT_ID
                sendbufXLen = 8
                ' data
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' Source bytes 1 to 5 go out in reverse order across two records that each start
                ' with block. For example, bytes 1..5 = A B C D E give record 1 = block E D C and
                ' record 2 = block B A 0.
                sendbufX(1) = block
                sendbufX(2) = sendbuf(5)
                sendbufX(3) = sendbuf(4)
                sendbufX(4) = sendbuf(3)
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                sendbufX(5) = block
                sendbufX(6) = sendbuf(2)
                sendbufX(7) = sendbuf(1)

            Case "5"
                ' Write Idgine SA-Card typ ####################################
                BI_Cmd = BI_CMD_WRITE_IDG_TYP
                sendbufXLen = 4
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' The first byte is the reader test-on constant, not block.
                sendbufX(1) = BI_CMD_TESTMODE_RDR_ON
                sendbufX(2) = sendbuf(1) ' SA-Card typ
                ' Source byte 1 is sent twice, in bytes 2 and 3. Byte 4 stays zero.
                sendbufX(3) = sendbuf(1)

            Case "6"
                ' Write Idgine SA-Object typ and cnt ####################################
                BI_Cmd = BI_CMD_WRITE_IDG_PRODDATA
                sendbufXLen = 8
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' Two records, tagged 1 and 2, carry five source bytes: bytes 1 to 3 in the first
                ' record and bytes 4 to 5 in the second.
                sendbufX(1) = &H1
                sendbufX(2) = sendbuf(1) ' SA-Object typ
                sendbufX(3) = sendbuf(2) ' SA-Object cnt
                sendbufX(4) = sendbuf(3) ' SA-Object cnt Card
                sendbufX(5) = &H2
                sendbufX(6) = sendbuf(4) ' SA-Dial
                sendbufX(7) = sendbuf(5) ' SA-Dial

            Case "9"
                ' XRam programmieren (pack)
                BI_Cmd = block
                sendbufXLen = 4
                ' The staged bytes go straight into sendbufX from index 1. The length stays 4
                ' whatever Eprom_dLen is.
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbufX)

            Case "B"
                ' Ausgänge setzen (AC PUR BR). 3*4(n*xbyte)
                BI_Cmd = 9
                ' Insert_EpromAdr2 supplies the start address. hiByte holds its high byte.
                Insert_EpromAdr2(1, sendbuf)
                loByte = sendbuf(1)
                hiByte = sendbuf(2)
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' The length is four bytes per data byte. For example, Eprom_dLen 3 gives 12, with
                ' records at indexes 1, 5 and 9. CByte requires Eprom_dLen * 4 to fit in a byte,
                ' so this case accepts at most 63 data bytes.
                sendbufXLen = CByte(Eprom_dLen * 4)
                n = 1
                ' Each record pairs the current address with the next staged byte at sendbuf(n).
                ' The address then moves on by 1.
                For idx = 1 To sendbufXLen Step 4
                    sendbufX(idx + 0) = loByte
                    sendbufX(idx + 1) = hiByte
                    sendbufX(idx + 2) = sendbuf(n)
                    sendbufX(idx + 3) = 0
                    n = n + 1
                    IncrLoHi(loByte, hiByte, 1)
                Next idx

            Case "C"
                ' Ausgänge löschen (AC PUR BR). 3*4 (n*xbyte)
                BI_Cmd = 8
                Insert_EpromAdr2(1, sendbuf)
                loByte = sendbuf(1)
                hiByte = sendbuf(2)
                ' Uses the same start address and count as "B", but no data is staged here, so
                ' every value byte is zero.
                sendbufXLen = Eprom_dLen * 4
                For idx = 1 To sendbufXLen Step 4
                    sendbufX(idx + 0) = loByte
                    sendbufX(idx + 1) = hiByte
                    sendbufX(idx + 2) = &H0
                    sendbufX(idx + 3) = &H0
                    IncrLoHi(loByte, hiByte, 1)
                Next idx

            Case "D"
                ' Reader cnts (3D)
                BI_Cmd = 9
                ' Seven consecutive addresses, starting at &H3D, each get one time field.
                n = &H3D '3D
                sendbufXLen = 28
                ' DateString has the form MM-dd-yyyy and TimeString the form HH:mm:ss. The Mid
                ' calls below pick out fields by these fixed positions.
                sDate = DateString
                sTime = TimeString

                ' The loop walks backwards from the last record. Seconds therefore land at
                ' &H3D + 0 and the year at + 6, while the year sits first in the buffer.
                For idx = sendbufXLen To 1 Step -4
                    sendbufX(idx - 3) = n
                    sendbufX(idx - 2) = &H0

                    Select Case idx
                        Case sendbufXLen - 0
                            ' Reading decimal digits as hex yields BCD. For example, second "45"
                            ' becomes &H45 (69).
                            sendbufX(idx - 1) = Val("&H" + Mid(sTime, 7, 2)) 'sec
                        Case sendbufXLen - 4
                            sendbufX(idx - 1) = Val("&H" + Mid(sTime, 4, 2)) 'min
                        Case sendbufXLen - 8
                            sendbufX(idx - 1) = Val("&H" + Mid(sTime, 1, 2)) 'hour
                        Case sendbufXLen - 12
                            ' Weekday with vbSunday returns 1 to 7. Subtracting 1 gives Sunday 0
                            ' through Saturday 6.
                            sendbufX(idx - 1) = Weekday(Now, vbSunday) - 1
                        Case sendbufXLen - 16
                            sendbufX(idx - 1) = Val("&H" + Mid(sDate, 4, 2)) 'day
                        Case sendbufXLen - 20
                            sendbufX(idx - 1) = Val("&H" + Mid(sDate, 1, 2)) 'month
                        Case sendbufXLen - 24
                            ' Positions 9 to 10 of MM-dd-yyyy are the last two year digits. For
                            ' example, 2031 becomes &H31.
                            sendbufX(idx - 1) = Val("&H" + Mid(sDate, 9, 2)) 'year
                    End Select

                    sendbufX(idx - 0) = &H0
                    n = n + 1
                Next idx

            Case "E"
                ' Reader cnts Clear (3D)
                BI_Cmd = 8
                n = &H3D '3D
                sendbufXLen = 28
                ' Zeroes the same seven addresses that "D" writes, &H3D through &H43.
                For idx = 1 To sendbufXLen Step 4
                    sendbufX(idx + 0) = n
                    sendbufX(idx + 1) = &H0
                    sendbufX(idx + 2) = &H0
                    sendbufX(idx + 3) = &H0
                    n = n + 1
                Next idx

            Case "F", "G"
                ' write alarm-keys GLOBAL.AC und CLASSIC.AC (ID0-Enable, LE KL, SN LSB, SN MSB)="xz" 4*x
                BI_Cmd = 9
                ' max_Datensaetze_pro_block is the page size: 10 keys per frame. block is 1-based,
                ' so block 2 covers keys 11 to 20.
                max_Datensaetze_pro_block = 10
                ' idx is the number of keys left for this page. For example, 23 keys with block 3
                ' gives 23 - 20 = 3 records and 12 bytes. A block past the last key gives zero or
                ' a negative length, and the loop then writes nothing.
                idx = xDevKeyCntBuf(xdev) - (block - 1) * max_Datensaetze_pro_block
                If idx > max_Datensaetze_pro_block Then idx = max_Datensaetze_pro_block
                sendbufXLen = idx * 4
                n = 1
                ' k runs over at most ten key numbers of this page. The loop stops at the first k
                ' beyond the device's key count.
                For k = (block - 1) * max_Datensaetze_pro_block + 1 To (block - 1) * max_Datensaetze_pro_block + max_Datensaetze_pro_block
                    If k <= xDevKeyCntBuf(xdev) Then
                        ' The key number is offset by 768 and split into low and high bytes. For
                        ' example, tNum 5 gives 773 = &H305, so lo &H05 and hi &H03.
                        varTmp = xKeyBuf(xdev, k).tNum + 768
                        If varTmp > 32767 Then RaiseError(100, "DALBEVIO.Build_BI_Command() - Overflow (0x" & Hex(varTmp) & ") in command: '" & cmd & "'")
                        varTmp2 = varTmp Mod 256 : loByte = varTmp2
                        varTmp2 = varTmp \ 256 : hiByte = varTmp2
                        ' "G" always sends a zero third byte. "F" packs the zone and a type code
                        ' into it.
                        If cmd = "G" Then
                            sumbyte = 0
                        Else
                            sumbyte = xKeyBuf(xdev, k).zzone
                            ' Zone 0 stays 0 and gets no type bits.
                            If sumbyte > 0 Then
                                ' Multiplying by 8 puts the zone in the upper five bits and leaves
                                ' the low three bits for the type. Zones 0 to 31 stay distinct;
                                ' zone 32 wraps to 0 but still gets its type bits.
                                sumbyte = (sumbyte * 8) Mod 256
                                ' Flag priority is &H80 (type 2), then &H40 (type 3), then
                                ' &H20 (type 4), otherwise type 1. Example: zone 3 with
                                ' &H80 gives 24 Or 2 = 26 (&H1A).
                                If (xKeyBuf(xdev, k).sByte1 And &H80) = &H80 Then
                                    sumbyte = sumbyte Or &H2
                                ElseIf (xKeyBuf(xdev, k).sByte1 And &H40) = &H40 Then
                                    sumbyte = sumbyte Or &H3
                                ElseIf (xKeyBuf(xdev, k).sByte1 And &H20) = &H20 Then
                                    sumbyte = sumbyte Or &H4
                                Else
                                    sumbyte = sumbyte Or &H1
                                End If
                            End If
                        End If
                        ' Record layout is key low, key high, zone/type byte, 0.
                        sendbufX(n) = loByte : n = n + 1
                        sendbufX(n) = hiByte : n = n + 1
                        sendbufX(n) = sumbyte : n = n + 1
                        sendbufX(n) = 0 : n = n + 1
                    Else
                        Exit For
                    End If
                Next k

            Case "H"
                ' Reset AC
                BI_Cmd = 24
                sendbufXLen = 4
                ' Fixed 4-byte pattern sent with command 24.
                sendbufX(1) = &H2A
                sendbufX(2) = &HDB
                sendbufX(3) = &HF7
                sendbufX(4) = &H58

            Case "I"
                ' Read actual Event Cnt (2Byte)
                BI_Cmd = BI_CMD_READ_EVENT
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                ' Bytes 1 to 2 form the start position and bytes 3 to 4 the target, both
                ' little-endian.
                idglow = sendbuf(1)
                idghigh = sendbuf(2)
                varTmp = idghigh * &H100 + idglow

                id2low = sendbuf(3)
                id2high = sendbuf(4)
                varTmp2 = id2high * &H100 + id2low

                ' Only with block > 0 does an equal start and target mean there is nothing to
                ' send. With block 0, equal values still give the full ten-record walk.
                If block > 0 Then
                    If varTmp = varTmp2 Then
                        sendbufXLen = 0
                        Exit Sub
                    End If
                End If

                ' Up to ten records. The walk ends early once the next position reaches the
                ' target.
                sendbufXLen = 10 * 4
                maxCnt = 28000
                For n = 1 To sendbufXLen Step 4
                    sendbufX(n + 0) = idglow
                    ' The high address byte goes out with &H80 added. After the wrap check, the
                    ' high byte is at most &H6D, so the sum fits a byte.
                    sendbufX(n + 1) = &H80 + idghigh
                    sendbufX(n + 2) = &H0
                    sendbufX(n + 3) = &H0
                    ' Positions advance in steps of 8, one step per record.
                    IncrLoHi(idglow, idghigh, 8)
                    varTmp = idghigh * &H100 + idglow
                    ' Positions wrap to 0 at 28000, so the walk can cross the end of the range
                    ' toward a smaller target.
                    If varTmp >= maxCnt Then
                        varTmp = 0
                        idglow = 0
                        idghigh = 0
                    End If
                    ' The target position itself is not sent. For example, start 100 and target
                    ' 124 give records 100, 108 and 116, and a length of 9 + 3 = 12.
                    If varTmp = varTmp2 Then
                        sendbufXLen = n + 3
                        Exit For
                    End If
                Next n

            Case "K"
                ' write crypt into alarm-keys GLOBAL.AC+ASL und ASM4"="xz" 6*x
                BI_Cmd = 9
                tagCnt = 21 ' MaxTagCnt
                ' 21 date entries times three records (day, month, year) gives 63 records and 252
                ' bytes.
                idx = tagCnt * 3 ' 31Tage * 3 Datensätze(MoJaTag)
                sendbufXLen = idx * 4 ' cnt * 4 = x
                n = 1

                ' 608 = &H260 gives lo &H60 and hi &H02. This block covers addresses 608 to 670.
                varTmp = 608 ' fixed AdrStart
                varTmp2 = varTmp Mod 256 : idglow = varTmp2
                varTmp2 = varTmp \ 256 : idghigh = varTmp2

                For idx = 1 To tagCnt
                    ' Slots beyond xFTagCnt are padded with &HFF in all three bytes.
                    If idx <= xFTagCnt Then
                        ' The stored text is read as hex, so a decimal "12" is sent as BCD &H12.
                        tagByte = Val("&H" & xFTagBuf(idx).xtag) '31Tage*3 / 1.73
                        monatByte = Val("&H" & xFTagBuf(idx).monat) '12Monate*3 / 2.73
                        Year = Val("&H" & xFTagBuf(idx).jahr) '50Jahre*3 / 1.73
                    Else
                        tagByte = &HFF
                        monatByte = &HFF
                        Year = &HFF
                    End If
                    ' 1*365erTag
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = tagByte : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                    ' 1*365erMonat
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = monatByte : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                    ' 1*365erJahr
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = Year : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                Next idx

            Case "L"
                ' write Zonestructure (XTAG,VonMin,BisMin ,VonHH,BisHH) 4*11Tage*12Monate*ZZONE = x
                BI_Cmd = 9
                idx = 84 ' 84*ZZONE
                ' 84 records per zone, from 7 days x 3 intervals x 4 time fields, give 336 bytes.
                sendbufXLen = idx * 4
                ' block is 1-based while xZzoneBuf is 0-based. The target address comes from the
                ' zone's own zznr, not from block.
                idx = xZzoneBuf(block - 1).zznr
                ' Each zone owns 84 addresses from &HED60. For example, zznr 2 gives 60852 =
                ' &HEDB4, so lo &HB4 and hi &HED.
                varTmp = (idx - 1) * 84 + &HED60 'AdrStart
                ' 63288 = &HED60 + 30 * 84, so zznr values up to 31 pass this check.
                If varTmp > 63288 Then RaiseError(100, "DALBEVIO.Build_BI_Command() - Overflow (0x" & Hex(varTmp) & ") in command: '" & cmd & "'")
                varTmp2 = varTmp Mod 256 : idglow = varTmp2
                varTmp2 = varTmp \ 256 : idghigh = varTmp2
                n = 1
                ' Day 7 is written first and fills the first 12 addresses of the zone. Days 1 to 6
                ' follow in order.
                idx = 7 'XTAG
                '12 stunden
                For iv = 1 To 3 'VON-BIS
                    vonHH = xZzoneBuf(block - 1).xtag(idx).intv(iv).vonZeitHH
                    vonmin = xZzoneBuf(block - 1).xtag(idx).intv(iv).vonZeitMM
                    bisHH = xZzoneBuf(block - 1).xtag(idx).intv(iv).bisZeitHH
                    bismin = xZzoneBuf(block - 1).xtag(idx).intv(iv).bisZeitMM
                    ' An all-zero interval counts as empty and is sent as four &HFF bytes. An
                    ' interval from 00:00 to a later end is kept.
                    If (vonHH = 0 And vonmin = 0 And bisHH = 0 And bismin = 0) Then
                        vonHH = &HFF
                        vonmin = &HFF
                        bisHH = &HFF
                        bismin = &HFF
                    ElseIf (vonHH > 23 Or vonmin > 59 Or bisHH > 23 Or bismin > 59) Then
                        vonHH = &HFF
                        vonmin = &HFF
                        bisHH = &HFF
                        bismin = &HFF
                    Else
                        ' Decimal values are sent as BCD. For example, 17:30 gives hour &H17 and
                        ' minute &H30.
                        vonHH = Val("&H" + CStr(vonHH))
                        vonmin = Val("&H" + CStr(vonmin))
                        bisHH = Val("&H" + CStr(bisHH))
                        bismin = Val("&H" + CStr(bismin))
                    End If
                    ' VonMin
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = vonmin : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)

                    ' VonHH
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = vonHH : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)

                    ' BisMin
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = bismin : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)

                    ' BisHH
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = bisHH : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                Next iv
                '24 stunden
                For idx = 1 To 6 'XTAG
                    For iv = 1 To 3 'VON-BIS
                        vonHH = xZzoneBuf(block - 1).xtag(idx).intv(iv).vonZeitHH
                        vonmin = xZzoneBuf(block - 1).xtag(idx).intv(iv).vonZeitMM
                        bisHH = xZzoneBuf(block - 1).xtag(idx).intv(iv).bisZeitHH
                        bismin = xZzoneBuf(block - 1).xtag(idx).intv(iv).bisZeitMM
                        If (vonHH = 0 And vonmin = 0 And bisHH = 0 And bismin = 0) Then
                            vonHH = &HFF
                            vonmin = &HFF
                            bisHH = &HFF
                            bismin = &HFF
                        ElseIf (vonHH > 23 Or vonmin > 59 Or bisHH > 23 Or bismin > 59) Then
                            vonHH = &HFF
                            vonmin = &HFF
                            bisHH = &HFF
                            bismin = &HFF
                        Else
                            vonHH = Val("&H" + CStr(vonHH))
                            vonmin = Val("&H" + CStr(vonmin))
                            bisHH = Val("&H" + CStr(bisHH))
                            bismin = Val("&H" + CStr(bismin))
                        End If
                        ' VonMin
                        sendbufX(n) = idglow : n = n + 1
                        sendbufX(n) = idghigh : n = n + 1
                        sendbufX(n) = vonmin : n = n + 1
                        sendbufX(n) = 0 : n = n + 1
                        IncrLoHi(idglow, idghigh, 1)

                        ' VonHH
                        sendbufX(n) = idglow : n = n + 1
                        sendbufX(n) = idghigh : n = n + 1
                        sendbufX(n) = vonHH : n = n + 1
                        sendbufX(n) = 0 : n = n + 1
                        IncrLoHi(idglow, idghigh, 1)

                        ' BisMin
                        sendbufX(n) = idglow : n = n + 1
                        sendbufX(n) = idghigh : n = n + 1
                        sendbufX(n) = bismin : n = n + 1
                        sendbufX(n) = 0 : n = n + 1
                        IncrLoHi(idglow, idghigh, 1)

                        ' BisHH
                        sendbufX(n) = idglow : n = n + 1
                        sendbufX(n) = idghigh : n = n + 1
                        sendbufX(n) = bisHH : n = n + 1
                        sendbufX(n) = 0 : n = n + 1
                        IncrLoHi(idglow, idghigh, 1)
                    Next iv
                Next idx

            Case "M"
                ' Idgine test
                BI_Cmd = 20
                sendbufXLen = 16
                ' The encoded serial number fills the leading bytes. Bytes 5 to 9 carry a fixed
                ' pattern, and bytes 10 to 16 stay zero.
                Insert_DeviceSNr(BI_EncodeSerialNr(DeviceSNr), 1, sendbufX)
                sendbufX(5) = BI_CMD_TESTMODE_RDR_ON
                sendbufX(6) = BI_CMD_TESTMODE_RDR_ON
                sendbufX(7) = &HAB
                sendbufX(8) = &HCD
                sendbufX(9) = &H0

            Case "N"
                ' Türstatus zurücksetzen
                BI_Cmd = 8
                idglow = &H1A
                idghigh = 0
                ' Four records cover addresses &H1A to &H1D.
                sendbufXLen = 4 * 4
                ' Four records starting at &H1A. Their values stay zero from
                ' the clear.
                For idx = 1 To sendbufXLen Step 4
                    sendbufX(idx + 0) = idglow
                    sendbufX(idx + 1) = idghigh
                    IncrLoHi(idglow, idghigh, 1)
                Next idx

            Case "Q"
                ' Klartext einlesen (UID.TXT)
                sendbufXLen = 12
                sendbufX(1) = &HF
                sendbufX(5) = &HE

            Case "R"
                ' Set Sicherungswert
                BI_Cmd = 23
                ' Sends eight zero bytes with command 23.
                sendbufXLen = 8

            Case "T"
                ' Read actual Event Cnt (2Byte)
                BI_Cmd = BI_CMD_READ_EVENT
                ' block * 80 matches ten records of step 8, so consecutive pages join up. Block 0
                ' starts at 768 and block 1 at 848 = &H350.
                varTmp = 768 + block * 80
                varTmp2 = varTmp Mod 256 : id2low = varTmp2
                varTmp2 = varTmp \ 256 : id2high = varTmp2

                maxCnt = &H8000
                ' block 400 or more starts at or beyond &H8000 and yields an empty frame.
                If varTmp >= maxCnt Then
                    sendbufXLen = 0
                    Exit Sub
                End If

                sendbufXLen = 10 * 4
                For n = 1 To sendbufXLen Step 4
                    sendbufX(n + 0) = id2low
                    sendbufX(n + 1) = id2high
                    sendbufX(n + 2) = &H0
                    sendbufX(n + 3) = &H0
                    ' Unlike "I" and "W", the high byte is sent without &H80 added.
                    IncrLoHi(id2low, id2high, 8)
                    varTmp = id2high * &H100 + id2low
                    ' The walk stops before any address of &H8000 or above. The last record sent
                    ' is the one just below.
                    If varTmp >= maxCnt Then
                        sendbufXLen = n + 3
                        Exit For
                    End If
                Next n

            Case "U"
                BI_Cmd = BI_CMD_READ_IDG_TYP
                ' Requests 84 bytes. The payload stays zero.
                sendbufXLen = 84

            Case "V"
                BI_Cmd = 8
                n = 76
                sendbufXLen = 32
                For idx = 1 To sendbufXLen Step 4
                    sendbufX(idx + 0) = n
                    sendbufX(idx + 1) = &H0
                    sendbufX(idx + 2) = &H0
                    sendbufX(idx + 3) = &H0
                    n = n + 1
                    ' After the second record the address jumps from 78 to 40. The eight cleared
                    ' addresses are 76, 77 and then 40 to 45.
                    If idx = 5 Then n = 40
                Next idx

            Case "W"
                BI_Cmd = BI_CMD_READ_EVENT
                Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                idglow = sendbuf(1)
                idghigh = sendbuf(2)
                varTmp = idghigh * &H100 + idglow

                id2low = sendbuf(3)
                id2high = sendbuf(4)
                varTmp2 = id2high * &H100 + id2low

                ' Unlike "I", equal start and target always end with an empty frame, whatever
                ' block is.
                If varTmp = varTmp2 Then
                    sendbufXLen = 0
                    Exit Sub
                End If

                sendbufXLen = 10 * 4
                maxCnt = 28000
                For n = 1 To sendbufXLen Step 4
                    sendbufX(n + 0) = idglow
                    sendbufX(n + 1) = &H80 + idghigh
                    sendbufX(n + 2) = &H0
                    sendbufX(n + 3) = &H0
                    IncrLoHi(idglow, idghigh, 8)
                    varTmp = idghigh * &H100 + idglow
                    If varTmp >= maxCnt Then
                        varTmp = 0
                        idglow = 0
                        idghigh = 0
                    End If
                    If varTmp = varTmp2 Then
                        sendbufXLen = n + 3
                        Exit For
                    End If
                Next n

            Case Chr(208)
                ' Sicherungswerte einlesen (ZUSR 62Byte/14Byte) 448Byte/100Byte
                BI_Cmd = 9
                tagCnt = 32 ' MaxTagCnt
                idx = tagCnt * 3 ' 31Tage * 3 Datensätze(MoJaTag)
                ' 32 entries times three gives 96 records, or 384 bytes, so sendbufX must accept
                ' index 384.
                sendbufXLen = idx * 4 ' cnt * 4 = x
                n = 1

                ' 672 = &H2A0 gives lo &HA0 and hi &H02. The layout and &HFF padding are the same
                ' as in case "K".
                varTmp = 672 ' fixed AdrStart
                varTmp2 = varTmp Mod 256 : idglow = varTmp2
                varTmp2 = varTmp \ 256 : idghigh = varTmp2

                For idx = 1 To tagCnt
                    If idx <= xFTagCnt Then
                        tagByte = Val("&H" & xFTagBuf(idx).xtag) '31Tage*3 / 1.73
                        monatByte = Val("&H" & xFTagBuf(idx).monat) '12Monate*3 / 2.73
                        Year = Val("&H" & xFTagBuf(idx).jahr) '50Jahre*3 / 1.73
                    Else
                        tagByte = &HFF
                        monatByte = &HFF
                        Year = &HFF
                    End If
                    ' 1*365erTag
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = tagByte : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                    ' 1*365erMonat
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = monatByte : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                    ' 1*365erJahr
                    sendbufX(n) = idglow : n = n + 1
                    sendbufX(n) = idghigh : n = n + 1
                    sendbufX(n) = Year : n = n + 1
                    sendbufX(n) = 0 : n = n + 1
                    IncrLoHi(idglow, idghigh, 1)
                Next idx

            Case Chr(209)
                ' Transmit Macrodata
                If (Eprom_dLen = 0) Then
                    BI_Cmd = 8
                    idglow = &H50
                    idghigh = 0
                    sendbufXLen = 16 * 4
                    For idx = 1 To sendbufXLen Step 4
                        sendbufX(idx + 0) = idglow
                        sendbufX(idx + 1) = idghigh
                        sendbufX(idx + 2) = &H0
                        sendbufX(idx + 3) = &H0
                        IncrLoHi(idglow, idghigh, 1)
                    Next idx
                Else
                    BI_Cmd = 9
                    idglow = &H50
                    idghigh = 0
                    ' This clamps the shared Eprom_dLen itself, so code that reads it after this
                    ' call sees at most 16.
                    If Eprom_dLen > 16 Then Eprom_dLen = 16
                    Insert_BufArray(1, Eprom_dLen, Eprom_dBuf, sendbuf)
                    sendbufXLen = Eprom_dLen * 4
                    n = 1
                    ' One record per staged byte, starting at &H50, with the address moving on by
                    ' 1 each time.
                    For idx = 1 To sendbufXLen Step 4
                        sendbufX(idx + 0) = idglow
                        sendbufX(idx + 1) = idghigh
                        sendbufX(idx + 2) = sendbuf(n)
                        sendbufX(idx + 3) = &H0
                        n = n + 1
                        IncrLoHi(idglow, idghigh, 1)
                    Next idx
                End If

            Case Else
                ' Reached for any code without a case. Until this call, BI_Cmd is still 255 and
                ' the length 0.
                RaiseError(100, "DALBEVIO.Build_BI_Command() - Command: '" & cmd & "' not found")
        End Select
    End Sub


End Class
