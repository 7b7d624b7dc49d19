' Sets up the device editing form when it loads: it applies saved form settings, then fills
' captions and menu items with translated texts from t and fills the option lists with fixed
' number ranges. A FormLoaded flag limits that one-time setup to the first call, and the Disposed
' handler clears the flag again.
Partial Friend Class editDevicesF
    Inherits System.Windows.Forms.Form


#Region " Declarations "



#End Region

    Public Sub LoadForm()
        ' Form settings are applied before the FormLoaded check, so they are reapplied on every
        ' call, while the rest runs only once.
        LoadFormSettings(Me)

        If FormLoaded Then Exit Sub
        FormLoaded = True

        DoEvents()

        ' The form starts at its minimum size.
        Me.Size = Me.MinimumSize

        'Sprachen :
        Me.btnBack.Text = t(18)
        Me.BUT_Save.Text = t(205)
        Me.BUT_ExtReader.Text = t(512)

        Me.LAB_Access.Text = t(207)
        Me.LAB_NoAccess.Text = t(208)

        Me.LAB_SerialNumber.Text = t(54)
        Me.LAB_DevType.Text = t(33)
        Me.LAB_Description.Text = t(53)


        Me.LAB_SpsConfig.Text = t(204)
        Me.LAB_TimeParameter1.Text = t(200)
        Me.LAB_TimeParameter2.Text = t(201)
        Me.LAB_TimeParameter3.Text = t(202)
        Me.LAB_TimeParameter4.Text = t(203)
        Me.LAB_Timezone.Text = t(7)
        Me.LAB_Sec1.Text = t(199)
        Me.LAB_Sec2.Text = t(199)
        Me.LAB_Sec3.Text = t(199)
        Me.LAB_Sec4.Text = t(199)

        Me.MI_AccessList_ChangeTimezone.Text = t(178)
        Me.MI_AccessList_DeselectAll.Text = t(176)
        Me.MI_AccessList_SelectAll.Text = t(175)
        Me.MI_AccessList_ShowDetails.Text = t(177)

        Me.MI_NoAccessList_DeselectAll.Text = t(176)
        Me.MI_NoAccessList_SelectAll.Text = t(175)

        Me.LAB_SpecialFunction.Text = t(183)
        Me.LAB_CouplingTime.Text = t(529)

        Me.LAB_FreeOpenTZ.Text = t(530)
        Me.LAB_OverrideTZ1.Text = t(599) & " <A>"
        Me.LAB_OverrideTZ2.Text = t(599) & " <B>"
        descriptionOld = "dksgfujsgfjsgsdjkf"

        Dim i As Integer

        ' Coupling time entries 1 to 30, each labelled with the same text as the seconds labels
        ' and storing the bare number as its value.
        CMB_CouplingTime.Items.Clear()
        i = 1
        Do
            CMB_CouplingTime.Items.Add(New Compatibility.VB6.ListBoxItem(CStr(i) & " " & t(199), i))
            i = i + 1
        Loop Until i = 30 + 1

        ' Free-open entries store 0 to 31, which is 32 items.
        CMB_FreeOpenTZ.Items.Clear()
        i = 0
        Do
            CMB_FreeOpenTZ.Items.Add(New Compatibility.VB6.ListBoxItem(CStr(i), i))
            i = i + 1
        Loop Until i = 0 + 31 + 1

        ' Both override lists store 0 to 32, which is 33 items, one more than the free-open list.
        CMB_OverrideTZ1.Items.Clear()
        i = 0
        Do
            CMB_OverrideTZ1.Items.Add(New Compatibility.VB6.ListBoxItem(CStr(i), i))
            i = i + 1
        Loop Until i = 0 + 32 + 1

        CMB_OverrideTZ2.Items.Clear()
        i = 0
        Do
            CMB_OverrideTZ2.Items.Add(New Compatibility.VB6.ListBoxItem(CStr(i), i))
            i = i + 1
        Loop Until i = 0 + 32 + 1

        Me.chkBattSaveMode.Text = t(595)

        Me.LAB_DepassivNo.Text = t(619)
        CMB_DepassivNo.Items.Clear()
        ' "-" stores 255, and "#n" stores n-1, so "#1" gives 0 and "#4" gives 3.
        CMB_DepassivNo.Items.Add(New Compatibility.VB6.ListBoxItem("-", 255))
        i = 1
        Do
            CMB_DepassivNo.Items.Add(New Compatibility.VB6.ListBoxItem("#" & CStr(i), i - 1))
            i = i + 1
        Loop Until i = 4 + 1

        Me.lblOfficeTZ.Text = t(624)
        ' Office entries start at 1, giving values 1 to 32.
        cbOfficeTZ.Items.Clear()
        i = 1
        Do
            cbOfficeTZ.Items.Add(New Compatibility.VB6.ListBoxItem(CStr(i), i))
            i = i + 1
        Loop Until i = 0 + 32 + 1

    End Sub

#Region " Form Events "

    Private Sub editDevicesF_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadForm()
    End Sub


    Private Sub editDevicesF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets the next LoadForm call run the full setup again.
        FormLoaded = False
    End Sub

#End Region

End Class
