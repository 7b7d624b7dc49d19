' Holds the designer-side half of a Windows Forms dialog: its container panels, a group box and a
' tooltip, plus per-instance state fields. The constructor calls InitializeComponent, and Dispose
' releases the component container before handing off to the base form.
Option Strict Off
Option Explicit On
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class editDevicesF
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Disposed in Dispose only when it is not Nothing, so a form whose container was never created
	''' still closes without error.
	''' </summary>
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	''' <summary>
	''' WithEvents lets handlers elsewhere in the class attach to these panels through Handles
	''' clauses.
	''' </summary>
	Friend WithEvents Panel4 As System.Windows.Forms.Panel
	Friend WithEvents Panel5 As System.Windows.Forms.Panel
	Friend WithEvents Panel6 As System.Windows.Forms.Panel
	Friend WithEvents Panel7 As System.Windows.Forms.Panel
	Friend WithEvents Panel8 As System.Windows.Forms.Panel
	Friend WithEvents Panel9 As System.Windows.Forms.Panel
	Friend WithEvents Panel10 As System.Windows.Forms.Panel
	Friend WithEvents Panel11 As System.Windows.Forms.Panel
	Friend WithEvents Panel12 As System.Windows.Forms.Panel
	Friend WithEvents Panel14 As System.Windows.Forms.Panel
	Friend WithEvents Panel13 As System.Windows.Forms.Panel
	Friend WithEvents Panel15 As System.Windows.Forms.Panel
	Friend WithEvents Panel16 As System.Windows.Forms.Panel
	Friend WithEvents FRA_PROT As System.Windows.Forms.GroupBox
	Friend WithEvents Panel18 As System.Windows.Forms.Panel
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents Panel19 As System.Windows.Forms.Panel
	Friend WithEvents Panel20 As System.Windows.Forms.Panel
	Friend WithEvents Panel22 As System.Windows.Forms.Panel
	Friend WithEvents Panel21 As System.Windows.Forms.Panel
	Friend WithEvents PAN_Verlauf As System.Windows.Forms.Panel
	Friend WithEvents Panel17 As System.Windows.Forms.Panel
	Friend WithEvents Panel23 As System.Windows.Forms.Panel
	Friend WithEvents Panel24 As System.Windows.Forms.Panel
	Friend WithEvents Panel26 As System.Windows.Forms.Panel
	Friend WithEvents Panel25 As System.Windows.Forms.Panel
	Friend WithEvents Panel27 As System.Windows.Forms.Panel
	Friend WithEvents Panel28 As System.Windows.Forms.Panel
	Friend WithEvents Panel29 As System.Windows.Forms.Panel
	Friend WithEvents Panel30 As System.Windows.Forms.Panel
	Friend WithEvents Panel31 As System.Windows.Forms.Panel
	Friend WithEvents Panel33 As System.Windows.Forms.Panel
	Friend WithEvents Panel32 As System.Windows.Forms.Panel
	
	''' <summary>
	''' Class-level Dim makes these fields Private, and each one keeps its value across event
	''' handlers for the life of one form instance.
	''' </summary>
	Dim FormLoaded As Boolean
	''' <summary>
	''' As a Byte this can only hold 0 to 255.
	''' </summary>
	Dim ID2edit As Byte
	Dim dataSaved As Boolean
	Private accessListCurMousePosX As Integer
	Private accessListCurMousePosY As Integer
	Private listNum As Byte 'indicates which list was clicked
	Private lastSelected As Integer
	Private descriptionOld As String
	Private click_in_progress As Boolean
	Private ExtReaderShown As Boolean
	Private SavedInThisSession As Boolean
	Private FrmMousePtr As Integer
	
	''' <summary>
	''' InitializeComponent must run first, before anything touches the WithEvents controls.
	''' </summary>
	Public Sub New()
		InitializeComponent()
	End Sub
	
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		' This runs even when disposing is False, so the base form always gets its own cleanup.
		MyBase.Dispose(disposing)
	End Sub
End Class
