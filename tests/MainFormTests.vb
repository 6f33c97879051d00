''' <summary>
''' Clicks Send on a shown MainForm and waits up to ten seconds for the results text to fill, then
''' checks the status label, the error type and the start of the results.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub SendShowsTheLicenceRefusalAsTheFinalReport()
        Using form As New MainForm
            form.Show()
            Dim results As Control = form.Controls("txtResults")
            CType(form.Controls("btnSend"), Button).PerformClick()
            Dim deadline As DateTime = DateTime.Now.AddSeconds(10)
            While results.Text = "" AndAlso DateTime.Now < deadline
                ' Pumping messages keeps the form's thread free to update its controls while the
                ' test polls.
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While

            Assert.Equal(Strings.GetString(1240), form.Controls("lblStatus").Text)
            Assert.Equal(CStr(EmbeddedBlobReader.ReadInt32(128)), form.Controls("lblErrType").Text)
            Assert.StartsWith(Strings.GetString(231) & Environment.NewLine & Strings.GetString(306), results.Text)
        End Using
    End Sub

End Class
