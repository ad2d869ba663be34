' Carries seven read/write Single load effects through COM for the SectionForces arguments of
' ICalculation.EffectiveProperties and MemberCheck.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E76930C")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISectionForces
        Property P As Single
        Property Mx As Single
        Property My As Single
        Property Vy As Single
        Property Vx As Single
        Property Dy As Single
        Property Dx As Single
    End Interface

#End Region
End Namespace
