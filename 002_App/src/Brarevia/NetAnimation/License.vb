Namespace Brarevia.NetAnimation
''' <summary>
''' NetAnimation's licence check: on first use, with no valid key, App.AboutDialog shows the
''' notice once.
''' </summary>
Public NotInheritable Class License

    Private Shared bChecked As Boolean = False

    Private Sub New()
    End Sub

    Friend Shared Sub CheckLicense()
        Dim reg_Key As Microsoft.Win32.RegistryKey = Nothing
        Dim licCheck As App.AboutDialog = Nothing
        Try
            If bChecked Then
                Return
            End If

            ' No key of this product is known to be valid: whatever the registry holds, the
            ' notice shows.
            reg_Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\BRAREVIALTD\NetAnimation", False)
            licCheck = New App.AboutDialog()
            licCheck.LabMessage.Text = "BrareVia Limited was unable to detect a valid license key on your system. Please contact us via email / web, to obtain a license key for this control."
            licCheck.ShowDialog()
            bChecked = True
        Finally
            If reg_Key IsNot Nothing Then reg_Key.Close()
            If licCheck IsNot Nothing Then licCheck.Dispose()
        End Try
    End Sub

End Class
End Namespace
