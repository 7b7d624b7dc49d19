Imports System.IO

Friend Class devicesF
	Inherits System.Windows.Forms.Form
    '
    Private CURRENT_DEVICE_NUMBER As Integer			' current/last device-ID read
    ''' <summary>
    ''' Byte type code of the device last found, compared with the &amp;H values in the Select
    ''' blocks below; GetCurrentDeviceTyp exposes it read-only to code outside the form.
    ''' btnAddDevice47 sets it from the broadcast reply, and the other add paths pass it to
    ''' seek_Device.
    ''' </summary>
    Private CURRENT_DEVICE_TYPE As Byte
    '
    Private Enum ICON_IDX
        ''' <summary>
        ''' Image indexes for the list items, chosen by device type in show_Devices. A type that is
        ''' not listed there gets -1, which leaves the item without an icon.
        ''' </summary>
        ICON_ELSP = 0
        ICON_ACM = 1
        ICON_PRO = 2
        ICON_BAT = 3
        ICON_GUARD = 4
        ICON_PRO_47 = 5
    End Enum
    '
    Public ReadOnly Property GetCurrentDeviceTyp() As Byte
        Get
            GetCurrentDeviceTyp = CURRENT_DEVICE_TYPE
        End Get
    End Property
    '
    '
    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Maps numeric pointer codes to cursors: 0 is the normal cursor, 11 the wait cursor and 13 the
    ''' app-starting cursor. The stored value also tells the rest of the form whether a long action
    ''' is running, because btnBack_Click treats any value other than 0 as busy.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal value As Integer)
            FrmMousePtr = value
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    ' Only 0, 11 and 13 are used by this form. Any other code raises run-time
                    ' error 5 here, before the child controls are updated.
                    Err.Raise(5)
            End Select
            Try
                ' Copies the form cursor to each direct child control, so the wait cursor also
                ' shows over the list and the buttons. An exception from any control is swallowed,
                ' so it does not stop the setter; controls nested inside containers are not
                ' reached by this loop.
                For Each CTL As Windows.Forms.Control In Me.Controls
                    CTL.Cursor = Me.Cursor
                Next
            Catch ex As Exception
            End Try
            Pause(20)
        End Set
    End Property
    '
    Private FormShown As Boolean
    ''' <summary>
    ''' FormLoaded guards the one-time setup in LoadForm and is cleared by the Disposed handler.
    ''' FormShown, just above, is set by the first Shown event and cleared by btnBack_Click.
    ''' </summary>
    Private FormLoaded As Boolean

    ''' <summary>
    ''' Set by btnBack_Click while the form is busy. GO_FOR_ELS_PRO clears it before the transponder
    ''' read and checks it after each block, so a Back click during that read stops it early.
    ''' </summary>
    Private CancelRequest As Boolean

    '
    Private Function lvSelectDevice(ByVal dTypB As Byte, ByVal dSNrI As Integer, Optional ByVal SetFocused As Boolean = True) As Integer
        ' Finds the list item whose Tag equals the device's type and serial, built with the same
        ' hex0 widths that show_Devices uses for Tag. It centres the item with
        ' CenterListItemIndex, passing SetFocused, and returns the item's index. It returns -1
        ' when nothing matches, for example for an empty list or a device not yet in the list. If
        ' two items have the same Tag, the first one wins.
        Dim dID As String
        Dim Idx As Integer
        Dim LCti As ListViewItem
        '
        dID = hex0(dTypB, 2) : dID &= hex0(dSNrI, 8)
        '
        For Idx = 0 To lvDevices.Items.Count - 1
            LCti = lvDevices.Items(Idx)
            If CStr(LCti.Tag) = dID Then
                CenterListItemIndex(lvDevices, Idx, SetFocused)
                lvSelectDevice = Idx
                Exit Function
            End If
        Next Idx
        lvSelectDevice = -1
    End Function
    '
    Private Function Get_DOM_MFProdData(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String) As Boolean
        ' Reads production data from a device of type "47" and shows it in a message box. It sends
        ' U6 for the extended block and then R6 for the short block, decodes each reply from hex
        ' to characters and splits it by fixed columns into DOMProddataSC and DOMProddata. The
        ' result is False only for a type other than "47"; every other path returns True,
        ' including a failed R6, so btnAddDevice47 goes on to the login.
        Dim TagCount As Integer
        Dim CmdStr As String
        Dim CmdStr1 As String
        Dim Resultstr1 As String
        Dim Resultstr2 As String
        Dim Errmsg As String
        Dim ProdNr As String
        Dim rcPair As Boolean
        Dim rcSC As Boolean
        Dim DataStr2, DataStr1 As String
        '
        ProdNr = ""
        Resultstr1 = ""
        Resultstr2 = ""
        ' The starting TagCount of -2 is replaced by -1 for type "47", the only type that reaches
        ' the send calls.
        TagCount = -2
        Select Case DeviceTyp
            Case "47"
                CmdStr1 = "U6"				' extended data
                CmdStr = "R6" : TagCount = -1		' short data (28 bytes)
                ' The EEPROM address is reset to 0 before the reads, in the same way
                ' GO_FOR_ELS_PRO resets it before each of its commands.
                domcom.dalvobex.Set_EpromAddr(0, -1)
            Case Else
                Get_DOM_MFProdData = False
                Exit Function
        End Select
        '
        If CmdStr1 <> "" Then
            ' The U6 result is not checked. A failed or short reply leaves Resultstr1 at a length
            ' other than 68, and the extended block is then skipped below.
            Call Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, CmdStr1, TagCount, Resultstr1)
        End If
        ' When R6 fails, the function returns True at once and shows no message, even if U6
        ' succeeded.
        If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, CmdStr, TagCount, Resultstr2) Then
            Get_DOM_MFProdData = True
            Exit Function
        End If
        '
        Get_DOM_MFProdData = True
        '
        If Resultstr1.Length = 68 Then
            DataStr2 = Hex2AsciiStr(Resultstr1)
            If (InStr(DataStr2, ".", CompareMethod.Binary) = 0) Then
                With DOMProddataSC
                    ._01_HW_M = Mid(DataStr2, 1, 2)
                    ._02_HW_E = Mid(DataStr2, 3, 2)
                    ._03_ProdJahr = Mid(DataStr2, 5, 2)
                    ._04_ProdTag = Mid(DataStr2, 7, 3)
                    ._05_ProdTyp = Mid(DataStr2, 10, 2)
                    ._06_ProdLfdNr = Mid(DataStr2, 12, 4)
                    ._07_ProdVariante = Mid(DataStr2, 16, 3)
                    ._08_ALen = Mid(DataStr2, 19, 3)
                    ._09_ILen = Mid(DataStr2, 22, 3)
                    ._10_KMat = Mid(DataStr2, 25, 8)
                    ._11_Reserve = Mid(DataStr2, 33, 2)
                End With
                rcSC = True
            End If
        End If
        '
        If Resultstr2.Length = 56 Then
            DataStr1 = Hex2AsciiStr(Resultstr2)
            If (InStr(DataStr1, ".", CompareMethod.Binary) = 0) Then
                With DOMProddata
                    ._01_HW_M = Mid(DataStr1, 1, 2)
                    ._02_HW_E = Mid(DataStr1, 3, 2)
                    ._03_ProdJahr = Mid(DataStr1, 5, 2)
                    ._04_ProdTag = Mid(DataStr1, 7, 3)
                    ._05_ProdTyp = Mid(DataStr1, 10, 2)
                    ._06_ProdLfdNr = Mid(DataStr1, 12, 3)
                    ._07_TRS = Mid(DataStr1, 15, 1)
                    ._08_OEM = Mid(DataStr1, 16, 1)
                    ._09_ProdVariante = Mid(DataStr1, 17, 3)
                    ._10_ALen = Mid(DataStr1, 20, 3)
                    ._11_ILen = Mid(DataStr1, 23, 3)
                    ._12_X = Mid(DataStr1, 26, 1)
                    ._13_Reserve = Mid(DataStr1, 27, 2)
                    '
                    If rcSC Then
                        ._10_ALen = DOMProddataSC._08_ALen
                        ._11_ILen = DOMProddataSC._09_ILen
                    Else
                        If (._10_ALen = "FFF") Then ._10_ALen = "000"
                        If (._11_ILen = "FFF") Then ._11_ILen = "000"
                    End If
                    '
                    ProdNr = ._03_ProdJahr & ._04_ProdTag & ._06_ProdLfdNr
                    '
                    ._14_AIK = CStr(valI(._10_ALen)) & ";" & CStr(valI(._11_ILen)) & ";" & ProdNr
                End With ' DOMProddata
                rcPair = True
            End If
        End If
        '
        Errmsg = DeviceDesc & vbCrLf
        ' If both blocks are valid, the title line carries KMat from the extended block and the
        ' lengths come from that block. If only the short block is valid, its own lengths are
        ' shown. If neither is valid, a German or English error is shown, chosen by LG_GR. A valid
        ' extended block without a valid short block is reported as the error.
        If rcSC And rcPair Then
            Errmsg = Format2(DeviceDesc, DOMProddataSC._10_KMat) & vbCrLf
            Errmsg &= Using1S(t(132), ProdNr) & vbCrLf
            Errmsg &= Using1S(t(133), DOMProddataSC._08_ALen) & " / " & Using1S(t(134), DOMProddataSC._09_ILen)
            MsgBox1(Errmsg, MsgBoxStyle.Information, "")
        ElseIf rcPair Then
            Errmsg = DeviceDesc & vbCrLf & Using1S(t(132), ProdNr) & vbCrLf
            Errmsg &= Using1S(t(133), DOMProddata._10_ALen) & " / " & Using1S(t(134), DOMProddata._11_ILen)
            MsgBox1(Errmsg, MsgBoxStyle.Information, "")
        Else
            If LG_GR Then
                Errmsg = Errmsg & "Fehler: Produktionsdaten wurden nicht gefunden.!"
            Else
                Errmsg = Errmsg & "Error: Production data not found.!"
            End If
            MsgBox1(Errmsg, MsgBoxStyle.Exclamation, "")
        End If
        '
    End Function
    '
    Private Sub btnBack_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        ' While a long action runs (MousePointer not 0), Back only asks it to stop through
        ' CancelRequest and leaves the form open. This handler can run during such an action
        ' because GO_FOR_ELS_PRO pumps messages with DoEvents.
        If MousePointer <> 0 Then
            CancelRequest = True
            Exit Sub
        End If
        ' Normal close: clears the list and saves the form settings. It clears FormShown, so the
        ' next Shown rebuilds the list and FormClosing does not call back here. Setting
        ' DialogResult then closes the modal form.
        lvDevices.Items.Clear()
        SaveFormSettings(Me)
        FormShown = False
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    '
    Private Sub btnAddDevice_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnAddDevice.Click
        ' Adds or refreshes a device found over the Actisys port. Demo mode stops before any
        ' communication. After prepare_Communication, seek_Device is given CURRENT_DEVICE_TYPE and
        ' CURRENT_DEVICE_NUMBER, and the dispatch below and the GO_FOR routines read the device
        ' from that pair. Type &H47 is not handled by this button; it has its own, btnAddDevice47.
        Dim ErrCode As Integer
        Dim Errmsg As String
        '
        If DEMO_MODE Then
            ' DEMO_MODE blocks all device communication started from this form's buttons. LG_GR
            ' picks the German or the English text.
            If LG_GR Then
                Errmsg = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
            Else
                Errmsg = "ELSmobile in DEMO-Mode without valid license number.!"
            End If
            MsgBox1(Errmsg, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If
        MousePointer = 11 ' Cursors.WaitCursor
        '
        PDA_log("DEV: user wants to add a device [0035]")
        '
        If Not prepare_Communication(ActisysComPort) Then
            ErrCode = 615 'COMMUNICATION INITIALISATION FOR ACTISYS FAILED
            MsgBox1(t(ErrCode), MsgBoxStyle.Exclamation, "")
            domComDll_closeIr()
        ElseIf Not seek_Device(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True) Then
            ErrCode = 77 ' er konnte kein Gerät erkennen.
            MsgBox1(t(ErrCode), MsgBoxStyle.Exclamation, "")
            domComDll_closeIr()
        Else
            ' Types &H15, &H32, &H34 and &H36 share GO_FOR_ELSP_AND_AM; &H21 and &H22 go to
            ' GO_FOR_GUARDIAN; the &H4x list goes to GO_FOR_PROTECTOR. The Boolean result of
            ' GO_FOR_ELSP_AND_AM is not used.
            Select Case CURRENT_DEVICE_TYPE
                Case &H15
                    GO_FOR_ELSP_AND_AM()
                Case &H21, &H22
                    GO_FOR_GUARDIAN()
                Case &H32, &H34, &H36
                    GO_FOR_ELSP_AND_AM()
                Case &H40, &H41, &H49, &H4B, &H4D, &H4F
                    GO_FOR_PROTECTOR()
                Case Else
                    MsgBox1("<Unknown device type: " & hex0(CURRENT_DEVICE_TYPE, 2) & ">", MsgBoxStyle.Exclamation, "")
            End Select
            cleanup_Communication()
        End If
        ' The cursor is reset here on every path, including when a GO_FOR routine has already
        ' reset it through show_Devices.
        MousePointer = 0
    End Sub
    ''' <summary>
    ''' Adds or refreshes a device of type "47", found by a broadcast rather than by seek_Device. It
    ''' looks for the device in the list, reads and shows production data for an unknown device,
    ''' then logs in. After a successful login it copies the device's identity into
    ''' CURRENT_DEVICE_TYPE and CURRENT_DEVICE_NUMBER and runs GO_FOR_ELS_PRO with LoopActive set
    ''' for the duration.
    ''' </summary>
    Private Sub btnAddDevice47_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnAddDevice47.Click
        Dim Errmsg, dSNr, dTyp, dSid, dDesc As String
        Dim LoginFailed As Boolean
        Dim ListIdx As Integer = -1
        Dim LCti As ListViewItem
        Dim LCIdx As Integer
        Dim my_Devadr As String
        '
        If DEMO_MODE Then
            If LG_GR Then
                Errmsg = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
            Else
                Errmsg = "ELSmobile in DEMO-Mode without valid license number.!"
            End If
            MsgBox1(Errmsg, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If
        MousePointer = 11 ' Cursors.WaitCursor
        '
        PDA_log("DEV: user wants to add a device [0035]")
        '
        dDesc = "ELS Pro" 'default
        dSid = ELS_CONSTS_FCTS.StringS("0", 24)
        ' Broadcast to type "47" with serial "FFFFFFFF". Only when it returns True is
        ' domcom.xBroadcastData read.
        If STKCOM_4.Handle_DeviceBroadcast4("47", "FFFFFFFF", dSid, True) Then
            '
            dTyp = Mid(domcom.xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
            ' _02_DEVICE_TYP_SNR holds the type and then the serial. Its first two characters
            ' become dTyp and the rest dSNr, so dTyp & dSNr has the same form as the list Tags.
            dSNr = Mid(domcom.xBroadcastData._02_DEVICE_TYP_SNR, 3)
            '
            If domcom.xBroadcastData._00_DEST_TYP_SNR <> "01" & "FFFFFFFF" Then
                'check for existing
                For LCIdx = 0 To lvDevices.Items.Count - 1
                    ' The list is searched only when the reply's destination is not "01FFFFFFFF".
                    ' With that destination, ListIdx stays -1 and the device is handled as unknown
                    ' even if it is listed.
                    LCti = lvDevices.Items.Item(LCIdx)
                    If CStr(LCti.Tag) = dTyp & dSNr Then
                        'this one is in the DB
                        ListIdx = LCIdx
                        Exit For
                    End If
                Next LCIdx
            End If
            ' A listed device is only centred and selected. An unknown device first has the source
            ' address adjusted and its production data shown.
            If ListIdx >= 0 Then
                CenterListItemIndex(lvDevices, ListIdx, True)
            Else
                ' The dots are removed from Get_SourceDevice's address so it can be compared with
                ' _00_DEST_TYP_SNR. When the two differ, the source is set with first argument 1
                ' and the value of the destination from character 3 on.
                my_Devadr = Replace(dalvobexe.Get_SourceDevice(), ".", "", 1, -1, CompareMethod.Binary)
                If my_Devadr <> domcom.xBroadcastData._00_DEST_TYP_SNR Then
                    dalvobexe.Set_SourceDevice(1, valHexStrI(Mid(domcom.xBroadcastData._00_DEST_TYP_SNR, 3)))
                End If
                '
                'this G4 device is not known in the DB
                If Not Get_DOM_MFProdData(dTyp, dSNr, dDesc) Then GoTo Do_Exit
            End If
            '
            If Not ELSPro_Login(dTyp, dSNr, dDesc, LoginFailed) Then
                ' When ELSPro_Login fails, the timeout message is shown only if LoginFailed is
                ' set; otherwise the handler ends here without a message.
                If LoginFailed Then TimeoutMessage(dTyp, dSNr, dDesc)
            Else
                ' The hex strings from the broadcast become the numeric fields that GO_FOR_ELS_PRO
                ' uses to find or create the database slot. The string forms are still passed on
                ' to address the commands.
                CURRENT_DEVICE_TYPE = valHexStrB(dTyp)
                CURRENT_DEVICE_NUMBER = valHexStrI(dSNr)
                LoopActive = True
                GO_FOR_ELS_PRO(dTyp, dSNr, dDesc)
                LoopActive = False
            End If
        End If
' Reached when Get_DOM_MFProdData returns False and at the normal end; both ways reset the cursor.
Do_Exit:
        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Opens the RF configuration form for a device found over the Actisys port, but only for types
    ''' &amp;H22, &amp;H4B and &amp;H4F. Any other type that is found gets a message naming its type
    ''' and serial. The link is cleaned up before the sub-form opens and is closed with
    ''' domComDll_closeIr on every other path.
    ''' </summary>
    Private Sub btnRFConfig_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnRFConfig.Click
        Dim subForm As rfioconfigF
        Dim Errmsg As String
        Dim ErrCode As Integer
        '
        If DEMO_MODE Then
            If LG_GR Then
                Errmsg = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
            Else
                Errmsg = "ELSmobile in DEMO-Mode without valid license number.!"
            End If
            MsgBox1(Errmsg, MsgBoxStyle.Exclamation, "")
            Exit Sub
        End If
        MousePointer = 11 ' Cursors.WaitCursor
        '
        If Not prepare_Communication(ActisysComPort) Then
            ErrCode = 615 'COMMUNICATION INITIALISATION FOR ACTISYS FAILED
            MsgBox1(t(ErrCode), MsgBoxStyle.Exclamation, "")
            domComDll_closeIr()
            MousePointer = 0
            Exit Sub
        End If
        '
        If Not seek_Device(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True) Then
            ErrCode = 77 ' er konnte kein Gerät erkennen.
            MsgBox1(t(ErrCode), MsgBoxStyle.Exclamation, "")
            domComDll_closeIr()
            MousePointer = 0
            Exit Sub
        End If
        Select Case CURRENT_DEVICE_TYPE
            Case &H22, &H4B, &H4F
                'call a configuration form
                cleanup_Communication()
                ' The sub-form is shown modally and disposed after a short pause. The wait cursor
                ' stays on until the sub-form closes.
                subForm = New rfioconfigF
                subForm.ShowDialog()
                Pause(100)
                subForm.Dispose() : subForm = Nothing
                MousePointer = 0
                Exit Sub
        End Select
        If LG_GR Then
            Errmsg = using2S("Gerät: #.#", hex0(CURRENT_DEVICE_TYPE, 2), hex0(CURRENT_DEVICE_NUMBER, 8)) & vbCrLf
            Errmsg = Errmsg & "Keine RF-NetManager-Konfiguration mit diesem Gerät möglich.!"
        Else
            Errmsg = using2S("Device: #.#", hex0(CURRENT_DEVICE_TYPE, 2), hex0(CURRENT_DEVICE_NUMBER, 8)) & vbCrLf
            Errmsg = Errmsg & "RF-NetManager-Configuration with this device is not possible.!"
        End If
        MsgBox1(Errmsg, MsgBoxStyle.Exclamation, "")
        domComDll_closeIr()
        MousePointer = 0
        '
    End Sub
    '
    Private Sub btnService_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles btnService.Click
        ' The wait cursor covers only the service form's LoadForm; it is reset before ShowDialog,
        ' so the modal form opens with the normal cursor. After the dialog closes, TopMost is set
        ' on and then off, which brings this form back to the front without leaving it topmost.
        MousePointer = 11 ' Cursors.WaitCursor
        serviceF.LoadForm()
        MousePointer = 0
        serviceF.ShowDialog()
        Pause(50)
        Me.TopMost = True
        Pause(50)
        Me.TopMost = False
    End Sub
    '
    Public Sub InitPopupMenu()
        ' Builds the device context menu. The first two items are disabled headers that
        ' cmsDevices_Opening fills with the selected device's id and description. Each
        ' non-separator item is named "CMSI" plus its running count from str0, so the number after
        ' "CMSI" is the action code that DoMenuAction receives: 3 info, 4 modify, 5 remove, 6
        ' flag, 7 unflag, 8 events.
        Dim pIdx As Integer
        Dim pCnt As Integer
        With Me.cmsDevices
            .Items.Add("--.--------")
            .Items.Add("-----------")
            .Items.Add(New System.Windows.Forms.ToolStripSeparator)
            .Items.Add(t(172))
            .Items.Add(t(173))
            .Items.Add(New System.Windows.Forms.ToolStripSeparator)
            .Items.Add(t(174))
            .Items.Add(New System.Windows.Forms.ToolStripSeparator)
            .Items.Add(t(179))
            .Items.Add(t(180))
            .Items.Add(New System.Windows.Forms.ToolStripSeparator)
            ' This last entry, t(15) at item index 11, is the events entry that cmsDevices_Opening
            ' enables by index. Inserting an item before it shifts both that index and the action
            ' codes of the items that follow.
            .Items.Add(t(15))
            '
            .Items.Item(0).Enabled = False
            .Items.Item(1).Enabled = False
            For pIdx = 0 To .Items.Count - 1
                If TypeOf .Items(pIdx) Is System.Windows.Forms.ToolStripSeparator Then
                Else
                    pCnt = pCnt + 1
                    .Items(pIdx).Name = "CMSI" & str0(pCnt, 2, False)
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Builds the list on the first Shown after each Back. FormShown blocks repeats until
    ''' btnBack_Click clears it.
    ''' </summary>
    Private Sub devicesF_Shown(ByVal Sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If FormShown Then Exit Sub
        FormShown = True
        show_Devices()
    End Sub
    '
    Friend Sub LoadForm()
        ' The form settings are loaded on every call. The texts, the menu, the list column and the
        ' tooltips are set only while FormLoaded is False. The method runs from the Load event and
        ' is Friend, so other code can also call it before ShowDialog; the guard keeps the menu
        ' items and the column from being added twice.
        Dim MnuStr As String
        '
        LoadFormSettings(Me)
        If FormLoaded Then Exit Sub
        FormLoaded = True
        DoEvents()
        '
        Me.Text = Format2(AppTitle, t(11))
        Me.lblTitle.Text = t(11)
        Me.btnBack.Text = t(18)
        InitPopupMenu()
        '
        lvDevices.Columns.Add(t(53), lvDevices.Width - 20)
        lvDevices.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        '
        Me.btnService.Visible = True
        ' RF configuration is offered only when ELS4PDA_RFCONFIG is set. The service button is
        ' always shown; ELS4PDA_SERVICE changes only its tooltip and, when off, its text.
        If ELS4PDA_RFCONFIG Then
            Me.btnRFConfig.Visible = True
        End If
        If ELS4PDA_SERVICE Then
            If LG_GR Then
                MnuStr = " Servicebericht (SB+) "
            Else
                MnuStr = " Service report (SR+) "
            End If
        Else
            MnuStr = " " & t(107) & " "
            Me.btnService.Text = t(106)
        End If
        ToolTip1.SetToolTip(Me.btnService, MnuStr)
        MnuStr = " " & t(108) & "... "
        ToolTip1.SetToolTip(Me.btnAddDevice, MnuStr)
        MnuStr = " " & t(109) & "... "
        ToolTip1.SetToolTip(Me.btnAddDevice47, MnuStr)
    End Sub
    Private Sub devicesF_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub
    ''' <summary>
    ''' Closing by any route while the list is shown runs the Back logic once. Because btnBack_Click
    ''' clears FormShown first, the close it causes through DialogResult does not come back here.
    ''' While the form is busy, the Back logic only sets CancelRequest, and the close is not
    ''' cancelled.
    ''' </summary>
    Private Sub devicesF_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        If FormShown Then Call btnBack_Click(btnBack, New System.EventArgs)
    End Sub
    Private Sub devicesF_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
    '
    Public Sub show_Devices(Optional ByVal currentDevID As Integer = -1)
        ' Rebuilds the list from database slots 0 to 199 and restores a selection. With
        ' currentDevID -1, it reselects the item whose Name matches the one selected before; with
        ' a slot number, it selects that slot's item. If neither is found, it selects the
        ' previously selected index, clamped to the new last item: old index 5 with three items
        ' left selects index 2, and with nothing selected before it selects index 0.
        Dim DeviceID As Integer
        Dim DeviceNumber As Integer
        Dim DeviceTyp As Byte
        Dim IconIdx As Integer
        Dim LCtv As ListViewItem
        Dim DEBUG As Boolean
        Dim trgIdx As Integer = -1
        Dim foundFlag As Boolean
        '
        MousePointer = 11
        '
        Dim currentName As String = ""
        Dim currentSel As Integer = 0
        foundFlag = False
        If lvDevices.SelectedItems.Count > 0 Then
            currentName = lvDevices.SelectedItems.Item(0).Name
            currentSel = lvDevices.SelectedIndices.Item(0)
        End If
        '
        lvDevices.Visible = False
        lvDevices.Items.Clear()
        '
        lvDevices.BeginUpdate()
        DEBUG = False
        Dim srW As StreamWriter = Nothing
        If DEBUG Then
            srW = New StreamWriter(WorkingDir & "ELSmobile_DUMP.CSV")
            srW.WriteLine("Index;Type;ID;Description")
        End If
        For DeviceID = 0 To 199
            ' The database call fills fixed-length buffers of 41 and 21 NUL characters. The
            ' description uses its first 40 characters, with trailing spaces removed.
            Dim txtDeviceDesc As String = New String(dllChr(0), 41)
            Dim idTxt As String = New String(dllChr(0), 21)
            ' A return of 1 means the slot holds a device; any other value skips the slot, so the
            ' slot numbers in item Names can have gaps.
            If ELS_DBgetELSdevice(DeviceID, DeviceTyp, DeviceNumber, txtDeviceDesc, idTxt) = 1 Then
                Select Case DeviceTyp
                    Case &H15
                        IconIdx = ICON_IDX.ICON_ELSP
                    Case &H21, &H22
                        IconIdx = ICON_IDX.ICON_GUARD
                    Case &H32, &H34, &H36
                        IconIdx = ICON_IDX.ICON_ACM
                    Case &H40, &H41, &H49, &H4B, &H4D, &H4F
                        IconIdx = ICON_IDX.ICON_PRO
                    Case &H47
                        IconIdx = ICON_IDX.ICON_PRO_47
                    Case Else
                        IconIdx = -1
                End Select
                '
                Dim Text As String = RTrim(Mid(txtDeviceDesc, 1, 40))
                ' A description whose first character code is 255 is shown as "<0x" plus the
                ' serial in hex instead.
                If dllMID(Text, 1) <> 255 Then
                    LCtv = lvDevices.Items.Add(Text, IconIdx)
                    If DEBUG Then srW.WriteLine("" & CStr(DeviceID) & ";" & hex0(DeviceTyp, 2) & ";" & hex0(DeviceNumber, 8) & ";" & Text)
                Else
                    LCtv = lvDevices.Items.Add("<0x" & hex0(DeviceNumber, 8) & ">", IconIdx)
                    If DEBUG Then srW.WriteLine("" & CStr(DeviceID) & ";" & hex0(DeviceTyp, 2) & ";" & hex0(DeviceNumber, 8) & ";n/a")
                End If
                '
                LCtv.Name = "DBID" & str0(DeviceID, 3, False)
                ' Name carries the database slot, read back with Mid(Name, 5) by the menu code.
                ' Tag carries type and serial in hex, matched by lvSelectDevice and
                ' btnAddDevice47. Both formats must stay as they are.
                LCtv.Tag = hex0(DeviceTyp, 2) & hex0(DeviceNumber, 8)
                ' The first test applies only when no slot was requested. DeviceID is never -1, so
                ' with -1 only the Name match can select; with a slot number, only the slot match
                ' can.
                If currentDevID = -1 AndAlso foundFlag = False AndAlso LCtv.Name = currentName Then
                    trgIdx = LCtv.Index
                    foundFlag = True
                End If
                If foundFlag = False AndAlso DeviceID = currentDevID Then
                    trgIdx = LCtv.Index
                    foundFlag = True
                End If
            End If
        Next DeviceID
        '
        If foundFlag = False Then
            ' Fallback when no item matched. A list that is now empty is left without a selection.
            If (lvDevices.Items.Count > 0) Then
                currentSel = Math.Min(lvDevices.Items.Count - 1, currentSel)
                lvDevices.Items(currentSel).Selected = True
                lvDevices.Items(currentSel).EnsureVisible()
            End If
        End If
        '
        If DEBUG Then srW.Close()
        ' The count label shows the number of listed devices in parentheses, for example "(12)".
        txtDevCnt.Text = "(" & CStr(Me.lvDevices.Items.Count) & ")"
        ' Only a matched item is centred; the fallback selection uses EnsureVisible instead.
        If trgIdx >= 0 Then CenterListItemIndex(lvDevices, trgIdx, True)
        lvDevices.EndUpdate()
        lvDevices.Visible = True
        '
        MousePointer = 0
    End Sub
    '
    Private Sub cmsDevices_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsDevices.Opening
        ' The menu opens only when an item is selected and its slot still holds a device;
        ' otherwise opening is cancelled. The two disabled headers get type.serial and the
        ' description; a description longer than 30 characters is cut to 27 plus "...".
        If lvDevices.SelectedItems.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        ' The slot number is read from character 5 of the item's Name, after the "DBID" prefix
        ' written by show_Devices.
        Dim deviceDBIdx As Integer = valI(Mid(lvDevices.SelectedItems(0).Name, 5))
        Dim DeviceTyp As Byte
        Dim sDevDesc As String = New String(dllChr(0), 41)
        Dim idTxt As String = New String(dllChr(0), 21)

        Dim DeviceNumber As Integer
        Dim txtDeviceDesc As String
        'Scanevents
        Dim evtDevNr As Integer
        Dim Anz As Integer
        Dim sSet As String
        Dim iIdx1, iIdx2 As Integer
        Dim evtDevTyp As Byte
        Dim anyFound As Boolean
        'read Device
        If ELS_DBgetELSdevice(deviceDBIdx, DeviceTyp, DeviceNumber, sDevDesc, idTxt) <> 1 Then
            e.Cancel = True
            Exit Sub
        End If
        '
        cmsDevices.Items(0).Text = hex0(DeviceTyp, 2) & "." & hex0(DeviceNumber, 8)
        txtDeviceDesc = RTrim(sDevDesc)
        If Len(txtDeviceDesc) > 30 Then
            cmsDevices.Items(1).Text = Mid(txtDeviceDesc, 1, 27) & "..."
        Else
            cmsDevices.Items(1).Text = txtDeviceDesc
        End If
        '
        'find any associated Deviceevents (evts)
        '
        Dim bufStr As String
        ' Scans up to 20 event device lists of 5-character entries: character 1 is the device type
        ' and characters 2 to 5 are the device number read by Wchars2integer. Entry n, counted
        ' from 0, starts at character 5n+1, so the third entry has its type at 11 and its number
        ' at 12 to 15. A list with count 0 ends the scan.
        For iIdx0 As Byte = 0 To 19
            bufStr = New String(dllChr(0), 51)
            Anz = ELS_getEventsDeviceList(iIdx0, bufStr)
            If Anz = 0 Then
                Exit For
            End If
            '      for each evt on the list with type=DeviceTyp
            For iIdx1 = 0 To Anz - 1
                'check for device type
                iIdx2 = 5 * iIdx1 + 1
                evtDevTyp = dllMID(bufStr, iIdx2)
                If evtDevTyp <> DeviceTyp Then
                Else
                    'check for matching id
                    sSet = Mid(bufStr, iIdx2 + 1, 4)
                    evtDevNr = Wchars2integer(sSet, 4)
                    ' DeviceNumber here holds the device number read from the DB, not the DB index.
                    ' The inner Exit For, and the check after the loop, stop both loops at the
                    ' first match.
                    If evtDevNr = DeviceNumber Then
                        'an event exists for this device
                        anyFound = True
                        Exit For
                    End If
                End If
            Next iIdx1
            '      next event
            If anyFound Then Exit For
        Next iIdx0
        ' Items(11) is the events entry (action code 8). It is enabled only when an event entry
        ' with this device's type and number was found.
        cmsDevices.Items(11).Enabled = anyFound
        '
    End Sub
    Private Sub cmsDevices_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmsDevices.ItemClicked
        '
        TimerMenuAction.Interval = valI(Mid(e.ClickedItem.Name, 5)) + 1
        TimerMenuAction.Enabled = True
    End Sub

    '
    Private Sub DoMenuAction(ByVal intMenuResult As Integer)
        ' Runs the menu action for the selected item's database slot: 3 shows details, 4 opens the
        ' edit form, 5 deletes after a Yes/No prompt, 6 and 7 set or clear flag 1, and 8 opens the
        ' events form for the device. A code with no case does nothing. Delete and the flag
        ' changes also set ReloadToDoList.
        If lvDevices.SelectedItems.Count = 0 Then Exit Sub
        Dim txtDeviceDesc As String
        Dim devID As Integer
        Dim devTyp As Byte
        Dim idTxt As String
        Dim Errmsg As String
        '
        Dim deviceDBIdx As Integer = valI(Mid(Me.lvDevices.SelectedItems(0).Name, 5))
        txtDeviceDesc = New String(dllChr(0), 41)
        idTxt = New String(dllChr(0), 21)
        '
        Select Case intMenuResult
            Case 3
                'info
                If ELS_DBgetELSdevice(deviceDBIdx, devTyp, devID, txtDeviceDesc, idTxt) = 1 Then
                    Dim outstr As String
                    Dim iiB As Byte
                    Dim iy As Byte
                    ' The info text starts with type.serial and the state of flag 1 (t(190) when
                    ' set, t(191) when not), followed by lines for the type. The case values below
                    ' are decimal: 21 is &H15, 33 and 34 are &H21 and &H22, 50, 52 and 54 are
                    ' &H32, &H34 and &H36, and 64 to 79 are &H40, &H41, &H47, &H49, &H4B, &H4D and
                    ' &H4F.
                    outstr = t(12) & ": " & hex0(devTyp, 2) & "." & hex0(devID, 8) & vbCrLf & t(189) & " "
                    If ELS_DBreadFlag(deviceDBIdx, 1) Then outstr = outstr & t(190) Else outstr = outstr & t(191)
                    outstr = outstr & vbCrLf & t(33) & ": "
                    Select Case devTyp
                        Case 21
                            ' For &H15, byte 1 of the record is the reader type that
                            ' GO_FOR_ELSP_AND_AM stored. 63 shows t(193); every other value, 3
                            ' included, shows t(192).
                            Select Case dllMID(idTxt, 1)
                                Case 3
                                    outstr = outstr & t(192)
                                Case 63
                                    outstr = outstr & t(193)
                                Case Else
                                    outstr = outstr & t(192)
                            End Select
                            If devTyp = 21 Then
                                ' Bytes 3 and 4 each hold two 4-bit values, written by
                                ' GO_FOR_ELSP_AND_AM as a0V*16+o0V and inV*16+oeV. iy 2 takes the
                                ' high half of byte 3 and iy 3 its low half; iy 4 and 5 take the
                                ' halves of byte 4. They are listed as [1] to [4], so byte 3 =
                                ' &H31 shows t(197) for [1] and t(196) for [2].
                                For iy = 2 To 5
                                    If iy Mod 2 = 0 Then
                                        iiB = (AscW(Mid(idTxt, iy \ 2 + 2, 1)) And 240) \ 16
                                    Else
                                        iiB = AscW(Mid(idTxt, iy \ 2 + 2, 1)) And 15
                                    End If
                                    outstr = outstr & vbCrLf & t(195) & " [" & CStr(iy - 1) & "]: "
                                    Select Case iiB
                                        Case 0
                                            outstr = outstr & t(198) 'deaktiviert
                                        Case 1
                                            outstr = outstr & t(196) 'aktiv Typ 1
                                        Case 3
                                            outstr = outstr & t(197) 'aktiv Typ 2
                                        Case Else
                                            outstr = outstr & hex0(iiB, 2)
                                    End Select
                                Next iy
                            End If
                        Case 33, 34
                            Select Case devTyp
                                Case 33
                                    outstr = outstr & t(611) & " - " & t(194)
                                Case 34
                                    outstr = outstr & t(612) & " - " & t(521)
                            End Select
                        Case 50
                            outstr = outstr & "DOM AccessManager V1"
                        Case 52
                            outstr = outstr & "DOM AccessManager V2"
                        Case 54
                            outstr = outstr & "DOM AccessManager V3"
                            If ELS4PDA_DEBUG Then
                                Dim cc As Integer
                                Dim ac As Integer
                                ' For &H36, bytes 1 to 15 hold reader data, bytes 16 to 18 the
                                ' 3-byte value from AM3_getIDs and bytes 19 and 20 its 2-byte
                                ' value, high byte first. All-255 bytes, as written for a new
                                ' record, give 16777215 or 65535 and are shown as "-".
                                cc = dllMID(idTxt, 16) * 65536 + dllMID(idTxt, 17) * 256 + dllMID(idTxt, 18)
                                ac = dllMID(idTxt, 19) * 256 + dllMID(idTxt, 20)
                                If LG_GR Then
                                    Errmsg = "Geräte-ID: "
                                Else
                                    Errmsg = "DEVICE-ID: "
                                End If
                                If cc < 16777215 Then
                                    outstr = outstr & vbCrLf & Errmsg & Hex(cc) & vbCrLf
                                Else
                                    outstr = outstr & vbCrLf & Errmsg & "-" & vbCrLf
                                End If
                                If LG_GR Then
                                    Errmsg = "Bereich-ID: "
                                Else
                                    Errmsg = "AREA-ID: "
                                End If
                                If ac < 65535 Then
                                    outstr = outstr & Errmsg & Hex(ac) & vbCrLf
                                Else
                                    outstr = outstr & Errmsg & "-" & vbCrLf
                                End If
                            End If
                        Case 64, 65, 71, 73, 75, 77, 79
                            Select Case devTyp
                                Case 64
                                    outstr = outstr & t(523)
                                Case 65
                                    outstr = outstr & t(524)
                                Case 71
                                    outstr = outstr & "ELS Pro"
                                Case 73
                                    outstr = outstr & t(539) & " - " & t(194)
                                Case 75
                                    outstr = outstr & t(540) & " - " & t(521)
                                Case 77
                                    outstr = outstr & t(541) & " - " & t(520)
                                Case 79
                                    outstr = outstr & t(542) & " - " & t(522)
                            End Select
                            outstr = outstr & vbCrLf
                            ' Byte 1 holds whatever the add routine stored there: dbMode
                            ' for the Protector types and trspMode for &H47.
                            Select Case dllMID(idTxt, 1)
                                Case 0
                                    outstr = outstr & t(525) & ": " & t(526) & vbCrLf
                                Case 1
                                    outstr = outstr & t(525) & ": " & t(527) & vbCrLf
                                Case 2
                                    outstr = outstr & t(525) & ": " & t(528) & vbCrLf
                                Case Else
                                    outstr = outstr & t(525) & ": " & "-" & vbCrLf
                            End Select
                            '
                            Select Case dllMID(idTxt, 20)
                                ' Byte 20 is the battery status code set by Protector_GetBattLevel
                                ' or GO_FOR_ELS_PRO. Codes 1 to 4 are level bands, and 5 to 7 are
                                ' battery warning levels 1 to 3.
                                Case 1
                                    outstr = outstr & t(537) & ": > 75%" & vbCrLf
                                Case 2
                                    outstr = outstr & t(537) & ": > 50%" & vbCrLf
                                Case 3
                                    outstr = outstr & t(537) & ": > 25%" & vbCrLf
                                Case 4
                                    outstr = outstr & t(537) & ": < 25%" & vbCrLf
                                Case 5
                                    outstr = outstr & t(538) & " 1!" & vbCrLf
                                Case 6
                                    outstr = outstr & t(538) & " 2!" & vbCrLf
                                Case 7
                                    outstr = outstr & t(538) & " 3!" & vbCrLf
                                Case Else
                                    outstr = outstr & t(537) & ": " & "-" & vbCrLf
                            End Select
                            If ELS4PDA_DEBUG Then
                                Dim tOID As Integer
                                Dim cc, p0 As Integer
                                Dim val1 As Integer
                                ' For these types, bytes 2 to 4, 5 to 7 and 8 to 9 are read as
                                ' high-byte-first values, and bytes 13 to 16 as one 8-digit hex
                                ' value. The 255 fill of a record created by GO_FOR_GUARDIAN or
                                ' GO_FOR_PROTECTOR gives 16777215 and 65535, shown as "-". For
                                ' &H47, bytes 2 to 9 are the first eight bytes of the V8 reply
                                ' that GO_FOR_ELS_PRO stored.
                                tOID = dllMID(idTxt, 2) * 65536 + dllMID(idTxt, 3) * 256 + dllMID(idTxt, 4)
                                If LG_GR Then
                                    Errmsg = "Objekt-ID: "
                                Else
                                    Errmsg = "OBJECT-ID: "
                                End If
                                If tOID < 16777215 Then
                                    outstr = outstr & Errmsg & Hex(tOID) & vbCrLf
                                Else
                                    outstr = outstr & Errmsg & "-" & vbCrLf
                                End If
                                '
                                cc = dllMID(idTxt, 5) * 65536 + dllMID(idTxt, 6) * 256 + dllMID(idTxt, 7)
                                p0 = dllMID(idTxt, 8) * 256 + dllMID(idTxt, 9)
                                val1 = valHexStrI(hex0(dllMID(idTxt, 13), 2) & hex0(dllMID(idTxt, 14), 2) & hex0(dllMID(idTxt, 15), 2) & hex0(dllMID(idTxt, 16), 2))
                                '
                                If LG_GR Then
                                    Errmsg = "Geräte-ID: "
                                Else
                                    Errmsg = "DEVICE-ID: "
                                End If
                                If cc < 16777215 Then
                                    outstr = outstr & Errmsg & Hex(cc) & vbCrLf
                                Else
                                    outstr = outstr & Errmsg & "-" & vbCrLf
                                End If
                                If LG_GR Then
                                    Errmsg = "Bereich-ID: "
                                Else
                                    Errmsg = "AREA-ID: "
                                End If
                                If p0 < 65535 Then
                                    outstr = outstr & Errmsg & Hex(p0) & vbCrLf
                                Else
                                    outstr = outstr & Errmsg & "-" & vbCrLf
                                End If
                                If LG_GR Then
                                    Errmsg = "Objekt-PWD: "
                                Else
                                    Errmsg = "Object-PWD: "
                                End If
                                If val1 <> -1 Then
                                    outstr = outstr & Errmsg & Hex(val1) & vbCrLf
                                Else
                                    outstr = outstr & Errmsg & "-" & vbCrLf
                                End If
                            End If
                    End Select
                    '
                    MsgBox1(outstr, MsgBoxStyle.Information, "")
                End If
            Case 4
                'modify
                MousePointer = 11
                ' set_devID2edit tells the edit form which slot to edit; CInt2Byte narrows the
                ' slot number (0 to 199) to a byte. The list is rebuilt only when the form returns
                ' OK.
                editDevicesF.LoadForm()
                editDevicesF.set_devID2edit(CInt2Byte(deviceDBIdx))
                MousePointer = 0
                Dim DlgResult As System.Windows.Forms.DialogResult = editDevicesF.ShowDialog()
                Pause(50)
                If DlgResult = Windows.Forms.DialogResult.OK Then show_Devices()
            Case 5
                'remove
                If ELS_DBgetELSdevice(deviceDBIdx, devTyp, devID, txtDeviceDesc, idTxt) = 1 Then
                    Dim Msgtext As String = hex0(devTyp, 2) & "." & hex0(devID, 8) & vbCrLf & vbCrLf & t(182)
                    If MsgBox1(Msgtext, MsgBoxStyle.YesNo, t(174)) = MsgBoxResult.Yes Then
                        ELS_DBdeleteELSdeviceID(deviceDBIdx)
                        show_Devices()
                        ReloadToDoList = True
                    End If
                End If
            Case 6
                'Flag
                ELS_DBsetFlag(deviceDBIdx, 1)
                ReloadToDoList = True
            Case 7
                'unFlag
                ELS_DBremoveFlag(deviceDBIdx, 1)
                ReloadToDoList = True
            Case 8
                'todo events for this Device
                If ELS_DBgetELSdevice(deviceDBIdx, devTyp, devID, txtDeviceDesc, idTxt) = 1 Then
                    ' The events form is loaded, tagged "evt", marked as needing an update, has
                    ' its event files loaded and gets this device's type, number and description
                    ' before it opens modally.
                    MousePointer = 11
                    events1F.LoadForm()
                    events1F.Tag = "evt"
                    events1F.SET_EVT_NeedsUpdate(True)
                    events1F.LoadEventFiles()
                    events1F.show_Evt(devTyp, devID, txtDeviceDesc)
                    MousePointer = 0
                    events1F.ShowDialog()
                End If

        End Select


    End Sub 'SUB DoMenuAction()

    ''' <summary>
    ''' Creates or refreshes the database record of an &amp;H15, &amp;H32, &amp;H34 or &amp;H36
    ''' device that seek_Device has just found, then can copy its authorisations into transponder
    ''' and relation records. 200 from ELS_DBfindELSdeviceID means the device is not stored; 200
    ''' from ELS_DBnewDevice means no slot could be made. Each exit calls show_Devices, which also
    ''' resets the wait cursor.
    ''' </summary>
    Private Function GO_FOR_ELSP_AND_AM() As Boolean
        Dim txtDeviceDesc As String
        Dim sDevID As String
        Dim devIdx As Integer
        Dim dummy_k As Byte
        'Transponder
        Dim trpIdx As Integer
        Dim ReaderType As Byte
        Dim ReaderStr As String
        Dim ReaderCnt As Byte
        'Reader configuration
        Dim a0V, o0V, inV, oeV As Byte
        Dim anzReaderV As Byte
        Dim oid, ai As Integer
        'Authorisations
        Dim addAuth As Short
        Dim addCnt As Integer
        Dim auth_rc As Byte
        Dim pop_rc As Byte
        Dim auth_user As Integer
        Dim auth_type As Byte
        Dim auth_flx, auth_a0, auth_e0, auth_in0, auth_o0, auth_ini0 As Byte
        Dim auth_a1, auth_e1, auth_flg1, auth_h1, auth_m1 As Byte
        Dim auth_loc, auth_pnr, auth_p, auth_p0, auth_bit As Byte
        Dim iZk As Integer
        Dim iReply As Integer
        Dim s1 As String
        Dim iCnt As Byte
        '
        txtDeviceDesc = New String(dllChr(0), 41)
        sDevID = New String(dllChr(0), 21)
        ReaderStr = New String(dllChr(0), 6)
        '
        s1 = ""
        GO_FOR_ELSP_AND_AM = False

        MousePointer = 11 ' Cursors.WaitCursor
        Dim userDefined As Boolean = False
        '
        devIdx = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
        If devIdx = 200 Then 'new device
            devIdx = ELS_DBnewDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
            '
            If devIdx = 200 Then
                ' error occured (should not happen!)
                MousePointer = 0
                MsgBox1(t(144), MsgBoxStyle.Critical, "")
                show_Devices() 'refresh device-screen
                Exit Function
            End If
            ' For &H36 no EEPROM type is read, so ReaderType stays 0 and the zero check, which
            ' aborts for the other types, is skipped.
            If CURRENT_DEVICE_TYPE <> &H36 Then 'AM V3
                ReaderType = ELS_P_PDAgetEEPROMtype()
                If ReaderType = 0 Then 'illegal reader-type
                    MsgBox1(t(145), MsgBoxStyle.Critical, "")
                    show_Devices() 'refresh device-screen
                    Exit Function
                End If
            End If
            ' If the IO configuration cannot be read, one reader and all-zero settings are
            ' assumed, and the add goes on with only a log entry.
            If (ELS_P_PDAgetConfiguration(ReaderType, anzReaderV, a0V, o0V, inV, oeV) <> 1) Then
                PDA_log("REA: could not read IO configuration (firmware conflict?)")
                anzReaderV = 1 : a0V = 0 : o0V = 0 : inV = 0 : oeV = 0
            End If
            'READER
            If CURRENT_DEVICE_TYPE <> &H15 Then
                For iCnt = 1 To 3
                    Select Case AM_getReader(iCnt, ReaderStr)
                        Case 1
                            s1 = s1 & Mid(ReaderStr, 1, 5)
                            ReaderCnt = ReaderCnt + 1
                        Case 2
                            Exit For
                        Case Else
                            MsgBox1(t(45), MsgBoxStyle.Exclamation, "")
                            show_Devices()
                            Exit Function
                    End Select
                Next iCnt
                If CURRENT_DEVICE_TYPE = &H36 Then 'AM V3
                    ' A new &H36 record gets 255 in bytes 16 to 20, in place of the AM3_getIDs
                    ' values that a refresh writes; the info view shows these bytes as "-".
                    sDevID = Mid(s1 & (New String(dllChr(255), 15)), 1, 15) & (New String(dllChr(255), 5))
                Else
                    sDevID = dllChr(ReaderType) & dllChr(ReaderCnt) & s1
                End If
                '
            Else
                sDevID = dllChr(ReaderType) & dllChr(anzReaderV) & dllChr(a0V * 16 + o0V) & dllChr(inV * 16 + oeV)
            End If
            '           create & store new Device
            txtDeviceDesc = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & t(52) & (New String(dllChr(0), 40))
            ' The default description is type.serial plus t(52). The identification block is
            ' followed by 20 NUL characters, so even the 4-byte &H15 form is longer than 20
            ' characters.
            Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID & New String(dllChr(0), 20))
            userDefined = True
            PlaySoundFile(WorkingDir & "notify.wav", False, True)
            ' A new device is asked with t(211) and a known one with t(212); Yes to either starts
            ' the authorisation read. userDefined marks a record created in this call.
            iReply = MsgBox1(t(211), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "")
        Else
            'otherwise show Info on existing Device
            If ELS_DBgetELSdevice(devIdx, dummy_k, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID) = 1 Then
                If CURRENT_DEVICE_TYPE <> &H36 Then 'AM V3
                    ReaderType = ELS_P_PDAgetEEPROMtype()
                    If ReaderType = 0 Then 'illegal reader-type
                        MsgBox1(t(145), MsgBoxStyle.Critical, "")
                        show_Devices() 'refresh device-screen
                        Exit Function
                    End If
                End If
                'device found in the DB
                If ELS_P_PDAgetConfiguration(ReaderType, anzReaderV, a0V, o0V, inV, oeV) <> 1 Then
                    PDA_log("REA: could not read IO configuration (firmware conflict?)")
                    anzReaderV = 1 : a0V = 0 : o0V = 0 : inV = 0 : oeV = 0
                End If
                'READER
                If CURRENT_DEVICE_TYPE <> &H15 Then
                    For iCnt = 1 To 3
                        Select Case AM_getReader(iCnt, ReaderStr)
                            Case 1
                                s1 = s1 & Mid(ReaderStr, 1, 5)
                                ReaderCnt = ReaderCnt + 1
                            Case 2
                                Exit For
                            Case Else
                                MsgBox1(t(45), MsgBoxStyle.Exclamation, "")
                                show_Devices() 'refresh device-screen
                                Exit Function
                        End Select
                    Next iCnt
                    If CURRENT_DEVICE_TYPE = &H36 Then 'AM V3
                        If AM3_getIDs(oid, ai) = 0 Then
                            MsgBox1(t(45), MsgBoxStyle.Exclamation, "")
                            show_Devices() 'refresh device-screen
                            Exit Function
                        End If
                        ' The 3-byte and 2-byte values from AM3_getIDs follow the 15 reader
                        ' characters, high byte first: oid &H123456 gives bytes &H12, &H34, &H56,
                        ' and ai &H0789 gives &H07, &H89.
                        sDevID = Mid(s1 & (New String(dllChr(255), 15)), 1, 15) & dllChr(oid \ 65536 And &HFF) & dllChr(oid \ 256 And &HFF) & dllChr(oid And &HFF) & dllChr(ai \ 256 And &HFF) & dllChr(ai And &HFF)
                    Else
                        sDevID = dllChr(ReaderType) & dllChr(ReaderCnt) & s1
                    End If
                Else
                    sDevID = dllChr(ReaderType) & dllChr(anzReaderV) & dllChr(a0V * 16 + o0V) & dllChr(inV * 16 + oeV)
                End If
                Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID & New String(dllChr(0), 20))
            End If
            ' A known device is selected in the current list before the question, so the user sees
            ' which entry will be updated.
            lvSelectDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True)
            iReply = MsgBox1(t(212), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "")
        End If
        'tranponders
        If iReply = MsgBoxResult.Yes Then
            ' A known device's old relations are deleted first, so the read replaces them instead
            ' of adding to them; a device created in this call has none.
            If Not userDefined Then ELS_DBdelLocDev(devIdx)
            addAuth = 0
            auth_rc = 1
            trpIdx = 0
            ' Reads authorisations in numbered blocks. ELS_P_PDAgetAuthorisations(block) returns
            ' how many are waiting: 0 ends the loop and a value above 5 aborts. Each one is then
            ' fetched with ELS_P_PDApopAuthorisation. The error shows addAuth after its increment,
            ' so a bad block 2 is reported as 3.
            While auth_rc <> 0
                auth_rc = ELS_P_PDAgetAuthorisations(addAuth)
                addAuth = addAuth + 1
                '
                If auth_rc > 5 Then 'illegaler Wert
                    MsgBox1(t(146) & " " & CStr(addAuth) & "!", MsgBoxStyle.Critical, "")
                    show_Devices() 'refresh device-screen
                    Exit Function
                End If
                '
                For iZk = 1 To auth_rc
                    '
                    'get Transponder-Data from device
                    '
                    pop_rc = ELS_P_PDApopAuthorisation(auth_type, auth_user, auth_flx, auth_a0, auth_e0, auth_in0, auth_o0, auth_ini0, _
                        auth_a1, auth_e1, auth_flg1, auth_h1, auth_m1, auth_loc, auth_pnr, auth_p, auth_p0, auth_bit)
                    '
                    'check for an existing transponder...
                    trpIdx = ELS_DBfindTransponderID(auth_type, auth_user)
                    ' 3000 from the transponder lookup means the transponder is not stored; 3000
                    ' from ELS_DBnewTransponder means none could be made. A new transponder gets
                    ' type.user as its text, 20 spaces as its second text, and a 20-byte data
                    ' block of the 12 fetched settings followed by 8 zero bytes. An existing
                    ' transponder is left unchanged.
                    If trpIdx = 3000 Then 'create & store new Transponder
                        trpIdx = ELS_DBnewTransponder(auth_type, auth_user)
                        If trpIdx = 3000 Then
                            ' error occured (should not happen!)
                            MsgBox1(t(144), MsgBoxStyle.Critical, "")
                            show_Devices() 'refresh device-screen
                            Exit Function
                        End If
                        Call ELS_DBsetTransponder(trpIdx, auth_type, auth_user, _
                            hex0(auth_type, 2) & "." & hex0(auth_user, 8) & Space(20), _
                            Space(20), _
                            dllChr(auth_a0) & dllChr(auth_e0) & dllChr(auth_in0) & dllChr(auth_o0) & dllChr(auth_ini0) & _
                            dllChr(auth_a1) & dllChr(auth_e1) & dllChr(auth_flg1) & dllChr(auth_h1) & dllChr(auth_m1) & _
                            dllChr(auth_pnr) & dllChr(auth_flx) & (New String(dllChr(0), 8)))
                    End If
                    'write Device-Transponder Relation
                    Call ELS_DBwriteLOC(devIdx, trpIdx, auth_loc, auth_p, auth_p0, auth_bit)
                    ' Each fetched authorisation writes one relation, whether its transponder is
                    ' new or not, and counts toward the total in the t(88) message.
                    addCnt = addCnt + 1
                Next iZk
            End While
            MsgBox1(t(88) & vbCrLf & t(12) & ": " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & vbCrLf & CStr(addCnt) & " " & t(13), MsgBoxStyle.Information, "")
        End If
        ' Both answers rebuild the list with this slot selected; Yes first opens the edit form on
        ' it.
        If MsgBox1(t(188), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes Then
            'edit
            MousePointer = 11
            editDevicesF.LoadForm()
            editDevicesF.set_devID2edit(CInt2Byte(devIdx))
            MousePointer = 0
            editDevicesF.ShowDialog()
            Pause(50)
            show_Devices(devIdx)
        Else
            show_Devices(devIdx)
        End If
        '
    End Function 'GO_FOR_ELSP_AND_AM
    '
    Private Sub GO_FOR_GUARDIAN()
        ' Creates or refreshes the record of an &H21 or &H22 device found by seek_Device, using
        ' its parameters, database mode, hardware version and battery level, then can copy its
        ' authorisations. Apart from the officeTZ handling for new records, it runs the same steps
        ' as GO_FOR_PROTECTOR.
        Dim txtDeviceDesc As String
        Dim dummy_k As Byte
        Dim sDevID As String
        Dim specialFunc, overrideTZ1, overrideTZ2 As Byte
        Dim battSaveMode, officeTZ As Byte
        Dim dbMode As Byte
        Dim ctrl_Type As Byte
        Dim ctrl_Number As Integer
        Dim devIdx As Integer
        Dim trpIdx As Integer
        Dim freeOpenTZ As Byte
        Dim couplingTime As Byte
        'Authorisations
        Dim auth_rc As Byte
        Dim pop_rc As Byte
        Dim auth_user As Integer
        Dim auth_type As Byte
        Dim auth_flx, auth_a0, auth_e0, auth_in0, auth_o0, auth_ini0 As Byte
        Dim auth_a1, auth_e1, auth_flg1, auth_h1, auth_m1 As Byte
        Dim auth_loc, auth_pnr, auth_p, auth_p0, auth_bit As Byte
        Dim addAuth As Short
        Dim addCnt As Integer
        Dim iZk As Integer
        Dim doRead As Boolean
        '
        txtDeviceDesc = New String(dllChr(0), 41)
        ' The identification block starts as 21 bytes of 255, so the bytes this routine does not
        ' set keep 255 in a new record.
        sDevID = New String(dllChr(255), 21)
        MousePointer = 11
        Dim userDefined As Boolean = False
        '
        If PROTECTOR_getParameters(couplingTime, freeOpenTZ, specialFunc, overrideTZ1, overrideTZ2, battSaveMode, officeTZ) = 0 Then
            MousePointer = 0
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
            show_Devices() 'refresh device-screen
            Exit Sub
        End If
        '
        If PROTECTOR_getDBMode(dbMode) = 0 Then
            MousePointer = 0
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
            show_Devices() 'refresh device-screen
            Exit Sub
        End If
        '
        Dim fwDay As Byte
        Dim fwMonth As Byte
        Dim HW_Version As Byte
        Dim fwYear As Byte
        '
        If PROTECTOR_getDeviceFirmware(fwDay, fwMonth, fwYear, HW_Version) = 0 Then
            MousePointer = 0
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
            show_Devices() 'refresh device-screen
            Exit Sub
        End If
        '
        devIdx = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
        If devIdx = 200 Then
            devIdx = ELS_DBnewDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
            If devIdx = 200 Then
                ' error occured (should not happen!)
                MousePointer = 0
                MsgBox1(t(144), MsgBoxStyle.Critical, "")
                show_Devices() 'refresh device-screen
                Exit Sub
            End If
            txtDeviceDesc = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & t(52) & (New String(dllChr(0), 40))
            ' Device record layout: 1 dbMode, 10 couplingTime, 11 freeOpenTZ, 12 specialFunc, 17
            ' overrideTZ1, 18 overrideTZ2, 19 battSaveMode, 20 battery status.
            dllSetMID(sDevID, 1, dbMode)
            dllSetMID(sDevID, 10, couplingTime)
            dllSetMID(sDevID, 11, freeOpenTZ)
            dllSetMID(sDevID, 12, specialFunc)
            dllSetMID(sDevID, 17, overrideTZ1)
            dllSetMID(sDevID, 18, overrideTZ2)
            dllSetMID(sDevID, 19, battSaveMode)
            ' If the battery read fails, Protector_GetBattLevel returns 0, and that 0 is stored;
            ' the info view shows it as "-".
            dllSetMID(sDevID, 20, Protector_GetBattLevel())
            Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID)
            Dim pData(9) As Byte
            ' The 10-byte second record is read first and written back, so only byte 0
            ' (HW_Version) and byte 2 change; the other bytes keep the values just read.
            Call ELS_DBgetELSdevice2(devIdx, pData(0))
            pData(0) = HW_Version
            ' Only a new device with specialFunc 3 or 4 gets officeTZ in byte 2. Other values get
            ' 0, and existing records keep theirs.
            Select Case specialFunc
                Case 3, 4
                    pData(2) = officeTZ
                Case Else
                    pData(2) = 0
            End Select
            Call ELS_DBsetELSdevice2(devIdx, pData(0))
            userDefined = True
            PlaySoundFile(WorkingDir & "notify.wav", False, True)
            '
            If (PROTECTOR_disconnect() <> 1) Then
                If (PROTECTOR_disconnect() <> 1) Then
                    PROTECTOR_disconnect()
                End If
            End If
            '
            doRead = MsgBox1(t(211), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes
        Else
            If ELS_DBgetELSdevice(devIdx, dummy_k, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID) = 1 Then
                dllSetMID(sDevID, 1, dbMode)
                dllSetMID(sDevID, 10, couplingTime)
                dllSetMID(sDevID, 11, freeOpenTZ)
                dllSetMID(sDevID, 12, specialFunc)
                dllSetMID(sDevID, 17, overrideTZ1)
                dllSetMID(sDevID, 18, overrideTZ2)
                dllSetMID(sDevID, 19, battSaveMode)
                dllSetMID(sDevID, 20, Protector_GetBattLevel())
                Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID)
                Dim pData(9) As Byte
                Call ELS_DBgetELSdevice2(devIdx, pData(0))
                pData(0) = HW_Version
                Call ELS_DBsetELSdevice2(devIdx, pData(0))
            End If
            '
            If (PROTECTOR_disconnect() <> 1) Then
                If (PROTECTOR_disconnect() <> 1) Then
                    PROTECTOR_disconnect()
                End If
            End If
            '
            lvSelectDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True)
            doRead = MsgBox1(t(212), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes
        End If
        '
        If doRead Then

            ' Reading reconnects: seek_Device fills fresh locals, and the device is powered off
            ' whether or not it answered. If the device found differs in type or number from
            ' CURRENT_DEVICE_TYPE and CURRENT_DEVICE_NUMBER, the read is aborted before any
            ' relation is deleted or written.
            If Not seek_Device(ctrl_Type, ctrl_Number, True) Then
                Call statusF.PowerOff()
                MousePointer = 0
                MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
                show_Devices() 'refresh device-screen
                Exit Sub
            End If
            Call statusF.PowerOff()
            '
            MousePointer = 11
            Refresh()
            DoEvents()
            If CURRENT_DEVICE_TYPE <> ctrl_Type Or CURRENT_DEVICE_NUMBER <> ctrl_Number Then
                MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
                MousePointer = 0
                show_Devices() 'refresh device-screen
                Exit Sub
            End If
            '
            ' The relations are dropped only after the reconnect found the same device.
            If Not userDefined Then ELS_DBdelLocDev(devIdx)
            addAuth = 0
            auth_rc = 1
            trpIdx = 0
            While (auth_rc <> 0)
                ' The same block protocol as in GO_FOR_ELSP_AND_AM, but the blocks are requested
                ' with PROTECTOR_getAuthorisations; the entries are still fetched one by one with
                ' ELS_P_PDApopAuthorisation.
                auth_rc = PROTECTOR_getAuthorisations(addAuth)
                addAuth = addAuth + 1
                If (auth_rc > 5) Then
                    MsgBox1(t(146) & " " & CStr(addAuth) & "!", MsgBoxStyle.Critical, "")
                    show_Devices() 'refresh device-screen
                    Exit Sub
                End If
                For iZk = 1 To auth_rc
                    pop_rc = ELS_P_PDApopAuthorisation(auth_type, auth_user, auth_flx, auth_a0, auth_e0, auth_in0, auth_o0, auth_ini0, _
                        auth_a1, auth_e1, auth_flg1, auth_h1, auth_m1, auth_loc, auth_pnr, auth_p, auth_p0, auth_bit)
                    trpIdx = ELS_DBfindTransponderID(auth_type, auth_user)
                    If trpIdx = 3000 Then
                        'create&store new Transponder
                        trpIdx = ELS_DBnewTransponder(auth_type, auth_user)
                        If trpIdx = 3000 Then
                            ' error occured (should not happen!)
                            MsgBox1(t(144), MsgBoxStyle.Critical, "")
                            show_Devices() 'refresh device-screen
                            Exit Sub
                        End If
                        Call ELS_DBsetTransponder(trpIdx, auth_type, auth_user, _
                            hex0(auth_type, 2) & "." & hex0(auth_user, 8) & Space(20), _
                            Space(20), _
                            dllChr(auth_a0) & dllChr(auth_e0) & dllChr(auth_in0) & dllChr(auth_o0) & dllChr(auth_ini0) & _
                            dllChr(auth_a1) & dllChr(auth_e1) & dllChr(auth_flg1) & dllChr(auth_h1) & dllChr(auth_m1) & _
                            dllChr(auth_pnr) & dllChr(auth_flx) & (New String(dllChr(0), 8)))
                    End If
                    Call ELS_DBwriteLOC(devIdx, trpIdx, auth_loc, auth_p, auth_p0, auth_bit)
                    addCnt = addCnt + 1
                Next iZk
            End While
            ' The link is disconnected again after the last block, before the count is shown.
            If (PROTECTOR_disconnect() <> 1) Then
                If (PROTECTOR_disconnect() <> 1) Then
                    PROTECTOR_disconnect()
                End If
            End If
            MsgBox1(t(88) & vbCrLf & t(12) & ": " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & vbCrLf & CStr(addCnt) & " " & t(13), MsgBoxStyle.Information, "")
        End If
        'edit
        If MsgBox1(t(188), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes Then
            MousePointer = 11
            editDevicesF.LoadForm()
            editDevicesF.set_devID2edit(CInt2Byte(devIdx))
            MousePointer = 0
            editDevicesF.ShowDialog()
            Pause(50)
            show_Devices(devIdx)
        Else
            show_Devices(devIdx)
        End If
        '
    End Sub 'SUB GO_FOR_GUARDIAN()
    '
    Private Sub GO_FOR_PROTECTOR()
        ' Creates or refreshes the record of an &H40, &H41, &H49, &H4B, &H4D or &H4F device, in
        ' the same steps and byte positions as GO_FOR_GUARDIAN. Unlike that routine, it changes
        ' only byte 0 of the second record, even for a new device.
        Dim txtDeviceDesc As String
        Dim dummy_k As Byte
        Dim sDevID As String
        'Transponder
        Dim specialFunc, overrideTZ1, overrideTZ2 As Byte
        Dim battSaveMode, officeTZ As Byte
        Dim dbMode As Byte
        Dim ctrl_Type As Byte
        Dim ctrl_Number As Integer
        Dim devIdx As Integer
        Dim trpIdx As Integer
        Dim freeOpenTZ As Byte
        Dim couplingTime As Byte
        'Authorisations
        Dim auth_rc As Byte
        Dim pop_rc As Byte
        Dim auth_user As Integer
        Dim auth_type As Byte
        Dim auth_flx, auth_a0, auth_e0, auth_in0, auth_o0, auth_ini0 As Byte
        Dim auth_a1, auth_e1, auth_flg1, auth_h1, auth_m1 As Byte
        Dim auth_loc, auth_pnr, auth_p, auth_p0, auth_bit As Byte
        Dim addAuth As Short
        Dim addCnt As Integer
        Dim iZk As Integer
        Dim doRead As Boolean
        '
        txtDeviceDesc = New String(dllChr(0), 41)
        ' The bytes not set below stay 255. With this fill, the info view shows the values from
        ' bytes 2 to 9 and 13 to 16 as "-" for these types.
        sDevID = New String(dllChr(255), 21)
        MousePointer = 11
        Dim userDefined As Boolean = False
        '
        If PROTECTOR_getParameters(couplingTime, freeOpenTZ, specialFunc, overrideTZ1, overrideTZ2, battSaveMode, officeTZ) = 0 Then
            MousePointer = 0
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
            show_Devices() 'refresh device-screen
            Exit Sub
        End If
        '
        If PROTECTOR_getDBMode(dbMode) = 0 Then
            MousePointer = 0
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
            show_Devices() 'refresh device-screen
            Exit Sub
        End If
        '
        Dim fwDay As Byte
        Dim fwMonth As Byte
        Dim HW_Version As Byte
        Dim fwYear As Byte
        '
        If PROTECTOR_getDeviceFirmware(fwDay, fwMonth, fwYear, HW_Version) = 0 Then
            MousePointer = 0
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
            show_Devices() 'refresh device-screen
            Exit Sub
        End If
        '
        devIdx = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
        If devIdx = 200 Then
            devIdx = ELS_DBnewDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
            If devIdx = 200 Then
                ' error occured (should not happen!)
                MousePointer = 0
                MsgBox1(t(144), MsgBoxStyle.Critical, "")
                show_Devices() 'refresh device-screen
                Exit Sub
            End If
            txtDeviceDesc = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & t(52) & (New String(dllChr(0), 40))
            dllSetMID(sDevID, 1, dbMode)
            dllSetMID(sDevID, 10, couplingTime)
            dllSetMID(sDevID, 11, freeOpenTZ)
            dllSetMID(sDevID, 12, specialFunc)
            dllSetMID(sDevID, 17, overrideTZ1)
            dllSetMID(sDevID, 18, overrideTZ2)
            dllSetMID(sDevID, 19, battSaveMode)
            dllSetMID(sDevID, 20, Protector_GetBattLevel())
            Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID)
            Dim pData(9) As Byte
            ' Only byte 0 of the 10-byte second record changes; the rest is written back as it was
            ' read.
            Call ELS_DBgetELSdevice2(devIdx, pData(0))
            pData(0) = HW_Version
            Call ELS_DBsetELSdevice2(devIdx, pData(0))
            userDefined = True
            PlaySoundFile(WorkingDir & "notify.wav", False, True)
            '
            If (PROTECTOR_disconnect() <> 1) Then
                If (PROTECTOR_disconnect() <> 1) Then
                    PROTECTOR_disconnect()
                End If
            End If
            '
            doRead = MsgBox1(t(211), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes
        Else
            If ELS_DBgetELSdevice(devIdx, dummy_k, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID) = 1 Then
                dllSetMID(sDevID, 1, dbMode)
                dllSetMID(sDevID, 10, couplingTime)
                dllSetMID(sDevID, 11, freeOpenTZ)
                dllSetMID(sDevID, 12, specialFunc)
                dllSetMID(sDevID, 17, overrideTZ1)
                dllSetMID(sDevID, 18, overrideTZ2)
                dllSetMID(sDevID, 19, battSaveMode)
                dllSetMID(sDevID, 20, Protector_GetBattLevel())
                Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID)
                Dim pData(9) As Byte
                Call ELS_DBgetELSdevice2(devIdx, pData(0))
                pData(0) = HW_Version
                Call ELS_DBsetELSdevice2(devIdx, pData(0))
            End If
            '
            If (PROTECTOR_disconnect() <> 1) Then
                If (PROTECTOR_disconnect() <> 1) Then
                    PROTECTOR_disconnect()
                End If
            End If
            '
            lvSelectDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True)
            doRead = MsgBox1(t(212), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes
        End If
        '
        If doRead Then

            ' The reconnect check works as in GO_FOR_GUARDIAN: if a different device is found now,
            ' the routine ends before any relation is deleted or written.
            If Not seek_Device(ctrl_Type, ctrl_Number, True) Then
                Call statusF.PowerOff()
                MousePointer = 0
                MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
                show_Devices() 'refresh device-screen
                Exit Sub
            End If
            Call statusF.PowerOff()
            '
            MousePointer = 11
            Refresh()
            DoEvents()
            If CURRENT_DEVICE_TYPE <> ctrl_Type Or CURRENT_DEVICE_NUMBER <> ctrl_Number Then
                MsgBox1(t(77), MsgBoxStyle.Exclamation, "")
                MousePointer = 0
                show_Devices() 'refresh device-screen
                Exit Sub
            End If
            '
            If Not userDefined Then ELS_DBdelLocDev(devIdx)
            addAuth = 0
            auth_rc = 1
            trpIdx = 0
            While (auth_rc <> 0)
                auth_rc = PROTECTOR_getAuthorisations(addAuth)
                addAuth = addAuth + 1
                If (auth_rc > 5) Then
                    MsgBox1(t(146) & " " & CStr(addAuth) & "!", MsgBoxStyle.Critical, "")
                    show_Devices() 'refresh device-screen
                    Exit Sub
                End If
                For iZk = 1 To auth_rc
                    pop_rc = ELS_P_PDApopAuthorisation(auth_type, auth_user, auth_flx, auth_a0, auth_e0, auth_in0, auth_o0, auth_ini0, _
                        auth_a1, auth_e1, auth_flg1, auth_h1, auth_m1, auth_loc, auth_pnr, auth_p, auth_p0, auth_bit)
                    trpIdx = ELS_DBfindTransponderID(auth_type, auth_user)
                    If trpIdx = 3000 Then
                        'create&store new Transponder
                        trpIdx = ELS_DBnewTransponder(auth_type, auth_user)
                        If trpIdx = 3000 Then
                            ' error occured (should not happen!)
                            MsgBox1(t(144), MsgBoxStyle.Critical, "")
                            show_Devices() 'refresh device-screen
                            Exit Sub
                        End If
                        Call ELS_DBsetTransponder(trpIdx, auth_type, auth_user, _
                            hex0(auth_type, 2) & "." & hex0(auth_user, 8) & Space(20), _
                            Space(20), _
                            dllChr(auth_a0) & dllChr(auth_e0) & dllChr(auth_in0) & dllChr(auth_o0) & dllChr(auth_ini0) & _
                            dllChr(auth_a1) & dllChr(auth_e1) & dllChr(auth_flg1) & dllChr(auth_h1) & dllChr(auth_m1) & _
                            dllChr(auth_pnr) & dllChr(auth_flx) & (New String(dllChr(0), 8)))
                    End If
                    Call ELS_DBwriteLOC(devIdx, trpIdx, auth_loc, auth_p, auth_p0, auth_bit)
                    addCnt = addCnt + 1
                Next iZk
            End While
            If (PROTECTOR_disconnect() <> 1) Then
                If (PROTECTOR_disconnect() <> 1) Then
                    PROTECTOR_disconnect()
                End If
            End If
            MsgBox1(t(88) & vbCrLf & t(12) & ": " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & vbCrLf & CStr(addCnt) & " " & t(13), MsgBoxStyle.Information, "")
        End If
        'edit
        If MsgBox1(t(188), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes Then
            MousePointer = 11
            editDevicesF.LoadForm()
            editDevicesF.set_devID2edit(CInt2Byte(devIdx))
            MousePointer = 0
            editDevicesF.ShowDialog()
            Pause(50)
            show_Devices(devIdx)
        Else
            show_Devices(devIdx)
        End If
        '
    End Sub 'SUB GO_FOR_PROTECTOR()
    ''' <summary>
    ''' Talks to an ELS Pro device through Send_DomCom command strings, each sent only after the
    ''' previous one succeeded. 68 sets the UTC time-zone data, D sets the date and time, then R8
    ''' reads device parameters, T8 the transponder mode, V8 identification data, Q the version and
    ''' S8 battery data. Next it creates or refreshes the device record and, if asked, reads the T
    ''' transponder list block by block. A failed command writes only a DisplayDebug line and ends
    ''' at Do_Exit; devIdx is -1 until the lookup, so that rebuild keeps the old selection.
    ''' </summary>
    Private Sub GO_FOR_ELS_PRO(ByVal DeviceTyp As String, ByVal DeviceSNr As String, ByVal DeviceDesc As String)
        Dim txtDeviceDesc As String
        Dim dummy_k As Byte
        Dim sDevID As String
        Dim Errmsg As String
        Dim devIdx As Integer = -1
        Dim paramStr As String
        Dim uxParamStr As String = ""
        Dim K0paramStr As String
        Dim tzValid As Boolean
        Dim blockNr As Integer
        'device parameters (R8)
        Dim rB, rS, rsB As Byte
        Dim rU1, rU2, rT1, rT2 As Byte
        Dim trspMode As Byte
        'identification data (V8)
        Dim idDataStr As String
        Dim KMat As String
        Dim U_Code As String
        Dim ProdVar As String
        Dim OID As String
        'version (Q)
        Dim iIdx As Integer
        Dim rV As Byte
        'battery data (S8)
        Dim batWarn As Integer
        Dim batCap As Integer
        Dim batVolt As Double
        Dim m1 As Integer
        Dim m2 As Integer
        Dim BatStr As Byte
        Dim ix, ixp As Integer
        Dim dByte As Byte
        Dim doRead As Boolean
        Dim userDefined As Boolean = False
        'transponder list (T)
        Dim trsIdx, recLen, trpCount, iRx, iy As Integer
        Dim ss As String
        Dim trspData() As Byte
        Dim trType As Byte
        Dim sTrpStr, tmpStr, flxStr, dateStr, timeStr, oe1Str, ix81Str, bitStr As String
        Dim auth_user, trpIdx As Integer
        Dim flx, a0, e0, in0, o0, ini0 As Byte
        Dim a1, e1, flg1, h1, mi1 As Byte
        Dim pnr, bitNrI, p, p0, bitNr As Byte
        Dim addCnt As Integer
        '
        txtDeviceDesc = New String(dllChr(0), 41)
        sDevID = New String(dllChr(255), 21)
        MousePointer = 11
        '
        K0paramStr = Get_UTC_TimezoneInfo(tzValid)
        '
        ' PC --> DEVICE
        ' 68, D, R8, T8, V8, Q, S8, T
        '
        'first set UTC-timezone-info
        paramStr = "68"
        ' Command 68 takes its payload from the EEPROM buffer: address 32 and the hex time-zone
        ' string from Get_UTC_TimezoneInfo.
        domcom.dalvobex.Set_EpromAddr(32, -1)
        domcom.dalvobex.Set_EpromHexBuf(K0paramStr)
        If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, -1, uxParamStr) Then
            DisplayDebug("Command: 68 (SetTimeZoneInfo) failed.!", True)
        Else
            'D set-date-time
            paramStr = "D" ' cmd = D = Set-Date-Time
            ' D is sent with FTagCount 2 and address 0. Each later command resets the address to 0
            ' first.
            domcom.dalvobex.FTagCount = 2
            domcom.dalvobex.Set_EpromAddr(0, -1)
            If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, -1, uxParamStr) Then
                DisplayDebug("Command: D (SetDateTime) failed.!", True)
            Else
                paramStr = "R8°"
                domcom.dalvobex.Set_EpromAddr(0, -1)
                If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, -1, uxParamStr) Then
                    DisplayDebug("Command: R8 (GetDevicePara) failed.!", True)
                Else
                    ' The R8 reply is read as seven 2-digit hex bytes: rB, rS, rsB, rU1, rU2, rT1,
                    ' rT2. An rsB of 3 or 4 makes rT2 the value kept in byte 2 of the second
                    ' record.
                    rB = valHexStrB(Mid(uxParamStr, 1, 2))
                    rS = valHexStrB(Mid(uxParamStr, 3, 2))
                    rsB = valHexStrB(Mid(uxParamStr, 5, 2))
                    rU1 = valHexStrB(Mid(uxParamStr, 7, 2))
                    rU2 = valHexStrB(Mid(uxParamStr, 9, 2))
                    rT1 = valHexStrB(Mid(uxParamStr, 11, 2))
                    rT2 = valHexStrB(Mid(uxParamStr, 13, 2))
                    '
                    paramStr = "T8"
                    domcom.dalvobex.Set_EpromAddr(0, -1)
                    If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, -1, uxParamStr) Then
                        DisplayDebug("Command: T8 (GetTrspMode) failed.!", True)
                    Else
                        ' The whole T8 reply is read as one hex byte and stored as byte 1 of the
                        ' record.
                        trspMode = valHexStrB(uxParamStr)

                        idDataStr = ""
                        paramStr = "V8"
                        domcom.dalvobex.Set_EpromAddr(0, -1)
                        If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, -1, idDataStr) Then
                            DisplayDebug("Command: V8 (GetIdData) failed.!", True)
                        Else
                            ' V8 is split into hex fields of 6, 6, 4 and 8 digits. For a new
                            ' record, its first 16 digits are also copied as bytes 2 to 9.
                            KMat = Mid(idDataStr, 1, 6)
                            U_Code = Mid(idDataStr, 7, 6)
                            ProdVar = Mid(idDataStr, 13, 4)
                            OID = Mid(idDataStr, 17, 8)
                            'Q (Protocol id)
                            paramStr = "Q"
                            domcom.dalvobex.Set_EpromAddr(0, -1)
                            If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, -1, uxParamStr) Then
                                DisplayDebug("Command: Q (GetVersion) failed.!", True)
                            Else
                                ' The version byte packs the 2nd and 4th characters of the Q reply
                                ' as two hex digits: characters "3" and "5" give iIdx 35,
                                ' Hex("&H35") gives "35", and valHexStrI turns that into &H35.
                                iIdx = valI(Mid(uxParamStr, 2, 1) & Mid(uxParamStr, 4, 1))
                                rV = CByte(valHexStrI(Hex("&H" & iIdx)) And &HFF)
                                'get Batterielevel
                                paramStr = "S8°"
                                domcom.dalvobex.Set_EpromAddr(0, -1)
                                blockNr = 1
                                ' blockNr is set to 1 for S8 and is reused later as the T block
                                ' counter.
                                If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, blockNr, uxParamStr) Then
                                    DisplayDebug("Command: S8 (GetBatteryData) failed.!", True)
                                Else
                                    ' A valid S8 reply is 10 hex digits (5 bytes): warning level,
                                    ' capacity in percent, a voltage byte, and two signed values
                                    ' m1 and m2.
                                    If uxParamStr.Length() = 10 Then
                                        batWarn = valHexStrI(Mid(uxParamStr, 1, 2))
                                        batCap = valHexStrI(Mid(uxParamStr, 3, 2))
                                        ' Worked values: a voltage byte &H96 (150) gives 150 * 4 *
                                        ' 0.004 = 2.4. An m1 byte &HC8 (200) is above 127 and
                                        ' becomes 200 - 256 = -56.
                                        batVolt = valHexStrI(Mid(uxParamStr, 5, 2)) * 4 * 0.004
                                        m1 = valHexStrI(Mid(uxParamStr, 7, 2))
                                        If m1 > 127 Then
                                            m1 = 0 - (256 - m1)
                                        End If
                                        m2 = valHexStrI(Mid(uxParamStr, 9, 2))
                                        If m2 > 127 Then
                                            m2 = 0 - (256 - m2)
                                        End If
                                        Errmsg = "WS=" & batWarn & " | " & "Kap.=" & batCap & "% | " & "UL=" & batVolt & " | " & "m1=" & m1 & " | " & "m2=" & m2
                                        Errmsg = Errmsg & " (" & uxParamStr & ")"
                                    Else
                                        ' With any other reply length, batWarn = 0 and batCap = 100
                                        ' give battery status 1.
                                        batWarn = 0 : batCap = 100
                                        Errmsg = uxParamStr
                                    End If
                                    ' The decoded battery line, or the raw reply, goes only to
                                    ' DisplayDebug.
                                    DisplayDebug(Errmsg, True)
                                    ' This uses the same coding as Protector_GetBattLevel. Warning
                                    ' levels 1 to 3 map to 5 to 7; otherwise 75% and above gives 1,
                                    ' 50% gives 2, 25% gives 3, and below 25% gives 4.
                                    Select Case batWarn
                                        Case 1
                                            BatStr = 5
                                        Case 2
                                            BatStr = 6
                                        Case 3
                                            BatStr = 7
                                        Case Else
                                            If batCap >= 75 Then
                                                BatStr = 1
                                            ElseIf batCap >= 50 Then
                                                BatStr = 2
                                            ElseIf batCap >= 25 Then
                                                BatStr = 3
                                            Else
                                                BatStr = 4
                                            End If
                                    End Select
                                    '
                                    devIdx = ELS_DBfindELSdeviceID(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
                                    If devIdx = 200 Then
                                        devIdx = ELS_DBnewDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER)
                                        If devIdx = 200 Then
                                            ' error occured (should not happen!)
                                            MsgBox1(t(144), MsgBoxStyle.Critical, "")
                                            GoTo Do_Exit
                                        End If
                                        txtDeviceDesc = hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & t(52) & (New String(dllChr(0), 40))
                                        ' A new record also gets bytes 2 to 9 from the first 16
                                        ' hex digits of V8, one pair per byte: ix 1, 3, ..., 15
                                        ' fill ixp 2 to 9. Bytes 13 to 16 keep their 255 fill.
                                        dllSetMID(sDevID, 1, trspMode)
                                        ixp = 2
                                        For ix = 1 To 15 Step 2
                                            dByte = valHexStrB(Mid(idDataStr, ix, 2))
                                            dllSetMID(sDevID, ixp, dByte)
                                            ixp = ixp + 1
                                        Next ix
                                        dllSetMID(sDevID, 10, rB)
                                        dllSetMID(sDevID, 11, rS)
                                        dllSetMID(sDevID, 12, rsB)
                                        dllSetMID(sDevID, 17, rU1)
                                        dllSetMID(sDevID, 18, rU2)
                                        dllSetMID(sDevID, 19, rT1)
                                        dllSetMID(sDevID, 20, BatStr)       'Batteriestatus
                                        '
                                        Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID)
                                        Dim pData(9) As Byte
                                        Call ELS_DBgetELSdevice2(devIdx, pData(0))
                                        pData(0) = rV
                                        Select Case rsB
                                            Case 3, 4
                                                pData(2) = rT2
                                            Case Else
                                                pData(2) = 0
                                        End Select
                                        Call ELS_DBsetELSdevice2(devIdx, pData(0))
                                        userDefined = True
                                        PlaySoundFile(WorkingDir & "notify.wav", False, True)
                                        '
                                        doRead = MsgBox1(t(211), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes
                                    Else
                                        ' A known record is refreshed in the same positions except
                                        ' bytes 2 to 9, which keep what was stored when it was
                                        ' created. Byte 2 of the second record is set again from
                                        ' rsB and rT2 here as well.
                                        If ELS_DBgetELSdevice(devIdx, dummy_k, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID) = 1 Then
                                            dllSetMID(sDevID, 1, trspMode)
                                            dllSetMID(sDevID, 10, rB)
                                            dllSetMID(sDevID, 11, rS)
                                            dllSetMID(sDevID, 12, rsB)
                                            dllSetMID(sDevID, 17, rU1)
                                            dllSetMID(sDevID, 18, rU2)
                                            dllSetMID(sDevID, 19, rT1)
                                            dllSetMID(sDevID, 20, BatStr)
                                            '
                                            Call ELS_DBsetELSdevice(devIdx, CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, txtDeviceDesc, sDevID)
                                            Dim pData(9) As Byte
                                            Call ELS_DBgetELSdevice2(devIdx, pData(0))
                                            pData(0) = rV
                                            Select Case rsB
                                                Case 3, 4
                                                    pData(2) = rT2
                                                Case Else
                                                    pData(2) = 0
                                            End Select
                                            Call ELS_DBsetELSdevice2(devIdx, pData(0))
                                        End If
                                        lvSelectDevice(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True)
                                        doRead = MsgBox1(t(212), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes
                                    End If
                                    'transponders
                                    If doRead Then
                                        If Not userDefined Then ELS_DBdelLocDev(devIdx)
                                        '
                                        CancelRequest = False
                                        'start reading all transponder configs
                                        ReDim trs(56981)
                                        ' blockNr counts the T blocks requested, starting at 0, and is
                                        ' passed to Send_DomCom for each block.
                                        blockNr = -1
                                        ' trs has just been sized to 56982 bytes, which holds 2999
                                        ' complete 19-byte records. trsIdx is the last filled
                                        ' index and starts at -1.
                                        trsIdx = -1
                                        recLen = 19 'reply 19 bytes per record
                                        trpCount = 0
                                        paramStr = "T"
                                        domcom.dalvobex.Set_EpromAddr(0, -1)
                                        ' Each T reply must hold a whole number of 19-character
                                        ' records. An empty reply ends the list, and so does a
                                        ' reply shorter than five records (95 characters), since a
                                        ' full block holds five. For example, 12 records arrive as
                                        ' 95, 95 and 38 and stop at the third block, while exactly
                                        ' 10 need an empty third reply.
                                        Do
                                            blockNr = blockNr + 1
                                            If Not Send_DomCom(DeviceTyp, DeviceSNr, DeviceDesc, paramStr, blockNr, uxParamStr) Then
                                                DisplayDebug("Command: T (GetCards) failed.!", True)
                                                GoTo Do_Exit
                                            End If
                                            iRx = Len(uxParamStr)
                                            If iRx = 0 Then
                                                ' EoT reached; exit the loop
                                                Exit Do
                                            End If
                                            If (iRx Mod recLen <> 0) Then
                                                MsgBox1(using1I("Fehler (MOD-#) in den empfangenen Daten.!", recLen), MsgBoxStyle.Exclamation, "")
                                                GoTo Do_Exit
                                            End If
                                            For iy = 1 To iRx
                                                ' Each character of the reply is stored as one byte,
                                                ' after the data of the previous block.
                                                trsIdx = trsIdx + 1 : trs(trsIdx) = Asc(Mid(uxParamStr, iy, 1))
                                            Next iy
                                            trpCount = trpCount + iRx \ recLen
                                            If iRx < 5 * recLen Then Exit Do
                                            ' DoEvents lets a Back click run btnBack_Click, which
                                            ' sets CancelRequest because the cursor is busy. After
                                            ' a cancel, the records read so far are still stored;
                                            ' when none were read, the routine skips to Do_Exit.
                                            Application.DoEvents()
                                            If CancelRequest Then
                                                'request to terminate reading of transponders
                                                ss = "Einlesen wurde abgebrochen." & vbCrLf
                                                If trpCount = 0 Then
                                                    ss &= "Keine Berechtigungen bisher vorhanden."
                                                ElseIf trpCount = 1 Then
                                                    ss = ss & "(1 Berechtigung wurde bisher eingelesen.)"
                                                Else
                                                    ss = ss & using1I("(# Berechtigungen wurden bisher eingelesen.)", trpCount)
                                                End If
                                                MsgBox1(ss, MsgBoxStyle.Information, "")
                                                DoEvents()
                                                If trpCount <> 0 Then Exit Do
                                                GoTo Do_Exit
                                            End If
                                        Loop
                                        '
                                        'take over the transponder configuration into the DB
                                        ReDim trspData(19)
                                        ' The records are taken back out of trs in 19-byte steps
                                        ' into trspData(1) to (19); index 0 is not used.
                                        trsIdx = -1 'point to the begin of the received data
                                        For ix = 1 To trpCount
                                            'get next transponder data
                                            For iy = 1 To 19
                                                trsIdx = trsIdx + 1 : trspData(iy) = trs(trsIdx)
                                            Next iy
                                            ' Record layout: byte 1 is the transponder type and
                                            ' bytes 2 to 5 the user number, high byte first, so 00
                                            ' 12 AB CD gives &H0012ABCD. Byte 6 is flx, bytes 7 to
                                            ' 11 and 12 to 16 are two five-byte groups, byte 17 is
                                            ' pnr, and bytes 18 and 19 are the two values written
                                            ' to the relation.
                                            trType = trspData(1) 'transponder type
                                            sTrpStr = hex0(trType, 2)
                                            tmpStr = ""
                                            For iy = 2 To 5
                                                tmpStr = tmpStr & hex0(trspData(iy), 2)
                                            Next iy
                                            auth_user = valHexStrI(tmpStr)
                                            flx = trspData(6)
                                            flxStr = hex0(flx, 2)
                                            ' A group of five 255 bytes is replaced by fixed
                                            ' values: 1, 1, 0, 0, 0 for the first group and 31,
                                            ' 12, 99, 23, 50 for the second.
                                            If (trspData(7) = &HFF) And (trspData(8) = &HFF) And (trspData(9) = &HFF) And (trspData(10) = &HFF) And (trspData(11) = &HFF) Then
                                                a0 = 1 : e0 = 1 : in0 = 0 : o0 = 0 : ini0 = 0
                                                dateStr = "FFFFFFFFFF"
                                            Else
                                                a0 = trspData(7) : e0 = trspData(8) : in0 = trspData(9) : o0 = trspData(10) : ini0 = trspData(11)
                                                dateStr = str0(trspData(7), 2, False) & "." & str0(trspData(8), 2, False) & "." & str0(trspData(9), 2, False) & " "
                                                dateStr = dateStr & str0(trspData(10), 2, False) & ":" & str0(trspData(11), 2, False)
                                            End If
                                            If (trspData(12) = &HFF) And (trspData(13) = &HFF) And (trspData(14) = &HFF) And (trspData(15) = &HFF) And (trspData(16) = &HFF) Then
                                                a1 = 31 : e1 = 12 : flg1 = 99 : h1 = 23 : mi1 = 50
                                                timeStr = "FFFFFFFFFF"
                                            Else
                                                a1 = trspData(12) : e1 = trspData(13) : flg1 = trspData(14) : h1 = trspData(15) : mi1 = trspData(16)
                                                timeStr = str0(trspData(12), 2, False) & "." & str0(trspData(13), 2, False) & "." & str0(trspData(14), 2, False) & " "
                                                timeStr = timeStr & str0(trspData(15), 2, False) & ":" & str0(trspData(16), 2, False)
                                            End If
                                            oe1Str = hex0(trspData(17), 2)
                                            ix81Str = hex0(trspData(18), 2)
                                            bitStr = CStr(trspData(19))
                                            bitNrI = trspData(19)
                                            pnr = trspData(17)
                                            ' p and p0 have no source in the record and are always
                                            ' written as 0.
                                            p = 0
                                            p0 = 0
                                            bitNr = trspData(18)
                                            'check for an existing transponder
                                            trpIdx = ELS_DBfindTransponderID(trType, auth_user)
                                            If trpIdx = 3000 Then 'create&store new Transponder
                                                trpIdx = ELS_DBnewTransponder(trType, auth_user)
                                                If trpIdx = 3000 Then
                                                    ' error occured (should not happen!)
                                                    MsgBox1(t(144), MsgBoxStyle.Critical, "")
                                                    GoTo Do_Exit
                                                End If
                                                Call ELS_DBsetTransponder(trpIdx, trType, auth_user, _
                                                    hex0(trType, 2) & "." & hex0(auth_user, 8) & Space(20), _
                                                    Space(20), _
                                                    dllChr(a0) & dllChr(e0) & dllChr(in0) & dllChr(o0) & dllChr(ini0) & _
                                                    dllChr(a1) & dllChr(e1) & dllChr(flg1) & dllChr(h1) & dllChr(mi1) & _
                                                    dllChr(pnr) & dllChr(flx) & (New String(dllChr(0), 8)))
                                            End If
                                            ' Write the LOC record
                                            Call ELS_DBwriteLOC(devIdx, trpIdx, bitNrI, p, p0, bitNr)
                                            ' The relation call receives byte 19 in the position
                                            ' the other routines fill with auth_loc, and byte 18
                                            ' in the auth_bit position. Each record is counted,
                                            ' including one whose transponder already existed.
                                            addCnt = addCnt + 1
                                        Next ix
                                        '
                                        MsgBox1(t(88) & vbCrLf & t(12) & ": " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8) & vbCrLf & CStr(addCnt) & " " & t(13), MsgBoxStyle.Information, "")
                                        '
                                        If DO_DEBUGMODE Then
                                            ' In debug mode a transponder view opens without
                                            ' blocking, with the record count in its Tag and "47"
                                            ' in its list's Tag.
                                            trspstdF.Tag = CStr(trpCount)
                                            trspstdF.lv1.Tag = "47"
                                            trspstdF.Show()
                                        End If
                                        '
                                        Erase trs
                                    End If
                                    ' The edit prompt appears only after the whole command chain
                                    ' succeeded. It is skipped when the T read or a transponder
                                    ' creation jumped to Do_Exit.
                                    If MsgBox1(t(188), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, "[?]") = MsgBoxResult.Yes Then
                                        MousePointer = 11
                                        editDevicesF.LoadForm()
                                        editDevicesF.set_devID2edit(CInt2Byte(devIdx))
                                        MousePointer = 0
                                        editDevicesF.ShowDialog()
                                        Pause(50)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
Do_Exit:
        ' show_Devices(devIdx) selects the device's slot, or keeps the old selection while devIdx
        ' is still -1 because a command failed.
        show_Devices(devIdx)
        MousePointer = 0
    End Sub   ' private sub GO_FOR_ELS_PRO()
    ''' <summary>
    ''' Returns the battery status code stored in device byte 20, or 0 when the battery read fails.
    ''' Warning levels 1 to 3 give 5 to 7; otherwise a level of 60 gives 2, 25 gives 3 and 10 gives 4.
    ''' </summary>
    Private Function Protector_GetBattLevel() As Byte
        Dim batWarn As Byte
        Dim batLevel As Byte
        Dim batStr As Byte
        Dim batLoad As Byte
        Dim sLEgrün As Byte
        Dim sLErot As Byte
        Protector_GetBattLevel = 0
        ' A return above 0 from PROTECTOR_getBattery counts as success. Only batWarn and batLevel
        ' decide the code.
        If PROTECTOR_getBattery(batWarn, batLevel, batLoad, sLEgrün, sLErot) > 0 Then
            Select Case batWarn
                Case 1
                    batStr = 5
                Case 2
                    batStr = 6
                Case 3
                    batStr = 7
                Case Else
                    If (batLevel >= 75) Then
                        batStr = 1
                    ElseIf (batLevel >= 50) Then
                        batStr = 2
                    ElseIf (batLevel >= 25) Then
                        batStr = 3
                    Else
                        batStr = 4
                    End If
            End Select
            Protector_GetBattLevel = batStr
        End If
    End Function
    '
    Private Sub TimerMenuAction_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerMenuAction.Tick
        ' The timer is stopped first, so the action runs once per click. Interval minus 1 recovers
        ' the code that cmsDevices_ItemClicked set.
        TimerMenuAction.Enabled = False
        Call DoMenuAction(TimerMenuAction.Interval - 1)
    End Sub
    '
    Private Sub lvDevices_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvDevices.DoubleClick
        ' A double click edits the selected device, the same as menu code 4.
        DoMenuAction(4) 'Edit
    End Sub
    Private Sub lvDevices_KeyDown(sender As Object, e As KeyEventArgs) Handles lvDevices.KeyDown
        ' The Delete key removes the selected device after the same confirmation as menu code 5.
        If e.KeyCode = Keys.Delete Then DoMenuAction(5) 'Remove
    End Sub
End Class
