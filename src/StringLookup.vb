''' <summary>
''' Look-up of the strings that the code keeps behind numeric keys. The texts behind the keys
''' are not part of these sources and are not decoded here: each key reads back as its own
''' number, so a key can still be matched with itself (the catalogues and the dispatchers).
''' </summary>
Public Class StringLookup

    Public Shared Function GetString(ByVal key As Integer) As String
        Return key.ToString()
    End Function

    Public Shared Function dc(ByVal key As Integer) As String
        Return GetString(key)
    End Function

End Class
