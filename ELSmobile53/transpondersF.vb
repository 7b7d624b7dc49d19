' Keeps a form that lists the transponder records stored in the device database and lets the user
' read in a new transponder through the connected reader, view a record's details, edit it in a
' separate form or delete it. show_Transponders scans record slots 0 to 2999 and builds one list
' item per stored record, naming each item "DBID" plus its slot so that later actions can parse
' the slot back out. Reading in starts at the add button, polls the reader, reads up to two pages
' for some transponder types and passes everything to Add_Transponder_Wizard, which creates and
' fills the record and then refreshes the list. Menu, double-click and Delete-key actions first
' store the selected slot in menuID and then run DoMenuAction by index; menu clicks go through a
' timer whose Interval carries that index plus one. The MousePointer property also serves as a
' busy flag that blocks a second read and blocks closing while work runs.
Imports skctrl4


Partial Class transpondersF

    ''' <summary>
    ''' Record slot that the current menu action works on. Opening, DoubleClick and KeyDown set it
    ''' from the digits after "DBID" in the item name, and DoMenuAction reads it.
    ''' </summary>
    Private menuID As Integer '(HEX)

    ''' <summary>
    ''' Makes Shown build the list only once per showing. Back clears it so that the next Shown
    ''' rebuilds the list, and FormClosing checks it so that the Back path runs only while the form
    ''' is shown.
    ''' </summary>
    Private FormShown As Boolean = False
    ''' <summary>
    ''' Makes LoadForm's one-time setup (menu entries and list columns) run once per instance.
    ''' Disposed resets it.
    ''' </summary>
    Private FormLoaded As Boolean = False

    ''' <summary>
    ''' Image indices in the list's image list. The members without a value take 1 to 4 after
    ''' _HITAG2 = 0, so their order must match the order of the images.
    ''' </summary>
    Private Enum ICON_IDX
        _HITAG2 = 0
        _HITAG1PC '= 1
        _HITAG1PO '= 2
        _HITAG1 '= 3
        _HITAGS '= 4
        _EM1 = 5
        _EM2 = 6
        _DEISTER2 = 7
        _DEISTER3 = 8
    End Enum

    ''' <summary>
    ''' Shared by the button and by FormClosing: saves the form settings, re-arms the list build for
    ''' the next Shown, and ends the dialog with OK.
    ''' </summary>
    Private Sub BUT_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUT_Back.Click
        SaveFormSettings(Me)
        FormShown = False 'Enable show_Transponders
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub BUT_AddTransponder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUT_AddTransponder.Click
        ' Demo mode returns before any communication is opened and before the busy flag is set.
        If DEMO_MODE Then
            If LG_GR Then
                MsgBox1("ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!", MsgBoxStyle.Exclamation, "")
            Else
                MsgBox1("ELSmobile in DEMO-Mode without valid license number.!", MsgBoxStyle.Exclamation, "")
            End If
            Exit Sub
        End If

        ' A nonzero MousePointer means an operation is already running, so a second click only
        ' beeps. Setting it to 11 shows the wait cursor and marks the form busy until it is reset
        ' at the end of the method.
        If MousePointer <> 0 Then Beep() : Exit Sub
        MousePointer = 11

        PDA_log("DEV: user wants to add a transponder [0076]")

        ' If preparing the port fails, only the message is shown. The infrared flag reset and the
        ' communication cleanup further down run only on the branch where preparation succeeded.
        PDA_suspendPCclient()
        If Not prepare_Communication2(TLPort, False, 3) Then
            MsgBox1(t(610), MsgBoxStyle.Exclamation, "")
        Else
            ' Infrared programming is switched off for the read and set back to 1 after the
            ' polling loop.
            domComDll_setPROGINFRARED(0)

            ' The device type and number are selected before the firmware query, which serves here
            ' only as a check that the device answers.
            ELS_DEVsetType(TLPortType)
            ELS_DEVsetNum(TLPortID)

            Dim fwDay As Byte
            Dim fwMonth As Byte
            Dim fwYear As Byte
            Dim fwVersion As Byte

            ' Only the return value is used; the firmware date and version go no further in this method.
            If ELS_P_PDAgetDeviceFirmware( _
                fwDay, fwMonth, _
                fwYear, fwVersion) _
                <> 1 Then
                MsgBox1(t(610), MsgBoxStyle.Exclamation, "")
            Else
                Dim trdType As Byte
                Dim trdID As Integer
                Dim trdArt As Byte

                ' A first poll decides whether to prompt. With no transponder present (ID 0) the
                ' user is asked to hold one to the reader; otherwise there is only a short pause
                ' before polling.
                AM_PDAgetTransponder(trdType, trdID, trdArt)

                If trdID = 0 Then
                    MsgBox1(t(605), MsgBoxStyle.Information, "") ' 'Hinweis' 'Halten Sie Zündschlüssel, Transponderkarte oder Ringschlüssel an das PDA
                Else
                    Pause(100)
                End If

                ' Start of the polling window. The loop gives up once the elapsed time's seconds
                ' component exceeds 1, so it stops after at least two whole seconds of 100 ms
                ' polls.
                Dim timeBegin As Date = Now

                Do
                    ' A failed poll or an ID of 0 skips to the timeout check instead of ending the
                    ' loop.
                    If AM_PDAgetTransponder(trdType, trdID, trdArt) <> 1 Then GoTo nextPoll
                    If trdID = 0 Then GoTo nextPoll

                    Dim hSN As String = dllChr(0) & dllChr(0) & dllChr(0) & _
                                        dllChr(0) & dllChr(0) & dllChr(0) & dllChr(0) & dllChr(0) & _
                                        dllChr(0) & dllChr(0) & dllChr(0) & dllChr(0) & dllChr(0) & _
                                        dllChr(0) & dllChr(0) & dllChr(0)

                    Dim Index1, Index2 As Byte
                    Dim read1, read2 As Integer
                    ' Selects the pages to read by type. Type 0 reads pages 4 and 5. Type 12 reads
                    ' only page 8 and sets read1 to -3. Type 1 falls into Case Else and reads
                    ' pages 32 and 33. All other types set Index1 and Index2 too, but the branch
                    ' below never reads them and fixes read1 at -3 and read2 at 0.
                    Select Case trdType

                        Case 0
                            Index1 = 4
                            Index2 = 5
                        Case 12
                            read1 = -3
                            Index2 = 8
                        Case Else
                            Index1 = 32
                            Index2 = 33

                    End Select


                    ' A failed page read goes back to polling instead of aborting, so a
                    ' transponder that was held too briefly is retried until the window runs out.
                    If trdType = 1 Or trdType = 0 Then
                        If AM_PDAreadPage(Index1, read1) = 1 Then
                        Else
                            GoTo nextPoll
                        End If
                        If AM_PDAreadPage(Index2, read2) = 1 Then
                        Else
                            GoTo nextPoll
                        End If

                    ElseIf trdType = 12 Then
                        If AM_PDAreadPage(Index2, read2) = 1 Then
                        Else
                            GoTo nextPoll
                        End If
                    Else
                        read1 = -3
                        read2 = 0
                    End If

                    ' The wizard gets empty names and function 0. Its return value is ignored, and
                    ' the loop ends after one complete read whatever the wizard decides.
                    Add_Transponder_Wizard(trdType, trdID, TLPortType, _
                                            read1, read2, "", "", _
                                            0, trdArt)
                    Exit Do

nextPoll:
                    ' Reached after every failed attempt, so the timeout is checked only on the
                    ' failure path.
                    If Now.Subtract(timeBegin).Seconds > 1 Then
                        MsgBox1(t(606), MsgBoxStyle.Exclamation, "") 'PROBLEM...Keinen Transponder gefunden
                        PDA_log("REA: Could not read-in transponder from AccessManager [0081]")
                        Exit Do
                    End If
                    Pause(100)
                Loop
            End If

            ' Runs on both loop exits, whether after a success or after the timeout.
            domComDll_setPROGINFRARED(1)
            cleanup_Communication()
        End If

        MousePointer = 0
    End Sub

    ''' <summary>
    ''' Runs the list build only when FormShown is false. Back clears the flag when the dialog ends.
    ''' </summary>
    Private Sub transpondersF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If FormShown Then Exit Sub
        FormShown = True

        show_Transponders()
    End Sub

    Private Sub transpondersF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadForm()
    End Sub

    Private Sub transpondersF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A busy form cancels the close with a beep. Otherwise, when the form is shown, the Back
        ' path runs so that the settings are saved and the flag is cleared.
        If MousePointer <> 0 Then Beep() : e.Cancel = True : Exit Sub
        If FormShown Then BUT_Back_Click(BUT_Back, New System.EventArgs)
    End Sub

    Private Sub transpondersF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub

    'Initialize all Popup Menu Entries ONCE! Do not delete or insert objects between loops!
    '
    Public Sub InitPopupMenu()
        ' The order of these entries fixes the menu indices. Items 0 and 1 are disabled header
        ' lines that Opening fills with the ID and the name. The naming loop skips separators and
        ' counts from 1, so the entries become CMSI01, CMSI02, CMSI03 (t(172)), CMSI04 (t(173))
        ' and CMSI05 (t(174)). DoMenuAction's cases 3, 4 and 5 depend on these numbers.
        With cmsTransponder
            .Items.Add("--.--------")
            .Items.Add("-----------")
            .Items.Add(New ToolStripSeparator)
            .Items.Add(t(172))
            .Items.Add(t(173))
            .Items.Add(New ToolStripSeparator)
            .Items.Add(t(174))

            .Items(0).Enabled = False
            .Items(1).Enabled = False

            'Name ALL menus...
            Dim i As Integer
            Dim idx As Integer
            ' idx starts at 0, the default for Integer, so the first named entry gets 1.
            For i = 0 To .Items.Count - 1
                If TypeOf .Items(i) Is ToolStripSeparator Then Continue For
                idx = idx + 1
                .Items(i).Name = "CMSI" & str0(idx, 2, False)
            Next i

        End With
    End Sub

    ''' <summary>
    ''' LoadFormSettings runs on every call, before the FormLoaded check, so the settings are
    ''' applied again each time while the captions, menu and columns are set up only once.
    ''' </summary>
    Public Sub LoadForm()
        LoadFormSettings(Me)
        If FormLoaded Then Exit Sub
        FormLoaded = True

        DoEvents()

        Me.Text = Format2(AppTitle, t(13))
        lblTitle.Text = t(13)
        BUT_Back.Text = t(18)

        InitPopupMenu()

        With lvTransponders
            .Columns.Add(t(14), 120) 'Transponder-ID
            ' The second column's width comes from the list width at load time and is not
            ' recalculated later.
            .Columns.Add(t(53), .Width - 140) 'Nachname/Vorname
            .HeaderStyle = ColumnHeaderStyle.Nonclickable
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the whole list from the database. The current selection is remembered both by item
    ''' name (the slot key) and by index, so that it can be restored or replaced after the refill.
    ''' The list is hidden while it is refilled.
    ''' </summary>
    Public Sub show_Transponders()
        'defined contexts:
        '- form loaded
        '- transponder added
        '- transponder edited
        '- transponder deleted
        Dim Tnachname As String = New String(dllChr(0), 21)
        Dim Tvorname As String = New String(dllChr(0), 21)
        Dim SID As String = New String(dllChr(0), 21)

        MousePointer = 11

        Dim selTrdKey As String = ""
        Dim selTrdIdx As Integer = 0

        Dim selUser As Boolean = False

        If lvTransponders.SelectedItems.Count > 0 Then
            selTrdKey = lvTransponders.SelectedItems(0).Name
            selTrdIdx = lvTransponders.SelectedIndices(0)
        End If

        lvTransponders.Visible = False
        lvTransponders.Items.Clear()

        Dim i As Integer
        ' Slots run from 0 to 2999. Elsewhere in the file 3000, one past the last slot, signals a
        ' lookup or creation that found no slot.
        For i = 0 To 2999
            Dim trdID As Integer
            Dim trdArt As Byte

            ' A slot whose read does not return 1 gets no list item.
            If ELS_DBgetTransponder(i, trdArt, trdID, Tnachname, Tvorname, SID) <> 1 _
                Then GoTo nextRecord

            Dim lvi As ListViewItem = Nothing
            Dim ImgIdx As Integer
            ' Maps the stored type to an icon. Types not listed get -1, which shows no image.
            Select Case trdArt
                Case 0 : ImgIdx = ICON_IDX._HITAG2
                Case 1
                    ' Position 11 of SID is the slot that Add_Transponder_Wizard fills with trdFnCode:
                    ' 128 for "04010005" pages and 64 for "04020006" pages. Any other value keeps
                    ' the plain HITAG1 icon.
                    If dllMID(SID, 11) = 128 _
                        Then ImgIdx = ICON_IDX._HITAG1PO _
                    Else _
                        If dllMID(SID, 11) = 64 _
                            Then ImgIdx = ICON_IDX._HITAG1PC _
                        Else ImgIdx = ICON_IDX._HITAG1
                Case 12 : ImgIdx = ICON_IDX._HITAGS

                Case 42 : ImgIdx = ICON_IDX._EM1
                Case 43 : ImgIdx = ICON_IDX._EM2

                Case 2 : ImgIdx = ICON_IDX._DEISTER2
                Case 3 : ImgIdx = ICON_IDX._DEISTER3


                Case Else : ImgIdx = -1
            End Select
            ' Item text is the type as two hex digits, a dot and the ID as eight hex digits; for
            ' example type 1 with ID 255 gives "01.000000FF".
            lvi = New ListViewItem(hex0(trdArt, 2) & "." & hex0(trdID, 8), ImgIdx)

            ' This name is the key that the menu, double-click and Delete handlers parse back with
            ' Mid(..., 5), which drops the "DBID" prefix.
            lvi.Name = "DBID" & CStr(i)
            ' When the surname buffer's first character code is 255, the name column stays blank.
            If dllMID(Tnachname, 1) < 255 Then
                lvi.SubItems.Add(NameVorname(Tnachname, Tvorname, 20))
            Else
                lvi.SubItems.Add("")
            End If

            lvTransponders.Items.Add(lvi)
            ' Restores the earlier selection when the same slot still has a record.
            If lvi.Name = selTrdKey Then
                lvTransponders.Items(selTrdKey).EnsureVisible()
                lvTransponders.Items(selTrdKey).Selected = True
                lvTransponders.Items(selTrdKey).Focused = True
                selUser = True
            End If
nextRecord:
        Next i

        ' If the selected record is gone, the same position is selected, clamped to the new list.
        ' For example, index 5 in a list that now has 5 items selects index 4. With no earlier
        ' selection the index stays 0, so the first item is selected.
        If Not selUser Then
            'last selected (or present) user is deleted, if not first & last than select next one...
            If lvTransponders.Items.Count > 0 Then
                selTrdIdx = Math.Min(lvTransponders.Items.Count - 1, selTrdIdx)
                lvTransponders.Items(selTrdIdx).EnsureVisible()
                lvTransponders.Items(selTrdIdx).Selected = True
                lvTransponders.Items(selTrdIdx).Focused = True
            End If
        End If

        lvTransponders.Visible = True

        txtTrspCnt.Text = "(" & lvTransponders.Items.Count & ")"

        MousePointer = 0

    End Sub

    ''' <summary>
    ''' Turns a page written as eight hex digits into a serial text. The first digit is a hex value
    ''' from 1 to F, the second is a type letter, and the last six are read as a number from 1 to
    ''' 999999 and split into a two-digit part and a four-digit part. Example: "1B123456" gives
    ''' siSTD 1, "B" to "HR", "12" and "3456", so the result is "121HR3456". Pages beginning with
    ''' "43" are returned unchanged. Any other invalid input returns "", and callers then fall back
    ''' to the type.ID text.
    ''' </summary>
    Public Function Build_HR_LfdNr(ByVal pageX As String) As String
        'NOTE: page4 may only contain FW or UpdateCard marker

        If Mid(pageX, 1, 1) = "4" AndAlso _
            Mid(pageX, 2, 1) = "3" Then '-> These are the FW codes!
            Return pageX
        End If

        Dim siSTD As Byte
        Dim siTYP As String
        Dim siREV As String
        Dim siNUM As Integer

        siSTD = valHexStrB(Mid(pageX, 1, 1))
        siTYP = Mid(pageX, 2, 1)
        siNUM = valI(Mid(pageX, 3))

        If siSTD < 1 Or siSTD > 15 Then Return ""
        If siNUM < 1 Or siNUM > 999999 Then Return ""

        ' str0 pads to six digits, so for example 1234 becomes "001234", which gives siDAT "00"
        ' and siLFN "1234".
        Dim D3 As String = str0(siNUM, 6, False)
        Dim siDAT As String = Mid(D3, 1, 2)
        Dim siLFN As String = Mid(D3, 3)
        'siLFN must be 4 places!

        Select Case siTYP
            Case "A" : siREV = "AM"
            Case "B" : siREV = "HR"
            Case "C", "D", "E", "F" : siREV = siTYP & siTYP
            Case Else : Return ""
        End Select

        Return siDAT & hex0(siSTD, 1) & siREV & siLFN
    End Function

    ''' <summary>
    ''' Checks a freshly read transponder and then either creates and fills its record or offers to
    ''' open the existing one, refreshing the list as needed. It returns True only when it reaches
    ''' the end. Every Exit Function leaves the Boolean default of False, and the rejection paths
    ''' also reset the busy cursor.
    ''' </summary>
    Private Function Add_Transponder_Wizard( _
        ByVal trdType As Byte, _
        ByVal trdNum As Integer, _
        ByVal devType As Byte, _
        ByVal Page1 As Integer, _
        ByVal Page2 As Integer, _
        ByVal IDtransponderSurname As String, _
        ByVal IDtransponderFirstname As String, _
        ByVal IDtransponderFunction As Byte, _
        ByVal trdAuthArt As Byte) _
        As Boolean
        Dim trdHrLfdNr As String = New String(dllChr(0), 21)
        Dim Tnachname As String = New String(dllChr(0), 21)
        Dim SID As String = New String(dllChr(0), 21)

        '**************** SOUND
        PlaySoundFile(WorkingDir & "notify.wav", False, True)

        Dim pwT(3) As Byte
        Dim tSum As Integer
        Dim trdFnCode As Byte
        Dim recID As Integer

        ' Only type 1 is checked against the special page values and the checksum, and its auth
        ' type is forced to 0.
        If trdType = 1 Then 'mechkey only
            trdAuthArt = 0
            ' Page1 as eight uppercase hex digits with leading zeros; for example &H4010005
            ' becomes "04010005", which is matched against the fixed values below.
            Dim page1Hex As String = Microsoft.VisualBasic.Right("00000000" & Hex(Page1), 8)

            Select Case page1Hex
                Case "02FFFF00" : MsgBox1(t(231), MsgBoxStyle.Critical, "[!]") : MousePointer = 0 : Exit Function 'expired
                Case "03FFFF01" : MsgBox1(t(230), MsgBoxStyle.Critical, "[!]") : MousePointer = 0 : Exit Function 'Malfunction
                    '[Found ELS2 Code (#02e37928#) in Page 4...?!]
                Case "0747509E" : MsgBox1(t(609), MsgBoxStyle.Critical, "[!]") : MousePointer = 0 : Exit Function 'Malfunction
                Case "08FFFF06" : MsgBox1(t(113), MsgBoxStyle.Critical, "[!]") : MousePointer = 0 : Exit Function 'PIN wrong
                Case "09FFFF07"
                    Dim batInfo As String
                    If LG_GR Then
                        batInfo = "Batteriewechsel Karte (Service)"
                    Else
                        batInfo = "Change of battery indication card (Service)"
                    End If
                    MsgBox1(using1S(t(115), batInfo), MsgBoxStyle.Critical, "[!]") : MousePointer = 0 : Exit Function
                Case "11FFFF0F"
                    Dim batInfo As String
                    If LG_GR Then
                        batInfo = "FW-Update-Karte"
                    Else
                        batInfo = "FW update card"
                    End If
                    MsgBox1(using1S(t(115), batInfo), MsgBoxStyle.Critical, "[!]") : MousePointer = 0 : Exit Function

            End Select

            ' Splits Page1 into four bytes. When the first byte is 5 and the sum of the first
            ' three bytes modulo 256 equals the fourth, the card is rejected. For example bytes 5,
            ' 16 and 32 add up to 53, so a fourth byte of 53 is rejected.
            pwT(0) = dllMIDInt(Page1, 3)
            pwT(1) = dllMIDInt(Page1, 2)
            pwT(2) = dllMIDInt(Page1, 1)
            pwT(3) = dllMIDInt(Page1, 0)
            If pwT(0) = 5 Then
                tSum = (CInt(pwT(0)) + pwT(1)) And 255
                tSum = (tSum + pwT(2)) And 255
                If tSum = pwT(3) Then
                    MsgBox1(t(234), MsgBoxStyle.Critical, "[!]") 'transponder is card from accessmanager
                    MousePointer = 0
                    Exit Function
                End If
            End If
        End If

        'Check if trd already exists...
        recID = ELS_DBfindTransponderID(trdType, trdNum)
        If recID = 3000 Then 'create a new transponder...
            ' A second 3000 means that no new record could be created.
            recID = ELS_DBnewTransponder(trdType, trdNum)
            If recID = 3000 Then _
                MousePointer = 0 : MsgBox1(t(144), MsgBoxStyle.Critical, "[!]") : Exit Function 'db-error

            ' Only these device types get the record filled. Any other type logs and leaves with
            ' False after the slot has already been created.
            Select Case devType
                Case 21, 49, 50, 51, 52, 53, 54
                    If trdType = 1 Or trdType = 0 Then
                        Dim page1Hex As String = Microsoft.VisualBasic.Right("00000000" & Hex(Page1), 8)
                        Select Case page1Hex
                            Case "04010005"
                                tSum = 227 : Tnachname = t(tSum)
                                trdFnCode = 128 '0x80 => will display as "-" because this trd/type doesn't need special Protocol
                            Case "04020006"
                                tSum = 228 : Tnachname = t(tSum)
                                trdFnCode = 64  '0x40 => will display as "-" because this trd/type doesn't need special Protocol
                            Case "FFFFFFFD"
                                tSum = 52 : Tnachname = t(tSum) 'Truck Driver card
                                trdFnCode = 0
                            Case "10FFFF0E" 'FW-Update-Karte
                                tSum = 114 : Tnachname = t(tSum)
                                trdFnCode = 0
                            Case Else
                                tSum = 52 : Tnachname = t(tSum) 'Truck Driver card
                                trdFnCode = 0
                        End Select
                        ' Page2 is formatted as eight hex digits for Build_HR_LfdNr. An empty
                        ' result falls back to the "type.ID" text used in the list.
                        trdHrLfdNr = Build_HR_LfdNr(hex0(Page2, 8))
                        If trdHrLfdNr = "" Then trdHrLfdNr = hex0(trdType, 2) & "." & hex0(trdNum, 8)

                    ElseIf trdType = 12 Then
                        tSum = 52 : Tnachname = t(tSum)
                        trdHrLfdNr = Build_HR_LfdNr(hex0(Page2, 8))
                        If trdHrLfdNr = "" Then trdHrLfdNr = hex0(trdType, 2) & "." & hex0(trdNum, 8)

                        trdFnCode = 0
                    ElseIf trdType = 2 OrElse trdType = 3 Then
                        tSum = 52 : Tnachname = t(tSum)
                        trdHrLfdNr = hex0(trdNum, 8)
                        ' For IDs whose hex text begins with "43", the first four hex digits are
                        ' kept, followed by a hyphen and the last four hex digits as a five-digit
                        ' decimal. For example &H43011234 becomes "4301-04660", since hex 1234 is
                        ' 4660.
                        If Mid(trdHrLfdNr, 1, 2) = "43" Then
                            trdHrLfdNr = Mid(trdHrLfdNr, 1, 4) & "-" & _
                                         str0(valHexStrI(Mid(trdHrLfdNr, 5)), 5, False) '(C-00000)

                        End If
                        If trdHrLfdNr = "" Then trdHrLfdNr = hex0(trdType, 2) & "." & hex0(trdNum, 8)
                        trdFnCode = 0
                    Else
                        tSum = 52 : Tnachname = t(tSum) 'Truck Driver card
                        trdHrLfdNr = Microsoft.VisualBasic.Right("00" & Hex(trdType), 2) & "." & Microsoft.VisualBasic.Right("00000000" & Hex(trdNum), 8)
                        trdFnCode = 0
                    End If
                    ' This layout is read back elsewhere. Positions 1–5 and 6–10 appear as two
                    ' timestamps in the details box. Position 11 holds trdFnCode, which sets the list
                    ' icon and the type text in details. Position 12 holds trdAuthArt, which sets
                    ' the function text in details.
                    SID = dllChr(1) & dllChr(1) & dllChr(0) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(99) & dllChr(23) & dllChr(50) & dllChr(trdFnCode) & dllChr(trdAuthArt) & New String(dllChr(0), 20)

                    'BUG Transpondertyp ändern und neu auslesen: Hinzufügen wird suggeriert + kann vom Anwender auch bestätigt werden [Block auf letztes 0]
                    ELS_DBsetTransponder(recID, trdType, trdNum, RTrim(trdHrLfdNr) & New String(dllChr(0), 20), RTrim(Tnachname) & New String(dllChr(0), 20), SID)

                    'set transponders, recID from ELSbox to local DB
                    ELS_DBdelLocTrd(recID)
                ' Any other device type leaves the new record unfilled and returns without
                ' refreshing the list.
                Case Else
                    PDA_log("REA: User tried to read-in a transponder...FAILD due to unknown device type [0093]")
                    Exit Function

            End Select  'elsbox

            ' Both answers refresh the list so that the new record appears. The editor is opened
            ' the same way DoMenuAction does it: LoadForm, then the key, then ShowDialog.
            tSum = 232 'Kartendaten wurden übertragen. Möchten Sie den Datensatz jetzt bearbeiten/vervollständigen?
            If MsgBox1(t(tSum), MsgBoxStyle.YesNo, "[?]") = MsgBoxResult.Yes Then
                edittranspondersF.LoadForm()
                edittranspondersF.trdID2edit(trdType) = trdNum
                Dim res As DialogResult = edittranspondersF.ShowDialog()
                Pause(50)
                show_Transponders()
            Else
                show_Transponders()
            End If

        Else 'transponder already in DB
            ' For a record that already exists, the list is refreshed only when the editor returns
            ' OK.
            tSum = 233 'Ist der Transponder bereits im PC-Programm vorhanden. Möchten Sie die Transponderdatei öffnen?
            If MsgBox1(t(tSum), MsgBoxStyle.YesNo, "[?]") = MsgBoxResult.Yes Then
                edittranspondersF.LoadForm()
                edittranspondersF.trdID2edit(trdType) = trdNum
                Dim res As DialogResult = edittranspondersF.ShowDialog()
                Pause(50)
                If res = Windows.Forms.DialogResult.OK Then _
                        show_Transponders()

            End If

        End If 'from db

        Return True

    End Function

    ''' <summary>
    ''' Runs the menu action by index: 3 shows the details, 4 opens the editor and 5 deletes. Each
    ''' action first rereads the menuID slot and does nothing when that read fails.
    ''' </summary>
    Private Sub DoMenuAction(ByVal Index As Integer)

        Dim Tnachname As String = New String(dllChr(0), 21)
        Dim Tvorname As String = New String(dllChr(0), 21)
        Dim SID As String = New String(dllChr(0), 21)
        Dim trdID As Integer
        Dim trdArt As Byte

        Select Case Index
            Case 3
                If ELS_DBgetTransponder(menuID, trdArt, trdID, Tnachname, Tvorname, SID) = 1 Then
                    Dim strArt, strHasFn, strMI As String

                    Dim trdFnByte As Byte
                    ' Position 12 of SID sets a default function text. The type switch below
                    ' either computes it again the same way (type 0), uses its own texts for 0 and
                    ' 1 (type 12), or replaces it with t(61).
                    trdFnByte = dllMID(SID, 12)
                    If trdFnByte = 0 Then
                        strHasFn = t(160)
                    ElseIf trdFnByte = 1 Then
                        strHasFn = t(161)
                    ElseIf trdFnByte = 255 Then
                        strHasFn = t(162)
                    Else
                        strHasFn = t(61)
                    End If
                    Select Case trdArt

                        Case 0 : strMI = t(168)
                            Dim trdFn As Byte
                            trdFn = dllMID(SID, 12)
                            If trdFn = 0 Then
                                strHasFn = t(160)
                            ElseIf trdFn = 1 Then
                                strHasFn = t(161)
                            ElseIf trdFn = 255 Then
                                strHasFn = t(162)
                            Else
                                strHasFn = t(61)
                            End If

                        Case 1 : strMI = t(167)
                            strHasFn = t(61)

                        Case 12 : strMI = t(500)
                            Dim trdFn As Byte
                            trdFn = dllMID(SID, 12)
                            If trdFn = 0 Then
                                strHasFn = t(501)
                            ElseIf trdFn = 1 Then
                                strHasFn = t(502)
                            ElseIf trdFn = 255 Then
                                strHasFn = t(162)
                            Else
                                strHasFn = t(61)
                            End If

                        Case 42 : strMI = t(170)
                            strHasFn = t(61)
                        Case 43 : strMI = t(171)
                            strHasFn = t(61)
                        Case 2 : strMI = t(169)
                            strHasFn = t(61)
                        Case 3 : strMI = t(169)
                            strHasFn = t(61)
                        Case Else
                            strMI = "<Unknown transponder type: " & AddChr34(hex0(trdArt, 2)) & ">"
                            strHasFn = t(61)
                    End Select

                    Dim trdAuthArt As Byte
                    ' Position 11 is the slot the wizard fills with trdFnCode. Values other than
                    ' 0, 128 and 64 are shown as two hex digits; for example 32 shows as "20".
                    trdAuthArt = dllMID(SID, 11)
                    If trdAuthArt = 0 Then
                        strArt = t(226)
                    ElseIf trdAuthArt = 128 Then
                        strArt = t(227)
                    ElseIf trdAuthArt = 64 Then
                        strArt = t(228)
                    Else
                        strArt = hex0(dllMID(SID, 11), 2)
                    End If

                    ' Each timestamp is built as day.month.20yy hh:mm from SID positions 1–5 and
                    ' 6–10, each padded to two digits; for example bytes 1, 1, 0, 0, 0 give
                    ' "01.01.2000 00:00". Style 64 is MsgBoxStyle.Information.
                    MsgBox1( _
                        t(14) & ": " & Microsoft.VisualBasic.Right("00" & Hex(trdArt), 2) & "." & Microsoft.VisualBasic.Right("00000000" & Hex(trdID), 8) & vbCrLf & _
                        t(224) & ": " & strMI & vbCrLf & t(40) & ": " & strHasFn & vbCrLf & t(225) & ": " & strArt & vbCrLf & t(163) & ": " & vbCrLf & _
                        t(41) & " " & Microsoft.VisualBasic.Right("00" & dllMID(SID, 1), 2) & "." & Microsoft.VisualBasic.Right("00" & dllMID(SID, 2), 2) & ".20" & Microsoft.VisualBasic.Right("00" & dllMID(SID, 3), 2) & " " & Microsoft.VisualBasic.Right("00" & dllMID(SID, 4), 2) & ":" & Microsoft.VisualBasic.Right("00" & dllMID(SID, 5), 2) & _
                        vbCrLf & t(42) & " " & Microsoft.VisualBasic.Right("00" & dllMID(SID, 6), 2) & "." & Microsoft.VisualBasic.Right("00" & dllMID(SID, 7), 2) & ".20" & Microsoft.VisualBasic.Right("00" & dllMID(SID, 8), 2) & " " & Microsoft.VisualBasic.Right("00" & dllMID(SID, 9), 2) & ":" & Microsoft.VisualBasic.Right("00" & dllMID(SID, 10), 2), _
                         64, t(172))

                End If
            ' Edits the record. The list is rebuilt only when the editor returns OK.
            Case 4
                If ELS_DBgetTransponder(menuID, trdArt, trdID, Tnachname, Tvorname, SID) = 1 Then
                    edittranspondersF.LoadForm()
                    edittranspondersF.trdID2edit(trdArt) = trdID
                    Dim res As DialogResult = edittranspondersF.ShowDialog()
                    Pause(50)
                    If res = Windows.Forms.DialogResult.OK Then _
                            show_Transponders()
                End If
            Case 5

                ' Deletes after a confirmation that shows the ID. The rebuild afterwards selects
                ' the record at the same position or the last one.
                If ELS_DBgetTransponder(menuID, trdArt, trdID, Tnachname, Tvorname, SID) = 1 Then
                    Dim r As Integer = MsgBox1(Microsoft.VisualBasic.Right("00" & Hex(trdArt), 2) & "." & _
                            Microsoft.VisualBasic.Right("00000000" & Hex(trdID), 8) & vbCrLf & vbCrLf & _
                            t(222), MsgBoxStyle.YesNo, t(174))
                    If r = MsgBoxResult.Yes Then
                        ELS_DBdeleteTransponderID(menuID)
                        show_Transponders()
                    End If
                End If
        End Select
    End Sub

    'Handles all menus!
    '
    Private Sub cmsTransponder_ItemClicked( _
                    ByVal sender As Object, _
                    ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
                Handles cmsTransponder.ItemClicked
        ' The number after "CMSI" becomes the menu index, and the timer runs the action on its
        ' first tick, after the click event has returned. For example "CMSI04" gives 4, which
        ' becomes Interval 5, and the tick calls DoMenuAction(4).
        Dim idx As Integer = valI(Mid(e.ClickedItem.Name, 5))
        With TIM_MenuAction         '
            .Interval = idx + 1    'don't let the timer cause 500ms zero interval...
            .Enabled = True         '
        End With
    End Sub
    Private Sub cmsTransponder_Opening( _
                    ByVal sender As Object, _
                    ByVal e As System.ComponentModel.CancelEventArgs) _
                Handles cmsTransponder.Opening
        With lvTransponders
            ' Without a selection the menu does not open.
            If .SelectedItems.Count = 0 Then e.Cancel = True : Exit Sub

            Dim Tnachname As String = New String(dllChr(0), 21)
            Dim Tvorname As String = New String(dllChr(0), 21)
            Dim SID As String = New String(dllChr(0), 21)

            'ME.menuID SET...
            menuID = valI(Mid(.SelectedItems(0).Name, 5))

            Dim trdID As Integer
            Dim trdArt As Byte
            ' The record is read again so that the header lines show current data. A failed read
            ' cancels the menu.
            If ELS_DBgetTransponder(menuID, trdArt, trdID, Tnachname, Tvorname, SID) <> 1 Then e.Cancel = True : Exit Sub

            cmsTransponder.Items(0).Text = hex0(trdArt, 2) & "." & hex0(trdID, 8)
            Dim nachne, vorne As String
            nachne = RTrim(Tnachname)
            vorne = RTrim(Tvorname)
            ' Keeps the name line within 20 characters. For example, a 12-character surname and an
            ' 8-character first name add up to 20, which is over 18, so "surname, first" is cut to
            ' 17 characters plus "...".
            If Len(nachne & vorne) > 18 Then
                If Len(vorne) > 0 _
                    Then cmsTransponder.Items(1).Text = Mid(nachne & ", " & vorne, 1, 17) & "..." _
                Else cmsTransponder.Items(1).Text = Mid(nachne, 1, 17) & "..."
            Else
                If Len(vorne) > 0 _
                    Then cmsTransponder.Items(1).Text = Mid(nachne & ", " & vorne, 1, 20) _
                Else cmsTransponder.Items(1).Text = Mid(nachne, 1, 20)

            End If
        End With
    End Sub     '
    Private Sub TIM_MenuAction_Tick( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                Handles TIM_MenuAction.Tick
        ' Disabled first so that the action runs only once per click.
        TIM_MenuAction.Enabled = False
        DoMenuAction(TIM_MenuAction.Interval - 1)
    End Sub     '
    Private Sub lvTransponders_DoubleClick( _
                    ByVal sender As Object, _
                    ByVal e As System.EventArgs) _
                Handles lvTransponders.DoubleClick
        ' Opens the editor for the selected record through the same path as menu entry 4.
        menuID = valI(Mid(lvTransponders.SelectedItems(0).Name, 5))
        DoMenuAction(4)
    End Sub     '
    Private Sub lvTransponders_KeyDown( _
                    ByVal sender As Object, _
                    ByVal e As System.Windows.Forms.KeyEventArgs) _
                Handles lvTransponders.KeyDown
        ' Delete runs menu action 5, which still asks for confirmation.
        If e.KeyCode = Keys.Delete Then
            If lvTransponders.SelectedItems.Count = 0 Then Exit Sub
            menuID = valI(Mid(lvTransponders.SelectedItems(0).Name, 5))
            DoMenuAction(5)
        End If
    End Sub

    ''' <summary>
    ''' Maps 0 to the default cursor, 11 to the wait cursor and 13 to the app-starting cursor; any
    ''' other value raises error 5. The cursor is copied to every direct child control, with errors
    ''' ignored, and a 20 ms pause follows each set.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal bState As Integer)
            FrmMousePtr = bState
            Select Case FrmMousePtr
                Case 0
                    Me.Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
            Try
                Dim c As Control
                For Each c In Me.Controls
                    c.Cursor = Me.Cursor
                Next c
            Catch
            End Try
            Pause(20)
        End Set
    End Property
    ''' <summary>
    ''' Backing value for MousePointer. It starts at 0, which means not busy.
    ''' </summary>
    Private FrmMousePtr As Integer

End Class
