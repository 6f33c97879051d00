''' <summary>
''' Sets verbose logging when an argument equals /verbose exactly, then runs MainForm until it
''' closes.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main(ByVal args As String())
        MailHelpers.VerboseLogging = Array.IndexOf(args, "/verbose") >= 0
        Windows.Forms.Application.Run(New MainForm)
    End Sub

End Module
