' Sends a short command to a device and checks its 12-byte acknowledgement, and holds the helpers
' that exchange uses. Send_ShortAck_Request takes the frame Build_Command leaves in sendbufX and
' sends it raw over serial or plain/encrypted otherwise. It collects the reply through
' Get_CommData while xTimer runs, then copies it into recvbuf/recvbufX, runs Crypto and checks the
' fields. xTimer, pTimer and wTimer are separate millisecond timers, each with its own start tick
' and duration fields. Each must be started with TIMER_START before it is polled with TIMER_DONE.
' The rest convert serial numbers, card numbers and packed dates/times between integers and hex
' strings.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class dalbevio

	'Timer-Variablen (4 Bytes)--------------------------------------
	Dim h As Integer
	Dim j As Integer
	Dim l As Integer
	Dim q As Integer
	
	
	Const TYP_ACM3_READER_3B As Integer = 59
	Const TYP_PTG_ACM3C As Integer = 60
	
	
	
	
	
	''' <summary>
	''' Returns True on success; on failure it returns False and fills retcode and retinfo (hex of
	''' the received bytes). WaitNextAck is written only on the serial path for frames over 60
	''' bytes.
	''' </summary>
	Private Function Send_ShortAck_Request(ByVal cmd1 As String, ByVal block As Integer, ByVal xwait As Integer, ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByVal IsHandheld As Boolean, ByVal UseIRDongle As Boolean, ByRef retcode As Integer, ByRef WaitNextAck As Integer, ByRef retinfo As String) As Boolean
		Dim encbuffer As String
		Dim Check As Integer
		Dim LastBlockDone As Boolean
		Dim plain As String
		Dim ok As Boolean
		Dim clen As Integer
		Dim recCount As Integer
		Dim crypt As String
		Dim zi As Integer
		Dim k As Integer
		Dim pieceDelay As Integer
		Dim timeout As Integer
		Dim itemp As Integer
		Dim savecmd As String
		Dim reclen As Integer
		
		plain = ""
		' A handheld reports success without sending anything for every command except ">".
		If (IsHandheld = True And cmd1 <> ">") Then
			Send_ShortAck_Request = True
			Exit Function
		End If
		
		Call Build_Command(cmd1, block, DeviceTyp, DeviceSNr, False, UseIRDongle)
		
		' ">" expects no reply and returns right after sending; every other command expects
		' exactly 12 bytes.
		If (cmd1 = ">") Then
			reclen = 0
		Else
			reclen = 12
		End If
		
		' Build_Command leaves the frame length in sendbufX(0) and the bytes from index 1 on.
		clen = sendbufX(0)
		For zi = 1 To clen
			plain = plain & Chr(sendbufX(zi))
		Next zi
		
		Call Clear_Comm()
		
		If IsHandheld = False And IsModem = False And IsTCP = False Then 'Serial
			' Long serial frames go out as six 10-byte pieces with a pause after each, then the
			' rest. For a 75-byte frame that is bytes 1-60 in pieces, then bytes 61-75.
			If clen > 60 Then
				If DeviceTyp = TYP_ZYLINDER Then
					pieceDelay = 10 '(100 bis 150 nötig)
					WaitNextAck = 220 * 2
				Else
					pieceDelay = 30
					WaitNextAck = 160 * 2
				End If
				
				For zi = 0 To 5
					Comm_Output = Mid(plain, zi * 10 + 1, 10)
					Call DoWait(pieceDelay) 'im folgenden readdata kann nicht genügend gepuffert werden
				Next zi
				' The For loop leaves zi at 6, so this sends everything from character 61 on.
				Comm_Output = Mid(plain, zi * 10 + 1)
			Else
				Comm_Output = plain
			End If
		Else
			' Non-serial links encrypt the frame when TheklaAESIndex is set; otherwise they send
			' it plain and use the common receive loop below.
			If TheklaAESIndex > 0 Then
				plain = THK_Encode_1_15(plain)
				
				Comm_Output = plain
				
				System.Windows.Forms.Application.DoEvents()
				
				If reclen = 0 Then
					Send_ShortAck_Request = True
					Exit Function
				End If
				
				Call xTimer(xwait, TIMER_START) 'paßt das? siehe USB
				
				ok = True
				encbuffer = ""
				plain = ""
				Check = 0
				' Negative Get_CommData results abort with that code. A chunk over 240 characters
				' or one that fails to decode stores the marker "LEN" or "AES" and sets ok False,
				' which sends the marker into the validation branch as if it were the reply.
				Do 
					Check = Get_CommData(plain)
					
					If Check < 0 Then
						retinfo = plain
						retcode = Check
						Exit Function
					ElseIf Check > 0 Then 
						clen = Len(plain)
						
						If clen > 240 Then
							encbuffer = "LEN"
							recCount = Len(encbuffer)
							ok = False
							Exit Do
						End If
						
						' Only chunks whose length is a whole number of 16-byte blocks are decoded
						' and appended.
						If (clen Mod 16) = 0 Then
							crypt = THK_Decode_1_15(plain, LastBlockDone)
							If crypt = "" Then
								encbuffer = "AES"
								recCount = Len(encbuffer)
								ok = False
								Exit Do
							Else
								plain = crypt
								encbuffer = encbuffer & plain
							End If
							
							recCount = Len(encbuffer)
							plain = ""
							
							' The loop ends early only when the decoder reports the last block as done
							' and exactly 12 bytes were collected.
							If LastBlockDone = True Then
								If recCount = reclen Then
									ok = False 'complete
									Exit Do
								End If
							End If
						End If
						
						' Restarting the timer after every chunk makes xwait the allowed gap
						' between chunks, not the total wait.
						Call xTimer(xwait, TIMER_START) 'paßt das? siehe USB
					Else
						System.Windows.Forms.Application.DoEvents()
					End If
					
					If xTimer(0, TIMER_DONE) Then Exit Do
				Loop 
				
				' Jumps past the unencrypted receive loop straight to evaluation.
				GoTo EvalResponse
			Else
				Comm_Output = plain
				System.Windows.Forms.Application.DoEvents()
			End If
		End If
		
		If reclen = 0 Then
			Send_ShortAck_Request = True
			Exit Function
		End If
		
		Call xTimer(xwait, TIMER_START) 'paßt das? siehe USB
		ok = True
		'Loop repeatedly until a complete message is received or timed out
		encbuffer = ""
		' Here the timer is not restarted per chunk. The loop ends only when the buffer length
		' equals reclen exactly; otherwise it runs until xwait expires.
		Do While Not xTimer(0, TIMER_DONE)
			Check = Get_CommData(encbuffer)
			If Check < 0 Then
				retinfo = encbuffer
				retcode = Check
				Exit Function
			ElseIf Check > 0 Then 
				If Len(encbuffer) = reclen Then
					ok = False
					Exit Do
				End If
			Else
				System.Windows.Forms.Application.DoEvents()
			End If
		Loop 
EvalResponse: 
		' ok still True means the timer ran out. For doorkey commands a 9-11 byte partial reply
		' gives retcode 5; every other case gives ERR_WRONG_LENGTH.
		If ok = True Then 'NO response -> timeout
			If (reclen = 12) Then
				recCount = Len(encbuffer)
				If recCount > 8 Then
					Select Case (cmd1)
						Case "F", "G", "V", "W" 'Doorkey
							retinfo = HexAsciiStr(encbuffer)
							retcode = 5 'Short-Message (<12 bytes)
							Exit Function
					End Select
				End If
			End If
			
			retinfo = HexAsciiStr(encbuffer)
			retcode = ERR_WRONG_LENGTH 'encbuffer enthält antwort
			
		Else
			recCount = Len(encbuffer)
			' Index 0 holds the length, so both receive buffers need at least recCount + 1
			' elements.
			recvbufX(0) = recCount
			For zi = 1 To recCount 'Asc() -> 0-255
				recvbuf(zi) = Asc(Mid(encbuffer, zi, 1))
				recvbufX(zi) = recvbuf(zi)
			Next zi
			
			If reclen = 12 Then
				itemp = 6
				' Crypto is handed the raw copy and recvbuf; the field checks below read recvbuf.
				Call Crypto(DeviceTyp, DeviceSNr, recvbufX, recvbuf, itemp)
			End If
			
			If reclen = 1 Then 'FF fix.
				ok = (recvbufX(1) = Asc("a"))
				If Not ok Then GoTo NoCommand
				Send_ShortAck_Request = ok
				Exit Function
			End If
			
			' Checks in order: device type at 2, serial number from 3, 'z' at 7, 2 at 8, the
			' second-to-last sent byte echoed at 9, and 0 at 10.
			ok = True
			If ok Then ok = (recvbuf(2) = DeviceTyp)
			If ok Then ok = (DeviceSNr = Extract_DeviceSNr(3, recvbuf))
			If ok Then ok = (recvbuf(7) = Asc("z"))
			If ok Then ok = (recvbuf(8) = 2)
			If ok Then ok = (recvbuf(9) = sendbuf(sendbuf(0) - 1))
			If ok Then ok = (recvbuf(10) = 0)
			
			If ok Then
				Check = 0
				' The checksum is the low byte of the sum of bytes 2-10, e.g. a sum of &H1A3 must
				' match &HA3 at byte 11, and byte 12 must be 13.
				For k = 2 To 10
					Check = Check + recvbuf(k)
				Next k
				Check = Check And &HFF
				ok = (Check = recvbuf(11))
			End If
			
			If ok Then ok = (recvbuf(12) = 13)
			
NoCommand: 
			' Any failed check reports the recvbuf contents as hex with ERR_WRONG_CRC, or retcode
			' 8 for doorkey commands on non-handheld links.
			If Not ok Then 
				encbuffer = ""
				For k = 1 To recCount 'Asc() -> 0-255
					encbuffer = encbuffer & Chr(recvbuf(k))
				Next k
				retinfo = HexAsciiStr(encbuffer)
				retcode = ERR_WRONG_CRC
				If Not IsHandheld Then
					Select Case (cmd1)
						Case "F", "G", "V", "W" 'Doorkey
							retcode = 8
					End Select
				End If
			Else
				Send_ShortAck_Request = True
			End If
		End If
	End Function
	
	
	''' <summary>
	''' Pads on the left to stellen characters; Right keeps only the last stellen characters, so
	''' longer numbers lose their leading digits.
	''' </summary>
	Private Function str0(ByVal x As Integer, ByVal stellen As Integer) As String
		str0 = Right(StringS("0", stellen) & x, stellen)
	End Function
	
	''' <summary>
	''' Same as str0 but pads with spaces.
	''' </summary>
	Private Function strS(ByVal x As Integer, ByVal stellen As Integer) As String
		strS = Right(StringS(" ", stellen) & x, stellen)
	End Function
	
	
	
	''' <summary>
	''' Start stores the tick in n and the duration in h. Done returns False while the elapsed ticks
	''' are below h, so a 1000 ms timer started at tick 5000 gives False at 5600 and True at 6000.
	''' </summary>
	Private Function xTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim akttick As Integer
		
		Select Case mode
			Case TIMER_START
				n = Get_TickCount()
				h = msec
			Case TIMER_DONE
				akttick = Get_TickCount()
				' If the tick count went backwards since the start, the timer counts as expired.
				' Expiry also clears the duration, so later checks stay True until TIMER_START restarts
				' it.
				If n <= akttick Then
					If akttick - n < h Then
						xTimer = False
						Exit Function
					End If
				End If
				h = 0
				xTimer = True
		End Select
	End Function
	
	
	''' <summary>
	''' Same logic as xTimer on q/j, so it can run at the same time.
	''' </summary>
	Private Function pTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim akttick As Integer
		
		Select Case mode
			Case TIMER_START
				q = Get_TickCount()
				j = msec
			Case TIMER_DONE
				akttick = Get_TickCount()
				If q <= akttick Then
					If akttick - q < j Then
						pTimer = False
						Exit Function
					End If
				End If
				j = 0
				pTimer = True
		End Select
	End Function
	
	''' <summary>
	''' Same logic as xTimer on r/l.
	''' </summary>
	Private Function wTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
		Dim akttick As Integer
		
		Select Case mode
			Case TIMER_START
				r = Get_TickCount()
				l = msec
			Case TIMER_DONE
				akttick = Get_TickCount()
				If r <= akttick Then
					If akttick - r < l Then
						wTimer = False
						Exit Function
					End If
				End If
				l = 0
				wTimer = True
		End Select
	End Function
	
	
	
	
	
	
	''' <summary>
	''' Takes 8 hex digits, XORs the first seven with a fixed key, rotates them left by (last digit
	''' mod 7), appends the last digit and reverses the byte order. BI_DecodeSerialNr undoes each
	''' step in reverse.
	''' </summary>
	Private Function BI_EncodeSerialNr(ByVal DeviceSNr As Integer) As Integer
		
		Dim iotemp As Integer
		Dim i As Integer
		Dim fcr As String
		Dim s As String
		Dim p1 As Integer
		Dim key As Integer
		Dim pkey As Integer
		Dim hipart As String
		
		s = hex0(DeviceSNr, 8)
		hipart = Mid(s, 1, 7)
		p1 = valHexStrI(hipart)
		
		fcr = "1891967"
		key = valHexStrI(fcr)
		pkey = p1 Xor key
		
		fcr = hex0(pkey, 7)
		hipart = Mid(s, 8, 1)
		iotemp = valHexStrI(hipart) Mod 7
		' A last digit of C gives 12 mod 7 = 5 rotations; because of mod 7 a 7-character string
		' never rotates all the way round.
		s = RotateStringLeft((fcr), iotemp)
		fcr = s & hipart
		
		' Reverses the four byte pairs, e.g. "12345678" becomes "78563412".
		hipart = Mid(fcr, 7, 2) & Mid(fcr, 5, 2) & Mid(fcr, 3, 2) & Mid(fcr, 1, 2)
		fcr = hipart
		
		BI_EncodeSerialNr = valHexStrI(fcr)
	End Function
	
	
	
	''' <summary>
	''' Moves the first character to the end cnt times, e.g. "ABCDEFG" with 2 gives "CDEFGAB". A cnt
	''' of zero or below returns the input unchanged.
	''' </summary>
	Private Function RotateStringLeft(ByVal s As String, ByVal cnt As Integer) As String
		Dim x As String
		Dim i As Integer '4Byte
		Dim all As Integer
		Dim temp As String
		Dim rest As String
		
		all = Len(s)
		If all = 0 Then
			RotateStringLeft = ""
			Exit Function
		ElseIf cnt = 0 Or all = 1 Then 
			RotateStringLeft = s
			Exit Function
		End If
		x = s
		For i = 1 To cnt
			temp = Mid(x, 1, 1)
			rest = Mid(x, 2)
			x = rest & temp
		Next i
		RotateStringLeft = x
	End Function
	
	
	Private Function BI_DecodeSerialNr(ByVal DeviceSNr As Integer) As Integer
		Dim iotemp As Integer
		Dim erg As Integer
		Dim pkey As Integer
		Dim key As Integer
		Dim i As Integer
		Dim fcr As String
		Dim s As String
		Dim hipart As String
		
		s = hex0(DeviceSNr, 8)
		' Undoing the byte swap puts the unrotated digit back at position 8, so the rotation count
		' can be recomputed from it.
		fcr = Mid(s, 7, 2) & Mid(s, 5, 2) & Mid(s, 3, 2) & Mid(s, 1, 2)
		hipart = Mid(fcr, 1, 7)
		
		s = Mid(fcr, 8, 1)
		iotemp = valHexStrI(s) Mod 7
		s = RotateStringRight(hipart, iotemp)
		
		pkey = valHexStrI(s)
		s = "1891967"
		key = valHexStrI(s)
		erg = pkey Xor key
		
		hipart = hex0(erg, 7)
		s = Mid(fcr, 8, 1)
		fcr = hipart & s
		BI_DecodeSerialNr = valHexStrI(fcr)
	End Function
	
	''' <summary>
	''' Moves the last character to the front cnt times, the inverse of RotateStringLeft.
	''' </summary>
	Private Function RotateStringRight(ByVal s As String, ByVal cnt As Integer) As String
		Dim x As String
		Dim i As Integer '4Byte
		Dim temp As String
		Dim all As Integer
		Dim cPart As String
		all = Len(s)
		If all = 0 Then
			RotateStringRight = ""
			Exit Function
		ElseIf cnt = 0 Or all = 1 Then 
			RotateStringRight = s
			Exit Function
		End If
		temp = s
		For i = 1 To cnt
			cPart = Mid(temp, all, 1)
			x = Mid(temp, 1, all - 1)
			temp = cPart & x
		Next i
		RotateStringRight = (temp)
	End Function
	
	
	
	''' <summary>
	''' Swaps the last two bytes of the 6-digit hex, e.g. &amp;H123456 gives "125634". With range
	''' the first digit is overwritten, giving "825634".
	''' </summary>
	Private Function Card6ToHex(ByVal cardL As Integer, ByVal range As Boolean) As String
		Dim s1 As String
		Dim s As String
		
		s1 = hex0(cardL, 6)
		
		s = Mid(s1, 1, 2) & Mid(s1, 5, 2) & Mid(s1, 3, 2)
		If range Then Mid(s, 1, 1) = "8"
		
		Card6ToHex = s
	End Function
	
	
	''' <summary>
	''' Reverses the two bytes and prefixes "00", e.g. &amp;HABCD gives "00CDAB".
	''' </summary>
	Private Function Card4ToHex(ByVal cardL As Integer) As String '!!!!
		Dim s1 As String
		
		s1 = hex0(cardL, 4)
		
		Card4ToHex = "00" & Mid(s1, 3, 2) & Mid(s1, 1, 2)
		' Return Reversed 4-b
	End Function
	
	
	''' <summary>
	''' The first byte holds the low 8 bits of the day of the year; the second holds year*2 plus the
	''' ninth day bit. For "2D31": day 45+256=301, year 24, leap, so month 10 and day 301-274=27.
	''' Only years divisible by 4 count as leap years.
	''' </summary>
	Private Sub GetTslDate(ByVal TslHex4 As String, ByRef xtag As Byte, ByRef monat As Byte, ByRef jh As Byte, ByRef jahr As Byte)
		
		Dim jahrMod4 As Integer
		Dim schalt As Integer
		Dim hibit As Integer
		Dim tgsumminus As Integer
		Dim jahrsumm As Integer
		Dim jahrNr As Integer
		Dim hsumm As Integer
		
		hsumm = CInt(Val("&H" & Mid(TslHex4, 1, 2)))
		jahrsumm = CInt(Val("&H" & Mid(TslHex4, 3, 2)))
		
		hibit = jahrsumm Mod 2
		If hibit > 0 Then jahrsumm = jahrsumm - 1
		jahrNr = jahrsumm \ 2
		
		jahrMod4 = jahrNr Mod 4
		If jahrMod4 = 0 Then
			schalt = 1
		Else
			schalt = 0
		End If
		
		If hibit = 1 Then hsumm = hsumm + 256
		If hsumm > (334 + schalt) Then
			tgsumminus = hsumm - 334 - schalt
			monat = 12
		ElseIf hsumm > (304 + schalt) Then 
			tgsumminus = hsumm - 304 - schalt
			monat = 11
		ElseIf hsumm > (273 + schalt) Then 
			tgsumminus = hsumm - 273 - schalt
			monat = 10
		ElseIf hsumm > (243 + schalt) Then 
			tgsumminus = hsumm - 243 - schalt
			monat = 9
		ElseIf hsumm > (212 + schalt) Then 
			tgsumminus = hsumm - 212 - schalt
			monat = 8
		ElseIf hsumm > (181 + schalt) Then 
			tgsumminus = hsumm - 181 - schalt
			monat = 7
		ElseIf hsumm > (151 + schalt) Then 
			tgsumminus = hsumm - 151 - schalt
			monat = 6
		ElseIf hsumm > (120 + schalt) Then 
			tgsumminus = hsumm - 120 - schalt
			monat = 5
		ElseIf hsumm > (90 + schalt) Then 
			tgsumminus = hsumm - 90 - schalt
			monat = 4
		ElseIf hsumm > (59 + schalt) Then 
			tgsumminus = hsumm - 59 - schalt
			monat = 3
		ElseIf hsumm > (31) Then 
			tgsumminus = hsumm - 31
			monat = 2
		ElseIf hsumm > 0 Then 
			tgsumminus = hsumm
			monat = 1
		Else
			' Day 0 yields the default date 1 January of year 0 with jh 20.
			xtag = 1
			monat = 1
			jh = 20
			jahr = 0
			Exit Sub
		End If
		
		' Years 80 and above are placed in the 1900s, lower ones in the 2000s.
		If jahrNr >= 80 Then
			jh = 19 '99-20xx
		Else
			jh = 20
		End If
		
		xtag = CByte(tgsumminus)
		jahr = CByte(jahrNr)
	End Sub
	
	Private Sub GetTslTime(ByVal TslHex4 As String, ByRef hh As Byte, ByRef mm As Byte)
		' No "&H" prefix here, so both pairs are read as decimal digits, e.g. "0930" gives 9 and
		' 30.
		hh = Val(Mid(TslHex4, 1, 2))
		mm = Val(Mid(TslHex4, 3, 2))
	End Sub
	
	''' <summary>
	''' Splits three hex bytes in their stored order.
	''' </summary>
	Private Sub GetTslCard(ByVal TslHex6 As String, ByRef xhigh1 As Byte, ByRef xlow As Byte, ByRef xhigh As Byte)
		xhigh1 = CInt(Val("&H" & Mid(TslHex6, 1, 2)))
		xlow = CInt(Val("&H" & Mid(TslHex6, 3, 2)))
		xhigh = CInt(Val("&H" & Mid(TslHex6, 5, 2)))
	End Sub
	
	
	''' <summary>
	''' Builds a 10-byte record: 254, then day, month, century, year, hour and minute from the
	''' system clock, then three 255 bytes. At 03-15-2024 14:07 this gives
	''' 254,15,3,20,24,14,7,255,255,255.
	''' </summary>
	Private Function CreateUndefEvent() As String
		Dim lrec(10) As Byte
		Dim i As Integer
		Dim x As String
		Dim tmp As String
		x = DateString
		tmp = TimeString
		lrec(1) = 254
		' DateString is month-day-year, so characters 4-5 are the day and 1-2 the month.
		lrec(2) = CInt(Val(Mid(x, 4, 2)))
		lrec(3) = CInt(Val(Mid(x, 1, 2)))
		lrec(4) = CInt(Val(Mid(x, 7, 2)))
		lrec(5) = CInt(Val(Mid(x, 9, 2)))
		lrec(6) = CInt(Val(Mid(tmp, 1, 2)))
		lrec(7) = CInt(Val(Mid(tmp, 4, 2)))
		lrec(8) = 255
		lrec(9) = 255
		lrec(10) = 255
		x = ""
		For i = 1 To 10
			x = x & Chr(lrec(i))
		Next i
		CreateUndefEvent = x
	End Function
End Class
