''' <summary>
''' Shows debug messages in a virtual ListView backed by a fixed ring of preallocated items, whose
''' size is read from settings when the form loads. AddDebug picks a colour and passes each message
''' to AddDebug2. AddDebug2 fills the ring and, once it is full, overwrites the oldest slot and
''' advances ptr. RetrieveVirtualItem maps display rows through ptr, so row 0 is always the oldest
''' entry. A 400 ms timer ends a burst of messages after 2000 ms of quiet: it ends any BeginUpdate,
''' refreshes the list and shows how long the burst lasted. Ctrl+A, Ctrl+C and Ctrl+Insert copy
''' entries to the clipboard in display order.
''' </summary>
Public Class debugvlistF
    Private WithEvents stopTimer1 As Timer
    ''' <summary>
    ''' Ring of MaxItems items, allocated once in Load; each item already carries a second text, so
    ''' SubItems(1) can be written directly.
    ''' </summary>
    Private itmX() As ListViewItem
    ''' <summary>
    ''' cnt counts every message ever added and keeps growing past MaxItems; ptr is the slot of the
    ''' oldest entry once the ring is full and stays 0 before that; ticks1 and ticks2 hold the tick
    ''' counts of the first and latest message of the current burst.
    ''' </summary>
    Private MaxItems, ptr, cnt, ticks1, ticks2 As Integer
    ''' <summary>
    ''' stopTimerActive stays True from the first message of a burst until the timer tick ends it;
    ''' lvUpdateActive records that BeginUpdate was called, so EndUpdate is called only once.
    ''' </summary>
    Private stopTimerActive, lvUpdateActive As Boolean
    Public Sub Unload()
        Close()
    End Sub
    Public Sub AddDebug(ByVal txt As String)
        'wird aufgerufen von objectexplorer (OP_ADDDEBUG)


        Dim col As Color
        'autolog?
        If Not lvDebug.Tag Is Nothing Then
            ' The tag holds an ARGB integer that applies to one message only; it is cleared
            ' afterwards, so later messages fall back to the list's fore colour.
            col = Color.FromArgb(CType(lvDebug.Tag, Integer))
            AddDebug2(txt, col)
            'reset tag to empty
            lvDebug.Tag = Nothing
        Else
            col = lvDebug.ForeColor
            AddDebug2(txt, col)
        End If
    End Sub
    Private Sub AddDebug2(ByVal txt As String, ByVal SelCol As Color)

        Dim SelIndex As Integer

        cnt = cnt + 1

        ' While cnt <= MaxItems the slots fill in order and the virtual size grows with them; for
        ' example, the third message goes to itmX(2) and sets VirtualListSize to 3.
        If cnt <= MaxItems Then
            itmX(cnt - 1).Text = Format(Now, "dd.MM.yyyy  HH:mm:ss") & "." & str0(Now.Millisecond, 3, False)
            itmX(cnt - 1).SubItems(1).Text = txt
            itmX(cnt - 1).ForeColor = SelCol
            ' During LoopActive, drawing is suspended once per burst; the matching EndUpdate
            ' happens in stopTimer1_Tick.
            If LoopActive AndAlso Not lvUpdateActive Then
                lvDebug.BeginUpdate()
                lvUpdateActive = True
            End If
            Try
                lvDebug.VirtualListSize = cnt
            Catch ex As Exception
            End Try
        Else
            'zyklischer Verteiler
            itmX(ptr).Text = Format(Now, "dd.MM.yyyy  HH:mm:ss") & "." & str0(Now.Millisecond, 3, False)
            itmX(ptr).SubItems(1).Text = txt
            itmX(ptr).ForeColor = SelCol
            'erste Zeile := neue Zeile
            ptr = ptr + 1
            ' With MaxItems 5000, message 5001 overwrites itmX(0) and leaves ptr at 1; ptr reaches
            ' MaxItems only after a full lap and then returns to 0.
            If ptr = MaxItems Then
                ptr = 0
            End If

        End If
        tssl2.Text = cnt
        tssl3.Text = ""
        ' Each message restarts the 2000 ms quiet period and updates ticks2; only the first
        ' message of a burst records ticks1 and starts the 400 ms polling timer.
        If stopTimerActive Then
            ticks2 = Get_TickCount()
            stopTimer(2000, 1)
        Else
            ticks1 = Get_TickCount()
            ticks2 = ticks1
            stopTimer(2000, 1)
            stopTimer1.Interval = 400
            stopTimer1.Start()
            stopTimerActive = True
        End If
        ' Once the ring is full the virtual size no longer changes, so outside LoopActive the list
        ' is refreshed explicitly to show the rotated rows.
        If Not LoopActive Then
            If cnt > MaxItems Then
                lvDebug.Refresh()
            End If
        End If
        ' The newest entry is always the last display row: cnt-1 while filling and MaxItems-1
        ' afterwards.
        If cnt < MaxItems Then
            SelIndex = cnt - 1
        Else
            SelIndex = MaxItems - 1
        End If

        'NEU 13.11.2007
        lvDebug.Items(SelIndex).EnsureVisible()
        lvDebug.Items(SelIndex).Focused = True

    End Sub
    ''' <summary>
    ''' Sorting is refused because row order comes from ptr in RetrieveVirtualItem, not from the
    ''' item contents.
    ''' </summary>
    Private Sub lvDebug_ColumnClickX(ByRef SortOk As Boolean) Handles lvDebug.ColumnClickX
        'blockieren
        Beep()
        SortOk = False
    End Sub
    Private Sub lvDebug_RetrieveVirtualItem(ByVal sender As Object, ByVal e As System.Windows.Forms.RetrieveVirtualItemEventArgs) Handles lvDebug.RetrieveVirtualItem
        Dim idx As Integer
        ' Display row e.ItemIndex is shifted by ptr so that row 0 is the oldest; with MaxItems
        ' 5000 and ptr 3, row 0 reads itmX(3) and row 4997 wraps to itmX(0).
        idx = e.ItemIndex + ptr
        If idx >= MaxItems Then
            idx = idx - MaxItems
        End If
        e.Item = itmX(idx)
    End Sub
    Private Sub debugvlistF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.Control Then
            'copy to clipboard
            If e.KeyCode = Keys.A Then
                Dim start, ende, start2, ende2 As Integer
                If MsgBox1("Alle Debug-Einträge in die Zwischenablage kopieren.?", vbQuestion Or vbYesNo, "") <> vbYes Then
                    Exit Sub
                End If
                ' While this busy cursor is set, FormClosing refuses to close the form.
                Me.Cursor = Cursors.AppStarting
                DoEvents()

                ' Once wrapped, the older part runs from ptr to the end and the newer part from 0
                ' to ptr-1, so two loops copy in display order; before that only slots 0 to cnt-1
                ' are used.
                If cnt > MaxItems Then
                    start = ptr : ende = MaxItems - 1 : start2 = 0 : ende2 = ptr - 1
                Else
                    start = 0 : ende = cnt - 1
                End If
                'StringBuilder instead of & (Concatenation)
                Dim sb As New Text.StringBuilder()
                Dim i As Integer
                For i = start To ende
                    sb.AppendLine(itmX(i).Text & vbTab & itmX(i).SubItems(1).Text)
                Next
                If cnt > MaxItems Then
                    For i = start2 To ende2
                        sb.AppendLine(itmX(i).Text & vbTab & itmX(i).SubItems(1).Text)
                    Next
                End If

                Try
                    Clipboard.Clear()
                    Clipboard.SetText(sb.ToString)
                Catch myException As Exception
                    MsgBox1(myException.Message, MsgBoxStyle.Exclamation, "")
                End Try
                Me.Cursor = Cursors.Default

            ElseIf (e.KeyCode = Keys.C) OrElse (e.KeyCode = Keys.Insert) Then
                Dim start, ende, start2, ende2 As Integer
                If MsgBox1("Alle selektierten Debug-Einträge in die Zwischenablage kopieren.?", vbQuestion Or vbYesNo, "") <> vbYes Then
                    Exit Sub
                End If
                Me.Cursor = Cursors.AppStarting
                DoEvents()

                If cnt > MaxItems Then
                    start = ptr : ende = MaxItems - 1 : start2 = 0 : ende2 = ptr - 1
                Else
                    start = 0 : ende = cnt - 1
                End If
                'StringBuilder instead of & (Concatenation)
                Dim sb As New Text.StringBuilder()
                Dim i As Integer
                For i = start To ende
                    ' Converts slot i back to its display row, the inverse of RetrieveVirtualItem;
                    ' with MaxItems 5000 and ptr 3, slot 3 is row 0 and slot 2 is row 4999.
                    If lvDebug.SelectedIndices.Contains((i - ptr + MaxItems) Mod MaxItems) Then
                        sb.AppendLine(itmX(i).Text & vbTab & itmX(i).SubItems(1).Text)
                    End If
                Next
                If cnt > MaxItems Then
                    For i = start2 To ende2
                        If lvDebug.SelectedIndices.Contains((i - ptr + MaxItems) Mod MaxItems) Then
                            sb.AppendLine(itmX(i).Text & vbTab & itmX(i).SubItems(1).Text)
                        End If
                    Next
                End If

                Try
                    Clipboard.Clear()
                    Clipboard.SetText(sb.ToString)
                Catch myException As Exception
                    MsgBox1(myException.Message, MsgBoxStyle.Exclamation, "")
                End Try
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub
    Private Sub debugvlistF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        'sonst wird zuviel angezeigt
        Me.BringToFront()
    End Sub
    Private Sub debugvlistF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim str() As String
        Dim i As Integer

        LoadFormSettings(Me)

        ' Form settings are applied on every load, but the ring and columns are built only while
        ' debugvlistF_loaded is False; Disposed resets it.
        If debugvlistF_loaded Then Exit Sub

        Me.Text = "Debug window"
        Me.Left = 0
        Me.Top = 0

        i = valI(GetSetting(AppTitle, "Settings", Name & "_MaxItems", "5000"))
        'select 5000 *, 10000, 25000, 50000, 100000
        Select Case i
            Case 5000, 10000, 25000, 50000, 100000
                MaxItems = i
            Case Else
                MaxItems = 5000
        End Select
        '=====================================================
        tsddb1.Text = "Max items"
        tssl1.Text = MaxItems
        tssl2.Text = cnt
        tssl3.Text = ""

        ReDim itmX(MaxItems - 1)
        'Suboptimal , SubItems: 1
        str = {"01.01.2000  00:00:00.000", "---------------------------------------------"}
        ' Every slot is filled here, so AddDebug2 and RetrieveVirtualItem never meet a Nothing
        ' item.
        For i = 0 To MaxItems - 1
            itmX(i) = New ListViewItem(str)
        Next i

        '=====================================================
        lvDebug.AllowDetectSubItem = False
        ' The size is set to 0 before switching to virtual mode, so no row is requested before the
        ' first message arrives.
        lvDebug.VirtualListSize = 0
        lvDebug.VirtualMode = True

        'set columns
        lvDebug.Columns.Add("Timestamp", 140)

        lvDebug.Columns.Add("Debug message ...", 300)
        lvDebug.FitColumnWidth0(1, 300) '1/w,300

        stopTimer1 = New Timer

        debugvlistF_loaded = True
    End Sub
    Private Sub debugvlistF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.Cursor <> Cursors.Default Then
            Beep()
            e.Cancel = True
            Exit Sub
        End If
        SaveFormSettings(Me)
    End Sub
    Private Sub debugvlistF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        debugvlistF_loaded = False
        'Timer ist nicht in components, daher hier stoppen und freigeben
        If stopTimer1 IsNot Nothing Then
            stopTimer1.Stop()
            stopTimer1.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' The chosen size is only saved and the form closed; it takes effect when the form loads again
    ''' and reallocates the ring. tsmi1 gives 5000.
    ''' </summary>
    Private Sub tsmiX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmi1.Click, tsmi2.Click, tsmi3.Click, tsmi4.Click, tsmi5.Click
        Dim tsmi As ToolStripMenuItem
        Dim l As Integer

        tsmi = CType(sender, ToolStripMenuItem)
        Select Case tsmi.Name
            Case tsmi2.Name
                l = 10000
            Case tsmi3.Name
                l = 25000
            Case tsmi4.Name
                l = 50000
            Case tsmi5.Name
                l = 100000
            Case Else
                l = 5000
        End Select

        tssl3.Text = "Debug window needs to restart ..."
        Pause(800)
        SaveSetting(AppTitle, "Settings", Name & "_MaxItems", l)
        Close()
    End Sub
    ''' <summary>
    ''' Mode 1 records the start tick and the interval. Mode 2 returns True when the interval has
    ''' passed, or when the tick count is below the start, as after a wraparound; otherwise it
    ''' returns the default False. Once mode 2 has returned True it also clears the interval, so it
    ''' keeps returning True until mode 1 runs again.
    ''' </summary>
    Private Function stopTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim ticks_now As Integer
        Static ticks_start As Integer
        Static waitInterval As Integer

        Select Case mode
            Case 1
                'init values
                ticks_start = Get_TickCount()
                waitInterval = msec
            Case 2
                ticks_now = Get_TickCount()
                If ticks_start > ticks_now Or (ticks_now - ticks_start) >= waitInterval Then
                    waitInterval = 0
                    Return True
                End If
        End Select
    End Function
    ''' <summary>
    ''' Runs every 400 ms during a burst and returns early until 2000 ms have passed without a new
    ''' message. It then stops polling, shows the time from the first to the last message of the
    ''' burst, ends a pending BeginUpdate and redraws.
    ''' </summary>
    Private Sub stopTimer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles stopTimer1.Tick
        If Not stopTimer(0, 2) Then Exit Sub

        stopTimer1.Enabled = False
        stopTimerActive = False
        tssl3.Text = (ticks2 - ticks1) & " ms"
        ticks1 = 0
        ticks2 = 0
        If lvUpdateActive Then
            lvDebug.EndUpdate()
            lvUpdateActive = False
        End If
        lvDebug.Refresh()
    End Sub
End Class
