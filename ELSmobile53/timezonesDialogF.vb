''' <summary>
''' Picks one time zone number for editDevicesF's access entries. TZ holds 1 to 32 after OK, or
''' 0 when no zone was chosen, which the caller rejects.
''' </summary>
Partial Friend Class timezonesDialogF

    Public TZ As Byte

    Private Sub timezonesDialogF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Format2(AppTitle, t(subChangeTimezone))
        btnOK.Text = t(txt_OK)
        btnCancel.Text = t(txt_Cancel)
        If lstTZ.Items.Count > 0 Then Exit Sub
        For i As Integer = 1 To 32
            lstTZ.Items.Add(t(txtTimezone) & " " & CStr(i))
        Next
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        TZ = lstTZ.SelectedIndex + 1
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
