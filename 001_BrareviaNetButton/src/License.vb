''' <summary>
''' The licence check of the split button, made once per process on its first click. This
''' assembly has no About dialog, so the nag is a message box; the click goes on after it.
''' </summary>
Friend NotInheritable Class License

    Private Const RegistryPath As String = "SOFTWARE\BRAREVIALTD\NetButton"
    Private Shared _checked As Boolean = False

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Looks for a key under HKCU. No key format is known to this assembly, so a key found there
    ''' is not taken as valid either: both cases show the nag.
    ''' </summary>
    Friend Shared Sub Verify()

        If _checked Then Return
        _checked = True

        Dim licenseKey As String = String.Empty
        Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(RegistryPath, False)
            If regKey IsNot Nothing Then licenseKey = regKey.GetValue("LICENSE", String.Empty).ToString()
        End Using

        Dim message As String = If(licenseKey.Length = 0,
            "BrareVia Limited was unable to detect a license key for this control on your system. Please contact us via email / web to obtain one.",
            "The license key found on your system is not valid for this control. Please contact BrareVia Limited via email / web to obtain a new one.")
        MessageBox.Show(message, "NetSplitButton", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

End Class
