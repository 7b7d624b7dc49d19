Imports System.Linq
Imports System.Reflection
Imports ELSdll
Imports ELSmobile53

' A fresh database in a temporary WorkingDir (the current directory, where the database lives), with
' the language file shipped beside the program loaded. Default form instances are per thread; all
' of them are dropped at the end, so each test gets new ones.
Public MustInherit Class TempWorkingDir
    Implements IDisposable

    Protected Const NP As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Protected ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "els-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oldDir As String = Environment.CurrentDirectory

    Friend Shared ReadOnly Property Forms As ELSmobile53.My.MyProject.MyForms
        Get
            Return ELSmobile53.My.MyProject.Forms
        End Get
    End Property

    Protected Sub New()
        Array.Clear(LG, 0, LG.Length)
        Assert.True(LoadTextFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ELSmobile.lng"), "EN"))
        DLL_CloseDatabase()
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        WorkingDir0 = dir
        WorkingDir = dir & Path.DirectorySeparatorChar
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each p In Forms.GetType().GetProperties()
            p.SetValue(Forms, Nothing)
        Next
        DLL_CloseDatabase()
        Environment.CurrentDirectory = oldDir
        Directory.Delete(dir, True)
    End Sub

    ' Calls a form's private event handler, as the click on its control (or the event) does.
    Protected Shared Sub Click(ByVal f As Form, ByVal handler As String, Optional ByVal e As EventArgs = Nothing, Optional ByVal sender As Object = Nothing)
        f.GetType().GetMethod(handler, NP).Invoke(f, {sender, If(e, EventArgs.Empty)})
    End Sub

    ' Lets a menu timer tick run its action.
    Protected Shared Sub WaitFor(ByVal tm As Timer)
        Dim t0 = Now
        Do While tm.Enabled AndAlso (Now - t0).TotalSeconds < 10
            Application.DoEvents()
        Loop
    End Sub

    ' A device with its name (and key) as the device list stores it.
    Protected Shared Function NewDevice(ByVal typ As Byte, ByVal sn As Integer, ByVal name As String, Optional ByVal key As String = "") As Integer
        NewDevice = ELS_DBnewDevice(typ, sn)
        ELS_DBsetELSdevice(NewDevice, typ, sn, name & Space(40), key & New String(dllChr(0), 21))
    End Function

    ' One stored event: code, the stamp 15.06.2021 13:45:30, transponder byte and number.
    Protected Shared Function Evt(ByVal code As Byte, ByVal trx As Byte, ByVal uid As Integer) As String
        Return dllChr(code) & dllChr(&H7B) & dllChr(&H2A) & dllChr(&HDB) & dllChr(&H5E) & dllChr(trx) & _
            dllChr((uid >> 24) And 255) & dllChr((uid >> 16) And 255) & dllChr((uid >> 8) And 255) & dllChr(uid And 255)
    End Function

    ' Stores the events of a device as one block, packed as events1F's reads hand them to the database.
    Protected Shared Sub StoreEvents(ByVal typ As Byte, ByVal sn As Integer, ByVal ParamArray recs() As String)
        Dim x1 As String = New String(dllChr(0), 100)
        Mid$(x1, 1) = String.Concat(recs)
        ELS_DBwriteProtectorEvents(typ, sn, 0, ByteArrayToUnicodeString(StringToByteArray(x1)), 10 * recs.Length)
        ELS_DBwriteProtectorEvents(0, 0, 0, vbNullChar, 0)
    End Sub

    ' Answers the message boxes and file dialogs that open while it runs, in turn from Answers (OK
    ' when it is empty), and keeps the boxes' texts. A file dialog gets FileName (if set); its OK
    ' clicks Save/Open, anything else Cancel. A modal form still open 10 s after it came up is cancelled, so a
    ' job that hangs fails instead.
    Protected Class Boxes
        Implements IDisposable
        Public ReadOnly Texts As New List(Of String)
        Public ReadOnly Answers As Queue(Of DialogResult)
        Public FileName As String = ""
        Private ReadOnly done As New HashSet(Of Form)
        Private ReadOnly since As New Dictionary(Of Form, Integer)   ' the tick each form was first seen
        Private WithEvents tm As New Timer With {.Interval = 50, .Enabled = True}
        Private ticks As Integer

        Public Sub New(ParamArray a() As DialogResult)
            Answers = New Queue(Of DialogResult)(a)
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs) Handles tm.Tick
            ticks += 1
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                Dim box = f.GetType().GetField("msgbox_text", NP), dlg = TryCast(f.GetType().GetField("owner", NP)?.GetValue(f), FileDialog)
                If Not since.ContainsKey(f) Then since(f) = ticks
                If ticks - since(f) > 200 AndAlso f.Modal Then f.DialogResult = DialogResult.Cancel
                If (box Is Nothing AndAlso dlg Is Nothing) OrElse Not f.Visible OrElse Not done.Add(f) Then Continue For
                Dim a = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
                If box IsNot Nothing Then
                    Texts.Add(CStr(box.GetValue(f)))
                    f.DialogResult = a
                Else
                    If FileName <> "" Then CType(GetType(FileDialog).GetField("fileNameComboBox", NP).GetValue(dlg), ComboBox).Text = FileName
                    CType(GetType(FileDialog).GetField(If(a = DialogResult.OK, "openSaveButton", "cancelButton"), NP).GetValue(dlg), Button).PerformClick()
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            tm.Dispose()
        End Sub
    End Class
End Class
