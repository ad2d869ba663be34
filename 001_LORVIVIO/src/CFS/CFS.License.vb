Imports Microsoft.Win32

Namespace CFS
''' <summary>
''' Licence members of the CFS module. A licence is one of: a sub-licence (the calling program's
''' company, CFSBase.CheckSubLicense), a standalone licence of calculation units kept in the
''' registry heading key, or a network licence on a Sentinel UltraPro dongle (server and code in
''' the same key, read by CFSBase.GetSentinelServer). Without one, every calculation refuses.
''' </summary>
Partial Module CFS
    Public Enum LicenseTypes As Byte
        None
        Sublicense
        Standalone
        Network
    End Enum

    Public intLicenseType As LicenseTypes
    Public strComputerCode As String = String.Empty 'fingerprint of this computer (GetComputerCode)
    Public strSentinelServer As String = String.Empty 'computer that holds the network dongle
    Public lngLicenseCode As Long 'network licence code
    Public objUltraPro As Object 'Sentinel UltraPro client, late-bound

    ''' <summary>
    ''' Query/response pairs (hex text) programmed into the vendor's dongles. They are the vendor's
    ''' hidden values and not part of this source, so the tables are empty and no dongle answer
    ''' can be checked.
    ''' </summary>
    Public QUERY_SP_STANDARD_SHORTLICENSE() As String = {}
    Public RESPONSE_SP_STANDARD_SHORTLICENSE() As String = {}

    ''' <summary>
    ''' The vendor's RSA public key (XML) that signs standalone licences. Not part of this source:
    ''' empty, so no standalone licence verifies.
    ''' </summary>
    Private Const VENDOR_PUBLIC_KEY As String = ""
    Private Const SENTINEL_PROGID As String = "Sentinel.UltraPro"
    Private Const LICENSE_KEY As String = "Software\LORVIVIO Software, Inc.\CFS\Heading"

    ''' <summary>
    ''' Polynomial string hash: h = h*k + code of each character, kept to 32 bits.
    ''' </summary>
    Public Function HashValue(ByVal strText As String, ByVal k As Integer) As Integer
        Dim h As Long = 0
        For Each c As Char In strText
            h = (h * k + AscW(c)) And &HFFFFFFFFL
        Next
        If h > Integer.MaxValue Then h -= &H100000000L
        Return CInt(h)
    End Function

    ''' <summary>
    ''' Fingerprint of this computer: the hash of its name, processor count and platform as 8 hex
    ''' digits.
    ''' </summary>
    Public Function GetComputerCode() As String
        Return Hex(HashValue(Environment.MachineName & "|" & Environment.ProcessorCount & "|" &
                             Environment.OSVersion.Platform.ToString(), 31)).PadLeft(8, "0"c)
    End Function

    ''' <summary>
    ''' True when a standalone licence for this computer is in the registry with at least
    ''' intUnits units left. Its values are Units10 (units bought), Used10 (units used) and Sign10,
    ''' the vendor's signature of the computer code and Units10.
    ''' </summary>
    Public Function CheckLicenseUnits(ByVal intUnits As Short) As Boolean
        Dim strUnits As String, strSign As String, dblUsed As Double
        Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(LICENSE_KEY)
        If rk Is Nothing Then Return False
        strUnits = rk.GetValue("Units10", "")
        strSign = rk.GetValue("Sign10", "")
        dblUsed = Val(rk.GetValue("Used10", "0"))
        rk.Close()
        If strUnits.Length = 0 OrElse Not LicenseSigned(strComputerCode & "|" & strUnits, strSign) Then Return False
        Return Val(strUnits) - dblUsed >= intUnits
    End Function

    Private Function LicenseSigned(ByVal strText As String, ByVal strSign As String) As Boolean
        If VENDOR_PUBLIC_KEY.Length = 0 Or strSign.Length = 0 Then Return False
        Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider
            rsa.FromXmlString(VENDOR_PUBLIC_KEY)
            Return rsa.VerifyData(System.Text.Encoding.ASCII.GetBytes(strText), "SHA256", HexToByteArray(strSign))
        End Using
    End Function

    ''' <summary>
    ''' Takes intUnits units for a calculation. A sub-licence and a network licence are not
    ''' counted; a standalone licence must have the units left and records them as used; with no
    ''' licence the answer is False.
    ''' </summary>
    Public Function DeductLicenseUnits(ByVal intUnits As Short) As Boolean
        Select Case intLicenseType
            Case LicenseTypes.Sublicense, LicenseTypes.Network
                Return True
            Case LicenseTypes.Standalone
                If Not CheckLicenseUnits(intUnits) Then Return False
                Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(LICENSE_KEY, True)
                rk.SetValue("Used10", CStr(Val(rk.GetValue("Used10", "0")) + intUnits))
                rk.Close()
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Re-checks the licence found at start: the standalone licence must still verify, and with
    ''' blnQuery a network dongle must still answer.
    ''' </summary>
    Public Function CheckLicense(ByVal blnQuery As Boolean) As Boolean
        Select Case intLicenseType
            Case LicenseTypes.Sublicense
                Return True
            Case LicenseTypes.Standalone
                Return CheckLicenseUnits(0)
            Case LicenseTypes.Network
                Return Not blnQuery OrElse CFSBase.CheckSentinelPro()
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Looks for the network licence: the server and code set up in the registry, the Sentinel
    ''' client object, and a dongle that answers a query from the table. On success the licence
    ''' type becomes Network. blnMessages shows why it failed.
    ''' </summary>
    Public Function InitializeLicense(ByVal blnMessages As Boolean) As Boolean
        Dim strMsg As String
        objUltraPro = Nothing
        If strSentinelServer.Length = 0 Or lngLicenseCode = 0 Then
            strMsg = "No network license is set up on this computer."
        Else
            Try
                objUltraPro = CreateObject(SENTINEL_PROGID)
            Catch ex As Exception
                objUltraPro = Nothing
            End Try
            If objUltraPro Is Nothing Then
                strMsg = "The Sentinel client is not installed."
            ElseIf UBound(QUERY_SP_STANDARD_SHORTLICENSE) >= 0 AndAlso CFSBase.CheckSentinelPro() Then
                intLicenseType = LicenseTypes.Network
                Return True
            Else
                objUltraPro = Nothing
                strMsg = "No network license found on " & strSentinelServer & "."
            End If
        End If
        If blnMessages Then MsgBox(strMsg, MsgBoxStyle.Information)
        Return False
    End Function

    Public Function HexToByteArray(ByVal strHex As String) As Byte()
        Dim b(Len(strHex) \ 2 - 1) As Byte
        For i As Integer = 0 To UBound(b)
            b(i) = Convert.ToByte(Mid(strHex, 2 * i + 1, 2), 16)
        Next
        Return b
    End Function

    ''' <summary>
    ''' Upper-case hex text of the bytes, cut to nHexChars characters.
    ''' </summary>
    Public Function ByteArrayToHex(ByVal b() As Byte, ByVal nHexChars As Integer) As String
        Dim sb As New System.Text.StringBuilder
        For Each x As Byte In b
            sb.Append(x.ToString("X2"))
        Next
        Return Left(sb.ToString(), nHexChars)
    End Function
End Module
End Namespace
