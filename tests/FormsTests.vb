Imports System.Linq
Imports ELSdll
Imports ELSmobile53

' The jobs of mainF, statusF and edittranspondersF through their callers, on a fresh database in a
' temporary WorkingDir. Default form instances are per thread; modal dialogs are driven from their
' Shown events.
Public Class FormsTests
    Inherits TempWorkingDir

    <Fact>
    Public Sub StopButtonEndsSeekDevice()
        Dim st = Forms.statusF
        st.PowerOn()
        ' Clicked during seek_Device's first DoEvents, after it has reset the stop request.
        st.BeginInvoke(New MethodInvoker(Sub() st.btnStop.PerformClick()))
        Dim typ As Byte = 7, num As Integer = 9
        Assert.False(seek_Device(typ, num, True))
        ' Stopped: the values passed in stay (a search that finds nothing sets them to 0).
        Assert.Equal(7, CInt(typ))
        Assert.False(st.Visible)
    End Sub

    <Fact>
    Public Sub EditTransponderSavesChangedName()
        Dim id = ELS_DBnewTransponder(0, &H1234)
        ELS_DBsetTransponder(id, 0, &H1234, "Pan" & Space(20), "Peter" & Space(20), _
            dllChr(1) & dllChr(1) & dllChr(10) & dllChr(0) & dllChr(0) & dllChr(31) & dllChr(12) & dllChr(20) & dllChr(23) & dllChr(50) & New String(dllChr(0), 10))
        Dim ed = Forms.edittranspondersF
        AddHandler ed.Shown, Sub()
                                 ed.TXT_Surname.Text = "Neumann"
                                 ed.BUT_Save.PerformClick()
                                 ed.btnBack.PerformClick()
                             End Sub
        Dim tf = Forms.transpondersF
        tf.Show()
        tf.show_Transponders()
        tf.lvTransponders.Items(0).Selected = True
        Click(tf, "lvTransponders_DoubleClick", sender:=tf.lvTransponders)

        Dim sur = New String(dllChr(0), 21), first = sur, sid = sur, art As Byte, num As Integer
        ELS_DBgetTransponder(id, art, num, sur, first, sid)
        Assert.StartsWith("Neumann ", sur)
        ' OK came back, so the list was reloaded with the new name.
        Assert.Equal("Neumann, Peter", tf.lvTransponders.Items(0).SubItems(1).Text)
        tf.Close()
    End Sub

    <Fact>
    Public Sub HolidayListOpensEditorAndShowsSavedDate()
        Dim ed = Forms.editholidaysF, afterOutOfRange As DialogResult = DialogResult.OK
        AddHandler ed.Shown, Sub()
                                 ' a year past 2099 is refused and the dialog stays open for another date
                                 ed.DateTimePicker1.Value = New Date(2100, 1, 1)
                                 ed.BUT_Set.PerformClick()
                                 afterOutOfRange = ed.DialogResult
                                 ed.DateTimePicker1.Value = New Date(2031, 5, 17)
                                 ed.BUT_Set.PerformClick()
                             End Sub
        Dim m = Forms.mainF
        m.Show()
        m.lstHolidays.SelectedIndex = 4
        Using answerer As New Boxes()
            m.btnHolidays.PerformClick()
            Assert.Equal({t(56)}, answerer.Texts)
        End Using
        Assert.Equal(DialogResult.None, afterOutOfRange)
        Assert.Equal("5: 17.05.2031", m.lstHolidays.Items(4))
        m.Close()
    End Sub

    <Fact>
    Public Sub ToDoListShowsDeviceMarkedInDevicesF()
        NewDevice(&H15, &H1234, "Door")
        Dim d = Forms.devicesF
        ' Menu code 6 flags the selected device for programming; the tick runs it, then Back.
        AddHandler d.Shown, Sub()
                                d.lvDevices.Items(0).Selected = True
                                d.TimerMenuAction.Interval = 6 + 1
                                d.TimerMenuAction.Enabled = True
                            End Sub
        AddHandler d.TimerMenuAction.Tick, Sub() d.btnBack.PerformClick()
        Dim m = Forms.mainF
        m.Show()
        Assert.Empty(m.lstToDo.Items)
        m.btnDevices.PerformClick()
        Assert.Equal({"15.00001234  Door"}, m.lstToDo.Items.Cast(Of String)())
        m.Close()
    End Sub
End Class
