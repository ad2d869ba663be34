' Helpers for a structural program: file-name parsing, display text for web codes, licence checks,
' a character-shift cipher, default unit selection and scaling of DSM values. GetSentinelServer
' fills the shared strSentinelServer, User and lngLicenseCode from the registry. The licence
' checks rely on outside helpers and query tables. Encode and Decode are exact inverses when given
' the same key.
Namespace CFS
Module CFSBase
    Public Const READ_REG As Byte = 0
    Public Const WRITE_REG As Byte = 1
    ''' <summary>
    ''' Text after the first "|" is treated as the path, so "x|C:\a\b.dat" gives "b.dat". With no
    ''' "|", InStr returns 0 and Mid starts at 1, so the whole string is used.
    ''' </summary>
    Public Function GetFileName(ByVal strFileName As String) As String
        Dim intOrd As Short
        intOrd = InStr(strFileName, "|")
        GetFileName = System.IO.Path.GetFileName(Mid(strFileName, intOrd + 1))
    End Function
    ''' <summary>
    ''' Uses the same "|" split as GetFileName, but drops the extension.
    ''' </summary>
    Public Function GetFileNameWithoutExtension(ByVal strFileName As String) As String
        Dim intOrd As Short
        intOrd = InStr(strFileName, "|")
        GetFileNameWithoutExtension = System.IO.Path.GetFileNameWithoutExtension(Mid(strFileName, intOrd + 1))
    End Function
    ''' <summary>
    ''' Marks text as a symbol by putting Chr(1) in front of it.
    ''' </summary>
    Public Function Symbol(ByVal A As String) As String
        Return Chr(1) & A
    End Function
    ''' <summary>
    ''' Any code outside 1 to 8, including 0, shows as "NA".
    ''' </summary>
    Public Function DisplayWeb(ByVal bytWeb As Byte) As String
        'none      1
        'single    2
        'double    3
        'nested    4
        'cee       5
        'zee       6
        'hat       7
        'deck      8
        Select Case bytWeb
            Case 1
                DisplayWeb = "None"
            Case 2
                DisplayWeb = "Single"
            Case 3
                DisplayWeb = "Double"
            Case 4
                DisplayWeb = "Nested"
            Case 5
                DisplayWeb = "Cee"
            Case 6
                DisplayWeb = "Zee"
            Case 7
                DisplayWeb = "Hat"
            Case 8
                DisplayWeb = "Deck"
            Case Else
                DisplayWeb = "NA"
        End Select
    End Function
    ''' <summary>
    ''' Compares HashValue of the entry assembly's company name with three accepted values.
    ''' </summary>
    Public Function CheckSubLicense() As Boolean
        Dim intCheck As Integer
        CheckSubLicense = False
        ' If the attribute lookup or the hash fails, control jumps to ErrorHandler with intCheck
        ' still 0. Success also falls through the label, so both paths reach the same comparisons.
        On Error GoTo ErrorHandler
        intCheck = HashValue(CType(System.Reflection.Assembly.GetEntryAssembly.GetCustomAttributes(GetType(System.Reflection.AssemblyCompanyAttribute), _
                     False)(0), System.Reflection.AssemblyCompanyAttribute).Company, 31)
ErrorHandler:
        If intCheck = 497924146 Then
            CheckSubLicense = True
        End If
        If intCheck = 1768413592 Then
            CheckSubLicense = True
        End If
        If intCheck = 302403742 Then
            CheckSubLicense = True
        End If
    End Function
    ''' <summary>
    ''' The shared values are cleared first, so a missing registry key leaves them empty or 0.
    ''' </summary>
    Public Sub GetSentinelServer()
        Dim strCode As String
        Dim lngCode As Long
        Dim lngCheckCode As Integer
        Dim strSystemPath As String
        'initialization
        strSentinelServer = String.Empty
        User.Name = String.Empty
        User.Company = String.Empty
        lngLicenseCode = 0
        'get system path and drive
        strSystemPath = Environment.SystemDirectory
        ' The serial number of the drive holding the system directory is the XOR mask for the
        ' stored code.
        lngCheckCode = CreateObject("Scripting.FileSystemObject").GetDrive(Left(strSystemPath, 1)).SerialNumber
        'get license key from registry
        Dim strKey As String = "Software\LORVIVIO Software, Inc.\CFS\Heading"
        Dim rk As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKey)
        If Not rk Is Nothing Then
            strSentinelServer = rk.GetValue("Server", "")
            User.Name = rk.GetValue("User", "")
            User.Company = rk.GetValue("Hdg1", "")
            strCode = rk.GetValue("Code" & CStr(10), "")
            If strCode.Length > 0 Then
                ' The registry value is hex text, and Val parses it with the "&H" prefix. For
                ' example, "FF" with serial 15 gives 255 Xor 15 = 240.
                lngCode = Val("&H" & strCode) Xor lngCheckCode
                lngLicenseCode = lngCode
            End If
            rk.Close()
        End If
    End Sub
    ''' <summary>
    ''' Returns True only when the call returns 0 and the output, as hex, equals the expected
    ''' response for the chosen pair.
    ''' </summary>
    Public Function CheckSentinelPro() As Boolean
        Dim idx As Integer
        Dim IN_Data() As Byte
        Dim Out_Data(56) As Byte
        Dim IN_Length As Int32
        Dim ResponseCode As Integer
        Dim Buffer As String
        CheckSentinelPro = False
        ' Rnd with a negative argument reseeds from that argument, so the chosen query/response
        ' pair depends on the current time.
        idx = Int(UBound(QUERY_SP_STANDARD_SHORTLICENSE) * Rnd(-CSng(Now.ToOADate())))
        IN_Data = HexToByteArray(QUERY_SP_STANDARD_SHORTLICENSE(idx))
        IN_Length = 458760
        ResponseCode = objUltraPro.SFNTsntlQueryLicenseSimple(IN_Length, IN_Data, _
                    Out_Data, CInt(0), CInt(Len(QUERY_SP_STANDARD_SHORTLICENSE(idx)) \ 2))
        Buffer = ByteArrayToHex(Out_Data, Len(RESPONSE_SP_STANDARD_SHORTLICENSE(idx)))
        If ResponseCode = 0 And Buffer = RESPONSE_SP_STANDARD_SHORTLICENSE(idx) Then
            CheckSentinelPro = True
        End If
        Exit Function
    End Function
    ''' <summary>
    ''' Reverses Encode. Adding SYMBOLRANGE before Mod keeps the result non-negative. For example,
    ''' "b" with key "B" gives (65 - 33 + 90) Mod 90 = 32, plus 33 = "A".
    ''' </summary>
    Public Sub Decode(ByRef sText As String, ByVal sKey As String)
        Const SYMBOLMIN As Short = AscW("!")
        Const SYMBOLRANGE As Short = AscW("z") - SYMBOLMIN + 1
        Dim tchar As Short
        Dim tkey As Short
        Dim lenctr As Short
        Dim keyctr As Short
        keyctr = 1
        For lenctr = 1 To Len(sText)
            tchar = Asc(Mid(sText, lenctr, 1)) - SYMBOLMIN
            tkey = Asc(Mid(sKey, keyctr, 1)) - SYMBOLMIN
            ' Only characters from "!" to "z" (90 symbols) change; all others pass through
            ' unchanged.
            If tchar >= 0 And tchar < SYMBOLRANGE Then
                Mid(sText, lenctr, 1) = Chr(CShort(((tchar - tkey + SYMBOLRANGE) Mod SYMBOLRANGE) + SYMBOLMIN))
            End If
            ' The key advances on every character, even ones left unchanged. It wraps at its end
            ' or at a space, so text after a space in the key is never used.
            keyctr += 1
            If keyctr > Len(sKey) Or Mid(sKey, keyctr, 1) = " " Then
                keyctr = 1
            End If
        Next
    End Sub
    Public Sub Encode(ByRef sText As String, ByVal sKey As String)
        Const SYMBOLMIN As Short = AscW("!")
        Const SYMBOLRANGE As Short = AscW("z") - SYMBOLMIN + 1
        Dim tchar As Short
        Dim tkey As Short
        Dim lenctr As Short
        Dim keyctr As Short
        keyctr = 1
        For lenctr = 1 To Len(sText)
            tchar = Asc(Mid(sText, lenctr, 1)) - SYMBOLMIN
            tkey = Asc(Mid(sKey, keyctr, 1)) - SYMBOLMIN
            If tchar >= 0 And tchar < SYMBOLRANGE Then
                ' For example, "A" with key "B" gives tchar 32 and tkey 33, so (65 Mod 90) + 33 =
                ' 98, which is "b".
                Mid(sText, lenctr, 1) = Chr(CShort(((tchar + tkey) Mod SYMBOLRANGE) + SYMBOLMIN))
            End If
            keyctr += 1
            If keyctr > Len(sKey) Or Mid(sKey, keyctr, 1) = " " Then
                keyctr = 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Derives dependent default unit slots in place from slots 1, 2 and 4 of the array.
    ''' </summary>
    Public Sub DepedentUnits(ByRef DefaultUnitIndexTmp() As Byte)
        Dim shtUnitIndex As Short
        Dim strPrevious As String
        Dim bytLen As Byte
        Dim sngMult As Single
        Dim sngMinDiff As Single
        Dim shtMinIndex As Short
        'foot kip per inch or inch kip per foot
        DefaultUnitIndexTmp(7) = DefaultUnitIndexTmp(1)
        DefaultUnitIndexTmp(8) = DefaultUnitIndexTmp(1)
        DefaultUnitIndexTmp(9) = DefaultUnitIndexTmp(1)
        DefaultUnitIndexTmp(10) = DefaultUnitIndexTmp(1)

        ' Load units are matched by a name prefix of the force unit followed by "/", with a target
        ' multiplier of force multiplier divided by length multiplier.
        strPrevious = untForce(DefaultUnitIndexTmp(4)).Name & "/"
        bytLen = Len(strPrevious)
        sngMult = untForce(DefaultUnitIndexTmp(4)).Mult / untLength(DefaultUnitIndexTmp(2)).Mult
        'look for max similarity
        sngMinDiff = 1.0E+38
        shtMinIndex = 1
        For shtUnitIndex = 1 To UBound(untLoad)
            If untLoad(shtUnitIndex).Mult > 0 Then 'ignore text
                If StrComp(strPrevious, Left(untLoad(shtUnitIndex).Name, bytLen)) = 0 Then
                    ' Closeness is the distance between logarithms, so a unit twice the target
                    ' counts the same as one half the target. The strict "<" keeps the first unit
                    ' on a tie.
                    If Math.Abs(Math.Log(untLoad(shtUnitIndex).Mult) - Math.Log(sngMult)) < sngMinDiff Then
                        sngMinDiff = Math.Abs(Math.Log(untLoad(shtUnitIndex).Mult) - Math.Log(sngMult))
                        shtMinIndex = shtUnitIndex
                    End If
                End If
            End If
        Next
        'assign to closest match
        DefaultUnitIndexTmp(11) = shtMinIndex
    End Sub
    ''' <summary>
    ''' Scales every DSM critical load, moment and shear by Material.Fy(2) / Fy. For example, 50 /
    ''' 55 multiplies each value by about 0.909.
    ''' </summary>
    Public Sub ModifyDSMValues(ByVal Sct As Section, ByVal Fy As Single)
        Dim sngRatio As Single
        sngRatio = Sct.Material.Fy(2) / Fy
        With Sct.DSM
            .Pcrl = .Pcrl * sngRatio
            .Pcrd = .Pcrd * sngRatio
            .Mcrlxp = .Mcrlxp * sngRatio
            .Mcrdxp = .Mcrdxp * sngRatio
            .Mcrlxn = .Mcrlxn * sngRatio
            .Mcrdxn = .Mcrdxn * sngRatio
            .Mcrlyp = .Mcrlyp * sngRatio
            .Mcrdyp = .Mcrdyp * sngRatio
            .Mcrlyn = .Mcrlyn * sngRatio
            .Mcrdyn = .Mcrdyn * sngRatio
            .Vcry = .Vcry * sngRatio
            .Vcrx = .Vcrx * sngRatio
        End With
    End Sub
End Module
End Namespace
