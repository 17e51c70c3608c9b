Public Class Form1
    ''' <summary>
    ''' Raised by the Repair and Remove buttons with the chosen Visual Studio name; the name is
    ''' empty when none is chosen.
    ''' </summary>
    Public Event DoProcess(ByVal vsName As String, ByVal IsRepair As Boolean)

    ''' <summary>
    ''' Shows the text in the status line at once, as the work runs on this thread with no message
    ''' loop in unattended mode.
    ''' </summary>
    Public Sub UpdateStatus(ByVal text As String)
        lblStatus.Text = text
        statusStrip1.Refresh()
    End Sub

    Private Sub btnAction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRepair.Click, btnRemove.Click
        RaiseEvent DoProcess(cboVsName.Text, sender Is btnRepair)
    End Sub
End Class
