' Stand-in for the hidden constant table, which is not restored: each constant is its own offset.
Public Module EmbeddedBlobReader

    Public Function ReadInt32(ByVal offset As Integer) As Integer
        Return offset
    End Function

End Module
