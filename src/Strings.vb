' Stand-in for the hidden string table, which is not restored: each text is its own number.
Public Module Strings

    Public Function GetString(ByVal id As Integer) As String
        Return CStr(id)
    End Function

End Module
