Imports System.IO

Module ELS_MOBILE

    Public Const AppTitle As String = "ELSmobile"
    Public WorkingDir As String    ' the program's data folder, with a trailing separator
    Public WorkingDir0 As String   ' the same folder without it
    Public LG_GR As Boolean        ' the German texts are loaded
    Public wTag(6) As String       ' day names, 0 = Monday

    ' No licence number is in the program, so it runs in DEMO mode; the service features are
    ' unlocked only by the maker's service code.
    Public Const DEMO_MODE As Boolean = True
    Public Const ELS4PDA_SERVICE As Boolean = False
    Public Const ELS4PDA_DEBUG As Boolean = False
    Public Const ELS4PDA_RFCONFIG As Boolean = False
    Public DO_DEBUGMODE As Boolean
    Public PasswordOK As Boolean
    Public SOUND As Boolean

    ' filled by regenerateComPortsINVISIBLE
    Public ActisysComPort As Byte
    Public TLPort As Byte
    Public TLPortType As Byte
    Public TLPortID As Integer
    Public PCcomPort As Integer
    Public HOSTADDR As String
    Public ACTIVESYNC As Boolean
    Public PCINFRARED As Boolean

    ' the steps of One-Button-Go
    Public PROGRAM_TIMEANDDATE, PROGRAM_TIMEZONES, PROGRAM_HOLIDAYS, PROGRAM_VACATIONS, PROGRAM_SPS, PROGRAM_TRANSPONDERS, READ_EVENTS As Boolean

    Public LoopActive, Unloading, ReloadToDoList, BatteryResetInfoDone, showSpsActive As Boolean
    Public debugvlistF_loaded, events2F_loaded, trspstdF_loaded As Boolean

    Public trs() As Byte   ' raw authorisation records, devicesF -> trspstdF
    Public evt() As Byte   ' raw event records -> events2F

    ' production data of a DOM cylinder: U6 (extended, 34 chars) and R6 (28 chars)
    Public Structure DOMProddataSCType
        Public _01_HW_M, _02_HW_E, _03_ProdJahr, _04_ProdTag, _05_ProdTyp, _06_ProdLfdNr, _07_ProdVariante, _08_ALen, _09_ILen, _10_KMat, _11_Reserve As String
    End Structure
    Public Structure DOMProddataType
        Public _01_HW_M, _02_HW_E, _03_ProdJahr, _04_ProdTag, _05_ProdTyp, _06_ProdLfdNr, _07_TRS, _08_OEM, _09_ProdVariante, _10_ALen, _11_ILen, _12_X, _13_Reserve, _14_AIK As String
    End Structure
    Public DOMProddataSC As DOMProddataSCType
    Public DOMProddata As DOMProddataType

    Private TimePassedStart As Integer

    <STAThread()> Public Sub Main()
        If StartUp(Application.StartupPath) Then Application.Run(mainF)
        cleanup_Communication()
        If Not Unloading Then DLL_CloseDatabase()
    End Sub

    ''' <summary>
    ''' The start before the main window, on the data folder dir. False ends the program.
    ''' </summary>
    Public Function StartUp(ByVal dir As String) As Boolean
        WorkingDir0 = dir
        WorkingDir = dir & Path.DirectorySeparatorChar
        ChDir(dir)   ' the database lives in the current folder
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ExampleVendor\ELSmobile").Close()
        Dim lang As String = readReg("LANGUAGE")
        If lang = "" Then lang = "EN"
        DO_DEBUGMODE = (readReg("DEBUGMODE") = "TRUE")
        SOUND = (readReg("SOUND") = "TRUE")
        Array.Clear(LG, 0, LG.Length)
        If Not LoadTextFile(WorkingDir & "ELSmobile.lng", lang) Then Return False
        LG_GR = (lang = "GR")
        For i As Integer = 0 To 6
            wTag(i) = t(txtMon + i)
        Next
        If Not Create_DomCom() Then Return False
        DC_Initialize()
        regenerateComPortsINVISIBLE()
        create_demo_data()
        Check_Database()
        Return checkPassword()
    End Function

    ' Appends a time-stamped line to the activity log; never fails its caller.
    Sub PDA_log(ByVal msg As String)
        Try
            File.AppendAllText(WorkingDir & "ELSmobile.log", Format(Now, "yyyy-MM-dd HH:mm:ss ") & msg & vbCrLf)
        Catch
        End Try
    End Sub

    Sub DisplayDebug(ByVal txt As String, ByVal flag As Boolean)
        If Not DO_DEBUGMODE Then Exit Sub
        If Not debugvlistF_loaded Then debugvlistF.Show()
        debugvlistF.AddDebug(txt)
    End Sub

    Sub DisplayDebug2(ByVal txt As String, ByVal col As Color, ByVal flag As Boolean)
        If DO_DEBUGMODE Then debugvlistF.lvDebug.Tag = col.ToArgb()
        DisplayDebug(txt, flag)
    End Sub

    Sub Display_ErrMsg(ByVal e As ErrObject, ByVal moduleName As String, ByVal procName As String, ByVal info As String, ByVal flag As Boolean)
        Dim msg As String = using2S("Error # in #", e.Number, moduleName & "." & procName) & vbCrLf & e.Description
        PDA_log(msg.Replace(vbCrLf, " "))
        MsgBox1(Format2(msg, info), MsgBoxStyle.Exclamation)
    End Sub

    ' Milliseconds, never negative.
    Function Get_TickCount() As Integer
        Return GetTickCount() And &H3FFFFFFF
    End Function

    ''' <summary>
    ''' Returns the milliseconds since the last restart once msec have passed (or the counter
    ''' wrapped) and restarts; otherwise 0. TIME_PASSED(0) restarts.
    ''' </summary>
    Function TIME_PASSED(ByVal msec As Integer) As Integer
        Dim tc As Integer = Get_TickCount()
        Dim d As Integer = tc - TimePassedStart
        If d >= 0 AndAlso d < msec Then Return 0
        TimePassedStart = tc
        Return Math.Max(d, 1)
    End Function

    Sub beepZ()
        Beep()
    End Sub

    ' Window position and size per form, in the program's settings.
    Sub SaveFormSettings(ByVal frm As Form)
        If frm.WindowState = FormWindowState.Normal Then SaveSetting(AppTitle, "Forms", frm.Name, frm.Left & ";" & frm.Top & ";" & frm.Width & ";" & frm.Height)
    End Sub

    Sub LoadFormSettings(ByVal frm As Form)
        Dim v() As String = Split(GetSetting(AppTitle, "Forms", frm.Name, ""), ";")
        If v.Length <> 4 Then Exit Sub
        Dim r As New Rectangle(valI(v(0)), valI(v(1)), valI(v(2)), valI(v(3)))
        If Not Screen.GetWorkingArea(r).IntersectsWith(r) Then Exit Sub
        frm.StartPosition = FormStartPosition.Manual
        frm.Bounds = r
    End Sub

    ' Column widths per form and list.
    Sub SaveListViewSettings(ByVal frm As Form, ByVal lv As ListView)
        SaveSetting(AppTitle, "Forms", frm.Name & "." & lv.Name, String.Join(";", lv.Columns.Cast(Of ColumnHeader).Select(Function(c) CStr(c.Width))))
    End Sub

    Sub LoadListViewSettings(ByVal frm As Form, ByVal lv As ListView)
        Dim v() As String = Split(GetSetting(AppTitle, "Forms", frm.Name & "." & lv.Name, ""), ";")
        For i As Integer = 0 To Math.Min(v.Length, lv.Columns.Count) - 1
            If valI(v(i)) > 0 Then lv.Columns(i).Width = valI(v(i))
        Next
    End Sub

    ' Selects item idx and scrolls it to the middle of the list; an index outside the list is ignored.
    Sub CenterListItemIndex(ByVal lv As ListView, ByVal idx As Integer, ByVal setFocused As Boolean)
        If idx < 0 OrElse idx >= lv.Items.Count Then Exit Sub
        Dim half As Integer = lv.ClientSize.Height \ Math.Max(lv.Items(idx).Bounds.Height, 1) \ 2
        lv.Items(idx).Selected = True
        lv.EnsureVisible(Math.Min(idx + half, lv.Items.Count - 1))
        lv.EnsureVisible(Math.Max(idx - half, 0))
        lv.EnsureVisible(idx)
        If setFocused Then lv.Items(idx).Focused = True
    End Sub

    Sub xSetFocus(ByVal c As Control)
        If c.CanFocus Then c.Focus()
    End Sub

    Function TTText(ByVal s As String) As String
        Return " " & s & " "
    End Function

    Function AddChr34(ByVal s As String) As String
        Return Chr(34) & s & Chr(34)
    End Function

    Function AddHdLR(ByVal s As String) As String
        Return "<" & s & ">"
    End Function

    Function StringC(ByVal c As Char, ByVal n As Integer) As String
        Return strS(c, n)
    End Function

    Function HStr2Byte(ByVal h As String) As Byte
        Return valHexStrB(h)
    End Function

    Function HStr2Int(ByVal h As String) As Integer
        Return valHexStrI(h)
    End Function

    ' Each pair of hex digits gives one character; characters that do not print become ".".
    Function Hex2AsciiStr(ByVal h As String) As String
        Dim s As String = ""
        For i As Integer = 1 To Len(h) - 1 Step 2
            s &= ChrW(valHexStrB(Mid(h, i, 2)))
        Next
        Return AsciiStr(s)
    End Function

    ' A printable copy of s: characters below 32 or above 126 become ".".
    Function AsciiStr(ByVal s As String) As String
        Dim r As String = ""
        For Each c As Char In s
            r &= If(AscW(c) < 32 OrElse AscW(c) > 126, "."c, c)
        Next
        Return r
    End Function

    ' Two hex digits per character of a DLL buffer (one byte each).
    Function StringToHex(ByVal s As String) As String
        Dim r As String = ""
        For Each c As Char In s
            r &= hex0(AscW(c), 2)
        Next
        Return r
    End Function

    ' A 16-character key as 32 hex digits.
    Function StringToHex2x(ByVal s As String, ByVal flag As Boolean) As String
        Return StringToHex(s)
    End Function

    ' One byte per character, as the DLL buffers hold them (dllChr).
    Function StringToByteArray(ByVal s As String) As Byte()
        Return Array.ConvertAll(s.ToCharArray(), Function(c) CByte(AscW(c) And &HFF))
    End Function

    ' Two bytes per character, low byte first (the DLL's packed event blocks), copied as they are.
    Function ByteArrayToUnicodeString(ByVal b() As Byte) As String
        Dim c((b.Length + 1) \ 2 - 1) As Char
        Buffer.BlockCopy(b, 0, c, 0, b.Length)
        Return New String(c)
    End Function

    ' The low bytes of the first n characters, most significant first, as a 32-bit number.
    Function Wchars2integer(ByVal s As String, ByVal n As Integer) As Integer
        Dim v As Integer
        For i As Integer = 1 To n
            v = (v << 8) Or (AscW(Mid(s, i, 1)) And &HFF)
        Next
        Return v
    End Function

    ' "20yy-mm-dd hh:mm" as the library takes it: the decimal digits yyMMddHHmm.
    ' Example: "2024-12-31 18:00" gives 2412311800.
    Function ShortDateTimeDbToDouble(ByVal s As String) As Double
        Return CDbl(Mid(s, 3, 2) & Mid(s, 6, 2) & Mid(s, 9, 2) & Mid(s, 12, 2) & Mid(s, 15, 2))
    End Function

    Function FileExists(ByVal f As String, Optional ByVal showMsg As Boolean = False) As Boolean
        Return File.Exists(f)
    End Function

    ' 1 when a transponder of type trdType can be assigned to a device of type devType: the device
    ' and transponder types the program knows (as Check_Database keeps them) go together.
    Function Check_If_Device_And_Transponder_Go_Together(ByVal devType As Byte, ByVal trdType As Byte) As Integer
        Select Case devType
            Case 21, 33, 34, 50, 52, 54, 64, 65, 71, 73, 75, 77, 79
                Select Case trdType
                    Case 0, 1, 2, 3, 12, 42, 43 : Return 1
                End Select
        End Select
        Return 0
    End Function

End Module
