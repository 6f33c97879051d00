Namespace WinFormsSupport

    Public Class AppLoop

        ''' <summary>
        ''' Lets the window process the messages waiting for it, so it repaints between steps.
        ''' </summary>
        Public Shared Sub DoEvents()
            Windows.Forms.Application.DoEvents()
        End Sub

    End Class

End Namespace
