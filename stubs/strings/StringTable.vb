' Stand-in for the code's hidden string table. Its encoded strings are not part of these
' sources and are never decoded here: every offset answers String.Empty, so labels and
' messages read from it stay empty. The App assembly's other hidden tables (Resources2,
' ResourceStrings) answer through it.
Friend Class StringTable

    Protected Sub New()
    End Sub

    Friend Shared Function GetString(ByVal offset As Integer) As String
        Return String.Empty
    End Function

End Class
