' Stand-in for the Drive object of the Windows COM class Scripting.FileSystemObject: only
' SerialNumber.
Imports System.Runtime.InteropServices

<ComVisible(True)>
Public Class Drive
    ''' <summary>
    ''' 32-bit serial of the root file system's installation, taken from the first 8 hex digits
    ''' of the machine id (/etc/machine-id, else /var/lib/dbus/machine-id); 0 when there is none.
    ''' </summary>
    Public ReadOnly Property SerialNumber As Integer
        Get
            For Each strFile As String In {"/etc/machine-id", "/var/lib/dbus/machine-id"}
                If IO.File.Exists(strFile) Then
                    Dim strId As String = IO.File.ReadAllText(strFile).Trim()
                    If strId.Length >= 8 Then Return Convert.ToInt32(strId.Substring(0, 8), 16)
                End If
            Next
            Return 0
        End Get
    End Property
End Class
