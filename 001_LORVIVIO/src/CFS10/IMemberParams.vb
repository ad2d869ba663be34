' Declares the IDispatch COM interface for member design inputs, all of them read/write. It holds
' Single lengths, factors, eccentricities and limits, the braced flange as a Flange and the design
' code as a Specification.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769310")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface IMemberParams
        Property KxLx As Single
        Property KyLy As Single
        Property KtLt As Single
        Property Cbx As Single
        Property Cby As Single
        Property Cmx As Single
        Property Cmy As Single
        ''' <summary>
        ''' Flange values run from None = 0 to Right = 4.
        ''' </summary>
        Property BracedFlange As Flange
        Property R As Single
        Property Kf As Single
        Property Lm As Single
        Property ex As Single
        Property ey As Single
        Property Spec As Specification
        Property MxMax As Single
        Property MyMax As Single
        Property DyMax As Single
        Property DxMax As Single
    End Interface

#End Region
End Namespace
