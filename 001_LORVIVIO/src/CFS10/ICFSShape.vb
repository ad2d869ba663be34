' Describes section geometry for .NET callers only, since every interface here is
' ComVisible(False). A shape holds outlines, each outline holds arcs, and each arc has start, end
' and centre points plus a sweep angle. Nothing here ties SideCount or OutlineParts to the number
' of items enumerated.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(False)>
    Public Interface ISimpleOutline
        Property SideCount As Integer
        Property Sides As IEnumerable(Of ISimpleArc2D)
    End Interface

    <ComVisible(False)>
    Public Interface ISimpleArc2D
        Property StartPoint As ISimplePoint
        Property EndPoint As ISimplePoint
        Property CenterPoint As ISimplePoint
        Property SweepAngle As Single
    End Interface

    <ComVisible(False)>
    Public Interface ISimplePoint
        Property X As Double
        Property Y As Double
    End Interface

    <ComVisible(False)>
    Public Interface ICFSShape
        Property OutlineParts As Integer
        Property Outlines As IEnumerable(Of ISimpleOutline)
    End Interface

#End Region
End Namespace
