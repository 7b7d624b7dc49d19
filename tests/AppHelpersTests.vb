Imports System.Linq
Imports ELSmobile53
Imports ELSdll

' The program's start and the helpers its jobs rest on (ELS_MOBILE), used as their callers use them.
Public Class AppHelpersTests

    Private Shared Function TempDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "els_h4_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    <Fact>
    Public Sub StartUp_LoadsLanguage_MakesAndChecksDemoDatabase_InDemoMode()
        Dim d As String = TempDir(), cwd As String = Environment.CurrentDirectory
        File.Copy(Path.Combine(Path.GetDirectoryName(GetType(ELS_MOBILE).Assembly.Location), "ELSmobile.lng"), Path.Combine(d, "ELSmobile.lng"))
        DLL_CloseDatabase()
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ExampleVendor\ELSmobile").Close()
        FUNCTIONS1.addReg("SOUND", "TRUE")
        FUNCTIONS1.addReg("DEBUGMODE", "yes")

        Assert.True(ELS_MOBILE.StartUp(d))
        FUNCTIONS1.addReg("SOUND", "")

        ' on only when the registry value is "TRUE"
        Assert.Equal({True, False}, {ELS_MOBILE.SOUND, ELS_MOBILE.DO_DEBUGMODE})
        ELS_MOBILE.SOUND = False

        Assert.Equal(d & Path.DirectorySeparatorChar, ELS_MOBILE.WorkingDir)
        Assert.NotEqual("str" & LANGUAGEFILE.txtMon, FUNCTIONS1.t(LANGUAGEFILE.txtMon))
        Assert.Equal(FUNCTIONS1.t(LANGUAGEFILE.txtSun), ELS_MOBILE.wTag(6))
        Assert.False(ELS_MOBILE.LG_GR)
        Assert.True(DLL_FUNCTIONS.DB_DeviceCount() > 0)
        Assert.Equal("TRUE", FUNCTIONS1.readReg("DEMO"))   ' create_demo_data's mark reached the registry key
        Assert.True(DLL_FUNCTIONS.Check_Database())
        Assert.True(ELS_MOBILE.DEMO_MODE)
        DLL_CloseDatabase()
        Assert.True(File.Exists(Path.Combine(d, "ELSmobile.db")))
        ChDir(cwd)
    End Sub

    ' devicesF.Get_DOM_MFProdData: the R6 reply (56 hex digits) as text, cut into its fields; an
    ' unprogrammed record (FF bytes) gives "." and counts as no data. binStr2Long reads such a byte
    ' string back as one number.
    <Fact>
    Public Sub Hex2AsciiStr_ProductionDataAsDevicesFReadsIt()
        Dim prod As String = "0102" & "21" & "123" & "47" & "001" & "1" & "0" & "001" & "030" & "035" & "0" & "00"
        Dim hex As String = String.Concat(prod.Select(Function(c) Microsoft.VisualBasic.Hex(AscW(c))))

        Dim s As String = ELS_MOBILE.Hex2AsciiStr(hex)

        Assert.Equal(28, s.Length)
        Assert.Equal("21", Mid(s, 5, 2))       ' _03_ProdJahr
        Assert.Equal("030", Mid(s, 20, 3))     ' _10_ALen
        Assert.Contains(".", ELS_MOBILE.Hex2AsciiStr(New String("F"c, 56)))
        Assert.Equal(&H433144313233L, FUNCTIONS1.binStr2Long("C1D123"))   ' the other way: six bytes into one number
    End Sub

    ' onebuttongoF.GO_FOR_ELS_PRO builds "20yy-mm-dd hh:mm" from a key's DB record and hands the
    ' number to the library, which sends it as decimal digit pairs yy MM dd HH mm.
    <Fact>
    Public Sub ShortDateTimeDbToDouble_AsOneButtonGoHandsItToTheLibrary()
        Dim ELS_Info As String = dllChr(2) & dllChr(1) & dllChr(5) & dllChr(3) & dllChr(0)
        Dim tmp As String = "20" & str0(dllMID(ELS_Info, 3), 2, False) & "-" & str0(dllMID(ELS_Info, 2), 2, False) & "-" & str0(dllMID(ELS_Info, 1), 2, False)
        tmp = tmp & " " & str0(dllMID(ELS_Info, 4), 2, False) & ":" & str0(dllMID(ELS_Info, 5), 2, False)
        Dim buf(4) As Byte
        Dim dal As New dalvobex.dalbevio()

        dal.PRO_Insert_Gueltig(ELS_MOBILE.ShortDateTimeDbToDouble(tmp), True, 0, buf)

        Assert.Equal(New Byte() {5, 1, 2, 3, 0}, buf)
    End Sub

    ' One-Button-Go restarts with TIME_PASSED(0) and then polls TIME_PASSED(800).
    <Fact>
    Public Sub TIME_PASSED_FiresOncePerInterval()
        ELS_MOBILE.TIME_PASSED(0)
        Assert.Equal(0, ELS_MOBILE.TIME_PASSED(800))
        Threading.Thread.Sleep(850)
        Assert.True(ELS_MOBILE.TIME_PASSED(800) >= 800)
        Assert.Equal(0, ELS_MOBILE.TIME_PASSED(800))
    End Sub

    <Fact>
    Public Sub PDA_log_AppendsItsLine_AndNeverFails()
        Dim d As String = TempDir()
        ELS_MOBILE.WorkingDir = d & Path.DirectorySeparatorChar
        COMMUNICATIONS.cleanup_Communication()
        Assert.EndsWith("PRE: IR communications terminated [0122]", File.ReadAllLines(Path.Combine(d, "ELSmobile.log")).Last())

        ELS_MOBILE.WorkingDir = Path.Combine(d, "missing") & Path.DirectorySeparatorChar
        ELS_MOBILE.PDA_log("x")
    End Sub

End Class
