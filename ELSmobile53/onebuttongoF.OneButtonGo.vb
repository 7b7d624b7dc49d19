' Runs a one-button transfer. It either programs the ELSPro data directly, or opens a port,
' searches for a device and hands off to a routine chosen by the device type. Progress is reported
' through the status text box, the progress bar and sound files. The Shown handler starts
' OneButtonGo once, and its Boolean result decides whether the form ends with Abort. FormLoaded
' and FormShown keep load and run from repeating, and Disposed clears FormLoaded. The helper
' routines sort the shared sortTRD/sortID arrays by key and copy time zones, holidays and vacation
' ranges into dalvobex buffers.
Option Strict Off
Option Explicit On
Imports domcom
Partial Friend Class onebuttongoF
    Inherits System.Windows.Forms.Form

    Private Function OneButtonGo() As Boolean
        ' go is set here and tested again after the device search. If it is False by then, the run
        ' ends with the stop sound and closes IR.
        go = True
        btnBack.Visible = False
        Me.Refresh()
        picBatterie.Visible = False
        txtOneButtonGoStatusMessages.Text = ""
        txtOneButtonGoStatusMessages.Refresh()
        DoEvents()
        StatusBar(0.0#)
        Dim bEr As Boolean
        Dim AskUser As Boolean

        Dim OtherExists As Boolean
        ' The question is skipped only when ELSPro_Exists is True, OtherExists is False and Shift is
        ' not held. In that case the ELSPro data is programmed directly.
        If ELSPro_Exists(OtherExists) = True Then
            If OtherExists = True Then
                AskUser = True
            Else
                If ShiftPressed() = True Then
                    AskUser = True
                Else
                    AskUser = False
                End If
            End If
        Else
            AskUser = True
        End If
        ' When the question is shown, Yes programs the ELSPro data and jumps to SHOW_RESULT, and
        ' Cancel returns False at once. No falls through to the USB path via Case Else.
        If AskUser = True Then

            Dim question As String
            question = t(126) & vbNewLine
            question = question & t(127)

            Select Case MsgBox1(question, vbYesNoCancel + vbQuestion, "")
                Case vbYes
                    PlaySoundFile(WorkingDir & "OBGstart.wav", True, True)
                    bEr = Not Prog_ELSPro_Data()
                    StopPlayingSound()
                    If bEr = True Then
                        PlaySoundFile(WorkingDir & "OBGstop.wav", False, True)
                    Else
                        AppendText(vbNewLine & t(92))
                        PlaySoundFile(WorkingDir & "OBGsuccess.wav", False, True)
                    End If
                    GoTo SHOW_RESULT
                Case vbCancel
                    Return False
                Case Else
                    GoTo NORMAL_USB_GO
            End Select
        End If

        ' Reached only when AskUser is False. It does the same ELSPro programming as the Yes
        ' branch.
        PlaySoundFile(WorkingDir & "OBGstart.wav", True, True)
        ' bEr holds the inverse of success, so True means an error. It chooses the stop or success
        ' sound here and the progress value at SHOW_RESULT.
        bEr = Not Prog_ELSPro_Data()
        StopPlayingSound()
        If bEr = True Then
            PlaySoundFile(WorkingDir & "OBGstop.wav", False, True)
        Else
            AppendText(vbNewLine & t(92))
            PlaySoundFile(WorkingDir & "OBGsuccess.wav", False, True)
        End If
        GoTo SHOW_RESULT

NORMAL_USB_GO:
        ' IR is closed and the PC client suspended before prepare_Communication opens the port. If
        ' opening fails, the function returns False with no sound, and btnBack stays hidden.
        domComDll_closeIr()
        PDA_suspendPCclient()

        If prepare_Communication(ActisysComPort) = False Then
            Return False
        End If

        PlaySoundFile(WorkingDir & "OBGstart.wav", True, True)

        txtOneButtonGoStatusMessages.Text = t(73) & " "

        PDA_log("OBG: Started.")

        'First, we have to seek for an ELS device
        If seek_Device(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True) = True Then

            ' Refresh and DoEvents let queued UI events run before go is checked, so go can
            ' already be False here.
            Me.Refresh()
            DoEvents()

            If go = False Then
                StopPlayingSound()
                PlaySoundFile(WorkingDir & "OBGstop.wav", False, True)

                domComDll_closeIr()

                Return False
            End If

            ' Types 21, 50, 52 and 54 go to Go_For_ELSP, types 33 and 34 go to Go_For_GUARDIAN,
            ' and 64 through 79 (odd values from 65) go to Go_For_Protector_Or_Guardian(False).
            ' Any other type closes communication and returns False with btnBack still hidden.
            Select Case CURRENT_DEVICE_TYPE

                Case Is = 21
                    AppendText(t(74) & vbNewLine & t(76) & " ")
                    bEr = Not Go_For_ELSP()

                Case Is = 33, 34
                    AppendText(t(74) & vbNewLine & t(76) & " ")
                    bEr = Not Go_For_GUARDIAN()

                Case Is = 50, 52, 54
                    AppendText(t(74) & vbNewLine & t(76) & " ")
                    bEr = Not Go_For_ELSP()

                Case Is = 64, 65, 71, 73, 75, 77, 79
                    AppendText(t(74) & vbNewLine & t(76) & " ")
                    bEr = Not Go_For_Protector_Or_Guardian(False)

                Case Else
                    cleanup_Communication()
                    StopPlayingSound()
                    Return False
            End Select

        Else
            'No device found
            AppendText(t(75) & vbNewLine & t(77) & vbNewLine & t(72) & vbNewLine & t(78) & vbNewLine & t(79))

            PDA_log("OBG: [!]No device found by ONE-BUTTON-GO [0045]")
            PDA_log("OBG: [!]ONE-BUTTON-GO aborted! [0046]")

            cleanup_Communication()

            StopPlayingSound()
            PlaySoundFile(WorkingDir & "OBGstop.wav", False, True)
            txtOneButtonGoStatusMessages.Refresh()
            btnBack.Visible = True
            Return False
        End If

        ' Each dispatched device type reaches this point, so communication is always cleaned up
        ' before the result is handled.
        cleanup_Communication()

        If bEr = True Then
            StopPlayingSound()
            PlaySoundFile(WorkingDir & "OBGstop.wav", False, True)
            PDA_log("OBG: errors occurred while ONE-BUTTON-GO! [0064]")
            ' Retry calls OneButtonGo again from the start, question included, and returns that
            ' result. Cancel falls through to SHOW_RESULT with bEr still True.
            If MsgBox1(t(93), vbRetryCancel, "?") = vbRetry Then
                Return OneButtonGo()
            End If
        Else
            StopPlayingSound()
            AppendText(vbNewLine & t(92))
            PlaySoundFile(WorkingDir & "OBGsuccess.wav", False, True)
        End If

SHOW_RESULT:
        ' The bar shows 0% after an error and 100% after success.
        If bEr = True Then StatusBar(0.0#) Else StatusBar(1.0#)

        btnBack.Visible = True
        btnBack.Focus()

        Pause(200)

        ' After an error, the result is False only when the status box holds no lines. Otherwise
        ' it is True, and the Shown handler then leaves the form open with its messages.
        If bEr = True Then
            If txtOneButtonGoStatusMessages.Lines.Length = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    Private Sub onebuttongoF_Shown(ByVal Sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' FormShown makes the transfer run at most once per form instance, even if Shown is raised
        ' again.
        If FormShown = True Then Return
        FormShown = True
        MousePointer = 13
        Dim res As Boolean
        res = OneButtonGo()
        MousePointer = 0
        ' show_ToDo is called whatever the result was.
        mainF.show_ToDo()
        If res = False Then
            ' Setting DialogResult closes the form when it was opened with ShowDialog.
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Return
        End If
    End Sub
    Public Sub LoadForm()
        'This code solve the problem with a form load twice
        If FormLoaded = True Then Return
        ' FormLoaded is cleared only in the Disposed handler, so a new instance can load again.
        FormLoaded = True

        Me.Text = Format2(AppTitle, t(2))

        btnBack.Text = t(18)
        btnStop.Text = t(49)
        lblStatus.Text = ""

        ' Indices 0 to 3000 give 3001 slots, and LSort and LSort_PROTECTOR index them with LB and
        ' UB.
        ReDim sortTRD(3000)
        ReDim sortID(3000)
    End Sub

    Private Sub onebuttongoF_Load(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub

    Private Sub onebuttongoF_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Closing after the run has started goes through the Back button handler.
        If FormShown = True Then
            BUT_Back_Click(btnBack, New System.EventArgs)
        End If
    End Sub

    Private Sub onebuttongoF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        FormLoaded = False
    End Sub

    Private Sub StatusBar(ByVal pcnt As Single)

        Dim rLen As Integer
        Dim progress As String

        ' pcnt is a fraction scaled to whole percent. For example, 0.456 becomes Math.Round(45.6)
        ' = 46, shown as "46%".
        rLen = Math.Round(100 * pcnt, 0)
        progress = rLen & "%"
        ' Values above the bar's Maximum are skipped, so label and bar stay unchanged rather than
        ' assigning an out-of-range Value.
        If rLen <= pbStatus.Maximum Then
            lblStatus.Text = progress
            pbStatus.Value = rLen
            DoEvents()
        End If


    End Sub

    Private Sub LSort(ByVal LB As Integer, ByVal UB As Integer)
        Dim TBLSort As Integer
        Dim i As Integer
        Dim ii As Integer

        ' When UB <= LB nothing is done. Otherwise the range is copied into zero-based arrays of
        ' UB-LB+1 elements. For LB=2 and UB=4 that is three elements, and sortIDa(0..2) goes back
        ' to sortID(2..4).
        If UB > LB Then
            TBLSort = UB - LB
            Dim sortTRDa(TBLSort) As String
            Dim sortIDa(TBLSort) As Integer
            For i = LB To UB
                sortTRDa(ii) = sortTRD(i)
                sortIDa(ii) = sortID(i)
                ii = ii + 1
            Next i
            ' Array.Sort(keys, items) reorders the IDs along with their string keys. Only sortID
            ' is written back; sortTRD keeps its old order.
            Array.Sort(sortTRDa, sortIDa)
            For i = LB To UB
                sortID(i) = sortIDa(i - LB)
            Next i
        End If
    End Sub

    Private Function LSort_PROTECTOR(ByVal LB As Integer, ByVal UB As Integer) As Boolean

        Dim PMC As Byte
        Dim PMF As Byte
        Dim GMC As Byte
        Dim GMF As Byte


        Dim TBLSort As Integer
        Dim i As Integer
        Dim ii As Integer

        ' TIME_PASSED(0) is called before the loops, and TIME_PASSED(800) is tested on each pass
        ' of both.
        TIME_PASSED(0)

        ' Same sort as LSort. In addition, PROTECTOR_getDeviceFirmware is called whenever
        ' TIME_PASSED(800) is above 0, and once after sorting. The function returns True only when
        ' a sort happened, and False by default when UB <= LB.
        If UB > LB Then
            TBLSort = UB - LB

            Dim sortTRDa(TBLSort) As String
            Dim sortIDa(TBLSort) As Integer
            For i = LB To UB
                sortTRDa(ii) = sortTRD(i)
                sortIDa(ii) = sortID(i)
                ii = ii + 1
                If TIME_PASSED(800) > 0 Then
                    PROTECTOR_getDeviceFirmware(PMC, PMF, GMC, GMF)
                End If
            Next i
            Array.Sort(sortTRDa, sortIDa)
            For i = LB To UB
                sortID(i) = sortIDa(i - LB)
                If TIME_PASSED(800) > 0 Then
                    PROTECTOR_getDeviceFirmware(PMC, PMF, GMC, GMF)
                End If
            Next i

            PROTECTOR_getDeviceFirmware(PMC, PMF, GMC, GMF)


            LSort_PROTECTOR = True
        End If
    End Function
    Private Sub AppendText(ByVal txt As String)
        txtOneButtonGoStatusMessages.AppendText(txt)
        ' The caret is moved to the end and scrolled into view so the newest message stays
        ' visible. DoEvents then repaints during long operations.
        txtOneButtonGoStatusMessages.SelectionStart = Len(txtOneButtonGoStatusMessages.Text)
        txtOneButtonGoStatusMessages.ScrollToCaret()
        DoEvents()
    End Sub

    Private Function Prepare_Timezones(ByRef TzFound() As Boolean) As Boolean
        Dim tzBuffer As String
        Dim tzHex As String
        Dim zone As Byte
        Dim ZoneNdx As Integer
        Dim SubZoneID As Integer
        Dim Zeit As Integer
        Dim uTag As Integer
        Dim DailyBUF(7, 3, 4) As Byte
        Dim DailyBuf4(4, 3, 4) As Byte
        Dim Nix As Byte

        'Prepare Date/Time for conversion

        dalvobex.ZZoneCount = 31
        ' Zones 1 to 31 are all handled, and ZZoneCount is 31 whether or not each read succeeds.
        ' TzFound needs an upper bound of at least 31.
        zone = 1
        Do
            tzBuffer = New String(dllChr(0), 84)
            ' A successful read gives 84 characters, turned into 168 hex digits. A failed read
            ' uses 168 "0" digits instead, so every zone still fills its buffers.
            If ELS_DBreadTim(zone, tzBuffer) = 1 Then
                tzHex = StringToHex(tzBuffer)
                TzFound(zone) = True

            Else
                tzHex = StringS("0", 168)
                TzFound(zone) = False
            End If

            Zeit = 1
            ZoneNdx = 1
            ' The buffer is parsed as 7 rows by 3 subzones by 4 bytes, which is 84 bytes, with
            ' each byte taken from two hex digits and 255 stored as 0. Row 2, subzone 1, byte 1
            ' starts at digit 1 + 12*2 = 25, because row 1 uses digits 1 to 24.
            Do
                SubZoneID = 1
                Do
                    Nix = valHexStrB(Mid(tzHex, Zeit, 2))
                    If Nix = 255 Then Nix = 0
                    DailyBUF(ZoneNdx, SubZoneID, 1) = Nix
                    Zeit = Zeit + 2

                    Nix = valHexStrB(Mid(tzHex, Zeit, 2))
                    If Nix = 255 Then Nix = 0
                    DailyBUF(ZoneNdx, SubZoneID, 2) = Nix
                    Zeit = Zeit + 2

                    Nix = valHexStrB(Mid(tzHex, Zeit, 2))
                    If Nix = 255 Then Nix = 0
                    DailyBUF(ZoneNdx, SubZoneID, 3) = Nix
                    Zeit = Zeit + 2

                    Nix = valHexStrB(Mid(tzHex, Zeit, 2))
                    If Nix = 255 Then Nix = 0
                    DailyBUF(ZoneNdx, SubZoneID, 4) = Nix
                    Zeit = Zeit + 2

                    SubZoneID = SubZoneID + 1
                Loop While SubZoneID <= 3

                ZoneNdx = ZoneNdx + 1
            Loop While ZoneNdx <= 7

            ' uTag is the zone number minus one. It is passed with the 7-row buffer here and with
            ' the 4-row buffer below.
            uTag = zone - 1
            dalvobex.Set_ZZoneBuf7(zone, uTag, DailyBUF)
            '-----------------------WOCHENTAGSZONEN speichern--------------------
            Zeit = 1
            ZoneNdx = 1

            ' Rows 1 to 4 of DailyBuf4 are all copies of row 7 of DailyBUF.
            Do
                SubZoneID = 1
                Do
                    DailyBuf4(ZoneNdx, SubZoneID, 1) = DailyBUF(7, SubZoneID, 1)
                    DailyBuf4(ZoneNdx, SubZoneID, 2) = DailyBUF(7, SubZoneID, 2)
                    DailyBuf4(ZoneNdx, SubZoneID, 3) = DailyBUF(7, SubZoneID, 3)
                    DailyBuf4(ZoneNdx, SubZoneID, 4) = DailyBUF(7, SubZoneID, 4)
                    SubZoneID = SubZoneID + 1
                Loop While SubZoneID <= 3

                ZoneNdx = ZoneNdx + 1
            Loop While ZoneNdx <= 4

            dalvobex.Set_ZZoneBuf4(uTag, DailyBuf4)

            zone = zone + 1
        Loop While zone <= 31
        Erase DailyBuf4
        Erase DailyBUF

        Return True
    End Function

    Private Function Prepare_Feiertage(ByRef found As Integer) As Boolean

        Dim d(32) As Byte
        Dim M(32) As Byte
        Dim jhdrt(32) As Byte
        Dim jahr(32) As Byte
        Dim tmp As String
        Dim i As Byte

        found = 0
        ' Slot 0 is scratch for each read. Hits are packed into slots 1 to found, so with 32
        ' possible indices the arrays of 33 slots always fit.
        For i = 0 To 31
            If ELS_DBreadHol(i, d(0), M(0), jhdrt(0), jahr(0)) = 1 Then 'feiertag in datenbank gefunden
                found = found + 1
                d(found) = d(0)
                M(found) = M(0)
                jhdrt(found) = jhdrt(0)
                jahr(found) = jahr(0)
                tmp = str0(jhdrt(found), 2, False) & str0(jahr(found), 2, False) & str0(M(found), 2, False) & str0(d(found), 2, False)
            End If
        Next i
        ' Slot 0 is cleared after the scan and is never passed to Set_FTagBuf, whose entries start
        ' at index 1.
        d(0) = 0
        M(0) = 0
        jhdrt(0) = 0
        jahr(0) = 0



        ' FTagCount and Set_FTagBuf are also written by Prepare_Ferien from index 1, so whichever
        ' of the two runs later sets the count.
        If found < 1 Then
            dalvobex.FTagCount = 0
        Else
            dalvobex.FTagCount = found
        End If
        For i = 1 To found
            dalvobex.Set_FTagBuf(i, d(i), M(i), jhdrt(i), jahr(i))
        Next i

        Return True
    End Function

    Private Function Prepare_Ferien(ByRef found As Integer) As Boolean

        Dim vacationDay(15, 2) As Byte
        Dim vacationMonth(15, 2) As Byte
        Dim vacationCentury(15, 2) As Byte
        Dim vacationYear(15, 2) As Byte
        Dim i As Byte

        Dim vacationString As String
        Dim ii As Integer

        For i = 0 To 14
            ' found is not reset here, so counting continues from the caller's value. With 0
            ' passed in, the hits land in rows 1 to found of the 16-row arrays, and row 0 serves
            ' as scratch.
            If ELS_DBreadVac(i, vacationDay(0, 1), vacationMonth(0, 1), vacationCentury(0, 1), vacationYear(0, 1), _
                             vacationDay(0, 2), vacationMonth(0, 2), vacationCentury(0, 2), vacationYear(0, 2)) = 1 Then

                found = found + 1
                vacationDay(found, 1) = vacationDay(0, 1)
                vacationMonth(found, 1) = vacationMonth(0, 1)
                vacationCentury(found, 1) = vacationCentury(0, 1)
                vacationYear(found, 1) = vacationYear(0, 1)
                vacationDay(found, 2) = vacationDay(0, 2)
                vacationMonth(found, 2) = vacationMonth(0, 2)
                vacationCentury(found, 2) = vacationCentury(0, 2)
                vacationYear(found, 2) = vacationYear(0, 2)
                vacationString = str0(vacationCentury(found, 1), 2, False) & str0(vacationYear(found, 1), 2, False) & str0(vacationMonth(found, 1), 2, False) & str0(vacationDay(found, 1), 2, False)
                vacationString = str0(vacationCentury(found, 2), 2, False) & str0(vacationYear(found, 2), 2, False) & str0(vacationMonth(found, 2), 2, False) & str0(vacationDay(found, 2), 2, False)


            End If
        Next i

        If found < 1 Then
            dalvobex.FTagCount = 0
        Else
            ' Each vacation range takes two FTag entries, its start and its end. For example,
            ' three ranges give FTagCount 6.
            dalvobex.FTagCount = found * 2
        End If
        ii = 0
        ' Range k is written at indices 2k-1 (start) and 2k (end), so the entries stay consecutive
        ' from 1.
        For i = 1 To found
            ii = ii + 1
            dalvobex.Set_FTagBuf(ii, vacationDay(i, 1), vacationMonth(i, 1), vacationCentury(i, 1), vacationYear(i, 1))
            ii = ii + 1
            dalvobex.Set_FTagBuf(ii, vacationDay(i, 2), vacationMonth(i, 2), vacationCentury(i, 2), vacationYear(i, 2))
        Next i

        Return True
    End Function

End Class
