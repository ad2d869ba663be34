' Declares the COM view of a section's data. The revision date and user, description, project and
' material are read-only. The strengths, cold-work switch, shape type and dimensions can be set by
' the caller.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Interfaces "

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769308")>
    <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface ISectionData
        ReadOnly Property RevDate As Date
        ReadOnly Property RevUser As String
        ReadOnly Property Description As String
        ReadOnly Property Project As String
        ReadOnly Property Material As String
        Property Fy As Single
        Property Fu As Single
        Property ColdWork As Boolean
        Property SectionType As SectionType
        Property Thickness As Single
        Property Radius As Single
        Property Depth As Single
        Property Flange As Single
        Property Lip As Single
        Property WebAngle As Single
        Property LipAngle As Single
        Property ConnSpacing As Single
        Property NetRatio As Single
    End Interface

#End Region
End Namespace
