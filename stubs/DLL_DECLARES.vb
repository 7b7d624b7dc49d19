' Stand-in for the native ELS DLLs whose Declare statements stood in the program's module DLL_DECLARES
' (the ELS database, the domCom IR port and the lock protocols of ELS-P, AccessManager and Protector).
' The database functions work for real on the file ELSmobile.db in the current directory, which is the
' program's WorkingDir (no call hands the DLL a path; the start changes to WorkingDir, and rfioconfigF
' switches back to WorkingDir0 after a file dialog). The file is read whole on the first call (again after
' DLL_CloseDatabase), kept in memory and written whole by DLL_CloseDatabase; it is plain text, one record
' a line: "<key> <bytes in hex>".
' Keys: D<slot> device, T<slot> transponder, L<dev>.<trp> access, H<n> holiday, V<n> vacation,
' Z<n> time zone, S<n> SPS program, X depassivation profiles, K blacklist, P password, M DB mode,
' R version, E<type><serial> events of a device.
' The IR port and the device-protocol functions stand in for the locks: no port opens and no device
' answers; each returns what sends its caller down its own failure path and leaves its outputs alone.
Imports System.IO
Imports System.Linq
Imports System.Runtime.CompilerServices

Namespace ELSdll
    ''' <summary>
    ''' Keeps the whole database in the module field db, a dictionary from key to byte array that
    ''' DBx loads on first use and that every accessor reaches through DBx. Code may touch db
    ''' directly only after a DBx call on the same path, as DelKeys, NewRec and ELS_DBwriteEvents
    ''' do. Device and transponder slots are found by Find, a linear scan of slots 0 to n-1 that
    ''' matches type and serial and returns n when none matches. NewRec returns an existing match or
    ''' fills the lowest empty slot, and it also returns n when the table is full. The device,
    ''' transponder, access and calendar getters return 0 and leave their ByRef outputs as they were
    ''' when the record is absent, while the setters change the stored arrays in place, so nothing
    ''' reaches the file until DLL_CloseDatabase. Deleting a device or transponder also drops its L
    ''' access records through DelKeys.
    ''' </summary>
    Public Module DLL_DECLARES
        Private db As Dictionary(Of String, Byte())
        Private dbFile As String

        Private Function DBx() As Dictionary(Of String, Byte())
            If db Is Nothing Then
                dbFile = Path.GetFullPath("ELSmobile.db")
                db = New Dictionary(Of String, Byte())
                If File.Exists(dbFile) Then
                    For Each l In File.ReadAllLines(dbFile)
                        Dim p = l.Split(" "c)
                        db(p(0)) = Enumerable.Range(0, p(1).Length \ 2).Select(Function(i) Convert.ToByte(p(1).Substring(2 * i, 2), 16)).ToArray()
                    Next
                End If
            End If
            Return db
        End Function

        Private Function Rec(ByVal k As String) As Byte()
            Dim r As Byte() = Nothing
            DBx().TryGetValue(k, r)
            Return r
        End Function

        Private Sub DelKeys(ByVal f As Func(Of String, Boolean))
            For Each k In DBx().Keys.Where(f).ToList()
                db.Remove(k)
            Next
        End Sub

        ' The first n chars of s, one byte each, 0-padded.
        Private Function Bytes(ByVal s As String, ByVal n As Integer) As Byte()
            Dim b(n - 1) As Byte
            For i = 0 To Math.Min(n, Len(s)) - 1
                b(i) = AscW(s(i)) And &HFF
            Next
            Return b
        End Function

        ' n bytes of b from off into the caller's buffer, one char each, at the buffer's length, the rest NUL.
        Private Sub Fill(ByRef buf As String, ByVal b As Byte(), ByVal off As Integer, ByVal n As Integer)
            Dim c(Math.Max(Len(buf), n) - 1) As Char
            For i = 0 To n - 1
                c(i) = ChrW(b(off + i))
            Next
            buf = New String(c)
        End Sub

        Private Sub PutInt(ByVal b As Byte(), ByVal off As Integer, ByVal v As Integer)
            For i = 0 To 3
                b(off + i) = (v >> (24 - 8 * i)) And &HFF
            Next
        End Sub

        Private Function GetInt(ByVal b As Byte(), ByVal off As Integer) As Integer
            Return (CInt(b(off)) << 24) Or (CInt(b(off + 1)) << 16) Or (CInt(b(off + 2)) << 8) Or b(off + 3)
        End Function

        Private Sub SetB(ByRef t As Byte, ByVal v As Byte)
            t = v
        End Sub

        Private Function Find(ByVal k As String, ByVal n As Integer, ByVal type As Byte, ByVal sn As Integer) As Integer
            For i = 0 To n - 1
                Dim r = Rec(k & i)
                If r IsNot Nothing AndAlso r(0) = type AndAlso GetInt(r, 1) = sn Then Return i
            Next
            Return n
        End Function

        ' A new record in the lowest free slot: type, number, bytes 5..ff 255 (no name), the rest 0.
        Private Function NewRec(ByVal k As String, ByVal n As Integer, ByVal type As Byte, ByVal sn As Integer, ByVal size As Integer, ByVal ff As Integer) As Integer
            Dim i = Find(k, n, type, sn)
            If i < n Then Return i
            For i = 0 To n - 1
                If Rec(k & i) Is Nothing Then
                    Dim r(size - 1) As Byte
                    r(0) = type
                    PutInt(r, 1, sn)
                    For j = 5 To ff
                        r(j) = 255
                    Next
                    db(k & i) = r
                    Return i
                End If
            Next
            Return n
        End Function

        ' ---------------- database: devices (record: type, serial, name 40, key 20, device2 10, flags, SPS config 16)
        Public Function ELS_DBfindELSdeviceID(ByVal type As Byte, ByVal sn As Integer) As Integer
            Return Find("D", 200, type, sn)
        End Function

        Public Function ELS_DBnewDevice(ByVal type As Byte, ByVal sn As Integer) As Integer
            Return NewRec("D", 200, type, sn, 92, 44)
        End Function

        Public Function ELS_DBgetELSdevice(ByVal idx As Integer, ByRef type As Byte, ByRef sn As Integer, ByRef name As String, ByRef key As String) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            type = r(0)
            sn = GetInt(r, 1)
            Fill(name, r, 5, 40)
            Fill(key, r, 45, 20)
            Return 1
        End Function

        Public Function ELS_DBsetELSdevice(ByVal idx As Integer, ByVal type As Byte, ByVal sn As Integer, ByVal name As String, ByVal key As String) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            r(0) = type
            PutInt(r, 1, sn)
            Bytes(name, 40).CopyTo(r, 5)
            Bytes(key, 20).CopyTo(r, 45)
            Return 1
        End Function

        Public Function ELS_DBgetELSdevice2(ByVal idx As Integer, ByRef first As Byte) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            For i = 0 To 9
                SetB(Unsafe.Add(first, i), r(65 + i))
            Next
            Return 1
        End Function

        Public Function ELS_DBsetELSdevice2(ByVal idx As Integer, ByRef first As Byte) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            For i = 0 To 9
                r(65 + i) = Unsafe.Add(first, i)
            Next
            Return 1
        End Function

        Public Function ELS_DBdeleteELSdeviceID(ByVal idx As Integer) As Boolean
            If Not DBx().Remove("D" & idx) Then Return False
            ELS_DBdelLocDev(idx)
            Return True
        End Function

        Public Function ELS_DBsetFlag(ByVal idx As Integer, ByVal flag As Byte) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            r(75) = r(75) Or flag
            Return 1
        End Function

        Public Function ELS_DBremoveFlag(ByVal idx As Integer, ByVal flag As Byte) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            r(75) = r(75) And Not flag
            Return 1
        End Function

        Public Function ELS_DBreadFlag(ByVal idx As Integer, ByVal flag As Byte) As Integer
            Dim r = Rec("D" & idx)
            Return If(r IsNot Nothing AndAlso (r(75) And flag) <> 0, 1, 0)
        End Function

        Public Function ELS_readSPSconfig(ByVal idx As Integer, ByRef spsNr As Byte, ByRef f1 As Byte, ByRef f2 As Byte, ByRef f3 As Byte, ByRef f4 As Byte, ByRef f5 As Byte, _
                ByRef p1hi As Byte, ByRef p1lo As Byte, ByRef p2hi As Byte, ByRef p2lo As Byte, ByRef p3hi As Byte, ByRef p3lo As Byte, ByRef p4hi As Byte, ByRef p4lo As Byte, ByRef p5a As Byte, ByRef p5b As Byte) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            spsNr = r(76) : f1 = r(77) : f2 = r(78) : f3 = r(79) : f4 = r(80) : f5 = r(81)
            p1hi = r(82) : p1lo = r(83) : p2hi = r(84) : p2lo = r(85) : p3hi = r(86) : p3lo = r(87) : p4hi = r(88) : p4lo = r(89) : p5a = r(90) : p5b = r(91)
            Return 1
        End Function

        Public Function ELS_writeSPSconfig(ByVal idx As Integer, ByVal spsNr As Byte, ByVal f1 As Byte, ByVal f2 As Byte, ByVal f3 As Byte, ByVal f4 As Byte, ByVal f5 As Byte, _
                ByVal p1hi As Byte, ByVal p1lo As Byte, ByVal p2hi As Byte, ByVal p2lo As Byte, ByVal p3hi As Byte, ByVal p3lo As Byte, ByVal p4hi As Byte, ByVal p4lo As Byte, ByVal p5a As Byte, ByVal p5b As Byte) As Integer
            Dim r = Rec("D" & idx)
            If r Is Nothing Then Return 0
            Dim c As Byte() = {spsNr, f1, f2, f3, f4, f5, p1hi, p1lo, p2hi, p2lo, p3hi, p3lo, p4hi, p4lo, p5a, p5b}
            c.CopyTo(r, 76)
            Return 1
        End Function

        Public Function ELS_DBgetELSdevDB1(ByVal profile As Integer, ByRef first As Byte) As Integer
            Dim r = Rec("X")
            If r Is Nothing Then Return 0
            For i = 0 To 5
                SetB(Unsafe.Add(first, i), r(6 * profile + i))
            Next
            Return 1
        End Function

        ' ---------------- database: transponders (record: type, number, name1 20, name2 20, key 20) and access
        Public Function ELS_DBfindTransponderID(ByVal type As Byte, ByVal num As Integer) As Integer
            Return Find("T", 3000, type, num)
        End Function

        Public Function ELS_DBnewTransponder(ByVal type As Byte, ByVal num As Integer) As Integer
            Return NewRec("T", 3000, type, num, 65, 64)
        End Function

        Public Function ELS_DBgetTransponder(ByVal idx As Integer, ByRef type As Byte, ByRef num As Integer, ByRef name1 As String, ByRef name2 As String, ByRef key As String) As Integer
            Dim r = Rec("T" & idx)
            If r Is Nothing Then Return 0
            type = r(0)
            num = GetInt(r, 1)
            Fill(name1, r, 5, 20)
            Fill(name2, r, 25, 20)
            Fill(key, r, 45, 20)
            Return 1
        End Function

        Public Function ELS_DBsetTransponder(ByVal idx As Integer, ByVal type As Byte, ByVal num As Integer, ByVal name1 As String, ByVal name2 As String, ByVal key As String) As Integer
            Dim r = Rec("T" & idx)
            If r Is Nothing Then Return 0
            r(0) = type
            PutInt(r, 1, num)
            Bytes(name1, 20).CopyTo(r, 5)
            Bytes(name2, 20).CopyTo(r, 25)
            Bytes(key, 20).CopyTo(r, 45)
            Return 1
        End Function

        Public Function ELS_DBdeleteTransponderID(ByVal idx As Integer) As Boolean
            If Not DBx().Remove("T" & idx) Then Return False
            ELS_DBdelLocTrd(idx)
            Return True
        End Function

        Public Sub ELS_DBdelLocDev(ByVal idx As Integer)
            DelKeys(Function(k) k.StartsWith("L" & idx & "."))
        End Sub

        Public Sub ELS_DBdelLocTrd(ByVal idx As Integer)
            DelKeys(Function(k) k.StartsWith("L") AndAlso k.EndsWith("." & idx))
        End Sub

        ' tz 255 removes the access.
        Public Function ELS_DBwriteLOC(ByVal dev As Integer, ByVal trp As Integer, ByVal tz As Byte, ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte) As Integer
            If tz = 255 Then DBx().Remove("L" & dev & "." & trp) Else DBx()("L" & dev & "." & trp) = {tz, b1, b2, b3}
            Return 1
        End Function

        Public Function ELS_DBreadLOC(ByVal dev As Integer, ByVal trp As Integer, ByRef tz As Integer, ByRef b1 As Integer, ByRef b2 As Integer, ByRef b3 As Integer) As Integer
            Dim r = Rec("L" & dev & "." & trp)
            If r Is Nothing Then Return 0
            tz = r(0) : b1 = r(1) : b2 = r(2) : b3 = r(3)
            Return 1
        End Function

        ' ---------------- database: holidays, vacations, time zones, SPS programs, blacklist
        Public Sub ELS_DBwriteHol(ByVal n As Byte, ByVal day As Byte, ByVal month As Byte, ByVal century As Byte, ByVal yy As Byte)
            DBx()("H" & n) = {day, month, century, yy}
        End Sub

        Public Function ELS_DBreadHol(ByVal n As Integer, ByRef day As Byte, ByRef month As Byte, ByRef century As Byte, ByRef yy As Byte) As Integer
            Dim r = Rec("H" & n)
            If r Is Nothing Then Return 0
            day = r(0) : month = r(1) : century = r(2) : yy = r(3)
            Return 1
        End Function

        Public Sub ELS_DBdelHol(ByVal n As Byte)
            DBx().Remove("H" & n)
        End Sub

        Public Function ELS_DBreadVac(ByVal n As Integer, ByRef sDay As Byte, ByRef sMonth As Byte, ByRef sCentury As Byte, ByRef sYY As Byte, ByRef eDay As Byte, ByRef eMonth As Byte, ByRef eCentury As Byte, ByRef eYY As Byte) As Integer
            Dim r = Rec("V" & n)
            If r Is Nothing Then Return 0
            sDay = r(0) : sMonth = r(1) : sCentury = r(2) : sYY = r(3) : eDay = r(4) : eMonth = r(5) : eCentury = r(6) : eYY = r(7)
            Return 1
        End Function

        Public Function ELS_DBreadTim(ByVal zone As Integer, ByRef buf As String) As Integer
            Dim r = Rec("Z" & zone)
            If r Is Nothing Then Return 0
            Fill(buf, r, 0, 84)
            Return 1
        End Function

        ' SPS program: mode, name 32, flags 5, labels 4 x 20, then the program image.
        Public Function ELS_getSPSinfo(ByVal spsNr As Byte, ByRef name As String, ByRef f1 As Byte, ByRef f2 As Byte, ByRef f3 As Byte, ByRef f4 As Byte, ByRef f5 As Byte, _
                ByRef l1 As String, ByRef l2 As String, ByRef l3 As String, ByRef l4 As String) As Integer
            Dim r = Rec("S" & spsNr)
            If r Is Nothing Then Return 0
            Fill(name, r, 1, 32)
            f1 = r(33) : f2 = r(34) : f3 = r(35) : f4 = r(36) : f5 = r(37)
            Fill(l1, r, 38, 20) : Fill(l2, r, 58, 20) : Fill(l3, r, 78, 20) : Fill(l4, r, 98, 20)
            Return r(0)
        End Function

        Public Function ELS_readSPS(ByVal spsNr As Byte, ByRef img As String) As Integer
            Dim r = Rec("S" & spsNr)
            If r Is Nothing Then Return 0
            Fill(img, r, 118, r.Length - 118)
            Return r.Length - 118
        End Function

        Public Function PROTECTOR_getBlackList() As Integer
            Return If(Rec("K"), New Byte() {}).Length \ 5
        End Function

        Public Function PROTECTOR_getBlackList20(ByVal pack As Byte, ByRef first As Byte) As Integer
            Dim r = If(Rec("K"), New Byte() {})
            For i = 0 To Math.Min(100, r.Length - 100 * pack) - 1
                SetB(Unsafe.Add(first, i), r(100 * pack + i))
            Next
            Return 1
        End Function

        ' ---------------- database: password, mode, version, reset, close
        Public Function DB_CheckPassword(ByVal pw As String) As Integer
            pw = pw.Split(ChrW(0))(0)
            Return If(Bytes(pw, pw.Length).SequenceEqual(If(Rec("P"), New Byte() {})), 1, 0)
        End Function

        Public Sub DB_SetPassword(ByVal pw As String)
            pw = pw.Split(ChrW(0))(0)
            DBx()("P") = Bytes(pw, pw.Length)
        End Sub

        Public Function DB_GetDbMode() As Integer
            Return If(Rec("M"), New Byte() {0})(0)
        End Function

        Public Sub DB_SetVersion(ByVal v As Integer)
            DBx()("R") = BitConverter.GetBytes(v)
        End Sub

        Public Sub DB_resetDBToDefault()
            DBx().Clear()
        End Sub

        Public Sub DLL_CloseDatabase()
            If db Is Nothing Then Exit Sub
            File.WriteAllLines(dbFile, db.Select(Function(p) p.Key & " " & BitConverter.ToString(p.Value).Replace("-", "")))
            db = Nothing
        End Sub

        ' ---------------- database: events, 10-byte records per device, kept under the device's 5 bytes (type, serial)
        Private Function EvKey(ByVal type As Byte, ByVal sn As Integer) As String
            Return "E" & type.ToString("X2") & sn.ToString("X8")
        End Function

        ' Stores nBytes of data, two bytes a char (low byte first), as block 'block' of the device; block 0
        ' replaces the device's events. A call with type 0 ends the write.
        Public Function ELS_DBwriteEvents(ByVal type As Byte, ByVal sn As Integer, ByVal block As Integer, ByVal data As String, ByVal nBytes As Integer) As Integer
            If type = 0 Then Return 1
            Dim k = EvKey(type, sn)
            Dim r = Rec(k)
            If block = 0 OrElse r Is Nothing Then
                r = New Byte(4) {}
                r(0) = type
                PutInt(r, 1, sn)
            End If
            r = r.Concat(Enumerable.Range(0, nBytes - nBytes Mod 10).Select(Function(i) CByte((AscW(data(i \ 2)) >> (8 * (i Mod 2))) And &HFF))).ToArray()
            If r.Length > 5 Then db(k) = r Else db.Remove(k)
            Return 1
        End Function

        Public Function ELS_DBwriteProtectorEvents(ByVal type As Byte, ByVal sn As Integer, ByVal block As Integer, ByVal data As String, ByVal nBytes As Integer) As Integer
            Return ELS_DBwriteEvents(type, sn, block, data, nBytes)
        End Function

        ' Records 10*page .. 10*page+9, oldest first, into the 100-char buffer; returns their count.
        Public Function ELS_getEvents(ByVal type As Byte, ByVal sn As Integer, ByVal page As Integer, ByRef buf As String) As Integer
            Dim r = Rec(EvKey(type, sn))
            If r Is Nothing Then Return 0
            Dim n = Math.Min(10, (r.Length - 5) \ 10 - 10 * page)
            If n <= 0 Then Return 0
            Fill(buf, r, 5 + 100 * page, 10 * n)
            Return n
        End Function

        Public Function ELS_getProtectorEvents(ByVal type As Byte, ByVal sn As Integer, ByVal page As Integer, ByRef buf As String) As Integer
            Return ELS_getEvents(type, sn, page, buf)
        End Function

        ' The devices that have events, 10 a page, 5 chars each (type, serial MSB first).
        Public Function ELS_getEventsDeviceList(ByVal page As Integer, ByRef buf As String) As Integer
            Dim l = DBx().Keys.Where(Function(k) k.StartsWith("E")).OrderBy(Function(k) k, StringComparer.Ordinal).Skip(10 * page).Take(10).ToList()
            Fill(buf, l.SelectMany(Function(k) db(k).Take(5)).ToArray(), 0, 5 * l.Count)
            Return l.Count
        End Function

        Public Function ELS_delEvents(ByVal type As Byte, ByVal sn As Integer) As Integer
            DBx().Remove(EvKey(type, sn))
            Return 1
        End Function

        Public Function ELS_P_decodeEvent(ByVal rec As String, ByRef code As Byte, ByRef day As Byte, ByRef month As Byte, ByRef yy As Byte, ByRef hh As Byte, ByRef mm As Byte, ByRef ss As Byte, ByRef trx As Byte, ByRef uid As Integer) As Integer
            Dim b = Bytes(rec, 10)
            code = b(0)
            day = b(1) >> 3
            month = (b(1) And 7) * 2 + (b(2) >> 7)
            yy = (b(2) And 126) >> 1
            hh = (b(2) And 1) * 16 + (b(3) >> 4)
            mm = (b(3) And 15) * 4 + (b(4) >> 6)
            ss = b(4) And 63
            trx = b(5)
            uid = GetInt(b, 6)
            Return 1
        End Function

        ' ---------------- PC side, no device
        Public Sub PDA_suspendPCclient()
        End Sub

        Public Function PDA_getSystemDateTime(ByRef century As Byte, ByRef day As Byte, ByRef month As Byte, ByRef dow As Byte, ByRef yy As Byte, ByRef hh As Byte, ByRef mm As Byte, ByRef ss As Byte) As Integer
            Dim n = DateTime.Now
            century = n.Year \ 100 : day = n.Day : month = n.Month : dow = n.DayOfWeek : yy = n.Year Mod 100 : hh = n.Hour : mm = n.Minute : ss = n.Second
            Return 1
        End Function

        ' Address, holiday and vacation tables for the next upload to a device: nothing to hold without one.
        Public Sub ELS_DEVsetType(ByVal type As Byte)
        End Sub
        Public Sub ELS_DEVsetNum(ByVal sn As Integer)
        End Sub
        Public Sub ELS_P_clearHolidays()
        End Sub
        Public Sub ELS_P_setHoliday(ByVal slot As Byte, ByVal day As Byte, ByVal month As Byte, ByVal century As Byte, ByVal yy As Byte)
        End Sub
        Public Sub ELS_P_clearVacation()
        End Sub
        Public Sub ELS_P_setVacation(ByVal slot As Byte, ByVal sDay As Byte, ByVal sMonth As Byte, ByVal sCentury As Byte, ByVal sYY As Byte, ByVal eDay As Byte, ByVal eMonth As Byte, ByVal eCentury As Byte, ByVal eYY As Byte)
        End Sub

        ' ---------------- IR port: none opens
        Public Sub domComDll_openIr(ByVal port As Integer)
        End Sub
        Public Sub domComDll_closeIr()
        End Sub
        Public Function domComDll_isIrPortOpen() As Integer
            Return 0
        End Function
        Public Sub domComDll_setMAXCONNECTIONRETRIES(ByVal n As Integer)
        End Sub
        Public Sub domComDll_setACTIVESYNC(ByVal onOff As Integer)
        End Sub
        Public Sub domComDll_setPCINFRARED(ByVal onOff As Integer)
        End Sub
        Public Sub domComDll_setHOSTADDR(ByVal addr As String)
        End Sub
        Public Sub domComDll_setPROGINFRARED(ByVal onOff As Integer)
        End Sub

        ' ---------------- lock protocols: no device answers (0 = no answer, unless noted)
        Public Function ELS_P_PDAgetDeviceNum(ByRef type As Byte, ByRef sn As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_Connect() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_getDeviceNum(ByRef type As Byte, ByRef sn As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_disconnect() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_PDAauthorize() As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAauthorize() As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAgetEEPROMtype() As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAgetConfiguration(ByVal readerType As Byte, ByRef count As Byte, ByRef a0V As Byte, ByRef o0V As Byte, ByRef inV As Byte, ByRef oeV As Byte) As Integer
            Return 0
        End Function
        Public Function AM_getReader(ByVal n As Byte, ByRef buf As String) As Integer
            Return 0
        End Function
        Public Function AM3_getIDs(ByRef devId As Integer, ByRef areaId As Integer) As Integer
            Return 0
        End Function
        ' 255: more than 5 records, the callers' error path.
        Public Function ELS_P_PDAgetAuthorisations(ByVal block As Integer) As Integer
            Return 255
        End Function
        Public Function PROTECTOR_getAuthorisations(ByVal block As Integer) As Integer
            Return 255
        End Function
        Public Function ELS_P_PDApopAuthorisation(ByRef type As Byte, ByRef user As Integer, ByRef flx As Byte, ByRef a0 As Byte, ByRef e0 As Byte, ByRef in0 As Byte, ByRef o0 As Byte, ByRef ini0 As Byte, _
                ByRef a1 As Byte, ByRef e1 As Byte, ByRef flg1 As Byte, ByRef h1 As Byte, ByRef m1 As Byte, ByRef loc As Byte, ByRef pnr As Byte, ByRef p As Byte, ByRef p0 As Byte, ByRef bit As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_getParameters(ByRef relayTime As Byte, ByRef freeOpenTZ As Byte, ByRef specialFn As Byte, ByRef overrideA As Byte, ByRef overrideB As Byte, ByRef lowPower As Byte, ByRef officeTZ As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_setParameters(ByVal relayTime As Byte, ByVal freeOpenTZ As Byte, ByVal specialFn As Byte, ByVal overrideA As Byte, ByVal overrideB As Byte, ByVal lowPower As Byte, ByVal officeTZ As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_getDBMode(ByRef mode As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_setDBMode(ByVal mode As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_getDeviceFirmware(ByRef day As Byte, ByRef month As Byte, ByRef yy As Byte, ByRef version As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_getIDs(ByRef objId As Integer, ByRef devId As Integer, ByRef areaId As Integer, ByRef objPwd As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_setIDs(ByVal objId As Integer, ByVal devId As Integer, ByVal areaId As Integer, ByVal objPwd As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_getBattery(ByRef warnLevel As Byte, ByRef capacity As Byte, ByRef load As Byte, ByRef m1 As Byte, ByRef m2 As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_resetBattery() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_SoftReset() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_setDateAndTime(ByVal day As Byte, ByVal month As Byte, ByVal dow As Byte, ByVal yy As Byte, ByVal century As Byte, ByVal hh As Byte, ByVal mm As Byte, ByVal ss As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_writeTimezone(ByVal zone As Byte, ByVal data As String) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_writeHolidays() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_writeVacation() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_flushAuthorisations() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_delAllAuthorisations() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_addAuthorisation(ByVal type As Byte, ByVal num As Integer, ByVal fnCode As Byte, ByVal k1 As Byte, ByVal k2 As Byte, ByVal k3 As Byte, ByVal k4 As Byte, ByVal k5 As Byte, _
                ByVal k6 As Byte, ByVal k7 As Byte, ByVal k8 As Byte, ByVal k9 As Byte, ByVal k10 As Byte, ByVal tz As Byte, ByVal k11 As Byte, ByVal locB3 As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadEVTXMODE(ByRef mode As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadVEEPROM(ByVal addr As Integer, ByVal n As Integer, ByRef buf As String) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_WriteVEEPROM(ByVal n As Integer, ByRef first As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadEEPROM(ByVal addr As Integer, ByVal page As Integer, ByVal n As Integer, ByRef buf As String) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadEEPROMOffset(ByVal addr As Integer, ByVal page As Integer, ByVal n As Integer, ByRef buf As String, ByVal offset As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadEEPROMOffsetB(ByVal addr As Integer, ByVal page As Integer, ByVal n As Integer, ByVal buf As Byte(), ByVal offset As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadEEConfig(ByVal n As Integer, ByRef buf As String) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_WriteEEConfig(ByVal mode As Byte, ByVal maxCycles As Integer, ByVal maxDays As Integer, ByVal warnCycles As Integer, ByVal warnDays As Integer, ByVal cycles As Integer, ByVal days As Integer) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_ReadRFProtConfig(ByRef first As Byte) As Integer
            Return 0
        End Function
        Public Function PROTECTOR_WriteRFProtConfig(ByRef first As Byte) As Integer
            Return 0
        End Function
        ' The event-block readers answer 1, their read error.
        Public Function PROTECTOR_getEventsBlockwise(ByRef buf As String, ByVal block As Integer) As Integer
            Return 1
        End Function
        Public Function ELS_P_PDAgetEvents(ByVal block As Integer, ByRef buf As String) As Integer
            Return 1
        End Function
        Public Function PROTECTOR_delBlackList() As Integer
            Return 0
        End Function
        Public Function AM3_PDAdelAllBl() As Integer
            Return 0
        End Function
        Public Function PROTECTOR_writeBlackList(ByVal block As Integer) As Integer
            Return 0
        End Function
        Public Function AM3_PDAWriteBlBlock(ByVal block As Integer) As Integer
            Return 0
        End Function
        Public Function AM3_setIDs(ByVal devId As Integer, ByVal areaId As Integer) As Integer
            Return 0
        End Function
        Public Function AM3_SetDbMode(ByVal mode As Byte) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAgetDeviceServicedata(ByRef buf As String) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAsetDeviceServicedata(ByVal text As String) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAgetDeviceFirmware(ByRef day As Byte, ByRef month As Byte, ByRef yy As Byte, ByRef version As Byte) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAsetDateAndTime(ByVal day As Byte, ByVal month As Byte, ByVal dow As Byte, ByVal yy As Byte, ByVal century As Byte, ByVal hh As Byte, ByVal mm As Byte, ByVal ss As Byte) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAwriteTimezone(ByVal zone As Byte, ByVal data As String) As Integer
            Return 0
        End Function
        Public Function AM3_PDAwriteTimezone(ByVal zone As Byte, ByVal data As String) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAwriteHolidays() As Integer
            Return 0
        End Function
        Public Function AM3_PDAwriteHolidays() As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAwriteVacation() As Integer
            Return 0
        End Function
        Public Function AM3_PDAwriteVacation() As Integer
            Return 0
        End Function
        Public Function AM_setReader(ByVal n As Byte, ByVal data As String) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAwriteSPSdata(ByVal addr As Integer, ByVal data As String, ByVal length As Byte) As Integer
            Return 0
        End Function
        Public Function AM_setConstant(ByVal idx As Integer, ByVal value As Integer) As Integer
            Return 0
        End Function
        Public Function AM_softReset() As Integer
            Return 0
        End Function
        Public Function AM3_ReadEVTXMODE(ByRef mode As Byte) As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAflushAuthorisations() As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAdelAllAuthorisations() As Integer
            Return 0
        End Function
        Public Function ELS_P_PDAaddAuthorisation(ByVal type As Byte, ByVal num As Integer, ByVal channel As Byte, ByVal k1 As Byte, ByVal k2 As Byte, ByVal k3 As Byte, ByVal k4 As Byte, ByVal k5 As Byte, _
                ByVal k6 As Byte, ByVal k7 As Byte, ByVal k8 As Byte, ByVal k9 As Byte, ByVal k10 As Byte, ByVal tz As Byte, ByVal k11 As Byte, ByVal b1 As Byte, ByVal b2 As Byte, ByVal b3 As Byte) As Integer
            Return 0
        End Function
        Public Function AM_PDAgetTransponder(ByRef type As Byte, ByRef num As Integer, ByRef art As Byte) As Integer
            Return 0
        End Function
        Public Function AM_PDAreadPage(ByVal page As Byte, ByRef value As Integer) As Integer
            Return 0
        End Function
        ' Unpacks a lock's radio packet; with no lock there is none: -1 is the caller's unpack error.
        Public Function DIALOGS_unpackPacket3(ByRef outBuf As Byte, ByVal outCap As Integer, ByRef inBuf As Byte, ByVal inLen As Integer, ByRef routing As Byte, ByVal secs1970 As Long, ByRef nrets As Integer, ByRef srcRoute As Byte) As Integer
            Return -1
        End Function
    End Module
End Namespace
