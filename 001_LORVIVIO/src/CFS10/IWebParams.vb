' Holds web check inputs as read/write COM properties. Unlike the other inputs, Dir is a plain
' Short rather than an enumeration, so the type accepts any Short value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769314")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IWebParams
        Property Dir As Short
        Property P As Single
        Property M As Single
        Property N As Single
        Property Lend As Single
        Property Lload As Single
        Property Spec As Specification
        Property Fastened As Boolean
    End Interface

#End Region
End Namespace
