' Collects small helpers used across the program: keyboard modifier checks, hex and decimal string
' parsing that yields 0 on conversion errors, low-byte-first hex formatting, registry-backed
' settings, a tick-based pause, serial-number checking, a packed four-byte date/time codec and a
' 64-character time-zone record. The hex readers chain together: valH8LoHi and valH8ILoHi reorder
' byte pairs and pass the digits to valHexStrI, while hex0LoHi writes the same low-byte-first
' order for output. Pause and PauseTimer share PauseTime and FinishTime, so a TIMER_START call
' must come before TIMER_DONE polling. regenerateComPortsINVISIBLE reads several values through
' readReg and pushes the resulting port mode into the communication DLL.
Option Explicit On

Imports System.IO

Module FUNCTIONS1

    Public Const TIMER_START As Integer = 1
    Public Const TIMER_DONE As Integer = 2

    ''' <summary>
    ''' Stored before the Select in the setter, so an unsupported code is kept here even though the
    ''' setter then raises error 5.
    ''' </summary>
    Private ScrMousePtr As Integer

    ''' <summary>
    ''' FinishTime is a duration in milliseconds, not an absolute tick; PauseTime is the tick count
    ''' at TIMER_START.
    ''' </summary>
    Private FinishTime As Integer ' used by pausetimer
    Private PauseTime As Integer


    ''' <summary>
    ''' True only for Shift on its own, so Ctrl+Shift or Alt+Shift does not count here.
    ''' </summary>
    Function ShiftPressed() As Boolean
        With My.Computer.Keyboard
            If .ShiftKeyDown AndAlso (Not .CtrlKeyDown) AndAlso (Not .AltKeyDown) Then Return True
        End With
        Return False
    End Function

    Function CtrlShiftPressed() As Boolean
        With My.Computer.Keyboard
            If .CtrlKeyDown AndAlso .ShiftKeyDown AndAlso (Not .AltKeyDown) Then Return True
        End With
        Return False
    End Function

    ''' <summary>
    ''' Returns whether any slot reports device type "G"; OtherExists is set when any slot reports a
    ''' different type byte.
    ''' </summary>
    Function ELSPro_Exists(ByRef OtherExists As Boolean) As Boolean ' E4100
        Dim devName As String
        Dim i As Integer, ELSI As Integer, b1 As Byte
        Dim cntELSW As Integer = 0
        Dim cntOther As Integer = 0

        ' Probes slots 0 to 199 and counts only those where the call returns 1. Both buffers are
        ' rebuilt on every pass, so each call gets fresh NUL-filled buffers of 41 and 21
        ' characters.
        For i = 0 To 199
            devName = New String(dllChr(0), 41)
            Dim dkey As String = New String(dllChr(0), 21)
            If ELS_DBgetELSdevice(i, b1, ELSI, devName, dkey) = 1 Then
                Select Case b1
                    Case Asc("G")
                        cntELSW += 1   ' ELSW
                    Case Else
                        cntOther += 1  ' mögliche Fremdfabrikate
                End Select
            End If
        Next i
        OtherExists = cntOther > 0
        Return cntELSW > 0
    End Function

    ''' <summary>
    ''' Pads to stellen hex digits, then emits the byte pairs from right to left so the low byte
    ''' comes first: x = &amp;H1234 with stellen 4 gives "1234" and then "3412".
    ''' </summary>
    Function hex0LoHi(ByVal x As Integer, ByVal stellen As Integer) As String
        Dim hexZ As String, msg As String, i As Integer
        ' Right keeps only the low stellen digits when Hex is longer, for example a negative x,
        ' whose Hex has eight digits. stellen should be even: with an odd count the loop never
        ' reaches the first digit.
        hexZ = Right(StringS("0", stellen) & Hex(x), stellen)
        msg = ""
        For i = Len(hexZ) - 1 To 1 Step -2
            msg = msg & Mid(hexZ, i, 2)
        Next
        Return msg
    End Function

    ''' <summary>
    ''' Same byte reversal as hex0LoHi for Int64. A negative x gives 16 hex digits, of which only
    ''' the low stellen survive.
    ''' </summary>
    Function hex0LLoHi(ByVal x As Int64, ByVal stellen As Integer) As String
        Dim hexZ As String, msg As String, i As Integer
        hexZ = Right(StringS("0", stellen) & Hex(x), stellen)
        msg = ""
        For i = Len(hexZ) - 1 To 1 Step -2
            msg = msg & Mid(hexZ, i, 2)
        Next
        Return msg
    End Function


    Function CIntUInt32(ByVal i As Integer) As UInt32
        '                                                                      ' ausgelagert x4 04-05-18
        If i >= 0 Then
            ' Non-negative values keep their value unchanged.
            Return i
        Else
            ' Adds 2^32 as a Long so the sum fits UInt32: -1 becomes 4294967295 and
            ' Integer.MinValue becomes 2147483648.
            Return 4294967296L + i
        End If


    End Function

    ''' <summary>
    ''' Inverse of CIntUInt32: values from 2^31 upward are folded back to their negative
    ''' two's-complement Integer.
    ''' </summary>
    Function CUInt32Int(ByVal dw As UInt32) As Integer
        If dw < 2147483648 Then Return dw
        ' Exactly 2^31 maps to Integer.MinValue.
        If dw = 2147483648 Then Return -2147483647 - 1
        ' dw ist > 2147483648 := 2147483648  bei 32 Bit
        Dim x As Int64 = 4294967296L - (dw)
        Dim i As Integer = CInt(x)
        Return -i
    End Function


    ' Long ab DWORD
    Function valH8DLoHi_Int(ByVal v As String) As Double ' nur max 8 Stellen
        ' Widens the signed, byte-swapped result of valH8ILoHi to Double.
        Return valH8ILoHi(v)
    End Function


    ' Long ab DWORD
    Function valH8DLoHi_UInt(ByVal v As String) As Double ' nur max 8 Stellen
        Return valH8LLoHi(v) And &HFFFFFFFF
    End Function

    ''' <summary>
    ''' Reads the first four characters as two hex bytes, low byte first: "3412" gives h(0) =
    ''' &amp;H34 and h(1) = &amp;H12, so the result is &amp;H1234 = 4660. An unreadable pair counts
    ''' as 0 through valHexStrB.
    ''' </summary>
    Function valH4LoHi(ByVal retinfo As String) As Integer
        Dim h(1) As Byte, i As Integer, k As Integer
        k = 0
        For i = 1 To 4 Step 2
            h(k) = valHexStrB(Mid(retinfo, i, 2))
            k = k + 1
        Next
        Return h(1) * 256 + h(0)
    End Function

    Function valH8LoHi(ByVal retinfo As String) As Integer
        Dim v As String, i As Integer
        v = ""
        ' Appends the pairs at characters 7-8, 5-6, 3-4 and 1-2, so "78563412" becomes "12345678".
        ' Mid returns "" past the end, so a shorter input yields fewer digits.
        For i = 7 To 1 Step -2
            v = v + Mid(retinfo, i, 2)
        Next
        Return valHexStrI(v)
    End Function

    Function valH8ILoHi(ByVal v As String) As Integer
        ' Parses v as ordinary hex, then hex0LoHi rewrites it as eight digits with the byte pairs
        ' reversed. The parse below therefore yields the byte-swapped value: "78563412" ends up as
        ' &H12345678.
        v = hex0LoHi(valHexStrI(v), 8)
        Dim erg As Int64
        Dim s As String
        On Error GoTo L1
        s = "&H" & v
        erg = CLng(s)
        If erg > 2147483647 Then
            erg = CLng(Val(s))
        End If
L0:
        On Error Resume Next
        Return CInt(erg) ' hier wird bei überlauf > MAXINT ein Fehler erzeugt
L1:
        If v = "" Then
            Resume L0

        End If
        Resume L0
    End Function
    Function valH8LLoHi(ByVal v As String) As Int64
        ' Same byte-swapping steps as valH8ILoHi, but the result stays Int64 and is never narrowed
        ' to Integer.
        v = hex0LLoHi(valHexStrL(v), 8)
        Dim erg As Int64
        Dim s As String
        On Error GoTo L1
        s = "&H" & v
        erg = CLng(s)
L0:
        On Error Resume Next
        Return erg
L1:
        If v = "" Then
            Resume L0

        End If
        Resume L0
    End Function

    ''' <summary>
    ''' Parses hex digits through the "&amp;H" prefix and returns 0 on any failure. An empty string
    ''' also returns 0, and it never shows the debug message.
    ''' </summary>
    Function valHexStrL(ByVal v As String) As Int64
        Dim erg As Int64
        Dim s As String

        On Error GoTo L1
        s = "&H" & v
        erg = CLng(s)
L0:
        Return erg
L1:
        If v = "" Then
            Resume L0

        End If
        If DO_DEBUGMODE Then MsgBox1(Using1S("Overflow in function valHexStrL(#)", v), MsgBoxStyle.Exclamation)
        Resume L0
    End Function

    Public Property ScreenMousePointer() As Integer
        Get
            Return ScrMousePtr
        End Get
        Set(ByVal Value As Integer)
            ScrMousePtr = Value
            ' Maps the classic cursor codes 0, 11 and 13 to their WinForms cursors. Any other
            ' value raises error 5.
            Select Case ScrMousePtr
                Case 0 ' vbDefault = 0 '(Standard)
                    Cursor.Current = Cursors.Default
                Case 11 ' vbHourglass = 11 '(Sanduhr)
                    Cursor.Current = Cursors.WaitCursor
                Case 13 ' vbArrowHourglass = 13 '(Pfeil und Sanduhr) schnell/lahm
                    Cursor.Current = Cursors.AppStarting
                Case Else
                    Err.Raise(5)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Waits at least msec milliseconds while still pumping messages.
    ''' </summary>
    Public Sub Pause(ByVal msec As Integer)    ' system pause   ' 11-05-06
        PauseTimer(msec, TIMER_START)
        ' DoEvents lets queued window messages run on each pass. A handler that calls Pause again
        ' during the wait overwrites the shared PauseTime and FinishTime.
        Do Until PauseTimer(0, TIMER_DONE)
            DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Returns False, the function's default, until the interval has passed.
    ''' </summary>
    Private Function PauseTimer(ByVal msec As Integer, ByVal mode As Integer) As Boolean
        Dim tickNow As Integer
        Select Case mode
            ' For example, a start at tick 1000 with msec 500 reports done from tick 1500 onward.
            Case TIMER_START : PauseTime = GetTickCount : FinishTime = msec
            Case TIMER_DONE
                tickNow = GetTickCount ' wird nach 49d tage 10 h überlaufen
                ' A tickNow below PauseTime can only mean the counter wrapped, and that ends the
                ' wait at once.
                If PauseTime > tickNow OrElse tickNow - PauseTime >= FinishTime Then ' Überlauf (ca. 1 sec zu früh) oder abgelaufen
                    FinishTime = 0 ' finished
                    PauseTimer = True
                End If
        End Select
    End Function

    Function MsgBox1(ByVal xText As String, Optional ByVal xType As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal xCaption As String = "") As MsgBoxResult
        DoEvents() ' 09-05-07
        ' An empty caption falls back to AppTitle. DoEvents runs before and after so pending
        ' messages are handled around the modal box.
        If xCaption = "" Then
            MsgBox1 = MsgBox(xText, xType, AppTitle)
        Else
            MsgBox1 = MsgBox(xText, xType, xCaption)
        End If
        DoEvents() ' 09-05-07
    End Function

    Function Format2(ByVal s1 As String, ByVal s2 As String) As String
        ' Returns s1 unchanged when s2 is empty; otherwise both go through the "# (#)" pattern.
        If s2 = "" Then Format2 = s1 Else Format2 = Using2S("# (#)", s1, s2)
    End Function

    ''' <summary>
    ''' Any invalid hex or value above 255, such as "1FF", lands at L1 and returns 0.
    ''' </summary>
    Function valHexStrB(ByVal v As String) As Byte

        On Error GoTo L1
        Dim erg As Byte = CByte("&H" & v)
L0:
        Return erg
L1:
        Resume L0
    End Function
    Function valHexStrI16(ByVal v As String) As Short
        On Error GoTo L1
        Dim s As String = "&H" & v
        Dim erg As Integer = CInt(s)
        ' Values above Short range are re-read through Val before the narrowing CShort. Errors
        ' return through L1 with erg as it stood.
        If erg > 32767 Then erg = CInt(Val(s))
L0:
        On Error Resume Next
        Return CShort(erg)
L1:
        Resume L0
    End Function
    Function valHexStrI(ByVal v As String) As Integer

        On Error GoTo L1
        Dim s As String = "&H" & v
        Dim erg As Int64 = CLng(s)
        ' Values above Integer.MaxValue are re-read through Val before the narrowing CInt. A
        ' failed parse leaves erg at 0.
        If erg > 2147483647 Then erg = CLng(Val(s))
L0:
        On Error Resume Next
        Return CInt(erg)
L1:
        Resume L0
    End Function

    ''' <summary>
    ''' valB, valI16, valI and valL share one pattern: a failed or overflowing decimal conversion
    ''' jumps to L1 and returns 0.
    ''' </summary>
    Function valB(ByVal v As String) As Byte
        On Error GoTo L1
        Dim erg As Byte = CByte(v)
L0:
        Return erg
L1:
        Resume L0
    End Function
    Function valI16(ByVal v As String) As Short
        On Error GoTo L1
        Dim erg As Short = CShort(v)
L0:
        Return erg
L1:
        Resume L0
    End Function
    Function valI(ByVal v As String) As Integer
        On Error GoTo L1
        Dim erg As Integer = CInt(v)
L0:
        Return erg
L1:
        Resume L0
    End Function
    Function valL(ByVal v As String) As Int64
        On Error GoTo L1
        Dim erg As Int64 = CLng(v)
L0:
        Return erg
L1:
        Resume L0
    End Function

    Function hex0(ByVal i As Integer, ByVal Length As Integer) As String
        ' Longer hex output is cut to the low Length digits, and a negative i gives
        ' two's-complement digits: hex0(-1, 4) is "FFFF".
        Return Right(New String("0"c, Length) & Hex(i), Length)
    End Function

    ''' <summary>
    ''' Without EnableOverflow, numbers longer than Length keep only their last digits: str0(123, 2)
    ''' is "23", while with EnableOverflow it is "123".
    ''' </summary>
    Function str0(ByVal v As Integer, ByVal Length As Integer, Optional ByVal EnableOverflow As Boolean = False) As String
        Dim n As Integer, s As String
        If Length < 1 Then Length = 1
        s = CStr(v)
        n = Len(s)
        If n >= Length AndAlso EnableOverflow Then Return s
        Return Right(New String("0"c, Length) & s, Length)
    End Function

    ' Erzeugt eine String-Wiederholung z.B. StrS(".", 5)
    Function strS(ByVal str As String, ByVal count As Integer) As String
        Dim ch As Char
        ' Only the first character of str is repeated: strS("ab", 3) gives "aaa".
        ch = CChar(Mid(str, 1, 1))
        Return New String(ch, count)
    End Function

    Function CInt2Byte(ByVal i As Integer) As Byte
        On Error Resume Next
        ' Keeps the low eight bits: 300 becomes 44 and -1 becomes 255.
        Return i And 255
    End Function

    Public Function addReg(ByRef Schluessel As String, ByRef wert As String) As Boolean
        ' Every setting goes under one fixed key path, with Schluessel as the value name.
        Return SetUserKeyString("Software\ExampleVendor\ELSmobile", Schluessel, wert)
    End Function

    Public Function readReg(ByRef Schluessel As String) As String

        Dim wertz As String = ""
        Dim resultz As Boolean

        ' A failed query and a stored empty string both come back as "", so callers cannot tell
        ' them apart.
        resultz = QueryUserKeyString("Software\ExampleVendor\ELSmobile", Schluessel, wertz)
        If resultz = False Then
            Return ""
        Else
            Return wertz
        End If

    End Function

    Function t(ByRef textNum As Integer) As String
        On Error GoTo L1
        ' If the LG lookup raises an error, the text falls back to "str" plus the number, for
        ' example "str42".
        Dim ret As String = LG(textNum)
L0:
        Return ret
L1:
        ret = "str" & CStr(textNum)
        Resume L0
    End Function

    ' E4100
    Function decodeSerialNumber(ByVal Seriennummer As String, ByRef V As Byte, ByRef s1 As Byte, ByRef s2 As Byte, ByRef s3 As Byte, ByRef s4 As Byte) As Boolean

        ' Expects 16 characters with dashes at positions 5 and 10. Characters 1-2 and 15-16 hold
        ' the two XOR keys, 3-4, 6-7, 8-9 and 11-12 hold s1 to s4, and 13-14 hold V.
        Dim x(2) As Byte ' temporärer xor-Array
        If Len(Seriennummer) <> 16 Then Return False
        If (Mid(Seriennummer, 5, 1) <> "-") Or (Mid(Seriennummer, 10, 1) <> "-") Then Return False

        ' valHexStrD reads non-hex characters as 0, and two hex digits always fit CByte.
        x(2) = CByte(valHexStrD(Mid(Seriennummer, 1, 2)))
        x(1) = CByte(valHexStrD(Mid(Seriennummer, 15, 2)))

        s1 = CByte(valHexStrD(Mid(Seriennummer, 3, 2)))
        s2 = CByte(valHexStrD(Mid(Seriennummer, 6, 2)))
        s3 = CByte(valHexStrD(Mid(Seriennummer, 8, 2)))
        s4 = CByte(valHexStrD(Mid(Seriennummer, 11, 2)))
        V = CByte(valHexStrD(Mid(Seriennummer, 13, 2)))

        ' s1 and s4 are unmasked with the key from characters 15-16; s2, s3 and V are unmasked
        ' with the key from characters 1-2.
        s1 = s1 Xor x(1)
        s2 = s2 Xor x(2)
        s3 = s3 Xor x(2)
        s4 = s4 Xor x(1)
        V = V Xor x(2)

        ' Each key must match a check built from the unmasked fields: the first from V, s2 and s3,
        ' and the second from s1, s4 and &HA5. Both checks must hold for True.
        If (x(1) <> (V Xor s2 Xor s3)) Or (x(2) <> (s1 Xor s4 Xor &HA5)) Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Builds the value digit by digit in a Double. Strings longer than eight characters return 0,
    ''' and invalid characters count as 0, so "1G" gives 16.
    ''' </summary>
    Function valHexStrD(ByVal hexVal As String) As Double
        Dim i As Integer
        Dim ret As Double = 0
        If Len(hexVal) <= 8 Then
            For i = 1 To Len(hexVal)
                ret = ret * 16
                ret = ret + hexSingleByte(Mid(hexVal, i, 1))
            Next
        End If
        Return ret
    End Function

    'Subfunction from valHexStrD
    Private Function hexSingleByte(ByVal hexChar As String) As Byte
        Dim erg As Byte
        ' Only the first character is read, case-insensitively; anything outside 0-9 and A-F maps
        ' to 0.
        Select Case UCase(Mid(hexChar, 1, 1))
            Case "0" : erg = 0
            Case "1" : erg = 1
            Case "2" : erg = 2
            Case "3" : erg = 3
            Case "4" : erg = 4
            Case "5" : erg = 5
            Case "6" : erg = 6
            Case "7" : erg = 7
            Case "8" : erg = 8
            Case "9" : erg = 9
            Case "A" : erg = 10
            Case "B" : erg = 11
            Case "C" : erg = 12
            Case "D" : erg = 13
            Case "E" : erg = 14
            Case "F" : erg = 15
            Case Else : erg = 0
        End Select
        Return erg
    End Function

    ' anderer Befehl zur Konvertation
    ' Long = binStr2Long(binStr) oder Long = binStr2long("C1D123")
    Function binStr2Long(ByVal binStr As String) As Long
        ' Treats each character code as one base-256 digit, most significant first: "AB" gives 65
        ' * 256 + 66 = 16706. Inputs longer than eight characters exit early and return 0.
        Dim i As Long, j As Integer
        If Len(binStr) > 8 Then Exit Function
        i = 0
        For j = 1 To Len(binStr)
            i = i * 256
            i = i + AscW(Mid(binStr, j, 1))
        Next
        Return i
    End Function

    Function format4HexBytes(ByVal value As Integer) As String
        ' Always eight digits; a negative value gives its two's-complement form.
        Return Right("00000000" & Hex(value), 8)
    End Function

    ''' <summary>
    ''' Produces the bits most significant first, so 5 gives "00000101".
    ''' </summary>
    Function Bin8(ByVal value As Byte) As String
        Dim s As String = ""
        Dim i As Integer

        For i = 1 To 8
            If (value And 128) > 0 Then
                s = s & "1"
            Else
                s = s & "0"
            End If
            ' Doubling and masking shifts the next lower bit into the 128 position.
            value = CByte((value * 2) And 255)
        Next
        Return s
    End Function

    Function enableFeature() As Integer
        Dim ret As Integer

        VBMath.Randomize()
        ' Builds a random 16-bit challenge and shows it as four hex digits.
        Dim toEncode As Integer = (CInt(Int(256 * Rnd()) * 256 + Int(256 * Rnd())))
        Dim Msg As String = "Code " & Right(("0000" & Hex(toEncode)), 4)
        Dim s As String = InputBox(Msg, "Service")

        On Error Resume Next
        ' This fixed keyword only shows an information box and returns 0.
        If s = "easteregg" Then
            MsgBox1("Many greetings to my R&D colleagues:" & vbCrLf & vbCrLf & "Alex A., Bea B., Chris C., Dana D., Eli E., Fran F." & vbCrLf & vbCrLf & "Thank you all for a very good time at Example Company!" & vbCrLf & "Sam Sample (author of the ELSmobile software)", vbInformation, "*** Greetings ***")
            Return ret
        End If

        ' The reply is read as hex, XORed with &HCBCB and the challenge, and cut to 16 bits.
        ret = CInt("&H" & s)
        ret = ret Xor &HCBCB Xor toEncode
        ret = ret And &HFFFF
        Return ret
    End Function

    ' E5300
    Function regenerateComPortsINVISIBLE() As Integer
        Dim x As Integer
        Dim retStr As String
        Dim b1 As Byte
        Dim portAddr As String

        ' Clears both link modes in the module flags and in the DLL before the stored settings are
        ' read.
        ACTIVESYNC = False
        PCINFRARED = False
        domComDll_setPCINFRARED(0)
        domComDll_setACTIVESYNC(0)
        ActisysComPort = 1

        retStr = readReg("ACTISYS_COMPORT")
        portAddr = readReg("TLPORT")

        ActisysComPort = 1
        TLPort = 1

        ' Matches the stored strings against "COM1:" to "COM16:". A value that matches none leaves
        ' its port at 1, and b1 is 17 once the loop ends.
        For b1 = 1 To 16

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If (retStr = "COM" & b1 & ":") Then ' find last active port
                ActisysComPort = b1
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If (portAddr = "COM" & b1 & ":") Then ' find the last active port
                TLPort = b1
            End If
        Next


        '--- TLPortType/TLPortID ---
        retStr = readReg("TLPORTADDR")

        ' Expects two hex digits, a dot and eight hex digits: "0A.0000001F" gives type 10 and ID
        ' 31. Any other shape or parse failure falls back to 53 and -1.
        If (retStr.Length = 11) AndAlso (retStr(2) = ".") Then
            Try
                TLPortType = CByte(Integer.Parse(Left(retStr, 2), System.Globalization.NumberStyles.HexNumber))
                TLPortID = Integer.Parse(Right(retStr, 8), System.Globalization.NumberStyles.HexNumber)
            Catch ex As Exception
                TLPortType = 53
                TLPortID = -1
            End Try
        Else
            TLPortType = 53
            TLPortID = -1
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        PCcomPort = 1
        retStr = readReg("PC_COMPORT")
        portAddr = readReg("PC_COMPORTADDR")

        If retStr <> "NET (TCP/IP)" Then
            ' "COM3" becomes b1 = 3. An address not starting with "COM" leaves b1 at 17 from the
            ' loop, so the range checks below fail and PCcomPort stays 1.
            If Left(portAddr, 3) = "COM" Then
                Try
                    portAddr = Right(portAddr, portAddr.Length - 3)
                    b1 = CByte(portAddr)
                Catch ex As Exception
                    b1 = 1
                End Try
            End If
        Else
            b1 = 1    ' 02.04.2004 b1 ist per Zufall unter .NET belegt!
        End If

        ' Network mode: the stored port address is used as HOSTADDR and handed to the DLL.
        If (retStr = "NET (TCP/IP)") Then     ' Internet-Support-Modus
            ACTIVESYNC = True
            domComDll_setACTIVESYNC(1) ' sonst geht der Direktanschluss nicht! 06-02-16
            PCcomPort = 1
            HOSTADDR = portAddr
            domComDll_setHOSTADDR(HOSTADDR)
        ElseIf (retStr = "IR") Then       ' IR-Adapter (Actisys)
            PCINFRARED = True
            domComDll_setPCINFRARED(1)
            If (b1 > 0) And (b1 < 17) Then PCcomPort = b1
        Else
            If (b1 > 0) And (b1 < 17) Then PCcomPort = b1
        End If

        If (PCcomPort = -1) Then    ' Active Sync Modus
            ACTIVESYNC = True
            domComDll_setACTIVESYNC(1)
            PCcomPort = 1
            HOSTADDR = ""
            domComDll_setHOSTADDR(HOSTADDR)
        End If
        Return x
    End Function

    ' E5300
    Function NameVorname(ByVal Nachname As String, ByVal Vorname As String, ByVal Length As Integer) As String
        ' Each part is cut to Length characters and right-trimmed. The result is "Last, First", or
        ' only the surname when the first name is empty.
        Dim nn As String = RTrim(Mid(Nachname, 1, Length))
        Dim vn As String = RTrim(Mid(Vorname, 1, Length))

        If vn = "" Then
            Return nn
        Else
            Return nn + ", " + vn
        End If
    End Function


    Function CreateCopyFileNameIfExists(ByVal FileName As String, ByVal Ext As String) As String
        Dim m As Integer, Msg As String, fn As String
        ' Tries FileName-01.Ext up to FileName-99.Ext and returns the first that does not exist.
        ' If all 99 exist, it falls back to the "-xx" name without checking it.
        For m = 1 To 99
            Msg = FileName & "-" & str0(m, 2)
            fn = Msg & "." & Ext
            If FileExists(fn, False) = False Then Return fn
        Next
        Return FileName & "-xx" & "." & Ext
    End Function


    Function ExtractFileName(ByVal FileName As String) As String
        ' Returns the last path component, including its extension.
        Return New FileInfo(FileName).Name
    End Function


    ''' <summary>
    ''' Four bytes starting at idx hold the fields bit by bit, most significant first: day 5 bits,
    ''' month 4, year offset 6, hour 5, minute 6 and second 6. The year is offset from 2000.
    ''' </summary>
    Public Sub Convert_OEM_ACM_PRO_DateTime(ByVal buffer As Byte(), ByVal idx As Integer, ByRef xtag As Integer, _
                                            ByRef xmonat As Integer, ByRef xjahr As Integer, ByRef xstunde As Integer, _
                                            ByRef xminute As Integer, ByRef xsekunde As Integer)
        ' Example: bytes &H7B &H30 &HDB &H5E decode to day 15, month 6, year 2024, 13:45:30.
        xtag = (buffer(idx) And &HF8) \ 8

        ' The month's top three bits are the low bits of byte 0, and its lowest bit is the top bit
        ' of byte 1.
        xmonat = (buffer(idx) And 7) * 2 + ((buffer(idx + 1) And &H80) \ 128)
        xjahr = ((buffer(idx + 1) And 126) \ 2) + 2000

        xstunde = (buffer(idx + 1) And 1) * 16 + ((buffer(idx + 2) And &HF0) \ 16)

        ' The minute's high four bits end byte 2 and its low two bits start byte 3.
        xminute = (buffer(idx + 2) And &HF) * 4 + ((buffer(idx + 3) And &HC0) \ 64)

        xsekunde = buffer(idx + 3) And &H3F

    End Sub

    ''' <summary>
    ''' Builds the eight bits of the low byte, most significant first, then keeps only the last
    ''' bitCnt characters. IntToBitString(6, 4) takes "00000110" and returns "0110".
    ''' </summary>
    Private Function IntToBitString(ByVal i As Integer, ByVal bitCnt As Integer) As String
        Dim ret As String
        If (i And 128) = 0 Then ret = "0" Else ret = "1"
        If (i And 64) = 0 Then ret = ret & "0" Else ret = ret & "1"
        If (i And 32) = 0 Then ret = ret & "0" Else ret = ret & "1"
        If (i And 16) = 0 Then ret = ret & "0" Else ret = ret & "1"
        If (i And 8) = 0 Then ret = ret & "0" Else ret = ret & "1"
        If (i And 4) = 0 Then ret = ret & "0" Else ret = ret & "1"
        If (i And 2) = 0 Then ret = ret & "0" Else ret = ret & "1"
        If (i And 1) = 0 Then ret = ret & "0" Else ret = ret & "1"

        If bitCnt > 7 Then Return ret
        bitCnt = bitCnt - 1
        Return Mid(ret, 8 - bitCnt)
    End Function

    ''' <summary>
    ''' Missing characters and anything other than "1" count as 0 bits.
    ''' </summary>
    Private Function Bit8ToByte(ByVal bit8 As String) As Byte
        Dim ret As Byte = 0
        If Mid(bit8, 1, 1) = "1" Then ret = ret Or 128
        If Mid(bit8, 2, 1) = "1" Then ret = ret Or 64
        If Mid(bit8, 3, 1) = "1" Then ret = ret Or 32
        If Mid(bit8, 4, 1) = "1" Then ret = ret Or 16
        If Mid(bit8, 5, 1) = "1" Then ret = ret Or 8
        If Mid(bit8, 6, 1) = "1" Then ret = ret Or 4
        If Mid(bit8, 7, 1) = "1" Then ret = ret Or 2
        If Mid(bit8, 8, 1) = "1" Then ret = ret Or 1
        Return ret
    End Function

    ''' <summary>
    ''' Writes the same 5/4/6/5/6/6 bit layout back into four bytes. Only the low bits of each field
    ''' are kept, so out-of-range values wrap silently. xjahr is written as the low 6 bits of its
    ''' offset from 2000, which the reader adds back.
    ''' </summary>
    Public Sub ReConvert_OEM_ACM_PRO_DateTime(ByRef buffer As Byte(), ByVal idx As Integer, ByVal xtag As Integer, _
                                                ByVal xmonat As Integer, ByVal xjahr As Integer, ByVal xstunde As Integer, _
                                                ByVal xminute As Integer, ByVal xsekunde As Integer)

        Dim bitlen As Integer

        Dim total As String = IntToBitString(xtag, 5)
        Dim s As String = IntToBitString(xmonat, 4)
        total = total & s
        s = IntToBitString(xjahr - 2000, 6)
        total = total & s
        s = IntToBitString(xstunde, 5)
        total = total & s
        s = IntToBitString(xminute, 6)
        total = total & s
        s = IntToBitString(xsekunde, 6)
        total = total & s
        bitlen = total.Length

        If bitlen <> 32 Then Exit Sub

        Dim i As Integer
        Dim c As Integer = 1
        ' Cuts the 32-character string into four 8-bit groups, writing the leading group to
        ' buffer(idx).
        For i = 0 To 3
            buffer(idx + i) = Bit8ToByte(Mid(total, c, 8))
            c = c + 8
        Next
    End Sub

    ''' <summary>
    ''' The 64 hex characters are eight low-byte-first 32-bit fields: the UTC offset and daylight
    ''' delta in seconds, then a start and end pair for this year and each of the next two.
    ''' DateError is only ever set to True, so the caller must clear it first.
    ''' </summary>
    Function Get_UTC_TimezoneInfo(ByRef DateError As Boolean) As String
        Dim dt As DateTime
        Dim dt0 As DateTime
        Dim dtDL(2) As System.Globalization.DaylightTime
        Dim d As DateTime
        Dim r As TimeSpan
        Dim uto As Double
        Dim dlta As Double
        Dim mutc As Double
        Dim x As Integer
        Dim s3 As String

        Try
            Dim tz As System.TimeZone = System.TimeZone.CurrentTimeZone
            dt = Date.Now
            Dim jahr As Integer = dt.Year

            dtDL(0) = tz.GetDaylightChanges(jahr)
            dtDL(1) = tz.GetDaylightChanges(jahr + 1)
            dtDL(2) = tz.GetDaylightChanges(jahr + 2)
            dt0 = New DateTime(jahr, 1, 1)
            ' The offset is taken at 1 January of the current year, not at the current moment.
            r = tz.GetUtcOffset(dt0)
            uto = r.TotalSeconds
            dlta = dtDL(0).Delta.TotalSeconds
            mutc = uto + dlta

            s3 = hex0LoHi(CInt(uto), 8)
            s3 = s3 & hex0LoHi(CInt(dlta), 8)
            ' When GetDaylightChanges reports no start in the expected year, that year's two
            ' fields are written as 16 zeros.
            Select Case dtDL(0).Start.Year
                Case jahr
                    ' Starts are shifted back by the base offset; ends are shifted back by the
                    ' offset plus delta. For example, uto = 3600 and dlta = 3600 give mutc = 7200,
                    ' so an end at 03:00 becomes 01:00.
                    d = DateAdd(DateInterval.Second, -uto, dtDL(0).Start)
                    x = dalvobexe.Set_DateTimeI_1970(d)
                    s3 = s3 & hex0LoHi(x, 8)
                    d = DateAdd(DateInterval.Second, -mutc, dtDL(0).End)
                    x = dalvobexe.Set_DateTimeI_1970(d)
                    s3 = s3 & hex0LoHi(x, 8)
                Case Else
                    s3 = s3 & StringS("0", 16)
            End Select
            Select Case dtDL(1).Start.Year
                Case jahr + 1
                    d = DateAdd(DateInterval.Second, -uto, dtDL(1).Start)
                    x = dalvobexe.Set_DateTimeI_1970(d)
                    s3 = s3 & hex0LoHi(x, 8)
                    d = DateAdd(DateInterval.Second, -mutc, dtDL(1).End)
                    x = dalvobexe.Set_DateTimeI_1970(d)
                    s3 = s3 & hex0LoHi(x, 8)
                Case Else
                    s3 = s3 & StringS("0", 16)
            End Select
            Select Case dtDL(2).Start.Year
                Case jahr + 2
                    d = DateAdd(DateInterval.Second, -uto, dtDL(2).Start)
                    x = dalvobexe.Set_DateTimeI_1970(d)
                    s3 = s3 & hex0LoHi(x, 8)
                    d = DateAdd(DateInterval.Second, -mutc, dtDL(2).End)
                    x = dalvobexe.Set_DateTimeI_1970(d)
                    s3 = s3 & hex0LoHi(x, 8)
                Case Else
                    s3 = s3 & StringS("0", 16)
            End Select

            ' Each hex0LoHi call adds 8 characters, so a complete record is 2 × 8 + 3 × 16 = 64.
            If s3.Length <> 64 Then
                DateError = True
                Return StringS("0", 64)
            Else
                Return s3
            End If

        Catch ex As Exception
            Dim Msg As String = ex.Message
            If DO_DEBUGMODE Then MsgBox1(Msg, MsgBoxStyle.Exclamation)
            DateError = True
            Return StringS("0", 64)
        End Try
    End Function

End Module
