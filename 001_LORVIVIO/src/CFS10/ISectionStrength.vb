Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "
    ''' <summary>
    ''' This is the read-only result of Strength for one Specification. Flags can carry several
    ''' NoteFlags bits at once, so check each bit separately.
    ''' </summary>
    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E76930E")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISectionStrength
        ''' <summary>
        ''' Each value is a read-only Single reached through IDispatch, so late-bound COM clients
        ''' depend on these exact names. Nothing here can be set: callers only read what Strength
        ''' produced.
        ''' </summary>
        ReadOnly Property T As Single
        ReadOnly Property P As Single
        ReadOnly Property Ae As Single
        ReadOnly Property Vy As Single
        ReadOnly Property Vx As Single
        ReadOnly Property Mxp As Single
        ReadOnly Property Ixep As Single
        ReadOnly Property Sxtep As Single
        ReadOnly Property Sxbep As Single
        ReadOnly Property Mxn As Single
        ReadOnly Property Ixen As Single
        ReadOnly Property Sxten As Single
        ReadOnly Property Sxben As Single
        ReadOnly Property Myp As Single
        ReadOnly Property Iyep As Single
        ReadOnly Property Syrep As Single
        ReadOnly Property Sylep As Single
        ReadOnly Property Myn As Single
        ReadOnly Property Iyen As Single
        ReadOnly Property Syren As Single
        ReadOnly Property Sylen As Single
        ''' <summary>
        ''' To test one note, use a bitwise And, as in (Flags And wanted) &lt;&gt; 0. An equality
        ''' test against a single NoteFlags value fails whenever any other bit is also set.
        ''' </summary>
        ReadOnly Property Flags As NoteFlags
        ReadOnly Property Trace As String
    End Interface
#End Region
End Namespace
