''' <summary>
''' Modeless status window of the searches and long runs. It floats over the modal dialogs, and
''' its Stop button sets StopRequested, which the callers read between their steps.
''' </summary>
Partial Friend Class statusF

    Private StopFlag As Boolean

    Public ReadOnly Property StopRequested() As Boolean
        Get
            Return StopFlag
        End Get
    End Property

    Public Sub StopRequestReset()
        StopFlag = False
    End Sub

    ' Called again in every search round; a second call only keeps the window shown.
    Public Sub PowerOn()
        If Not Visible Then Show()
    End Sub

    ' Hides the window and clears its messages, so the next run starts with an empty list.
    Public Sub PowerOff()
        Hide()
        lstMsg.Items.Clear()
    End Sub

    ''' <summary>
    ''' The callers block the UI thread in their device calls, so the new line is scrolled into view
    ''' and drawn at once.
    ''' </summary>
    Public Sub AddMsg(ByVal s As String)
        lstMsg.Items.Add(s)
        lstMsg.TopIndex = lstMsg.Items.Count - 1
        Refresh()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopFlag = True
    End Sub

    Private Sub statusF_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = AppTitle
        btnStop.Text = t(txtStop)
    End Sub
End Class
