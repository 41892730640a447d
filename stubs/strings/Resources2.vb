' Stand-in for Resources2, NetSubclass's (003) hidden string table. Its encoded strings are
' not part of these sources and are never decoded here: every offset answers String.Empty,
' so the licence messages and the names read from it stay empty.
Friend NotInheritable Class Resources2
    Inherits StringTable

    Private Sub New()
    End Sub

End Class
