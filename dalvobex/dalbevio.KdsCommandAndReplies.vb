Option Compare Text
Option Strict Off
Option Explicit On
Imports skwcomm4
Imports skwsock4
Imports Microsoft.Win32
Partial Public Class dalbevio
	
	'Configuration Parameters
	
    Private Const TYP_BUTLER_READER As Integer = 14
    Private Const TYP_ZYLINDER As Integer = 17
	
	Private Const BI_CMD_SET_DOORSTATE As Integer = &H19 'zylinder
	''' <summary>
	''' Written to byte 1 of every frame that Build_PRO_TestCmd builds, in front of the test command
	''' code.
	''' </summary>
	Private Const BI_CMD_TESTMODE_STG_OFF As Integer = &H41
	
	'Variables
	
	Private n As Integer
	
	'Flags
	
	Private Sub Build_KDS_Command(ByVal cmd As String, ByVal DeviceSNr As Integer, ByVal block As Integer)
		
		Dim i, x As Integer
		
		' Both commands build an 11-byte frame. Byte 0 holds the length, which is also the index
		' of the closing CR. Bytes 2..5 carry the device number as text, and byte 6 holds the
		' command code.
		Select Case cmd
			Case "M" 'Movecard
				sendbuf(0) = 11
				sendbuf(1) = &H70
                ' Bytes 2..5 receive the character codes of the last four hex digits of DeviceSNr.
                Insert_KDS_SNr(DeviceSNr, 2, sendbuf)
				sendbuf(6) = &H4F
				' CByte raises an OverflowException for a block outside 0..255.
				sendbuf(7) = CByte(block)
				sendbuf(8) = 0
				sendbuf(9) = 0
                Insert_BufArray(7, Eprom_dLen, Eprom_dBuf, sendbuf)
			Case "R" 'Readcard
				sendbuf(0) = 11
				sendbuf(1) = &H70
                Insert_KDS_SNr(DeviceSNr, 2, sendbuf)
				sendbuf(6) = &H49
				sendbuf(7) = 0
				sendbuf(8) = 0
				sendbuf(9) = 0
			Case Else
				RaiseError(100, "DALBEVIO.Build_KDS_Command() - Command: '" & cmd & "' not found")
		End Select
		
		'Prüfsumme
		
        x = 0
        ' The checksum is the plain sum of bytes 2 through length-2. For the 11-byte frame it
        ' covers indexes 2..9 and lands in byte 10, with the CR in byte 11.
        For i = 2 To sendbuf(0) - 2
            x += sendbuf(i)
        Next i

		' Only the low byte of the sum is kept, so a sum of &H2F3 stores &HF3.
		sendbuf(sendbuf(0) - 1) = CByte(x And &HFFS)
		sendbuf(sendbuf(0)) = &HD
		
	End Sub
	
    ''' <summary>
    ''' Reply data starts at index 11. The record count is (length byte - 12) divided by the record
    ''' size, rounded down. With Buffer(0) = 142 this gives 130 \ 65 = 2 records, read as 130
    ''' characters from indexes 11..140.
    ''' </summary>
    Private Function Build_DeviceInfo65(ByRef Buffer() As Byte) As String
        Dim i, j, k, n As Integer
        Build_DeviceInfo65 = ""
        n = (Buffer(0) - 12) \ &H41
        k = 11
        For i = 1 To n
            For j = 1 To &H41
                Build_DeviceInfo65 = Build_DeviceInfo65 & Chr(Buffer(k))
                k = k + 1
            Next j
        Next i
    End Function

    ''' <summary>
    ''' Same scheme with 75-byte records, so Buffer(0) = 162 yields two records and any remainder is
    ''' dropped.
    ''' </summary>
    Private Function Build_DeviceInfo75(ByRef Buffer() As Byte) As String
        Dim i, j, k, n As Integer
        Build_DeviceInfo75 = ""
        n = (Buffer(0) - 12) \ 75
        k = 11
        For i = 1 To n
            For j = 1 To 75
                Build_DeviceInfo75 = Build_DeviceInfo75 & Chr(Buffer(k))
                k = k + 1
            Next j
        Next i
    End Function
	
	Private Function Build_TransponderInfo(ByRef Buffer() As Byte) As String
		
		Dim i, j, k, n As Integer
		
		Build_TransponderInfo = ""
		n = (Buffer(0) - 12) \ &H41
		k = 11
		For i = 1 To n
			For j = 1 To &H41
				Build_TransponderInfo = Build_TransponderInfo & Chr(Buffer(k))
				k = k + 1
			Next j
		Next i
		
	End Function
	
	''' <summary>
	''' Records of 5 bytes, so a length byte below 17 gives no record and returns "".
	''' </summary>
	Private Function Build_Devices_5X(ByRef Buffer() As Byte) As String
		
		Dim i, j, k, n As Integer
		
		Build_Devices_5X = ""
		n = (Buffer(0) - 12) \ 5
		k = 11
		For i = 1 To n
			For j = 1 To 5
				Build_Devices_5X = Build_Devices_5X & Chr(Buffer(k))
				k = k + 1
			Next j
		Next i
		
	End Function
	
	Private Function Build_Devices_6X(ByRef Buffer() As Byte) As String
		
		Dim i, j, k, n As Integer
		
		Build_Devices_6X = ""
		n = (Buffer(0) - 12) \ 6
		k = 11
		For i = 1 To n
			For j = 1 To 6
				Build_Devices_6X = Build_Devices_6X & Chr(Buffer(k))
				k = k + 1
			Next j
		Next i
		
	End Function
	
	Private Function Build_Keys(ByRef Buffer() As Byte) As String
		
		Dim i, j, k, n As Integer
		
		Build_Keys = ""
		' Uses the same 6-byte record count as Build_Devices_6X; only the roles of the loop
		' variables differ.
		n = (Buffer(0) - 12) \ 6
		i = 11
		For j = 1 To n
			For k = 1 To 6
				Build_Keys = Build_Keys & Chr(Buffer(i))
				i = i + 1
			Next k
		Next j
		
	End Function
	
	Private Function Build_Keys_OEM(ByRef Buffer() As Byte) As String
		
		Dim i, j, k, n As Integer
		
		Build_Keys_OEM = ""
		' Records of 21 bytes, so Buffer(0) = 54 gives 42 \ 21 = 2 records.
		n = (Buffer(0) - 12) \ 21
		k = 11
		For i = 1 To n
			For j = 1 To 21
				Build_Keys_OEM = Build_Keys_OEM & Chr(Buffer(k))
				k = k + 1
			Next j
		Next i
		
	End Function
	
	Private Function Build_Key_BUT(ByVal xxData As String) As String
		
		Dim Res, len1, n, x As Integer
		
		' Input must be one leading character plus whole 5-character groups. Any other length,
		' including empty, returns "".
		If xxData = "" Then Build_Key_BUT = "" : Exit Function
		len1 = Len(xxData) - 1
		If len1 Mod 5 <> 0 Then Build_Key_BUT = "" : Exit Function
		n = len1 \ 5
		' With no group, seven Chr(255) fill the slot. Either way the result starts with Chr(10)
		' and ends with the first input character, so a single group also gives 9 characters.
		If n = 0 Then
			Build_Key_BUT = Chr(10) & Chr(255) & Chr(255) & Chr(255) & Chr(255)
			Build_Key_BUT = Build_Key_BUT & Chr(255) & Chr(255) & Chr(255)
		Else
			Build_Key_BUT = Chr(10)
			For x = 0 To n - 1
				' Each group is written in reverse order after two Chr(0), so "A12345" becomes
				' Chr(10), Chr(0), Chr(0), "54321", "A".
				Build_Key_BUT = Build_Key_BUT & Chr(0) & Chr(0) & Mid(xxData, x * 5 + 6, 1) & Mid(xxData, x * 5 + 5, 1)
				Build_Key_BUT = Build_Key_BUT & Mid(xxData, x * 5 + 4, 1) & Mid(xxData, x * 5 + 3, 1) & Mid(xxData, x * 5 + 2, 1)
			Next x
		End If
		Build_Key_BUT = Build_Key_BUT & Mid(xxData, 1, 1)
		
	End Function
	
	Private Function Build_Key(ByRef Buffer() As Byte) As String
		
		Dim i, k As Integer
		
		Build_Key = ""
		k = 11
		' Always reads 13 bytes from index 11, whatever the length byte says, so Buffer needs at
		' least 24 elements.
		For i = 1 To 13
			Build_Key = Build_Key & Chr(Buffer(k))
			k = k + 1
		Next i
		
	End Function
	
	Private Function Build_EpromData_BUT(ByVal xxData As String) As String
		
		Dim k, i As Integer
		
		Build_EpromData_BUT = ""
		' Each character becomes two hex digits of its character code, so "AB" gives "4142".
		For i = 1 To Len(xxData)
			Build_EpromData_BUT = Build_EpromData_BUT & hex0(Asc(Mid(xxData, i, 1)), 2)
		Next i
		
	End Function
	
	Private Function Build_EpromData(ByRef Buffer() As Byte) As String
		
		Dim i, k As Integer
		
		Build_EpromData = ""
		' The byte count comes from Eprom_dLen, the length of the current request, not from the
		' reply's length byte.
		For i = 11 To 10 + Eprom_dLen
			Build_EpromData = Build_EpromData & hex0(Buffer(i), 2)
		Next i
		
	End Function
	
	Private Function Build_ServiceData(ByRef Buffer() As Byte) As String
		
		Dim i As Integer
		
		Build_ServiceData = ""
		' Stops two short of the length byte, leaving out the last two frame positions; in frames
		' built here these hold the checksum and the CR.
		For i = 11 To Buffer(0) - 2
			Build_ServiceData = Build_ServiceData & Chr(Buffer(i))
		Next i
		
	End Function
	
	Private Function Build_DateTime_BUT(ByVal xxData As String) As String
		
		Dim cent, e_z As Boolean
		Dim yr, mt, dy, hr, mn, sc, xx As String
		Dim x As Integer
		Dim weekday As String
		
		' Input characters are ordered second, minute, hour, weekday with flags, day, month, year.
		' Any length other than 7 returns "".
		If Len(xxData) <> 7 Then Build_DateTime_BUT = "" : Exit Function
		
		' Each byte is printed as its hex digits, so &H25 shows as 25. Day and hour are
		' space-padded, and the other fields are zero-padded.
		dy = hexS(Asc(Mid(xxData, 5, 1)), 2)
		mt = hex0(Asc(Mid(xxData, 6, 1)), 2)
		yr = "20" & hex0(Asc(Mid(xxData, 7, 1)), 2)
		
		x = Asc(Mid(xxData, 4, 1))
		' Bits 7 and 6 are flags and are stripped before the weekday is read. For example, &H83
		' sets e_z and leaves 3, which maps to "2".
		If (x And 128) = 128 Then e_z = True : x = x Xor 128
		If (x And 64) = 64 Then cent = True : x = x Xor 64
		' Value 0 maps to "6" and 1..6 map to "0".."5". Anything from 7 on becomes "-".
		Select Case x
			Case 0
				weekday = "6"
			Case 1
				weekday = "0"
			Case 2
				weekday = "1"
			Case 3
				weekday = "2"
			Case 4
				weekday = "3"
			Case 5
				weekday = "4"
			Case 6
				weekday = "5"
			Case Else
				weekday = "-"
		End Select
		
		hr = hexS(Asc(Mid(xxData, 3, 1)), 2)
		mn = hex0(Asc(Mid(xxData, 2, 1)), 2)
		sc = hex0(Asc(Mid(xxData, 1, 1)), 2)
		
		Build_DateTime_BUT = weekday & " " & dy & "." & mt & "." & yr & " " & hr & ":" & mn & ":" & sc
		
		' Each trailing date repeats the same day, month and year when its flag is set; otherwise
		' "00.00.0000" is appended.
		If e_z Then
			Build_DateTime_BUT = Build_DateTime_BUT & " " & dy & "." & mt & "." & yr
		Else
			Build_DateTime_BUT = Build_DateTime_BUT & " 00.00.0000"
		End If
		
		If cent Then
			Build_DateTime_BUT = Build_DateTime_BUT & " " & dy & "." & mt & "." & yr
		Else
			Build_DateTime_BUT = Build_DateTime_BUT & " 00.00.0000"
		End If
		
	End Function
	
	Private Function Build_DateTime(ByRef Buffer() As Byte) As String
		
		Dim cent, e_z As Boolean
		Dim ix, iy, iz, mn, sc, hh, dy, mt, yr As String
		Dim x As Integer
		Dim weekday As String
		
		' Bytes 11..18 hold day, month, two year bytes, weekday, hour, minute and second. The year
		' is the two year fields joined.
		dy = str0(Buffer(11), 2)
		mt = str0(Buffer(12), 2)
		yr = str0(Buffer(13), 2) & str0(Buffer(14), 2)
		Select Case Buffer(15)
			Case 0, 1, 2, 3, 4, 5, 6
				weekday = CStr(Buffer(15))
			Case Else
				weekday = "-"
		End Select
		hh = str0(Buffer(16), 2)
		mn = str0(Buffer(17), 2)
		sc = str0(Buffer(18), 2)
		
		Build_DateTime = weekday & " " & dy & "." & mt & "." & yr & " " & hh & ":" & mn & ":" & sc
		
		' For these device kinds bytes 19..26 are not read, and fixed zero dates keep the output
		' the same shape.
		If IsOemDevice = True Or IsAcmDevice = True Or IsProDevice = True Then
			Build_DateTime = Build_DateTime & " 00.00.0000 00.00.0000"
			Exit Function
		End If
		
		' Bytes 19..22 and 23..26 each hold a further day, month and two-part year.
		dy = strS(Buffer(19), 2)
		mt = str0(Buffer(20), 2)
		yr = str0(Buffer(21), 2) & str0(Buffer(22), 2)
		Build_DateTime = Build_DateTime & " " & dy & "." & mt & "." & yr
		
		dy = strS(Buffer(23), 2)
		mt = str0(Buffer(24), 2)
		yr = str0(Buffer(25), 2) & str0(Buffer(26), 2)
		Build_DateTime = Build_DateTime & " " & dy & "." & mt & "." & yr
		
	End Function
	
	Private Function Build_X_Level(ByRef Buffer() As Byte) As String
		
		Dim i As Integer
		
		Build_X_Level = ""
		For i = 11 To Buffer(0) - 2
			Build_X_Level = Build_X_Level & Chr(Buffer(i))
		Next i
		
	End Function
	
	Private Function Build_HexBufData(ByRef Buffer() As Byte) As String
		
		Dim i As Integer
		Dim sx As String
		
		Build_HexBufData = ""
		' Covers the same span as Build_ServiceData but gives two hex digits per byte, so n bytes
		' return 2n characters.
		For i = 11 To Buffer(0) - 2
			sx = hex0(Buffer(i), 2)
			Build_HexBufData = Build_HexBufData & sx
		Next i
		
	End Function
	
	Private Function Build_SerialNo_BUT(ByVal p As String) As String
		
		Dim i As Integer
		Dim sx As String
		
		Build_SerialNo_BUT = ""
		' The four characters are written in reverse order after "16", so codes 1, 2, 3, 4 give
		' "1604030201".
		If Len(p) <> 4 Then Build_SerialNo_BUT = "" : Exit Function
        For i = 4 To 1 Step -1
            sx = hex0(Asc(Mid(p, i, 1)), 2)
            Build_SerialNo_BUT = Build_SerialNo_BUT & sx
        Next i
		Build_SerialNo_BUT = "16" & Build_SerialNo_BUT
		
	End Function
	
	Private Function Build_Pointer_BUT(ByVal p As String) As String
		
		Dim x As Integer
		Dim y As Integer
		
		Dim sx As String
		
		' Output is ten hex digits: characters 1 and 2, one selected byte, character 8, then "00".
		If Len(p) <> 8 Then Build_Pointer_BUT = "" : Exit Function
		sx = hex0(Asc(Mid(p, 1, 1)), 2)
		Build_Pointer_BUT = sx
		sx = hex0(Asc(Mid(p, 2, 1)), 2)
		Build_Pointer_BUT = Build_Pointer_BUT & sx
		x = Asc(Mid(p, 3, 1))
		' The code of character 3 picks the third output byte. Codes 1, 2 and 3 select character
		' 5, 6 or 7, and any other value selects character 4, so code 2 takes character 6.
		Select Case x
			Case 1, 2, 3
				y = Asc(Mid(p, 4 + x, 1))
			Case Else
				y = Asc(Mid(p, 4, 1))
		End Select
		sx = hex0(y, 2)
		Build_Pointer_BUT = Build_Pointer_BUT & sx
		sx = hex0(Asc(Mid(p, 8, 1)), 2)
		Build_Pointer_BUT = Build_Pointer_BUT & sx
		
		Build_Pointer_BUT = Build_Pointer_BUT & "00"
		
	End Function
	
	Private Function Build_Version_BUT(ByVal v As String) As String
		
		Dim w As Integer
		
		Dim audio, m1, m2, n1, n2 As Integer
		
		Dim x1, y1, x2, y2, x3, y3, dayStr As String
		Dim yy, mm, dd As String
		
		' Characters 1 and 2 give version and release as unpadded hex. Character 3 holds two 4-bit
		' values, with the high one shown last and the low one in the middle, and character 4
		' leads the date part.
		If Len(v) <> 6 Then Build_Version_BUT = "" : Exit Function
		
		w = Asc(Mid(v, 1, 1)) 'version
		x1 = Hex(w)
		
		w = Asc(Mid(v, 2, 1)) 'release
		y1 = Hex(w)
		
		w = Asc(Mid(v, 3, 1))
		' For &H5C the high nibble is 5 and the low nibble is 12.
		n1 = (w And 240) \ 16
		n2 = w And 15
		
        mm = str0(n1, 2)
        dd = str0(n2, 2)

        dayStr = hexS(Asc(Mid(v, 4, 1)), 2)
        x2 = hexS(Asc(Mid(v, 5, 1)), 2)

        yy = hex0(Asc(Mid(v, 6, 1)), 2)
		
		Build_Version_BUT = "V" & x1 & "." & y1 & " - " & dayStr & "." & dd & "." & mm
		
	End Function
	
	Private Function Build_Version(ByRef Buffer() As Byte) As String
		
		Dim audio, m1, m2, n1, n2 As Integer
		
		Dim x1, y1, x2, x3, y3, dayStr As String
		Dim xx, yy, mm, dd As String
		
		' Bytes 11..13 form the date part in hex. Byte 14 holds version in its high nibble and
		' release in its low nibble, so &H23 gives "V2.3".
		dayStr = hexS(Buffer(11), 2)
		
		xx = hex0(Buffer(12), 2)
		yy = hex0(Buffer(13), 2)
		
		x1 = Hex(Buffer(14) \ 16) 'version
		y1 = Hex(Buffer(14) And &HFS) 'release
		
		Build_Version = "V" & x1 & "." & y1 & " - " & dayStr & "." & xx & "." & yy
		
	End Function
	
	Private Function Build_AddOnConfigData(ByRef Buffer() As Byte) As String
		
		Dim i As Integer
		
		Build_AddOnConfigData = ""
		For i = 11 To Buffer(0) - 2
			Build_AddOnConfigData = Build_AddOnConfigData & hex0(Buffer(i), 2)
		Next i
		
	End Function
	
	Private Function Get_CommData(ByRef xdata As String) As Integer
		
		Dim bx, n As Integer
		Dim retinfo As String
		
		On Error GoTo ErrExit
		' Returns 0 after pause(1) when nothing is waiting. Otherwise it appends all available
		' input to xdata and returns its length.
		n = Comm_InBufferCount
		If n = 0 Then pause(1) : Return 0
		retinfo = Comm_Input
		xdata = xdata & retinfo
		Get_CommData = Len(retinfo)
		
ExitFunc:
		Exit Function
ErrExit:
		' On a port error, xdata is replaced by the description in parentheses, so its earlier
		' contents are lost, and -6 is returned.
		xdata = "(" & Err.Description & ")"
		Get_CommData = -6
		Resume ExitFunc
		
	End Function
	
	Private Function Clear_Comm() As Boolean
		
		Dim s As String
		
		On Error GoTo ErrExit
		
		' Reading repeats until the input count is 0 after a pause, so bytes that arrive during
		' the pause are drained too.
		Do While Comm_InBufferCount > 0
			s = Comm_Input
			If IsButReader Then
				pause(40) 'Delay ist notwendig kann sonst zu Problemen beim BUT führen!
			Else
				pause(100)
			End If
		Loop 
		
		' This is reached only when the loop ends without error; the error path returns the
		' default False.
		Clear_Comm = True
ExitFunc:
		Exit Function
ErrExit:
		s = "(" & Err.Description & ")"
		Resume ExitFunc
		
	End Function
	
	Private Function Open_Comm(ByRef retinfo As String) As Boolean
		
		Dim errNr As Integer
		Dim errInfo As String
		
		' Any error from opening the port is captured, so retinfo gets its description and the
		' function returns False. On success, retinfo is left as it was.
		On Error Resume Next
		Comm_PortOpen = True
		errNr = Err.Number
		errInfo = "(" & Err.Description & ")"
		On Error GoTo 0
		If errNr <> 0 Then
			retinfo = errInfo
			Exit Function
		End If
		Open_Comm = True
		
	End Function
	
	''' <summary>
	''' Copies frame buf into bufX, then XORs bufX from index 2 onward with a 5-byte key built from
	''' the device type and serial number; buf itself is not changed.
	''' </summary>
	Private Sub Crypto(ByVal DeviceTyp As Byte, ByVal DeviceSNr As Integer, ByRef buf() As Byte, ByRef bufX() As Byte, ByVal dLenOfs As Integer)
		
		Dim i, j, k, m As Integer
		
		Dim b(5) As Byte
		
		' A 256-element bufX is cleared only up to index 249, so bytes 250..255 keep their earlier
		' contents.
		If bufX.Length = 256 Then m = 250 Else m = bufX.Length
		Array.Clear(bufX, 0, m)
		
		For i = 0 To buf(0)
            bufX(i) = buf(i)
		Next i
		
		b(0) = DeviceTyp
        ' b(0) holds the device type and b(1..4) hold the serial number high byte first, before
        ' each key byte is XORed with a fixed value.
        Insert_DeviceSNr(DeviceSNr, 1, b)
        b(0) = CByte(b(0) Xor Asc("H"))
		b(1) = CByte(b(1) Xor Asc("a"))
		b(2) = CByte(b(2) Xor BI_CMD_READ_RDR_SW_VERSION)
		b(3) = CByte(b(3) Xor BI_CMD_READ_RDR_SW_VERSION)
		b(4) = CByte(b(4) Xor BI_CMD_INITIALIZE_RDR)
		
		j = 2
		k = 4
		' bufX(0)-3 bytes are processed, using key bytes in the order b(4) down to b(0).
		For i = 1 To bufX(0) - 3
            bufX(j) = CByte(bufX(j) Xor b(k))
            ' After index dLenOfs the index jumps by 3, so the two bytes that follow dLenOfs are
            ' never changed.
            If j = dLenOfs Then j = j + 3 Else j = j + 1
			' After b(0) has been used, the five key bytes are rotated left by 3 bits as one
			' 40-bit value. b(5) keeps the old b(0) so that its top three bits move into b(4).
			If k = 0 Then
				b(5) = b(0)
                b(0) = CByte((((b(0) And &H1FS) * &H8S) + ((b(1) And &HE0S) \ CByte(&H20))))
                b(1) = CByte((((b(1) And &H1FS) * &H8S) + ((b(2) And &HE0S) \ CByte(&H20))))
                b(2) = CByte((((b(2) And &H1FS) * &H8S) + ((b(3) And &HE0S) \ CByte(&H20))))
                b(3) = CByte((((b(3) And &H1FS) * &H8S) + ((b(4) And &HE0S) \ CByte(&H20))))
                b(4) = CByte((((b(4) And &H1FS) * &H8S) + ((b(5) And &HE0S) \ CByte(&H20))))
                k = 4
            Else
                k = k - 1
            End If
        Next i
		
	End Sub
	
	Private Function Extract_DeviceSNr(ByVal idx As Integer, ByRef Buffer() As Byte) As Integer
		
		Dim i As Integer
		Dim sx, s As String
		
		s = ""
		' The four bytes are read high byte first, so 00 01 E2 40 gives "0001E240" and thus
		' 123456.
		For i = idx To idx + 3
			sx = hex0(Buffer(i), 2)
			s = s & sx
		Next i
		
		Extract_DeviceSNr = valHexStrI(s)
		
	End Function
	
    Private Function valHexStrI(ByVal v As String) As Integer
		
		Dim s As String
        Dim d As Long
		
		On Error GoTo Err_Handler
		
		' If the conversion raises an error, control resumes at Err_Exit with d still 0, so the
		' result is 0.
		s = "&H" & v
        d = CLng(s)
		If d > 2147483647 Then
			d = Val(s)
		End If
Err_Exit:
        On Error Resume Next
        valHexStrI = d
        Exit Function
Err_Handler:
        Resume Err_Exit

	End Function
	
	Private Function strSpace(ByVal s As String, ByVal stellen As Integer) As String
		
		' Pads with spaces and cuts to exactly stellen characters, so "ab" with 4 gives "ab  " and
		' "abcdef" gives "abcd".
		strSpace = Left(s & StringS(" ", stellen), stellen)
		
	End Function
	
	Private Function hex0(ByVal x As Integer, ByVal stellen As Integer) As String
		
		' Right keeps only the last stellen digits, so hex0(&H1234, 2) gives "34". A negative
		' value shows its two's complement, so hex0(-1, 4) gives "FFFF".
		hex0 = Right(StringS("0", stellen) & Hex(x), stellen)
		
	End Function
	
	Private Function hexS(ByVal x As Integer, ByVal stellen As Integer) As String
		
		' Works like hex0 but pads with spaces, so hexS(5, 2) gives " 5".
		hexS = Right(StringS(" ", stellen) & Hex(x), stellen)
		
	End Function
	
	Private Sub Insert_SequenceNr2(ByVal idx As Integer, ByRef Buffer() As Byte)
		
		Dim sx, sy As String
		
		' The first call starts from a random value; later calls count up and wrap from 32000 to
		' 1. SequenceNr is a shared field, and Build_PRO_RFCommand reports it as AES_SequenceNr.
		If SequenceNr = 0 Then
			Randomize()
			SequenceNr = CInt(Rnd(0) * 32000)
		End If
		SequenceNr = SequenceNr + 1
		If SequenceNr > 32000 Then SequenceNr = 1
		' Written high byte first, so 300 becomes "012C" and is stored as &H01, then &H2C.
		sy = hex0(SequenceNr, 4)
		sx = Mid(sy, 1, 2)
        Buffer(idx) = CByte(Val("&H" & sx))
        sx = Mid(sy, 3, 2)
        Buffer(idx + 1) = CByte(Val("&H" & sx))
		
	End Sub
	
	Private Sub Insert_EpromAdr2(ByVal idx As Integer, ByRef Buffer() As Byte)
		
		Dim sx, sy As String
		
		sy = hex0(Eprom_dAdr, 4)
		' Written low byte first, so &H1234 is stored as &H34, &H12.
		sx = Mid(sy, 3, 2)
        Buffer(idx) = CByte(Val("&H" & sx))
        sx = Mid(sy, 1, 2)
        Buffer(idx + 1) = CByte(Val("&H" & sx))
		
	End Sub
	
	Private Sub Insert_EpromAdr3(ByVal idx As Integer, ByRef Buffer() As Byte)
		
		Dim sx, sy As String
		
		sy = hex0(Eprom_dAdr, 6)
		' Three bytes are written low byte first, so &H012345 becomes &H45, &H23, &H01.
		sx = Mid(sy, 5, 2)
        Buffer(idx) = CByte(Val("&H" & sx))
        sx = Mid(sy, 3, 2)
        Buffer(idx + 1) = CByte(Val("&H" & sx))
        sx = Mid(sy, 1, 2)
        Buffer(idx + 2) = CByte(Val("&H" & sx))
		
	End Sub
	
    Private Sub Insert_IndexNr2(ByVal IndexNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte, ByVal DecrIndexNr As Boolean)
		
		Dim sx, sy As String
		
		If DecrIndexNr Then
            ' The value is masked to 16 bits before the decrement. An IndexNr of 0 therefore
            ' becomes -1, which hex0 turns into "FFFF", stored as &HFF, &HFF.
            IndexNr = IndexNr And 65535
            IndexNr = IndexNr - 1
		End If
		sy = hex0(IndexNr, 4)
		sx = Mid(sy, 3, 2)
        Buffer(idx) = CByte(Val("&H" & sx))
        sx = Mid(sy, 1, 2)
        Buffer(idx + 1) = CByte(Val("&H" & sx))
		
	End Sub
	
	Private Sub Insert_DeviceSNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)
		
		Dim i As Integer
		Dim sx, sy As String
		
		sy = hex0(DeviceSNr, 8)
		' Four bytes are written high byte first, so &H1234ABCD becomes &H12, &H34, &HAB, &HCD at
		' idx..idx+3.
		For i = 1 To 8 Step 2
			sx = Mid(sy, i, 2)
            Buffer(idx) = CByte(Val("&H" & sx))
            idx = idx + 1
        Next i
		
	End Sub

    Private Sub Insert_KDS_SNr(ByVal DeviceSNr As Integer, ByVal idx As Integer, ByRef Buffer() As Byte)

        Dim i As Integer
        Dim sx, sy As String

        sy = hex0(DeviceSNr, 8)
        ' Only the last four hex digits are kept, each stored as its character code, so &H1234ABCD
        ' gives the codes of "A", "B", "C", "D".
        For i = 5 To 8
            sx = Mid(sy, i, 1)
            Buffer(idx) = CByte(Asc(sx))
            idx = idx + 1
        Next i

    End Sub
	
End Class
