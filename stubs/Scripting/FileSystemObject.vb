' Stand-in for the Windows COM class Scripting.FileSystemObject (scrrun.dll): only GetDrive and
' Drive.SerialNumber, which the library's CFSBase.GetSentinelServer calls. Under Mono,
' CreateObject("Scripting.FileSystemObject") finds this class by its ProgId in the program's folder.
Imports System.Runtime.InteropServices

<ComVisible(True), ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    ''' <summary>
    ''' The drive of a drive letter. Outside Windows there are no drive letters: every spec names
    ''' the root file system.
    ''' </summary>
    Public Function GetDrive(ByVal DriveSpec As String) As Drive
        Return New Drive()
    End Function
End Class
