Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    ''' <summary>
    ''' GrossProperties, NetProperties and EffectiveProperties all return this one contract. Any
    ''' member added here must be implemented for all three results.
    ''' </summary>
    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E76930A")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISectionProperties
        ''' <summary>
        ''' Every member is a read-only Single, so values carry roughly seven significant digits.
        ''' Because the interface is exposed to COM through IDispatch, late-bound callers look up
        ''' each property by name at run time, so renaming or removing one breaks them without any
        ''' compile error.
        ''' </summary>
        ReadOnly Property Area As Single
        ReadOnly Property Ix As Single
        ReadOnly Property Sxt As Single
        ReadOnly Property Sxb As Single
        ReadOnly Property Rx As Single
        ReadOnly Property Yt As Single
        ReadOnly Property Yb As Single
        ReadOnly Property Iy As Single
        ReadOnly Property Syr As Single
        ReadOnly Property Syl As Single
        ReadOnly Property Ry As Single
        ReadOnly Property Xr As Single
        ReadOnly Property Xl As Single
        ReadOnly Property Ixy As Single
        ReadOnly Property Alpha As Single
        ReadOnly Property Xo As Single
        ReadOnly Property Yo As Single
        ''' <summary>
        ''' Visual Basic names are case-insensitive, so jx, jy and J stay distinct only through
        ''' their spelling, and a new member named j would collide with J.
        ''' </summary>
        ReadOnly Property jx As Single
        ReadOnly Property jy As Single
        ReadOnly Property Cw As Single
        ReadOnly Property J As Single
        ReadOnly Property Ic As Single
        ReadOnly Property Io As Single
        ReadOnly Property Rc As Single
        ReadOnly Property Ro As Single
        ReadOnly Property Trace As String
    End Interface

#End Region
End Namespace
