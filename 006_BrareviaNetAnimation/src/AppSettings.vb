''' <summary>
''' The product settings the licence check reads: where the licence lives in HKCU, the messages
''' of the nag and the alphabet of a licence key.
''' </summary>
Friend NotInheritable Class AppSettings

    Private Sub New()
    End Sub

    Friend Const ProductName As String = "Brarevia NetAnimation"
    Friend Const ProductId As String = "NetAnimation"
    Friend Const RegKey As String = "Software\Brarevia\NetAnimation"
    Friend Const RegCompany As String = "Company"
    Friend Const RegUser As String = "User"
    Friend Const RegLicense As String = "License"
    Friend Const LicenseText As String = "This copy of Brarevia NetAnimation is not licensed."
    Friend Const LicenseTextExpired As String = "The trial period of Brarevia NetAnimation has expired."
    Friend Const CharNums As String = "0123456789ABCDEFGHJKLMNPQRSTUVWXYZ"

End Class
