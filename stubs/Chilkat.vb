' Stand-in for the Chilkat mail component, which no package registry serves. Its licence is never
' unlocked: UnlockComponent always refuses, so nothing that needs the unlocked component works,
' and nothing here sends mail or raises an event.
Namespace Chilkat

    Public Class MailMan
        Friend Const NotLicensed As String = "The component is not licensed: this stand-in never unlocks it."

        Public Property HeartbeatMs As Integer
        Public Property ConnectTimeout As Integer
        Public Property SmtpHost As String
        Public Property SmtpPort As Integer
        Public Property SmtpSsl As Boolean
        Public Property SmtpUsername As String
        Public Property SmtpPassword As String
        Public Property LastErrorText As String

        Public Event OnAbortCheck(ByVal sender As Object, ByVal args As AbortCheckEventArgs)
        Public Event OnPercentDone(ByVal sender As Object, ByVal args As PercentDoneEventArgs)

        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            LastErrorText = NotLicensed
            Return False
        End Function

        Public Function MxLookup(ByVal emailAddress As String) As String
            LastErrorText = NotLicensed
            Return ""
        End Function

        Public Function SendEmail(ByVal email As Email) As Boolean
            LastErrorText = NotLicensed
            Return False
        End Function

        ' No connection is ever opened, so there is nothing to close.
        Public Function CloseSmtpConnection() As Boolean
            Return True
        End Function
    End Class

    Public Class Email
        Private recipients As New Collections.Generic.List(Of String)
        Private mimeText As String
        Private plainTextAlternative As String

        Public Property Body As String
        Public Property Subject As String
        Public Property From As String

        ''' <summary>
        ''' The friendly name is dropped here, whereas Chilkat's AddTo puts it beside the address in
        ''' the To header.
        ''' </summary>
        Public Function AddTo(ByVal friendlyName As String, ByVal emailAddress As String) As Boolean
            recipients.Add(emailAddress)
            Return True
        End Function

        ''' <summary>
        ''' Chilkat parses the loaded file into the email's fields, but this stub only keeps the raw
        ''' text, so Subject, From and Body stay unchanged; SetFromMimeText below does the same.
        ''' </summary>
        Public Function LoadEml(ByVal path As String) As Boolean
            If Not IO.File.Exists(path) Then Return False
            mimeText = IO.File.ReadAllText(path)
            Return True
        End Function

        Public Function SetFromMimeText(ByVal mimeText As String) As Boolean
            Me.mimeText = mimeText
            Return True
        End Function

        Public Function AddPlainTextAlternativeBody(ByVal text As String) As Boolean
            plainTextAlternative = text
            Return True
        End Function
    End Class

    Public Class Mht
        Public Property UseCids As Boolean

        Public Function UnlockComponent(ByVal unlockCode As String) As Boolean
            Return False
        End Function

        Public Function GetEML(ByVal url As String) As String
            Return ""
        End Function
    End Class

    Public Class AbortCheckEventArgs
        Inherits EventArgs
        Public Property Abort As Boolean
    End Class

    Public Class PercentDoneEventArgs
        Inherits EventArgs
        Public Property PercentDone As Integer
        Public Property Abort As Boolean
    End Class

End Namespace
