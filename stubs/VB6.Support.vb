' Stand-in for the VB6 compatibility library Microsoft.VisualBasic.Compatibility.VB6 (not to be had under Mono), the part
' the program calls: ListBoxItem, MousePointerConstants, GetItemData, GetItemString and Format with "@" styles.
' FixedLengthString is in VB6.FixedLengthString.vb.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>A list entry of a ComboBox or ListBox: its text and an Integer beside it.</summary>
    Public Class ListBoxItem
        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ItemString As String, ItemData As Integer)
            Me.ItemString = ItemString
            Me.ItemData = ItemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function
    End Class

    Public Enum MousePointerConstants
        vbDefault = 0
        vbHourglass = 11
        vbArrowHourglass = 13
    End Enum

    Public Module Support

        ''' <summary>ItemData of entry Index of a ComboBox or ListBox (0 for an entry that is no ListBoxItem).</summary>
        Public Function GetItemData(Control As Control, Index As Integer) As Integer
            Dim item As Object = CObj(Control).Items(Index)
            Return If(TypeOf item Is ListBoxItem, CType(item, ListBoxItem).ItemData, 0)
        End Function

        ''' <summary>Text of entry Index of a ComboBox or ListBox.</summary>
        Public Function GetItemString(Control As Control, Index As Integer) As String
            Return CObj(Control).GetItemText(CObj(Control).Items(Index))
        End Function

        ''' <summary>Style of "@" only: the value's text right-aligned in a field as wide as Style (whole when longer).</summary>
        Public Function Format(Expression As Object, Optional Style As String = "") As String
            Return CStr(Expression).PadLeft(Len(Style))
        End Function

    End Module

End Namespace
