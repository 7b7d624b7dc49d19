' Tracks user edits on a device-editing form and acts on them. Most change handlers set dataSaved
' to False and enable BUT_Save, while the Shown handler resets dataSaved to True and
' SavedInThisSession to False. btnBack offers to save when dataSaved is False, stores the form
' settings, and closes with OK or Cancel depending on SavedInThisSession. The reader fields
' TXT_Rd1 to TXT_Rd3 are filtered to hex characters and unlocked in a chain by
' adapt_reader_fields, and BUT_ExtReader swaps them with the description field. Time parameters
' are capped when focus leaves them, and BUT_Add and BUT_Remove move selected entries between
' LST_NoAccess and LST_Access.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class editDevicesF
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    Public WithEvents LAB_OverrideTZ2 As System.Windows.Forms.Label
    Public WithEvents Line2 As System.Windows.Forms.Label
    Public WithEvents btnBack As System.Windows.Forms.Button
    Public WithEvents LAB_DepassivNo As System.Windows.Forms.Label
    Public WithEvents CMB_DepassivNo As System.Windows.Forms.ComboBox
    Public WithEvents lblOfficeTZ As System.Windows.Forms.Label
    Public WithEvents cbOfficeTZ As System.Windows.Forms.ComboBox
#End Region
    ''' <summary>
    ''' Maps the codes 0, 11 and 13 to the Default, WaitCursor and AppStarting cursors, and copies
    ''' that cursor onto each control in the form's Controls collection; Pause(20) is called after
    ''' every set.
    ''' </summary>
    Private Property MousePointer() As Integer
        Get
            MousePointer = FrmMousePtr
        End Get
        Set(ByVal MPval As Integer)
            FrmMousePtr = MPval
            ' FrmMousePtr is stored before this check, so a rejected value such as 5 stays in
            ' FrmMousePtr and is returned by Get, even though Err.Raise(5) stops the setter and
            ' the cursor is not changed.
            Select Case FrmMousePtr
                Case 0
                    Cursor = System.Windows.Forms.Cursors.Default
                Case 11
                    Cursor = System.Windows.Forms.Cursors.WaitCursor
                Case 13
                    Cursor = System.Windows.Forms.Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
            Dim tmpcontrol As System.Windows.Forms.Control
            ' Controls holds only the form's direct children, so controls nested inside containers
            ' keep their own cursor; any exception during the loop is swallowed.
            Try
                For Each tmpcontrol In Controls
                    tmpcontrol.Cursor = Cursor
                Next
            Catch
            End Try
            Pause(20)
        End Set
    End Property
    ''' <summary>
    ''' The save prompt appears only while dataSaved is False; the settings are stored and
    ''' DialogResult is set on every path, which ends a form shown with ShowDialog.
    ''' </summary>
    Private Sub btnBack_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If dataSaved = False Then
            ' Space(20) pads the message with twenty spaces; only Yes runs BUT_Save_Click, and any
            ' other answer leaves without saving.
            Select Case MsgBox1(t(217) & Space(20), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "")
                Case MsgBoxResult.Yes
                    BUT_Save_Click(BUT_Save, New System.EventArgs())
            End Select
        End If

        SaveFormSettings(Me)

        ' SavedInThisSession is cleared in editDevices_Shown, so OK means a save happened at some
        ' point while this form was open, even if later edits were dropped at the prompt.
        If SavedInThisSession = True Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Cancel
        End If

    End Sub
    ''' <summary>
    ''' The button caption and LAB_Description always show opposite texts from t(512) and t(53), so
    ''' the button names the view it will switch to; TXT_Description is hidden while the reader
    ''' fields are shown.
    ''' </summary>
    Private Sub BUT_ExtReader_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles BUT_ExtReader.Click
        If ExtReaderShown = True Then
            ExtReaderShown = False
            LAB_Rd1.Visible = False
            LAB_Rd2.Visible = False
            LAB_Rd3.Visible = False
            TXT_Rd1.Visible = False
            TXT_Rd2.Visible = False
            TXT_Rd3.Visible = False
            BUT_ExtReader.Text = t(512)
            LAB_Description.Text = t(53)
            TXT_Description.Visible = True
        Else
            ExtReaderShown = True
            LAB_Rd1.Visible = True
            LAB_Rd2.Visible = True
            LAB_Rd3.Visible = True
            TXT_Rd1.Visible = True
            TXT_Rd2.Visible = True
            TXT_Rd3.Visible = True
            BUT_ExtReader.Text = t(53)
            LAB_Description.Text = t(512)
            TXT_Description.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Like the other selection handlers below, this only marks the form as unsaved so the prompt
    ''' in btnBack_Click appears and BUT_Save can be pressed.
    ''' </summary>
    Private Sub CHK_ProtBattSaveMode_CheckStateChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkBattSaveMode.CheckStateChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub CMB_CouplingTime_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CMB_CouplingTime.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub CMB_FreeOpenTZ_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CMB_FreeOpenTZ.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub CMB_OverrideTZ1_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CMB_OverrideTZ1.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub CMB_OverrideTZ2_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CMB_OverrideTZ2.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub CMB_DepassivNo_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CMB_DepassivNo.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub CMB_OfficeTZ_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cbOfficeTZ.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    ''' <summary>
    ''' Item data 3 or 4 shows the office time zone and restores the index kept in cbOfficeTZ.Tag;
    ''' e.g. Tag 2 with SelectedIndex 5 sets it to 2, which also raises
    ''' CMB_OfficeTZ_SelectedIndexChanged. Any other value selects the last item and hides the
    ''' combo.
    ''' </summary>
    Private Sub CMB_SpecialFunction_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cbSpecialFunction.SelectedIndexChanged
        Dim tmpIndex As Integer

        ' With no selection (-1) the visibility is left as it is, but the form is still marked
        ' unsaved below.
        If cbSpecialFunction.SelectedIndex >= 0 Then
            Select Case VB6.GetItemData(cbSpecialFunction, cbSpecialFunction.SelectedIndex)
                Case 3, 4
                    If cbOfficeTZ.Items.Count > 0 Then
                        ' Tag is converted to Integer implicitly, so it must hold a number that is
                        ' a valid index, or the conversion or the assignment throws.
                        If cbOfficeTZ.Tag IsNot Nothing Then
                            tmpIndex = cbOfficeTZ.Tag
                            If cbOfficeTZ.SelectedIndex <> tmpIndex Then
                                cbOfficeTZ.SelectedIndex = tmpIndex
                            End If
                        End If
                    End If
                    lblOfficeTZ.Visible = True
                    cbOfficeTZ.Visible = True

                Case Else
                    If cbOfficeTZ.Items.Count > 0 Then
                        cbOfficeTZ.SelectedIndex = cbOfficeTZ.Items.Count - 1
                    End If
                    lblOfficeTZ.Visible = False
                    cbOfficeTZ.Visible = False
            End Select
        End If

        dataSaved = False
        BUT_Save.Enabled = True

    End Sub
    Private Sub CMB_SpsSelect_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CMB_SpsSelect.SelectedIndexChanged
        Dim tmpDaux As Boolean

        ' Unlike the special-function handler, a cleared selection leaves dataSaved untouched.
        If CMB_SpsSelect.SelectedIndex = -1 Then Exit Sub 'this is no valid selection
        dataSaved = False
        BUT_Save.Enabled = True

        ' The item data is narrowed by CInt2Byte before being passed to show_sps; tmpDaux starts
        ' False and is not read afterwards.
        show_sps(CInt2Byte(VB6.GetItemData(CMB_SpsSelect, CMB_SpsSelect.SelectedIndex)), tmpDaux)

    End Sub
    Private Sub TXT_Description_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_Description.TextChanged
        ' Comparing with descriptionOld means setting the same text again does not mark the form
        ' unsaved; only a real change does.
        If TXT_Description.Text = descriptionOld Then Exit Sub
        descriptionOld = TXT_Description.Text
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    ''' <summary>
    ''' Keeps only upper-cased hex digits, e.g. "1a-z9" becomes "1A9". Because filtering
    ''' already-filtered text gives the same string, re-entering this handler through the Text
    ''' assignment ends after one pass.
    ''' </summary>
    Private Sub TXT_Rd1_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_Rd1.TextChanged
        Dim tmpChar As String
        Dim j As Integer
        Dim tmpSN As String
        Dim tmpText As String = UCase(TXT_Rd1.Text)
        tmpSN = ""
        For j = 1 To Len(tmpText)
            tmpChar = Mid(tmpText, j, 1)
            If tmpChar >= "0" And tmpChar <= "9" Or tmpChar >= "A" And tmpChar <= "F" Then
                tmpSN = tmpSN & tmpChar
            End If
        Next
        TXT_Rd1.Text = tmpSN
        ' Replacing Text resets the caret, so it is moved back to the end to let typing continue.
        TXT_Rd1.SelectionStart = Len(TXT_Rd1.Text)
        dataSaved = False
        BUT_Save.Enabled = True
        ' Runs after the filter so the enabled state of the next field depends on the cleaned
        ' text.
        adapt_reader_fields()
    End Sub
    ''' <summary>
    ''' Same hex filter and follow-up steps as TXT_Rd1_TextChanged.
    ''' </summary>
    Private Sub TXT_Rd2_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_Rd2.TextChanged
        Dim tmpChar As String
        Dim j As Integer
        Dim tmpSN As String
        Dim tmpText As String = UCase(TXT_Rd2.Text)
        tmpSN = ""
        For j = 1 To Len(tmpText)
            tmpChar = Mid(tmpText, j, 1)
            If tmpChar >= "0" And tmpChar <= "9" Or tmpChar >= "A" And tmpChar <= "F" Then
                tmpSN = tmpSN & tmpChar
            End If
        Next
        TXT_Rd2.Text = tmpSN
        TXT_Rd2.SelectionStart = Len(TXT_Rd2.Text)
        dataSaved = False
        BUT_Save.Enabled = True
        adapt_reader_fields()
    End Sub
    ''' <summary>
    ''' Same hex filter and follow-up steps as TXT_Rd1_TextChanged.
    ''' </summary>
    Private Sub TXT_Rd3_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_Rd3.TextChanged
        Dim tmpChar As String
        Dim j As Integer
        Dim tmpSN As String
        Dim tmpText As String = UCase(TXT_Rd3.Text)
        tmpSN = ""
        For j = 1 To Len(tmpText)
            tmpChar = Mid(tmpText, j, 1)
            If tmpChar >= "0" And tmpChar <= "9" Or tmpChar >= "A" And tmpChar <= "F" Then
                tmpSN = tmpSN & tmpChar
            End If
        Next
        TXT_Rd3.Text = tmpSN
        TXT_Rd3.SelectionStart = Len(TXT_Rd3.Text)
        dataSaved = False
        BUT_Save.Enabled = True
        adapt_reader_fields()
    End Sub
    ''' <summary>
    ''' Unlocks the reader fields in order: TXT_Rd2 only when TXT_Rd1 is non-empty, and TXT_Rd3 only
    ''' when both are. Disabled fields keep their text; e.g. clearing TXT_Rd1 while TXT_Rd2 holds
    ''' "12" greys out TXT_Rd2 but leaves "12" in it.
    ''' </summary>
    Private Sub adapt_reader_fields()
        If Len(TXT_Rd1.Text) > 0 Then
            TXT_Rd2.Enabled = True
            LAB_Rd2.Enabled = True
            ' Both colour values have equal bytes, so they are greys whichever byte order FromOle
            ' uses; the lighter one marks an enabled field and the darker one a disabled field.
            TXT_Rd2.BackColor = System.Drawing.ColorTranslator.FromOle(&HEBEBEB)
            If Len(TXT_Rd2.Text) > 0 Then
                TXT_Rd3.Enabled = True
                LAB_Rd3.Enabled = True
                TXT_Rd3.BackColor = System.Drawing.ColorTranslator.FromOle(&HEBEBEB)
            Else
                TXT_Rd3.Enabled = False
                LAB_Rd3.Enabled = False
                TXT_Rd3.BackColor = System.Drawing.ColorTranslator.FromOle(&H5B5B5B)
            End If
        Else
            TXT_Rd2.Enabled = False
            TXT_Rd3.Enabled = False
            LAB_Rd2.Enabled = False
            LAB_Rd3.Enabled = False
            TXT_Rd2.BackColor = System.Drawing.ColorTranslator.FromOle(&H5B5B5B)
            TXT_Rd3.BackColor = System.Drawing.ColorTranslator.FromOle(&H5B5B5B)
        End If
    End Sub
    Private Sub TXT_TimeParameter1_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter1.TextChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    ''' <summary>
    ''' Only an upper limit is applied, e.g. "1500" becomes "999"; the text is rewritten with
    ''' whatever valI returns, and a changed text raises TextChanged, which marks the form unsaved.
    ''' </summary>
    Private Sub TXT_TimeParameter1_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter1.Leave
        Dim tmpVal As Integer
        tmpVal = valI(TXT_TimeParameter1.Text)
        If tmpVal > 999 Then
            tmpVal = 999
        End If
        TXT_TimeParameter1.Text = CStr(tmpVal)
    End Sub
    Private Sub TXT_TimeParameter2_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter2.TextChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub TXT_TimeParameter2_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter2.Leave
        Dim tmpVal As Integer
        tmpVal = valI(TXT_TimeParameter2.Text)
        If tmpVal > 999 Then
            tmpVal = 999
        End If
        TXT_TimeParameter2.Text = CStr(tmpVal)
    End Sub
    Private Sub TXT_TimeParameter3_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter3.TextChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub TXT_TimeParameter3_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter3.Leave
        Dim tmpVal As Integer
        tmpVal = valI(TXT_TimeParameter3.Text)
        If tmpVal > 999 Then
            tmpVal = 999
        End If
        TXT_TimeParameter3.Text = CStr(tmpVal)
    End Sub
    Private Sub TXT_TimeParameter4_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter4.TextChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    Private Sub TXT_TimeParameter4_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter4.Leave
        Dim tmpVal As Integer
        tmpVal = valI(TXT_TimeParameter4.Text)
        If tmpVal > 999 Then
            tmpVal = 999
        End If
        TXT_TimeParameter4.Text = CStr(tmpVal)
    End Sub
    Private Sub TXT_TimeParameter5_TextChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter5.TextChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    ''' <summary>
    ''' This parameter has a lower cap than the other four: e.g. "45" becomes "31".
    ''' </summary>
    Private Sub TXT_TimeParameter5_Leave(ByVal Sender As Object, ByVal e As System.EventArgs) Handles TXT_TimeParameter5.Leave
        Dim tmpVal As Integer
        tmpVal = valI(TXT_TimeParameter5.Text)
        If tmpVal > 31 Then
            tmpVal = 31
        End If
        TXT_TimeParameter5.Text = CStr(tmpVal)
    End Sub
    ''' <summary>
    ''' An empty source list leaves at once, before the cursor is changed; with items but none
    ''' selected nothing moves, yet the form is still marked unsaved.
    ''' </summary>
    Private Sub BUT_Add_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles BUT_Add.Click
        Dim i As Integer
        If LST_NoAccess.Items.Count < 1 Then Exit Sub
        MousePointer = 11
        ' Both lists stay hidden while items are moved and are shown again before the counts are
        ' updated.
        LST_Access.Visible = False
        LST_NoAccess.Visible = False
        i = LST_NoAccess.Items.Count - 1
        ' Items are moved from the last one up, because RemoveAt leaves the items before it in
        ' place; Mono's ListBox also leaves the selection marks unshifted after a RemoveAt.
        While i >= 0
            If LST_NoAccess.GetSelected(i) = True Then
                ' VB6.ListBoxItem carries both the shown text and the item data across, so the
                ' ID-like data survives the move.
                LST_Access.Items.Add(New VB6.ListBoxItem(VB6.GetItemString(LST_NoAccess, i), VB6.GetItemData(LST_NoAccess, i)))
                LST_NoAccess.Items.RemoveAt(i)
            End If
            i = i - 1
        End While
        LST_Access.Visible = True
        LST_NoAccess.Visible = True
        ' The captions show the new counts, e.g. three granted entries give t(207) followed by "
        ' (3)".
        LAB_Access.Text = t(207) & " (" & CStr(LST_Access.Items.Count) & ")"
        LAB_NoAccess.Text = t(208) & " (" & CStr(LST_NoAccess.Items.Count) & ")"
        MousePointer = 0
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    ''' <summary>
    ''' Mirror of BUT_Add_Click, moving selected entries from LST_Access back to LST_NoAccess with
    ''' the same cursor, hiding and count steps.
    ''' </summary>
    Private Sub BUT_Remove_Click(ByVal Sender As Object, ByVal e As System.EventArgs) Handles BUT_Remove.Click
        Dim i As Integer
        If LST_Access.Items.Count < 1 Then Exit Sub
        MousePointer = 11
        LST_Access.Visible = False
        LST_NoAccess.Visible = False
        i = LST_Access.Items.Count - 1
        ' Same order as in BUT_Add_Click, from the last item up.
        While i >= 0
            If LST_Access.GetSelected(i) = True Then
                LST_NoAccess.Items.Add(New VB6.ListBoxItem(VB6.GetItemString(LST_Access, i), VB6.GetItemData(LST_Access, i)))
                LST_Access.Items.RemoveAt(i)
            End If
            i = i - 1
        End While
        LST_Access.Visible = True
        LST_NoAccess.Visible = True
        LAB_Access.Text = t(207) & " (" & CStr(LST_Access.Items.Count) & ")"
        LAB_NoAccess.Text = t(208) & " (" & CStr(LST_NoAccess.Items.Count) & ")"
        MousePointer = 0
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub
    ''' <summary>
    ''' Any change events raised before the form first appears have already set dataSaved to False;
    ''' resetting here means only edits made after the form is shown count as unsaved.
    ''' </summary>
    Private Sub editDevices_Shown(ByVal Sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        dataSaved = True
        SavedInThisSession = False
    End Sub
End Class
