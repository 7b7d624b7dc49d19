Imports Microsoft.Win32
Imports System.Reflection
Imports ELSdll
Imports ELSmobile53

' One-Button-Go, the system and service screens, the port settings and the radio link, through
' their handlers on a fresh database. In DEMO mode the device jobs end at the licence check or at
' "no stick": each test shows the message the job stops with and that nothing was written.
Public Class OneButtonGoSystemTests
    Inherits TempWorkingDir

    ' A device on the to-do list.
    Private Shared Sub ToDo(ByVal typ As Byte, ByVal sn As Integer)
        ELS_DBsetFlag(NewDevice(typ, sn, "Door"), 1)
    End Sub

    ' With other devices than ELS Pro the run asks first; Cancel ends it,
    ' No goes to infrared, where DEMO mode stops it. Run twice, as the user may: each run starts.
    <Fact>
    Public Sub OneButtonGoByInfraredStopsAtLicenceCheck()
        ToDo(&H15, &H1234)
        Dim m = Forms.mainF
        m.Show()
        Using b As New Boxes(DialogResult.Cancel, DialogResult.No)
            m.btnOneButtonGo.PerformClick()
            m.btnOneButtonGo.PerformClick()
            Assert.Equal({t(126) & vbNewLine & t(127), t(126) & vbNewLine & t(127), t(70)}, b.Texts)
        End Using
        ' the device is still to be programmed
        Assert.Equal({"15.00001234  Door"}, m.lstToDo.Items.Cast(Of String)())
        m.Close()
    End Sub

    ' Only ELS Pro devices: no question, straight to the radio, which finds no stick. With
    ' sound on, its start and stop sounds from the data folder play.
    <Fact>
    Public Sub OneButtonGoByRadioStopsAtMissingStick()
        ToDo(&H47, &H1234)
        For Each w In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.wav")
            File.Copy(w, WorkingDir & Path.GetFileName(w))
        Next
        Dim m = Forms.mainF
        m.Show()
        SOUND = True
        Using b As New Boxes()
            m.btnOneButtonGo.PerformClick()
            Assert.Equal({t(122)}, b.Texts)
        End Using
        SOUND = False
        Dim player = GetType(API_DECLARES).GetField("Player", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        Assert.Equal(WorkingDir & "OBGstop.wav", CType(player, Media.SoundPlayer).SoundLocation)
        Assert.Equal({"47.00001234  Door"}, m.lstToDo.Items.Cast(Of String)())
        m.Close()
    End Sub

    ' Every device job of the system and service screens stops at the
    ' licence check before any port is opened or report written.
    <Fact>
    Public Sub AuthorizeAndServiceReportStopAtLicenceCheck()
        ToDo(&H47, &H1234)
        Dim s As New systemF, v As New serviceF
        s.LoadForm()
        v.LoadForm()
        Using b As New Boxes()
            Click(s, "btnAuthElsp_Click")
            Click(s, "btnAuthProtector_Click")
            Click(s, "btnAuthELSPro_Click")
            Click(v, "btnServiceReport_Click")
            Click(v, "btnServiceAuth_Click")
            Dim demo = "ELSmobile in DEMO-Mode without valid license number.!"
            Assert.Equal({t(70), t(70), demo, demo, demo}, b.Texts)
        End Using
        Assert.Empty(Directory.GetFiles(dir, "*.txt"))
        s.Dispose()
        v.Dispose()
    End Sub

    ' The battery reset warning comes once; No clears the box again.
    <Fact>
    Public Sub BatteryResetWarnsOnce()
        BatteryResetInfoDone = False
        Dim v As New serviceF
        v.LoadForm()
        Using b As New Boxes(DialogResult.No)
            v.chkResetBattery.Checked = True
            Assert.False(v.chkResetBattery.Checked)
            v.chkResetBattery.Checked = True
            Assert.Single(b.Texts)
        End Using
        Assert.True(v.chkResetBattery.Checked)
        v.Dispose()
        BatteryResetInfoDone = False
    End Sub

    ' The wipe needs two Yes; then the database is empty and the program ends.
    <Fact>
    Public Sub CleanPdaNeedsTwoYesThenEndsTheProgram()
        ToDo(&H15, &H1234)
        Dim s = Forms.systemF
        Using b As New Boxes(DialogResult.Yes, DialogResult.No)
            Click(s, "btnCleanPda_Click")
        End Using
        Assert.Equal(1, DB_DeviceCount())
        AddHandler s.Shown, Sub() s.BeginInvoke(New MethodInvoker(Sub() s.btnCleanPda.PerformClick()))
        Dim m = Forms.mainF
        m.Show()
        Using b As New Boxes(DialogResult.Yes, DialogResult.Yes)
            m.btnSystem.PerformClick()
            Assert.Equal({t(143), t(511), t(20)}, b.Texts)
        End Using
        Assert.True(Unloading)
        Assert.True(m.IsDisposed)
        Assert.True(Forms.splashF.Visible)
        Assert.Equal(0, DB_DeviceCount())
        Unloading = False
    End Sub

    ' Backup to a file, then restore it over a changed database.
    <Fact>
    Public Sub BackupThenRestore()
        ToDo(&H15, &H1234)
        Dim s As New systemF
        s.LoadForm()
        Using b As New Boxes()
            Click(s, "btnBackUp_Click")
            Assert.Equal({t(20)}, b.Texts)
        End Using
        Assert.True(File.Exists(WorkingDir & "test.db"))
        ToDo(&H15, &H5678)
        Assert.Equal(2, DB_DeviceCount())
        Using b As New Boxes()
            Click(s, "btnRestore_Click")
        End Using
        Assert.Equal(1, DB_DeviceCount())
        Assert.Equal(DialogResult.OK, s.DialogResult)
        Assert.True(Unloading)
        Unloading = False
        s.Dispose()
    End Sub

    ' The port settings in the registry become the ports; a bad TLPORTADDR gives the default.
    <Fact>
    Public Sub PortSettingsFromRegistry()
        Const KEY As String = "Software\ExampleVendor\ELSmobile"
        Dim names = {"ACTISYS_COMPORT", "TLPORT", "TLPORTADDR", "PC_COMPORT", "PC_COMPORTADDR"}
        Dim vals = {"COM3:", "COM5:", "35.0000ABCD", "IR", "COM4"}
        Dim old = names.Select(Function(n) readReg(n)).ToArray()
        Registry.CurrentUser.CreateSubKey(KEY).Close()
        Try
            For i = 0 To 4
                addReg(names(i), vals(i))
            Next
            regenerateComPortsINVISIBLE()
            Assert.Equal({3, 5, &H35, &HABCD, 4}, {CInt(ActisysComPort), CInt(TLPort), CInt(TLPortType), TLPortID, PCcomPort})
            Assert.True(PCINFRARED)
            addReg("TLPORTADDR", "35-0000ABCD")
            regenerateComPortsINVISIBLE()
            Assert.Equal({53, -1}, {CInt(TLPortType), TLPortID})
        Finally
            Using k = Registry.CurrentUser.OpenSubKey(KEY, True)
                For i = 0 To 4
                    If old(i) = "" Then k.DeleteValue(names(i), False) Else k.SetValue(names(i), old(i))
                Next
            End Using
            regenerateComPortsINVISIBLE()
        End Try
    End Sub

    ' The link is set up without DlgMF.dat; a radio send without stick ends in error 200,
    ' a device type other than 47 in error 5, and the link is free again after each. In debug
    ' mode the command sent shows in the debug window.
    <Fact>
    Public Sub RadioSendWithoutStick()
        Assert.True(Create_DomCom())
        DC_Initialize()
        Dim ret As String = "x"
        DO_DEBUGMODE = True
        Using b As New Boxes()
            Assert.False(Send_DomCom("47", "00001234", "Door", DC_CMD_GETVERSION, -1, ret))
            Assert.False(Send_DomCom("15", "00001234", "Door", DC_CMD_GETVERSION, -1, ret))
            Assert.Equal(2, b.Texts.Count)
            Assert.StartsWith(using2S("Error # in #", 200, "domcom.Send_DomCom"), b.Texts(0))
            Assert.Contains(t(122), b.Texts(0))
            Assert.Contains("Unknown device type: 15.!", b.Texts(1))
        End Using
        DO_DEBUGMODE = False
        Dim lv = Forms.debugvlistF.lvDebug
        Assert.Equal({StringS("-", 150), "Command: Q .........."}, Enumerable.Range(0, lv.VirtualListSize).Select(Function(i) lv.Items(i).SubItems(1).Text))
        Assert.Equal("", ret)
        Assert.False(DC_Busy)
    End Sub
End Class
