' Wraps a few Win32 calls and adds helpers for timing, message pumping, system error text and
' sound playback. Sleep and DoEvents keep the Windows Forms message loop running around blocking
' waits. The two sound routines share one SoundPlayer, so StopPlayingSound stops whatever
' PlaySoundFile last started.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Media


Module API_DECLARES
	'sound
	Private Player As SoundPlayer
	'format code
	Public Const FORMAT_MESSAGE_FROM_SYSTEM As Integer = &H1000

	'API declares
	Declare Unicode Function LoadLibrary Lib "kernel32"  Alias "LoadLibraryW"(ByVal lpLibFileName As String) As Integer
	
	Declare Unicode Function SystemParametersInfo Lib "user32"  Alias "SystemParametersInfoW"(ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As String, ByVal fuWinIni As Integer) As Integer
	
	Function GetTickCount() As Integer ' kernel32's GetTickCount does not load under Mono
		' Environment.TickCount counts milliseconds since system start and wraps around, like the
		' Win32 call it replaces.
		Return Environment.TickCount
	End Function
	
	Declare Function SetForegroundWindow Lib "user32" (ByVal hWnd As Integer) As Integer
	
	Declare Function FormatMessage Lib "kernel32"  Alias "FormatMessageA"(ByVal dwFlags As Integer, ByVal lpSource As Integer, ByVal dwMessageId As Integer, ByVal dwLanguageId As Integer, ByVal lpBuffer As String, ByVal nSize As Integer, ByVal Arguments As Integer) As Integer
	
	Sub Sleep(ByVal msec As Integer)

        ' Pumping messages before and after the blocking wait lets pending paints and clicks be
        ' handled on both sides of the pause.
        DoEvents()
        System.Threading.Thread.Sleep(msec)
        DoEvents()
		
	End Sub
	
	Function Get_ApiErrMsg(ByVal ErrCode As Integer) As String
		
		Dim ErrText As String
		Dim MsgLen As Integer
		Dim ErrMsg As String
		
		ErrText = Space(512)
		' FormatMessage writes the system text into the 512-space buffer and returns its length in
		' characters, or 0 on failure, which leaves the text empty.
		MsgLen = FormatMessage(FORMAT_MESSAGE_FROM_SYSTEM, 0, ErrCode, 0, ErrText, Len(ErrText), 0)
		ErrMsg = Left(ErrText, MsgLen)
		' The trailing CRLF of a system message is dropped so the text joins cleanly with the
		' error number.
		If Right(ErrMsg, 2) = vbCrLf Then
			ErrText = Left(ErrMsg, MsgLen - 2)
		Else
			ErrText = ErrMsg
		End If
		
		ErrMsg = "Fehler: " & ErrCode
		Get_ApiErrMsg = Format2(ErrMsg, ErrText)
		
	End Function
	
	Sub DoEvents()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ' plays the file passed in Name
    Public Sub PlaySoundFile(ByVal Name As String, ByVal PlayLoop As Boolean, ByVal Async As Boolean)
        If SOUND = False Then Exit Sub

        Try


            If Player Is Nothing Then
                Player = New SoundPlayer()
            End If

            Player.SoundLocation = Name
            ' PlayLoop takes precedence over Async; looping and Play return at once, while
            ' PlaySync blocks until the file ends.
            If PlayLoop Then
                Player.PlayLooping()
            ElseIf Async Then
                Player.Play()
            Else
                Player.PlaySync()
            End If
 
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error playing sound")
            Return
        End Try
    End Sub

    ' stops playing a wav file
    Public Sub StopPlayingSound()
        If SOUND = False Then Exit Sub

        If Player IsNot Nothing Then Player.Stop()
        Pause(200)
    End Sub

End Module
