Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class events1F
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Event-code texts indexed 0 to 255, so every Byte EventCode is a valid index.
	''' preload_eventStrings fills them before each decode in show_Evt.
	''' </summary>
	Private eventStr(255) As String
    ''' <summary>
    ''' Holds the key "TT.NNNNNNNN" (two hex digits of type, a dot, eight of number) of the device
    ''' whose events are listed. The initial sentinel has no dot, so it never equals a real key, and
    ''' the next show_Evts for any device decodes again.
    ''' </summary>
    Private lastDeviceKey As String = "dfgfdgdfgd"

    ''' <summary>
    ''' Type and number of the device last read. Read_ELSPro_Events sets them from the broadcast.
    ''' LoadEventFiles uses them to reselect that device's node after a rebuild, and the show_Evt
    ''' call that follows a read lists that device.
    ''' </summary>
    Private EVT_CURRENT_DEVICE_NUMBER As Integer
    Private EVT_CURRENT_DEVICE_TYPE As Byte

	''' <summary>
	''' Set while LoadEventFiles rebuilds the tree. A nested call made during its DoEvents then
	''' returns at once instead of clearing a tree that is only half built.
	''' </summary>
	Private TAB_busy As Boolean
	Private FORM_busy As Boolean

    ''' <summary>
    ''' When False, LoadEventFiles returns without touching the tree. Every path that changes the
    ''' stored events sets it True before calling LoadEventFiles, which clears it again at the end.
    ''' </summary>
    Private EVT_NeedsUpdate As Boolean

	''' <summary>
	''' Last code given to MousePointer; the setter accepts only 0, 11 and 13.
	''' </summary>
	Private FrmMousePtr As Integer
    ''' <summary>
    ''' Last percentage drawn by StatusBar. The value -1 means nothing is drawn yet, so the next
    ''' value is always drawn.
    ''' </summary>
    Private last_v As Integer = -1
    ''' <summary>
    ''' FormShown is set by the first Shown event and cleared by btnBack_Click, so the tree is
    ''' rebuilt each time the form is shown again. FormLoaded makes LoadForm build the captions,
    ''' menus and columns only once per instance.
    ''' </summary>
    Private FormShown As Boolean
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Takes VB6-style cursor codes. The setter maps 0, 11 and 13 to the form cursor and copies it
    ''' onto each control held directly in Me.Controls; nested child controls are not visited. Any
    ''' other code raises error 5 before anything is copied.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal NewValue As Integer)
            FrmMousePtr = NewValue
            Select Case FrmMousePtr
                Case 0 'vbDefault
                    Me.Cursor = Cursors.Default
                Case 11 'vbHourglass
                    Me.Cursor = Cursors.WaitCursor
                Case 13 'vbArrowHourglass
                    Me.Cursor = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select

            ' A failure while copying cursors is swallowed, so changing the cursor never stops the
            ' caller.
            Try
                Dim ctrl As Control
                For Each ctrl In Me.Controls
                    ctrl.Cursor = Me.Cursor
                Next
            Catch
            End Try

            Call Pause(20)
        End Set
    End Property

    ''' <summary>
    ''' Positions in the tree's image list. Each device-type node and its child nodes get the same
    ''' index, and unknown types use -1.
    ''' </summary>
    Private Enum ICON_IDX
        ICON_ARROW 'Index 0
        ICON_ELSP 'Index 1
        ICON_ACM 'Index 2
        ICON_PRO 'Index 3
        ICON_BAT 'Index 4
        ICON_GUARD 'Index 5
        ICON_PRO_47 'Index 6
    End Enum

    ''' <summary>
    ''' Empties the name box, list and tree, and resets lastDeviceKey so a later show_Evts decodes
    ''' again. Clearing FormShown makes the next Shown event reload the tree and keeps
    ''' eventsF_FormClosing from calling this handler a second time. When the form is shown modally,
    ''' setting DialogResult closes it.
    ''' </summary>
    Private Sub btnBack_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        TXT_DeviceName.Text = ""
        lastDeviceKey = "dfgfdgdfgd"
        lvEventList.Items.Clear()
        tvDevices.SelectedNode = Nothing
        tvDevices.Nodes.Clear()
        FormShown = False

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

	''' <summary>
	''' Lets other code mark the stored events as changed, so the next LoadEventFiles rebuilds the
	''' tree instead of returning at once.
	''' </summary>
	Public Sub SET_EVT_NeedsUpdate(ByVal NeedsUpdate As Boolean)
		EVT_NeedsUpdate = NeedsUpdate
	End Sub
	
	''' <summary>
	''' Reads the events of the device found by broadcast, using Send_DomCom commands in a fixed
	''' order: broadcast, login, battery data, time-zone read and write, date/time set, then event
	''' blocks 0 to 199. Each command failure jumps to CleanUp, which only restores LoopActive and
	''' the cursor. The tree is rebuilt and the user is offered the event list only when the whole
	''' read gets through. btnReadInEventsNow_Click holds events1F_busy and disables the controls
	''' around this call.
	''' </summary>
	Private Sub Read_ELSPro_Events()

		'=========================================================
		Dim up_to_date As Boolean
        Dim DeviceDesc As String = "ELS Pro"
		Dim xDevTypStr As String
		Dim evtBlockNo As Integer
		Dim BlockNoByte As Byte
		Dim DevIndex As Integer
		Dim TimeOut As Boolean
		Dim xDevSnrStr As String
		Dim devType As Byte
		Dim DevNum As Integer
		Dim NoEvts As Integer
		Dim max_cnt As Integer
		Dim evt_blk As Integer
		Dim cnt As Integer
		Dim rCount As Integer
		Dim tmp1 As String
		Dim EvtRecNum As Byte
		Dim x1 As String
		Dim ii As Integer
		Dim AllEvents As String = ""
        Dim HEXStr As String
        Dim s, s1, s2 As String
        Dim b2 As Double
        Dim b1, b3, b4, b5 As Integer
        Dim btrLvl As Byte


		' Hourglass for the whole read; CleanUp sets it back to 0 on every exit.
		MousePointer = 11
		Call StatusBar(0)
		
		' Nothing is sent until the broadcast answers. xBroadcastData then holds the type and
		' serial that every later command is addressed to.
		If Handle_DeviceBroadcast4("47", "FFFFFFFF", StringS("0", 24), True) = False Then
			GoTo TimeoutError
		End If
		
        ' The first two characters are the device type in hex and the rest is the serial. Both are
        ' passed as text to each Send_DomCom call.
        xDevTypStr = Mid$(xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
        xDevSnrStr = Mid$(xBroadcastData._02_DEVICE_TYP_SNR, 3)

        ' A failed login ends the read. The timeout message appears only when ELSPro_Login reports
        ' a timeout; other failures end the read without a message.
        If ELSPro_Login(xDevTypStr, xDevSnrStr, DeviceDesc, TimeOut) = False Then

            If TimeOut = True Then TimeoutMessage(xDevTypStr, xDevSnrStr, DeviceDesc)
			GoTo CleanUp
			
        End If

        ' Parsed from hex so that LoadEventFiles can reselect the device node and show_Evt can
        ' list its events after the read.
        EVT_CURRENT_DEVICE_TYPE = valHexStrB(xDevTypStr)
		EVT_CURRENT_DEVICE_NUMBER = valHexStrI(xDevSnrStr)


        'Get Battery info and update ELS DB:
		'-----------------------------------
        DevIndex = ELS_DBfindELSdeviceID(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER)
        ' Only a database index below 200 leads to the battery update. Any other value skips it,
        ' and the read goes on.
        If DevIndex < 200 Then
            ' Both buffers are filled with dllChr(0) to the lengths passed to ELS_DBgetELSdevice:
            ' 41 for the name and 21 for the hex record.
            tmp1 = New String(dllChr(0), 41)
            HEXStr = New String(dllChr(0), 21)
            If ELS_DBgetELSdevice(DevIndex, devType, DevNum, tmp1, HEXStr) = 1 Then
                ' dalvobex state is set before each Send_DomCom in this method; here the address
                ' is reset to 0 before the battery command.
                s = DC_CMD_PRO_GETBATTERYDATA
                dalvobex.Set_EpromAddr(0, -1)

                If Send_DomCom(xDevTypStr, xDevSnrStr, DeviceDesc, s, 1, AllEvents) = False Then
                    DisplayDebug("Command: S8 (GetBatteryData) failed.!", True)
                    GoTo CleanUp
                End If


                ' A 10-character answer holds five bytes in hex. Example "0150C8F60A": b4=1 and
                ' b5=80 (&H50); b2=200*4*0.004=3.2; b1=&HF6=246, which becomes -(256-246)=-10;
                ' b3=10. Any other length keeps b4=0 and b5=100, which gives level 1 below.
                Select Case AllEvents.Length
                    Case 10
                        b4 = valHexStrI(Mid$(AllEvents, 1, 2))
                        b5 = valHexStrI(Mid$(AllEvents, 3, 2))
                        b2 = (valHexStrI(Mid$(AllEvents, 5, 2)) * 4) * 0.004
                        b1 = valHexStrI(Mid$(AllEvents, 7, 2))
                        If b1 > 127 Then b1 = -(256 - b1)
                        b3 = valHexStrI(Mid$(AllEvents, 9, 2))
                        If b3 > 127 Then b3 = -(256 - b3)

                        s1 = "WS=" & b4 & " | Kap.=" & b5
                        s1 = s1 & "% | UL=" & b2
                        s1 = s1 & " | m1=" & b1
                        s1 = s1 & " | m2=" & b3
                        s2 = s1 & " (" & AllEvents & ")"

                    Case Else
                        b4 = 0
                        b5 = 100
                        s2 = AllEvents
                End Select

                DisplayDebug(s2, True)

                ' b4 values 1, 2 and 3 give levels 5, 6 and 7 whatever the capacity. Otherwise b5
                ' picks level 1 to 4 in steps of 25, so 60 gives 2 and 10 gives 4.
                Select Case b4
                    Case 1
                        btrLvl = 5
                    Case 2
                        btrLvl = 6
                    Case 3
                        btrLvl = 7
                    Case Else

                        If b5 >= 75 Then
                            btrLvl = 1
                        ElseIf b5 >= 50 Then
                            btrLvl = 2
                        ElseIf b5 >= 25 Then
                            btrLvl = 3
                        Else
                            btrLvl = 4
                        End If
                End Select

                ' The level is set into HEXStr with dllSetMID at 20, and the record is written
                ' back under the same index, device type and number.
                dllSetMID(HEXStr, 20, btrLvl)

                ELS_DBsetELSdevice(DevIndex, devType, DevNum, tmp1, HEXStr)

            End If

        End If

        'Alten und neuen Pseudo-UTC-Timezone-Info-Wert besorgen:
        '-------------------------------------------------------
        Dim UTC_newVal As String = Get_UTC_TimezoneInfo(up_to_date)

        'Alten Wert aus dem ELS-P lesen:
        '-------------------------------
        s1 = DC_CMD_PRO_GETTZI
        ' Reads the value now stored in the device before the new one is written. up_to_date is
        ' replaced by a comparison of the first 16 characters of both, so whatever
        ' Get_UTC_TimezoneInfo left in it no longer counts.
        dalvobex.Set_EpromAddr(0, -1)
        If Send_DomCom(xDevTypStr, xDevSnrStr, DeviceDesc, s1, -1, AllEvents) = False Then
            DisplayDebug("Command: 78 (GetTimeZoneInfo) failed.!", True)
            GoTo CleanUp
        End If
        up_to_date = (Mid(AllEvents, 1, 16) = Mid(UTC_newVal, 1, 16))
        'Neuen Wert schreiben:
        '---------------------
        s1 = DC_CMD_PRO_SETTZI
        ' The new value is written whether or not it matched. Address &H20 and the hex buffer are
        ' set in dalvobex before the set command is sent.
        dalvobex.Set_EpromAddr(&H20, -1)
        dalvobex.Set_EpromHexBuf(UTC_newVal)
        If Send_DomCom(xDevTypStr, xDevSnrStr, DeviceDesc, s1, -1, AllEvents) = False Then
            DisplayDebug("Command: 68 (SetTimeZoneInfo) failed.!", True)
            GoTo CleanUp
        End If

        'Date/Time mit Sommer/Winterzeit-Kennbit (SZ/WZ) aktualisieren:
        '--------------------------------------------------------------
        s1 = DC_CMD_SETDATETIME
        ' FTagCount is set to 2 and the address reset before the date/time command, following the
        ' same rule of setting dalvobex state first.
        dalvobex.FTagCount = 2
        dalvobex.Set_EpromAddr(0, -1)
        If Send_DomCom(xDevTypStr, xDevSnrStr, DeviceDesc, s1, -1, AllEvents) = False Then
            DisplayDebug("Command: D (SetDateTime) failed.!", True)
            GoTo CleanUp
        End If

        ' The user is told the daylight name and hour offset only when the stored time-zone value
        ' differed. Hours is the whole-hour part of the offset, so +5:30 shows 5, and an offset of
        ' 0:30 shows nothing.
        If Not up_to_date Then
            Dim tz As System.TimeZone
            Dim daylightName As String
            Dim currentOffset As TimeSpan
            tz = System.TimeZone.CurrentTimeZone
            daylightName = tz.DaylightName
            currentOffset = tz.GetUtcOffset(System.DateTime.Now)
            Dim hoursOffset As Integer = currentOffset.Hours
            If hoursOffset <> 0 Then
                Dim x0 As String
                x0 = using1S(t(626) & ": " & t(627), daylightName) & vbNewLine & vbNewLine
                x0 = x0 + using1I(t(628), hoursOffset)
                Call MsgBox1(x0, MsgBoxStyle.Information, "")
            End If
        End If

		'Events des ELS-Pro lesen und in die ELSmobile-DB übertragen:
		'************************************************************
        If events2F_loaded Then events2F.Unload()
		' LoopActive stays True through the block loop. It is cleared at CleanUp, and before the
		' debug form is shown.
		LoopActive = True

		DoEvents()

		AllEvents = ""
		' evt is sized for 2000 records of 14 characters. 200 blocks of 140 characters fill
		' indices 0 to 27999, which stays within evt(28000).
		max_cnt = 2000
		evt_blk = max_cnt * 14
		ReDim evt(evt_blk)


		' rCount starts at -1 so that the first character stored goes to evt(0).
		rCount = -1
		dalvobex.Set_EpromAddr(0, -1)

		evtBlockNo = 0
		' A failed block is retried with the same evtBlockNo for as long as the user answers Yes.
		' A LastDCReturnCode of -999 ends the read without asking, because OrElse skips the
		' question.
		Do While True
            If Send_DomCom(xDevTypStr, xDevSnrStr, DeviceDesc, DC_CMD_PRO_GETEVENTBLOCK, evtBlockNo, AllEvents) = True Then
                Pause(20)
            Else
                Dim tz0 As String
                tz0 = t(625)

                'Gerät nicht lesbar oder Lesen abbgebrochen?
                If (LastDCReturnCode = -999) OrElse MsgBox1(tz0, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "") <> MsgBoxResult.Yes Then

                    '------------------------------
                    DLL_DECLARES.ELS_DBwriteProtectorEvents(0, 0, 0, vbNullChar, 0)
                    DisplayDebug("Command: K8 (GetEventBlock) failed.!", True)

                    GoTo CleanUp
                    '------------------------------

                End If

                Continue Do

            End If

            ' A full block is 140 characters, which is ten records of 14. Any shorter block is the
            ' last one and ends the loop below; 56 characters, for example, give four records.
            NoEvts = Len(AllEvents)
            If NoEvts = 0 Then Exit Do 'All events uploaded from ELS-Pro

            ' For 140 characters: 140 \ 14 = 10 records, times 10 gives 100, which fits a Byte
            ' after And 255.
            EvtRecNum = ((NoEvts \ 14) * 10) And 255
            BlockNoByte = evtBlockNo And 255
            x1 = New String(dllChr(0), 100)
            ii = 1

            ' Keeps the first 10 of every 14 characters. With 140 characters, cnt runs 1, 15, ...,
            ' 127, which is ten steps, and fills x1 at positions 1, 11, ..., 91 of its 100
            ' characters.
            For cnt = 1 To NoEvts - 1 Step 14

                Mid$(x1, ii, 10) = Mid$(AllEvents, cnt, 10)
                ii = ii + 10
            Next cnt
            x1 = ByteArrayToUnicodeString(StringToByteArray(x1))

            ' The block number is passed as a Byte; blocks stop at 199, so And 255 never changes
            ' it. Progress is redrawn every 20 blocks at 0.5 % per block, so block 100 shows 50 %.
            ELS_DBwriteProtectorEvents(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, BlockNoByte, x1, EvtRecNum)
            If evtBlockNo > 0 Then
                If (evtBlockNo Mod 20) = 0 Then Call StatusBar(evtBlockNo * 0.005!)
            End If

            ' Every character of the block, all 14 of each record, is copied into evt as a
            ' character code for the debug view.
            For cnt = 1 To NoEvts
                rCount = rCount + 1
                evt(rCount) = Asc(Mid$(AllEvents, cnt, 1))

            Next cnt
            If NoEvts <> 140 Then Exit Do
            evtBlockNo = evtBlockNo + 1
            ' Stops after block 199 even when that block was full, so at most 200 blocks are read.
            If evtBlockNo > 199 Then Exit Do

        Loop

        ' Final progress comes from the block count. The call with zero arguments that follows
        ' closes the stored sequence.
        Call StatusBar(evtBlockNo * 0.005!)

		'End of protector events:
		'-------------------------------
        ELS_DBwriteProtectorEvents(0, 0, 0, vbNullChar, 0)

		' In debug mode, events2F gets the record count in its Tag: rCount+1 characters divided by
		' 14, so 448 characters give 32.
		If DO_DEBUGMODE Then
			LoopActive = False
            Application.DoEvents()
			rCount = rCount + 1
			max_cnt = rCount \ 14
			events2F.Tag = CStr(max_cnt)
			events2F.lv1.Tag = xDevTypStr
			events2F.Show()

        End If



        ' The list is hidden and cleared, and the key reset, before the tree is rebuilt, so an old
        ' list never stands next to the new tree.
        TXT_DeviceName.Text = ""
        lastDeviceKey = "dfgfdgdfgd"
		lvEventList.Visible = False
		lvEventList.Items.Clear()

        'Anzeigen der aktualisierten Liste:
        EVT_NeedsUpdate = True
        LoadEventFiles()
        Call StatusBar(1)
        lvEventList.Items.Clear()
		lvEventList.Visible = True

        ' Yes decodes the device just read at once, using the type and number set after login.
        If MsgBox1(t(58), MsgBoxStyle.YesNo, "[?]") = vbYes Then
            Call DoEvents()
            Call show_Evt(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, "")
        Else
            Call DoEvents()
        End If

		GoTo CleanUp

' Both labels lead to the same restore of LoopActive and the cursor. None of the failure exits
' rebuilds the tree.
TimeoutError: 
CleanUp: 

		LoopActive = False
		MousePointer = 0


	End Sub
	
	''' <summary>
	''' Blocks a second read while one is running; eventsF_FormClosing checks events1F_busy as well,
	''' to block closing. The controls are disabled around the read and enabled again after it
	''' returns, whichever way it ended.
	''' </summary>
	Private Sub btnReadInEventsNow_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnReadInEventsNow.Click
		If events1F_busy = True Then Beep() : Exit Sub
		events1F_busy = True
		tvDevices.Enabled = False
        lvEventList.Enabled = False
		btnBack.Enabled = False
		btnReadInEventsNow.Enabled = False
		
		btnReadInEventsNow_ClickX()
		
        tvDevices.Enabled = True
        lvEventList.Enabled = True
		btnBack.Enabled = True
		btnReadInEventsNow.Enabled = True
		btnReadInEventsNow.Focus()
		events1F_busy = False

	End Sub
		
	''' <summary>
	''' Starts a read. In demo mode it only warns. Depending on the stored devices, the Shift key
	''' and the user's answer, it hands over to Read_ELSPro_Events or reads directly from the device
	''' found by seek_Device, with a loop chosen by device type. Each direct loop stores blocks with
	''' ELS_DBwriteEvents or ELS_DBwriteProtectorEvents and closes the sequence with a call of
	''' zeros. The tree is then rebuilt, and the user is asked whether to show the events.
	''' </summary>
	Private Sub btnReadInEventsNow_ClickX()


		Dim result As Integer 'Handle the function which executes communication with ELS
		Dim DevNum As Integer
		Dim devType As Byte

		Dim EvtBlockNo As Short
		Dim Evt_NoEvents As String
		
        Dim DevIndex As Integer
        Dim tmp1 As String
        Dim HEXStr As String

        Dim OtherExists As Boolean
        Dim btrLvl As Byte
		
        Dim btr_lvl As Byte
        Dim btr_M1 As Byte
        Dim btr_Cap As Byte
        Dim btr_M2 As Byte
        Dim btr_Load As Byte
        Dim bKeine_Events As Boolean


        ' Nothing is read in demo mode; LG_GR picks the language of the message.
        If DEMO_MODE = True Then
            Dim x64 As String
            If LG_GR Then
                x64 = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
            Else
                x64 = "ELSmobile in DEMO-Mode without valid license number.!"
            End If
            result = MsgBox1(x64, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If

		Dim ELSPro_avail As Boolean
		ELSPro_avail = ELSPro_Exists(OtherExists)
		
		' Without an ELS Pro the user is always asked. With one, the question is skipped and the
		' ELS Pro path is taken, unless another device is also stored or Shift is held. Yes takes the
		' ELS Pro path, No falls through to the direct read below, and Cancel stops.
		Dim AskUser As Boolean = True
		If ELSPro_avail = True Then
			If OtherExists = True Then
			ElseIf ShiftPressed() = False Then 
				AskUser = False
			End If
		End If

		If AskUser = True Then
			Dim x1 As String
			x1 = t(130) & vbNewLine
			x1 = x1 & t(127)
			result = MsgBox1(x1, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, "")
			Select Case result
				Case MsgBoxResult.Cancel
					Exit Sub
					
				Case MsgBoxResult.Yes
                    Call Read_ELSPro_Events() : Exit Sub
					
				Case Else

			End Select
		Else


            Call Read_ELSPro_Events() : Exit Sub

        End If


		' Progress and cursor are reset before the port is opened. A failed prepare_Communication
		' only restores the cursor.
		Call StatusBar(0)
		MousePointer = 11

		If prepare_Communication(ActisysComPort) = False Then
			MousePointer = 0
			Exit Sub
		End If
		
		' seek_Device is called with the two current-device fields, and the Select then branches
		' on EVT_CURRENT_DEVICE_TYPE. Types not listed get message t(77), and the tree is not
		' reloaded.
		seek_Device(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, True)
		Select Case EVT_CURRENT_DEVICE_TYPE
			Case 21, 50, 52, 54
				' Reads up to 375 blocks, 0 to 374. Each buffer is 100 characters, of which the
				' first 80 are stored. A result of 1 is a read error: the user is told,
				' communication is closed, the sequence is ended, and the sub returns without
				' rebuilding the tree.
				For EvtBlockNo = 0 To 374
					Evt_NoEvents = New String(dllChr(0), 100)
					result = ELS_P_PDAgetEvents(EvtBlockNo, Evt_NoEvents)
					
					If result = 1 Then
                        result = MsgBox1(t(45), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "")
                        cleanup_Communication()

                        Call ELS_DBwriteEvents(0, 0, 0, 0, 0)
                        MousePointer = 0
                        Exit Sub

                    Else
                        ELS_DBwriteEvents(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, EvtBlockNo, Mid$(Evt_NoEvents, 1, 80), result)
                        ' A result of 0 means there are no more events: the empty block is stored,
                        ' the sequence is ended and the loop is left. Progress uses 0.00267 per
                        ' block, so block 374 shows about 99.9 %.
                        If result = 0 Then
                            Call ELS_DBwriteEvents(0, 0, 0, 0, 0)
                            Exit For
                        End If
                        If (EvtBlockNo Mod 20) = 0 Then Call StatusBar(EvtBlockNo * 0.00267!)

                    End If
				Next EvtBlockNo
                ' The closing call runs again after the loop, so the sequence is also closed when
                ' all 375 blocks came back full.
                Call ELS_DBwriteEvents(0, 0, 0, 0, 0)
                cleanup_Communication()

                MousePointer = 0

                bKeine_Events = True

            ' These types first refresh the battery level in the device record, with the same
            ' mapping as Read_ELSPro_Events: btr_lvl 1, 2 and 3 give 5, 6 and 7, otherwise
            ' capacity in steps of 25 gives 1 to 4. The update is skipped unless the device is in
            ' the database and PROTECTOR_getBattery returns more than 0.
            Case 33, 34
                DevIndex = ELS_DBfindELSdeviceID(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER)
                If DevIndex < 200 Then
                    tmp1 = New String(dllChr(0), 41)
                    HEXStr = New String(dllChr(0), 21)
                    If ELS_DBgetELSdevice(DevIndex, devType, DevNum, tmp1, HEXStr) = 1 AndAlso PROTECTOR_getBattery(btr_lvl, btr_Cap, btr_Load, btr_M1, btr_M2) > 0 Then
                        Select Case btr_lvl
                            Case 1
                                btrLvl = 5
                            Case 2
                                btrLvl = 6
                            Case 3
                                btrLvl = 7

                            Case Else
                                If btr_Cap >= 75 Then
                                    btrLvl = 1
                                ElseIf btr_Cap >= 50 Then
                                    btrLvl = 2
                                ElseIf btr_Cap >= 25 Then
                                    btrLvl = 3
                                Else
                                    btrLvl = 4
                                End If

                        End Select
                        dllSetMID(HEXStr, 20, btrLvl)
                        ELS_DBsetELSdevice(DevIndex, devType, DevNum, tmp1, HEXStr)
                    End If
                End If
                ' Reads up to 200 blocks of 100 characters and stores all 100. A result of 1
                ' aborts as in the loop above; a result of 0 ends reading after that block is
                ' stored. Progress is 0.5 % per block, drawn every 20 blocks.
                For EvtBlockNo = 0 To 199

                    Evt_NoEvents = New String(dllChr(0), 100)
                    result = PROTECTOR_getEventsBlockwise(Evt_NoEvents, EvtBlockNo)
                    If result = 1 Then
                        result = MsgBox1(t(45), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "")
                        cleanup_Communication()
                        Call ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
                        MousePointer = 0
                        Exit Sub
                    Else
                        ELS_DBwriteProtectorEvents(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, EvtBlockNo, Mid$(Evt_NoEvents, 1, 100), result)
                        If result = 0 Then Exit For
                        If (EvtBlockNo Mod 20) = 0 Then Call StatusBar(EvtBlockNo * 0.005!)
                    End If
                Next EvtBlockNo
                ' PROTECTOR_disconnect is called at most three times, stopping at the first call
                ' that returns 1.
                If PROTECTOR_disconnect() <> 1 Then
                    If PROTECTOR_disconnect <> 1 Then Call PROTECTOR_disconnect()
                End If

                Call ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
                cleanup_Communication()

                MousePointer = 0

                bKeine_Events = True

            ' Same battery update, block loop and disconnect as for types 33 and 34.
            Case 64, 65, 71, 73, 75, 77, 79
                DevIndex = ELS_DBfindELSdeviceID(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER)
                If DevIndex < 200 Then
                    tmp1 = New String(dllChr(0), 41)
                    HEXStr = New String(dllChr(0), 21)
                    If ELS_DBgetELSdevice(DevIndex, devType, DevNum, tmp1, HEXStr) = 1 AndAlso PROTECTOR_getBattery(btr_lvl, btr_Cap, btr_Load, btr_M1, btr_M2) > 0 Then
                        Select Case btr_lvl
                            Case 1
                                btrLvl = 5
                            Case 2
                                btrLvl = 6
                            Case 3
                                btrLvl = 7

                            Case Else
                                If btr_Cap >= 75 Then
                                    btrLvl = 1
                                ElseIf btr_Cap >= 50 Then
                                    btrLvl = 2
                                ElseIf btr_Cap >= 25 Then
                                    btrLvl = 3
                                Else
                                    btrLvl = 4
                                End If

                        End Select
                        dllSetMID(HEXStr, 20, btrLvl)
                        ELS_DBsetELSdevice(DevIndex, devType, DevNum, tmp1, HEXStr)
                    End If
                End If
                For EvtBlockNo = 0 To 199

                    Evt_NoEvents = New String(dllChr(0), 100)
                    result = PROTECTOR_getEventsBlockwise(Evt_NoEvents, EvtBlockNo)
                    If result = 1 Then
                        result = MsgBox1(t(45), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "")
                        cleanup_Communication()
                        Call ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
                        MousePointer = 0
                        Exit Sub
                    Else
                        ELS_DBwriteProtectorEvents(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, EvtBlockNo, Mid$(Evt_NoEvents, 1, 100), result)
                        If result = 0 Then Exit For
                        If (EvtBlockNo Mod 20) = 0 Then Call StatusBar(EvtBlockNo * 0.005!)
                    End If
                Next EvtBlockNo
                If PROTECTOR_disconnect() <> 1 Then
                    If PROTECTOR_disconnect <> 1 Then Call PROTECTOR_disconnect()
                End If
                Call ELS_DBwriteProtectorEvents(0, 0, 0, 0, 0)
                cleanup_Communication()

                MousePointer = 0

                bKeine_Events = True

			' Unsupported type: communication is closed and the user is told, and the tree is left
			' as it is.
			Case Else
				cleanup_Communication()
				MousePointer = 0
				result = MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
				Call DoEvents()
				Exit Sub
		End Select


        ' Same reload as at the end of Read_ELSPro_Events: the list is hidden and cleared, the key
        ' reset, and the tree rebuilt with the device just read selected. The user may then show
        ' its events.
        TXT_DeviceName.Text = ""
        lastDeviceKey = "dfgfdgdfgd"
        lvEventList.Visible = False
        lvEventList.Items.Clear()

        'Anzeigen der aktualisierten Liste:
        EVT_NeedsUpdate = True
        LoadEventFiles()
        Call StatusBar(1)
        lvEventList.Items.Clear()
        lvEventList.Visible = True

        If bKeine_Events = True Then
            If MsgBox1(t(58), MsgBoxStyle.YesNo, "[?]") = vbYes Then
                Call DoEvents()
                Call show_Evt(EVT_CURRENT_DEVICE_TYPE, EVT_CURRENT_DEVICE_NUMBER, "")
            Else
                Call DoEvents()
            End If
        Else
            Call DoEvents()
        End If


	End Sub
	
	''' <summary>
	''' Runs once per showing; FormShown blocks repeats until btnBack_Click clears it. StatusBar(1)
	''' followed by StatusBar(0) leaves the bar drawn at 0 %.
	''' </summary>
	Private Sub eventsF_Shown(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
		If FormShown Then Exit Sub
		FormShown = True
		Call StatusBar(1)
		Call StatusBar(0)
		LoadEventFiles()
	End Sub
	
	''' <summary>
	''' Applies the saved form settings on every call. The first call per instance also sets the
	''' captions, the popup menus and six list columns. Later calls only reapply the saved list-view
	''' settings, which keeps InitPopupMenu from adding its items twice.
	''' </summary>
	Public Sub LoadForm()

        Call LoadFormSettings(Me)

        If FormLoaded Then Call LoadListViewSettings(Me, lvEventList) : Exit Sub

        FormLoaded = True
        Call DoEvents()

		Me.Text = Format2(ELS_MOBILE.AppTitle, t(15))
        LAB_Title.Text = t(15)
		btnBack.Text = t(18)
		btnReadInEventsNow.Text = t(43)
		
		Call InitPopupMenu()

        lblStatus.Text = ""
		Call StatusBar(0)
		
		EVT_NeedsUpdate = True

		lvEventList.Clear()

        lvEventList.Columns.Clear()
		' Column order matches the sub-item order built in show_Evt: number, date/time, the type
		' value or letter, transponder name, event text, extra detail.
		lvEventList.Columns.Add(t(601), 60, HorizontalAlignment.Left)
		lvEventList.Columns.Add(t(600), 60, HorizontalAlignment.Left)
		lvEventList.Columns.Add(t(602), 60, HorizontalAlignment.Left)
		lvEventList.Columns.Add(t(14), 60, HorizontalAlignment.Left)
		lvEventList.Columns.Add(t(603), 60, HorizontalAlignment.Left)
		lvEventList.Columns.Add(t(604), 60, HorizontalAlignment.Left)

		' Widths are set before LoadListViewSettings is called, so any values it applies come
		' after these.
		lvEventList.Columns(0).Width = 48
		lvEventList.Columns(1).Width = 140
		lvEventList.Columns(2).Width = 25
		lvEventList.Columns(3).Width = 96
		lvEventList.Columns(4).Width = 190
		lvEventList.Columns(5).Width = 60

		lvEventList.FullRowSelect = True
		lvEventList.HideSelection = False

        Call LoadListViewSettings(Me, lvEventList)


        lvEventList.HeaderStyle = ColumnHeaderStyle.Nonclickable

    End Sub

	''' <summary>
	''' Load builds the form through LoadForm; FormLoaded keeps a second Load of the same instance
	''' from building it again.
	''' </summary>
	Private Sub eventsF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Call LoadForm()
	End Sub
	
	''' <summary>
	''' Closing is refused with a beep while a read runs. Otherwise the settings are saved and, if
	''' the form was shown, the Back handler clears the lists; that handler clears FormShown, so it
	''' is not run twice.
	''' </summary>
	Private Sub eventsF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
		If events1F_busy Then Beep() : e.Cancel = True : Exit Sub

        Call SaveFormSettings(Me)
        Call SaveListViewSettings(Me, lvEventList)
		If FormShown Then
            Call btnBack_Click(btnBack, New System.EventArgs())
        End If

    End Sub

	''' <summary>
	''' Clearing FormLoaded lets LoadForm build the captions, menus and columns again.
	''' </summary>
	Private Sub eventsF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		FormLoaded = False
	End Sub

    ''' <summary>
    ''' Names every item that is not a separator "CMSI" followed by str0 of a running number,
    ''' counted separately for each menu. The cmsDevices items get 1 and 2, one on each side of the
    ''' separator, and cmsEvents gets 1. The ItemClicked handlers read the number back from the
    ''' fifth character on, so the prefix must stay four characters long.
    ''' </summary>
    Public Sub InitPopupMenu()

        Dim cnt As Integer
        Dim i As Integer
        Dim j As Integer

        '----------------------------------------

        With cmsDevices
            .Items.Add(t(68))
            .Items.Add(New ToolStripSeparator)
            .Items.Add(t(174))

            For cnt = 0 To .Items.Count - 1
                If TypeOf .Items(cnt) Is ToolStripSeparator Then Continue For
                i = i + 1
                .Items(cnt).Name = "CMSI" + str0(i, 2, False)
            Next

        End With

        '----------------------------------------

        With cmsEvents
            .Items.Add(t(515))
            For cnt = 0 To .Items.Count - 1
                If TypeOf .Items(cnt) Is ToolStripSeparator Then Continue For
                j = j + 1
                .Items(cnt).Name = "CMSI" + str0(j, 2, False)
            Next

        End With


    End Sub

    ''' <summary>
    ''' Draws a fraction from 0 to 1 as a percentage. v is 100*pcnt converted to Integer, so 0.1
    ''' gives 10 and the label "10%". A value above pbStatus.Maximum is ignored, and a repeat of the
    ''' same value is skipped through last_v. A 0 always redraws, because it resets last_v to -1.
    ''' </summary>
    Public Overloads Sub StatusBar(ByRef pcnt As Single)
        Dim v As Integer
        Dim xx As String

        v = 100 * pcnt
        xx = CStr(v) & "%"
        If (pcnt = 0) Then last_v = -1
        If v <= pbStatus.Maximum Then
            If v = last_v Then Exit Sub
            last_v = v
            lblStatus.Text = xx
            pbStatus.Value = v
            pbStatus.Refresh()
            Call DoEvents()
        End If


    End Sub

    ''' <summary>
    ''' Set for the whole of show_Evt. TimerMenuAction_Tick waits while it is True and leaves the
    ''' timer running, so the action runs on a later tick.
    ''' </summary>
    Private decodinginprogress As Boolean
    ''' <summary>
    ''' Set during a hardware read; it blocks a second read and also blocks closing the form.
    ''' </summary>
    Private events1F_busy As Boolean

    ''' <summary>
    ''' Decodes the stored events of one device into lvEventList. Event texts come from
    ''' preload_eventStrings. Each block comes from the database as events of 10 characters, which
    ''' ELS_P_decodeEvent splits into code, date, time, trx and uid. Every row gets its number plus
    ''' five sub-items: date/time, two transponder columns, the event text and a detail text. A
    ''' placeholder row shown while decoding is removed at the end, and the cursor, the button and
    ''' decodinginprogress are restored.
    ''' </summary>
    Public Overloads Sub show_Evt(ByVal devType As Byte, ByVal DevNum As Integer, ByVal xname As String)

        Dim NNN As String
        Dim EventCode As Byte
        Dim EvtDay As Byte
        Dim Month, Year, Hour, Minutes, Seconds As Byte
        Dim EvtPtr As Integer
        Dim trx As Byte
        Dim uid As Integer
        Dim xx As String
        Dim DNP As String
        Dim EventStrX As String
        Dim evtText As String = ""
        Dim DevIndex As Integer
        Dim HEXStr As String
        Dim devtyp As Byte
        Dim devNum2 As Integer
        Dim rowCnt As Integer
        Dim NoEvents As Byte
        Dim NoEvt As Integer

        '------------------------------------

        decodinginprogress = True
        ' Set before decoding, so that show_Evts skips the same device while this runs and
        ' Export_Events can write the key.
        lastDeviceKey = hex0(devType, 2) & "." & hex0(DevNum, 8)

        btnReadInEventsNow.Visible = False
        lvEventList.Items.Clear()
        Call DoEvents()
        lvEventList.Visible = True

        ' The placeholder is the first item added, so Items.RemoveAt(0) after decoding removes
        ' exactly that row.
        lvEventList.Items.Add("decoding...")

        MousePointer = 11
        Call Pause(20)

        ' BeginUpdate holds back drawing of the list until EndUpdate after the last row, while
        ' StatusBar still redraws the bar.
        lvEventList.BeginUpdate()

        Dim xx1 As String
        Dim tmp1, tmp2, tmp3 As String
        Dim ii As Integer
        Dim jj As Integer
        Dim xName1 As String
        Dim xName2 As String
        Dim wktyp As Byte

        ' With no name given, the name is read from the device record, first 40 characters
        ' trimmed. A device not in the database shows its "TT.NNNNNNNN" key, and a record that
        ' can't be read leaves the name empty.
        If xname = "" Then
            tmp1 = New String(dllChr(0), 41)
            HEXStr = New String(dllChr(0), 21)
            DevIndex = ELS_DBfindELSdeviceID(devType, DevNum)
            If DevIndex < 200 Then
                If ELS_DBgetELSdevice(DevIndex, devtyp, devNum2, tmp1, HEXStr) > 0 Then

                    xname = RTrim$(Mid$(tmp1, 1, 40))
                End If
            Else
                xname = hex0(devType, 2) & "." & hex0(DevNum, 8)
            End If
        End If

        With Me.TXT_DeviceName
            .Text = t(15) & ": " & xname
        End With

        Dim lvItem, lv As System.Windows.Forms.ListViewItem

        Dim yy, tm3 As DateTime
        Dim ex As Exception

        Dim x_Year, x_Month, x_Day, x_Hour, x_Min, x_Sec As Integer

        Dim xString As String

        '-----------------------------------------

        Select Case devType

            ' Reads up to 501 blocks, each holding NoEvents events; the first block with none ends
            ' reading. Event ii starts at character ii*10+1, so the fourth event starts at 31. The
            ' date prints as DD.MM.20YY.
            Case 21, 50, 52, 54
                Call preload_eventStrings(21)

                For EvtPtr = 0 To 500
                    NNN = New String(dllChr(0), 100)
                    NoEvents = ELS_getEvents(devType, DevNum, EvtPtr, NNN)

                    If NoEvents < 1 Then Exit For

                    For ii = 0 To NoEvents - 1
                        EventStrX = Mid$(NNN, ii * 10 + 1, 10)
                        DNP = ""
                        ELS_P_decodeEvent(EventStrX, EventCode, EvtDay, Month, Year, Hour, Minutes, Seconds, trx, uid)
                        NoEvt = NoEvt + 1
                        lvItem = New System.Windows.Forms.ListViewItem(str0(NoEvt, 4, False))
                        With lvItem.SubItems
                            .Add(str0(EvtDay, 2, False) & "." & str0(Month, 2, False) & ".20" & str0(Year, 2, False) & "   " & str0(Hour, 2, False) & ":" & str0(Minutes, 2, False) & ":" & str0(Seconds, 2, False))
                        End With


                        ' Code 212 lists switch channels from the first four of the ten hex digits
                        ' of trx and uid. For example, trx &H13 with a uid starting &H01 gives 1,
                        ' 3, 0 and 1 for channels 1 to 4. Digits 0, 1 and 3 each add a text for
                        ' that channel, and other digits add nothing. The transponder columns stay
                        ' blank and the lookup is skipped.
                        If EventCode = 212 Then 'switch channel change events

                            xx = hex0(trx, 2) & hex0(uid, 8)
                            xx1 = ""
                            For jj = 1 To 4
                                tmp1 = Mid$(xx, jj, 1)
                                If tmp1 = "0" Then
                                    xx1 = xx1 & t(195) & " [" & CStr(jj) & "]: " & t(198) & "; "
                                ElseIf tmp1 = "1" Then
                                    xx1 = xx1 & t(195) & " [" & CStr(jj) & "]: " & t(196) & "; "
                                ElseIf tmp1 = "3" Then
                                    xx1 = xx1 & t(195) & " [" & CStr(jj) & "]: " & t(197) & "; "
                                End If
                            Next jj
                            DNP = xx1
                            lvItem.SubItems.Add("")
                            lvItem.SubItems.Add("")
                            GoTo EVTTXT
                        End If

                        '---------------------------------------------
                        If trx < 255 Then

                            ' A trx of 255 gets blank transponder columns. For types 50, 52 and
                            ' 54, the top two bits of trx are the number shown in column 2 and the
                            ' low six bits are used for the lookup, so 133 gives 2 and 5.
                            Select Case devType
                                Case 50, 52, 54
                                    wktyp = trx \ 64
                                    trx = trx And 63
                                    DevIndex = ELS_DBfindTransponderID(trx, uid)
                                    lvItem.SubItems.Add(CStr(wktyp))
                                    ' An index below 3000 means a record was found. The name shown
                                    ' is its first 20 characters, followed by a comma and the
                                    ' second name when that isn't blank. Otherwise the key
                                    ' "TT.NNNNNNNN" is shown.
                                    If DevIndex < 3000 Then
                                        xx = New String(dllChr(0), 21)
                                        tmp2 = New String(dllChr(0), 21)
                                        tmp3 = New String(dllChr(0), 21)
                                        If ELS_DBgetTransponder(DevIndex, trx, uid, xx, tmp2, tmp3) = 1 Then
                                            xName1 = RTrim$(Mid$(xx, 1, 20))
                                            xName2 = RTrim$(Mid$(tmp2, 1, 20))
                                            If xName2 = "" Then
                                                xString = xName1
                                            Else
                                                xString = xName1 & ", " & xName2
                                            End If

                                            lvItem.SubItems.Add(xString)
                                        Else
                                            lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                        End If
                                    Else
                                        lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                    End If
                                ' For type 21, trx is used unmasked and column 2 stays blank. When
                                ' a found record can't be read, an extra row marked "->" with the
                                ' key and five empty sub-items is added before the event row.
                                Case Else
                                    lvItem.SubItems.Add("")
                                    DevIndex = ELS_DBfindTransponderID(trx, uid)
                                    If DevIndex < 3000 Then
                                        xx = New String(dllChr(0), 21)
                                        tmp2 = New String(dllChr(0), 21)
                                        tmp3 = New String(dllChr(0), 21)
                                        If ELS_DBgetTransponder(DevIndex, trx, uid, xx, tmp2, tmp3) = 1 Then
                                            xName1 = RTrim$(Mid$(xx, 1, 20))
                                            xName2 = RTrim$(Mid$(tmp2, 1, 20))
                                            If xName2 = "" Then
                                                xString = xName1
                                            Else
                                                xString = xName1 & ", " & xName2
                                            End If

                                            lvItem.SubItems.Add(xString)
                                        Else

                                            'No transponder info found at all
                                            lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                            lv = New System.Windows.Forms.ListViewItem("->" & hex0(trx, 2) & "." & hex0(uid, 8))
                                            lv.SubItems.AddRange(New String() {"", "", "", "", ""})
                                            lvEventList.Items.Add(lv)

                                        End If
                                    Else
                                        lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                    End If
                            End Select
                        Else
                            lvItem.SubItems.Add("")
                            lvItem.SubItems.Add("")


                        End If
' Code 212 rows rejoin here, with DNP holding the channel text.
EVTTXT: 

                        '---------------------------------------------
                        evtText = eventStr(EventCode)
                        lvItem.SubItems.Add(evtText)

                        '---------------------

                        If DNP <> "" Then
                            lvItem.SubItems.Add(DNP)
                        Else
                            lvItem.SubItems.Add("")
                        End If

                        lvEventList.Items.Add(lvItem)
                    Next ii

                    ' Progress is drawn every 10 blocks as EvtPtr/374, so block 180 shows 48 %.
                    If EvtPtr Mod 10 = 0 Then
                        Call StatusBar(EvtPtr / 374!)
                    End If
                Next EvtPtr

            ' Reads up to 201 blocks. Codes 100, 198, 231 to 234 and 236 get special handling and
            ' leave the transponder columns blank.
            Case 33, 34
                Call preload_eventStrings(21)
                For EvtPtr = 0 To 200
                    NNN = New String(dllChr(0), 100)
                    NoEvents = ELS_getProtectorEvents(devType, DevNum, EvtPtr, NNN)

                    If NoEvents < 1 Then Exit For

                    For ii = 0 To NoEvents - 1
                        EventStrX = Mid$(NNN, ii * 10 + 1, 10)
                        DNP = ""
                        ELS_P_decodeEvent(EventStrX, EventCode, EvtDay, Month, Year, Hour, Minutes, Seconds, trx, uid)

                        NoEvt = NoEvt + 1
                        lvItem = New System.Windows.Forms.ListViewItem(str0(NoEvt, 4, False))
                        With lvItem.SubItems
                            .Add(str0(EvtDay, 2, False) & "." & str0(Month, 2, False) & ".20" & str0(Year, 2, False) & "   " & str0(Hour, 2, False) & ":" & str0(Minutes, 2, False) & ":" & str0(Seconds, 2, False))
                        End With

                        ' Code 100 shows the raw key as the detail. Code 198 maps the low byte of
                        ' uid: 0, 1 and 2 give "<++>", "<+>" and "<->", and any other value gives
                        ' "<-->". Code 236 maps uid 1 and 2 to t(527) and t(528), and any other
                        ' value to t(526).
                        Select Case EventCode
                            Case 100
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                DNP = hex0(trx, 2) & "." & hex0(uid, 8)
                            Case 198
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                Select Case uid And 255
                                    Case 0
                                        DNP = "<++>"
                                    Case 1
                                        DNP = "<+>"
                                    Case 2
                                        DNP = "<->"
                                    Case Else
                                        DNP = "<-->"
                                End Select
                            Case 231, 232, 233, 234
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                            Case 236
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                Select Case uid
                                    Case 1
                                        DNP = t(525) & ": " & t(527)
                                    Case 2
                                        DNP = t(525) & ": " & t(528)
                                    Case Else
                                        DNP = t(525) & ": " & t(526)
                                End Select
                            Case Else
                                ' For other codes, a trx below 255 is masked to its low six bits
                                ' before the lookup. Column 2 stays blank, since the top bits in
                                ' wktyp are not shown for these types.
                                If trx < 255 Then

                                    wktyp = trx \ 64
                                    trx = trx And 63

                                    DevIndex = ELS_DBfindTransponderID(trx, uid)
                                    lvItem.SubItems.Add("")
                                    If DevIndex < 3000 Then
                                        xx = New String(dllChr(0), 21)
                                        tmp2 = New String(dllChr(0), 21)
                                        tmp3 = New String(dllChr(0), 21)
                                        If ELS_DBgetTransponder(DevIndex, trx, uid, xx, tmp2, tmp3) = 1 Then
                                            xName1 = RTrim$(Mid$(xx, 1, 20))
                                            xName2 = RTrim$(Mid$(tmp2, 1, 20))
                                            If xName2 = "" Then
                                                xString = xName1
                                            Else
                                                xString = xName1 & ", " & xName2
                                            End If

                                            lvItem.SubItems.Add(xString)
                                        Else

                                            'No transponder info found at all
                                            lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                        End If
                                    Else
                                        lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                    End If
                                Else
                                    lvItem.SubItems.Add("")
                                    lvItem.SubItems.Add("")
                                End If

                        End Select
                        '---------------------------------------------
                        evtText = eventStr(EventCode)
                        lvItem.SubItems.Add(evtText)

                        '---------------------

                        If DNP <> "" Then
                            lvItem.SubItems.Add(DNP)
                        Else
                            lvItem.SubItems.Add("")
                        End If

                        lvEventList.Items.Add(lvItem)
                    Next ii

                    ' Progress is drawn every second block as EvtPtr/200, so block 100 shows 50 %.
                    If EvtPtr Mod 2 = 0 Then
                        Call StatusBar(EvtPtr / 200!)
                    End If
                Next EvtPtr

            ' Same special codes as types 33 and 34, but the date prints with a four-digit year.
            ' Types 71, 77 and 79 differ in the time, in column 2 and in the event text.
            Case 64, 65, 71, 73, 75, 77, 79
                '---------------------------------
                Call preload_eventStrings(21)

                For EvtPtr = 0 To 200
                    NNN = New String(dllChr(0), 100)
                    NoEvents = ELS_getProtectorEvents(devType, DevNum, EvtPtr, NNN)

                    If NoEvents < 1 Then Exit For

                    For ii = 0 To NoEvents - 1
                        EventStrX = Mid$(NNN, ii * 10 + 1, 10)
                        DNP = ""
                        ELS_P_decodeEvent(EventStrX, EventCode, EvtDay, Month, Year, Hour, Minutes, Seconds, trx, uid)

                        ' EvtDay is the day of the month. The other groups print it
                        ' the same way, with "20" before the two-digit year.
                        x_Year = Year + 2000
                        x_Month = Month
                        x_Day = EvtDay
                        x_Hour = Hour
                        x_Min = Minutes
                        x_Sec = Seconds
                        ' For type 71 the stored time is taken as UTC: ToLocalTime treats a
                        ' DateTime of unspecified kind as UTC, so with an offset of +2 hours,
                        ' 23:30 becomes 01:30 on the next day. A date that the DateTime
                        ' constructor rejects keeps its raw values.
                        If devType = 71 Then
                            Try
                                tm3 = New DateTime(x_Year, x_Month, x_Day, x_Hour, x_Min, x_Sec)
                                yy = tm3.ToLocalTime
                                x_Year = yy.Year
                                x_Month = yy.Month
                                x_Day = yy.Day
                                x_Hour = yy.Hour
                                x_Min = yy.Minute
                                x_Sec = yy.Second

                            Catch ex
                            End Try
                        End If

                        NoEvt = NoEvt + 1
                        lvItem = New System.Windows.Forms.ListViewItem(str0(NoEvt, 4, False))
                        With lvItem.SubItems
                            .Add(str0(x_Day, 2, False) & "." & str0(x_Month, 2, False) & "." & str0(x_Year, 4, False) & "   " & str0(x_Hour, 2, False) & ":" & str0(x_Min, 2, False) & ":" & str0(x_Sec, 2, False))
                        End With

                        Select Case EventCode
                            Case 100
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                DNP = hex0(trx, 2) & "." & hex0(uid, 8)
                            Case 198
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                Select Case uid And 255
                                    Case 0
                                        DNP = "<++>"
                                    Case 1
                                        DNP = "<+>"
                                    Case 2
                                        DNP = "<->"
                                    Case Else
                                        DNP = "<-->"
                                End Select
                            Case 231, 232, 233, 234
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                            Case 236
                                lvItem.SubItems.Add("")
                                lvItem.SubItems.Add("")
                                Select Case uid
                                    Case 1
                                        DNP = t(525) & ": " & t(527)
                                    Case 2
                                        DNP = t(525) & ": " & t(528)
                                    Case Else
                                        DNP = t(525) & ": " & t(526)
                                End Select
                            Case Else
                                ' A trx of 255 leaves both transponder columns blank.
                                If trx < 255 Then
                                    ' Type 71 uses trx unmasked, with wktyp 0. Other types split
                                    ' off the top two bits, so 70 gives wktyp 1 and trx 6.
                                    If devType = 71 Then
                                        wktyp = 0
                                    Else
                                        wktyp = trx \ 64
                                        trx = trx And 63
                                    End If
                                    DevIndex = ELS_DBfindTransponderID(trx, uid)
                                    ' Types 77 and 79 show "B" in column 2 for wktyp 1 and "A" for
                                    ' any other value, including 2 and 3.
                                    If devType = 77 Or devType = 79 Then
                                        If wktyp = 1 Then
                                            tmp1 = "B"
                                        Else
                                            tmp1 = "A"
                                        End If
                                        lvItem.SubItems.Add(tmp1)
                                        If DevIndex < 3000 Then
                                            xx = New String(dllChr(0), 21)
                                            tmp2 = New String(dllChr(0), 21)
                                            tmp3 = New String(dllChr(0), 21)
                                            If ELS_DBgetTransponder(DevIndex, trx, uid, xx, tmp2, tmp3) = 1 Then
                                                xName1 = RTrim$(Mid$(xx, 1, 20))
                                                xName2 = RTrim$(Mid$(tmp2, 1, 20))
                                                If xName2 = "" Then
                                                    xString = xName1
                                                Else
                                                    xString = xName1 & ", " & xName2
                                                End If

                                                lvItem.SubItems.Add(xString)
                                            Else

                                                'No transponder info found at all
                                                lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                            End If
                                        Else
                                            lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                        End If
                                    Else

                                        lvItem.SubItems.Add("")
                                        If DevIndex < 3000 Then
                                            xx = New String(dllChr(0), 21)
                                            tmp2 = New String(dllChr(0), 21)
                                            tmp3 = New String(dllChr(0), 21)
                                            If ELS_DBgetTransponder(DevIndex, trx, uid, xx, tmp2, tmp3) = 1 Then
                                                xName1 = RTrim$(Mid$(xx, 1, 20))
                                                xName2 = RTrim$(Mid$(tmp2, 1, 20))
                                                If xName2 = "" Then
                                                    xString = xName1
                                                Else
                                                    xString = xName1 & ", " & xName2
                                                End If

                                                lvItem.SubItems.Add(xString)
                                            Else

                                                'No transponder info found at all
                                                lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                            End If
                                        Else
                                            ' An unknown transponder whose trx and uid are both 0
                                            ' shows a blank name here instead of its key.
                                            If trx = 0 AndAlso uid = 0 Then
                                                lvItem.SubItems.Add("")
                                            Else
                                                lvItem.SubItems.Add(hex0(trx, 2) & "." & hex0(uid, 8))
                                            End If
                                        End If
                                    End If
                                Else
                                    lvItem.SubItems.Add("")
                                    lvItem.SubItems.Add("")
                                End If

                        End Select
                        '---------------------------------------------
                        evtText = eventStr(EventCode)

                        ' Type 71 rewrites some texts. Code 134 is filled into the eventStr text
                        ' through Format2. Code 207 reads a revision from uid according to trx.
                        ' Code 220 with trx 1 shows the battery-card text unless uid is 00000000
                        ' or FFFFFFFF.
                        If devType = 71 Then
                            Select Case EventCode
                                Case 134
                                    evtText = Format2(evtText, "<" & t(532) & ">: 1. " & t(14))
                                Case 207
                                    Dim wkStr, wkStr1, wkStr2 As String
                                    Dim bpr(3) As Byte
                                    Dim dyyy As Byte
                                    Dim rxxx As Integer

                                    wkStr = "FW-Update"
                                    wkStr1 = "FW-Update Rev.-Info"
                                    wkStr2 = "(+)"

                                    ' uid, written as eight hex digits, is split into bpr(0) to
                                    ' bpr(3), most significant first. For uid &H12345678,
                                    ' bpr(1)*256+bpr(0) = &H3412 = 13330, and trx 48 uses
                                    ' bpr(0)*256+bpr(3) = &H1278 = 4728.
                                    xx = hex0(uid, 8)

                                    dyyy = 0
                                    For rxxx = 1 To 7 Step 2
                                        bpr(dyyy) = valHexStrB(Mid$(xx, rxxx, 2))
                                        dyyy = dyyy + 1
                                    Next

                                    xx = (CInt(bpr(1)) * 256 + bpr(0))

                                    ' trx 1 keeps the eventStr text. trx 5, 6, 9, 10 and 48 show
                                    ' "r" followed by the revision number. trx 7, 8 and any other
                                    ' value show a text that starts with t(616).
                                    Select Case trx
                                        Case 1 '_FW_UPDATE_START
                                        Case 5 '_FW_UPDATE_REV_INFO
                                            evtText = wkStr1 & wkStr2 & ": r" & xx
                                        Case 6 '_FW_UPDATE_REV_INFO
                                            evtText = wkStr1 & "(--)" & ": r" & xx
                                        Case 7, 8 '_FW_UPDATE_MESSAGE_ONE
                                            evtText = t(616) & ": " & Format2(wkStr, t(538))
                                        Case 9 '_FW_UPDATE_MESSAGE_THREE
                                            evtText = wkStr & wkStr2 & ": r" & xx

                                        Case 10 '_FW_UPDATE_MESSAGE_TWO
                                            evtText = wkStr & "(--)" & ": r" & xx
                                        Case 48
                                            xx = (CInt(bpr(0)) * 256 + bpr(3))
                                            evtText = wkStr & wkStr2 & ": r" & xx
                                        Case Else

                                            evtText = t(616) & ": " & wkStr & " - <!>"
                                    End Select
                                Case 220
                                    If trx = 1 Then
                                        Select Case hex0(uid, 8)
                                            Case "00000000"
                                            Case "FFFFFFFF"
                                            Case Else
                                                If LG_GR Then
                                                    evtText = "Batterie-Wechsel-Karte gezeigt"
                                                Else
                                                    evtText = "Batterie change card shown"
                                                End If
                                        End Select
                                    End If
                            End Select

                        End If

                        lvItem.SubItems.Add(evtText)

                        '---------------------
                        If DNP <> "" Then
                            lvItem.SubItems.Add(DNP)
                        Else
                            lvItem.SubItems.Add("")
                        End If

                        lvEventList.Items.Add(lvItem)
                    Next ii

                    If EvtPtr Mod 2 = 0 Then
                        Call StatusBar(EvtPtr / 200!)
                    End If
                Next EvtPtr
                '---------------------------------
        End Select

        ' The bar shows 100 % once the selected group is done.
        Call StatusBar(1)


        '----------------------------
        btnReadInEventsNow.Visible = True


        lvEventList.Items.RemoveAt(0)


        ' The last row is scrolled into view and focused. After the placeholder is removed, a list
        ' with no rows skips this step.
        rowCnt = lvEventList.Items.Count
        If rowCnt > 0 Then
            rowCnt = rowCnt - 1
            lvEventList.Items(rowCnt).EnsureVisible()
            lvEventList.Items(rowCnt).Focused = True
        End If
        lvEventList.EndUpdate()

        MousePointer = 0
        decodinginprogress = False

        xSetFocus(lvEventList)
    End Sub

    ''' <summary>
    ''' Deletes all stored events of one device after the user confirms. Index is split into a list
    ''' number and a position: Index \ 10 goes to ELS_getEventsDeviceList, and Index Mod 10 + 1
    ''' picks the entry, so 23 gives list 2, entry 4. The entry's five characters give the type and
    ''' number, which are shown with the node text and then passed to ELS_delEvents, after which the
    ''' tree is rebuilt.
    ''' </summary>
    Private Sub del_Evts(ByVal Index As Integer)

        Dim xCode As Byte
        Dim TmpTrans As String
        Dim TrNum As Integer
		Dim TrCode As Byte
		Dim n As Integer
        Dim v2 As String
        Dim v1 As String
        Dim indx As Integer
        Dim DeviceStr As String

        xCode = Index \ 10
        n = Index Mod 10 + 1

        DeviceStr = New String(dllChr(0), 50)

        ' The call returns the number of entries; fewer than n means there is nothing at that
        ' position, and nothing is deleted. The 50-character buffer has room for ten entries of
        ' five characters.
        If ELS_getEventsDeviceList(xCode, DeviceStr) < n Then Exit Sub


        ' Entry n starts at character 5n-4, so 1 for the first and 16 for the fourth. Its first
        ' character gives the type as two hex digits, and the next four give the eight-digit
        ' number.
        indx = n * 5 - 4
        v2 = hex0(dllMID(DeviceStr, indx), 2)
        v1 = hex0(dllMID(DeviceStr, indx + 1), 2) & hex0(dllMID(DeviceStr, indx + 2), 2) & hex0(dllMID(DeviceStr, indx + 3), 2) & hex0(dllMID(DeviceStr, indx + 4), 2)


        TmpTrans = tvDevices.SelectedNode.Text
        TrCode = HStr2Byte(v2)
        TrNum = HStr2Int(v1)


        ' Format2 combines the key with the node text. The answer to the t(69) question decides
        ' whether anything is deleted.
        v1 = Format2(hex0(TrCode, 2) & "." & hex0(TrNum, 8), TmpTrans)
        n = MsgBox1(v1 & vbNewLine & t(69), MsgBoxStyle.YesNo, "[?]")

        If n = vbNo Then Exit Sub

		' lastDeviceKey is reset and EVT_NeedsUpdate set, so LoadEventFiles rebuilds the tree
		' without the deleted events.
		Call ELS_delEvents(TrCode, TrNum)
        EVT_NeedsUpdate = True
        TXT_DeviceName.Text = ""
        lastDeviceKey = "dfgfdgdfgd"

        Call LoadEventFiles()

    End Sub

    ''' <summary>
    ''' The item number, read from the name after "CMSI", is carried in TimerMenuAction.Interval
    ''' plus 1, because a timer interval of 0 is not allowed. The Tick handler subtracts the 1 and
    ''' runs the action after this event has returned.
    ''' </summary>
    Private Sub cmsDevices_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmsDevices.ItemClicked
        Dim n As Integer
        n = valI(Mid$(e.ClickedItem.Name, 5))
        TimerMenuAction.Interval = n + 1
        TimerMenuAction.Enabled = True
    End Sub

    ''' <summary>
    ''' Items of the events menu add 100, so DoMenuAction can tell them from device-menu items: item
    ''' 1 arrives as 101.
    ''' </summary>
    Private Sub cmsEvents_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmsEvents.ItemClicked
        Dim n As Integer

        n = valI(Mid$(e.ClickedItem.Name, 5))

        TimerMenuAction.Interval = 100 + n + 1
        TimerMenuAction.Enabled = True

    End Sub

    ''' <summary>
    ''' Values above 100 come from cmsEvents, where 101 exports the list when it has rows. Smaller
    ''' values act on the selected tree node: 1 shows its events and 2 deletes them. Only child
    ''' nodes qualify, because a type node has no Parent, and the number after "IDX_" in the node's
    ''' Name is passed on as the index.
    ''' </summary>
    Private Sub DoMenuAction(ByVal intMenuResult As Integer)

        Dim selectedDevice As String
        Dim nodeIdx As Integer

        If intMenuResult > 100 Then

            intMenuResult = intMenuResult - 100
            If lvEventList.Items.Count = 0 Then Exit Sub

            Select Case intMenuResult
                Case 1
                    Call Export_Events()
                Case Else
            End Select

        Else

            If tvDevices Is Nothing Then Exit Sub
            If tvDevices.SelectedNode Is Nothing Then Exit Sub
            If tvDevices.SelectedNode.Parent Is Nothing Then Exit Sub

            selectedDevice = tvDevices.SelectedNode.Name

            nodeIdx = valI(Mid$(selectedDevice, 5))

            Select Case intMenuResult

                Case 1
                    Call show_Evts(nodeIdx)
                Case 2
                    Call del_Evts(nodeIdx)

            End Select

        End If
    End Sub

	''' <summary>
	''' Finds the device at Index the same way as del_Evts and decodes its events, using the node
	''' text as the name, unless it is the device already listed.
	''' </summary>
	Private Sub show_Evts(ByVal Index As Integer)

		Dim xCode As Byte
		Dim TrNum As Integer
		Dim TmpTrans As String
		Dim TrCode As Byte
        Dim n As Integer
        Dim ii As Short
        Dim v1 As String = ""
        Dim v2 As String = ""

        Dim DeviceStr As String

        ' Index \ 10, masked to a Byte, selects the list, and Index Mod 10 + 1 the entry. For
        ' example, 7 gives list 0, entry 8, which starts at character 36.
        xCode = (Index \ 10) And 255

        n = Index Mod 10 + 1

        DeviceStr = New String(dllChr(0), 50)

        If ELS_getEventsDeviceList(xCode, DeviceStr) < n Then Exit Sub
        ii = 5 * n - 4

        v2 = hex0(dllMID(DeviceStr, ii), 2)
        v1 = hex0(dllMID(DeviceStr, ii + 1), 2) & hex0(dllMID(DeviceStr, ii + 2), 2) & hex0(dllMID(DeviceStr, ii + 3), 2) & hex0(dllMID(DeviceStr, ii + 4), 2)

        ' The key has the form "TT.NNNNNNNN". When it matches the device already shown, nothing is
        ' decoded again. Code that clears the list must also reset lastDeviceKey, or a later
        ' click on the same device shows nothing.
        If v2 & "." & v1 = lastDeviceKey Then Exit Sub
        lastDeviceKey = v2 & "." & v1
        
        TrCode = HStr2Byte(v2)
        TrNum = HStr2Int(v1)

        TmpTrans = tvDevices.SelectedNode.Text

        Call show_Evt(TrCode, TrNum, TmpTrans)

    End Sub


    ''' <summary>
    ''' Rebuilds tvDevices from the stored event lists when EVT_NeedsUpdate is set and no rebuild is
    ''' running. Lists 0 to 19 are read in turn. Each entry gets a child under a type node keyed
    ''' "TYP_" plus its hex type, created on first use. The child is keyed "IDX_" with a running
    ''' three-digit count and shows the database name or the device's key. Afterwards the node of
    ''' the last-read device is selected and both flags are cleared.
    ''' </summary>
    Friend Sub LoadEventFiles()

        Dim DevType As Byte
        Dim index As Integer
        Dim devtyp As Byte
        Dim DevNum As Integer
        Dim devName As String
        Dim HexStr As String
        Dim devHex As String
        Dim devtypstr As String
        Dim i As Integer

        Dim zaehl As Integer
        Dim j As Integer

        Dim nodeKey As String

        Dim foundNodes() As System.Windows.Forms.TreeNode
        Dim deviceString As String
        Dim typeKey As String
        Dim selectedDevice As String
        Dim imageIndex As Integer


        If EVT_NeedsUpdate = False Then Exit Sub
        If TAB_busy = True Then Exit Sub

        TAB_busy = True

        MousePointer = 11

        TXT_DeviceName.Text = ""
        lastDeviceKey = "dfgfdgdfgd"
        lvEventList.Items.Clear()

        tvDevices.SelectedNode = Nothing
        tvDevices.Nodes.Clear()

        For DevType = 0 To 19

            deviceString = New String(dllChr(0), 50)
            i = ELS_getEventsDeviceList(DevType, deviceString)
            ' Reading stops at the first list with no entries; lists after it are not read at all.
            If i = 0 Then Exit For

            For j = 0 To i - 1

                ' Entry j starts at 5j+1, so 1, 6, 11 and so on, using the same five-character
                ' layout as in del_Evts and show_Evts.
                index = 5 * j + 1

                selectedDevice = hex0(dllMID(deviceString, index), 2)

                HexStr = hex0(dllMID(deviceString, index + 1), 2) & hex0(dllMID(deviceString, index + 2), 2) & hex0(dllMID(deviceString, index + 3), 2) & hex0(dllMID(deviceString, index + 4), 2)

                devtyp = HStr2Byte(selectedDevice)
                ' Picks the image and label for each type. An unknown type gets no image (-1) and
                ' a label that quotes its hex type.
                Select Case devtyp

                    Case 21          'ELS-P devs. / Proact.
                        imageIndex = ICON_IDX.ICON_ELSP
                        devtypstr = "ELS-P"

                    Case 33         'Access guard devs.
                        imageIndex = ICON_IDX.ICON_GUARD
                        devtypstr = t(611)

                    Case 34    'Access Manager G2
                        imageIndex = ICON_IDX.ICON_GUARD
                        devtypstr = t(612) & " - " & t(521)

                    Case 50, 52, 54                'AccessManager
                        imageIndex = ICON_IDX.ICON_ACM
                        devtypstr = "AccessManager"

                    Case 64 'Protector
                        imageIndex = ICON_IDX.ICON_PRO
                        devtypstr = t(523)

                    Case 65 'Proactor TT
                        imageIndex = ICON_IDX.ICON_PRO
                        devtypstr = t(524)

                    Case 71
                        imageIndex = ICON_IDX.ICON_PRO_47
                        devtypstr = "ELS Pro"

                    Case 73 'Protector Remote Desfire
                        imageIndex = ICON_IDX.ICON_PRO
                        devtypstr = t(539)

                    Case 75 'Protector SRD DB
                        imageIndex = ICON_IDX.ICON_PRO
                        devtypstr = t(540) & " - " & t(521)

                    Case 77  'Proactor TT DB-Reader
                        imageIndex = ICON_IDX.ICON_PRO
                        devtypstr = t(541) & " - " & t(520)

                    Case 79 'Protector SRD DB + Prox
                        imageIndex = ICON_IDX.ICON_PRO
                        devtypstr = t(542) & " - " & t(522)

                    Case Else
                        imageIndex = -1
                        devtypstr = "<Unknown device type: " & AddChr34(selectedDevice) & ">"
                End Select

                ' An index below 200 means the device has a record, and its name, first 40
                ' characters trimmed, labels the child. Otherwise, or when the record can't be
                ' read, the label is the key.
                index = ELS_DBfindELSdeviceID(devtyp, HStr2Int(HexStr))

                ' All devices of one type share a type node. zaehl counts across all lists, so the
                ' child keys are unique in the whole tree.
                typeKey = "TYP_" & selectedDevice
                nodeKey = "IDX_" & str0(zaehl, 3, False)

                ' SelectedImageIndex is copied from ImageIndex, so a selected type node keeps its
                ' icon.
                If Me.tvDevices.Nodes.ContainsKey(typeKey) = False Then
                    Me.tvDevices.Nodes.Add(typeKey, selectedDevice & " - " & devtypstr, imageIndex)
                    Me.tvDevices.Nodes(typeKey).SelectedImageIndex = Me.tvDevices.Nodes(typeKey).ImageIndex
                End If
                If index < 200 Then

                    devName = New String(dllChr(0), 41)

                    devHex = New String(dllChr(0), 21)
                    If ELS_DBgetELSdevice(index, devtyp, DevNum, devName, devHex) > 0 Then

                        Me.tvDevices.Nodes.Find(typeKey, False)(0).Nodes.Add(nodeKey, RTrim$(Mid$(devName, 1, 40)), imageIndex)

                    Else
                        Me.tvDevices.Nodes.Find(typeKey, False)(0).Nodes.Add(nodeKey, selectedDevice & "." & HexStr, imageIndex)


                    End If
                Else
                    Me.tvDevices.Nodes.Find(typeKey, False)(0).Nodes.Add(nodeKey, selectedDevice & "." & HexStr, imageIndex)

                End If
                ' The tag holds the "TT.NNNNNNNN" key, the same form as lastDeviceKey and wkName
                ' below.
                Me.tvDevices.Nodes(typeKey).Nodes.Item(nodeKey).Tag = selectedDevice & "." & HexStr

                zaehl = zaehl + 1
            Next j

        Next DevType

        Dim wkNode As String
        Dim wkName As String

        ' The child whose Tag equals the key built from EVT_CURRENT_DEVICE_TYPE and
        ' EVT_CURRENT_DEVICE_NUMBER is scrolled into view and selected. If that type has no node,
        ' nothing is selected.
        wkNode = "TYP_" & hex0(EVT_CURRENT_DEVICE_TYPE, 2)
        foundNodes = Me.tvDevices.Nodes.Find(wkNode, False)
        If foundNodes.Length = 1 Then

            wkName = hex0(EVT_CURRENT_DEVICE_TYPE, 2) & "." & hex0(EVT_CURRENT_DEVICE_NUMBER, 8)

            For i = 0 To foundNodes(0).Nodes.Count - 1
                selectedDevice = foundNodes(0).Nodes(i).Tag
                If selectedDevice = wkName Then
                    foundNodes(0).Nodes(i).EnsureVisible()
                    Me.tvDevices.SelectedNode = foundNodes(0).Nodes(i)
                    Call DoEvents()
                    Exit For
                End If
            Next i

        End If


        MousePointer = 0
        ' EVT_NeedsUpdate is cleared so that later calls return at once until something sets it
        ' again; TAB_busy is released last.
        EVT_NeedsUpdate = False

        TAB_busy = False

    End Sub

	
	''' <summary>
	''' For type 21, fills all 256 entries, taking event code c from t(244 + c), so code 212 comes
	''' from t(456). It then raises error 5 if any entry is blank after trimming. Any other type
	''' leaves eventStr as it is; every caller in show_Evt passes 21.
	''' </summary>
	Private Sub preload_eventStrings(ByVal devType As Integer)
        Dim c As Integer

        Select Case devType
            Case 21
                eventStr(0) = t(244)
                eventStr(1) = t(245)
                eventStr(2) = t(246)
                eventStr(3) = t(247)
                eventStr(4) = t(248)
                eventStr(5) = t(249)
                eventStr(6) = t(250)
                eventStr(7) = t(251)
                eventStr(8) = t(252)
                eventStr(9) = t(253)
                eventStr(10) = t(254)
                eventStr(11) = t(255)
                eventStr(12) = t(256)
                eventStr(13) = t(257)
                eventStr(14) = t(258)
                eventStr(15) = t(259)
                eventStr(16) = t(260)
                eventStr(17) = t(261)
                eventStr(18) = t(262)
                eventStr(19) = t(263)
                eventStr(20) = t(264)
                eventStr(21) = t(265)
                eventStr(22) = t(266)
                eventStr(23) = t(267)
                eventStr(24) = t(268)
                eventStr(25) = t(269)
                eventStr(26) = t(270)
                eventStr(27) = t(271)
                eventStr(28) = t(272)
                eventStr(29) = t(273)
                eventStr(30) = t(274)
                eventStr(31) = t(275)
                eventStr(32) = t(276)
                eventStr(33) = t(277)
                eventStr(34) = t(278)
                eventStr(35) = t(279)
                eventStr(36) = t(280)
                eventStr(37) = t(281)
                eventStr(38) = t(282)
                eventStr(39) = t(283)
                eventStr(40) = t(284)
                eventStr(41) = t(285)
                eventStr(42) = t(286)
                eventStr(43) = t(287)
                eventStr(44) = t(288)
                eventStr(45) = t(289)
                eventStr(46) = t(290)
                eventStr(47) = t(291)
                eventStr(48) = t(292)
                eventStr(49) = t(293)
                eventStr(50) = t(294)
                eventStr(51) = t(295)
                eventStr(52) = t(296)
                eventStr(53) = t(297)
                eventStr(54) = t(298)
                eventStr(55) = t(299)
                eventStr(56) = t(300)
                eventStr(57) = t(301)
                eventStr(58) = t(302)
                eventStr(59) = t(303)
                eventStr(60) = t(304)
                eventStr(61) = t(305)
                eventStr(62) = t(306)
                eventStr(63) = t(307)
                eventStr(64) = t(308)
                eventStr(65) = t(309)
                eventStr(66) = t(310)
                eventStr(67) = t(311)
                eventStr(68) = t(312)
                eventStr(69) = t(313)
                eventStr(70) = t(314)
                eventStr(71) = t(315)
                eventStr(72) = t(316)
                eventStr(73) = t(317)
                eventStr(74) = t(318)
                eventStr(75) = t(319)
                eventStr(76) = t(320)
                eventStr(77) = t(321)
                eventStr(78) = t(322)
                eventStr(79) = t(323)
                eventStr(80) = t(324)
                eventStr(81) = t(325)
                eventStr(82) = t(326)
                eventStr(83) = t(327)
                eventStr(84) = t(328)
                eventStr(85) = t(329)
                eventStr(86) = t(330)
                eventStr(87) = t(331)
                eventStr(88) = t(332)
                eventStr(89) = t(333)
                eventStr(90) = t(334)
                eventStr(91) = t(335)
                eventStr(92) = t(336)
                eventStr(93) = t(337)
                eventStr(94) = t(338)
                eventStr(95) = t(339)
                eventStr(96) = t(340)
                eventStr(97) = t(341)
                eventStr(98) = t(342)
                eventStr(99) = t(343)
                eventStr(100) = t(344)
                eventStr(101) = t(345)
                eventStr(102) = t(346)
                eventStr(103) = t(347)
                eventStr(104) = t(348)
                eventStr(105) = t(349)
                eventStr(106) = t(350)
                eventStr(107) = t(351)
                eventStr(108) = t(352)
                eventStr(109) = t(353)
                eventStr(110) = t(354)
                eventStr(111) = t(355)
                eventStr(112) = t(356)
                eventStr(113) = t(357)
                eventStr(114) = t(358)
                eventStr(115) = t(359)
                eventStr(116) = t(360)
                eventStr(117) = t(361)
                eventStr(118) = t(362)
                eventStr(119) = t(363)
                eventStr(120) = t(364)
                eventStr(121) = t(365)
                eventStr(122) = t(366)
                eventStr(123) = t(367)
                eventStr(124) = t(368)
                eventStr(125) = t(369)
                eventStr(126) = t(370)
                eventStr(127) = t(371)
                eventStr(128) = t(372)
                eventStr(129) = t(373)
                eventStr(130) = t(374)
                eventStr(131) = t(375)
                eventStr(132) = t(376)
                eventStr(133) = t(377)
                eventStr(134) = t(378)
                eventStr(135) = t(379)
                eventStr(136) = t(380)
                eventStr(137) = t(381)
                eventStr(138) = t(382)
                eventStr(139) = t(383)
                eventStr(140) = t(384)
                eventStr(141) = t(385)
                eventStr(142) = t(386)
                eventStr(143) = t(387)
                eventStr(144) = t(388)
                eventStr(145) = t(389)
                eventStr(146) = t(390)
                eventStr(147) = t(391)
                eventStr(148) = t(392)
                eventStr(149) = t(393)
                eventStr(150) = t(394)
                eventStr(151) = t(395)
                eventStr(152) = t(396)
                eventStr(153) = t(397)
                eventStr(154) = t(398)
                eventStr(155) = t(399)
                eventStr(156) = t(400)
                eventStr(157) = t(401)
                eventStr(158) = t(402)
                eventStr(159) = t(403)
                eventStr(160) = t(404)
                eventStr(161) = t(405)
                eventStr(162) = t(406)
                eventStr(163) = t(407)
                eventStr(164) = t(408)
                eventStr(165) = t(409)
                eventStr(166) = t(410)
                eventStr(167) = t(411)
                eventStr(168) = t(412)
                eventStr(169) = t(413)
                eventStr(170) = t(414)
                eventStr(171) = t(415)
                eventStr(172) = t(416)
                eventStr(173) = t(417)
                eventStr(174) = t(418)
                eventStr(175) = t(419)
                eventStr(176) = t(420)
                eventStr(177) = t(421)
                eventStr(178) = t(422)
                eventStr(179) = t(423)
                eventStr(180) = t(424)
                eventStr(181) = t(425)
                eventStr(182) = t(426)
                eventStr(183) = t(427)
                eventStr(184) = t(428)
                eventStr(185) = t(429)
                eventStr(186) = t(430)
                eventStr(187) = t(431)
                eventStr(188) = t(432)
                eventStr(189) = t(433)
                eventStr(190) = t(434)
                eventStr(191) = t(435)
                eventStr(192) = t(436)
                eventStr(193) = t(437)
                eventStr(194) = t(438)
                eventStr(195) = t(439)
                eventStr(196) = t(440)
                eventStr(197) = t(441)
                eventStr(198) = t(442)
                eventStr(199) = t(443)
                eventStr(200) = t(444)
                eventStr(201) = t(445)
                eventStr(202) = t(446)
                eventStr(203) = t(447)
                eventStr(204) = t(448)
                eventStr(205) = t(449)
                eventStr(206) = t(450)
                eventStr(207) = t(451)
                eventStr(208) = t(452)
                eventStr(209) = t(453)
                eventStr(210) = t(454)
                eventStr(211) = t(455)
                eventStr(212) = t(456)
                eventStr(213) = t(457)
                eventStr(214) = t(458)
                eventStr(215) = t(459)
                eventStr(216) = t(460)
                eventStr(217) = t(461)
                eventStr(218) = t(462)
                eventStr(219) = t(463)
                eventStr(220) = t(464)
                eventStr(221) = t(465)
                eventStr(222) = t(466)
                eventStr(223) = t(467)
                eventStr(224) = t(468)
                eventStr(225) = t(469)
                eventStr(226) = t(470)
                eventStr(227) = t(471)
                eventStr(228) = t(472)
                eventStr(229) = t(473)
                eventStr(230) = t(474)
                eventStr(231) = t(475)
                eventStr(232) = t(476)
                eventStr(233) = t(477)
                eventStr(234) = t(478)
                eventStr(235) = t(479)
                eventStr(236) = t(480)
                eventStr(237) = t(481)
                eventStr(238) = t(482)
                eventStr(239) = t(483)
                eventStr(240) = t(484)
                eventStr(241) = t(485)
                eventStr(242) = t(486)
                eventStr(243) = t(487)
                eventStr(244) = t(488)
                eventStr(245) = t(489)
                eventStr(246) = t(490)
                eventStr(247) = t(491)
                eventStr(248) = t(492)
                eventStr(249) = t(493)
                eventStr(250) = t(494)
                eventStr(251) = t(495)
                eventStr(252) = t(496)
                eventStr(253) = t(497)
                eventStr(254) = t(498)
                eventStr(255) = t(499)

                For c = 0 To 255 'test for presence of all keys...
                    If Trim$(eventStr(c)) = "" Then Err.Raise(5)
                Next c
        End Select

    End Sub


    ''' <summary>
    ''' FileName is cleared before ShowDialog, so cancelling returns an empty string and
    ''' Export_Events stops. OverwritePrompt makes the dialog ask before it replaces an existing
    ''' file.
    ''' </summary>
    Private Function GetFileToSave() As String
        Me.DIA_ExportSave.Title = "Save As"

        Me.DIA_ExportSave.DefaultExt = "csv"
        Me.DIA_ExportSave.InitialDirectory = WorkingDir

        Me.DIA_ExportSave.FileName = ""

        If LG_GR Then
            Me.DIA_ExportSave.Filter = "CSV Dateien (*.csv)|*.csv|Alle Dateien (*.*)|*.*"
        Else
            Me.DIA_ExportSave.Filter = "CSV files (*.csv)|*.csv|All Files (*.*)|*.*"
        End If
        Me.DIA_ExportSave.FilterIndex = 0

        Me.DIA_ExportSave.OverwritePrompt = True


        Me.DIA_ExportSave.ShowDialog()


        GetFileToSave = Me.DIA_ExportSave.FileName
    End Function

    ''' <summary>
    ''' Writes the listed events to a semicolon-separated file: the device name, t(12) with
    ''' lastDeviceKey, a blank line, the quoted column titles, and then one quoted line per row. Any
    ''' exception is reported with the file name and its message.
    ''' </summary>
    Private Sub Export_Events()

        Dim c As Integer
        Dim r As Integer

        Dim txt As String

        Dim ff As Integer
        Dim ColCnt As Integer

        Dim ex As Exception
        Dim x1 As String
        Dim FNAME As String

        FNAME = GetFileToSave()

        If FNAME = "" Then Exit Sub

        MousePointer = 11

        Try

            ff = FreeFile()
            FileOpen(ff, FNAME, OpenMode.Output)

            PrintLine(ff, TXT_DeviceName.Text)
            PrintLine(ff, t(12) & ": " & lastDeviceKey)
            PrintLine(ff, "")

            ColCnt = lvEventList.Columns.Count

            ' c is still 0 here, so this writes the first title; the loop then adds the rest, each
            ' as ;"title".
            txt = """" & Trim$(lvEventList.Columns(c).Text) & """"
            For c = 1 To ColCnt - 1
                txt = txt & ";""" & Trim$(lvEventList.Columns(c).Text) & """"
            Next c

            PrintLine(ff, txt)


            For r = 0 To lvEventList.Items.Count - 1
                txt = """" & Trim$(lvEventList.Items(r).Text) & """"

                For c = 1 To ColCnt - 1
                    ' Column 3 is written with an apostrophe after the opening quote, as ;"'text";
                    ' every other column is plain quoted text.
                    If c <> 3 Then
                        txt = txt & ";""" & Trim$(lvEventList.Items(r).SubItems(c).Text) & """"
                    Else
                        txt = txt & ";""'" & Trim$(lvEventList.Items(r).SubItems(c).Text) & """"
                    End If


                Next c

                PrintLine(ff, txt)
            Next r

            FileClose(ff)

        Catch ex

            x1 = t(516) & vbNewLine & vbNewLine & FNAME & vbNewLine
            x1 = x1 + t(616) & ": " & Err.Number & " - " & ex.Message
            Call MsgBox1(x1, MsgBoxStyle.Critical, "")
            If ff > 0 Then FileClose(ff)

        End Try

        MousePointer = 0

    End Sub


    ''' <summary>
    ''' Runs the action carried in Interval minus 1, once. While decodinginprogress is set, the
    ''' timer stays enabled and the action is tried again on a later tick.
    ''' </summary>
    Private Sub TimerMenuAction_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerMenuAction.Tick

        If decodinginprogress Then Exit Sub
        TimerMenuAction.Enabled = False
        Call DoMenuAction(TimerMenuAction.Interval - 1)

    End Sub

    ''' <summary>
    ''' A click on any node schedules action 1, showing the events, through Interval 2. DoMenuAction
    ''' ignores type nodes, and show_Evts ignores the device that is already listed.
    ''' </summary>
    Private Sub DeviceTree_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvDevices.NodeMouseClick

        TimerMenuAction.Interval = 2
        TimerMenuAction.Enabled = True

    End Sub

    ''' <summary>
    ''' Delete calls action 2 at once, without going through the timer; del_Evts asks before
    ''' deleting the selected device's events.
    ''' </summary>
    Private Sub DeviceTree_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tvDevices.KeyDown
        If e.KeyCode = Keys.Delete Then
            Call DoMenuAction(2)
        End If
    End Sub

    Private Sub DeviceTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvDevices.AfterSelect
    End Sub

End Class
