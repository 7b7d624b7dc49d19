' A system-maintenance dialog with buttons that authorize the device against external units over
' an infrared port, back up or restore the local database file, and reset that database to
' defaults. LoadForm fills every caption from the t() text table once, guarded by FormLoaded,
' which Disposed clears. The AuthRunning flag is shared by the three authorization handlers so
' that a click made while one is running is ignored, and each of their return paths clears it.
' Backup, restore and reset each close the database, set Unloading and return DialogResult.OK to
' whoever opened the dialog.
Imports System.ComponentModel
Imports System.Windows.Forms

Friend Class systemF
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Set on the first Shown event and cleared by btnBack_Click, so that FormClosing runs the back
	''' logic only for a form that has been shown and is not already closing.
	''' </summary>
	Dim FormShown As Boolean
	Dim FormLoaded As Boolean
    Dim AuthRunning As Boolean

    Private FrmMousePtr As Integer
    ''' <summary>
    ''' Maps the cursor codes 0, 11 and 13 to the default, wait and app-starting cursors, and raises
    ''' error 5 for any other code. It copies the cursor to each direct child control, ignoring any
    ''' failure, and then calls Pause(20).
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal Value As Integer)
            FrmMousePtr = Value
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
                Dim c As System.Windows.Forms.Control
                For Each c In Me.Controls
                    c.Cursor = Me.Cursor
                Next
            Catch
            End Try
            Pause(20)
        End Set
    End Property

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Clearing the flag before setting DialogResult matters: setting DialogResult closes the
        ' modal dialog and raises FormClosing, which then stops at its guard instead of calling
        ' this method again.
        Me.FormShown = False
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub systemF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub

    Private Sub systemF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If FormShown Then Exit Sub
        Me.FormShown = True
    End Sub

    Private Sub systemF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A close made from the window itself while the form is shown is routed through the back
        ' button, so the dialog still returns OK.
        If Not FormShown Then Exit Sub
        btnBack_Click(btnBack, New System.EventArgs())
    End Sub

    Private Sub systemF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        FormLoaded = False
    End Sub


	Sub LoadForm()
        ' Captions are assigned only once per form instance. Disposed resets the flag so that a
        ' new instance fills them again.
        If FormLoaded = True Then Exit Sub
        FormLoaded = True

        DoEvents()
		Me.Text = Format2(AppTitle, t(17))
		btnBack.Text = t(18)
        LAB_Title.Text = t(17)
        btnAuthELSP.Text = t(136)
        btnAuthProtector.Text = t(137)
        btnCleanPda.Text = t(139)
        btnBackUp.Text = t(140)
        btnRestore.Text = t(141)
        btnAuthELSPro.Text = t(138)
        btnTestProtector.Text = t(518)
	End Sub

    Private Sub btnAuthElsp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuthELSP.Click
        Dim Cycles As Byte

        ' Blocks re-entry while an authorization is in progress. The same flag is checked by the
        ' other two authorization buttons.
        If AuthRunning Then Exit Sub
        AuthRunning = True

        Call PDA_suspendPCclient()

        If DEMO_MODE Then
            PDA_log("AUT: [!]PDA has no valid serial [0094]")
            MsgBox1(t(70), MsgBoxStyle.Critical, "[!]")
            AuthRunning = False
            Exit Sub
        End If

        ' Any port left open is closed before the port is opened on ActisysComPort.
        Call domComDll_closeIr()
        Call domComDll_openIr(ActisysComPort)

        If domComDll_isIrPortOpen() = 0 Then
            PDA_log("AUTH: [!]Infrared port not open! [0095]")
            PDA_log("AUTH: [!]READ-IN aborted! [0096]")
            MsgBox1(t(71), MsgBoxStyle.Critical, "[!]")
            Call domComDll_closeIr()
            AuthRunning = False
            Exit Sub
        End If

        Dim Ready As Boolean

        ' Each round makes five authorize calls, 500 ms apart, and then asks the user. Yes ends
        ' the loop. No leads to a Retry/Cancel prompt, where Cancel ends the loop and Retry runs
        ' another round. For example, Retry once and then Yes makes ten calls.
        Do
            For Cycles = 1 To 5
                Call ELS_P_PDAauthorize()
                Sleep(500)
            Next Cycles

            If MsgBox1(t(148), MsgBoxStyle.YesNo, "[?]") = vbNo Then
                If MsgBox1(t(147), MsgBoxStyle.RetryCancel, "[?]") = vbCancel Then
                    Ready = True
                End If
            Else
                Ready = True
            End If
        Loop Until Ready = True
        ' Reached only after the user has ended the loop, so the port is closed whichever answer
        ' ended it.
        Call domComDll_closeIr()
        AuthRunning = False
    End Sub

    Private Sub btnAuthProtector_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuthProtector.Click

        If AuthRunning Then Exit Sub
        AuthRunning = True

        Call PDA_suspendPCclient()

        If DEMO_MODE Then
            PDA_log("AUT: [!]PDA has no valid serial [0094]")
            MsgBox1(t(70), MsgBoxStyle.Critical, "[!]")
            AuthRunning = False
            Exit Sub
        End If

        Call domComDll_closeIr()
        prepare_Communication(ActisysComPort)
        If domComDll_isIrPortOpen() = 0 Then
            PDA_log("AUTH: [!]Infrared port not open! [0095]")
            PDA_log("AUTH: [!]READ-IN aborted! [0096]")
            MsgBox1(t(71), MsgBoxStyle.Critical, "[!]")
            Call domComDll_closeIr()
            AuthRunning = False
            Exit Sub
        End If

        With statusF
            .PowerOn()
            .AddMsg(t(104))
            .AddMsg(t(73))
            .Refresh()
        End With

        ' The connect call is made a second time only if the first returns 0. The handler aborts
        ' only when both attempts return 0, closing the port and the status window first.
        If PROTECTOR_Connect() = 0 Then
            If PROTECTOR_Connect() = 0 Then
                domComDll_closeIr()
                statusF.PowerOff()
                MsgBox1(t(506), MsgBoxStyle.Exclamation, "")
                AuthRunning = False
                Exit Sub
            End If
        End If

        ' Only a positive return counts as success. A zero or negative return shows the same
        ' failure message, t(506), as a failed connect.
        If PROTECTOR_PDAauthorize() > 0 Then
            statusF.PowerOff()
            MsgBox1(t(507), MsgBoxStyle.OkOnly, "")
        Else
            statusF.PowerOff()
            MsgBox1(t(506), MsgBoxStyle.Exclamation, "")
        End If

        domComDll_closeIr()
        AuthRunning = False
    End Sub

    Private Sub btnAuthELSPro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAuthELSPro.Click

        If AuthRunning Then Exit Sub
        AuthRunning = True

        Call PDA_suspendPCclient()

        If DEMO_MODE Then
            Dim TXT As String
            ' This message is chosen by LG_GR between two fixed strings rather than taken from the
            ' t() table.
            If LG_GR Then
                TXT = "ELSmobile im DEMO-Modus ohne gültige Lizenznummer.!"
            Else
                TXT = "ELSmobile in DEMO-Mode without valid license number.!"
            End If
            MsgBox1(TXT, MsgBoxStyle.Exclamation, "")
        Else
            Read_ELSPro_AuthentData()
        End If

        AuthRunning = False
    End Sub

    Private Sub Read_ELSPro_AuthentData()
        Dim DeviceName As String
        Dim DevSnr As String
        Dim DevType As String
        Dim DeviceDesc As String

        Dim GotNoAnswer As Boolean

        DeviceName = "ELS Pro"
        DevSnr = StringS("0", 24)

        DeviceDesc = ""

        ' Cancelling the information box returns before the wait cursor is set, so there is no
        ' cursor state to restore.
        If MsgBox1(MasterCardInfo(), vbOKCancel, "") <> vbOK Then Exit Sub

        MousePointer = 11

        If Handle_DeviceBroadcast4("47", "FFFFFFFF", DevSnr, True) Then
            ' The combined field is split by position: its first two characters are the device
            ' type and everything from the third character on is the serial. For example, "0A1234"
            ' gives type "0A" and serial "1234".
            DevType = Mid(xBroadcastData._02_DEVICE_TYP_SNR, 1, 2)
            DevSnr = Mid(xBroadcastData._02_DEVICE_TYP_SNR, 3) 'hex serial number stream

            ELSPro_Authenticate(DevType, DevSnr, DeviceName, GotNoAnswer)
        End If
        ' The default cursor is restored whether or not the broadcast succeeded.
        MousePointer = 0
    End Sub

    Private Sub btnBackUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackUp.Click
        Dim i As Integer

        ' A name is filled in only on the first use. Later uses keep the path the user chose last.
        If SaveFileDialog1.FileName.Equals("") Then
            SaveFileDialog1.FileName = WorkingDir & "test.db"
        End If

        i = SaveFileDialog1.ShowDialog()

        If i = Windows.Forms.DialogResult.OK Then
            MousePointer = 11
            splashF.Show()
            splashF.Refresh()
            ' The database is closed before the copy so that the file is not held open while it is
            ' read. It is not reopened here, and the dialog returns with Unloading set.
            DLL_CloseDatabase()
            System.IO.File.Copy(WorkingDir & "ELSmobile.db", SaveFileDialog1.FileName, True)
            MousePointer = 0
            Unloading = True
            MsgBox1(t(20), MsgBoxStyle.Information, "[!]")
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim i As Integer

        If OpenFileDialog1.FileName.Equals("") Then
            OpenFileDialog1.FileName = WorkingDir & "test.db"
        End If

        i = OpenFileDialog1.ShowDialog()

        If i = Windows.Forms.DialogResult.OK Then
            MousePointer = 11
            splashF.Show()
            splashF.Refresh()
            DLL_CloseDatabase()
            ' The third argument allows the copy to overwrite the live database file with the
            ' chosen one.
            System.IO.File.Copy(OpenFileDialog1.FileName, WorkingDir & "ELSmobile.db", True)
            MousePointer = 0
            Unloading = True
            MsgBox1(t(20), MsgBoxStyle.Information, "[!]")
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub btnCleanPda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCleanPda.Click

        Dim Antwort As Integer

        Antwort = MsgBox1(t(143), MsgBoxStyle.YesNo, "[?]")

        If Antwort = MsgBoxResult.Yes Then
            ' The second confirmation is asked only after a Yes to the first. A No to the first
            ' leaves Antwort as No, so the reset below is skipped.
            Antwort = MsgBox1(t(511), MsgBoxStyle.YesNo, "[?]")
        End If

        If Antwort = MsgBoxResult.Yes Then
            MousePointer = 11
            Pause(20)
            Call DB_resetDBToDefault()
            ' The version value is written right after the reset and before the database is
            ' closed.
            Call DB_SetVersion(83)
            MsgBox1(t(20), MsgBoxStyle.Information, "[!]")
            splashF.Show()
            splashF.Refresh()
            DLL_CloseDatabase()
            MousePointer = 0
            Unloading = True
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

End Class
