''' <summary>
''' Decodes a flat byte buffer of event records into one list-view row per record. The Load handler
''' takes the record count from Me.Tag and the device kind from the first character of lv1.Tag, cuts
''' the shared evt buffer into 14-byte records, and formats each field. ErText turns each record's
''' event number into German display text. The shared flag events2F_loaded stops a second fill and
''' is cleared again on Dispose. evt is set to Nothing after filling, so the caller must supply a
''' new buffer before the next load.
''' </summary>
Public Class events2F

    Dim IsProDevice As Boolean
    Dim IsBslDevice As Boolean

    Public Sub Unload()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps an event number to its display text, and any unlisted number gives the fallback text.
    ''' buf is the same 1-based record array that Load fills, and only case 157 reads it. Cases 199
    ''' to 201 pick the device name from IsBslDevice, while 202 and 203 always name the Protector.
    ''' </summary>
    Private Function ErText(ByVal EreignisNr As Integer, ByVal buf() As Byte) As String
        Dim xtag As Integer, xjahr As Integer, mm As Integer, hh As Integer, mi As Integer, ss As Integer
        Dim d3 As String
        Select Case EreignisNr
            Case 100 : ErText = "Service-Info"
            Case 113 : ErText = "Fehler bei AntiPassback"
            Case 116 : ErText = "Freigabe nicht möglich <Ständig-Geschlossen-Modus>"
            Case 117 : ErText = "Setzen des <Ständig-Offen-Modus> über Karte"
            Case 118 : ErText = "Zurücksetzen des <Ständig-Offen-Modus> über Karte"
            Case 119 : ErText = "Setzen des <Ständig-Geschlossen-Modus>"
            Case 120 : ErText = "Zurücksetzen des <Ständig-Geschlossen-Modus>"
            Case 121 : ErText = "Freischalte-Zeitzone aktiviert"
            Case 122 : ErText = "Freischalte-Zeitzone deaktiviert"
            Case 123 : ErText = "Türöffnung durch Freigabetaster"

            Case 127 : ErText = "Online-Türöffnen-Kommando"
            Case 128 : ErText = "Freigabe"
            Case 129 : ErText = "Nicht berechtigt (Nicht angelegt)"
            Case 130 : ErText = "Nicht berechtigt (Ausserhalb der Zeitzone)"
            Case 131 : ErText = "Nicht berechtigt (Ausserhalb der Gültigkeit)"
            Case 133 : ErText = "Freigabe (Nicht berechtigt) <Ständig-Offen-Modus>"

            Case 137 : ErText = "Setzten <Ständig-Offen> über Onlinezugriff"
            Case 138 : ErText = "Zurücksetzten <Ständig-Offen> über Onlinezugriff"
            Case 139 : ErText = "Setzten <Ständig-Geschlossen> über Onlinezugriff"
            Case 140 : ErText = "Zurücksetzten <Ständig-Geschlossen> über Onlinezugriff"
            Case 141 : ErText = "Zeitzonen->>-Funktion aktiviert (20->21, 22->23, 24->25, 26->27, 28..31->32)"
            Case 142 : ErText = "Zeitzonen->>-Funktion deaktiviert"
            Case 144 : ErText = "Anlagenkarte angelegt"

            Case 145 : ErText = "Programmierkarte angelegt"
            Case 146 : ErText = "PDA (PC) angelegt"
            Case 147 : ErText = "Transponder über Anlagenkarte angelegt"
            Case 148 : ErText = "Transponder über Programmierkarte angelegt"
            Case 149 : ErText = "Programmierkarte gelöscht"
            Case 150 : ErText = "PDA gelöscht"
            Case 151 : ErText = "Transponder über Anlagenkarte gelöscht"
            Case 152 : ErText = "Transponder über Programmierkarte gelöscht"
            Case 153 : ErText = "Alle Transponder über Anlagenkarte gelöscht"
            Case 154 : ErText = "Alle Transponder über Programmierkarte gelöscht"
            Case 155 : ErText = "<RF Online Card> angelegt"
            Case 156 : ErText = "<RF Online Card> gelöscht"
            Case 157
                ' The out values are day, month, year, hour, minute, second, the same order as in
                ' the load. This prints day.month.year from the record's serial-number bytes.
                Convert_OEM_ACM_PRO_DateTime(buf, 7, xtag, mm, xjahr, hh, mi, ss)
                ' Unlike the Date column filled in Load, this pads the year to four digits and
                ' leaves out seconds.
                d3 = "Gültig bis = " & str0(xtag, 2) & "." & str0(mm, 2) & "." & str0(xjahr, 4) & " " & str0(hh, 2) & ":" & str0(mi, 2)
                ErText = Format2("Daten auf Transponder geschrieben", d3)
            Case 160 : ErText = "Bedienfehler mit Anlagenkarte"
            Case 161 : ErText = "Bedienfehler mit Programmierkarte"
            Case 163 : ErText = "Setzen des <Ständig-Offen-Modus> über Office Funktion"
            Case 164 : ErText = "Zurücksetzen des <Ständig-Offen-Modus> über Office Funktion"
            Case 170 : ErText = "<Alarm>"
            Case 171 : ErText = "Alarm quittiert"

            Case 176 : ErText = "Feiertag"
            Case 177 : ErText = "Ferienbeginn"
            Case 178 : ErText = "Ferienende"

            Case 184 : ErText = "Störung mit Eeprom"
            Case 185 : ErText = "Störung mit Uhr"
            Case 186 : ErText = "Datum/Zeit nicht ok"

            Case 192 : ErText = "Berechtigungen über Netzwerk übertragen"
            Case 193 : ErText = "Berechtigungen über PDA übertragen"
            Case 194 : ErText = "Datum/Uhrzeit über Netzwerk übertragen"
            Case 195 : ErText = "Datum/Uhrzeit über PDA übertragen"
            Case 196 : ErText = "Ereignisse über Netzwerk übertragen"
            Case 197 : ErText = "Ereignisse über PDA übertragen"

            Case 198 : ErText = "Verbindungsgüte(Funkstrecke)"
            Case 199 : If IsBslDevice Then ErText = "Verbindungfehler FNM <-> Guardian" Else ErText = "Verbindungfehler FNM <-> Protector"
            Case 200 : If IsBslDevice Then ErText = "Verbindung FNM <-> Guardian hergestellt" Else ErText = "Verbindung FNM <-> Protector hergestellt"
            Case 201 : If IsBslDevice Then ErText = "Ein-/Ausgangskonfiguration FNM/Guardian geändert" Else ErText = "Ein-/Ausgangskonfiguration FNM/Protector geändert"
            Case 202 : ErText = "Wartung Protector EE fällig"
            Case 203 : ErText = "Wartung Protector EE durchgeführt"
            Case 206 : ErText = "Lese-/Authent.-Fehler Transponder"
            Case 208 : ErText = "Neustart"
            Case 209 : ErText = "Wild Jump"
            Case 210 : ErText = "Eeprom neu initialisiert"
            Case 213 : ErText = "Soft-Reset"
            Case 214 : ErText = "Tür geöffnet! <RFNM>"
            Case 215 : ErText = "Tür geschlossen <RFNM>"
            Case 216 : ErText = "Tür geschlossen + Alarm-Quittierung <RFNM>"
            Case 217 : ErText = "Alarm-Quittierung (Ausgang) <RFNM>"
            Case 218 : ErText = "Sabotage-Alarm <RFNM>"
            Case 219 : ErText = "Türoffenzeit überschritten <RFNM>"
            Case 220 : ErText = "Batteriewechsel durchgeführt"
            Case 221 : ErText = "Batteriewarnstufe 1"
            Case 222 : ErText = "Batteriewarnstufe 2"
            Case 223 : ErText = "Batteriewarnstufe 3"
            Case 224 : ErText = "Nicht berechtigt (Blacklist-Transponder)"
            Case 225 : ErText = "Nicht berechtigt (Nur einseitig berechtigt)"
            Case 226 : ErText = "Einkuppelzeit geändert"
            Case 227 : ErText = "Signalisierung aktiviert"
            Case 228 : ErText = "Signalisierung deaktiviert"
            Case 229 : ErText = "Sicherheitsschaltung: Keine Verbindung"

            Case 230 : ErText = "Freischaltezeitzone geändert"
            Case 231 : ErText = "Objekt-Kennung geändert"
            Case 232 : ErText = "Bereich-ID geändert"
            Case 233 : ErText = "Geräte-ID geändert"
            Case 234 : ErText = "Objekt-Kennung-2 geändert"
            Case 235 : ErText = "Login (PC/PDA)"
            Case 236 : ErText = "Datenbank-Modus geändert"
            Case 237 : ErText = "Zeitzonen, Feiertage, Ferien programmiert"
            Case 238 : ErText = "Speicherüberlauf (Blacklist). Neueintrag nicht möglich.!"

            Case Else : ErText = "<Unbekanntes Ereignis>"
        End Select
    End Function

    Private Sub eventsF_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Key presses are ignored while the form is hidden.
        If Not Me.Visible Then Exit Sub
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub eventsF_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Pending window messages are processed first, so the form is fully painted before it is
        ' raised to the front.
        System.Windows.Forms.Application.DoEvents()
        Me.BringToFront()
    End Sub

    Private Sub eventsF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer, j As Integer
        Dim ereignis(14) As Byte
        Dim rec_len As Integer

        ' Guard against filling the list twice. The flag is reset only in the Disposed handler.
        If events2F_loaded Then Exit Sub
        ' A first character of "4" in the list view's Tag marks the device that sends a running
        ' number in bytes 11 to 14. This decides both the extra column and whether those bytes are
        ' read.
        IsProDevice = Microsoft.VisualBasic.Left(CStr(lv1.Tag), 1) = "4"  'mobile ?
        ' Every record is 14 bytes, stored in ereignis(1..14). Index 0 is never used, so the
        ' offsets below and in ErText are 1-based.
        rec_len = 14
        ' Saved window settings are restored here and stored again in the FormClosing handler.
        LoadFormSettings(Me)
        Me.Text = "Ereignisse ..."
        lv1.Columns.Add("LfdNr", 60)
        lv1.Columns.Add("Er.-Datum", 80)
        lv1.Columns.Add("Er.-Zeit", 60)
        lv1.Columns.Add("#", 20)
        lv1.Columns.Add("T.-Typ", 45)
        lv1.Columns.Add("T.-SerienNr.", 80)
        lv1.Columns.Add("Er.-Nr.", 40)
        lv1.Columns.Add("Er.-Text", 200)
        If IsProDevice Then lv1.Columns.Add("#-LfdNr", 60) 'nur bei Protector EE
        lv1.FitColumnWidth0(7, 200)

        Dim lfd_nr As Integer
        Dim tr_typ_str As String, TIDtyp As Integer
        Dim ID_Id As Integer, txt_str As String, lfd_str As String
        Dim txt_str2 As String, txt_str3 As String
        Dim p As Integer, ero As Integer, er As Integer
        ' The record count comes from the form's Tag. evt must hold at least 14 times this many
        ' bytes.
        p = valI(CStr(Me.Tag)) 'Anzahl Ereignisse
        Dim Y As Integer, M As Integer, T As Integer, H1 As Integer, M1 As Integer, S1 As Integer
        Dim c As Integer, k As Integer
        ' c is raised before each read, so starting at -1 makes the first byte read evt(0). Record
        ' i then uses evt(14*i) through evt(14*i+13).
        c = -1
        Dim ReverseFlag As Integer
        For i = 0 To p - 1 'ereignis-No(1er)
            For j = 1 To rec_len
                c = c + 1
                ereignis(j) = evt(c)
            Next j
            ' Byte 1 is the event number that picks the text in ErText.
            ero = ereignis(1)
            ' The event date and time start at byte 2 and come back as day, month, year, hour,
            ' minute, second.
            Convert_OEM_ACM_PRO_DateTime(ereignis, 2, T, M, Y, H1, M1, S1)
            ' The year is not padded here, unlike the day and month.
            txt_str = str0(T, 2) & "." & str0(M, 2) & "." & Y
            txt_str2 = str0(H1, 2) & ":" & str0(M1, 2) & ":" & str0(S1, 2)
            tr_typ_str = hex0(ereignis(6), 2)
            ReverseFlag = 0
            ' FF is shown as it stands, and ReverseFlag stays 0.
            If tr_typ_str <> "FF" Then
                ' Example: byte &HC5 (197) gives type "05" from 197 And 63 = 5, and flag 3 from
                ' 197 \ 64 = 3.
                tr_typ_str = hex0(ereignis(6) And &H3F, 2) 'bits 5..0
                ReverseFlag = ereignis(6) \ &H40 'bits 7,6
            End If
            txt_str3 = ""
            ' Bytes 7 to 10 are joined as hex in stored order to form the serial number. For
            ' example, 12 34 AB CD gives "1234ABCD".
            For k = 7 To 10
                txt_str3 = txt_str3 & hex0(ereignis(k), 2)
            Next k
            lfd_str = ""
            If IsProDevice Then
                ' The running number uses bytes 11 to 14, joined the same way with the first byte
                ' leading. For example, 00 00 01 2C gives "0000012C".
                For k = 11 To 14
                    lfd_str = lfd_str & hex0(ereignis(k), 2)
                Next k
            End If
            ' Each row is inserted at index i, so rows keep buffer order. The row number is
            ' one-based and padded to four digits, so the first row shows "0001".
            lv1.ListItems.Insert(i, str0(i + 1, 4))
            lv1.xSubItems(i, 1) = txt_str
            lv1.xSubItems(i, 2) = txt_str2
            lv1.xSubItems(i, 3) = CStr(ReverseFlag)
            lv1.xSubItems(i, 4) = tr_typ_str
            lv1.xSubItems(i, 5) = txt_str3
            lv1.xSubItems(i, 6) = CStr(ero)
            ' The whole record is passed along because event 157 reads an extra date from it.
            lv1.xSubItems(i, 7) = ErText(ero, ereignis)
            If IsProDevice Then
                ' The joined hex string is turned into a number for display. Column 8 exists only
                ' when IsProDevice added it above.
                lv1.xSubItems(i, 8) = CStr(valHexStrI(lfd_str))
            End If
        Next i
        ' The last row is scrolled into view. Any error while setting its focus is ignored.
        If lv1.Count > 0 Then
            lv1.ListItems.Item(lv1.Count - 1).EnsureVisible()
            On Error Resume Next
            lv1.ListItems.Item(lv1.Count - 1).Focused = True
            On Error GoTo 0
        End If
        ' The buffer is released once all rows are built. A later load needs a freshly filled evt.
        evt = Nothing
        events2F_loaded = True
    End Sub

    Private Sub eventsF_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Called with the same arguments as at load, so the column fit is redone on every resize.
        lv1.FitColumnWidth0(7, 200)
    End Sub

    Private Sub eventsF_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        SaveFormSettings(Me)
    End Sub

    Private Sub eventsF_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Clearing the flag lets a new instance of the form fill its list again.
        events2F_loaded = False
    End Sub

End Class
