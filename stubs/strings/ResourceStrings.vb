' Stand-in for the hidden string table that 004's Dialogs.AboutForm reads with
' ResourceStrings.GetString(n). Its encoded strings are not part of these sources and are never
' decoded here: every offset answers String.Empty, so the labels and links read from it stay empty.
Friend NotInheritable Class ResourceStrings
    Inherits StringTable

    Private Sub New()
    End Sub

End Class
