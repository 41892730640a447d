' Stand-in for Resources2, NetSubclass's (003) hidden string table. Its encoded strings are
' not part of these sources and are never decoded here: every offset answers String.Empty,
' so the licence messages and the names read from it stay empty.
Friend NotInheritable Class Resources2

    Private Sub New()
    End Sub

    Friend Shared Function GetString(ByVal offset As Integer) As String
        Return String.Empty
    End Function

End Class
