Public Class MainForm

    ' SmtpMailer reports through Invoke, so its send runs on a thread of its own.
    Private Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSend.Click
        Dim mailer As New SmtpMailer(Me, AddressOf ShowStatus)
        Dim worker As New Threading.Thread(AddressOf mailer.SendMail)
        worker.Start()
    End Sub

    Private Sub ShowStatus(ByVal info As MailHelpers.StatusInfo)
        lblStatus.Text = info.statusMessage
        txtResults.Text = info.strResults
        lblErrType.Text = CStr(info.errType)
    End Sub

End Class
