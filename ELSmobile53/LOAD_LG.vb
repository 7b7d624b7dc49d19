' Loads the numbered text entries of one section of a language file into LG and checks that the
' set is complete, and builds a three-line message from LG-based texts. Option Compare Text makes
' the section header match and the GR test case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System

Module LOAD_LG
	Private Const MAX_SZ As Integer = 628
	''' <summary>
	''' Indexes 1 to MAX_SZ hold the texts; index 0 is never filled. LoadTextFile expects the slots
	''' empty, since a filled slot is reported as a duplicate.
	''' </summary>
	Public LG(MAX_SZ) As String
	
	Function LoadTextFile(ByVal f As String, ByVal LgExt As String) As Boolean
		Dim maxNr As Integer
		Dim st As String
		Dim inSection As Boolean
		Dim n As Integer
		Dim an As String
		Dim vn As Integer
		Dim SectionHeader As String
		
        SectionHeader = "[" & UCase(LgExt) & "]"
		
		On Error GoTo LoadLgErr
		
		
		vn = FreeFile
        FileOpen(vn, f, OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
		
		Do While Not EOF(vn)
			an = LineInput(vn)
			If Not inSection Then
				' The header must make up the whole line, with no spaces around it.
				inSection = (an = SectionHeader)
			Else 
				If Left(LTrim(an), 1) = "[" Then
					Exit Do
				End If
				
				' An entry is a four-digit number, the separator at character 5, then the text;
				' for a line starting with 0012 the text from character 6 on goes into LG(12).
				If Mid(an, 5, 1) = dllChr(61) Then
					n = Val(Mid(an, 1, 4))
					' Numbers outside 1..MAX_SZ are not stored, but they still raise maxNr below,
					' which then fails the count check.
					If n > 0 And n <= MAX_SZ Then
						' An entry with empty text leaves its slot empty, so the completeness
						' check below reports it as missing.
						If LG(n) = "" Then
							LG(n) = Replace(Mid(an, 6), dllChr(34), "")
						Else
							FileClose(vn)
							If LgExt = "GR" Then
								st = using1S("Fehler in Datei: #.", f) & vbCrLf
								st = st & using2S("Eintrag: '#=' im Abschnitt: '#' wurde doppelt gefunden.!", str0(n, 4, False), SectionHeader)
							Else
								st = using1S("Error in file: #.", f) & vbCrLf
								st = st & using2S("Item: '#=' in section: '#' has been found twice.!", str0(n, 4, False), SectionHeader)
							End If
							MsgBox1(st, MsgBoxStyle.Exclamation, "")
							LoadTextFile = False
							Exit Function
						End If
					End If
					
					If n > maxNr Then
						maxNr = n
					End If
				End If
			End If
		Loop 
		
		FileClose(vn)
		
		' maxNr is the highest number seen, not a count. A missing section gives 0.
		If maxNr <> MAX_SZ Then
			st = f & vbCrLf
			If LgExt = "GR" Then
				st = st & using2S("hat # Textzeilen in Sektion: #.", maxNr, SectionHeader) & vbCrLf & vbCrLf
				st = st & using1I("Erwartet wurden aber # Textzeilen !", MAX_SZ)
			Else
				st = st & using2S("Section: # contains # text lines.", SectionHeader, maxNr) & vbCrLf & vbCrLf
				st = st & using1I("Expected text lines: #.!", MAX_SZ)
			End If
			MsgBox1(st, MsgBoxStyle.Exclamation, "")
			LoadTextFile = False
			Exit Function
		End If
		
		'SHOWS THAT NO TEXTS ARE MISSING IN LANGUAGE FILE
		For n = 1 To MAX_SZ
			' The count check alone cannot catch gaps, since it compares only the highest number
			' seen.
			If LG(n) = "" Then
				If LgExt = "GR" Then
					st = using1S("Fehler in Datei: #.", f) & vbCrLf
					st = st & using2S("Eintrag: '#=' im Abschnitt: '#' wurde nicht gefunden.!", str0(n, 4, False), SectionHeader)
				Else
					st = using1S("Error in file: #.", f) & vbCrLf
					st = st & using2S("Item: '#=' in section: '#' has not been found.!", str0(n, 4, False), SectionHeader)
				End If
				MsgBox1(st, MsgBoxStyle.Exclamation, "")
				LoadTextFile = False
				Exit Function
			End If
		Next 
		
		
		LoadTextFile = True
		Exit Function
		
' Any runtime error, such as a missing file, ends here with the error text and a False result.
LoadLgErr: 
		
		st = "Error in LoadTextFile(" & f & ")" & vbCrLf & Err.Description
		MsgBox1(st, MsgBoxStyle.Critical, "")
		LoadTextFile = False
	End Function
	
	Public Function MasterCardInfo() As String

		Dim mstr As String
		
		mstr = t(110) & "." & vbCrLf
		mstr = mstr & "-> " & t(111) & "." & vbCrLf
		mstr = mstr & "-> " & t(112) & "."
		
		MasterCardInfo = mstr
		
	End Function
End Module
