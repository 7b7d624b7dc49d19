' Saves the device being edited (ID2edit) in one pass, then offers select-all and deselect-all for
' the access list. The save reads the device record and patches its configuration string (myText1)
' according to the device type, building a radius list for types 50, 52 and 54. It then rewrites
' the SPS timing parameters, updates one access record per listed transponder, and finally shows
' size warnings based on the device type and the saved configuration. The order matters: the
' network byte and strictDbMode come from myText1 before the transponder loops reuse that
' variable, and the warnings run only after every write is done.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class editDevicesF
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the Save button; each step reads from the form's controls and writes through the
    ''' ELS_DB* and ELS_*SPS* routines, so a failed device read skips only the device-record part
    ''' and the remaining steps still run.
    ''' </summary>
    Private Sub BUT_Save_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles BUT_Save.Click
        Dim NetworkConfig As Byte
        Dim SerLo As Integer
        Dim myDescr As String
        Dim tmpDevType As Byte
        Dim strictDbMode As Boolean

        ' Set before any write is tried, so it is True even when the device record cannot be read.
        SavedInThisSession = True
        'Apply changes to DB (only those REALLY needed!!)
        Dim tz As Byte 'timezone
        Dim FO As Byte 'free open
        Dim SpS As Byte 'special function
        Dim OTZ1 As Byte 'override1
        Dim OTZ2 As Byte 'override2
        ' The name and configuration buffers are filled with chr(0) at fixed lengths (21 or 41)
        ' before being passed to the DB calls that fill them.
        Dim trName2 As String = New String(dllChr(0), 21)
        Dim myText As String
        Dim myText1 As String
        Dim myText2 As String
        Dim i As Integer
        Dim TransponderID As Integer
        Dim t1 As Integer
        Dim t2 As Integer
        Dim chk As Integer
        Dim crd As Integer
        Dim trName1 As String = New String(dllChr(0), 21)
        myText1 = New String(dllChr(0), 21)
        myText = New String(dllChr(0), 41)
        ' These three counters only feed the log lines after the transponder loops.
        Dim cnt_add As Integer 'count new transponders
        Dim cnt_stay As Integer 'count transponders which stay unchanged
        Dim cnt_del As Integer 'count transponders which are deleted
        cnt_add = 0
        cnt_stay = 0
        cnt_del = 0

        ' MousePointer is 11 while saving and is reset to 0 just before any warning message box
        ' appears.
        MousePointer = 11

        Dim mySavedRadius As String

        mySavedRadius = ""

        ' Only a return of 1 lets the device record be rewritten; myText1 then holds the device's
        ' configuration string, which the cases below patch by 1-based position.
        If ELS_DBgetELSdevice(ID2edit, tmpDevType, SerLo, myText, myText1) = 1 Then
            myDescr = RTrim(TXT_Description.Text)
            ' The trimmed description gets 41 chr(0) appended, so a short description still fills
            ' the field with null padding.
            myDescr = myDescr & New String(dllChr(0), 41)
            Select Case tmpDevType
                Case 33, 34
                    'only for ELS, BTX and Opener
                    FO = CInt2Byte(VB6.GetItemData(CMB_CouplingTime, CMB_CouplingTime.SelectedIndex))
                    dllSetMID(myText1, 10, FO)
                    FO = CInt2Byte(VB6.GetItemData(CMB_FreeOpenTZ, CMB_FreeOpenTZ.SelectedIndex))
                    dllSetMID(myText1, 11, FO)
                    SpS = CInt2Byte(VB6.GetItemData(cbSpecialFunction, cbSpecialFunction.SelectedIndex))
                    dllSetMID(myText1, 12, SpS)
                    OTZ1 = CInt2Byte(VB6.GetItemData(CMB_OverrideTZ1, CMB_OverrideTZ1.SelectedIndex))
                    dllSetMID(myText1, 17, OTZ1)
                    OTZ2 = CInt2Byte(VB6.GetItemData(CMB_OverrideTZ2, CMB_OverrideTZ2.SelectedIndex))
                    dllSetMID(myText1, 18, OTZ2)
                    ' An Indeterminate check state matches neither case, so byte 19 keeps the
                    ' value that was read.
                    Select Case chkBattSaveMode.CheckState
                        Case System.Windows.Forms.CheckState.Unchecked  'UnCheck
                            dllSetMID(myText1, 19, &H0S)
                        Case System.Windows.Forms.CheckState.Checked  'Check
                            dllSetMID(myText1, 19, &H2S)
                    End Select
                    ' The 10-byte secondary record is read in full and written back, so only byte
                    ' 2 (office time zone) changes.
                    If cbOfficeTZ.Enabled = True Then
                        tz = CInt2Byte(VB6.GetItemData(cbOfficeTZ, cbOfficeTZ.SelectedIndex))
                        Dim myELSdevice2data(9) As Byte
                        ELS_DBgetELSdevice2(ID2edit, myELSdevice2data(0))
                        myELSdevice2data(2) = tz
                        ELS_DBsetELSdevice2(ID2edit, myELSdevice2data(0))
                    End If
                    ' A first configuration byte of 1 or 2 turns on strictDbMode, which later
                    ' selects the 300-entry warning.
                    If dllMID(myText1, 1) = 1 Or dllMID(myText1, 1) = 2 Then
                        strictDbMode = True
                    End If
                ' crd counts consecutive non-empty, non-duplicate radius boxes; Rd2 and Rd3 are
                ' ignored when an earlier box is empty or duplicated.
                Case 50, 52, 54  'SPS
                    'build new radius list
                    If Len(TXT_Rd1.Text) > 0 Then
                        crd = crd + 1
                        If Len(TXT_Rd2.Text) > 0 AndAlso Microsoft.VisualBasic.Right(("00000000" & TXT_Rd2.Text), 8) <> Microsoft.VisualBasic.Right(("00000000" & TXT_Rd1.Text), 8) Then
                            crd = crd + 1
                            If Len(TXT_Rd3.Text) > 0 AndAlso Microsoft.VisualBasic.Right(("00000000" & TXT_Rd3.Text), 8) <> Microsoft.VisualBasic.Right(("00000000" & TXT_Rd2.Text), 8) AndAlso Microsoft.VisualBasic.Right(("00000000" & TXT_Rd3.Text), 8) <> Microsoft.VisualBasic.Right(("00000000" & TXT_Rd1.Text), 8) Then
                                crd = crd + 1
                            End If
                        End If
                    End If
                    ' Type 54 keeps chars 16 to 20 of the old string and starts the list empty;
                    ' types 50 and 52 keep the first char and add crd as the entry count. For
                    ' example, two valid boxes on type 52 give 1 + 1 + 2 * 5 chars before padding.
                    If tmpDevType = 54 Then
                        mySavedRadius = Mid(myText1, 16, 5)
                        myText1 = ""
                    Else
                        myText1 = (Mid(myText1, 1, 1) + dllChr(crd))
                    End If
                    ' chk becomes the marker written in front of each radius entry; it is one less
                    ' than the device type.
                    Select Case tmpDevType
                        Case 50
                            chk = 49
                        Case 52
                            chk = 51
                        Case 54
                            chk = 53
                    End Select
                    'rd1 not empty?
                    If Len(TXT_Rd1.Text) > 0 Then
                        myText1 = (myText1 & dllChr(chk))
                        myText2 = Microsoft.VisualBasic.Right(("00000000" & TXT_Rd1.Text), 8)
                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 1, 2))))
                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 3, 2))))
                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 5, 2))))
                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 7, 2))))
                        'rd2?
                        If Len(TXT_Rd2.Text) > 0 Then
                            'entry double?
                            If Microsoft.VisualBasic.Right(("00000000" & TXT_Rd2.Text), 8) = Microsoft.VisualBasic.Right(("00000000" & TXT_Rd1.Text), 8) Then
                                ' A duplicate only shows a message; that entry is left out and the
                                ' save goes on, and Rd3 is then not looked at.
                                MsgBox1(t(513), MsgBoxStyle.Exclamation, "[!]")
                            Else
                                myText1 = (myText1 & dllChr(chk))
                                myText2 = Microsoft.VisualBasic.Right(("00000000" & TXT_Rd2.Text), 8)
                                myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 1, 2))))
                                myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 3, 2))))
                                myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 5, 2))))
                                myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 7, 2))))
                                'rd3?
                                If Len(TXT_Rd3.Text) > 0 Then
                                    'entry double?
                                    If Microsoft.VisualBasic.Right(("00000000" & TXT_Rd3.Text), 8) = Microsoft.VisualBasic.Right(("00000000" & TXT_Rd2.Text), 8) Or Microsoft.VisualBasic.Right(("00000000" & TXT_Rd3.Text), 8) = Microsoft.VisualBasic.Right(("00000000" & TXT_Rd1.Text), 8) Then
                                        MsgBox1(t(513), MsgBoxStyle.Exclamation, "[!]")
                                    Else
                                        myText1 = (myText1 & dllChr(chk))
                                        myText2 = Microsoft.VisualBasic.Right(("00000000" & TXT_Rd3.Text), 8)
                                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 1, 2))))
                                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 3, 2))))
                                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 5, 2))))
                                        myText1 = (myText1 & dllChr(valHexStrD(Mid(myText2, 7, 2))))
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' For type 54 the entries are padded with chr(255) and cut to 15 chars, then
                    ' the five saved chars are appended to give 20 chars: one entry gives 5 + 10
                    ' chr(255) + 5. Types 50 and 52 get 20 chr(0) appended instead.
                    If tmpDevType = 54 Then
                        myText1 = (Mid(myText1 & New String(dllChr(255), 15), 1, 15) + mySavedRadius) 'Radius List
                    Else
                        myText1 = (myText1 & New String(dllChr(0), 20)) 'Radius List
                    End If
                ' Writes the same bytes 10 to 19 as types 33 and 34, and also byte 1 of the
                ' secondary record from CMB_DepassivNo when that box is enabled.
                Case 64, 65, 71, 73, 75, 77, 79 'PIN, CHAP, LOGIN
                    FO = CInt2Byte(VB6.GetItemData(CMB_CouplingTime, CMB_CouplingTime.SelectedIndex))
                    dllSetMID(myText1, 10, FO)
                    FO = CInt2Byte(VB6.GetItemData(CMB_FreeOpenTZ, CMB_FreeOpenTZ.SelectedIndex))
                    dllSetMID(myText1, 11, FO)
                    SpS = CInt2Byte(VB6.GetItemData(cbSpecialFunction, cbSpecialFunction.SelectedIndex))
                    dllSetMID(myText1, 12, SpS)
                    OTZ1 = CInt2Byte(VB6.GetItemData(CMB_OverrideTZ1, CMB_OverrideTZ1.SelectedIndex))
                    dllSetMID(myText1, 17, OTZ1)
                    OTZ2 = CInt2Byte(VB6.GetItemData(CMB_OverrideTZ2, CMB_OverrideTZ2.SelectedIndex))
                    dllSetMID(myText1, 18, OTZ2)
                    Select Case chkBattSaveMode.CheckState
                        Case System.Windows.Forms.CheckState.Unchecked  'UnCheck
                            dllSetMID(myText1, 19, &H0S)
                        Case System.Windows.Forms.CheckState.Checked  'Check
                            dllSetMID(myText1, 19, &H2S)
                    End Select
                    If CMB_DepassivNo.Enabled = True Then
                        tz = CInt2Byte(VB6.GetItemData(CMB_DepassivNo, CMB_DepassivNo.SelectedIndex))
                        Dim myELSdevice2data(9) As Byte
                        ELS_DBgetELSdevice2(ID2edit, myELSdevice2data(0))
                        myELSdevice2data(1) = tz
                        ELS_DBsetELSdevice2(ID2edit, myELSdevice2data(0))
                    End If
                    ' The secondary record is read again here, so the office time zone is written
                    ' on top of whatever the previous block stored.
                    If cbOfficeTZ.Enabled = True Then
                        tz = CInt2Byte(VB6.GetItemData(cbOfficeTZ, cbOfficeTZ.SelectedIndex))
                        Dim myELSdevice2data(9) As Byte
                        ELS_DBgetELSdevice2(ID2edit, myELSdevice2data(0))
                        myELSdevice2data(2) = tz
                        ELS_DBsetELSdevice2(ID2edit, myELSdevice2data(0))
                    End If
                    If dllMID(myText1, 1) = 1 Or dllMID(myText1, 1) = 2 Then
                        strictDbMode = True
                    End If
            End Select
            ' SerLo is written back exactly as read.
            ELS_DBsetELSdevice(ID2edit, tmpDevType, SerLo, myDescr, myText1)
            ' The log carries at most the first 40 characters of the description as typed, without
            ' trimming.
            PDA_log("DEV-CONF: device gets new name: " + Mid(TXT_Description.Text, 1, 40) + " [0103]")
        End If
        ' NetworkConfig is taken from the first char of myText1 as it stands here, before the
        ' loops below pass myText1 on, and it is used only by the closing warnings.
        NetworkConfig = dllMID(myText1, 1)
        Dim spsNr As Byte
        Dim TransponderType As Byte
        Dim TZ11 As Byte
        Dim TZ21 As Byte
        Dim TZ12 As Byte
        Dim TZ22 As Byte
        Dim TZ13 As Byte
        Dim TZ23 As Byte
        Dim TZ14 As Byte
        Dim TZ24 As Byte
        Dim TZlevel1 As Byte
        Dim TZlevel2 As Byte
        Dim TZlevel3 As Byte
        Dim TZlevel4 As Byte
        Dim TZlevel5 As Byte
        Dim tzFront As Byte 'timezone front reader
        Dim tzFront2 As Byte
        Dim trNumber As Integer

        Dim spsDescrString As String = New String(dllChr(0), 32)

        ' Current SPS values are read first, so any parameter the checks below reject or skip is
        ' written back unchanged.
        ELS_readSPSconfig(ID2edit, spsNr, TZlevel1, TZlevel2, TZlevel3, TZlevel4, TZlevel5, _
                          TZ11, TZ21, TZ12, TZ22, TZ13, TZ23, TZ14, TZ24, tzFront, tzFront2)

        ' For types 21, 50, 52 and 54 the SPS number comes from TXT_SpsConfigNum; if valB throws,
        ' the message is shown and spsNr stays 0. Other types keep the number just read.
        If (tmpDevType = 21) Or (tmpDevType = 50) Or (tmpDevType = 52) Or (tmpDevType = 54) Then
            spsNr = 0
            Try
                spsNr = valB(TXT_SpsConfigNum.Text)
            Catch ex As Exception
                MsgBox1(ex.Message, MsgBoxStyle.Exclamation, "")
            End Try
        End If
        ' ELS_getSPSinfo refills TZlevel1 to TZlevel5 for spsNr; a level above 0 decides whether
        ' the matching text box is read.
        ELS_getSPSinfo(spsNr, spsDescrString, TZlevel1, TZlevel2, TZlevel3, TZlevel4, TZlevel5, spsDescrString, spsDescrString, spsDescrString, spsDescrString)
        Select Case tmpDevType
            Case 21 'SPS 2000
                If TZlevel1 > 0 Then
                    ' Values above 999 are ignored. The value is stored x10 as high/low
                    ' bytes, e.g. 150 -> 1500 = &H05DC -> TZ11 = 5, TZ21 = 220.
                    chk = valI(TXT_TimeParameter1.Text) 'time par 1
                    ' The split needs the value to fit in 16 bits; at most 999 * 10 = 9990, which
                    ' does.
                    If chk <= 999 Then
                        chk = chk * 10
                        TZ11 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ21 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 1 to " + CStr(chk) + " [0104]")
                    End If
                End If
                If TZlevel2 > 0 Then
                    chk = valI(TXT_TimeParameter2.Text) 'Zeitparameter 2
                    If chk <= 999 Then
                        chk = chk * 10
                        TZ12 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ22 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 2 to " + CStr(chk) + " [0105]")
                    End If
                End If
                If TZlevel3 > 0 Then
                    chk = valI(TXT_TimeParameter3.Text) 'Zeitparameter 3
                    If chk <= 999 Then
                        chk = chk * 10
                        TZ13 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ23 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 3 to " + CStr(chk) + " [0106]")
                    End If
                End If
                If TZlevel4 > 0 Then
                    chk = valI(TXT_TimeParameter4.Text) 'Zeitparameter 4
                    If chk <= 999 Then
                        chk = chk * 10
                        TZ14 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ24 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 4 to " + CStr(chk) + " [0107]")
                    End If
                End If
                ' Parameter 5 is accepted only below 33; it goes into tzFront2 while tzFront is
                ' set to 0.
                If TZlevel5 > 0 Then
                    chk = valI(TXT_TimeParameter5.Text) 'time zone
                    'check input
                    If chk < 33 Then
                        tzFront = 0
                        tzFront2 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 5 (timezone) to " + CStr(chk) + " [0108]")
                    End If
                End If
            ' Unlike type 21, the value is multiplied by 10 only when its level is 2. With level
            ' 1, 150 stays 150, giving high byte 0 and low byte 150; with level 2 it becomes 1500.
            Case 50, 52, 54 'CAT-REV
                If TZlevel1 > 0 Then
                    chk = valI(TXT_TimeParameter1.Text) 'time par 1
                    If chk <= 999 Then
                        If TZlevel1 = 2 Then chk = chk * 10
                        TZ11 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ21 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 1 to " + CStr(chk) + " [0104]")
                    End If
                End If
                If TZlevel2 > 0 Then
                    chk = valI(TXT_TimeParameter2.Text) 'Zeitparameter 2
                    If chk <= 999 Then
                        If TZlevel2 = 2 Then chk = chk * 10
                        TZ12 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ22 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 2 to " + CStr(chk) + " [0105]")
                    End If
                End If
                If TZlevel3 > 0 Then
                    chk = valI(TXT_TimeParameter3.Text) 'Zeitparameter 3
                    If chk <= 999 Then
                        If TZlevel3 = 2 Then chk = chk * 10
                        TZ13 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ23 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 3 to " + CStr(chk) + " [0106]")
                    End If
                End If
                If TZlevel4 > 0 Then
                    chk = valI(TXT_TimeParameter4.Text) 'Zeitparameter 4
                    If chk <= 999 Then
                        If TZlevel4 = 2 Then chk = chk * 10
                        TZ14 = CInt2Byte((chk And &HFF00) \ 256)
                        TZ24 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 4 to " + CStr(chk) + " [0107]")
                    End If
                End If
                If TZlevel5 > 0 Then
                    chk = valI(TXT_TimeParameter5.Text) 'time zone
                    'check input
                    If chk < 33 Then
                        tzFront = 0
                        tzFront2 = CInt2Byte(chk)
                        PDA_log("DEV-CONF: setting SPS parameter 5 (timezone) to " + CStr(chk) + " [0108]")
                    End If
                End If
        End Select
        ' All seventeen values go back together, mixing freshly entered parameters with the ones
        ' read earlier.
        ELS_writeSPSconfig(ID2edit, spsNr, TZlevel1, TZlevel2, TZlevel3, TZlevel4, TZlevel5, _
                            TZ11, TZ21, TZ12, TZ22, TZ13, TZ23, TZ14, TZ24, tzFront, tzFront2)

        Dim locTZ As Byte

        ' Only transponders that ELS_DBgetTransponder finds are handled. An existing access record
        ' is left as it is (counted as staying); a missing one is created with 32 and zeros
        ' (counted as added).
        For i = 0 To LST_Access.Items.Count - 1
            TransponderID = VB6.GetItemData(LST_Access, i)
            If ELS_DBgetTransponder(TransponderID, TransponderType, trNumber, trName1, trName2, myText1) = 1 Then
                If ELS_DBreadLOC(ID2edit, TransponderID, locTZ, t1, t2, chk) = 1 Then
                    cnt_stay = cnt_stay + 1
                Else
                    ELS_DBwriteLOC(ID2edit, TransponderID, 32, 0, 0, 0)
                    cnt_add = cnt_add + 1
                End If
            End If
        Next
        ' Each found transponder in the no-access list gets 255 written, whether or not it had a
        ' record, and every one is counted as deleted.
        For i = 0 To LST_NoAccess.Items.Count - 1
            TransponderID = VB6.GetItemData(LST_NoAccess, i)
            If ELS_DBgetTransponder(TransponderID, TransponderType, trNumber, trName1, trName2, myText1) = 1 Then
                ELS_DBwriteLOC(ID2edit, TransponderID, 255, 0, 0, 0)
                cnt_del = cnt_del + 1
            End If
        Next
        PDA_log("DEV-CONF: " & CStr(cnt_add) & " transponders have been added (access) [0109]")
        PDA_log("DEV-CONF: " & CStr(cnt_stay) & " transponders stay unchanged (access) [0110]")
        PDA_log("DEV-CONF: " & CStr(cnt_del) & " transponders without locking plan (no access) [0111]")

        MousePointer = 0
        ' The checks below run after everything is saved and only show messages; none of them
        ' undoes a write.
        Select Case tmpDevType

            Case 21 'SPS 2000
                'warning: if user wants to create a list with more than 1000 transponders & devices by SPSdb
                If NetworkConfig = 3 And LST_Access.Items.Count > 1000 Then
                    'SPSdb - in access list more than 1000 transponders
                    MsgBox1(t(213), MsgBoxStyle.Exclamation, "[!]")
                End If

            Case 33, 34 'weekday, delta 30
                If strictDbMode = True And LST_Access.Items.Count > 300 Then
                    MsgBox1(t(525) & ": " & t(527) & "/" & t(528) & vbNewLine & t(216), MsgBoxStyle.Exclamation, "[!]") 'ELS, BTX, W-BTX in access list more than 300 transponders
                End If

            Case 50, 52  'CAT/CESP
                If NetworkConfig = 3 And LST_Access.Items.Count > 1000 Then
                    MsgBox1(t(213), MsgBoxStyle.Exclamation, "[!]") 'SPSdb - in access list more than 1000 transponders
                End If

            Case 54 'Cashless
                ' Type 54 takes its 300-entry condition from DB_GetDbMode instead of strictDbMode.
                Select Case DB_GetDbMode()
                    Case 1, 2 'PC, ASA500
                        If (LST_Access.Items.Count > 300) Then MsgBox1(t(525) & ": " & t(527) & "/" & t(528) & vbNewLine & t(216), MsgBoxStyle.Exclamation, "[!]")
                End Select

            Case 64  'PIN
                If LST_Access.Items.Count > 1000 Then
                    MsgBox1(t(214), MsgBoxStyle.Exclamation, "[!]") 'PIN or RFID - in access list more than 1000 transponders
                End If

            Case 65, 71, 73, 75, 77, 79 'CHAP, LOGIN
                If strictDbMode = True And LST_Access.Items.Count > 300 Then
                    MsgBox1(t(525) & ": " & t(527) & "/" & t(528) & vbNewLine & t(216), MsgBoxStyle.Exclamation, "[!]") 'CHAP, W-CHAP, FO-CHAP, WL-CHAP in access list more than 300 transponders
                End If
        End Select
        ' Marking the data saved and disabling Save means the button stays off until something
        ' re-enables it.
        dataSaved = True
        BUT_Save.Enabled = False
        show_trd()
    End Sub

    ''' <summary>
    ''' Every item is selected while the list is hidden, so the list is shown again only once with
    ''' the full selection.
    ''' </summary>
    Private Sub MI_AccessList_SelectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_AccessList_SelectAll.Click
        Dim i As Integer

        LST_Access.Visible = False
        For i = 0 To LST_Access.Items.Count - 1
            LST_Access.SetSelected(i, True)
        Next
        LST_Access.Visible = True
    End Sub

    ''' <summary>
    ''' Same hide, loop and show pattern as select-all, clearing the selection of each item.
    ''' </summary>
    Private Sub MI_AccessList_DeselectAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MI_AccessList_DeselectAll.Click
        Dim i As Integer

        LST_Access.Visible = False
        For i = 0 To LST_Access.Items.Count - 1
            LST_Access.SetSelected(i, False)
        Next
        LST_Access.Visible = True
    End Sub

End Class
