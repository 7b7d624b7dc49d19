' Stand-in for the custom WinForms control libraries skctrl4 (ctrl_cb, ctrl_txt, ctrl_lv, ctrl_lst) and skctrl5 (ctrl_lv):
' subclasses of ComboBox, TextBox, ListView and ListBox with the members that the program's forms set and call.
Imports Microsoft.VisualBasic.Compatibility.VB6

Namespace skctrl4

    ''' <summary>ComboBox with the VB6 list members; every item is a ListBoxItem (text + ItemData).</summary>
    Public Class ctrl_cb
        Inherits ComboBox
        Public Property AutoFocus As Boolean
        Public Property BackColorDefault As Color
        Public Property EditBackColor As Color
        Public Property ToolTipText As String

        Public Sub AddItem(Item As String, Optional Index As Integer = -1)
            If Index < 0 Then Items.Add(New ListBoxItem(Item, 0)) Else Items.Insert(Index, New ListBoxItem(Item, 0))
        End Sub

        Public Property ItemData(Index As Integer) As Integer
            Get
                Return CType(Items(Index), ListBoxItem).ItemData
            End Get
            Set(value As Integer)
                CType(Items(Index), ListBoxItem).ItemData = value
            End Set
        End Property

        Public ReadOnly Property List(Index As Integer) As String
            Get
                Return Items(Index).ToString
            End Get
        End Property

        Public ReadOnly Property ListCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>= SelectedIndex; a value outside -1 .. ListCount-1 is ignored.</summary>
        Public Property ListIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                If value >= -1 AndAlso value < Items.Count Then SelectedIndex = value
            End Set
        End Property
    End Class

    ''' <summary>TextBox with VB6 selection names and an optional numerical key check with a value range.</summary>
    Public Class ctrl_txt
        Inherits TextBox
        Public Enum KeyCheckEnum
            [Nothing]
            Numerical
        End Enum
        Public Property AutoFocus As Boolean
        Public Property BackColorDefault As Color
        Public Property EditBackColor As Color
        Public Property ToolTipText As String
        Public Shadows Property DefaultForeColor As Color
        Public Property ErrorForeColor As Color
        Public Property HexLength As Integer
        Public Property KeyCheck As KeyCheckEnum
        Public Property MinValue As Integer
        Public Property MaxValue As Integer
        Public Property TrimText As Boolean

        Public Property SelStart As Integer
            Get
                Return SelectionStart
            End Get
            Set(value As Integer)
                SelectionStart = value
            End Set
        End Property

        Public Property SelLength As Integer
            Get
                Return SelectionLength
            End Get
            Set(value As Integer)
                SelectionLength = value
            End Set
        End Property

        ' Numerical: only digits and control keys get through; a value outside MinValue..MaxValue shows in ErrorForeColor.
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            If KeyCheck = KeyCheckEnum.Numerical AndAlso Not (Char.IsDigit(e.KeyChar) OrElse Char.IsControl(e.KeyChar)) Then e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            If KeyCheck = KeyCheckEnum.Numerical Then ForeColor = If(Val(Text) < MinValue OrElse Val(Text) > MaxValue, ErrorForeColor, DefaultForeColor)
            MyBase.OnTextChanged(e)
        End Sub
    End Class

    ''' <summary>ListBox with the VB6 ListCount and ListIndex.</summary>
    Public Class ctrl_lst
        Inherits ListBox
        Public Property AutoFocus As Boolean
        Public Property BackColorDefault As Color
        Public Property EditBackColor As Color
        Public Property ToolTipText As String

        Public ReadOnly Property ListCount As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>= SelectedIndex; a value outside -1 .. ListCount-1 is ignored.</summary>
        Public Property ListIndex As Integer
            Get
                Return SelectedIndex
            End Get
            Set(value As Integer)
                If value >= -1 AndAlso value < Items.Count Then SelectedIndex = value
            End Set
        End Property
    End Class

    ''' <summary>ListView with VB6-style item access (ListItems, xSubItems, Count) and column fitting.</summary>
    Public Class ctrl_lv
        Inherits ListView
        Public Property AllowDrag As Boolean
        Public Property AutoFocus As Boolean
        Public Property BackColorDefault As Color
        Public Property DisableBackColorAutoSet As Boolean
        Public Property DisplayFind As Boolean
        Public Property EditBackColor As Color
        Public Property Icons As ImageList
        Public Property SmallIcons As ImageList
        Public Property SortKey As Integer = -1
        Public Property ToolTipText As String
        Public Property lKey As String

        Public ReadOnly Property ListItems As ListViewItemCollection
            Get
                Return Items
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>Text of sub-item Col (0 = the item's text) of row Row; setting it adds the missing sub-items.</summary>
        Public Property xSubItems(Row As Integer, Col As Integer) As String
            Get
                Return Items(Row).SubItems(Col).Text
            End Get
            Set(value As String)
                With Items(Row).SubItems
                    Do While .Count <= Col
                        .Add("")
                    Loop
                    .Item(Col).Text = value
                End With
            End Set
        End Property

        ''' <summary>Column Col takes the client width the other columns leave, but not less than MinWidth.</summary>
        Public Sub FitColumnWidth0(Col As Integer, MinWidth As Integer)
            If Col >= Columns.Count Then Exit Sub
            Dim w As Integer = ClientSize.Width
            For Each c As ColumnHeader In Columns
                If c.Index <> Col Then w -= c.Width
            Next
            Columns(Col).Width = Math.Max(w, MinWidth)
        End Sub
    End Class

End Namespace

Namespace skctrl5

    ''' <summary>skctrl4's ListView plus the ColumnClickX event (a handler may set SortOk = False; this stand-in never sorts).</summary>
    Public Class ctrl_lv
        Inherits skctrl4.ctrl_lv
        Public Property AllowControlA As Boolean
        Public Property AllowDetectSubItem As Boolean
        Public Event ColumnClickX(ByRef SortOk As Boolean)

        Protected Overrides Sub OnColumnClick(e As ColumnClickEventArgs)
            RaiseEvent ColumnClickX(True)
            MyBase.OnColumnClick(e)
        End Sub
    End Class

End Namespace
