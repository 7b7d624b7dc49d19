' Opens and closes the infrared link and searches for a DOM device over it, logging each stage
' through PDA_log. A caller runs prepare_Communication first, then seek_Device, and
' cleanup_Communication at the end. seek_Device drives the statusF window so the user can cancel
' between attempts, and every exit path of the search powers that window off again.
Option Strict Off
Option Explicit On

Module COMMUNICATIONS
	

	Public Function prepare_Communication(ByVal Comport As Byte) As Boolean
		' Shows error messages and keeps the default of 5 connection retries.
		prepare_Communication = prepare_Communication2(Comport, True)
	End Function
	
	Public Function prepare_Communication2(ByVal Comport As Byte, ByVal showmsg As Boolean, Optional ByVal RetryCount As Integer = 5) As Boolean
        ' returns false if port could not be opened
		
        Dim mstr As String
		prepare_Communication2 = False
		
        mstr = "PRE: IR communications initiated [0119]"
        PDA_log(mstr)
		
        ' In demo mode the port is never opened and the function returns False.
        If DEMO_MODE = True Then
            mstr = "PRE: [!]PDA has no valid serial [0120]"
            PDA_log(mstr)
            If showmsg Then MsgBox1(t(70), MsgBoxStyle.Critical, "")
            Exit Function
        End If

        ScreenMousePointer = 11
        ' Closing first resets any link left open by an earlier call before the port is reopened
        ' with the new retry count.
        domComDll_closeIr()
        domComDll_openIr(Comport)
        domComDll_setMAXCONNECTIONRETRIES(RetryCount)
        ScreenMousePointer = 0
		
        ' Success is judged only by the DLL's open check, not by any result of domComDll_openIr.
        If domComDll_isIrPortOpen() = 0 Then
            mstr = "PRE: [!]Infrared port not open! [0121]"
            PDA_log(mstr)
            If showmsg Then MsgBox1(t(44), MsgBoxStyle.Critical, "")
            Exit Function
        Else
            prepare_Communication2 = True
        End If
		
		Exit Function
		
	End Function
	
	Public Sub cleanup_Communication()
		' This should be the last procedure call in a program
		Dim mstr As String
        mstr = "PRE: IR communications terminated [0122]"
        PDA_log(mstr)
		domComDll_closeIr()
	End Sub
	
	
	Public Function seek_Device(ByRef devType As Byte, ByRef DevNum As Integer, ByVal bSearchProt As Boolean) As Boolean

		' Sucht Geraet, gibt Typ und Seriennummer des Gerätes zurück
		' Does wait and give the opportunity to cancel .. sets the mousepointer accordingly
		
		Dim retry_nr As Byte
        Dim mstr As String
		
		seek_Device = False
		ScreenMousePointer = 11
		
		' Clears a stop request left over from an earlier search so this one does not end at once.
		statusF.StopRequestReset()
		
        ' Up to five rounds; each tries ELS-P/AccessManager first and, when bSearchProt is set,
        ' the Protector next.
        For retry_nr = 1 To 5

            mstr = "PRE: [?] Seeking for DOM ELS-P/AccessManager [0132]"
            PDA_log(mstr)

            statusF.BringToFront()
            DoEvents()
            DoEvents()
            DoEvents()
            DoEvents()
            ' The DoEvents calls above let a click in the status window set StopRequested; on
            ' cancel the function returns False and leaves devType and DevNum as they were.
            If statusF.StopRequested Then
                ScreenMousePointer = 0
                statusF.PowerOff()
                Exit Function
            End If
            statusF.PowerOn()
            statusF.AddMsg(t(103))
            statusF.AddMsg(t(73))
            statusF.Refresh()
            DoEvents()
            If ELS_P_PDAgetDeviceNum(devType, DevNum) Then
                ' Only types 21, 50, 52 and 54 are logged; any other type found still counts as
                ' success.
                Select Case devType
                    Case 21
                        mstr = "PRE: [!] Found ELS-P [0133]"
                        PDA_log(mstr)
                    Case 50
                        mstr = "PRE: [!] Found AccessManager 0x32 [0133]"
                        PDA_log(mstr)
                    Case 52
                        mstr = "PRE: [!] Found AccessManager 0x34 [0133]"
                        PDA_log(mstr)
                    Case 54
                        mstr = "PRE: [!] Found AccessManager 0x36 [0133]"
                        PDA_log(mstr)
                End Select
                seek_Device = True
                ScreenMousePointer = 0
                statusF.PowerOff()
                Exit Function
            End If

            If bSearchProt Then
                mstr = "PRE: [?] Seeking for DOM Protector/Guardian [p001]"
                PDA_log(mstr)

                statusF.BringToFront()
                DoEvents()
                DoEvents()
                DoEvents()
                DoEvents()
                If statusF.StopRequested Then
                    ScreenMousePointer = 0
                    statusF.PowerOff()
                    Exit Function
                End If
                statusF.PowerOn()
                statusF.AddMsg(t(104))
                statusF.AddMsg(t(73))
                statusF.Refresh()
                DoEvents()
                ' The Protector must connect with result 1 before its device number is read; a
                ' failed read moves on to the next round.
                If PROTECTOR_Connect() = 1 Then
                    If (PROTECTOR_getDeviceNum(devType, DevNum)) Then
                        seek_Device = True
                        ScreenMousePointer = 0
                        statusF.PowerOff()
                        Exit Function
                    End If
                End If
            End If
        Next

        ScreenMousePointer = 0
        statusF.PowerOff()
        ' After five failed rounds the device type and both outputs are reset to 0 so callers see
        ' no device.
        ELS_DEVsetType(0)
        devType = 0
        DevNum = 0

        mstr = "PRE: [!] No DOM devices found [0135]"
        PDA_log(mstr)
	End Function
	
End Module
