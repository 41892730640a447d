Namespace Brarevia.NetToolStripCustomize
Public NotInheritable Class License

    Private Shared bChecked As Boolean = False

    ''' <summary>
    ''' The licence check NetToolStripCustomize.ShowDialog runs: on the first call it reads the key
    ''' stored under HKCU and shows the About dialog with the licence message. No key checker is
    ''' part of this assembly, so no stored key passes and the dialog is always shown once.
    ''' </summary>
    Friend Shared Sub Validate()

        Dim reg_Key As Microsoft.Win32.RegistryKey = Nothing
        Dim sKey As String = ""
        Dim licCheck As About.AboutForm = Nothing

        If bChecked Then
            Return
        End If

        reg_Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\BRAREVIALTD\NetToolStripCustomize", False)
        If Not reg_Key Is Nothing Then
            sKey = reg_Key.GetValue("LICENSE", "").ToString()
            reg_Key.Close()
        End If

        licCheck = New About.AboutForm()
        licCheck.LabMessage.Text = "BrareVia Limited was unable to detect a valid license key on your system. Please contact us via email / web, to obtain a license key for this control."
        licCheck.ShowDialog()
        bChecked = True

    End Sub

End Class
End Namespace
