' Checks a 25-character license key held in shared fields, or read from a current-user registry
' subkey. It shows the about dialog with a resource message when the key is missing, wrong or
' time-limited. A key is a 19-character MD5-derived serial with six marker characters inserted at
' indexes 2, 6, 10, 14, 18 and 24: license term, issue day, month, two year digits and a weighted
' check character, each taken from one alphabet resource. MakeValidString builds such a key.
' ValidateSerial decodes it, rebuilds the serial through GenerateSerial and compares it with
' FormatSerialKey's stripped form. EnsureLicensed drives the check and records in
' m_ProtectionStatus that a message was shown.
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32
Imports App.Dialogs

Namespace Brarevia.NetSubclass
Public NotInheritable Class License
    ''' <summary>
    ''' Length of the hashed serial before the markers are inserted; 19 plus 6 markers gives the 25
    ''' of validPosition.
    ''' </summary>
    Private Const KL As Integer = 19
    Private Const MAX_VAL_DAY As Integer = 24

    ''' <summary>
    ''' These indexes are positions in the final 25-character key. FormatSerialKey drops exactly
    ''' these positions from a hard-coded list, so the two must stay in step.
    ''' </summary>
    Private Const KBL As Integer = 2
    Private Const verPosition As Integer = 6
    Private Const monthPosition As Integer = 10
    Private Const yearPosition As Integer = 14
    Private Const mPosition As Integer = 18
    Private Const validPosition As Integer = 25
    ''' <summary>
    ''' Once True, EnsureLicensed returns at once on later calls; its Catch resets it to False.
    ''' </summary>
    Private Shared m_ProtectionStatus As Boolean = False
    Private Shared m_licenseKey As String = ""
    Private Shared m_licenseName As String = ""
    Private Shared m_licenseUsr As String = ""

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Hashes a fixed resource plus the licensee data and reduces the result to KL characters of
    ''' the alphabet resource 1096.
    ''' </summary>
    Private Shared Function GenerateSerial(ByVal aType As LicenseTerm) As String
        Dim baseStr As String = ""
        Dim md5Prov As New MD5CryptoServiceProvider
        Dim unicode As New UnicodeEncoding
        Dim md5Arr() As Byte = {}
        Dim md5Str As String = ""
        Dim i As Integer = 0
        Try
            ' Each of the four inputs must be non-empty. A missing one throws with its own
            ' resource message, which EnsureLicensed rewraps.
            If Resources2.GetString(708).Length = 0 Then Throw New Exception(Resources2.GetString(741))

            If Resources2.GetString(782).Length = 0 Then Throw New Exception(Resources2.GetString(859))

            If License.m_licenseName.Length = 0 Then Throw New Exception(Resources2.GetString(900))

            If License.m_licenseUsr.Length = 0 Then Throw New Exception(Resources2.GetString(941))

            ' Only the Unknown term mixes the user into the hash. Timed terms hash a fixed
            ' resource in its place, so their serial depends on the name alone.
            If aType = LicenseTerm.Unknown Then
                md5Str = Resources2.GetString(976) + License.m_licenseName + License.m_licenseUsr
            Else
                md5Str = Resources2.GetString(976) + License.m_licenseName + Resources2.GetString(1085)
            End If
            ' UnicodeEncoding gives UTF-16 bytes. The 16-byte MD5 digest becomes 24 Base64
            ' characters, so the truncation branch trims it to KL = 19.
            md5Arr = unicode.GetBytes(md5Str)
            md5Arr = md5Prov.ComputeHash(md5Arr)
            md5Str = Convert.ToBase64String(md5Arr)
            md5Str = md5Str.ToUpper()
            If md5Str.Length > KL Then
                md5Str = md5Str.Substring(0, KL)
            ElseIf md5Str.Length < KL Then
                ' A shorter string is padded up to KL with bytes of value 88 decoded as ASCII.
                ReDim md5Arr(KL - md5Str.Length - 1)
                For i = md5Arr.GetLowerBound(0) To md5Arr.GetUpperBound(0)
                    md5Arr(i) = 88
                Next
                md5Str = md5Str & Encoding.ASCII.GetString(md5Arr)
            End If

            ' Mid replaces in place any character not in the alphabet with resource 1167, so the
            ' length stays KL.
            For i = 1 To md5Str.Length
                If Not Resources2.GetString(1096).Contains(md5Str.Substring(i - 1, 1)) Then Mid(md5Str, i, 1) = Resources2.GetString(1167)
            Next

            baseStr = md5Str

        Finally
            If unicode IsNot Nothing Then unicode = Nothing
            If md5Prov IsNot Nothing Then md5Prov = Nothing
        End Try

        Return baseStr

    End Function

    Private Enum LicenseTerm
        Unknown = 0
        FifteenDays = 1
        ThirtyDays = 2
        SixtyDays = 3
        NinetyDays = 4
        OneYear = 5
    End Enum

    ''' <summary>
    ''' Computes a check value from 0 to 9. Walking from the last character to the first, it weights
    ''' character codes 3, 1, 3, 1… and sums them. The result is the distance from that sum up to
    ''' the next multiple of 10. Example: "AB" gives 66×3 + 65×1 = 263, so 10 − 3 = 7; a sum ending
    ''' in 0 gives 0.
    ''' </summary>
    Private Shared Function calcMod(ByVal keyStr As String) As Integer
        Dim aSumm As Integer = 0
        Dim aMul As Integer = 3
        Dim aResult As Integer = 0
        Dim aLen As Integer = 0
        Dim i As Integer = 0
        aResult = 0
        aLen = keyStr.Length
        i = aLen
        While i > 0
            aResult = aResult + Asc(keyStr.Substring(i - 1, 1)) * aMul
            ' 4 − 3 = 1 and 4 − 1 = 3, so the weight alternates.
            aMul = 4 - aMul
            i = i - 1
        End While
        aSumm = aResult Mod 10

        If aSumm = 0 Then Return 0
        Return 10 - aSumm

    End Function

    ''' <summary>
    ''' Strips the six marker characters from a 25-character key, leaving the 19-character serial
    ''' that GenerateSerial produces. A string of any other length is returned unchanged.
    ''' </summary>
    Private Shared Function FormatSerialKey(ByVal KeyStr As String) As String
        Dim aResult As String = ""
        Dim i As Integer = 0

        If KeyStr.Length = validPosition Then
            For i = 0 To KeyStr.Length - 1
                If Not (i = 2 Or i = 6 Or i = 10 Or i = 14 Or i = 18 Or i = 24) Then
                    aResult = aResult & KeyStr.Substring(i, 1)
                End If
            Next

        Else
            aResult = KeyStr
        End If

        Return aResult

    End Function

    Public Shared Property LicenseKey() As String
        Get
            Return m_licenseKey
        End Get
        Set(ByVal value As String)
            m_licenseKey = value
        End Set
    End Property

    Public Shared Property LicenseName() As String
        Get
            Return m_licenseName
        End Get
        Set(ByVal value As String)
            m_licenseName = value
        End Set
    End Property

    Public Shared Property LicenseUser() As String
        Get
            Return m_licenseUsr
        End Get
        Set(ByVal value As String)
            m_licenseUsr = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a full key for the current date. Insertions run in ascending position order, so each
    ''' lands at its final index and shifts only later characters: 19 characters grow to 24, then
    ''' the check character is appended at index 24.
    ''' </summary>
    Private Shared Function MakeValidString(ByVal pType As LicenseTerm) As String
        Dim rStr As String = ""
        Dim sStr As String = ""
        Dim yStr As String = ""

        sStr = GenerateSerial(pType)
        Select Case pType
            Case LicenseTerm.Unknown
                ' The term character is the alphabet character whose index equals the enum value,
                ' 0 to 5.
                sStr = sStr.Insert(KBL, Resources2.GetString(1096).Substring(0, 1))
            Case LicenseTerm.FifteenDays
                sStr = sStr.Insert(KBL, Resources2.GetString(1096).Substring(1, 1))
            Case LicenseTerm.ThirtyDays
                sStr = sStr.Insert(KBL, Resources2.GetString(1096).Substring(2, 1))
            Case LicenseTerm.SixtyDays
                sStr = sStr.Insert(KBL, Resources2.GetString(1096).Substring(3, 1))
            Case LicenseTerm.NinetyDays
                sStr = sStr.Insert(KBL, Resources2.GetString(1096).Substring(4, 1))
            Case LicenseTerm.OneYear
                sStr = sStr.Insert(KBL, Resources2.GetString(1096).Substring(5, 1))
        End Select
        ' Day and month are stored as alphabet indexes day − 1 and month − 1, so the alphabet
        ' needs at least 31 characters. Example: 15 March stores indexes 14 and 2.
        sStr = sStr.Insert(verPosition, Resources2.GetString(1096).Substring(Date.Now.Day - 1, 1))
        sStr = sStr.Insert(monthPosition, Resources2.GetString(1096).Substring(Date.Now.Month - 1, 1))
        yStr = MakeYearNumber(Date.Now.Year)
        ' The two digits of the two-digit year are stored as separate indexes. For 2024, yStr is
        ' "24", giving indexes 2 and 4.
        sStr = sStr.Insert(yearPosition, Resources2.GetString(1096).Substring(CInt(Val(yStr.Substring(0, 1))), 1))
        sStr = sStr.Insert(mPosition, Resources2.GetString(1096).Substring(CInt(Val(yStr.Substring(1, 1))), 1))
        ' The check character covers all 24 preceding characters, which is what ValidateSerial
        ' recomputes from the first 24.
        sStr = sStr.Insert(MAX_VAL_DAY, Resources2.GetString(1096).Substring(calcMod(sStr), 1))
        rStr = sStr

        Return rStr

    End Function

    ''' <summary>
    ''' Returns True only for a 25-character key whose check character, term character and rebuilt
    ''' serial all match; only then are licType and licTrialOut set. licDays may already have
    ''' changed on a failing key. Any other length falls through and returns False.
    ''' </summary>
    Private Shared Function ValidateSerial(ByVal keyStr As String, ByRef licType As LicenseTerm, _
        ByRef licTrialOut As Boolean, ByRef licDays As Integer) As Boolean
        Dim licValidDate As Date
        Dim lDay As Integer = 0
        Dim lMonth As Integer = 0
        Dim lYear As Integer = 0
        Dim lType As LicenseTerm = LicenseTerm.Unknown
        Dim lIsTrial As Boolean = False
        Dim lisValid As Boolean = False
        Dim lValid As Boolean = False

        licType = LicenseTerm.Unknown
        licTrialOut = False
        licDays = 0
        If keyStr.Length = validPosition Then
            If keyStr.Substring(MAX_VAL_DAY, 1) <> Resources2.GetString(1096).Substring(calcMod(keyStr.Substring(0, keyStr.Length - 1)), 1) Then Return False

            Dim lck As String = keyStr.Substring(KBL, 1)
            If lck = Resources2.GetString(1096).Substring(0, 1) Then
                lType = LicenseTerm.Unknown
            ElseIf lck = Resources2.GetString(1096).Substring(1, 1) Then
                lType = LicenseTerm.FifteenDays
            ElseIf lck = Resources2.GetString(1096).Substring(2, 1) Then
                lType = LicenseTerm.ThirtyDays
            ElseIf lck = Resources2.GetString(1096).Substring(3, 1) Then
                lType = LicenseTerm.SixtyDays
            ElseIf lck = Resources2.GetString(1096).Substring(4, 1) Then
                lType = LicenseTerm.NinetyDays
            ElseIf lck = Resources2.GetString(1096).Substring(5, 1) Then
                lType = LicenseTerm.OneYear
            Else
                Return False
            End If

            ' IndexOf gives −1 for a character outside the alphabet, so a bad day or month becomes
            ' 0 and fails the range checks below.
            lDay = Resources2.GetString(1096).IndexOf(keyStr.Substring(6, 1)) + 1
            lMonth = Resources2.GetString(1096).IndexOf(keyStr.Substring(10, 1)) + 1
            ' The two year indexes are joined as text and added to 2000. Indexes 2 and 4 give
            ' "24", so 2024.
            lYear = MakeYear(CStr(Resources2.GetString(1096).IndexOf(keyStr.Substring(14, 1))) & CStr(Resources2.GetString(1096).IndexOf(keyStr.Substring(18, 1))))

            If (lDay < 1) Or (lDay > 31) Then Return False
            If (lMonth < 1) Or (lMonth > 12) Then Return False
            ' DateSerial rolls an impossible day into the next month rather than failing, so 31
            ' February lands in early March.
            licValidDate = DateSerial(lYear, lMonth, lDay)
            Select Case lType

                ' licDays first holds the days elapsed since the issue date. If that exceeds the
                ' term, lisValid becomes True, meaning the term has run out, and licDays keeps the
                ' elapsed count. Otherwise licDays becomes the days left. Example: a thirty-day
                ' key issued 10 days ago leaves licDays = 20.
                Case LicenseTerm.FifteenDays
                    licDays = CInt(DateDiff(DateInterval.Day, licValidDate, Date.Now))
                    If licDays > 15 Then lisValid = True Else licDays = 15 - licDays
                Case LicenseTerm.ThirtyDays
                    licDays = CInt(DateDiff(DateInterval.Day, licValidDate, Date.Now))
                    If licDays > 30 Then lisValid = True Else licDays = 30 - licDays
                Case LicenseTerm.SixtyDays
                    licDays = CInt(DateDiff(DateInterval.Day, licValidDate, Date.Now))
                    If licDays > 60 Then lisValid = True Else licDays = 60 - licDays
                Case LicenseTerm.NinetyDays
                    licDays = CInt(DateDiff(DateInterval.Day, licValidDate, Date.Now))
                    If licDays > 90 Then lisValid = True Else licDays = 90 - licDays
                Case LicenseTerm.OneYear
                    licDays = CInt(DateDiff(DateInterval.Day, licValidDate, Date.Now))
                    If licDays > 366 Then lisValid = True Else licDays = 366 - licDays
                ' Unknown has no time limit: licDays becomes −1 and the key never counts as run
                ' out.
                Case Else
                    licDays = -1
                    lisValid = False
            End Select
            ' The final proof is that the hash rebuilt for the decoded term equals the key with
            ' its markers removed. For Unknown this includes the user name.
            If GenerateSerial(lType) = FormatSerialKey(keyStr) Then
                licType = lType
                licTrialOut = lisValid
                Return True

            End If
            Return False

        End If

        Return lValid

    End Function

    Private Shared Function MakeYear(ByVal someStr As String) As Integer
        ' Val reads the leading digits of the joined text, so an empty or non-numeric string
        ' yields 2000.
        Return CInt(Val(someStr) + 2000)

    End Function

    Private Shared Function MakeYearNumber(ByVal nYear As Integer) As String
        ' The year modulo 100, prefixed with resource 1170 when it has one digit. MakeValidString
        ' reads its two characters separately with Val.
        Dim tmpStr As String = (nYear Mod 100).ToString
        If tmpStr.Length = 1 Then tmpStr = Resources2.GetString(1170) + tmpStr
        Return tmpStr

    End Function

    ''' <summary>
    ''' Runs the license check unless an earlier call already showed a message. A valid Unknown or
    ''' OneYear key that has not run out shows nothing and leaves m_ProtectionStatus False, so later
    ''' calls repeat the check. Every other outcome shows the dialog with a message and sets the
    ''' flag.
    ''' </summary>
    Friend Shared Sub EnsureLicensed()
        Dim aRegKey As RegistryKey = Nothing
        Dim nFrm As AboutDialog = Nothing
        Dim licenseType As LicenseTerm = LicenseTerm.Unknown
        Dim licenseValid As Boolean = False
        Dim licenseDays As Integer = 0
        Dim licenseMsg As String = ""

        Try

            If m_ProtectionStatus Then Exit Try

            ' The registry is read only when all three values are empty, so values set through the
            ' properties take precedence. Missing registry values read as empty strings.
            If (m_licenseName.Length = 0) And (m_licenseUsr.Length = 0) And (m_licenseKey.Length = 0) Then

                aRegKey = Registry.CurrentUser.OpenSubKey(Resources2.GetString(1173), False)
                If Not aRegKey Is Nothing Then
                    m_licenseName = aRegKey.GetValue(Resources2.GetString(1234), "").ToString
                    m_licenseUsr = aRegKey.GetValue(Resources2.GetString(1257), "").ToString
                    m_licenseKey = aRegKey.GetValue(Resources2.GetString(1280), "").ToString
                End If
            End If

            ' If any of the three is still empty, no validation is attempted. This also keeps
            ' GenerateSerial from throwing for an empty name or user.
            If (m_licenseName.Length = 0) Or (m_licenseUsr.Length = 0) Or (m_licenseKey.Length = 0) Then
                nFrm = New AboutDialog
                nFrm.LabMessage.Text = Resources2.GetString(1301)
                nFrm.ShowDialog()
                m_ProtectionStatus = True
                Exit Try
            End If

            If ValidateSerial(m_licenseKey, licenseType, licenseValid, licenseDays) Then

                ' licenseValid receives ValidateSerial's licTrialOut, which is True when the term
                ' has run out.
                If licenseValid Then

                    nFrm = New AboutDialog
                    nFrm.LabMessage.Text = Resources2.GetString(1360)
                    nFrm.ShowDialog()
                    m_ProtectionStatus = True

                Else

                    If licenseType <> LicenseTerm.Unknown Then
                        If licenseType <> LicenseTerm.OneYear Then
                            nFrm = New AboutDialog
                            ' The remaining day count is placed between two resource strings.
                            nFrm.LabMessage.Text = Resources2.GetString(1403) & licenseDays.ToString & Resources2.GetString(1460)
                            nFrm.ShowDialog()
                            m_ProtectionStatus = True
                        End If
                    End If

                End If

            Else

                nFrm = New AboutDialog
                nFrm.LabMessage.Text = Resources2.GetString(1301)
                nFrm.ShowDialog()
                m_ProtectionStatus = True
            End If
        Catch ex As Exception
            ' Any failure, including GenerateSerial's exceptions for empty resources, clears the
            ' flag. It is rethrown with the same message and the original as inner exception.
            m_ProtectionStatus = False
            Throw New Exception(ex.Message, ex)
        Finally
            ' The registry key is closed on every path, including each Exit Try.
            If aRegKey IsNot Nothing Then
                aRegKey.Close()
                aRegKey = Nothing
            End If
            nFrm = Nothing
        End Try

    End Sub

End Class
End Namespace
