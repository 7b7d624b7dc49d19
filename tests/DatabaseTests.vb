Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports ELSdll
Imports ELSmobile53

' The program's database jobs on an ELSmobile.db in a temporary WorkingDir (the current directory).
Public Class DatabaseTests
    Inherits TempWorkingDir

    <Fact>
    Public Sub DemoDataPassesTheDatabaseCheck()
        create_demo_data()
        Assert.Equal(13, DB_DeviceCount())
        Assert.True(Check_Database())
        ' slot 3 is the AccessManager 36 with its key of 20 x 255; slot 0 the ELS-P (3, 1)
        Dim typ As Byte, sn As Integer, name As String = New String(dllChr(0), 41), key As String = New String(dllChr(0), 21)
        Assert.Equal(1, ELS_DBgetELSdevice(3, typ, sn, name, key))
        Assert.Equal("ELS AccessManager 36", RTrim(Mid(name, 1, 40)))
        Assert.Equal(New String(dllChr(255), 20) & dllChr(0), key)
        ELS_DBgetELSdevice(0, typ, sn, name, key)
        Assert.Equal({3, 1}, {dllMID(key, 1), dllMID(key, 2)})
        ' a second start adds nothing
        create_demo_data()
        Assert.Equal(13, DB_DeviceCount())
    End Sub

    <Fact>
    Public Sub EditDevicesSavesNameKeyAndAccess()
        create_demo_data()
        Dim f As New editDevicesF
        f.LoadForm()
        f.set_devID2edit(7) ' the Protector (type 73)
        Assert.True(f.LST_NoAccess.Items.Count > 0)
        Dim trd As Integer = VB6.GetItemData(f.LST_NoAccess, 0)
        f.LST_NoAccess.SetSelected(0, True)
        Click(f, "BUT_Add_Click")
        f.TXT_Description.Text = "Front door"
        f.CMB_CouplingTime.SelectedIndex = 2
        Dim coupling As Integer = VB6.GetItemData(f.CMB_CouplingTime, 2)
        Click(f, "BUT_Save_Click")
        f.Dispose()
        DLL_CloseDatabase()

        Dim g As New editDevicesF
        g.LoadForm()
        g.set_devID2edit(7)
        Assert.Equal("Front door", g.TXT_Description.Text)
        Assert.Equal(1, g.LST_Access.Items.Count)
        Assert.Equal(trd, VB6.GetItemData(g.LST_Access, 0))
        Assert.Equal(2, g.CMB_CouplingTime.SelectedIndex)
        Dim typ As Byte, sn As Integer, name As String = New String(dllChr(0), 41), key As String = New String(dllChr(0), 21)
        ELS_DBgetELSdevice(7, typ, sn, name, key)
        Assert.Equal(coupling, dllMID(key, 10))
        Dim tz, b1, b2, b3 As Byte
        Assert.Equal(1, ELS_DBreadLOC(7, trd, tz, b1, b2, b3))
        Assert.Equal(32, CInt(tz))
        ' the transponder keeps its key (valid 01.01.2010 - 31.12.2020)
        Dim n1 As String = New String(dllChr(0), 21), n2 As String = n1, tkey As String = n1, ttyp As Byte, tnum As Integer
        Assert.Equal(1, ELS_DBgetTransponder(trd, ttyp, tnum, n1, n2, tkey))
        Assert.Equal({1, 1, 10, 31, 12, 20}, {dllMID(tkey, 1), dllMID(tkey, 2), dllMID(tkey, 3), dllMID(tkey, 6), dllMID(tkey, 7), dllMID(tkey, 8)})
        ' moved back to "no access" and saved, the access record goes
        g.LST_Access.SetSelected(0, True)
        Click(g, "BUT_Remove_Click")
        Click(g, "BUT_Save_Click")
        g.Dispose()
        Assert.Equal(0, ELS_DBreadLOC(7, trd, tz, b1, b2, b3))
    End Sub

    <Fact>
    Public Sub HolidaySetAndDeleted()
        Dim f As New editholidaysF
        f.set_date(4)
        f.DateTimePicker1.Value = New Date(2031, 5, 17)
        Click(f, "BUT_Set_Click")
        DLL_CloseDatabase()
        f.set_date(4)
        Assert.Equal(New Date(2031, 5, 17), f.DateTimePicker1.Value.Date)
        Click(f, "BUT_Del_Click")
        f.set_date(4)
        Assert.Equal(Now.Date, f.DateTimePicker1.Value.Date)
        f.Dispose()
    End Sub

    <Fact>
    Public Sub EventsStoredAsEvents1FAreListed()
        ' two ELS Pro records stored as events1F's Read_ELSPro_Events does: 10 bytes each, packed two
        ' bytes a char. Code 100, stamp 7B 2A DB 5E = 15.06.2021 13:45:30 (UTC), transponder 01.00000007.
        Dim rec As String = dllChr(100) & dllChr(&H7B) & dllChr(&H2A) & dllChr(&HDB) & dllChr(&H5E) & dllChr(1) & dllChr(0) & dllChr(0) & dllChr(0) & dllChr(7)
        Dim x1 As String = New String(dllChr(0), 100)
        Mid$(x1, 1, 10) = rec
        Mid$(x1, 11, 10) = rec
        x1 = ByteArrayToUnicodeString(StringToByteArray(x1))
        ELS_DBwriteProtectorEvents(71, &H12345678, 0, x1, 20)
        ELS_DBwriteProtectorEvents(0, 0, 0, vbNullChar, 0)
        DLL_CloseDatabase()

        Assert.True(Check_Database())
        Dim f As New events1F
        f.show_Evt(71, &H12345678, "")
        Assert.Equal(2, f.lvEventList.Items.Count)
        Dim t As DateTime = New DateTime(2021, 6, 15, 13, 45, 30).ToLocalTime()
        Assert.Equal(t.ToString("dd.MM.yyyy   HH:mm:ss"), f.lvEventList.Items(1).SubItems(1).Text)
        f.Dispose()
        ' deleting them empties the device list
        Assert.Equal(1, ELS_delEvents(71, &H12345678))
        Assert.Equal(0, ELS_getEventsDeviceList(0, New String(dllChr(0), 50)))
    End Sub

    <Fact>
    Public Sub PasswordCheck()
        Assert.True(checkPassword())
        setPassword("geheim")
        DLL_CloseDatabase()
        ' checkPassword's two probes: the empty password, then the typed one
        Assert.Equal(0, DB_CheckPassword(New String(dllChr(0), 8)))
        Assert.True(DB_CheckPassword("geheim" & New String(dllChr(0), 8)) > 0)
        setPassword("")
        Assert.True(checkPassword())
    End Sub
End Class
