' Declares the late-bound IDispatch COM interface through which clients load or define a section,
' read its data and its gross, net or effective properties, and run strength, member and web
' checks. Callers resolve these members by name at run time.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "
    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769301")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ICalculation
        ''' <summary>
        ''' When a caller omits them, Fy and Fu default to 0 and ColdWork defaults to False.
        ''' </summary>
        Sub LoadSection(ByVal Filename As String, Optional Fy As Single = 0, Optional Fu As Single = 0, Optional ColdWork As Boolean = False)
        Sub DefineSection(ByVal SctData As SectionData)
        Function SectionData() As SectionData
        Function GrossProperties() As SectionProperties
        Function NetProperties() As SectionProperties
        Function EffectiveProperties(ByVal Forces As SectionForces, ByVal Spec As Specification) As SectionProperties
        Function Strength(ByVal Spec As Specification) As SectionStrength
        Function MemberCheck(ByVal Params As MemberParams, ByVal Forces As SectionForces, Optional FixCG As Boolean = False) As MemberUnityCheck
        Function WebCheck(ByVal Params As WebParams) As WebUnityCheck
    End Interface
#End Region
End Namespace
