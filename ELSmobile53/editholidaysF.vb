' Dialog that edits one holiday slot. The caller must call set_date first: it stores the slot
' index used by the Set and Del buttons and loads the stored date, or today's date if the read
' fails. Set writes the picked date, Del deletes the slot and Back cancels; each of them closes
' the dialog through DialogResult, except Set when the year is rejected.
Partial Friend Class editholidaysF
	
	Private hwndDatum As Integer
	Private holidayNum As Byte
	Private Sub BUT_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUT_Back.Click
		DialogResult = System.Windows.Forms.DialogResult.Cancel
	End Sub
	
	Private Sub BUT_Del_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUT_Del.Click
		ELS_DBdelHol(holidayNum)
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Private Sub BUT_Set_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BUT_Set.Click
		Dim SDAY, SMONTH, SYEAR As Byte
		
		SDAY = DateTimePicker1.Value.Day
		SMONTH = DateTimePicker1.Value.Month
		' Only two digits of the year are stored, so 2025 becomes 25. The century is passed
		' separately as 20.
		SYEAR = DateTimePicker1.Value.Year Mod 100
		
		' Years outside 2000 to 2099 are rejected and the dialog stays open.
		If DateTimePicker1.Value.Year > 2099 Or DateTimePicker1.Value.Year < 2000 Then
			MsgBox1(t(56), MsgBoxStyle.Critical, "[!]")
			'Year out of Range
			Exit Sub
		Else
			ELS_DBwriteHol(holidayNum, SDAY, SMONTH, 20, SYEAR)
		End If
		
		' The dialog closes with OK once the holiday is written.
		DialogResult = System.Windows.Forms.DialogResult.OK
	End Sub
	
	Public Sub set_date(ByVal hNum As Byte)
		
		Dim Jahrhundert, MONAT, TAG, Jahr As Byte
		
		holidayNum = hNum
		
		' The title shows the slot number counted from 1.
		Me.Text = t(10) & " [" & CStr(hNum + 1) & "]"
		
		If ELS_DBreadHol(holidayNum, TAG, MONAT, Jahrhundert, Jahr) = 1 Then
			' The century byte that is read back is ignored, and the year is always rebuilt as
			' 2000 plus Jahr.
			DateTimePicker1.Value = New Date(Jahr + 2000, MONAT, TAG)
		Else
			DateTimePicker1.Value = Now
		End If
	End Sub
	
	Private Sub editholidaysF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		LoadForm()
	End Sub
	
	Public Sub LoadForm()
		
		BUT_Set.Text = t(219)
		BUT_Del.Text = t(174)
		BUT_Back.Text = t(18)
	End Sub
End Class
