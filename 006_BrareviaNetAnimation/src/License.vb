Option Strict On
Option Explicit On
Imports System.Security.Cryptography
Imports System.Text
Imports System.ComponentModel
Public NotInheritable Class License
    ' positions of the coded characters in a 25 character license key
    Private Const cPosCheck As Integer = 24
    Private Const cPosDay As Integer = 6
    Private Const cPosMonth As Integer = 10
    Private Const cPosYear As Integer = 14
    Private Const cPosYY As Integer = 18
    Private Const cPosType As Integer = 2

    ' use this to decide when to display the license notice
    Private Shared c_LicensePanelRunning As Boolean = False

    'licensee information
    Private Shared c_LicenseKey As String = ""
    Private Shared c_LicenseName As String = ""
    Private Shared c_LicenseUser As String = ""

    Private Sub New()
    End Sub

    ' use the following properties to set the runtime values of the params
    <Description("Gets/Sets the license key for the product")> _
    Public Shared Property LicenseKey() As String
        Get
            Return c_LicenseKey
        End Get
        Set(ByVal value As String)
            c_LicenseKey = value
        End Set
    End Property
    <Description("Gets/Sets the license company name for the product")> _
    Public Shared Property LicenseName() As String
        Get
            Return c_LicenseName
        End Get
        Set(ByVal value As String)
            c_LicenseName = value
        End Set
    End Property
    <Description("Gets/Sets the license user name (usually and email address) for the product")> _
    Public Shared Property LicenseUser() As String
        Get
            Return c_LicenseUser
        End Get
        Set(ByVal value As String)
            c_LicenseUser = value
        End Set
    End Property

    Private Enum eLicenseTypes
        NotRegistered = 0
        Trial15 = 1
        Trial30 = 2
        Trial60 = 3
        Trial90 = 4
        TrialYear = 5
    End Enum

    Friend Shared Sub CheckLicence()
        Dim oRegKey As Microsoft.Win32.RegistryKey = Nothing
        Dim frmLicense As NetAnimation.LicenseForm = Nothing
        Dim eLicType As eLicenseTypes = eLicenseTypes.NotRegistered
        Dim bTrialExpired As Boolean = False
        Dim iDaysLeft As Integer = 0

        Try
            If c_LicensePanelRunning Then
                Exit Sub
            End If
            ' in case not set at design time, look in the registry
            If c_LicenseName.Length = 0 And _
                c_LicenseUser.Length = 0 And c_LicenseKey.Length = 0 Then
                ' try to get the values from the "CurrentUser" registry
                oRegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(AppSettings.RegKey, False)
                If Not oRegKey Is Nothing Then
                    ' retrieve the licensee name and user
                    c_LicenseName = oRegKey.GetValue(AppSettings.RegCompany, "").ToString
                    c_LicenseUser = oRegKey.GetValue(AppSettings.RegUser, "").ToString
                    ' retrieve the licensee key
                    c_LicenseKey = oRegKey.GetValue(AppSettings.RegLicense, "").ToString
                End If
            End If

            ' if still no values, display the form for user to enter them
            If c_LicenseName.Length = 0 Or _
                c_LicenseUser.Length = 0 Or _
                c_LicenseKey.Length = 0 Then
                frmLicense = New NetAnimation.LicenseForm
                frmLicense.lblLicense.Text = AppSettings.LicenseText
                frmLicense.ShowDialog()
                ' set the boolean to true so not run again
                c_LicensePanelRunning = True
                Exit Sub
            End If

            ' found a license value - so validate
            If ValidateLicense(c_LicenseKey, eLicType, bTrialExpired, iDaysLeft) Then
                If bTrialExpired Then
                    frmLicense = New NetAnimation.LicenseForm
                    frmLicense.lblLicense.Text = AppSettings.LicenseTextExpired
                    frmLicense.ShowDialog()
                    ' set the boolean to true so the dialog is not run again
                    c_LicensePanelRunning = True
                Else
                    If eLicType <> eLicenseTypes.NotRegistered Then
                        If eLicType <> eLicenseTypes.TrialYear Then
                            frmLicense = New NetAnimation.LicenseForm
                            frmLicense.lblLicense.Text = "Your trial assembly expires in " & iDaysLeft.ToString & " days."
                            frmLicense.ShowDialog()
                            ' set the boolean to true so dialog is not run again
                            c_LicensePanelRunning = True
                        End If
                    End If
                End If
            Else
                ' check failed for the given licensee name, license key and date of registration
                frmLicense = New NetAnimation.LicenseForm
                frmLicense.lblLicense.Text = AppSettings.LicenseText
                frmLicense.ShowDialog()
                ' set the boolean to true so dialog is not run again
                c_LicensePanelRunning = True
            End If
        Catch xcp As Exception
            ' dont show the form
            c_LicensePanelRunning = False

            Throw (New Exception(xcp.Message, xcp))
        Finally
            If Not oRegKey Is Nothing Then
                oRegKey.Close()
                oRegKey = Nothing
            End If
            frmLicense = Nothing
        End Try
    End Sub
    ' GenerateLicense
    ' builds the 19 character body of a license key from the licensee company name and user:
    '  - the licensee data is hashed, encoded as Base64 and turned to upper case
    '  - the result is cut or padded to 19 characters
    '  - every character that is not in the key alphabet is replaced
    Private Shared Function GenerateLicense(ByVal eLicType As eLicenseTypes) As String
        Dim sLicense As String = ""
        Dim sMid As String = ""
        Dim i As Integer = 0
        Dim encTFMD5 As New MD5CryptoServiceProvider
        Dim encAscii As New System.Text.UnicodeEncoding
        Dim bytES() As Byte = New Byte() {}

        Try
            ' we need the product data, the company name and the license user here in the generate phase
            If AppSettings.ProductName.Length = 0 Then
                Throw (New Exception("The product name is not set"))
            End If
            If AppSettings.ProductId.Length = 0 Then
                Throw (New Exception("The product id is not set"))
            End If
            If c_LicenseName.Length = 0 Then
                Throw (New Exception("You must enter a licensee company name"))
            End If
            If c_LicenseUser.Length = 0 Then
                Throw (New Exception("You must enter a user name"))
            End If
            If eLicType = eLicenseTypes.NotRegistered Then
                sMid = "[" & c_LicenseName & c_LicenseUser
            Else
                sMid = "[" & c_LicenseName & "]"
            End If
            ' turn the sMid string into a byte array
            bytES = encAscii.GetBytes(sMid)
            bytES = encTFMD5.ComputeHash(bytES)
            ' return hash as Base64
            sMid = System.Convert.ToBase64String(bytES)
            sMid = sMid.ToUpper      ' turn string to uppercase
            'now bring sMid to 19 chars long (i.e. the space we have left in the template)
            If sMid.Length > 19 Then
                sMid = sMid.Substring(0, 19)
            Else
                If sMid.Length < 19 Then
                    ReDim bytES(19 - sMid.Length - 1)
                    For i = bytES.GetLowerBound(0) To bytES.GetUpperBound(0)
                        bytES(i) = 88
                    Next i
                    sMid = sMid & System.Text.Encoding.ASCII.GetString(bytES)
                End If
            End If
            'replace the characters that are not in the key alphabet
            For i = 1 To sMid.Length
                If Not AppSettings.CharNums.Contains(sMid.Substring(i - 1, 1)) Then
                    Mid(sMid, i, 1) = "X"
                End If
            Next
            sLicense = sMid
        Finally
            If Not encAscii Is Nothing Then
                encAscii = Nothing
            End If
            If Not encTFMD5 Is Nothing Then
                encTFMD5 = Nothing
            End If
        End Try
        Return sLicense
    End Function
    ' CheckStr
    ' custom check digit calculation over the given string
    Private Shared Function CheckStr(ByVal sLicenseKey As String) As Integer
        ' note the check digit weights alternate 3-1-3-1-... from the back
        Dim iPos As Integer = 0
        Dim iWeight As Integer = 0
        Dim iSum As Integer = 0
        Dim iLenStr As Integer = 0
        Dim iResult As Integer = 0

        iWeight = 3
        iSum = 0

        ' scan from the back
        iLenStr = sLicenseKey.Length
        iPos = iLenStr
        Do While iPos >= 1
            iSum += CInt(Asc(sLicenseKey.Substring(iPos - 1, 1)) * iWeight)
            iWeight = 4 - iWeight
            iPos += -1
        Loop

        iResult = iSum Mod &HA
        ' if iResult is 0 then :
        If iResult = 0 Then
            Return 0
        Else
            Return &HA - iResult
        End If
    End Function
    ' CleanString
    ' removes the coded type, date and check characters from a 25 character license key,
    ' so that the rest can be compared with the generated license body
    Private Shared Function CleanString(ByVal sLicenseKey As String) As String
        Dim sCleaned As String = ""
        Dim iPos As Integer = 0

        ' the length of a paid Registration Code is 25
        If sLicenseKey.Length = 25 Then
            ' go through the licenseKey char by char
            Dim start As Integer = 0
            Dim stop1 As Integer = sLicenseKey.Length - 1
            For iPos = start To stop1
                'omit in this loop positions, 2,6,10,14,18,24
                If iPos <> 2 And iPos <> 6 And iPos <> 10 And iPos <> 14 And _
                    iPos <> 18 And iPos <> 24 Then
                    sCleaned &= sLicenseKey.Substring(iPos, 1)
                End If
            Next iPos
        Else ' assume that the existing key has been already deformatted
            sCleaned = sLicenseKey
        End If
        Return sCleaned
    End Function
    ' CalcLicense
    ' calculate the license key for the company name and user for today's date and the given license type
    '  - the generated license body gets the type, day, month, year and check digit characters inserted
    Private Shared Function CalcLicense(ByVal eLicType As eLicenseTypes) As String
        Dim sLicenseRet As String = "[]"
        Dim sBuf As String = ""
        Dim sEntity As String = ""

        sBuf = GenerateLicense(eLicType)

        ' put the license type into the template
        Select Case eLicType
            Case eLicenseTypes.NotRegistered
                sBuf = sBuf.Insert(2, AppSettings.CharNums.Substring(0, 1))
            Case eLicenseTypes.Trial15
                sBuf = sBuf.Insert(2, AppSettings.CharNums.Substring(1, 1))
            Case eLicenseTypes.Trial30
                sBuf = sBuf.Insert(2, AppSettings.CharNums.Substring(2, 1))
            Case eLicenseTypes.Trial60
                sBuf = sBuf.Insert(2, AppSettings.CharNums.Substring(3, 1))
            Case eLicenseTypes.Trial90
                sBuf = sBuf.Insert(2, AppSettings.CharNums.Substring(4, 1))
            Case eLicenseTypes.TrialYear
                sBuf = sBuf.Insert(2, AppSettings.CharNums.Substring(5, 1))
        End Select
        ' day and month
        sBuf = sBuf.Insert(6, AppSettings.CharNums.Substring(Now.Day - 1, 1))
        sBuf = sBuf.Insert(10, AppSettings.CharNums.Substring(Now.Month - 1, 1))
        ' year chars
        sEntity = GetYY(Now.Year)
        sBuf = sBuf.Insert(14, AppSettings.CharNums.Substring(CInt(Val(sEntity.Substring(0, 1))), 1))
        sBuf = sBuf.Insert(18, AppSettings.CharNums.Substring(CInt(Val(sEntity.Substring(1, 1))), 1))

        ' and finally the check digit
        sBuf = sBuf.Insert(24, AppSettings.CharNums.Substring(CheckStr(sBuf), 1))

        ' we should now have a valid license key for the given license type, date, name and user
        Return sBuf
    End Function
    ' ValidateLicense
    ' validate the license key for the company name and user:
    '  - checks the check digit, reads the license type and the registration date from the key
    '  - works out the days left in a trial period from the machine date
    '  - compares the rest of the key with the generated license body
    Private Shared Function ValidateLicense(ByVal sLicenseKey As String, _
        ByRef retType As eLicenseTypes, ByRef retTrialExpired As Boolean, ByRef retDaysLeft As Integer) As Boolean
        Dim dtTestDate As DateTime = Nothing
        Dim bValid As Boolean = False
        Dim bNoTimeCheck As Boolean = False
        Dim bTrialExpired As Boolean = False
        Dim iDay As Integer = 0
        Dim iMonth As Integer = 0
        Dim iYear As Integer = 0
        Dim eRegType As eLicenseTypes = eLicenseTypes.NotRegistered

        ' init the return values
        bValid = False
        bNoTimeCheck = False
        retType = eLicenseTypes.NotRegistered
        retTrialExpired = False
        retDaysLeft = 0

        ' only a key of 25 chars can be a license key
        If sLicenseKey.Length = 25 Then
            ' check the check digit
            If sLicenseKey.Substring(cPosCheck, 1) <> AppSettings.CharNums.Substring _
                (CheckStr(sLicenseKey.Substring(0, sLicenseKey.Length - 1)), 1) Then
                Exit Function
            End If

            ' so we have a 25 char licensekey that has a valid check digit, so what about license type and date?
            Dim sType As String = sLicenseKey.Substring(cPosType, 1)
            If sType = AppSettings.CharNums.Substring(0, 1) Then
                eRegType = eLicenseTypes.NotRegistered
            Else
                If sType = AppSettings.CharNums.Substring(1, 1) Then
                    eRegType = eLicenseTypes.Trial15
                Else
                    If sType = AppSettings.CharNums.Substring(2, 1) Then
                        eRegType = eLicenseTypes.Trial30
                    Else
                        If sType = AppSettings.CharNums.Substring(3, 1) Then
                            eRegType = eLicenseTypes.Trial60
                        Else
                            If sType = AppSettings.CharNums.Substring(4, 1) Then
                                eRegType = eLicenseTypes.Trial90
                            Else
                                If sType = AppSettings.CharNums.Substring(5, 1) Then
                                    eRegType = eLicenseTypes.TrialYear
                                Else
                                    ' unknown license type so must be an invalid licensekey
                                    Exit Function
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' get the integer values from the license key
            ' the day and month values:
            iDay = AppSettings.CharNums.IndexOf(sLicenseKey.Substring(cPosDay, 1)) + 1
            iMonth = AppSettings.CharNums.IndexOf(sLicenseKey.Substring(cPosMonth, 1)) + 1
            ' the year value is made of the indexes of the two year digits
            iYear = GetYear(CStr(AppSettings.CharNums.IndexOf(sLicenseKey.Substring(cPosYear, 1))) & CStr(AppSettings.CharNums.IndexOf(sLicenseKey.Substring(cPosYY, 1))))

            ' check all is within boundaries
            If iDay < 1 Or iDay > 31 Then Exit Function
            If iMonth < 1 Or iMonth > 12 Then Exit Function
            dtTestDate = DateSerial(iYear, iMonth, iDay)

            ' calculate the days left in the trial period
            ' if real now is past the trial period then the trial has expired
            Select Case eRegType
                Case eLicenseTypes.Trial15
                    retDaysLeft = CInt(DateDiff(DateInterval.Day, dtTestDate, Now()))
                    If retDaysLeft > 15 Then
                        bTrialExpired = True
                    Else
                        retDaysLeft = 15 - retDaysLeft
                    End If
                Case eLicenseTypes.Trial30
                    retDaysLeft = CInt(DateDiff(DateInterval.Day, dtTestDate, Now()))
                    If retDaysLeft > 30 Then
                        bTrialExpired = True
                    Else
                        retDaysLeft = 30 - retDaysLeft
                    End If
                Case eLicenseTypes.Trial60
                    retDaysLeft = CInt(DateDiff(DateInterval.Day, dtTestDate, Now()))
                    If retDaysLeft > 60 Then
                        bTrialExpired = True
                    Else
                        retDaysLeft = 60 - retDaysLeft
                    End If
                Case eLicenseTypes.Trial90
                    retDaysLeft = CInt(DateDiff(DateInterval.Day, dtTestDate, Now()))
                    If retDaysLeft > 90 Then
                        bTrialExpired = True
                    Else
                        retDaysLeft = 90 - retDaysLeft
                    End If
                Case eLicenseTypes.TrialYear
                    retDaysLeft = CInt(DateDiff(DateInterval.Day, dtTestDate, Now()))
                    If retDaysLeft > 366 Then
                        bTrialExpired = True
                    Else
                        retDaysLeft = 366 - retDaysLeft
                    End If
                Case Else
                    retDaysLeft = -1
                    bTrialExpired = False
            End Select
            ' if the generated license body matches the rest of the license key then the key is valid
            If (GenerateLicense(eRegType) = CleanString(sLicenseKey)) Then
                retType = eRegType
                retTrialExpired = bTrialExpired
                Return True
            Else
                ' if we are here we have licensetype, date ok but fiddled with the license key value bits - so not valid
                Return False
            End If
        End If
        Return bValid
    End Function
    ' GetYear() as a string 7 corresponds to the = 2007
    Private Shared Function GetYear(ByVal ThreeAts As String) As Integer
        Return CInt(Val(ThreeAts) + 2000)
    End Function
    ' GetYY() returns the last two digits of the year, 2007 corresponds to 07
    Private Shared Function GetYY(ByVal iYear As Integer) As String
        Dim s As String = (iYear Mod 100).ToString
        If s.Length = 1 Then
            s = "0" & s
        End If
        Return s
    End Function
End Class
