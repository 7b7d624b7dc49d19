''' <summary>
''' The start window. It opens the screens that no other form opens, shows the to-do list (the
''' devices carrying DB flag 1) and the 32 holiday slots.
''' </summary>
Partial Friend Class mainF

    Private FormLoaded As Boolean

    Public Sub LoadForm()
        If FormLoaded Then Exit Sub
        FormLoaded = True

        Me.Text = Format2(AppTitle, t(txtManagement))
        lblTitle.Text = AppTitle
        btnOneButtonGo.Text = t(txtOneButtonGo)
        btnDevices.Text = t(txtDevices)
        btnTransponders.Text = t(txtTransponders)
        btnEvents.Text = t(txtEvents)
        btnHolidays.Text = t(txtHolidays)
        btnSystem.Text = t(txtSystem)
        btnExit.Text = t(txtExit)
        LAB_ToDo.Text = t(txtNewData)
        LAB_Holidays.Text = t(txtHolidays)
        show_ToDo()
        show_Holidays()
    End Sub

    ''' <summary>
    ''' Lists the devices flagged for programming. devicesF sets and clears the flag and then sets
    ''' ReloadToDoList; a completed One-Button-Go clears it and calls this itself.
    ''' </summary>
    Public Sub show_ToDo()
        Dim typ As Byte
        Dim sn As Integer
        Dim desc As String = New String(dllChr(0), 41)
        Dim key As String = New String(dllChr(0), 21)

        lstToDo.Items.Clear()
        For i As Integer = 0 To 199
            If ELS_DBgetELSdevice(i, typ, sn, desc, key) = 1 AndAlso ELS_DBreadFlag(i, 1) Then
                lstToDo.Items.Add(hex0(typ, 2) & "." & hex0(sn, 8) & "  " & RTrim(Mid(desc, 1, 40)))
            End If
        Next
        ReloadToDoList = False
    End Sub

    ' One line per holiday slot, shown as slot + 1 like editholidaysF's title.
    Private Sub show_Holidays()
        Dim d, m, c, y As Byte
        Dim sel As Integer = lstHolidays.SelectedIndex

        lstHolidays.Items.Clear()
        For i As Integer = 0 To 31
            If ELS_DBreadHol(i, d, m, c, y) = 1 Then
                lstHolidays.Items.Add(CStr(i + 1) & ": " & str0(d, 2) & "." & str0(m, 2) & "." & CStr(2000 + y))
            Else
                lstHolidays.Items.Add(CStr(i + 1) & ": -")
            End If
        Next
        lstHolidays.SelectedIndex = sel
    End Sub

    Private Sub btnOneButtonGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOneButtonGo.Click
        ' The automated run does every step; its Shown handler refreshes the to-do list.
        PROGRAM_TIMEANDDATE = True
        PROGRAM_TIMEZONES = True
        PROGRAM_HOLIDAYS = True
        PROGRAM_VACATIONS = True
        PROGRAM_SPS = True
        PROGRAM_TRANSPONDERS = True
        READ_EVENTS = True
        onebuttongoF.LoadForm()
        onebuttongoF.ShowDialog()
        onebuttongoF.Dispose() ' a fresh form next time: Mono raises Shown only once for a form closed in its Shown
    End Sub

    Private Sub btnDevices_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDevices.Click
        devicesF.LoadForm()
        devicesF.ShowDialog()
        If ReloadToDoList Then show_ToDo()
    End Sub

    Private Sub btnTransponders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTransponders.Click
        transpondersF.LoadForm()
        transpondersF.ShowDialog()
    End Sub

    Private Sub btnEvents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEvents.Click
        events1F.LoadForm()
        events1F.SET_EVT_NeedsUpdate(True)
        events1F.ShowDialog()
    End Sub

    ' Opens the chosen slot, the first one when none is chosen.
    Private Sub btnHolidays_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHolidays.Click, lstHolidays.DoubleClick
        If lstHolidays.SelectedIndex < 0 Then lstHolidays.SelectedIndex = 0
        editholidaysF.LoadForm()
        editholidaysF.set_date(CByte(lstHolidays.SelectedIndex))
        editholidaysF.ShowDialog()
        show_Holidays()
    End Sub

    ''' <summary>
    ''' Backup, restore and wipe close the database and set Unloading; the program then ends.
    ''' </summary>
    Private Sub btnSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSystem.Click
        systemF.LoadForm()
        systemF.ShowDialog()
        If Unloading Then Me.Close()
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        Me.Close()
    End Sub

    Private Sub mainF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub
End Class
