' Returns web check results as read-only COM properties: three Single values, a NoteFlags bit set
' that may hold several notes at once, and a Trace string.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769316")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IWebUnityCheck
        ReadOnly Property P As Single
        ReadOnly Property M As Single
        ReadOnly Property PM As Single
        ReadOnly Property Flags As NoteFlags
        ReadOnly Property Trace As String
    End Interface

#End Region
End Namespace
