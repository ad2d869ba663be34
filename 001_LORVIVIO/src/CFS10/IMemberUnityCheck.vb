' Exposes member check results to COM clients as read-only Singles named after the forces in
' ISectionForces, plus combined terms. It also carries a NoteFlags set and a Trace string.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769312")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IMemberUnityCheck
        ReadOnly Property P As Single
        ReadOnly Property Mx As Single
        ReadOnly Property My As Single
        ReadOnly Property Vy As Single
        ReadOnly Property Vx As Single
        ReadOnly Property PMxMy1 As Single
        ReadOnly Property PMxMy2 As Single
        ReadOnly Property MxVy As Single
        ReadOnly Property MyVx As Single
        ReadOnly Property Dy As Single
        ReadOnly Property Dx As Single
        ''' <summary>
        ''' Several notes can be set at once, so test each one with And, for example (Flags And
        ''' NoteFlags.SlenderColumn) &lt;&gt; 0.
        ''' </summary>
        ReadOnly Property Flags As NoteFlags
        ReadOnly Property Trace As String
    End Interface

#End Region
End Namespace
