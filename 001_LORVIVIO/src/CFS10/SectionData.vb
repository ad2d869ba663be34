' Holds the input description of one cross-section: revision and naming text, material grades, the
' geometry of the shape and connection data. The revision, description, project and material
' fields are read-only to callers and set by assembly code through Friend fields. The strengths,
' the cold work flag, the shape type, the dimensions, the angles and the connection values are
' read-write. Nothing here checks ranges or derives one value from another.
Imports System.Runtime.InteropServices
Namespace CFS10


''' <summary>
''' Defaults give Fy and Fu 50 each and the two angles one degree in radians. RevDate is the minimum
''' Date, and everything else is 0, False, Nothing or the enum's zero value.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E769309"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class SectionData
    Implements ISectionData

    'General

    Friend fRevDate As Date                                                     'revenent date
    Public ReadOnly Property RevDate() As Date Implements ISectionData.RevDate
        Get
            Return Me.fRevDate
        End Get
    End Property


    Friend fRevUser As String                                                   'revision user
    Public ReadOnly Property RevUser() As String Implements ISectionData.RevUser
        Get
            Return Me.fRevUser
        End Get
    End Property


    Friend fDescription As String                                               'cross-section description
    Public ReadOnly Property Description() As String Implements ISectionData.Description
        Get
            Return Me.fDescription
        End Get
    End Property


    Friend fProject As String                                                   'project name
    Public ReadOnly Property Project() As String Implements ISectionData.Project
        Get
            Return Me.fProject
        End Get
    End Property

    'Material

    Friend fMaterial As String                                                  'cross-section material
    Public ReadOnly Property Material() As String Implements ISectionData.Material
        Get
            Return Me.fMaterial
        End Get
    End Property

    ''' <summary>
    ''' Fy and Fu share the same default of 50, so an instance whose Fu is never set has a tensile
    ''' value equal to its yield value.
    ''' </summary>
    Friend fFy As Single = 50                                                   'grade yield stress
    Public Property Fy() As Single Implements ISectionData.Fy
        Get
            Return Me.fFy
        End Get
        Set(ByVal value As Single)
            Me.fFy = value
        End Set
    End Property

    Friend fFu As Single = 50                                                   'grade tensile ultimate resistance
    Public Property Fu() As Single Implements ISectionData.Fu
        Get
            Return Me.fFu
        End Get
        Set(ByVal value As Single)
            Me.fFu = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; nothing in this class changes Fy when it is True.
    ''' </summary>
    Friend fColdWork As Boolean                                                 'indicate if cold working is prensent
    Public Property ColdWork() As Boolean Implements ISectionData.ColdWork
        Get
            Return Me.fColdWork
        End Get
        Set(ByVal value As Boolean)
            Me.fColdWork = value
        End Set
    End Property

    'Geometry

    Friend fSctType As SectionType
    Public Property SectionType() As SectionType Implements ISectionData.SectionType
        Get
            Return Me.fSctType
        End Get
        Set(ByVal value As SectionType)
            Me.fSctType = value
        End Set
    End Property


    ''' <summary>
    ''' Thickness, Radius, Depth, Flange and Lip are plain numbers with no unit conversion or check;
    ''' they share whatever unit the caller uses.
    ''' </summary>
    Friend fThickness As Single                                                'element thickness
    Public Property Thickness() As Single Implements ISectionData.Thickness
        Get
            Return Me.fThickness
        End Get
        Set(ByVal value As Single)
            Me.fThickness = value
        End Set
    End Property


    Friend fRadius As Single                                                   'element bend radius
    Public Property Radius() As Single Implements ISectionData.Radius
        Get
            Return Me.fRadius
        End Get
        Set(ByVal value As Single)
            Me.fRadius = value
        End Set
    End Property


    Friend fDepth As Single                                                    'element depth
    Public Property Depth() As Single Implements ISectionData.Depth
        Get
            Return Me.fDepth
        End Get
        Set(ByVal value As Single)
            Me.fDepth = value
        End Set
    End Property


    Friend fFlange As Single                                                   'flange width
    Public Property Flange() As Single Implements ISectionData.Flange
        Get
            Return Me.fFlange
        End Get
        Set(ByVal value As Single)
            Me.fFlange = value
        End Set
    End Property


    Friend fLip As Single                                                     'lip length
    Public Property Lip() As Single Implements ISectionData.Lip
        Get
            Return Me.fLip
        End Get
        Set(ByVal value As Single)
            Me.fLip = value
        End Set
    End Property

    ''' <summary>
    ''' The initializer converts 1 degree to radians, 1 × π / 180 ≈ 0.017453, and stores it as a
    ''' Single. The setter does no conversion, so a value given in degrees would be stored unchanged
    ''' beside that radian default.
    ''' </summary>
    Friend fWebAngle As Single = 1 * Math.PI / 180                                              'return angle of web
    Public Property WebAngle() As Single Implements ISectionData.WebAngle
        Get
            Return Me.fWebAngle
        End Get
        Set(ByVal value As Single)
            Me.fWebAngle = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same one-degree default in radians as WebAngle, but is held separately, so the lip
    ''' and web angles can differ.
    ''' </summary>
    Friend fLipAngle As Single = 1 * Math.PI / 180                                            'return angle of lip
    Public Property LipAngle() As Single Implements ISectionData.LipAngle
        Get
            Return Me.fLipAngle
        End Get
        Set(ByVal value As Single)
            Me.fLipAngle = value
        End Set
    End Property

    'Connections

    Friend fConnSpacing As Single                                               'spacing between connections
    ''' <summary>
    ''' ConnSpacing and NetRatio start at 0 and are stored without checks; no range is enforced on
    ''' NetRatio.
    ''' </summary>
    Public Property ConnSpacing() As Single Implements ISectionData.ConnSpacing
        Get
            Return Me.fConnSpacing
        End Get
        Set(ByVal value As Single)
            Me.fConnSpacing = value
        End Set
    End Property

    Friend fNetRatio As Single                                                  'transverse net ratio
    Public Property NetRatio() As Single Implements ISectionData.NetRatio
        Get
            Return Me.fNetRatio
        End Get
        Set(ByVal value As Single)
            Me.fNetRatio = value
        End Set
    End Property


End Class
End Namespace
