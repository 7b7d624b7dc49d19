''' <summary>
''' Edits one transponder record: names, validity period (SID bytes 1-5 and 6-10: day, month,
''' year - 2000, hour, minute), function (byte 11) and mode (byte 12). Returns OK when a save
''' happened while the dialog was open, else Cancel.
''' </summary>
Partial Friend Class edittranspondersF

    Private FormLoaded As Boolean
    Private dataSaved As Boolean
    Private SavedInThisSession As Boolean
    Private recID As Integer
    Private trdArt As Byte
    Private trdNum As Integer
    Private SID As String

    ' Stored values of the function and mode entries, in list order.
    Private ReadOnly FnValues() As Byte = {0, 128, 64}
    Private ReadOnly ModeValues() As Byte = {0, 1, 255}

    Public Sub LoadForm()
        LoadFormSettings(Me)

        If FormLoaded Then Exit Sub
        FormLoaded = True

        Me.Text = Format2(AppTitle, t(txtTransponder))
        LAB_Surname.Text = t(txtSurname)
        LAB_Firstname.Text = t(txtFirstname)
        LAB_From.Text = t(txtFrom)
        LAB_To.Text = t(txtTo)
        LAB_Function.Text = t(txtTransponderFunction)
        LAB_Mode.Text = t(txtMode)
        BUT_Save.Text = t(205)
        btnBack.Text = t(txtBack)
        cbFunction.Items.Clear()
        cbFunction.Items.AddRange(New Object() {t(txtTransponderNormal), t(txtTransponderPOpen), t(txtTransponderPClose)})
    End Sub

    ''' <summary>
    ''' Looks the transponder up by type and number and fills the controls. A number that is not
    ''' in the database leaves recID at 3000, and Shown then closes the dialog.
    ''' </summary>
    Public WriteOnly Property trdID2edit(ByVal trdType As Byte) As Integer
        Set(ByVal value As Integer)
            Dim sur As String = New String(dllChr(0), 21)
            Dim first As String = New String(dllChr(0), 21)
            SID = New String(dllChr(0), 21)

            recID = ELS_DBfindTransponderID(trdType, value)
            If ELS_DBgetTransponder(recID, trdArt, trdNum, sur, first, SID) = 1 Then
                lblID.Text = t(txtTransponder) & ": " & hex0(trdArt, 2) & "." & hex0(trdNum, 8)
                ' A first surname character of 255 marks a record without a name.
                If dllMID(sur, 1) = 255 Then sur = ""
                TXT_Surname.Text = RTrim(Replace(Mid(sur, 1, 20), dllChr(0), ""))
                TXT_Firstname.Text = RTrim(Replace(Mid(first, 1, 20), dllChr(0), ""))
                dtpFrom.Value = New Date(2000 + dllMID(SID, 3), dllMID(SID, 2), dllMID(SID, 1), dllMID(SID, 4), dllMID(SID, 5), 0)
                dtpTo.Value = New Date(2000 + dllMID(SID, 8), dllMID(SID, 7), dllMID(SID, 6), dllMID(SID, 9), dllMID(SID, 10), 0)
                cbFunction.SelectedIndex = Array.IndexOf(FnValues, CByte(dllMID(SID, 11)))

                ' Only Hitag2 (0) and HitagS (12) have a mode.
                cbMode.Items.Clear()
                Select Case trdArt
                    Case 0 : cbMode.Items.AddRange(New Object() {t(txtModePass), t(txtModeCrypt), t(txtModeAny)})
                    Case 12 : cbMode.Items.AddRange(New Object() {t(txtModePublic), t(txtModeAuth), t(txtModeAny)})
                    Case Else : cbMode.Items.Add(t(txtNA))
                End Select
                cbMode.Enabled = (cbMode.Items.Count > 1)
                If cbMode.Enabled Then cbMode.SelectedIndex = Array.IndexOf(ModeValues, CByte(dllMID(SID, 12))) Else cbMode.SelectedIndex = 0
            End If

            dataSaved = True
            SavedInThisSession = False
            BUT_Save.Enabled = False
        End Set
    End Property

    Private Sub BUT_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUT_Save.Click
        Dim d As Date
        ' Bytes 1-5 take the start, bytes 6-10 the end of the validity period.
        For k As Integer = 0 To 1
            If k = 0 Then d = dtpFrom.Value Else d = dtpTo.Value
            dllSetMID(SID, 5 * k + 1, d.Day)
            dllSetMID(SID, 5 * k + 2, d.Month)
            dllSetMID(SID, 5 * k + 3, d.Year - 2000)
            dllSetMID(SID, 5 * k + 4, d.Hour)
            dllSetMID(SID, 5 * k + 5, d.Minute)
        Next
        ' A value that is not in a list is kept as read.
        If cbFunction.SelectedIndex >= 0 Then dllSetMID(SID, 11, FnValues(cbFunction.SelectedIndex))
        If cbMode.Enabled AndAlso cbMode.SelectedIndex >= 0 Then dllSetMID(SID, 12, ModeValues(cbMode.SelectedIndex))

        ELS_DBsetTransponder(recID, trdArt, trdNum, RTrim(TXT_Surname.Text) & Space(20), RTrim(TXT_Firstname.Text) & Space(20), SID)
        dataSaved = True
        SavedInThisSession = True
        BUT_Save.Enabled = False
    End Sub

    Private Sub btnBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If Not dataSaved Then
            If MsgBox1(t(txtSaveChanges) & Space(20), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then
                BUT_Save_Click(BUT_Save, New System.EventArgs())
            End If
        End If
        SaveFormSettings(Me)
        If SavedInThisSession Then
            Me.DialogResult = DialogResult.OK
        Else
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub data_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Surname.TextChanged, TXT_Firstname.TextChanged, dtpFrom.ValueChanged, dtpTo.ValueChanged, cbFunction.SelectedIndexChanged, cbMode.SelectedIndexChanged
        dataSaved = False
        BUT_Save.Enabled = True
    End Sub

    ''' <summary>
    ''' The change handlers fire while the controls are filled, so the flags are reset here and the
    ''' dialog opens with nothing unsaved.
    ''' </summary>
    Private Sub edittranspondersF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        dataSaved = True
        SavedInThisSession = False
        BUT_Save.Enabled = False
        If recID = 3000 Then
            MsgBox1(t(txtNotFound), MsgBoxStyle.Exclamation, "[!]")
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub edittranspondersF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub

    Private Sub edittranspondersF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        FormLoaded = False
    End Sub
End Class
