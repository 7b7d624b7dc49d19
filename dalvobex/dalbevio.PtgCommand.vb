' Builds operator commands for PTG devices in the shared byte buffer sendbuf and sends them.
' SendToPTG checks the command letter and marks R and V as high commands. It then calls
' Build_PTG_Command, sends through Send_PTG_HighCmd or Send_PTG_LowCmd, and post-processes the
' reply text. Build_PTG_Command clears sendbuf and places the device number at offset 0 through
' Insert_PTG_LesNr. It then writes frames of a length byte, an opcode byte and ASCII-hex payload.
' The byte at sendbuf(0) is later used as the index into pstatbuf and eventbuf.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System

Partial Public Class dalbevio


	'constants...
	Const TYP_BSL_PRO_21 As Integer = 33
	Const TYP_BSL_PRO_22 As Integer = 34
	Const TYP_ACM2_READER As Integer = 51
	Const TYP_STG_ACM2 As Integer = 52

	'Variablen f黵 PTG-Device-control 626

	' *************************************************************
	' *                  Ger辰esteuerung 8xCR                     *
	' *    Build_PTG_Command f黵 alle Bedienkommandos (Low-Level) *
	' *************************************************************
	' Die Funktion wird von 'SendToPTG()' aufgerufen, wenn ein Bedienkommando
	' ausgef黨rt werden soll (R, V, Q,...). Die Variable 'sendbuf' enth鋖t
	' das entsprechende Kommando im Klartext und steht in diesem Modul
	' global zur Verf黦ung (dim sendbuf() as byte, siehe oben). Bei Fehlern
	' hat diese Funktion die G點tigkeit einer Subroutine, d.h. Fehlererkennung
	' und Fehlerausgabe erfolgen im Innern der Funktion.
	' d.h. this code is built into a buffer for transmission..
	Private Sub Build_PTG_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer)
		' Clearing first keeps bytes from an earlier, longer command out of this frame.
		Array.Clear(sendbuf, 0, sendbuf.Length)
		Insert_PTG_LesNr(DeviceSNr, 0, sendbuf)

		Dim vonHH, vonMM, bisHH, bisMM As Integer
		Dim lstr, lstrstd As String

		Dim lstrHH, lxWochentag As String
		Dim i4, i5 As String
		Dim i7 As Integer
		Dim i, j, inr, x, xx, wert, wert1, vktnr, szZzone As Integer
		Dim kartenHex, kartenHexBis, sstr1, sstr2, lstr1, lstr2, hstr1, hstr2, hstr, loopstr As String
		Select Case cmd

			Case "9" '*********************************************************
				'' nach neuem PROTOKOLL ECKO user Ack's   (EcKoPtgRW)
				sendbuf(1) = CByte(1 + Eprom_dLen)
				' Keeps the block number in byte range, e.g. block 300 is sent as 44.
				sendbuf(2) = CByte(block Mod 256) '*
				Insert_BufArray(3, Eprom_dLen, Eprom_dBuf, sendbuf)

			Case "D" '*********************************************************
				' Length 13 counts opcode 97 plus the 12 ASCII characters in sendbuf(3) to
				' sendbuf(14).
				sendbuf(1) = 13
				sendbuf(2) = 97
				' DateString is MM-dd-yyyy and TimeString is HH:mm:ss, so the fixed Mid positions
				' below pick digits around the separators.
				lstr = DateString
				lstrHH = TimeString
				' With vbMonday, Monday is 1 and Sunday 7, sent as two hex characters such as
				' "07".
				lxWochentag = hex0(Weekday(Now, vbMonday), 2)
				sendbuf(3) = Asc(Mid(lstrHH, 1, 1))
				sendbuf(4) = Asc(Mid(lstrHH, 2, 1))
				sendbuf(5) = Asc(Mid(lstrHH, 4, 1))
				sendbuf(6) = Asc(Mid(lstrHH, 5, 1))

				sendbuf(7) = Asc(Mid(lxWochentag, 1, 1))
				sendbuf(8) = Asc(Mid(lxWochentag, 2, 1))
				' Date digits go out as day, month, then the last two year digits.
				sendbuf(9) = Asc(Mid(lstr, 4, 1))
				sendbuf(10) = Asc(Mid(lstr, 5, 1))
				sendbuf(11) = Asc(Mid(lstr, 1, 1))
				sendbuf(12) = Asc(Mid(lstr, 2, 1))
				sendbuf(13) = Asc(Mid(lstr, 9, 1))
				sendbuf(14) = Asc(Mid(lstr, 10, 1))


				' A second frame follows at offset 15; length 17 is opcode 76 plus two dates of 8
				' characters each, filling sendbuf(17) to sendbuf(32).
				sendbuf(15) = 17
				sendbuf(16) = 76
				x = 17 '0x11
				For i = 1 To 2
					If xFTagCnt <> 2 Then FTagCount = 2
					' Each date is four two-digit fields joined, so i5 is always 8 characters.
					lstr = str0(xFTagBuf(i).jhdrt, 2) & str0(xFTagBuf(i).jahr, 2)
					i4 = lstr & str0(xFTagBuf(i).monat, 2)
					i5 = i4 & str0(xFTagBuf(i).xtag, 2)
					For j = 1 To Len(i5)
						sendbuf(x) = Asc(Mid(i5, j, 1))
						x = x + 1
					Next j
				Next i

			Case "F" '*********************************************************
				Dim idxImin As Integer
				' Each block covers 10 keys, e.g. block 2 covers keys 11 to 20 of device xdev.
				xx = 10
				x = 1
				' Starting at -1 makes the first key open a frame unless its zone is -1.
				szZzone = -1
				For i = (block - 1) * xx + 1 To (block - 1) * xx + xx
					If i > xDevKeyCntBuf(xdev) Then Exit For
					If xKeyBuf(xdev, i).zzone <> szZzone Then
						szZzone = xKeyBuf(xdev, i).zzone
						idxImin = x
						' A zone frame starts with length 9: opcode 113, two zone hex characters
						' and one 6-character card.
						sendbuf(x) = 9 '*
						x = x + 1
						sendbuf(x) = 113 '*
						x = x + 1
						lstr = hex0(szZzone, 2)
						sendbuf(x) = Asc(Mid(lstr, 1, 1))
						x = x + 1
						sendbuf(x) = Asc(Mid(lstr, 2, 1))
						x = x + 1
					Else
						' Each further card in the same zone adds 6 to the length of the open zone
						' frame.
						sendbuf(idxImin) = sendbuf(idxImin) + 6
					End If

					kartenHex = Card4ToHex(xKeyBuf(xdev, i).tNum)
					For j = 1 To 6
						sendbuf(x) = Asc(Mid(kartenHex, j, 1))
						x = x + 1
					Next j
				Next i
				' A closing frame with opcode 110 repeats the same cards; its length byte is set
				' at the end.
				idxImin = x
				sendbuf(x) = 0
				x = x + 1
				sendbuf(x) = 110
				x = x + 1
				For i = (block - 1) * xx + 1 To (block - 1) * xx + xx
					If i > xDevKeyCntBuf(xdev) Then Exit For
					kartenHex = Card4ToHex(xKeyBuf(xdev, i).tNum)
					For j = 1 To 6
						sendbuf(x) = Asc(Mid(kartenHex, j, 1))
						x = x + 1
					Next j
				Next i
				' E.g. three cards give x = idxImin + 20, so the length is 19: the opcode plus 18
				' characters.
				sendbuf(idxImin) = x - idxImin - 1

			Case "G" '*********************************************************
				xx = 10
				sendbuf(1) = 0
				sendbuf(2) = 113 '&H71
				sendbuf(3) = 48 'Addresscounter 1
				sendbuf(4) = 48 'Addresscounter 2h
				x = 5
				For i = (block - 1) * xx + 1 To (block - 1) * xx + xx
					If i > xDevKeyCntBuf(xdev) Then Exit For
					kartenHex = Card4ToHex(xKeyBuf(xdev, i).tNum)
					For j = 1 To 6
						sendbuf(x) = Asc(Mid(kartenHex, j, 1))
						x = x + 1
					Next j
				Next i
				' Bytes from index 2 to x - 1 are counted, e.g. 10 cards give x = 65 and length
				' 63.
				sendbuf(1) = x - 2

			Case "H" '*********************************************************
				x = 1
				vktnr = Max_Ptg_CardNr
				' One 16-byte frame per range of 2048 card numbers; length 15 covers opcode, two
				' counter bytes and the start and end cards.
				For i = 0 To vktnr Step 2048
					sendbuf(x) = 15 '&H0F
					x = x + 1
					sendbuf(x) = 113 '&H71
					x = x + 1
					sendbuf(x) = 48 'Addresscounter 1
					x = x + 1
					sendbuf(x) = 48 'Addresscounter 2h
					x = x + 1
					' The first range starts at card 1 instead of 0.
					If i = 0 Then j = 1 Else j = i
					kartenHex = Card6ToHex(j, True)
					For j = 1 To 6
						sendbuf(x) = Asc(Mid(kartenHex, j, 1))
						x = x + 1
					Next j
					' The last range is cut at Max_Ptg_CardNr, e.g. 5000 gives 1-2047, 2048-4095
					' and 4096-5000.
					If (i + 2047) > vktnr Then j = vktnr Else j = i + 2047
					kartenHexBis = Card4ToHex(j)
					For j = 1 To 6
						sendbuf(x) = Asc(Mid(kartenHexBis, j, 1))
						x = x + 1
					Next j
				Next i

			Case "K" '*********************************************************
				xx = 24
				' At most 24 dates fit one frame.
				If xFTagCnt > xx Then xFTagCnt = xx Else If xFTagCnt = 0 Then FTagCount = 1
				x = 1
				' 8 characters per date plus the opcode, e.g. 24 dates give 193.
				sendbuf(x) = CByte(xFTagCnt * 8 + 1)
				x = x + 1
				sendbuf(x) = 124 '0x7C
				x = x + 1
				For i = 1 To xFTagCnt
					lstr = str0(xFTagBuf(i).jhdrt, 2) & str0(xFTagBuf(i).jahr, 2)
					i4 = lstr & str0(xFTagBuf(i).monat, 2)
					i5 = i4 & str0(xFTagBuf(i).xtag, 2)
					For j = 1 To Len(i5)
						sendbuf(x) = Asc(Mid(i5, j, 1))
						x = x + 1
					Next j
				Next i

			Case "L" '*********************************************************
				x = 1
				' Length 171 is opcode 99, two zone characters and 7 days times 3 intervals of 8
				' characters.
				sendbuf(x) = 171
				x += 1
				sendbuf(x) = 99
				x += 1
				' block is 1-based while xZzoneBuf is indexed from 0.
				i4 = hex0(xZzoneBuf(block - 1).zznr, 2)
				sendbuf(x) = Asc(Mid(i4, 1, 1))
				x += 1
				sendbuf(x) = Asc(Mid(i4, 2, 1))
				x += 1
				For inr = 1 To 7
					For i = 1 To 3
						vonHH = xZzoneBuf(block - 1).xtag(inr).intv(i).vonZeitHH
						vonMM = xZzoneBuf(block - 1).xtag(inr).intv(i).vonZeitMM
						bisHH = xZzoneBuf(block - 1).xtag(inr).intv(i).bisZeitHH
						bisMM = xZzoneBuf(block - 1).xtag(inr).intv(i).bisZeitMM
						' Any out-of-range field clears the whole interval to 00:00-00:00.
						If vonHH > 23 Or vonMM > 59 Or bisHH > 23 Or bisMM > 59 Then
							vonHH = 0
							vonMM = 0
							bisHH = 0
							bisMM = 0
						End If
						' The time is the decimal number HHMM split into bytes and sent low byte
						' first as hex, e.g. 17:30 is 1730 = 6*256 + 194, giving "C206".
						wert = vonHH * 100 + vonMM
						wert1 = wert \ 256
						i7 = wert Mod 256
						lstr = hex0(wert1, 2)
						sstr1 = hex0(i7, 2)
						wert = bisHH * 100 + bisMM
						wert1 = wert \ 256
						i7 = wert Mod 256
						lstrstd = hex0(wert1, 2)
						sstr2 = hex0(i7, 2)
						loopstr = sstr1 + lstr + sstr2 + lstrstd
						For j = 1 To Len(loopstr)
							sendbuf(x) = Asc(Mid(loopstr, j, 1))
							x += 1
						Next j
					Next i
				Next inr

			Case "M" '*********************************************************
				sendbuf(1) = 1
				sendbuf(2) = 107

			Case "Q" '*********************************************************
				sendbuf(1) = 3
				sendbuf(2) = 56
				sendbuf(3) = 48
				sendbuf(4) = 102 '&H66

			' R and V need only the prefix from Insert_PTG_LesNr and go through the high-command
			' path.
			Case "R"
				Return
			Case "V"
				Return

			Case Chr(198) '*********************************************************
				' Several frames share one buffer, each a length byte then an opcode; the frame at
				' 11 counts opcode 73, four customer-number bytes and six version bytes.
				sendbuf(1) = 3
				sendbuf(2) = 123
				sendbuf(3) = 48
				sendbuf(4) = 48
				sendbuf(5) = 1 'STG-Lochzyl.off
				sendbuf(6) = 72 'defStG-LochzylOff
				sendbuf(7) = 1 'VKG 140b
				sendbuf(8) = 82 'defvkg140b
				sendbuf(9) = 1 'RES_BAL_ENFLAGSET_OFF
				sendbuf(10) = 106 'defreBalEnflagSetOff
				sendbuf(11) = 11 'BEARBGRUND
				sendbuf(12) = 73 'defBearBGrund
				Insert_PTG_CustomNr(DeviceSNr, 13, sendbuf)
				sendbuf(17) = 70 'defSTG_Version
				sendbuf(18) = 70 'defSTG_Version
				sendbuf(19) = 70 'defSTG_Version
				sendbuf(20) = 70 'defSTG_Version
				sendbuf(21) = 70 'defSTG_Version
				sendbuf(22) = 70 'defSTG_Version
				' The EPROM data is copied to scratch buffer sendbufX so its first six bytes can
				' be sent as hex pairs in the frames below.
				Array.Clear(sendbufX, 0, sendbufX.Length)
				Insert_BufArray(0, Eprom_dLen, Eprom_dBuf, sendbufX)
				lstr = hex0(sendbufX(0), 2)
				lstr1 = hex0(sendbufX(1), 2)
				lstr2 = hex0(sendbufX(2), 2)
				hstr1 = hex0(sendbufX(3), 2)
				hstr2 = hex0(sendbufX(4), 2)
				hstr = hex0(sendbufX(5), 2)
				sendbuf(23) = 4
				sendbuf(24) = 90
				sendbuf(25) = 97
				sendbuf(26) = Asc(Mid(lstr, 1, 1))
				sendbuf(27) = Asc(Mid(lstr, 2, 1))
				sendbuf(28) = 4
				sendbuf(29) = 90
				sendbuf(30) = 98
				sendbuf(31) = Asc(Mid(lstr1, 1, 1))
				sendbuf(32) = Asc(Mid(lstr1, 2, 1))
				sendbuf(33) = 4
				sendbuf(34) = 90
				sendbuf(35) = 99
				sendbuf(36) = Asc(Mid(lstr2, 1, 1))
				sendbuf(37) = Asc(Mid(lstr2, 2, 1))
				sendbuf(38) = 4
				sendbuf(39) = 90
				sendbuf(40) = 100
				sendbuf(41) = Asc(Mid(hstr1, 1, 1))
				sendbuf(42) = Asc(Mid(hstr1, 2, 1))
				sendbuf(43) = 4
				sendbuf(44) = 90
				sendbuf(45) = 101
				sendbuf(46) = Asc(Mid(hstr2, 1, 1))
				sendbuf(47) = Asc(Mid(hstr2, 2, 1))
				sendbuf(48) = 4 'FZKONFIG
				sendbuf(49) = 90 'defFzKonfig
				sendbuf(50) = 103 'defManTypes
				sendbuf(51) = Asc(Mid(hstr, 1, 1))
				sendbuf(52) = Asc(Mid(hstr, 2, 1))

			Case Else
				' SendToPTG filters commands first, so this is reached only for a letter it
				' accepts but this Select lacks.
				RaiseError(100, "DALBEVIO.Build_PTG_Command() - Command: '" & cmd & "' not found")

		End Select

	End Sub

	Private Function SendToPTG(ByVal cmd1 As String, ByVal xwait As Integer, ByVal block As Integer, _
		ByVal DeviceSNr As Integer, ByRef retcode As Integer, ByRef retinfo As String) As Boolean

		' Holds the device index from sendbuf(0), used to read pstatbuf and write eventbuf.
		Dim currentidx As Byte
		Dim Is_HighCmd As Boolean

		' Unknown commands return retcode -1 and W returns -4, both without sending and with the
		' result False.
		Select Case cmd1

			Case "9"
			Case "D"
			Case "F"
			Case "G"
			Case "H"
			Case "K"
			Case "L"
			Case "M"
			Case "Q"
			Case "R" : Is_HighCmd = True
			Case "V" : Is_HighCmd = True
			Case "W"
				retcode = -4
				Exit Function
			Case Chr(198)
			Case Else
				retcode = -1
				Exit Function
		End Select

		Build_PTG_Command(cmd1, DeviceSNr, block)
		currentidx = sendbuf(0)

		' Varaible 'sendbuf' : Bedienkommando im Klartext
		If Is_HighCmd Then
			If Not Send_PTG_HighCmd(xwait, retcode, retinfo) Then
				' Retcode 255 from a high command counts as success: R reports the stored status
				' with "80" and V clears the stored event.
				If retcode = 255 Then
					If cmd1 = "R" Then
						retinfo = hex0(pstatbuf(currentidx), 2) & "80"
					Else
						eventbuf(currentidx) = ""
					End If
					retcode = 0
					SendToPTG = True
					Exit Function
				ElseIf retcode = -4 And cmd1 = "R" Then '***zuk: PTG-ECKO3
					retinfo = hex0(pstatbuf(currentidx), 2) & "00"
					retcode = 0
					SendToPTG = True
					Exit Function
				Else
					Exit Function
				End If
			End If
		Else
			If Not Send_PTG_LowCmd(xwait, retcode, retinfo) Then
				Exit Function
			End If
		End If

		Select Case cmd1

			Case "Q" : retinfo = ".........."
			Case "R"
				' The translated event is kept in eventbuf, while the caller gets the status hex
				' plus "80".
				retinfo = TranslatePtgEvent(currentidx, retinfo)
				eventbuf(currentidx) = retinfo
				retinfo = hex0(pstatbuf(currentidx), 2) & "80"
			Case "V"
				retinfo = TranslatePtgEvent(currentidx, retinfo)
			Case Else
				' Low commands other than Q need no further handling of the reply once sent.
				retcode = 0
		End Select

		SendToPTG = True

	End Function

End Class
