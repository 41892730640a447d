Imports System.Text
Imports System.ComponentModel

Namespace Brarevia.NetButton
''' <summary>
''' Builds and checks 25-character license keys for the control, and shows a dialog when the key is
''' missing, invalid, expired or close to expiry. ProcessCode takes a 19-character string hashed
''' from the licensee details and inserts a term code, the issue day, month and two year digits,
''' then a final check character, each written as a position in the key alphabet.
''' CheckLicenseKeyValidity reads that layout back, tests the check character, works out the days
''' left, and compares the key's remaining characters with a hash rebuilt from the current shared
''' name and user. CheckLicense drives the process from the shared name, user and key, which must be
''' set first because hashing throws when they are empty, and the bChecked flag stops later calls
''' once a dialog has been shown.
''' </summary>
Public NotInheritable Class License

    ''' <summary>
    ''' Length of the hash string produced by ProcessUserNameAndCompany, before any key fields are
    ''' inserted.
    ''' </summary>
    Private Const KeyLength As Integer = 19
    Private Const ProcSequenceLoc As Integer = 6
    Private Const MonthLoc As Integer = 10
    Private Const YrLoc1 As Integer = 14
    Private Const YrLoc2 As Integer = 18
    Private Const TypeLoc As Integer = 2
    Private Const EvalLoc As Integer = 24
    ''' <summary>
    ''' Length of a finished key: the 19-character hash plus six inserted characters at TypeLoc,
    ''' ProcSequenceLoc, MonthLoc, YrLoc1, YrLoc2 and EvalLoc.
    ''' </summary>
    Private Const LicenseKeyLength As Integer = 25
    Private Const ProductKey As String = "YOUR_PRODUCT_KEY"
    Private Const ProductSalt As String = "YOUR_PRODUCT_SALT"
    Private Const HashPrefix As String = "YOUR_HASH_PREFIX"
    Private Const HashSuffix As String = "YOUR_HASH_SUFFIX"
    ''' <summary>
    ''' Key alphabet; each field is encoded as an index into it, and the day field uses indices 0 to
    ''' 30, so it needs at least 31 characters.
    ''' </summary>
    Private Const ALPH As String = "YOUR_KEY_ALPHABET"
    Private Const FillChar As String = "YOUR_FILL_CHAR"
    ''' <summary>
    ''' Set to True only after a dialog has been shown, so a key that passes with no message is
    ''' checked again on the next call.
    ''' </summary>
    Private Shared bChecked As Boolean = False
    Private Shared _LicenseKey As String = ""
    Private Shared _LicenseName As String = ""
    Private Shared _LicenseUser As String = ""

    ''' <summary>
    ''' Term code stored at TypeLoc as ALPH index 0 to 5; Unset marks a key with no expiry that is
    ''' bound to the user name.
    ''' </summary>
    Private Enum LicenseTerm
        Unset = 0
        Days15 = 1
        Days30 = 2
        Days60 = 3
        Days90 = 4
        Days366 = 5
    End Enum

    ''' <summary>
    ''' Private constructor, so the class is used only through its shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    <Description("Gets/Sets the license key for the product")>
    Public Shared Property LicenseKey As String
        Get
            Return _LicenseKey
        End Get
        Set(value As String)

            _LicenseKey = value

        End Set
    End Property

    <Description("Gets/Sets the license company name for the product")>
    Public Shared Property LicenseName As String
        Get
            Return _LicenseName
        End Get
        Set(value As String)

            _LicenseName = value

        End Set
    End Property

    <Description("Gets/Sets the license user name (usually and email address) for the product")>
    Public Shared Property LicenseUser As String
        Get
            Return _LicenseUser
        End Get
        Set(value As String)
            _LicenseUser = value
        End Set
    End Property


    ''' <summary>
    ''' Inserts fields in ascending position order so each index is final: after the inserts at 2,
    ''' 6, 10, 14 and 18 the string is 24 characters long, and the checksum is then appended at 24.
    ''' </summary>
    Private Shared Function ProcessCode(arg_clm_type As LicenseTerm) As String

        Dim sProcCode As String = ""
        Dim unencodedStr As String = ""
        Dim sPrefix As String = ""

        ' The term is passed on because it decides whether the user name goes into the hash.
        sProcCode = ProcessUserNameAndCompany(arg_clm_type)

        Select Case arg_clm_type

            Case LicenseTerm.Unset
                sProcCode = sProcCode.Insert(2, ALPH.Substring(0, 1))
            Case LicenseTerm.Days15
                sProcCode = sProcCode.Insert(2, ALPH.Substring(1, 1))
            Case LicenseTerm.Days30
                sProcCode = sProcCode.Insert(2, ALPH.Substring(2, 1))
            Case LicenseTerm.Days60
                sProcCode = sProcCode.Insert(2, ALPH.Substring(3, 1))
            Case LicenseTerm.Days90
                sProcCode = sProcCode.Insert(2, ALPH.Substring(4, 1))
            Case LicenseTerm.Days366
                sProcCode = sProcCode.Insert(2, ALPH.Substring(5, 1))

        End Select

        ' Day 1 to 31 maps to ALPH index 0 to 30, and month 1 to 12 maps to index 0 to 11; both
        ' are based on the local clock at generation time.
        sProcCode = sProcCode.Insert(ProcSequenceLoc, ALPH.Substring(Now.Day - 1, 1))
        sProcCode = sProcCode.Insert(MonthLoc, ALPH.Substring(Now.Month - 1, 1))
        sPrefix = GetYearStr(Now.Year)
        ' Each digit of the two-digit year picks one character; for 2024, GetYearStr gives "24",
        ' so ALPH indices 2 and 4 are used.
        sProcCode = sProcCode.Insert(YrLoc1, ALPH.Substring(CInt(Val(sPrefix.Substring(0, 1))), 1))
        sProcCode = sProcCode.Insert(YrLoc2, ALPH.Substring(CInt(Val(sPrefix.Substring(1, 1))), 1))
        ' The check character is computed over all 24 characters so far, which matches what
        ' CheckLicenseKeyValidity recomputes over the key minus its last character.
        sProcCode = sProcCode.Insert(EvalLoc, ALPH.Substring(CheckSum(sProcCode), 1))

        Return sProcCode

    End Function

    ''' <summary>
    ''' Returns True only when the length, the check character, the term code, the date ranges and
    ''' the hash part all match; the ByRef outputs are reset first and keep their reset values on
    ''' any failure.
    ''' </summary>
    Private Shared Function CheckLicenseKeyValidity(ByVal ClientCode As String,
                                              ByRef ClientModule As LicenseTerm,
                                              ByRef EvalExpiryWarning As Boolean,
                                              ByRef PeriodLeft As Integer
                                              ) As Boolean

        Dim ErrFlag As Boolean = False
        Dim InvalidPeriodErr As Boolean = False
        Dim UnencDateVal As Date
        Dim currModule As LicenseTerm
        Dim sYr As String
        Dim iDate As Integer = 0
        Dim iMonth As Integer = 0
        Dim iYrInt As Integer = 0

        currModule = LicenseTerm.Unset

        EvalExpiryWarning = False
        ClientModule = LicenseTerm.Unset
        PeriodLeft = 0

        If ClientCode.Length = LicenseKeyLength Then

            ' Any change to the first 24 characters usually changes the weighted sum and so the
            ' expected check character.
            If ClientCode.Substring(EvalLoc, 1) = ALPH.Substring(CheckSum(ClientCode.Substring(0, ClientCode.Length - 1)), 1) Then

                sYr = ClientCode.Substring(TypeLoc, 1)

                Select Case sYr

                    Case ALPH.Substring(0, 1)
                        currModule = LicenseTerm.Unset
                    Case ALPH.Substring(1, 1)
                        currModule = LicenseTerm.Days15
                    Case ALPH.Substring(2, 1)
                        currModule = LicenseTerm.Days30
                    Case ALPH.Substring(3, 1)
                        currModule = LicenseTerm.Days60
                    Case ALPH.Substring(4, 1)
                        currModule = LicenseTerm.Days90
                    Case ALPH.Substring(5, 1)
                        currModule = LicenseTerm.Days366
                    Case Else
                        Return ErrFlag

                End Select

                ' IndexOf returns -1 for a character outside ALPH, giving 0, which the range test
                ' below rejects.
                iDate = ALPH.IndexOf(ClientCode.Substring(6, 1)) + 1
                iMonth = ALPH.IndexOf(ClientCode.Substring(MonthLoc, 1)) + 1
                ' The two digit indices are joined as text, so indices 2 and 4 give "24", and
                ' GetYear turns that into 2024.
                iYrInt = GetYear(ALPH.IndexOf(ClientCode.Substring(YrLoc1, 1)) & ALPH.IndexOf(ClientCode.Substring(YrLoc2, 1)))


                ' Only the day and month ranges are checked here; an impossible date such as day
                ' 31 in a 30-day month is passed on to DateSerial.
                If (iDate < 1) Or (iDate > 31) Then
                    Return ErrFlag
                End If

                If (iMonth < 1) Or (iMonth > 12) Then
                    Return ErrFlag
                End If

                ' Rebuilds the issue date from the decoded year, month and day.
                UnencDateVal = DateSerial(iYrInt, iMonth, iDate)

                Select Case currModule


                    Case LicenseTerm.Days15

                        ' Days elapsed since issue; for example, a 15-day key issued 10 days ago
                        ' leaves 5 days, and one issued 16 days ago sets the expiry flag.
                        PeriodLeft = CInt(DateDiff(DateInterval.Day, UnencDateVal, Now))

                        If PeriodLeft > 15 Then
                            InvalidPeriodErr = True
                        Else
                            PeriodLeft = 15 - PeriodLeft
                        End If

                    Case LicenseTerm.Days30

                        PeriodLeft = CInt(DateDiff(DateInterval.Day, UnencDateVal, Now))

                        If PeriodLeft > 30 Then
                            InvalidPeriodErr = True
                        Else
                            PeriodLeft = 30 - PeriodLeft
                        End If

                    Case LicenseTerm.Days60

                        PeriodLeft = CInt(DateDiff(DateInterval.Day, UnencDateVal, Now))

                        If PeriodLeft > 60 Then
                            InvalidPeriodErr = True
                        Else
                            PeriodLeft = 60 - PeriodLeft
                        End If

                    Case LicenseTerm.Days90

                        PeriodLeft = CInt(DateDiff(DateInterval.Day, UnencDateVal, Now))

                        If PeriodLeft > 90 Then
                            InvalidPeriodErr = True
                        Else
                            PeriodLeft = 90 - PeriodLeft
                        End If

                    Case LicenseTerm.Days366

                        PeriodLeft = CInt(DateDiff(DateInterval.Day, UnencDateVal, Now))

                        If PeriodLeft > 366 Then
                            InvalidPeriodErr = True
                        Else
                            PeriodLeft = 366 - PeriodLeft
                        End If

                    ' Unset keys never expire and report -1 days left.
                    Case Else

                        PeriodLeft = -1
                        InvalidPeriodErr = False
                End Select

                Dim t1 As String
                Dim t2 As String

                ' The hash is rebuilt from the current shared name and user, so the key only
                ' matches the details it was generated for.
                t1 = ProcessUserNameAndCompany(currModule)
                t2 = ProcessNameStr(ClientCode)

                If t1 = t2 Then

                    ClientModule = currModule
                    EvalExpiryWarning = InvalidPeriodErr
                    Return True
                End If

                Return False

            End If

        End If


        Return ErrFlag

    End Function

    ''' <summary>
    ''' Weighted sum of character codes, read from the last character with weights alternating 3, 1,
    ''' 3 and so on; for "AB" that gives 66*3 + 65*1 = 263, and 263 Mod 10 = 3 returns 10 - 3 = 7,
    ''' so the result is always 0 to 9.
    ''' </summary>
    Private Shared Function CheckSum(ByVal arg_InStr As String) As Integer

        Dim RetVal As Integer = 0
        Dim pcs_Weight As Integer = 0
        Dim iValue As Integer = 0
        Dim pcs_i As Integer = 0
        Dim pcs_totLen As Integer = 0


        pcs_Weight = 3


        iValue = 0
        pcs_totLen = arg_InStr.Length
        pcs_i = pcs_totLen
        Do While pcs_i >= 1
            iValue += (Asc(arg_InStr.Substring(pcs_i - 1, 1)) * pcs_Weight)

            pcs_Weight = 4 - pcs_Weight
            pcs_i -= 1
        Loop

        ' MonthLoc is 10, so this is the decimal check digit rule.
        RetVal = iValue Mod MonthLoc

        If RetVal = 0 Then
            Return 0
        Else
            Return MonthLoc - RetVal
        End If

    End Function

    ''' <summary>
    ''' Strips the characters at the six field positions when the input length equals KeyLength; any
    ''' other length is returned unchanged.
    ''' </summary>
    Private Shared Function ProcessNameStr(ByVal arg_InNameStr As String) As String
        Dim strCount As Integer = 0
        Dim RetVal As String = ""

        If arg_InNameStr.Length = LicenseKeyLength Then

            For strCount = 0 To arg_InNameStr.Length - 1
                If Not (strCount = TypeLoc Or strCount = ProcSequenceLoc Or strCount = MonthLoc Or strCount = YrLoc1 Or strCount = YrLoc2 Or strCount = EvalLoc) Then
                    RetVal += arg_InNameStr.Substring(strCount, 1)
                End If
            Next

        Else
            RetVal = arg_InNameStr
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Produces a KeyLength string made only of ALPH characters; it throws when the product key,
    ''' salt, company name or user name is empty.
    ''' </summary>
    Private Shared Function ProcessUserNameAndCompany(arg_clm_type As LicenseTerm) As String

        Dim hashBytes As Byte()
        Dim sRetStr As String
        Dim encoder As UnicodeEncoding
        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
        encoder = New UnicodeEncoding()
        hashBytes = New Byte() {}
        Dim sNameComp As String = ""
        Dim i As Integer = 0

        Try
            sRetStr = ""

            If ProductKey.Length = 0 Then
                Throw New Exception("The product key has not been set.")
            End If

            If ProductSalt.Length = 0 Then
                Throw New Exception("The product salt has not been set.")
            End If

            If _LicenseName.Length = 0 Then
                Throw New Exception("The license company name has not been set.")
            End If

            If _LicenseUser.Length = 0 Then
                Throw New Exception("The license user name has not been set.")
            End If

            ' Unset-term keys include the user name in the hash; timed keys use the company name
            ' with the fixed suffix, so they are not tied to one user.
            If arg_clm_type = LicenseTerm.Unset Then
                sNameComp = HashPrefix & _LicenseName & _LicenseUser
            Else
                sNameComp = HashPrefix & _LicenseName & HashSuffix
            End If

            ' The text is MD5-hashed as UTF-16 bytes and then Base64-encoded and uppercased, so
            ' the result is deterministic for the same inputs.
            hashBytes = encoder.GetBytes(sNameComp)
            hashBytes = md5.ComputeHash(hashBytes)
            sNameComp = Convert.ToBase64String(hashBytes)
            sNameComp = sNameComp.ToUpper()

            ' Truncates to KeyLength, or pads with ASCII byte 88 when the hash string is shorter.
            If sNameComp.Length > KeyLength Then
                sNameComp = sNameComp.Substring(0, KeyLength)
            ElseIf sNameComp.Length < KeyLength Then
                hashBytes = New Byte(KeyLength - sNameComp.Length - 1) {}
                For i = hashBytes.GetLowerBound(0) To hashBytes.GetUpperBound(0)
                    hashBytes(i) = 88
                Next
                sNameComp &= Encoding.ASCII.GetString(hashBytes)
            End If

            ' Base64 characters outside ALPH, such as '+', '/' and '=', are overwritten in place
            ' with FillChar.
            For i = 1 To sNameComp.Length
                If Not ALPH.Contains(sNameComp.Substring(i - 1, 1)) Then
                    Mid(sNameComp, i, 1) = FillChar
                End If
            Next

            sRetStr = sNameComp

        Finally
            If encoder IsNot Nothing Then
                encoder = Nothing
            End If
            If md5 IsNot Nothing Then
                md5 = Nothing
            End If
        End Try

        Return sRetStr
    End Function

    ''' <summary>
    ''' Adds 2000, so decoded years are always in the range 2000 to 2099.
    ''' </summary>
    Private Shared Function GetYear(arg_year As String) As Integer
        Return CInt(Val(arg_year) + 2000)
    End Function

    ''' <summary>
    ''' Returns the year within its century as two digits, padding with a leading zero; for example,
    ''' 2005 gives "05".
    ''' </summary>
    Private Shared Function Getyearstr(ByVal arg_year As Integer) As String

        Dim RetStr As String = (arg_year Mod 100).ToString()


        If RetStr.Length = 1 Then
            RetStr = "0" & RetStr
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Runs at most one full check per process once a dialog has been shown; an exception clears
    ''' that state and is rethrown wrapped.
    ''' </summary>
    Friend Shared Sub CheckLicense()

        Dim clm_RetType As LicenseTerm = LicenseTerm.Unset
        Dim bool_IsErr As Boolean = False
        Dim dayX As Integer = 0
        Dim reg_Key As Microsoft.Win32.RegistryKey = Nothing
        Dim licCheck As Dialogs.AboutForm = Nothing

        Try

            If bChecked Then
                Return
            End If


            ' The registry under the current user is read only when all three values are empty, so
            ' partly set properties are never merged with stored ones.
            If _LicenseName.Length = 0 And _LicenseUser.Length = 0 And _LicenseKey.Length = 0 Then

                reg_Key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\BRAREVIALTD\NetButton", False)
                If Not reg_Key Is Nothing Then
                    _LicenseName = reg_Key.GetValue("COMPANY", "").ToString()
                    _LicenseUser = reg_Key.GetValue("USERNAME", "").ToString()
                    _LicenseKey = reg_Key.GetValue("LICENSE", "").ToString()
                End If

            End If

            ' Any single missing value counts as no license.
            If _LicenseName.Length = 0 Or _LicenseUser.Length = 0 Or _LicenseKey.Length = 0 Then

                licCheck = New Dialogs.AboutForm()
                licCheck.MessageLabel.Text = "BrareVia Limited was unable to detect a valid license key on your system. Please contact us via email / web, to obtain a license key for this control."

                Dim res As DialogResult = licCheck.ShowDialog()
                bChecked = True
                Return

            End If

            ' The term and day count returned here drive which message is shown below.
            If Not CheckLicenseKeyValidity(_LicenseKey, clm_RetType, bool_IsErr, dayX) Then

                licCheck = New Dialogs.AboutForm()
                licCheck.MessageLabel.Text = "BrareVia Limited was unable to detect a valid license key on your system. Please contact us via email / web, to obtain a license key for this control."
                licCheck.ShowDialog()
                bChecked = True
                Return

            End If

            ' Expiry is shown only after the key itself passed validation.
            If bool_IsErr Then

                licCheck = New Dialogs.AboutForm()
                licCheck.MessageLabel.Text = "A valid license key has been found. However the evaluation period has expired. Please contact BrareVia Limited for details on how to obtain a fully paid license."

                Dim res As DialogResult = licCheck.ShowDialog()
                bChecked = True
            Else

                ' Keys with no term and 366-day keys produce no message; every shorter term shows
                ' the number of days left.
                Select Case clm_RetType

                    Case LicenseTerm.Unset

                    Case LicenseTerm.Days366

                    Case Else
                        licCheck = New Dialogs.AboutForm()
                        licCheck.MessageLabel.Text = "A valid license key has been found. However the license has " & dayX.ToString & " day(s) before expiry. Please contact BrareVia Limited to get a new license key."

                        Dim res As DialogResult = licCheck.ShowDialog()
                        bChecked = True

                End Select


            End If

            Return


        Catch ex As Exception

            ' Clearing the flag lets the next call try the whole check again.
            bChecked = False

            Throw New Exception(ex.Message, ex)

        Finally
            If Not reg_Key Is Nothing Then
                reg_Key.Close()
                reg_Key = Nothing
            End If

            licCheck = Nothing
        End Try

    End Sub

End Class
End Namespace
