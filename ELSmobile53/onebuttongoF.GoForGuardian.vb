' Answers the guardian check by calling the shared protector-or-guardian routine with True.
Partial Friend Class onebuttongoF
    Inherits System.Windows.Forms.Form

    Private Function GO_FOR_GUARDIAN() As Boolean
        Return GO_FOR_PROTECTOR_OR_GUARDIAN(True)
    End Function
End Class
