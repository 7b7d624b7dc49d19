''' <summary>
''' "Please wait" window, shown by systemF before it closes the database. Nobody closes it: the
''' program ends afterwards.
''' </summary>
Partial Friend Class splashF

    Private Sub splashF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LAB_Title.Text = AppTitle
        LAB_Wait.Text = t(txtPleaseWait)
    End Sub
End Class
