' Fills '#' placeholder fields in a template text with one or two values. A field is a run of
' adjacent '#' characters; when the value is longer, spaces are inserted so the field grows to
' fit, and the field is then overwritten in place with Mid. The two-value versions track how far
' widening the first field shifted the second. The 16-bit versions only widen their arguments and
' call the Integer versions.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Module USINGX
	
	Function using1I16(ByVal u As String, ByVal p1 As Short) As String
		using1I16 = using1I(u, p1)
	End Function
	
	Function using1I(ByVal u As String, ByVal p1 As Integer) As String
		
		Dim csrc, xsrc, cdst, da, ad, ep, e2 As Integer
		Dim ts As String
		
		ts = u
		
		ep = InStr(1, u, "#", CompareMethod.Text)
		
		cdst = 1
		If ep = 0 Then
			using1I = ts
			Exit Function
		End If
		
		' Counts the run of '#' starting at ep to get the field width cdst.
		For csrc = ep + 1 To Len(u)
			ad = InStr(csrc, u, "#", CompareMethod.Text)
			If ad <> csrc Then Exit For
			cdst = cdst + 1
		Next 
		
		' Str puts a leading space before non-negative numbers, so LTrim leaves just digits and
		' sign: for 628 xsrc is 3.
		xsrc = Len(LTrim(Str(p1)))
		If xsrc > cdst Then
			e2 = xsrc - cdst
			' Inserting spaces before the field makes room without touching the text that follows:
			' 628 in a one-'#' field adds two spaces, so the field spans 3 characters.
			ts = Mid(u, 1, ep - 1) & Space(e2) & Mid(u, ep)
            cdst = xsrc
		End If
		
		Mid(ts, ep, cdst) = VB6.Format(p1, strS("@", cdst))
		
		using1I = ts
	End Function
	
	Function using1S(ByVal u As String, ByVal p1 As String) As String
		
		' standard using, das verkraftet auch variable übergaben !
		Dim csrc, xsrc, cdst, da, ad, ep, e2 As Integer
		Dim ts As String
		
		ts = u
		
		ep = InStr(1, u, "#", CompareMethod.Text)
		
		cdst = 1
		If ep = 0 Then
			using1S = ts
			Exit Function
		End If
		
		For csrc = ep + 1 To Len(u)
			ad = InStr(csrc, u, "#", CompareMethod.Text)
			If ad <> csrc Then Exit For
			cdst = cdst + 1
		Next 
		
		xsrc = Len(p1)
		If xsrc > cdst Then
			e2 = xsrc - cdst
			ts = Mid(u, 1, ep - 1) & Space(e2) & Mid(u, ep)
            cdst = xsrc
		End If
		
		' Example: 'Error in file: #.' with 'a.txt' finds ep 16, grows the field to 5 and gives
		' 'Error in file: a.txt.'.
		Mid(ts, ep, cdst) = p1
		
		using1S = ts
	End Function
	
	Function using2I16(ByVal u As String, ByVal p1 As Short, ByVal p2 As Short) As String
		using2I16 = using2I(u, p1, p2)
	End Function
	
	Function using2I(ByVal u As String, ByVal p1 As Integer, ByVal p2 As Integer) As String
		
		' standard using, das verkraftet auch variable übergaben !
		
		Dim csrc, xsrc, cdst, da, ad, ep, e2, ep1, cdst1, xsrc1, da1 As Integer
		Dim ts As String
		
		ts = u
		
		ep = InStr(1, u, "#", CompareMethod.Text)
		
		cdst = 1
		If ep = 0 Then
			using2I = ts
			Exit Function
		End If
		
		For csrc = ep + 1 To Len(u)
			' When the loop exits early, da holds the position of the next '#' after the field,
			' which starts the second field, or 0 when none follows.
			da = InStr(csrc, u, "#", CompareMethod.Text)
			If da <> csrc Then Exit For
			cdst = cdst + 1
		Next 
		
		xsrc = Len(LTrim(Str(p1)))
		If xsrc > cdst Then
			e2 = xsrc - cdst
			' Widening the first field shifts everything after it, so the second field's position
			' moves by the same e2.
			da = da + e2
			ts = Mid(u, 1, ep - 1) & Space(e2) & Mid(u, ep)
            cdst = xsrc
		End If
		
		Mid(ts, ep, cdst) = VB6.Format(p1, strS("@", cdst))
		
		
		ep1 = da
		cdst1 = 1
		' With no second field da is 0, ep1 falls below ep and p2 is dropped.
		If ep1 >= ep Then
			For csrc = ep1 + 1 To Len(ts)
				da1 = InStr(csrc, ts, "#", CompareMethod.Text)
				If da1 <> csrc Then Exit For
				cdst1 = cdst1 + 1
			Next 
			
			xsrc1 = Len(LTrim(Str(p2)))
			If xsrc1 > cdst1 Then
				e2 = xsrc1 - cdst1
				ts = Mid(ts, 1, ep1 - 1) & Space(e2) & Mid(ts, ep1)
                cdst1 = xsrc1
			End If
			
			Mid(ts, ep1, cdst1) = VB6.Format(p2, strS("@", cdst1))
		End If
		
		using2I = ts
	End Function
	
	
	Function using2S(ByVal u As String, ByVal p1 As String, ByVal p2 As String) As String
		
		' standard using, das verkraftet auch variable übergaben !
		
		Dim csrc, xsrc, cdst, da, ad, ep, e2, ep1, cdst1, xsrc1, da1 As Integer
		Dim ts As String
		
		ts = u
		
		ep = InStr(1, u, "#", CompareMethod.Text)
		
		cdst = 1
		If ep = 0 Then
			using2S = ts
			Exit Function
		End If
		
		For csrc = ep + 1 To Len(u)
			da = InStr(csrc, u, "#", CompareMethod.Text)
			If da <> csrc Then Exit For
			cdst = cdst + 1
		Next 
		
		xsrc = Len(p1)
		If xsrc > cdst Then
			e2 = xsrc - cdst
			da = da + e2
			ts = Mid(u, 1, ep - 1) & Space(e2) & Mid(u, ep)
			cdst = xsrc
		End If
		
		Mid(ts, ep, cdst) = p1
		
		ep1 = da
		cdst1 = 1
		If ep1 >= ep Then
			For csrc = ep1 + 1 To Len(ts)
				da1 = InStr(csrc, ts, "#", CompareMethod.Text)
				If da1 <> csrc Then Exit For
				cdst1 = cdst1 + 1
			Next 
			
			xsrc1 = Len(p2)
			If xsrc1 > cdst1 Then
				e2 = xsrc1 - cdst1
				ts = Mid(ts, 1, ep1 - 1) & Space(e2) & Mid(ts, ep1)
				cdst1 = xsrc1
			End If
			
            Mid(ts, ep1, cdst1) = p2
		End If
		
		using2S = ts
		
	End Function
End Module
