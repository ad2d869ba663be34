' Stand-in for the Sentinel UltraPro dongle client object (ProgId Sentinel.UltraPro) that the
' library's CFS.InitializeLicense creates and CFSBase.CheckSentinelPro queries. There is no
' dongle here: every query fails with a non-zero response code and returns no data.
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("Sentinel.UltraPro")>
Public Class UltraPro
    ''' <summary>
    ''' Response code of a query when no dongle answers.
    ''' </summary>
    Public Const NO_DONGLE As Integer = 3

    Public Function SFNTsntlQueryLicenseSimple(ByVal Cell As Integer, ByVal QueryData As Byte(),
                                               ByVal ResponseData As Byte(), ByVal Response32 As Integer,
                                               ByVal QueryLength As Integer) As Integer
        Return NO_DONGLE
    End Function
End Class
