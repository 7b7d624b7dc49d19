' Edits a 16-byte I/O configuration on a form and moves it between the controls, a one-line text
' file and a connected device. Every path uses a 32-character hex string as the common format.
' BuildIOConfig16x2 packs the combo boxes, check boxes and text boxes into it, and ShowIOConfig
' unpacks it into the controls. Saving and writing go through the first; loading and reading go
' through the second. Dependent controls keep the user's last values in their Tag properties. The
' parent combos' SelectedIndexChanged handlers zero and disable those controls or restore them
' from the Tags, and the shared TagDisabled flag stops these programmatic changes from overwriting
' the Tags.
Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports skwcomm4
Imports skwsock4
Friend Class rfioconfigF

    Private XXioCfg32 As String
    Private XXioDesc As String

    ''' <summary>
    ''' Base captions of the two input check boxes. The handlers append " [+]" for checked or "
    ''' [--]" for indeterminate to these texts.
    ''' </summary>
    Private chkE1Text As String
    Private chkE2Text As String

    ''' <summary>
    ''' Last code set through MousePointer. Only 0, 11 and 13 are accepted.
    ''' </summary>
    Private FrmMousePtr As Integer
    ''' <summary>
    ''' True while a button or Shown handler is doing its work. FormClosing cancels any close
    ''' request while it is set.
    ''' </summary>
    Private FrmBusy As Boolean
    ''' <summary>
    ''' Set while handlers change dependent controls in code. The TextChanged, CheckedChanged and
    ''' cbSpec/cbSpecA handlers then skip copying those programmatic values into the Tags that hold
    ''' the user's remembered choices.
    ''' </summary>
    Private TagDisabled As Boolean

    ''' <summary>
    ''' Set by the CheckedChanged handlers from the Tag value before the change. When it says the
    ''' box was checked, the Click handler turns a new Unchecked state into Indeterminate, so
    ''' unchecking a checked box lands on the third state instead.
    ''' </summary>
    Private CheckedE1Before As Boolean
    Private CheckedE2Before As Boolean
    '
    Private IsGuardian As Boolean
    ''' <summary>
    ''' Copied from ELS4PDA_SERVICE at load. It enables the frmX frame and the Save, Read and Ok
    ''' buttons.
    ''' </summary>
    Private RFNM_IOConfig As Boolean

    ''' <summary>
    ''' Target device identity. It is passed to seek_Device and shown in hex in the description
    ''' after a read and in the unsupported-device message.
    ''' </summary>
    Private CURRENT_DEVICE_NUMBER As Integer
    Private CURRENT_DEVICE_TYPE As Byte
    '
    Public Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal MP As Integer)
            ' Stores the code first and then maps it to a cursor: 0 gives the default cursor, 11
            ' the wait cursor and 13 AppStarting. Any other code raises run-time error 5 after it
            ' has already been stored in FrmMousePtr.
            FrmMousePtr = MP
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
        End Set
    End Property
    '
    Private Function ShowIOConfig(ByVal ioCfg32 As String, ByVal ioDesc As String) As Boolean
        ' Unpacks a 32-character hex config into the controls. It returns True only if every
        ' range-checked byte passes; on the first invalid byte it exits with False, and controls
        ' set from earlier bytes keep their new values. Bytes 0 and 2 hold an input index in bits
        ' 0-5 and a check state in bits 6-7. Bytes 1 and 3 hold the input special mode, 4 the
        ' output index, 5 the output mode, 6-7 two times, 8-11 four event codes and 12-15 their
        ' times.
        Dim retVal As Boolean
        Dim n As Integer
        Dim cnt As Integer
        Dim buff(0 To 15) As Byte

        chkEingang1.Checked = False
        chkEingang2.Checked = False

        txtDesc.Text = ioDesc
        cnt = 0
        n = 1
        ' Converts the 16 hex pairs to bytes. n runs 1, 3, ..., 31 while cnt runs 0 to 15, and the
        ' loop stops after the pair at position 31, so characters past 32 are never read.
        Do : buff(cnt) = valHexStrB(Mid$(ioCfg32, n, 2)) : cnt = cnt + 1 : n = n + 2 : Loop Until n > 31
        ' Example: byte &H8A gives index &H8A And &H3F = 10 and state bits &H80, which means
        ' checked. The index must be a valid position in cbEingang1, or the load fails here.
        n = buff(0) And &H3F
        Select Case n
            Case 0 To cbEingang1.ListCount - 1
                cbEingang1.ListIndex = n
            Case Else
                Exit Function
        End Select
        ' Only 00, 80 and C0 are accepted in the top two bits. A byte whose top bits are &H40 is
        ' treated as bad data.
        n = buff(0) And &HC0
        Select Case n
            Case 0
                chkEingang1.CheckState = CheckState.Unchecked
            Case &H80
                chkEingang1.CheckState = CheckState.Checked
            Case &HC0
                chkEingang1.CheckState = CheckState.Indeterminate
            Case Else
                Exit Function
        End Select
        ' The special-mode byte holds cbSpecE1's ItemData (0, 1, &H80, &H81), so it is mapped back
        ' to list positions 0 to 3 here. Any other value fails the load.
        n = buff(1)
        Select Case n
            Case 0, 1
                cbSpecE1.ListIndex = n
            Case &H80
                cbSpecE1.ListIndex = 2
            Case &H81
                cbSpecE1.ListIndex = 3
            Case Else
                Exit Function
        End Select

        n = buff(2) And &H3F
        Select Case n
            Case 0 To cbEingang2.ListCount - 1
                cbEingang2.ListIndex = n
            Case Else
                Exit Function
        End Select
        n = buff(2) And &HC0
        Select Case n
            Case 0
                chkEingang2.CheckState = CheckState.Unchecked
            Case &H80
                chkEingang2.CheckState = CheckState.Checked
            Case &HC0
                chkEingang2.CheckState = CheckState.Indeterminate
            Case Else
                Exit Function
        End Select
        n = buff(3)
        Select Case n
            Case 0, 1
                cbSpecE2.ListIndex = n
            Case &H80
                cbSpecE2.ListIndex = 2
            Case &H81
                cbSpecE2.ListIndex = 3
            Case Else
                Exit Function
        End Select

        ' The output byte is a plain list index, matching the ItemData 0 to 6 that Load gives
        ' cbAusgang.
        n = buff(4)
        Select Case n
            Case 0 To cbAusgang.ListCount - 1
                cbAusgang.ListIndex = n
            Case Else
                Exit Function
        End Select

        ' Only 0 and &H80 are valid here, the two ItemData values of cbSpecA.
        n = buff(5)
        Select Case n
            Case 0
                cbSpecA.ListIndex = 0
            Case &H80
                cbSpecA.ListIndex = 1
            Case Else
                Exit Function
        End Select

        ' Time bytes are shown as decimal 0 to 255 without further checks.
        n = buff(6)
        txtZeitA.Text = n
        n = buff(7)
        txtZeitB.Text = n

        ' A zero event byte is read as 255, the ItemData of entry 0 that FillEventCb adds, so a
        ' zeroed block selects that entry. A code missing from the list only beeps: the previous
        ' selection stays and the load still succeeds.
        If buff(8) = 0 Then buff(8) = 255
        With cbEvent1
            For n = 0 To .ListCount - 1
                If .ItemData(n) = buff(8) Then
                    .ListIndex = n
                    Exit For
                End If
            Next
            If n = .ListCount Then beepZ()
        End With
        If buff(9) = 0 Then buff(9) = 255
        With cbEvent2
            For n = 0 To .ListCount - 1
                If .ItemData(n) = buff(9) Then
                    .ListIndex = n
                    Exit For
                End If
            Next
            If n = .ListCount Then beepZ()
        End With
        If buff(10) = 0 Then buff(10) = 255
        With cbEvent3
            For n = 0 To .ListCount - 1
                If .ItemData(n) = buff(10) Then
                    .ListIndex = n
                    Exit For
                End If
            Next
            If n = .ListCount Then beepZ()
        End With
        If buff(11) = 0 Then buff(11) = 255
        With cbEvent4
            For n = 0 To .ListCount - 1
                If .ItemData(n) = buff(11) Then
                    .ListIndex = n
                    Exit For
                End If
            Next
            If n = .ListCount Then beepZ()
        End With

        n = buff(12)
        txtEventTime1.Text = n
        n = buff(13)
        txtEventTime2.Text = n
        n = buff(14)
        txtEventTime3.Text = n
        n = buff(15)
        txtEventTime4.Text = n

        ' Runs the dependency handlers explicitly, so the enabled states match the loaded
        ' selections even when a ListIndex assignment above kept the same index and raised no
        ' event. For output entries 0, 5 and 6, cbAusgang's handler replaces the loaded times with
        ' 255.
        cbEingang1_SelectedIndexChanged(Me, New System.EventArgs)
        cbEingang2_SelectedIndexChanged(Me, New System.EventArgs)
        cbAusgang_SelectedIndexChanged(Me, New System.EventArgs)
        retVal = True

        Return retVal
    End Function
    '
    Private Sub LoadIOConfig()
        ' Lets the user pick a .rfconf file, reads its first line and hands it to ShowIOConfig. A
        ' file of the wrong size, or data that ShowIOConfig rejects, produces an invalid-data
        ' message. Run-time errors are reported through Display_ErrMsg. Every exit after the
        ' dialog passes through Exit_Here, which restores the cursor.
        On Error GoTo Error_Handler

        Dim r As DialogResult
        Dim s0 As String
        Dim fnam As String
        Dim fpath As String
        Dim file_id As Integer
        Dim file_len As Long
        Dim line_buff As String
        Dim ioCfg32 As FixedLengthString
        Dim ioDesc As String

        ' Load and save share one last-used-folder setting in the VB registry store, falling back
        ' to WorkingDir0 when it is empty.
        fpath = GetSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", "")
        If fpath = "" Then fpath = WorkingDir0
        '
        With ofDlg
            .Title = t(565) & " ..."
            .Filter = using2S("# (*.rfconf)|*.rfconf|# (*.*)|*.*", t(591), t(592))
            .DefaultExt = "rfconf"
            .FileName = ""
            .InitialDirectory = fpath
            .RestoreDirectory = False
            r = .ShowDialog()
            DoEvents()
            fnam = .FileName
        End With
        If r <> DialogResult.OK Then Exit Sub
        ' With RestoreDirectory False the dialog leaves the current directory at the chosen
        ' folder, so CurDir is remembered as the last-used folder. The ChDir below switches back
        ' to WorkingDir0.
        fpath = CurDir()
        SaveSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", fpath)
        MousePointer = 13
        Pause(50)
        ChDir(WorkingDir0)
        '
        ioDesc = ""

        file_id = FreeFile()
        FileOpen(file_id, fnam, OpenMode.Binary, OpenAccess.Read, OpenShare.LockReadWrite)
        file_len = LOF(file_id)
        ' Accepts 16 to 94 bytes. SaveIOConfig writes 32 hex characters, the description and a
        ' CR/LF, so a description of up to 60 characters fits the limit (32 + 60 + 2 = 94).
        If file_len >= 16 And file_len <= 64 + 30 Then
            line_buff = LineInput(file_id)
            ' The fixed-length string holds the 32-character hex block. Everything after character
            ' 32 on the line becomes the description.
            ioCfg32 = New FixedLengthString(32)
            ioCfg32.Value = StringS("-", 32)
            ioCfg32.Value = Mid(line_buff, 1, 32)
            ioDesc = Mid(line_buff, 33)
            FileClose(file_id)
            ' Only a True result skips the Bad_Data message. Both a size failure and a parse
            ' failure fall through to it.
            If ShowIOConfig(ioCfg32.Value, ioDesc) Then GoTo Exit_Here
        Else
            FileClose(file_id)
        End If
        GoTo Bad_Data

Exit_Here:
        MousePointer = 0

        Exit Sub
Error_Handler:
        ' Resume returns through Exit_Here so the cursor is reset even after an error.
        Display_ErrMsg(Err, Name, "LoadIOConfig", "", False)
        Resume Exit_Here
Bad_Data:
        If LG_GR Then
            s0 = using1S("Ungültige Konfigurationssdaten in Datei: #.!", fnam)
        Else
            s0 = using1S("Invalid configuration data in file: #.!", fnam)
        End If
        MsgBox(s0, MsgBoxStyle.Exclamation)
        GoTo Exit_Here
    End Sub

    Private Sub SaveIOConfig()
        ' Asks for a target file, suggesting the description as its name. It writes one line: the
        ' 32-character hex block from BuildIOConfig16x2 immediately followed by the description,
        ' which is the layout LoadIOConfig splits at character 32.
        On Error GoTo Error_Handler

        Dim r As DialogResult
        Dim s0 As String
        Dim fnam As String
        Dim ioDesc As String
        Dim fpath As String
        Dim file_id As Integer
        Dim ioCfg32 As String

        fpath = GetSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", "")
        If fpath = "" Then fpath = WorkingDir0
        '
        With sfDlg
            .Title = t(566) & " ..."
            .Filter = using2S("# (*.rfconf)|*.rfconf|# (*.*)|*.*", t(591), t(592))
            .DefaultExt = "rfconf"
            .FileName = txtDesc.Text & ".rfconf"
            .InitialDirectory = fpath
            .RestoreDirectory = False
            r = .ShowDialog()
            DoEvents()
            fnam = .FileName
        End With
        If r <> DialogResult.OK Then Exit Sub
        fpath = CurDir()
        SaveSetting(AppTitle, "Settings", "rfioconfigF_LastUsedDir", fpath)
        MousePointer = 11
        Pause(50)
        ChDir(WorkingDir0)
        '
        ioCfg32 = BuildIOConfig16x2()
        ioDesc = txtDesc.Text
        file_id = FreeFile()
        ' OpenMode.Output replaces the contents of an existing file.
        FileOpen(file_id, fnam, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        PrintLine(file_id, ioCfg32 & ioDesc)
        FileClose(file_id)

Exit_Here:
        MousePointer = 0

        Exit Sub
Error_Handler:
        ' Closes the file number if one was obtained before the error, then reports the error.
        If file_id <> 0 Then FileClose(file_id)
        Display_ErrMsg(Err, Name, "SaveIOConfig", "", False)
        Resume Exit_Here
    End Sub

    ''' <summary>
    ''' QueryIOConfig and AssignIOConfig both return True without doing anything else. Shown calls
    ''' QueryIOConfig, and cmdOk closes the form when AssignIOConfig returns True.
    ''' </summary>
    Private Function QueryIOConfig() As Boolean
        Return True
    End Function

    Private Function AssignIOConfig() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Reads the 16-byte block from the located device and converts it into the hex form that
    ''' ShowIOConfig expects. On success it labels the description with the device type and number.
    ''' It returns False when the device call returns 0 or when ShowIOConfig rejects the block.
    ''' </summary>
    Private Function ReadIOConfig() As Boolean
        Dim retVal As Boolean
        Dim s0 As String
        Dim b As Byte
        Dim buffx(0 To 15) As Byte
        Dim cnt As Integer
        Dim n As Integer
        Dim xio32 As String

        s0 = ""

        ' A result of 0 from the device read counts as failure and only shows the message text.
        If PROTECTOR_ReadRFProtConfig(buffx(0)) = 0 Then
            MsgBox1(t(594), MsgBoxStyle.Exclamation, "[!]")
        Else
            xio32 = StringS(vbNullChar, 32)
            n = 1
            cnt = 0
            ' Each byte becomes two hex characters at positions 1, 3, ..., 31; for example, byte
            ' &H8A writes "8A". The empty description passed next is overwritten after a
            ' successful parse.
            Do : b = buffx(cnt) : Mid$(xio32, n, 2) = hex0(b, 2) : n = n + 2 : cnt = cnt + 1 : Loop Until cnt > 15

            If Not ShowIOConfig(xio32, s0) Then
                beepZ()
                Exit Function
            End If
            txtDesc.Text = "NMRF-IO-CFG: " & hex0(CURRENT_DEVICE_TYPE, 2) & "." & hex0(CURRENT_DEVICE_NUMBER, 8)
            retVal = True
        End If
        Return retVal
    End Function
    '
    Private Function WriteIOConfig() As Boolean
        ' Packs the controls with BuildIOConfig16x2 and converts the hex string back into 16 bytes
        ' for the device call. A result of 0 shows the write-failure text. Otherwise a success
        ' message appears in German or English, chosen by LG_GR.
        Dim retVal As Boolean
        Dim s0 As String
        Dim b As Byte
        Dim cnt As Integer
        Dim n As Integer
        Dim xio32 As String
        Dim buffx(0 To 15) As Byte

        xio32 = BuildIOConfig16x2()
        cnt = 0
        n = 1
        ' The loop ends once n passes 32, right after the pair at position 31, giving exactly 16
        ' bytes.
        Do : b = valHexStrB(Mid$(xio32, n, 2)) : buffx(cnt) = b : n = n + 2 : cnt = cnt + 1 : Loop Until n > 32

        If PROTECTOR_WriteRFProtConfig(buffx(0)) = 0 Then
            MsgBox1(t(593), MsgBoxStyle.Exclamation, "[!]")
        Else
            If LG_GR Then
                s0 = "Konfiguration wurde ohne Fehler programmiert."
            Else
                s0 = "Configuration has been successfully programmed."
            End If
            MsgBox1(s0, MsgBoxStyle.Information, "")
            retVal = True
        End If
        Return retVal
    End Function

    Private Sub WriteOrReadConfig(ByVal bShallWrite As Boolean)
        ' Shared driver for the Read and Write buttons. It logs the request, opens the port and
        ' locates the device, and runs the read or write only for device types &H22, &H4B and
        ' &H4F. Setup failures and unsupported types close the link with domComDll_closeIr, while
        ' the supported path ends with cleanup_Communication. The Boolean result of the read or
        ' write is discarded.
        Dim s0 As String

        If bShallWrite Then
            PDA_log("DEV: user wants to write NMIO-Config to a device [0036]")
        Else
            PDA_log("DEV: user wants to read NMIO-Config from a device [0037]")
        End If
        If Not prepare_Communication(ActisysComPort) Then

            MsgBox1(t(615), MsgBoxStyle.Exclamation, "[!]")
            domComDll_closeIr()
            Exit Sub
        End If
        If Not seek_Device(CURRENT_DEVICE_TYPE, CURRENT_DEVICE_NUMBER, True) Then
            MsgBox1(t(77), MsgBoxStyle.Exclamation, "[!]")
            domComDll_closeIr()
            Exit Sub
        End If
        Select Case CURRENT_DEVICE_TYPE
            Case &H22, &H4B, &H4F
                If bShallWrite Then
                    WriteIOConfig()
                Else
                    ReadIOConfig()
                End If

                cleanup_Communication()
                Exit Sub
            Case Else
        End Select
        If LG_GR Then
            s0 = using2S("Gerät: #.#", hex0(CURRENT_DEVICE_TYPE, 2), hex0(CURRENT_DEVICE_NUMBER, 8)) & vbCrLf
            s0 &= "Keine RF-NetManager-Konfiguration mit diesem Gerät möglich.!"
        Else
            s0 = using2S("Device: #.#", hex0(CURRENT_DEVICE_TYPE, 2), hex0(CURRENT_DEVICE_NUMBER, 8)) & vbCrLf
            s0 &= "RF-NetManager-Configuration with this device is not possible.!"
        End If
        MsgBox1(s0, MsgBoxStyle.Exclamation, "")
        domComDll_closeIr()
    End Sub
    '
    Private Function CheckIOConfig() As Boolean
        ' Requires a non-blank description, trimmed of spaces. SaveIOConfig uses it as the default
        ' file name, and Save, Write and Ok all call this first. On failure it focuses the field
        ' and beeps.
        Dim retVal As Boolean
        Dim devString As String

        devString = Trim(txtDesc.Text)
        If devString = "" Then
            xSetFocus(txtDesc)
            beepZ()
            Exit Function
        End If
        retVal = True

        Return retVal
    End Function
    '
    Private Function BuildIOConfig16x2() As String
        ' Inverse of ShowIOConfig. It fills 16 values in byte order and writes each as two hex
        ' digits into a 32-character string. Combo values come from the ItemData of the selected
        ' entry, and text fields go through valI. Example: input index 10 with its box
        ' indeterminate gives 10 Or &HC0 = &HCA, written as "CA".
        Dim retVal As String
        Dim myIOKonfig(0 To 15) As Integer
        Dim bi As Integer
        Dim wrkx As Integer

        bi = 0

        ' Indeterminate has to be tested first, because a WinForms CheckBox also reports Checked =
        ' True in that state.
        If chkEingang1.CheckState = CheckState.Indeterminate Then
            wrkx = &HC0
        ElseIf chkEingang1.Checked Then
            wrkx = &H80
        Else
            wrkx = 0
        End If
        With cbEingang1
            myIOKonfig(bi) = .ItemData(.ListIndex) Or wrkx
        End With
        bi = bi + 1

        With cbSpecE1
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        If chkEingang2.CheckState = CheckState.Indeterminate Then
            wrkx = &HC0
        ElseIf chkEingang2.Checked Then
            wrkx = &H80
        Else
            wrkx = 0
        End If
        With cbEingang2
            myIOKonfig(bi) = .ItemData(.ListIndex) Or wrkx
        End With
        bi = bi + 1

        With cbSpecE2
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        With cbAusgang
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        With cbSpecA
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        myIOKonfig(bi) = valI(txtZeitA.Text)
        bi = bi + 1

        myIOKonfig(bi) = valI(txtZeitB.Text)
        bi = bi + 1

        With cbEvent1
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        With cbEvent2
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        With cbEvent3
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        With cbEvent4
            myIOKonfig(bi) = .ItemData(.ListIndex)
        End With
        bi = bi + 1

        myIOKonfig(bi) = valI(txtEventTime1.Text)
        bi = bi + 1

        myIOKonfig(bi) = valI(txtEventTime2.Text)
        bi = bi + 1

        myIOKonfig(bi) = valI(txtEventTime3.Text)
        bi = bi + 1

        myIOKonfig(bi) = valI(txtEventTime4.Text)

        Dim pos0 As Integer
        Dim cnt0 As Integer

        ' Pre-filled with "0", so the string has all 32 positions before the 16 pairs are written
        ' into it by Mid$.
        retVal = StringC("0"c, 32)
        pos0 = 1
        For cnt0 = 0 To 15

            Mid$(retVal, pos0, 2) = hex0(myIOKonfig(cnt0), 2)
            pos0 = pos0 + 2
        Next

        Return retVal
    End Function
    Private Sub FillEventCb()
        ' Fills cbEvent1 with the selectable event codes as ItemData, with entry 0 holding 255,
        ' the value ShowIOConfig substitutes for a zero byte. It then copies the same texts and
        ' codes into cbEvent2 to cbEvent4 so all four slots share one code table. The codes need
        ' to stay distinct, because ShowIOConfig selects the first entry whose ItemData matches.
        Dim cnt As Integer
        With cbEvent1
            .AddItem(t(551), 0) : .ItemData(0) = 255
            cnt = 1
            .AddItem(t(344), cnt) : .ItemData(cnt) = 100
            cnt += 1 : .AddItem(t(357), cnt) : .ItemData(cnt) = &H71
            cnt += 1 : .AddItem(t(360), cnt) : .ItemData(cnt) = &H74
            cnt += 1 : .AddItem(t(407), cnt) : .ItemData(cnt) = &HA3
            cnt += 1 : .AddItem(t(408), cnt) : .ItemData(cnt) = &HA4

            cnt += 1 : .AddItem(t(361), cnt) : .ItemData(cnt) = &H75

            cnt += 1 : .AddItem(t(362), cnt) : .ItemData(cnt) = &H76
            cnt += 1 : .AddItem(t(363), cnt) : .ItemData(cnt) = &H77
            cnt += 1 : .AddItem(t(364), cnt) : .ItemData(cnt) = &H78
            cnt += 1 : .AddItem(t(365), cnt) : .ItemData(cnt) = &H79
            cnt += 1 : .AddItem(t(366), cnt) : .ItemData(cnt) = &H7A
            cnt += 1 : .AddItem(t(367), cnt) : .ItemData(cnt) = &H7B

            cnt += 1 : .AddItem(t(371), cnt) : .ItemData(cnt) = &H7F
            cnt += 1 : .AddItem(t(372), cnt) : .ItemData(cnt) = &H80
            cnt += 1 : .AddItem(t(373), cnt) : .ItemData(cnt) = &H81
            cnt += 1 : .AddItem(t(374), cnt) : .ItemData(cnt) = &H82
            cnt += 1 : .AddItem(t(375), cnt) : .ItemData(cnt) = &H83
            cnt += 1 : .AddItem(t(377), cnt) : .ItemData(cnt) = &H85

            cnt += 1 : .AddItem(t(381), cnt) : .ItemData(cnt) = &H89
            cnt += 1 : .AddItem(t(382), cnt) : .ItemData(cnt) = &H8A
            cnt += 1 : .AddItem(t(383), cnt) : .ItemData(cnt) = &H8B
            cnt += 1 : .AddItem(t(384), cnt) : .ItemData(cnt) = &H8C
            cnt += 1 : .AddItem(t(385), cnt) : .ItemData(cnt) = &H8D
            cnt += 1 : .AddItem(t(386), cnt) : .ItemData(cnt) = &H8E
            cnt += 1 : .AddItem(t(388), cnt) : .ItemData(cnt) = &H90
            cnt += 1 : .AddItem(t(389), cnt) : .ItemData(cnt) = &H91
            cnt += 1 : .AddItem(t(390), cnt) : .ItemData(cnt) = &H92
            cnt += 1 : .AddItem(t(391), cnt) : .ItemData(cnt) = &H93
            cnt += 1 : .AddItem(t(392), cnt) : .ItemData(cnt) = &H94
            cnt += 1 : .AddItem(t(393), cnt) : .ItemData(cnt) = &H95

            cnt += 1 : .AddItem(t(395), cnt) : .ItemData(cnt) = &H97
            cnt += 1 : .AddItem(t(396), cnt) : .ItemData(cnt) = &H98

            cnt += 1 : .AddItem(t(404), cnt) : .ItemData(cnt) = &HA0
            cnt += 1 : .AddItem(t(405), cnt) : .ItemData(cnt) = &HA1

            cnt += 1 : .AddItem(t(420), cnt) : .ItemData(cnt) = &HB0
            cnt += 1 : .AddItem(t(421), cnt) : .ItemData(cnt) = &HB1
            cnt += 1 : .AddItem(t(422), cnt) : .ItemData(cnt) = &HB2
            cnt += 1 : .AddItem(t(428), cnt) : .ItemData(cnt) = &HB8
            cnt += 1 : .AddItem(t(429), cnt) : .ItemData(cnt) = &HB9
            cnt += 1 : .AddItem(t(430), cnt) : .ItemData(cnt) = &HBA
            cnt += 1 : .AddItem(t(436), cnt) : .ItemData(cnt) = &HC0
            cnt += 1 : .AddItem(t(437), cnt) : .ItemData(cnt) = &HC1
            cnt += 1 : .AddItem(t(438), cnt) : .ItemData(cnt) = &HC2
            cnt += 1 : .AddItem(t(439), cnt) : .ItemData(cnt) = &HC3
            cnt += 1 : .AddItem(t(440), cnt) : .ItemData(cnt) = &HC4
            cnt += 1 : .AddItem(t(441), cnt) : .ItemData(cnt) = &HC5
            cnt += 1 : .AddItem(t(442), cnt) : .ItemData(cnt) = &HC6
            cnt += 1 : .AddItem(t(443), cnt) : .ItemData(cnt) = &HC7
            cnt += 1 : .AddItem(t(444), cnt) : .ItemData(cnt) = &HC8
            cnt += 1 : .AddItem(t(445), cnt) : .ItemData(cnt) = &HC9

            cnt += 1 : .AddItem(t(465), cnt) : .ItemData(cnt) = &HDD
            cnt += 1 : .AddItem(t(466), cnt) : .ItemData(cnt) = &HDE
            cnt += 1 : .AddItem(t(467), cnt) : .ItemData(cnt) = &HDF
            cnt += 1 : .AddItem(t(468), cnt) : .ItemData(cnt) = &HE0
            cnt += 1 : .AddItem(t(469), cnt) : .ItemData(cnt) = &HE1
            cnt += 1 : .AddItem(t(470), cnt) : .ItemData(cnt) = &HE2

            cnt += 1 : .AddItem(t(473), cnt) : .ItemData(cnt) = &HE5
            cnt += 1 : .AddItem(t(474), cnt) : .ItemData(cnt) = &HE6
            cnt += 1 : .AddItem(t(475), cnt) : .ItemData(cnt) = &HE7
            cnt += 1 : .AddItem(t(476), cnt) : .ItemData(cnt) = &HE8
            cnt += 1 : .AddItem(t(477), cnt) : .ItemData(cnt) = &HE9
            cnt += 1 : .AddItem(t(478), cnt) : .ItemData(cnt) = &HEA
            cnt += 1 : .AddItem(t(479), cnt) : .ItemData(cnt) = &HEB
            cnt += 1 : .AddItem(t(480), cnt) : .ItemData(cnt) = &HEC
            cnt += 1 : .AddItem(t(481), cnt) : .ItemData(cnt) = &HED
            cnt += 1 : .AddItem(t(482), cnt) : .ItemData(cnt) = &HEE
        End With
        Dim i0 As Integer
        For i0 = 0 To cbEvent1.ListCount - 1
            cbEvent2.AddItem(cbEvent1.List(i0), i0)
            cbEvent2.ItemData(i0) = cbEvent1.ItemData(i0)
            cbEvent3.AddItem(cbEvent1.List(i0), i0)
            cbEvent3.ItemData(i0) = cbEvent1.ItemData(i0)
            cbEvent4.AddItem(cbEvent1.List(i0), i0)
            cbEvent4.ItemData(i0) = cbEvent1.ItemData(i0)
        Next
        ' Each slot starts at entry 0, which the cbEvent handlers treat as no event by zeroing and
        ' disabling the matching time box.
        cbEvent1.ListIndex = 0
        cbEvent2.ListIndex = 0
        cbEvent3.ListIndex = 0
        cbEvent4.ListIndex = 0
    End Sub
    Private Sub cmdLoad_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdLoad.Click
        ' FrmBusy brackets the load, so FormClosing refuses to close the form while the dialog and
        ' file access are in progress.
        FrmBusy = True
        LoadIOConfig()
        FrmBusy = False
    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
        ' Saving needs a description; without one CheckIOConfig has already focused the field and
        ' beeped.
        FrmBusy = True
        If Not CheckIOConfig() Then
        Else
            SaveIOConfig()
        End If
        FrmBusy = False
    End Sub

    Private Sub cmdRead_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRead.Click
        FrmBusy = True
        ' Shows the wait cursor and pauses briefly before the device exchange, then resets the
        ' cursor when WriteOrReadConfig returns.
        MousePointer = 11
        Pause(50)
        WriteOrReadConfig(False)
        MousePointer = 0
        FrmBusy = False
    End Sub

    Private Sub cmdWrite_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdWrite.Click
        FrmBusy = True
        ' Writing needs a description, the same check as Save, although a read does not.
        If Not CheckIOConfig() Then
        Else
            MousePointer = 11
            Pause(50)
            WriteOrReadConfig(True)
            MousePointer = 0
        End If
        FrmBusy = False
    End Sub

    Private Sub cmdOk_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOk.Click
        ' b stays False when the check fails, so the form closes only after a successful assign.
        Dim b As Boolean
        FrmBusy = True
        If Not CheckIOConfig() Then
        Else
            MousePointer = 11
            Pause(50)
            b = AssignIOConfig()
            MousePointer = 0
        End If
        FrmBusy = False
        If b Then
            Me.Close()
        End If
    End Sub

    Private Sub cmdEsc_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdEsc.Click
        ' The close still passes through FormClosing, so it is refused while FrmBusy is set.
        Me.Close()
    End Sub

    Private Sub rfioconfigF_Shown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Shown
        ' Runs once when the form is first displayed, with the busy flag and wait cursor around
        ' the query, and then moves focus to the cancel button.
        FrmBusy = True
        MousePointer = 11
        Pause(100)
        QueryIOConfig()
        xSetFocus(cmdEsc)
        MousePointer = 0
        FrmBusy = False
    End Sub

    Private Sub rfioconfigF_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Builds every list and caption before the form appears. ItemData is set to match what
        ' BuildIOConfig16x2 writes and ShowIOConfig expects: input lists use their index, special
        ' lists use 0/1/&H80/&H81, the output list uses 0 to 6 and the output mode uses 0/&H80.
        Dim i0 As Integer
        Dim s0 As String
        Dim tt As String
        '
        IsGuardian = devicesF.GetCurrentDeviceTyp = &H22s
        With Me
            .Text = t(558) & " DOM RF NetManager"
            .CenterToParent()
        End With
        frmX.Text = ""

        frm1.Text = TTText(t(47) & " 1, 2")

        frm2.Text = TTText(t(46))
        frm3.Text = TTText(Format2(t(583) & " / " & t(555), t(199) & "."))

        lblDesc.Text = t(53) & " :"

        With lblEingang1
            .Text = using1I(t(549), 1)
        End With
        With cbEingang1
            .AddItem(t(550), 0)
            .AddItem(t(571), 1)
            .AddItem(t(572), 2)
            .AddItem(t(573), 3)
            .AddItem(t(574), 4)
            .AddItem(t(575), 5)
            .AddItem(t(576), 6)
            .AddItem(t(577), 7)
            .AddItem(t(578), 8)
            .AddItem(t(579), 9)
            .AddItem(t(580), 10)
            .AddItem(t(581), 11)
            .AddItem(t(582), 12)
            ' MaxDropDownItems equals the entry count, so the whole list drops down without
            ' scrolling.
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        chkE1Text = using1I(t(552), 1)
        chkEingang1.Text = chkE1Text
        With lblSpecE1
            .Text = using1I(t(553), 1) & " :"
        End With
        With cbSpecE1
            .AddItem(t(559), 0) : .ItemData(0) = &H0
            .AddItem(t(560), 1) : .ItemData(1) = &H1
            .AddItem(t(561), 2) : .ItemData(2) = &H80
            .AddItem(t(562), 3) : .ItemData(3) = &H81
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        With lblEingang2
            .Text = using1I(t(549), 2)
        End With
        With cbEingang2
            ' Copies input 1's 13 entries and also sets cbEingang1's ItemData in the same loop.
            ' Both input lists end up with ItemData equal to the index, the value stored in the
            ' low six bits of bytes 0 and 2.
            For i0 = 0 To 12
                .AddItem(cbEingang1.List(i0), i0)
                .ItemData(i0) = i0
                cbEingang1.ItemData(i0) = i0
            Next
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        chkE2Text = using1I(t(552), 2)
        chkEingang2.Text = chkE2Text
        With lblSpecE2
            .Text = using1I(t(553), 2) & " :"
        End With
        With cbSpecE2
            For i0 = 0 To 3
                .AddItem(cbSpecE1.List(i0), i0)
                .ItemData(i0) = cbSpecE1.ItemData(i0)
            Next
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        With lblAusgang
            .Text = t(557)
        End With
        With cbAusgang
            .AddItem(t(551), 0)
            ' s0 also feeds the Read button caption further down, so it still holds this device
            ' name at that point.
            If IsGuardian Then
                s0 = "ELS Guardian"
            Else
                s0 = "ELS Protector"
            End If
            .AddItem(using1S(t(584), s0), 1)
            .AddItem(using1S(t(585), s0), 2)
            .AddItem(using1S(t(586), s0), 3)
            .AddItem(using1S(t(587), s0), 4)
            .AddItem(t(588), 5)
            .AddItem(t(589), 6)
            For i0 = 0 To 6
                .ItemData(i0) = i0
            Next
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        With cbSpecA
            .AddItem(t(563), 0)
            .AddItem(t(564), 1)
            .ItemData(0) = &H0
            .ItemData(1) = &H80
            .MaxDropDownItems = .ListCount
            .ListIndex = 0
        End With
        With lblZeitA
            .Text = Format2(t(555), t(199) & ".") & " :"
        End With
        With lblZeitB
            .Text = Format2(t(556), t(199) & ".") & " :"
        End With
        txtZeitA.Text = "0"
        txtZeitB.Text = "0"
        With lblSpecA
            .Text = t(554) & " :"
        End With
        FillEventCb()
        txtEventTime1.Text = "0"
        txtEventTime2.Text = "0"
        txtEventTime3.Text = "0"
        txtEventTime4.Text = "0"

        ' One tooltip text is shared by time A and the four event time boxes; txtZeitB gets none.
        With ToolTip1
            tt = TTText(t(590))
            .SetToolTip(txtZeitA, tt)
            .SetToolTip(txtEventTime1, tt)
            .SetToolTip(txtEventTime2, tt)
            .SetToolTip(txtEventTime3, tt)
            .SetToolTip(txtEventTime4, tt)
        End With

        cmdLoad.Text = t(565)   'Load ...
        cmdSave.Text = t(566)   'Save ...

        cmdRead.Text = using1S(t(567), s0)   'Read
        cmdWrite.Text = t(568)  'Write
        cmdOk.Text = "&" & t(570)  'Ok
        cmdEsc.Text = t(569)    'Cancel

        ' Load, Write and Cancel stay enabled whatever this flag says. Ok is hidden in every case.
        RFNM_IOConfig = ELS4PDA_SERVICE
        frmX.Enabled = RFNM_IOConfig
        cmdSave.Enabled = RFNM_IOConfig
        cmdRead.Enabled = RFNM_IOConfig
        cmdOk.Enabled = RFNM_IOConfig
        cmdOk.Visible = False
    End Sub

    Private Sub rfioconfigF_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A close request during a running operation beeps and is cancelled, including one from
        ' cmdEsc or the window frame.
        If FrmBusy Then
            beepZ()
            eventArgs.Cancel = True
        Else
        End If
    End Sub
    Private Sub CheckTuerOffenOk()
        ' Enables the second time box only when either input selects list entry 8, 9, 10 or 11;
        ' otherwise the box is set to 0 and disabled. When enabled it is refilled from its Tag, so
        ' the user's last value reappears. Both input handlers call it while TagDisabled is set,
        ' so writing 0 here leaves that Tag intact.
        Dim cbi1 As Boolean
        Dim cbi2 As Boolean
        Select Case cbEingang1.ListIndex
            Case 8, 9, 10, 11
                cbi1 = True
        End Select
        Select Case cbEingang2.ListIndex
            Case 8, 9, 10, 11
                cbi2 = True
        End Select
        With txtZeitB
            If (cbi1 Or cbi2) = False Then
                .Text = "0"
                .Enabled = False
            Else
                .Text = CStr(valI(.Tag))
                .Enabled = True
            End If
        End With
    End Sub
    Private Sub chkEingang1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEingang1.Click
        ' Runs after CheckedChanged has set CheckedE1Before. A click that leaves the box unchecked
        ' after it was checked is turned into Indeterminate, which in turn raises CheckedChanged
        ' again.
        With chkEingang1
            If .CheckState = CheckState.Unchecked Then
                If CheckedE1Before Then
                    .CheckState = CheckState.Indeterminate
                End If
            End If
        End With
    End Sub
    '
    Private Sub chkEingang1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEingang1.CheckedChanged
        ' Records the state in Tag as "0", "1" or "2" (unchecked, checked, indeterminate) and
        ' updates the caption. It is skipped while TagDisabled is set, so cbEingang1's resets keep
        ' the remembered state.
        If TagDisabled Then Exit Sub
        With chkEingang1
            ' The old Tag is read before it is overwritten, which gives the Click handler the
            ' previous state.
            CheckedE1Before = (CStr(.Tag) = "1")
            If .CheckState = CheckState.Indeterminate Then
                .Text = chkE1Text & " [--]"
                .Tag = "2"
            ElseIf .Checked Then
                .Text = chkE1Text & " [+]"
                .Tag = "1"
            Else
                .Text = chkE1Text
                .Tag = "0"
            End If
        End With
    End Sub
    Private Sub cbEingang1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEingang1.SelectedIndexChanged
        ' Entry 0 disables the check box and special-mode list and forces both to their defaults.
        ' Any other entry re-enables them and restores their states from the Tags; for example,
        ' Tag "2" brings back Indeterminate. TagDisabled is held for the whole body, so these
        ' assignments leave the Tags as the user last set them.
        Dim checkboxState As Integer
        Dim selectState As Integer

        TagDisabled = True
        With chkEingang1
            If cbEingang1.ListIndex = 0 Then
                .Text = chkE1Text
                .Checked = False
                .Enabled = False
                cbSpecE1.ListIndex = 0
                cbSpecE1.Enabled = False
                cbEingang1.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                checkboxState = valI(.Tag)
                selectState = valI(cbSpecE1.Tag)
                Select Case checkboxState
                    Case 1
                        .Text = chkE1Text & " [+]"
                        .CheckState = CheckState.Checked
                    Case 2
                        .Text = chkE1Text & " [--]"
                        .CheckState = CheckState.Indeterminate
                    Case Else
                        .Text = chkE1Text
                        .CheckState = CheckState.Unchecked
                End Select
                .Enabled = True
                cbSpecE1.ListIndex = selectState
                cbSpecE1.Enabled = True
                cbEingang1.ForeColor = System.Drawing.Color.Blue
            End If
        End With
        CheckTuerOffenOk()
        TagDisabled = False
    End Sub
    Private Sub cbSpecE1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSpecE1.SelectedIndexChanged
        ' Remembers the user's special-mode choice, so cbEingang1's handler can restore it after
        ' the input has been set to entry 0 and back.
        If TagDisabled Then Exit Sub
        With cbSpecE1
            .Tag = CStr(.ListIndex)
        End With
    End Sub
    Private Sub chkEingang2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEingang2.Click
        ' Same three-state handling as chkEingang1_Click, applied to the second input's check box.
        With chkEingang2
            If .CheckState = CheckState.Unchecked Then
                If CheckedE2Before Then
                    .CheckState = CheckState.Indeterminate
                End If
            End If
        End With
    End Sub
    '
    Private Sub chkEingang2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEingang2.CheckedChanged
        ' Same Tag bookkeeping as chkEingang1_CheckedChanged, for the second input.
        If TagDisabled Then Exit Sub
        With chkEingang2
            CheckedE2Before = (CStr(.Tag) = "1")
            If .CheckState = CheckState.Indeterminate Then
                .Text = chkE2Text & " [--]"
                .Tag = "2"
            ElseIf .Checked Then
                .Text = chkE2Text & " [+]"
                .Tag = "1"
            Else
                .Text = chkE2Text
                .Tag = "0"
            End If
        End With
    End Sub
    '
    Private Sub cbEingang2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEingang2.SelectedIndexChanged
        ' Same enable, disable and restore logic as cbEingang1_SelectedIndexChanged, applied to
        ' input 2, its check box and cbSpecE2.
        Dim checkboxState As Integer
        Dim selectState As Integer

        TagDisabled = True
        With chkEingang2
            If cbEingang2.ListIndex = 0 Then
                .Text = chkE2Text
                .Checked = False
                .Enabled = False
                cbSpecE2.ListIndex = 0
                cbSpecE2.Enabled = False
                cbEingang2.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                checkboxState = valI(.Tag)
                selectState = valI(cbSpecE2.Tag)
                Select Case checkboxState
                    Case 1
                        .Text = chkE2Text & " [+]"
                        .CheckState = CheckState.Checked
                    Case 2
                        .Text = chkE2Text & " [--]"
                        .CheckState = CheckState.Indeterminate
                    Case Else
                        .Text = chkE2Text
                        .CheckState = CheckState.Unchecked
                End Select
                .Enabled = True
                cbSpecE2.ListIndex = selectState
                cbSpecE2.Enabled = True
                cbEingang2.ForeColor = System.Drawing.Color.Blue
            End If
        End With
        CheckTuerOffenOk()
        TagDisabled = False
    End Sub
    '
    Private Sub cbSpecE2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSpecE2.SelectedIndexChanged
        ' Remembers the user's special-mode choice for input 2 so cbEingang2's handler can restore
        ' it.
        If TagDisabled Then Exit Sub
        With cbSpecE2
            .Tag = CStr(.ListIndex)
        End With
    End Sub
    '
    Private Sub cbAusgang_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbAusgang.SelectedIndexChanged
        ' Entry 0 disables and resets the output mode and time A; other entries restore both from
        ' their Tags. Entries 0, 5 and 6 also fix time A and all four event times at 255 and make
        ' them read-only. For every other entry the boxes become editable, and the four event
        ' handlers are rerun so each time box follows its own event selection.
        Dim i0 As Integer
        Dim selState As Integer

        TagDisabled = True

        If cbAusgang.ListIndex = 0 Then
            cbSpecA.ListIndex = 0
            txtZeitA.Text = "0"
            cbSpecA.Enabled = False
            txtZeitA.Enabled = False
            cbAusgang.ForeColor = System.Drawing.SystemColors.WindowText
        Else
            selState = valI(cbSpecA.Tag)
            i0 = valI(txtZeitA.Tag)

            cbSpecA.ListIndex = selState
            txtZeitA.Text = i0
            cbSpecA.Enabled = True
            txtZeitA.Enabled = True
            cbAusgang.ForeColor = System.Drawing.Color.Brown
        End If
        Select Case cbAusgang.ListIndex
            Case 0, 5, 6
                ' Overrides any value restored above, so for entries 5 and 6 time A shows 255, and
                ' BuildIOConfig16x2 then writes &HFF into those five bytes.
                txtZeitA.Text = CStr(&HFF)
                txtZeitA.Enabled = False
                txtZeitA.ReadOnly = True
                '
                txtEventTime1.Text = CStr(&HFF)
                txtEventTime2.Text = CStr(&HFF)
                txtEventTime3.Text = CStr(&HFF)
                txtEventTime4.Text = CStr(&HFF)
                txtEventTime1.Enabled = False
                txtEventTime2.Enabled = False
                txtEventTime3.Enabled = False
                txtEventTime4.Enabled = False
                txtEventTime1.ReadOnly = True
                txtEventTime2.ReadOnly = True
                txtEventTime3.ReadOnly = True
                txtEventTime4.ReadOnly = True
            Case Else
                ' ReadOnly is cleared before the event handlers run, because they leave a
                ' read-only time box untouched.
                txtZeitA.ReadOnly = False

                txtEventTime1.ReadOnly = False
                txtEventTime2.ReadOnly = False
                txtEventTime3.ReadOnly = False
                txtEventTime4.ReadOnly = False
                cbEvent1_SelectedIndexChanged(Me, New System.EventArgs)
                cbEvent2_SelectedIndexChanged(Me, New System.EventArgs)
                cbEvent3_SelectedIndexChanged(Me, New System.EventArgs)
                cbEvent4_SelectedIndexChanged(Me, New System.EventArgs)
        End Select
        TagDisabled = False
    End Sub
    '
    Private Sub cbSpecA_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbSpecA.SelectedIndexChanged
        ' Remembers the output mode for cbAusgang's handler to restore when an output is selected
        ' again.
        If TagDisabled Then Exit Sub
        With cbSpecA
            .Tag = CStr(.ListIndex)
        End With
    End Sub
    '
    Private Sub txtZeitA_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZeitA.TextChanged
        ' Stores the typed value, normalized through valI, as the value to restore when the output
        ' is re-enabled.
        If TagDisabled Then Exit Sub
        With txtZeitA
            .Tag = CStr(valI(.Text))
        End With
    End Sub
    '
    Private Sub txtZeitB_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtZeitB.TextChanged
        ' Stores time B for CheckTuerOffenOk, which restores it when an input selects entries 8 to
        ' 11 again.
        If TagDisabled Then Exit Sub
        With txtZeitB
            .Tag = CStr(valI(.Text))
        End With
    End Sub
    '
    Private Sub cbEvent1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent1.SelectedIndexChanged
        ' Entry 0 (code 255) sets the time box to 0 and disables it, and other entries restore the
        ' box from its Tag. Both steps are skipped when the box is read-only, which cbAusgang sets
        ' for output entries 0, 5 and 6 so their 255 is kept. TagDisabled keeps the restore from
        ' rewriting the Tag.
        TagDisabled = True
        With txtEventTime1
            If cbEvent1.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent1.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    .Text = CStr(valI(.Tag))
                    .Enabled = True
                End If
                cbEvent1.ForeColor = System.Drawing.Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    Private Sub cbEvent2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent2.SelectedIndexChanged
        ' Same as cbEvent1's handler, for the second event slot and txtEventTime2.
        TagDisabled = True
        With txtEventTime2
            If cbEvent2.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent2.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    .Text = CStr(valI(.Tag))
                    .Enabled = True
                End If
                cbEvent2.ForeColor = System.Drawing.Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    Private Sub cbEvent3_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent3.SelectedIndexChanged
        ' Same as cbEvent1's handler, for the third event slot and txtEventTime3.
        TagDisabled = True
        With txtEventTime3
            If cbEvent3.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent3.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    .Text = CStr(valI(.Tag))
                    .Enabled = True
                End If
                cbEvent3.ForeColor = System.Drawing.Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    Private Sub cbEvent4_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cbEvent4.SelectedIndexChanged
        ' Same as cbEvent1's handler, for the fourth event slot and txtEventTime4.
        TagDisabled = True
        With txtEventTime4
            If cbEvent4.ListIndex = 0 Then
                If Not .ReadOnly Then
                    .Text = "0"
                    .Enabled = False
                End If
                cbEvent4.ForeColor = System.Drawing.SystemColors.WindowText
            Else
                If Not .ReadOnly Then
                    .Text = CStr(valI(.Tag))
                    .Enabled = True
                End If
                cbEvent4.ForeColor = System.Drawing.Color.Brown
            End If
        End With
        TagDisabled = False
    End Sub
    Private Sub txtEventTime1_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime1.TextChanged
        ' Keeps the user's event time in the Tag so the cbEvent handler can restore it after the
        ' event is set to entry 0 and back.
        If TagDisabled Then Exit Sub
        With txtEventTime1
            .Tag = CStr(valI(.Text))
        End With
    End Sub
    '
    Private Sub txtEventTime2_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime2.TextChanged
        ' Keeps the second event time in its Tag for cbEvent2's handler to restore.
        If TagDisabled Then Exit Sub
        With txtEventTime2
            .Tag = CStr(valI(.Text))
        End With
    End Sub
    Private Sub txtEventTime3_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime3.TextChanged
        ' Keeps the third event time in its Tag for cbEvent3's handler to restore.
        If TagDisabled Then Exit Sub
        With txtEventTime3
            .Tag = CStr(valI(.Text))
        End With
    End Sub
    Private Sub txtEventTime4_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventTime4.TextChanged
        ' Keeps the fourth event time in its Tag for cbEvent4's handler to restore.
        If TagDisabled Then Exit Sub
        With txtEventTime4
            .Tag = CStr(valI(.Text))
        End With
    End Sub
End Class
