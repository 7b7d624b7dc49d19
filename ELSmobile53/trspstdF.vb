''' <summary>
''' Shows one form that lists records unpacked from the shared byte buffer trs, one row per record
''' in the list view lv1. On Load, the device type in lv1.Tag decides both the record length and the
''' column layout, and the record count comes from the form's Tag. The shared flag trspstdF_loaded
''' ensures the list is filled only once: Load sets it after filling, and Disposed clears it. Form
''' settings are restored on Load and saved on FormClosing, and Escape closes the form.
''' </summary>
Public Class trspstdF
    ''' <summary>
    ''' Set during Load; it chooses 19- or 21-byte records and decides which set of columns and
    ''' sub-item positions is used.
    ''' </summary>
    Private IsProDevice As Boolean

    Public Sub Unload()
        Me.Close()
    End Sub

    Private Sub trspstdF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Key presses are ignored while the form is hidden.
        If Me.Visible = False Then Exit Sub

        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub trspstdF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Pending messages are handled first, so the form is raised only after they have run.
        System.Windows.Forms.Application.DoEvents()
        Me.BringToFront()
    End Sub

    Private Sub trspstdF_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim SByteCount As Integer
        Dim tMode As String
        Dim trspSNr As String
        Dim GUBis As String
        Dim SBytes(21) As Byte
        Dim devTyp As String

        ' Settings are restored before the early exit below, so the form's layout is restored even
        ' when the list is not refilled.
        Call LoadFormSettings(Me)

        '   den allerersten Austrag NICHT beeinflussen !!!!, denn die Masterkarten werden nicht übertragen
        If trspstdF_loaded Then Exit Sub

        devTyp = Me.lv1.Tag
        ' Examples: devTyp "42" gives a Pro device because it starts with "4"; "21" is made Pro by
        ' the Select Case below; "23" stays non-Pro and uses 21-byte records.
        IsProDevice = (Microsoft.VisualBasic.Left(devTyp, 1) = "4")
        Select Case devTyp
            ' xvc     = xvc-Version von 22
            ' xvz     = xvz-Version von 21
            ' SystemC = existiert noch nicht als Flash-Version
            Case "20"
                IsProDevice = True      ' SystemC
            Case "21"
                IsProDevice = True      ' xvz
            Case "22"
                IsProDevice = True      ' xvc-Version

        End Select
        ' SBytes has indexes 0 to 21, which is room for the longer record.
        If IsProDevice Then SByteCount = 19 Else SByteCount = 21

        Me.Text = "Konventionelle Berechtigungen ..."
        With Me.lv1
            .Columns.Add("LfdNr", 60)
            .Columns.Add("T.-Typ", 48)
            .Columns.Add("T.-SerienNr.", 80)
            .Columns.Add("tMode", 48)
            .Columns.Add("GU-von", 95)
            .Columns.Add("GU-bis", 95)
            ' The order of these columns must match the xSubItems indexes used in the loop: Pro
            ' puts ZZone last, non-Pro puts it first after the GU columns.
            If IsProDevice Then
                .Columns.Add("sByte1", 48)
                .Columns.Add("sByte4", 48)
                .Columns.Add("ZZone", 48)
            Else
                .Columns.Add("ZZone", 48)
                .Columns.Add("sByte1", 48)
                .Columns.Add("sByte2", 48)
                .Columns.Add("sByte3", 48)
                .Columns.Add("sByte4", 48)
            End If
        End With

        Dim ii As Integer
        Dim zz As Integer
        Dim xvon As String
        Dim xbis As String
        Dim trspType As String
        Dim trsPos As Integer
        Dim zone As String
        Dim sByte2 As String
        Dim sByte3 As String
        Dim sByte4 As String
        Dim sByte1 As String

        Dim trsplen As Integer
        ' If this yields zero or less, the loop does not run and no rows are added.
        trsplen = valI(Me.Tag)
        trsPos = -1
        For ii = 0 To trsplen - 1
            ' Records are packed back to back in trs, SByteCount bytes each, and trsPos carries on
            ' across records. SBytes is filled from index 1, so index 0 stays unused. Example: a
            ' Pro device's second record (ii = 1) reads trs(19) to trs(37).
            For zz = 1 To SByteCount
                trsPos = trsPos + 1
                SBytes(zz) = trs(trsPos)
            Next
            trspType = hex0(SBytes(1), 2)
            trspSNr = ""
            For zz = 2 To 5
                trspSNr = trspSNr & hex0(SBytes(zz), 2)
            Next
            tMode = hex0(SBytes(6), 2)
            ' When all five bytes are 255, the fixed placeholder text is shown. Otherwise the five
            ' bytes are each passed through str0 with width 2 and joined as "a.b.c d:e".
            If SBytes(7) = 255 And SBytes(8) = 255 And SBytes(9) = 255 And SBytes(10) = 255 And SBytes(11) = 255 Then
                xvon = "FFFFFFFFFF"
            Else
                xvon = str0(SBytes(7), 2, False) & "." & str0(SBytes(8), 2, False) & "." & str0(SBytes(9), 2, False) & " " & str0(SBytes(10), 2, False) & ":" & str0(SBytes(11), 2, False)
            End If
            If SBytes(12) = 255 And SBytes(13) = 255 And SBytes(14) = 255 And SBytes(15) = 255 And SBytes(16) = 255 Then
                xbis = "FFFFFFFFFF"
            Else
                xbis = str0(SBytes(12), 2, False) & "." & str0(SBytes(13), 2, False) & "." & str0(SBytes(14), 2, False) & " " & str0(SBytes(15), 2, False) & ":" & str0(SBytes(16), 2, False)
            End If
            If IsProDevice Then
                sByte1 = hex0(SBytes(17), 2)
                sByte2 = ""
                sByte3 = ""
                sByte4 = hex0(SBytes(18), 2)
                ' Assigning a Byte to a String gives its decimal text, so 7 becomes "7".
                zone = SBytes(19)
            Else
                zone = SBytes(17)
                sByte1 = hex0(SBytes(18), 2)
                sByte2 = hex0(SBytes(19), 2)
                sByte3 = hex0(SBytes(20), 2)
                sByte4 = hex0(SBytes(21), 2)
            End If

            With Me.lv1
                ' Row ii gets the label ii + 1 through str0 with width 4, so the first record is
                ' labelled from 1.
                .ListItems.Insert(ii, str0(ii + 1, 4, False))
                .xSubItems(ii, 1) = trspType
                .xSubItems(ii, 2) = trspSNr
                .xSubItems(ii, 3) = tMode
                .xSubItems(ii, 4) = xvon
                .xSubItems(ii, 5) = xbis
                If IsProDevice Then
                    .xSubItems(ii, 6) = sByte1
                    .xSubItems(ii, 7) = sByte4
                    .xSubItems(ii, 8) = zone
                Else
                    .xSubItems(ii, 6) = zone
                    .xSubItems(ii, 7) = sByte1
                    .xSubItems(ii, 8) = sByte2
                    .xSubItems(ii, 9) = sByte3
                    .xSubItems(ii, 10) = sByte4
                End If
            End With
        Next ii

        ' Errors in the next two lines are ignored, so trs is still cleared and the flag is still
        ' set, even when no row can be focused.
        On Error Resume Next
        Me.lv1.ListItems.Item(Me.lv1.Count - 1).EnsureVisible()
        Me.lv1.ListItems.Item(Me.lv1.Count - 1).Focused = True
        On Error GoTo 0

        '   der allererste Austrag, der wahrscheinlich verworfen wird, beeinflusst nicht die Globale
        trs = Nothing
        ' This is set only after the fill is done. Until Disposed clears it, any later Load leaves
        ' the list alone.
        trspstdF_loaded = True
    End Sub

    Private Sub trspstdF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Counterpart to LoadFormSettings in Load.
        Call SaveFormSettings(Me)
    End Sub

    Private Sub trspstdF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets the next new instance of the form fill its list again.
        trspstdF_loaded = False
    End Sub
End Class
