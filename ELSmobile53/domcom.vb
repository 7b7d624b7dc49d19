' Sends commands to devices identified by a type and a serial number, and reports failures to the
' user. A dalvobex.dalbevio object builds and decodes the packets, and an STKCom4Dll object sends
' them. Callers go through Send_DomCom, which blocks re-entry and turns raised errors into a False
' result. Send_DomComX then maps the command string to a command byte, picks the AES key and
' retries according to the return code, while Send_STKCom4 handles sync words, the broadcast step
' and the packet exchange. Create_DomCom must run first, and ELSPro_Login must succeed before
' commands that use the key held in PRO_AESKey32.
Option Strict Off
Option Explicit On

Imports dalvobex
Imports STKCom4

Module domcom
	
	''' <summary>
	''' Created by Create_DomCom and used by every send path, so it must exist before any other
	''' member here is called.
	''' </summary>
	Public dalvobex As Global.dalvobex.dalbevio
	
	'ELS Commands
	Public Const EVENT_NO_DATA As String = "<NODATA>"
	
	''' <summary>
	''' Command strings passed as cmd2. Send_DomComX turns each one into a single command byte, and
	''' a second character of "8" sets that byte's high bit.
	''' </summary>
	Public Const DC_CMD_GETEPROM As String = "C"
	Public Const DC_CMD_SETDATETIME As String = "D"
	Public Const DC_CMD_GETDATETIME As String = "E"
	Public Const DC_CMD_PRO_OPENDOOR As String = "M8°"
	Public Const DC_CMD_GETSERIALNO As String = "N"
	Public Const DC_CMD_GETCARDS As String = "T"
	
	Public Const DC_CMD_SETZEITZONEN As String = "L"
	Public Const DC_CMD_SETFEIERTAGE As String = "K"
	Public Const DC_CMD_SETFERIEN As String = "P8"
	Public Const DC_CMD_SOFTRESET As String = "X"
	Public Const DC_CMD_DELETEALLKEYS As String = "H"
	Public Const DC_CMD_SETTRANSPONDER As String = "F"
	Public Const DC_CMD_PRO_GETBATTERYDATA As String = "S8°"
	Public Const DC_CMD_PRO_GETDOMPRODDATA As String = "R6"
	Public Const DC_CMD_PRO_GETDOMPRODDATA_SC As String = "U6"
	Public Const DC_CMD_PRO_GETAESKEY As String = "O°"
	Public Const DC_CMD_PRO_SENDAUTHENT As String = "R°"
	Public Const DC_CMD_PRO_GETDEVICEPARA As String = "R8°"
	Public Const DC_CMD_GETVERSION As String = "Q"
	Public Const DC_CMD_PRO_GETIDDATA As String = "V8"
	Public Const DC_CMD_PRO_GETTRSPMODE As String = "T8"
	Public Const DC_CMD_PRO_GETEVENTBLOCK As String = "K8"
	Public Const DC_CMD_PRO_GETVEPROM As String = "D8"
	Public Const DC_CMD_PRO_ACM3_EVTXMODE As String = "4³"
	Public Const DC_CMD_PRO_SETTRSPMODE As String = "H8°"
	Public Const DC_CMD_PRO_SETDEVICEPARA As String = "Q8°"
	Public Const DC_CMD_PRO_SETIDDATA As String = "U8°"
	Public Const DC_CMD_PRO_DELBLACKLIST_ALL As String = "W°"
	Public Const DC_CMD_PRO_SETBLACKLIST As String = "V°"
	Public Const DC_CMD_PRO_GETINITIALDATE As String = "U8°"
	Public Const DC_CMD_PRO_GETSERVICEDATA As String = "88°"
	Public Const DC_CMD_PRO_SETTZI As String = "68"
	Public Const DC_CMD_PRO_GETTZI As String = "78"
	
	Public Const DC_STRING_STATUS1 As String = "STATUS 1"
	
	
	Public PDA_SERIAL_NR As Integer
	Public ANLAGEN_NR As Integer
	'Retries
	
	Private Const MAX_TIMEOUT1_RETRY As Integer = 3
	Private Const MAX_TIMEOUT2_RETRY As Integer = 3
	Private Const MAX_TIMEOUT2x_RETRY As Integer = 3
	Private Const MAX_AUSWERT1_RETRY As Integer = 3
	Private Const MAX_AUSWERT2_RETRY As Integer = 3
	
	''' <summary>
	''' Polled by Send_DomComX before and after each send. Send_DomCom clears it at the start of
	''' every command.
	''' </summary>
	Public DC_CancelRequest As Boolean
	''' <summary>
	''' Set for the duration of Send_DomCom so that a second call made while one is running is
	''' refused instead of sharing the link.
	''' </summary>
	Public DC_Busy As Boolean
	''' <summary>
	''' Holds the last Send_STKCom4 result. It is only written on the STKCom4 path and is reset to 0
	''' by each Send_DomCom.
	''' </summary>
	Public LastDCReturnCode As Integer
	
	''' <summary>
	''' Time of the last packet exchange. A command sent less than 2500 ms later skips the broadcast
	''' step, and a value of 0 forces the broadcast again.
	''' </summary>
	Private LastRFTickCount4 As Integer
	
	''' <summary>
	''' Session key stored by ELSPro_Login and loaded into stkcom4 and dalvobex for every command
	''' outside the ProKey set.
	''' </summary>
	Private PRO_AESKey32 As String = ""
	
	''' <summary>
	''' Read after Handle_DeviceBroadcast4 succeeds, to take the sync word for the following
	''' packets.
	''' </summary>
	Public xBroadcastData As ELS_CONSTS_FCTS.BroadcastDataType
	
	Private Const USE_WAKEUPCARD As Boolean = True
	
	''' <summary>
	''' Table of 256 rows by 3 columns, filled from DlgMF.dat. Columns hold the command code, the
	''' raw second field and the description.
	''' </summary>
	Private DlgMF(0 To 255, 0 To 2) As String
	
	Public Sub DC_Initialize()
		'======================
		Dim FName As String = WorkingDir & "DlgMF.dat"
		' Without the file the table stays empty and no error is shown.
		If FileExists(FName, False) = False Then Exit Sub
		
		Dim LineX As String
		Dim Elem() As String = New String() {"", "", ""}
		Dim RowIdx As Integer
		
		Dim FN As Integer
		Try

            FN = FreeFile()
            FileOpen(FN, FName, OpenMode.Input)
            Do While EOF(FN) = False

                LineX = LineInput(FN)
                ' The limit of 3 keeps any further tabs inside the description field, so only
                ' lines with fewer than two tabs are rejected.
                Elem = Split(LineX, vbTab, 3, CompareMethod.Text)
                If Elem.Length = 3 Then
                    '====
                    Dim CmdCode As String = Elem(0)
                    ' The row comes from the last two characters of the second field, as read by
                    ' valHexStrI. Two hex digits always fall inside the 0 to 255 rows of the
                    ' table.
                    RowIdx = valHexStrI(Right(Elem(1), 2))
                    Dim DescX As String = Elem(2)
                    DlgMF(RowIdx, 0) = CmdCode
                    DlgMF(RowIdx, 1) = Elem(1)
                    If DescX = "" Then DescX = "<No command description available>"
                    DlgMF(RowIdx, 2) = DescX
                Else
                    ' A malformed line is signalled and skipped, and reading goes on with the next
                    ' line.
                    Beep()
                End If

			Loop 
		Catch ex As System.Exception

		End Try
		
		Try

            ' This runs in its own Try after reading, so an error during reading still leads to a
            ' close attempt, and the rows read so far are kept.
            FileClose(FN)

        Catch ex As System.Exception
			Beep()
		End Try
		
	End Sub
	
	''' <summary>
	''' Maps an 8-digit hex STKCom4 error code to its name. Entries ending in XX only match when the
	''' caller has already masked the last two digits, as Send_STKCom4 does. For example, "2000000B"
	''' with DoEnclose set gives "(STK_ERROR_RECEIVE_TIMEOUT)".
	''' </summary>
	Public Function STKCom_Error(ByVal HexErrNr8 As String, Optional ByVal DoEnclose As Boolean = True) As String
		'PDA Return codes
		Dim RetStr As String
		
		Select Case HexErrNr8
			Case "80" 'WaitForSingleObject returned <WAIT_ABANDONED>
				RetStr = "WaitForSingleObject returned <WAIT_ABANDONED>"
			Case "20000001"
				RetStr = "STK_ERROR_NOT_INITIALIZED"
			Case "20000002"
				RetStr = "STK_ERROR_ALREADY_INITIALIZED"
			Case "20000003"
				RetStr = "STK_ERROR_VCP_NOT_OPENED"
			Case "20000004"
				RetStr = "STK_ERROR_BAD_LENGTH"
			Case "20000005"
				RetStr = "STK_ERROR_WAIT_ABANDONED"
			Case "20000006"
				RetStr = "STK_ERROR_TIMEOUT"
			Case "20000007"
				RetStr = "STK_ERROR_CANNOT_OPEN_TRACEFILE"
			Case "20000008"
				RetStr = "STK_ERROR_RECEIVE_NOT_ACTIVE"
			Case "20000009"
				RetStr = "STK_ERROR_WRONG_DATA_RECEIVED"
			Case "2000000A"
				RetStr = "STK_ERROR_PHY_ACK_TIMEOUT"
			Case "2000004A"
				RetStr = "STK_ERROR_PHY_ACK_TIMEOUT"
			Case "2000000B"
				RetStr = "STK_ERROR_RECEIVE_TIMEOUT"
			Case "2000E00B"
				RetStr = "STK_ERROR_PHY_ACK_TIMEOUT_X"
			Case "2000000C"
				RetStr = "STK_ERROR_PHY_NACK_RECEIVED"
			Case "2000000D"
				RetStr = "STK_ERROR_RECEIVE_ACTIVE"
			Case "2000000E"
				RetStr = "STK_ERROR_RECEIVE_NOT_SET"
			Case "2000000F"
				RetStr = "STK_ERROR_RECEIVE_THREAD2_ERROR"
			Case "2000E01D"
				RetStr = "STK_ERROR_RECEIVE_ACTIVE"
			Case "3000101E"
				RetStr = "STK_ERROR_WRONG_DATA_RECEIVED"
			Case "2000A006"
				RetStr = "STK_ERROR_PHY_ACK_TIMEOUT"
			Case "2000D0XX", "2000E0XX" 'STK_ERROR_PHY_ACK_TIMEOUT 20000A00+Toggle Bit (LSB)+Byte2 -> Toggle Bit Fehler
				RetStr = "STK_ERROR_PHY_ACK_TIMEOUT"
			Case "3000FFXX" 'STK_ERROR_WRONG_PHY_ACK_DATA_RECEIVED 30001000+Toggle Bit (LSB)+Byte2) -> Toggle Bit Fehler
				RetStr = "STK_ERROR_WRONG_PHY_ACK_DATA_RECEIVED"
			Case "300010XX" 'STK_ERROR_WRONG_DATA_RECEIVED 30001000+Toggle Bit (LSB)+Byte2) -> Toggle Bit Fehler
				RetStr = "STK_ERROR_WRONG_DATA_RECEIVED"
			Case Else
				RetStr = "<Unknown STK_ERROR.!>"
		End Select
		
		If DoEnclose Then
			STKCom_Error = "(" & RetStr & ")"
		Else
			STKCom_Error = RetStr
		End If
		
	End Function
	
	''' <summary>
	''' Sends SendAuthent with type plus serial in the hex buffer, and returns True only for a
	''' 10-character reply. On success it shows text t(120). GotNoAnswer is True only when the
	''' device never answered, which Send_DomComX reports without a message box.
	''' </summary>
	Public Function ELSPro_Authenticate(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByRef GotNoAnswer As Boolean) As Boolean
		Dim CmdPro As String
		Dim xReturn As String
		Dim RetInfo As String
		
		Pause(400)
		
		CmdPro = DC_CMD_PRO_SENDAUTHENT
		
		xReturn = ""
		GotNoAnswer = False
		' Device 3 with PDA_SERIAL_NR is set before the EPROM address and buffer, as in
		' ELSPro_Login.
		dalvobex.Set_AnlagenDevice(CByte(3), PDA_SERIAL_NR)
		
		dalvobex.Set_EpromAddr(CByte(5), -1)
		dalvobex.Set_EpromHexBuf(DeviceTyp & DeviceSNr)
		If Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, CmdPro, -1, xReturn) = False Then
			dalvobex.PRO_DisableSNrCheck = CBool(0)
			DisplayDebug("Command: R (SendAuthent) failed.!", True)
			If xReturn = EVENT_NO_DATA Then GotNoAnswer = True
			Exit Function
		End If
		'========
		If Len(xReturn) <> 10 Then
			RetInfo = using1S("Command: R (SendAuthent) failed with wrong ReturnData: #.!", AddChr34(xReturn))
			DisplayDebug(RetInfo, True)
			MsgBox1(RetInfo, vbExclamation, "")
			Exit Function
		End If
		
		Dim GLT As Integer = 120
		RetInfo = t(GLT) & "."
		MsgBox1(RetInfo, vbInformation, "")
		
		ELSPro_Authenticate = True 'authentication successful
	End Function
	
	''' <summary>
	''' Two steps that must run in order. GetSerialNo reads the device's module serial, and
	''' GetAESKey then sends part of that reply to receive the 32-character session key. Only after
	''' both succeed are the key holders loaded and True returned.
	''' </summary>
	Public Function ELSPro_Login(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByRef GotNoAnswer As Boolean) As Boolean
		Dim CmdPro As String
		Dim ELS_Cmd As String
		Dim xReturn As String
		Dim RetInfo As String
		
		ELS_Cmd = DC_CMD_GETSERIALNO
		xReturn = ""
		GotNoAnswer = False
		dalvobex.Set_AnlagenDevice(CByte(3), PDA_SERIAL_NR) 'IMPORTANT: for also ACM devices !
		' Turns off the serial number check for the GetSerialNo exchange. It is switched back off
		' only when that first send fails.
		dalvobex.PRO_DisableSNrCheck = CBool(1)
		dalvobex.Set_EpromAddr(CByte(5), -1)
		dalvobex.Set_EpromHexBuf(DeviceTyp & DeviceSNr)
		If Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, ELS_Cmd, -1, xReturn) = False Then
			dalvobex.PRO_DisableSNrCheck = CBool(0)
			DisplayDebug("Command: N (GetSerialNo) failed.!", True)
			If xReturn = EVENT_NO_DATA Then GotNoAnswer = True
			Exit Function
		End If
		'========
		'Command: N (GetSerialNo) answers: <0><38><1EE38303>
		'                                                 >>>>>>>>>>
		
		Dim CReturn As String = xReturn
		CmdPro = DC_CMD_PRO_GETAESKEY
		
		
		dalvobex.Set_EpromAddr(CByte(4), -1)
		' Takes the 8 characters starting at position 11 of the GetSerialNo reply as the data for
		' GetAESKey.
		dalvobex.Set_EpromHexBuf(Mid(CReturn, 11, 8)) 'First digit is the module counter
		
		If Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, CmdPro, -1, xReturn) = False Then
			DisplayDebug("Command: O (GetAESKey) failed.!", True)
			Exit Function
		End If
		' A reply of the wrong length, or one made only of "0" characters, is refused, so no
		' unusable key reaches the key holders.
		If Len(xReturn) <> 32 OrElse xReturn = StringS("0", 32) Then
			RetInfo = using1S("Command: O (GetAESKey) failed with wrong ReturnData: #.!", AddChr34(xReturn))
			DisplayDebug(RetInfo, True)
			MsgBox1(RetInfo, vbExclamation, "")
			Exit Function
		End If
		' The key is kept in dalvobex, PRO_AESKey32 and stkcom4. Send_DomComX reloads it into
		' stkcom4 and dalvobex before every command outside the fixed-key set.
		dalvobex.PRO_SetAESKeyBuf32(xReturn, CBool(0))
		PRO_AESKey32 = xReturn
		stkcom4.AESKey32 = PRO_AESKey32
		ELSPro_Login = CBool(1)
	End Function
	
	''' <summary>
	''' Creates the dalvobex object and clears stkcom4, so that Send_DomComX creates and opens
	''' STKCom4Dll on first use. On failure it shows a German or English message chosen by LG_GR and
	''' returns False.
	''' </summary>
	Public Function Create_DomCom() As Boolean
		'===================================
		Dim ERR_Txt As String
		Dim OBJ_NAME As String = "dalvobex"
		Dim OBJ_FNAME As String = "dalvobex.dll"
		On Error GoTo ERR_CONTROL
		
		dalvobex = New Global.dalvobex.dalbevio
		
		stkcom4 = Nothing
		Create_DomCom = True
CreateEnd:
		Exit Function
		
		ERR_CONTROL: 
		ERR_Txt = Err.Description
		If LG_GR Then
			MsgBox1(using2S("Objekt: '#' (#) konnte nicht geladen werden.!", OBJ_NAME, OBJ_FNAME) & vbCrLf & "(" & ERR_Txt & ")", vbExclamation, "")
		Else
			MsgBox1(using2S("Object: '#' (#) could not be loaded.!", OBJ_NAME, OBJ_FNAME) & vbCrLf & "(" & ERR_Txt & ")", vbExclamation, "")
		End If
		Resume CreateEnd
	End Function
	
	''' <summary>
	''' Decrypts a 32-character value with AES128.Decrypt4_32 under aes.ELS2Key. The key is read
	''' once and kept in a Static for later calls.
	''' </summary>
	Public Function DecryptELS2(ByVal AESKey32 As String) As String
		Static KEY As String = ""
		
		Dim aes As AES128 = New AES128
		
		If KEY = "" Then KEY = aes.ELS2Key
		
		Dim xClearText As String = aes.Decrypt4_32(AESKey32, KEY)
		aes = Nothing
		DecryptELS2 = xClearText
		
	End Function
	
	
	
	''' <summary>
	''' Shows the device header from Build_SendDeviceDesc followed by the timeout text, in German or
	''' English according to LG_GR.
	''' </summary>
	Public Sub TimeoutMessage(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String)
		'========================
		Dim MSG_BoxTimeout As String
		
		If LG_GR Then
			MSG_BoxTimeout = "Zeitüberschreitung (Daten-Kommunikation).!" & vbCrLf
			MSG_BoxTimeout = MSG_BoxTimeout & "(Authentifizierung ok.?)"
		Else
			MSG_BoxTimeout = "Timeout (data communication).!" & vbCrLf
			MSG_BoxTimeout = MSG_BoxTimeout & "(Authentication ok.?)"
		End If
		
		
		Dim MsgText As String = Build_SendDeviceDesc(DeviceTyp, DeviceSNr, DeviceDesc)
		MsgText = MsgText & MSG_BoxTimeout
		
		If LG_GR Then
			MsgBox1(MsgText, vbExclamation, "ELS-KOMMUNIKATION")
		Else
			MsgBox1(MsgText, vbExclamation, "ELS-COMMUNICATION")
		End If
		
	End Sub
	
	''' <summary>
	''' Formats "type.serial" (for example "47.0000ABCD") together with the trimmed description
	''' through template t(121). It ends with two line breaks so the caller's message follows after
	''' a blank line.
	''' </summary>
	Private Function Build_SendDeviceDesc(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String) As String
		'====================================
		Dim xSendDevice As String = using2S("#.#", DeviceTyp, DeviceSNr)
		
		Dim GLT As Integer = 121
		Dim xSendDeviceDesc As String = using2S(t(GLT), Trim(DeviceDesc), xSendDevice)
		Build_SendDeviceDesc = xSendDeviceDesc & vbCrLf & vbCrLf
		
	End Function
	
	''' <summary>
	''' Called with action 1, it stores the current tick and returns 0. Any other value returns the
	''' milliseconds elapsed since then. If the difference is negative because the tick counter
	''' wrapped, the current tick count is returned instead.
	''' </summary>
	Private Function SendTimer1(ByVal action As Integer) As Integer
		'return the ms since SendTimer1 started or the acutal time
		'action=1: start timer
		'action=2: return time
		Static TickCount As Integer
		Dim TickCount2 As Integer
		Dim tSpan As Integer
		
		If action = 1 Then TickCount = Get_TickCount() : Exit Function
		
		TickCount2 = Get_TickCount()
		tSpan = TickCount2 - TickCount
		If tSpan < 0 Then tSpan = TickCount2
		SendTimer1 = tSpan
		
	End Function
	
	''' <summary>
	''' Entry point for one command. It refuses to run while DC_Busy is set and resets the cancel
	''' flag and last return code. Any error raised below, such as an unknown device type or no port
	''' found, goes to ErrControl and yields False with an empty retinfo. DC_Busy is cleared on both
	''' paths.
	''' </summary>
	Public Function Send_DomCom(ByVal DeviceTyp As String, ByVal DeviceSNumber As String, ByVal DeviceDesc As String, ByVal cmd As String, ByVal BlockNr As Integer, ByRef retinfo As String) As Boolean
		'===============================
		If DC_Busy = True Then retinfo = "<Send_DomCom() already in use.!>" : Exit Function
		DC_CancelRequest = CBool(0)
		DC_Busy = CBool(1)
		LastDCReturnCode = 0
		On Error GoTo ErrControl
		' When the function ends normally, execution falls through to TheEnd, so DC_Busy is
		' released here as well.
		Send_DomCom = Send_DomComX(DeviceTyp, DeviceSNumber, DeviceDesc, cmd, BlockNr, retinfo)
		
TheEnd: 
		DC_Busy = CBool(0)
		Exit Function
		
ErrControl: 
		Call Display_ErrMsg(Err, "domcom", "Send_DomCom", DeviceDesc, CBool(0))
		retinfo = ""
		Resume TheEnd
	End Function
	
	
	''' <summary>
	''' Sends one command and loops until the return code gives a final result. A success returns
	''' True with the reply in retinfo. An error text shows a message box and returns False.
	''' Cancellation, a failed broadcast (-999) and an unanswered SendAuthent or GetSerialNo return
	''' False without a message.
	''' </summary>
	Public Function Send_DomComX(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String, ByVal cmd2 As String, ByVal BlockNr As Integer, ByRef retinfo As String) As Boolean
		'===============================
		Dim xReturn As String
		Dim ErrTextX As String
		Dim Api342Mode As Boolean
		
		Dim ret As Integer

        retinfo = ""
        xReturn = ""
        Dim TimeOutX As Integer = 1000
        Dim cmd As String
		
		' Builds the command byte. For example, "K8" becomes Chr(75 Or 128), which is Chr(203).
		' "R°" stays "R" because its second character is not "8". The two product-data commands
		' use fixed codes instead.
		If cmd2.Length >= 2 Then
			If cmd2 = DC_CMD_PRO_GETDOMPRODDATA Then
				'Ignore any extra parameter
				cmd = Chr(178)
			ElseIf cmd2 = DC_CMD_PRO_GETDOMPRODDATA_SC Then 
				cmd = Chr(181)
			Else
				cmd = Mid(cmd2, 1, 1)
				If Mid(cmd2, 2, 1) = "8" Then cmd = Chr(Asc(cmd) Or 128)
			End If
		Else
			cmd = cmd2
		End If
		
	
		Dim TimeoutRetry As Integer
		Dim ExtraTimeoutRetry As Integer
		Dim TimeoutRetry2 As Integer
		Dim AuswertRetry1 As Integer
		Dim AuswertRetry2 As Integer
		
		Dim HadAuswertFehler As Boolean
		
		' Only type "47" is accepted. Any other type raises error 5, which Send_DomCom reports.
		Select Case DeviceTyp
			Case "47"
				Api342Mode = True
			Case Else
				ErrTextX = using1S("Unknown device type: #.!", DeviceTyp)
				Err.Raise(5, , ErrTextX)
		End Select
		dalvobex.THK_AESCount = 0
		
		' The retry counters are declared outside the loop and are never reset between different
		' error codes, so each limit applies to the whole command.
		Do 
			If DC_CancelRequest = True Then Exit Function
			
			If DO_DEBUGMODE Then
				DisplayDebug2(StringS("-", 150), Color.Black, True)
				If BlockNr = -1 Then
					DisplayDebug("Command: " & cmd2 & " ..........", True)
				Else
					DisplayDebug("Command: " & cmd2 & " {" & BlockNr & "} ..........", True)
				End If
				If Api342Mode = False Then
					SendTimer1(1)
				End If
			End If
			
			Dim DevTypB As Byte
			Dim xDeviceSNr As Integer
			
			DevTypB = valHexStrB(DeviceTyp)
			xDeviceSNr = valHexStrI(DeviceSNr)
			
			If Api342Mode Then
				Dim PortName2 As String = ""
				
				' STKCom4Dll is created lazily, and a port is searched for and opened only while
				' PortName is still empty.
				If stkcom4 Is Nothing Then
					'First init MUST be with no parameter
					stkcom4 = New STKCom4Dll
				End If
				If stkcom4.PortName = "" Then
					If stkcom4.FindPortNameAndOpen(PortName2) = False Then
						Err.Raise(200, , t(122))
					End If
				End If
				Dim bCmd As Byte = CByte(Asc(cmd) And &HFF)
				
				'==============
				'xReturn is Hex1BString
				Select Case cmd2
					' The commands used before and during login run under the key derived from
					' aes.ProKey. The two product-data commands also load that key into dalvobex.
					Case DC_CMD_GETSERIALNO, DC_CMD_PRO_GETAESKEY, DC_CMD_PRO_SENDAUTHENT, DC_CMD_PRO_GETDOMPRODDATA, DC_CMD_PRO_GETDOMPRODDATA_SC
						Dim aes As New AES128
						stkcom4.AESKey32 = StringToHex2x(aes.ProKey(False), CBool(0))
						If cmd2 = DC_CMD_PRO_GETDOMPRODDATA OrElse cmd2 = DC_CMD_PRO_GETDOMPRODDATA_SC Then
							dalvobex.PRO_SetAESKeyBuf32(stkcom4.AESKey32, CBool(0))
						End If
						aes = Nothing
					Case Else
						stkcom4.AESKey32 = PRO_AESKey32
						dalvobex.PRO_SetAESKeyBuf32(PRO_AESKey32, CBool(0))
				End Select
				ret = Send_STKCom4(DevTypB, xDeviceSNr, bCmd, cmd2, BlockNr, TimeOutX, xReturn)
				LastDCReturnCode = ret
				'==============
			Else
				Dim TimeoutRetryLimit As Integer = 0
				Dim ReceiveRetry2 As Integer = 0
				Dim CheckReceivedDom2 As Boolean = False
				Dim DoMsg2 As Boolean = True
				Dim AllowDisplayLcd As Boolean = False
				Dim DomMsgBoxEnabled As Boolean = False
				Dim ExtraMode2 As Boolean = False
				ret = dalvobex.Send_Command(DevTypB, xDeviceSNr, cmd, BlockNr, TimeoutRetryLimit, TimeOutX, ReceiveRetry2, CheckReceivedDom2, DoMsg2, AllowDisplayLcd, DomMsgBoxEnabled, ExtraMode2, xReturn)
			End If
			
			If DO_DEBUGMODE Then
				DisplayDebug("Command: " & cmd2 & " - rc: " & ret & " - data: " & AsciiStr(xReturn), True)
				DisplayDebug("SendBuf: " & dalvobex.Get_SendBufDebug(), True)
				If Api342Mode Then
					DisplayDebug("RecvBuf: " & dalvobex.Get_RecvBufXDebug(), True)
				Else
					DisplayDebug("RecvBuf: " & dalvobex.Get_RecvBufDebug(), True)
				End If
				If Not (ret = 0 Or ret = -4) Then
					beepZ()
				End If
				
			End If
			
			' After a cancel, only a completed exchange (0 or -4) is still processed. Every other
			' code leaves at once with retinfo empty.
			If DC_CancelRequest = True Then
				Select Case ret
					Case 0, -4
					Case -3, -2, -1
						Exit Function
					Case Else
						Exit Function
				End Select
			End If
			
			Select Case ret
				Case -999
					Return CBool(0)
				Case -9
					' Both texts end the loop, but the first one also shows that stkcom4 was not
					' ready.
					If Api342Mode Then
						retinfo = "STKCom4.STKCom4Dll not initialized.!"
					Else
						retinfo = "domcom.xComm not initialized.!"
					End If
					Exit Do
				Case -8
					' A -8 is retried with a 400 ms pause only on the dalvobex path. On the
					' STKCom4 path it fails at once.
					If Api342Mode = False Then
						AuswertRetry1 = AuswertRetry1 + 1
						If AuswertRetry1 <= MAX_AUSWERT1_RETRY Then
							Pause(400)
							HadAuswertFehler = True
							'Try again
						Else
							retinfo = t(123)
							If DO_DEBUGMODE Then
								If xReturn <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & xReturn & ")"
							End If
							Exit Do
						End If
					Else
						'Run thru !
						retinfo = t(123)
						If DO_DEBUGMODE Then
							If xReturn <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & xReturn & ")"
						End If
						Exit Do
					End If
					
				Case -5 ' NO Com port
					TimeoutRetry = TimeoutRetry + 1
					If TimeoutRetry <= MAX_TIMEOUT1_RETRY Then
						Pause(400)
						'Try again
					Else
						' When these two commands get no answer, the function returns directly, so
						' the message box at the end is skipped and the caller receives
						' EVENT_NO_DATA.
						Select Case cmd2
							Case DC_CMD_PRO_SENDAUTHENT, DC_CMD_GETSERIALNO
							
								retinfo = EVENT_NO_DATA
								Return CBool(0)
							Case Else
								' HadAuswertFehler records an earlier interpretation error on this command,
								' so the final timeout text can mention it.
								If HadAuswertFehler Then
									If LG_GR Then
										retinfo = "Zeitüberschreitung (Daten-Kommunikation) mit Auswertefehler.!"
									Else
										retinfo = "Timeout (data communication) with interpretion error.!"
									End If
								Else
									If LG_GR Then
										retinfo = "Zeitüberschreitung (Daten-Kommunikation).!"
									Else
										retinfo = "Timeout (data communication).!"
									End If
								End If
								If DO_DEBUGMODE Then
									If xReturn <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & xReturn & ")"
								End If
								Exit Do
						End Select
					End If
				Case -4 'xReturn is ACK
					Exit Do
				Case -3
					'Received answer with interpretion error
					'1 count for each return
					AuswertRetry2 = AuswertRetry2 + 1
					' Unlike -5 and -8, a -3 result is retried at once with no pause.
					If AuswertRetry2 <= MAX_AUSWERT2_RETRY Then
						HadAuswertFehler = True
						'Try again
					Else
						If LG_GR Then
							retinfo = "Auswertefehler in den empfangenen Daten.!"
						Else
							retinfo = "Interpretion error in the received data.!"
						End If
						
						If DO_DEBUGMODE Then
							If xReturn <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & xReturn & ")"
						End If
						Exit Do
					End If
					
				Case -2
					'1 count for each failed return
					TimeoutRetry2 = TimeoutRetry2 + 1
					If TimeoutRetry2 <= MAX_TIMEOUT2_RETRY Then
						'Try again
					Else
						' A "[0]" reply resets the counter up to three extra times. With "[0]" on
						' every reply, the loop ends only at the 16th -2 result (4 + 3 × 4),
						' instead of the 4th.
						If xReturn = "[0]" Then
							ExtraTimeoutRetry = ExtraTimeoutRetry + 1
							If ExtraTimeoutRetry <= MAX_TIMEOUT2x_RETRY Then
								TimeoutRetry2 = 0
							End If
						End If
						' Only true when no extra retry reset the counter above.
						If TimeoutRetry2 > MAX_TIMEOUT2_RETRY Then
							If HadAuswertFehler Then
								If LG_GR Then
									retinfo = "Zeitüberschreitung auf Datenabfrage mit Auswertefehler.!"
								Else
									retinfo = "Time overflow on data request with interpretion error.!"
								End If
							Else
								If LG_GR Then
									retinfo = "Zeitüberschreitung auf Datenanfrage.!"
								Else
									retinfo = "Time overflow on data request.!"
								End If
							End If
							If DO_DEBUGMODE Then
								If xReturn <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & xReturn & ")"
							End If
							Exit Do
						End If
					End If
				Case -1
					retinfo = using1S("INTERNAL ERROR: Command: '#' has not been found in 'DOMCOM'.!", cmd2)
					If DO_DEBUGMODE Then
						If xReturn <> "" Then retinfo = retinfo & vbCrLf & vbCrLf & "(" & xReturn & ")"
					End If
					Exit Do
					
				Case 0 'OK
					Exit Do
				Case 1 'Busy
					If LG_GR Then
						retinfo = "Antwortet mit Fehlercode: 1.!"
					Else
						retinfo = "Error code: 1 received.!"
					End If
					Exit Do
					
				Case 2 'invalid KeyData
					If LG_GR Then
						retinfo = "Antwortet mit Fehlercode: 2.!" & vbCrLf
						retinfo = retinfo & "(Datenübernahme nicht möglich.!)"
					Else
						retinfo = "Error code: 2 received.!" & vbCrLf
						retinfo = retinfo & "(Data transfer not possible.!)"
					End If
					Exit Do
					
				Case Else
					retinfo = "Unknown ReturnCode: " & ret & " received from domcom.Send_Command()."
					Exit Do
			End Select
		Loop 
			
		' Any non-empty retinfo at this point is an error text. Otherwise the device reply becomes
		' retinfo, which is empty for an ACK.
		If retinfo <> "" Then
			Dim SendDeviceDesc As String
			
			SendDeviceDesc = Build_SendDeviceDesc(DeviceTyp, DeviceSNr, DeviceDesc)
			
			SendDeviceDesc = SendDeviceDesc & retinfo
			If LG_GR Then
				MsgBox1(SendDeviceDesc, vbExclamation, "ELS-KOMMUNIKATION")
			Else
				MsgBox1(SendDeviceDesc, vbExclamation, "ELS-COMMUNICATION")
			End If
			
		Else
			retinfo = xReturn
			Return CBool(1)
		End If
	End Function
	
	''' <summary>
	''' Marks an exchange as just made, so a Send_STKCom4 within the next 2500 ms skips the
	''' broadcast.
	''' </summary>
	Public Sub Set_LastRFTickCount4()
		LastRFTickCount4 = Get_TickCount()
	End Sub
	
	''' <summary>
	''' Performs one packet exchange and returns a code for the retry loop: 0 for data, -4 for ACK,
	''' 1 for busy, 2 or -5 for mapped STKCom4 errors, and -999 for a failed broadcast. Errors it
	''' cannot map are raised. xdata receives the decoded reply.
	''' </summary>
	Private Function Send_STKCom4(ByVal dTypB As Byte, ByVal dSNrI As Integer, ByVal bCmd As Byte, ByVal cmd2 As String, ByVal BlockNr As Integer, ByVal timeout2 As Integer, ByRef xdata As String) As Integer
		'======================
		Const SendBufSiz As Integer = 256
		Const RecvBufSiz As Integer = 256
		
		Dim SendBuf(SendBufSiz - 1) As Byte
		Dim RecvBuf(RecvBufSiz - 1) As Byte
		Dim RfSeqNr As Byte
		Dim WaitMs As Integer
		Dim AesSeqNr As Integer
		Dim ret As String
		Dim xerr As UInteger
		Dim rcnt As Integer
		Dim aErr As String
		
		xdata = ""
		Dim dTyp As String = hex0(dTypB, 2)
		Dim dSNr As String = hex0(dSNrI, 8)
		
		Dim xWrite As Boolean
		Dim TickCounter As Integer
		Dim SyncWord1 As Integer
		Dim SyncWord2 As UShort
		Dim SyncWord3 As UShort
		
		Select Case cmd2
			Case DC_CMD_PRO_GETDOMPRODDATA_SC
				xWrite = False
			Case Else
				xWrite = True
		End Select
		
		TickCounter = Get_TickCount()
		' Within 2500 ms of the last exchange, the stored DestSyncWord is reused and no broadcast
		' is made, even for commands that would otherwise need one.
		If TickCounter - LastRFTickCount4 < 2500 Then xWrite = False
		
		If xWrite Then
			SyncWord1 = &HFFFF
		Else
			SyncWord1 = DestSyncWord
		End If
		
		SyncWord2 = CUShort(SyncWord1 And &HFFFF)
		SyncWord3 = stkcom4.ReadSyncWordX()
		' The sync word is written only when the one read back differs, which avoids a write on
		' every command.
		If SyncWord3 <> SyncWord2 Then
			stkcom4.WriteSyncWord(SyncWord2, xerr)
			If xerr <> 0 Then
				Err.Raise(200, , "stkcom4.WriteSyncWord(0x" & hex0(SyncWord1, 4) & ") returned error: 0x" & Hex(xerr))
			End If
		End If

		If xWrite Then
			Dim SessionId As String = StringS("0", 24)
			
			' The broadcast sends a session id of 24 "0" characters. A failure returns -999, which
			' Send_DomComX turns into a silent False.
			If Handle_DeviceBroadcast4(dTyp, dSNr, SessionId, True) = False Then
				Return -999
			End If
			SyncWord1 = xBroadcastData._12_SYNCWORD
			'Now for retry the Broadcast should not handled and new SyncWord is set here
			
			DestSyncWord = SyncWord1
			SyncWord2 = CUShort(SyncWord1 And &HFFFF)
			stkcom4.WriteSyncWord(SyncWord2, xerr)
			If xerr <> 0 Then
				Err.Raise(200, , "stkcom4.WriteSyncWord(0x" & hex0(SyncWord1, 4) & ") returned error: 0x" & Hex(xerr))
			End If
			If cmd2 = DC_CMD_PRO_SENDAUTHENT Then Pause(400)
			xWrite = False
		End If
		LastRFTickCount4 = Get_TickCount()
		
		
		Call dalvobex.Build_PRO_RFCommand(dTypB, dSNrI, bCmd, BlockNr, SyncWord1, SendBuf, RfSeqNr, AesSeqNr, WaitMs)
		' The timeout is raised to the wait time reported by Build_PRO_RFCommand, but never
		' lowered.
		If WaitMs > timeout2 Then timeout2 = WaitMs
		
		' The first byte of SendBuf holds the packet length, so one is added to include that byte
		' itself. For example, SendBuf(0) = 20 sends 21 bytes.
		rcnt = SendBuf(0) + 1
		If stkcom4.SendCmdPacket(CByte(&HFF), SendBuf, rcnt, xerr, RecvBuf, CUInt(timeout2), xWrite, RfSeqNr, AesSeqNr) = True Then
			LastRFTickCount4 = Get_TickCount()
		Else
			ret = Hex(xerr)
			' Hex gives uppercase digits without leading zeros, so these strings match xerr
			' exactly. Timeout-like codes pause 400 ms and return -5, so the caller's -5 retry
			' applies.
			Select Case ret 'Timeout
				Case "80", "20000005", "20000006", "20000009", "2000000A", "2000000B", "2000004A"
					aErr = using2S("ErrorCode: # # received.!", ret, STKCom_Error(ret))
					DisplayDebug2(aErr, Color.Red, True)
					Pause(400)
					Return -5
				Case "2000E01D"
					aErr = using2S("ErrorCode: # # received.!", ret, STKCom_Error(ret))
					DisplayDebug2(aErr, Color.Red, True)
					Pause(400)
					Return -5
				Case "3000101E"
					aErr = using2S("ErrorCode: # # received.!", ret, STKCom_Error(ret))
					DisplayDebug2(aErr, Color.Red, True)
					Pause(400)
					Return -5
				Case "2000A006"
					aErr = using2S("ErrorCode: # # received.!", ret, STKCom_Error(ret))
					DisplayDebug2(aErr, Color.Red, True)
					Pause(400)
					Return -5
				Case "30001005"
					aErr = using1S("ErrorCode: # received.!", ret)
					DisplayDebug2(aErr, Color.Red, True)
					Return 2
				Case Else
					' For 8-digit codes in these families, the last two digits are replaced with
					' XX before the lookup. For example, "2000E0A3" is looked up as "2000E0XX",
					' which gives STK_ERROR_PHY_ACK_TIMEOUT, while the message still shows
					' "2000E0A3".
					If ret.Length = 8 Then
						Select Case Mid(ret, 1, 6)
							Case "2000D0", "2000E0", "3000FF"
								'STK_ERROR_PHY_ACK_TIMEOUT 20000A00+Toggle Bit (LSB)+Byte2 -> Toggle Bit Fehler
								'STK_ERROR_WRONG_PHY_ACK_DATA_RECEIVED 30001000+Toggle Bit (LSB)+Byte2 -> Toggle Bit Fehler
								Dim OrigErr As String = ret
								Mid(ret, 7, 2) = "XX"
								aErr = using2S("ErrorCode: # # received.!", OrigErr, STKCom_Error(ret))
								DisplayDebug2(aErr, Color.Red, True)
								Pause(400)
								Return -5
							Case "300010"
								Dim OrigErr As String = ret
								Mid(ret, 7, 2) = "XX"
								aErr = using2S("ErrorCode: # # received.!", OrigErr, STKCom_Error(ret))
								DisplayDebug2(aErr, Color.Red, True)
								Pause(400)
								Return -5
						End Select
					End If
					
					If DO_DEBUGMODE Then
						DisplayDebug("Command: " & cmd2 & " ..........", True)
						DisplayDebug("SendBuf: " & dalvobex.Get_SendBufDebug(), True)
					End If
					
					Err.Raise(200, , "stkcom4.SendCmdPacket() returned error: 0x" & ret)
			End Select
		End If
		' A nonzero status byte means busy. Clearing the tick forces a new broadcast before the
		' next command.
		If RecvBuf(1) <> 0 Then
			LastRFTickCount4 = 0
			Send_STKCom4 = 1 'Busy
			Exit Function
		End If
		' The third byte is the count of reply data. Zero means a plain ACK, which still gets
		' decoded in debug mode so the trace shows it.
		rcnt = RecvBuf(2)
		If rcnt > 0 Then
			xdata = dalvobex.Build_PRO_RFReturnData(bCmd, RecvBuf, rcnt)
			Send_STKCom4 = 0
		Else
			If DO_DEBUGMODE Then
				dalvobex.Build_PRO_RFReturnData(bCmd, RecvBuf, rcnt)
			End If
			Send_STKCom4 = -4 'ACK
		End If
	End Function
	
End Module
