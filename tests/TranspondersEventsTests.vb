Imports System.Linq
Imports ELSdll
Imports ELSmobile53

' The jobs of transpondersF (key list) and events1F (stored events) through their handlers, on a
' fresh database in a temporary WorkingDir. Message boxes and the save dialog are answered by
' 'answerer'.
Public Class TranspondersEventsTests
    Inherits TempWorkingDir

    ''' <summary>
    ''' Created with the test object and never given a FileName unless a test sets one. Its timer
    ''' answers every message box and file dialog from then on, with OK whenever the Answers queue
    ''' is empty.
    ''' </summary>
    Private ReadOnly answerer As New Boxes()

    ''' <summary>
    ''' The answerer's timer is stopped first; only then does the base class drop the default forms,
    ''' close the database and delete the folder.
    ''' </summary>
    Public Overrides Sub Dispose()
        answerer.Dispose()
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Stores one key and returns its database id. Names are padded with 20 spaces, like the stored
    ''' fields. In the details box the bytes 1,1,10,0,0 and 31,12,20,23,50 appear as 01.01.2010
    ''' 00:00 and 31.12.2020 23:50, and fn goes in the byte after them.
    ''' </summary>
    Private Shared Function NewKey(ByVal typ As Byte, ByVal num As Integer, ByVal sur As String, ByVal first As String, ByVal fn As Byte) As Integer
        Dim id = ELS_DBnewTransponder(typ, num)
        ELS_DBsetTransponder(id, typ, num, sur & Space(20), first & Space(20), _
            dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & dllChr(fn) & dllChr(1) & New String(dllChr(0), 10))
        Return id
    End Function

    <Fact>
    Public Sub TransponderListShowsKeysFromMainWindow()
        NewKey(1, 1, "Pan", "Peter", 128)
        ' Type 12 is listed as 0C and the number as eight hex digits. An empty first name gives no
        ' comma, so the key shows as "Sky" alone.
        NewKey(12, &H1A2B, "Sky", "", 0)
        Dim tf = Forms.transpondersF
        Dim items As ListViewItem() = Nothing
        ' The list is copied while the modal window is still up. Back then closes it, so that
        ' PerformClick on the main window's button can return.
        AddHandler tf.Shown, Sub()
                                 items = tf.lvTransponders.Items.Cast(Of ListViewItem)().ToArray()
                                 tf.BUT_Back.PerformClick()
                             End Sub
        Dim m = Forms.mainF
        m.Show()
        m.btnTransponders.PerformClick()
        Assert.Equal({"01.00000001", "0C.00001A2B"}, items.Select(Function(i) i.Text))
        Assert.Equal({"Pan, Peter", "Sky"}, items.Select(Function(i) i.SubItems(1).Text))
        Assert.Equal({2, 4}, items.Select(Function(i) i.ImageIndex))
        ' The count field keeps its text after the dialog is closed.
        Assert.Equal("(2)", tf.txtTrspCnt.Text)
        m.Close()
    End Sub

    <Fact>
    Public Sub TransponderDetailsFromContextMenu()
        NewKey(0, &H1234, "Pan", "Peter", 64)
        Dim tf = Forms.transpondersF
        tf.Show()
        tf.lvTransponders.Items(0).Selected = True
        ' A menu opened on a selected key is not cancelled, and its first item carries that key's
        ' id.
        Dim opening As New System.ComponentModel.CancelEventArgs
        Click(tf, "cmsTransponder_Opening", opening)
        Assert.False(opening.Cancel)
        Assert.Equal("00.00001234", tf.cmsTransponder.Items(0).Text)
        ' Item 3 only arms TIM_MenuAction; the details box comes from its tick, so WaitFor pumps
        ' messages until the timer turns itself off.
        Click(tf, "cmsTransponder_ItemClicked", New ToolStripItemClickedEventArgs(tf.cmsTransponder.Items(3)))
        WaitFor(tf.TIM_MenuAction)
        Assert.Equal(1, answerer.Texts.Count)
        Assert.Equal(t(14) & ": 00.00001234" & vbCrLf & t(224) & ": " & t(168) & vbCrLf & t(40) & ": " & t(161) & vbCrLf & _
                     t(225) & ": " & t(228) & vbCrLf & t(163) & ": " & vbCrLf & t(41) & " 01.01.2010 00:00" & vbCrLf & t(42) & " 31.12.2020 23:50", answerer.Texts(0))
        tf.Close()
    End Sub

    <Fact>
    Public Sub TransponderDeletedByDelKeyOnlyWhenConfirmed()
        NewKey(1, 1, "Pan", "Peter", 0)
        Dim id = NewKey(1, 2, "Duck", "", 0)
        Dim tf = Forms.transpondersF
        tf.Show()
        tf.lvTransponders.Items(1).Selected = True
        ' The first Delete is answered No and must leave the key, and the second is answered Yes.
        answerer.Answers.Enqueue(DialogResult.No)
        answerer.Answers.Enqueue(DialogResult.Yes)
        Click(tf, "lvTransponders_KeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal(2, tf.lvTransponders.Items.Count)
        Assert.Equal(id, ELS_DBfindTransponderID(1, 2))
        Click(tf, "lvTransponders_KeyDown", New KeyEventArgs(Keys.Delete))
        ' The second box is the Yes-confirmed one, and it opens with the key's id and a blank
        ' line.
        Assert.StartsWith("01.00000002" & vbCrLf & vbCrLf, answerer.Texts(1))
        ' 3000 is what the lookup gives for a key that is not stored.
        Assert.Equal(3000, ELS_DBfindTransponderID(1, 2))
        ' rebuilt: the key left selects the one before it
        Assert.Equal({"01.00000001"}, tf.lvTransponders.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
        Assert.True(tf.lvTransponders.Items(0).Selected)
        Assert.Equal("(1)", tf.txtTrspCnt.Text)
        tf.Close()
    End Sub

    <Fact>
    Public Sub AddTransponderByReaderStopsAtLicenceCheck()
        Dim tf = Forms.transpondersF
        tf.Show()
        ' In DEMO mode the reader job ends at the licence message, before any key is read or
        ' stored.
        tf.BUT_AddTransponder.PerformClick()
        Assert.Equal({"ELSmobile in DEMO-Mode without valid license number.!"}, answerer.Texts)
        Assert.Equal(0, tf.lvTransponders.Items.Count)
        Assert.Equal(0, ELS_DBgetTransponder(0, 0, 0, "", "", ""))
        tf.Close()
        ' Close hides this window, which was shown without being modal.
        Assert.False(tf.Visible)
    End Sub

    ' Add_Transponder_Wizard, which the reader job hands the key it read (desk reader of type 50).
    Private Shared Function Wizard(ByVal tf As transpondersF, ByVal typ As Byte, ByVal num As Integer, ByVal page1 As Integer, ByVal page2 As Integer) As Boolean
        ' Reflection is needed because the method is private. Its Object result is converted to
        ' Boolean on return, and the strings and the last two bytes are passed empty or zero.
        Return tf.GetType().GetMethod("Add_Transponder_Wizard", NP).Invoke(tf, {typ, num, CByte(50), page1, page2, "", "", CByte(0), CByte(0)})
    End Function

    <Fact>
    Public Sub ReadKeyIsStoredOnceWithItsSerialAndOfferedForEdit()
        Dim tf = Forms.transpondersF
        tf.Show()
        Dim ed = Forms.edittranspondersF, edited As String = ""
        AddHandler ed.Shown, Sub()
                                 edited = ed.lblID.Text & "|" & ed.TXT_Surname.Text
                                 ed.btnBack.PerformClick()
                             End Sub
        ' Yes accepts the new key and opens the editor. No turns down the second question, which
        ' comes when the same key is read again, so the key is not added twice.
        answerer.Answers.Enqueue(DialogResult.Yes)
        answerer.Answers.Enqueue(DialogResult.No)
        ' HITAG1 16 kBit key; page 2 "2B120345" is its serial 122HR0345
        Assert.True(Wizard(tf, 1, &H4D2, &H4010005, &H2B120345))
        ' The editor gets the key id, and the serial made from page 2 takes the surname field.
        Assert.Equal(t(14) & ": 01.000004D2|122HR0345", edited)
        Assert.True(Wizard(tf, 1, &H4D2, &H4010005, &H2B120345))
        Assert.Equal({t(232), t(233)}, answerer.Texts)
        Assert.Equal(1, tf.lvTransponders.Items.Count)
        Dim it = tf.lvTransponders.Items(0)
        Assert.Equal("01.000004D2", it.Text)
        ' The name column starts with the serial as surname and ends with the first name the
        ' wizard filled in.
        Assert.StartsWith("122HR0345", it.SubItems(1).Text)
        Assert.EndsWith(", " & t(227), it.SubItems(1).Text)
        Assert.Equal(2, it.ImageIndex)
        tf.Close()
    End Sub

    <Fact>
    Public Sub SpecialAndAccessManagerCardsAreNotAdded()
        Dim tf = Forms.transpondersF
        tf.Show()
        ' The first card is refused with t(113), the AccessManager card with t(234), and neither
        ' is stored.
        Assert.False(Wizard(tf, 1, 9, &H8FFFF06, 0))
        ' 5 + &HFA + &H0A = &H109: low byte 9 marks an AccessManager card
        Assert.False(Wizard(tf, 1, 9, &H5FA0A09, 0))
        Assert.Equal({t(113), t(234)}, answerer.Texts)
        Assert.Equal(3000, ELS_DBfindTransponderID(1, 9))
        tf.Close()
    End Sub

    Private Shared Function EventRows(ByVal f As events1F) As String()
        Return f.lvEventList.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Skip(2).Select(Function(x) x.Text))).ToArray()
    End Function

    <Fact>
    Public Sub EventsListDevicesByTypeAndShowTheClickedOne()
        ' Device 73 is named and device 33 is not. In the tree they become groups 21 and 49, and
        ' the unnamed one shows its id.
        NewDevice(73, &H1234, "Front door")
        StoreEvents(73, &H1234, Evt(100, 1, 7), Evt(5, 255, 0))
        StoreEvents(33, &H99, Evt(5, 255, 0))
        Dim ef = Forms.events1F
        Dim tree As String() = Nothing, rows As String() = Nothing, title As String = ""
        AddHandler ef.Shown, Sub()
                                 tree = ef.tvDevices.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text & ": " & String.Join(",", n.Nodes.Cast(Of TreeNode)().Select(Function(c) c.Text))).ToArray()
                                 ef.tvDevices.SelectedNode = ef.tvDevices.Nodes(1).Nodes(0)
                                 ' The node click only starts TimerMenuAction. The test's Tick
                                 ' handler reads the list and the title once the device is shown,
                                 ' then leaves with Back.
                                 Click(ef, "DeviceTree_NodeMouseClick", New TreeNodeMouseClickEventArgs(ef.tvDevices.SelectedNode, MouseButtons.Left, 1, 0, 0))
                             End Sub
        AddHandler ef.TimerMenuAction.Tick, Sub()
                                                rows = EventRows(ef)
                                                title = ef.TXT_DeviceName.Text
                                                ef.btnBack.PerformClick()
                                            End Sub
        Dim m = Forms.mainF
        m.Show()
        m.btnEvents.PerformClick()
        Assert.Equal({"21 - " & t(611) & ": 21.00000099", "49 - " & t(539) & ": Front door"}, tree)
        ' Transponder byte 1 with number 7 shows as 01.00000007. Byte 255 leaves the key column
        ' empty.
        Assert.Equal({"||" & t(344) & "|01.00000007", "||" & t(249) & "|"}, rows)
        Assert.Equal(t(15) & ": Front door", title)
        m.Close()
    End Sub

    ' Shows the events1F window (not modal) with the device node of the given group selected.
    Private Shared Function EventsWindow(ByVal group As Integer) As events1F
        ' The default instance is used, so a test that closes this window and then calls
        ' EventsWindow again starts from the window it closed.
        Dim ef = Forms.events1F
        ef.Show()
        ef.tvDevices.SelectedNode = ef.tvDevices.Nodes(group).Nodes(0)
        Return ef
    End Function

    <Fact>
    Public Sub DeviceEventsDeletedByDelKeyOnlyWhenConfirmed()
        StoreEvents(33, &H99, Evt(5, 255, 0))
        StoreEvents(73, &H1234, Evt(5, 255, 0))
        Dim ef = EventsWindow(0)
        answerer.Answers.Enqueue(DialogResult.No)
        answerer.Answers.Enqueue(DialogResult.Yes)
        ' After No, both device groups are still there.
        Click(ef, "DeviceTree_KeyDown", New KeyEventArgs(Keys.Delete))
        Assert.Equal(2, ef.tvDevices.Nodes.Count)
        Click(ef, "DeviceTree_KeyDown", New KeyEventArgs(Keys.Delete))
        ' Without a stored name, the confirmation shows the device id in both places.
        Assert.Equal("21.00000099 (21.00000099)" & vbNewLine & t(69), answerer.Texts(1))
        Assert.Equal({"49 - " & t(539)}, ef.tvDevices.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
        ' a click on the group left shows no device: the deleted one is no longer selected
        Click(ef, "DeviceTree_NodeMouseClick", New TreeNodeMouseClickEventArgs(ef.tvDevices.Nodes(0), MouseButtons.Left, 1, 0, 0))
        WaitFor(ef.TimerMenuAction)
        Assert.Equal({"", ""}, {ef.TXT_DeviceName.Text, String.Join("|", EventRows(ef))})
        ' The deleted device has no stored events left, while device 73 still has its one event.
        Assert.Equal(0, ELS_getEvents(33, &H99, 0, New String(dllChr(0), 100)))
        Assert.Equal(1, ELS_getEvents(73, &H1234, 0, New String(dllChr(0), 100)))
        ef.Close()
    End Sub

    <Fact>
    Public Sub ShownEventsExportedAsQuotedCsv()
        StoreEvents(33, &H99, Evt(5, 1, &H7), Evt(198, 255, 2))
        Dim ef = EventsWindow(0)
        ef.show_Evt(33, &H99, "")
        ' The answerer types this path into the save dialog and then clicks Save.
        answerer.FileName = Path.Combine(dir, "ev.csv")
        Click(ef, "cmsEvents_ItemClicked", New ToolStripItemClickedEventArgs(ef.cmsEvents.Items(0)))
        WaitFor(ef.TimerMenuAction)
        ' The date is taken from the list, because the file repeats it exactly as shown.
        Dim d = ef.lvEventList.Items(0).SubItems(1).Text
        ' Lines one to three are the two titles and a blank line, followed by the quoted header.
        ' Rows are numbered 0001 and 0002, and the key gets a leading apostrophe. Event 198 writes
        ' <-> where the first row has an empty field.
        Assert.Equal({t(15) & ": 21.00000099", t(12) & ": 21.00000099", "", _
                      """" & t(601) & """;""" & t(600) & """;""" & t(602) & """;""" & t(14) & """;""" & t(603) & """;""" & t(604) & """", _
                      """0001"";""" & d & """;"""";""'01.00000007"";""" & t(249) & """;""""", _
                      """0002"";""" & d & """;"""";""'"";""" & t(442) & """;""<->"""}, File.ReadAllLines(answerer.FileName))
        ef.Close()
    End Sub

    <Fact>
    Public Sub ReadEventsStopsAtLicenceCheck()
        Dim ef = Forms.events1F
        ef.Show()
        ef.btnReadInEventsNow.PerformClick()
        Assert.Equal({"ELSmobile in DEMO-Mode without valid license number.!"}, answerer.Texts)
        ' No device list was stored by the stopped job.
        Assert.Equal(0, ELS_getEventsDeviceList(0, New String(dllChr(0), 50)))
        ' The buttons are usable again after the job stops.
        Assert.True(ef.btnReadInEventsNow.Enabled AndAlso ef.btnBack.Enabled)
        ef.Close()
        Assert.False(ef.Visible)
    End Sub

    <Fact>
    Public Sub AccessManagerEventsShowReaderKeyAndChannels()
        NewKey(5, 7, "Pan", "Peter", 0)
        StoreEvents(50, &H77, Evt(5, &H85, 7), Evt(5, &H41, &H99), Evt(212, &H13, &H1300000), Evt(0, 255, 0))
        Dim f As New events1F
        f.LoadForm()
        f.show_Evt(50, &H77, "")
        ' Byte &H85 shows reader 2 and key 05.00000007, which resolves to the stored name. Byte
        ' &H41 shows reader 1 and key 01.00000099.
        Assert.Equal({"2|Pan, Peter|" & t(249) & "|", "1|01.00000099|" & t(249) & "|", _
                      "||" & t(456) & "|" & t(195) & " [1]: " & t(196) & "; " & t(195) & " [2]: " & t(197) & "; " & t(195) & " [3]: " & t(198) & "; " & t(195) & " [4]: " & t(196) & "; ", _
                      "||" & t(244) & "|"}, EventRows(f))
        ' This is the stamp built by Evt, shown with three spaces between date and time.
        Assert.Equal("15.06.2021   13:45:30", f.lvEventList.Items(0).SubItems(1).Text)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub ProtectorEventsShowReaderSideAndTheirCodes()
        NewKey(5, 7, "Pan", "", 0)
        StoreEvents(77, &H77, Evt(5, &H45, 7), Evt(5, 3, 9), Evt(198, 0, &H102), Evt(236, 0, 1))
        StoreEvents(71, &H71, Evt(207, 5, &H12345678), Evt(5, 0, 0))
        Dim f As New events1F
        f.LoadForm()
        f.show_Evt(77, &H77, "")
        ' Byte &H45 with key 5.7 shows side B and "Pan", with no comma because the first name is
        ' empty. Byte 3 with number 9 shows side A and key 03.00000009.
        Assert.Equal({"B|Pan|" & t(249) & "|", "A|03.00000009|" & t(249) & "|", "||" & t(442) & "|<->", "||" & t(480) & "|" & t(525) & ": " & t(527)}, EventRows(f))
        f.show_Evt(71, &H71, "")
        ' an unknown key 00.00000000 is left blank
        Assert.Equal({"|05.12345678|FW-Update Rev.-Info(+): r13330|", "||" & t(249) & "|"}, EventRows(f))
        f.Dispose()
    End Sub
End Class
