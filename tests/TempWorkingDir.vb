Imports System.Reflection
Imports ELSdll
Imports ELSmobile53

' A fresh database in a temporary WorkingDir (the current directory, where the database lives), with
' the language file shipped beside the program loaded. Default form instances are per thread.
Public MustInherit Class TempWorkingDir
    Implements IDisposable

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

    Public Sub Dispose() Implements IDisposable.Dispose
        DLL_CloseDatabase()
        Environment.CurrentDirectory = oldDir
        Directory.Delete(dir, True)
    End Sub

    ' Calls a form's private event handler, as the click on its control does.
    Protected Shared Sub Click(ByVal f As Form, ByVal handler As String)
        f.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
    End Sub
End Class
