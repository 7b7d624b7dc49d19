' Stand-in for VB6.FixedLengthString of Microsoft.VisualBasic.Compatibility (the VB6 compatibility
' library, not to be had here): only the members the code calls.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' A string held at a fixed length: it starts as NUL characters, and Value cuts or pads with
    ''' spaces to that length.
    ''' </summary>
    Public Class FixedLengthString
        Private ReadOnly size As Integer
        Private s As String

        Public Sub New(ByVal MaxChars As Integer)
            size = MaxChars
            s = New String(ChrW(0), MaxChars)
        End Sub

        Public Property Value() As String
            Get
                Return s
            End Get
            Set(ByVal v As String)
                s = Left(v & Space(size), size)
            End Set
        End Property
    End Class

End Namespace
