Namespace Brarevia.NetToolStripCustomize
''' <summary>
''' The licence check of NetToolStripCustomize (ShowDialog calls it), made once per process. With no valid
''' key it shows About.AboutForm modally as its nag (a message short enough for its one-line label);
''' the control carries on after OK.
''' </summary>
Public NotInheritable Class License

    Private Shared bChecked As Boolean = False

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Looks for a key under HKCU. No key format is known to this control, so a key found there is not
    ''' taken as valid either: both cases show the nag.
    ''' </summary>
    Friend Shared Sub Validate()

        If bChecked Then Return
        bChecked = True

        Dim licenseKey As String = String.Empty
        Using regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\BRAREVIALTD\NetToolStripCustomize", False)
            If regKey IsNot Nothing Then licenseKey = regKey.GetValue("LICENSE", String.Empty).ToString()
        End Using

        Using licCheck As New About.AboutForm()
            licCheck.LabMessage.Text = If(licenseKey.Length = 0,
                "No license key was found for this control.",
                "The license key found is not valid.")
            licCheck.ShowDialog()
        End Using

    End Sub

End Class
End Namespace
