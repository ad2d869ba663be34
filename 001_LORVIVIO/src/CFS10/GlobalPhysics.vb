' Carries the inputs and outputs of member and web checks across a COM boundary. MemberParams and
' WebParams are read-write parameter sets that a caller fills before a check. MemberUnityCheck and
' WebUnityCheck expose results through read-only properties, so only code in this assembly can
' fill them, by writing their Friend fields directly. Each class pairs one Friend backing field
' with one interface property, and fields without an initializer start at zero, False or Nothing.
' Because the classes use ClassInterfaceType.None, COM clients reach members only through the
' I-prefixed interfaces, and the fixed Guid values identify the classes to registered clients.
Imports System.Runtime.InteropServices
Namespace CFS10

''' <summary>
''' A new instance has the effective lengths, R, Kf, Lm, eccentricities, max forces and BracedFlange
''' at zero, and Spec at the enum's zero value; the four C ratios are the only fields that start at
''' 1.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E769311"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class MemberParams
    Implements IMemberParams


    'base data
    Friend fKxLx As Single                                                      'effective length along X
    Public Property KxLx() As Single Implements IMemberParams.KxLx
        Get
            Return Me.fKxLx
        End Get
        Set(ByVal value As Single)
            Me.fKxLx = value
        End Set
    End Property

    Friend fKyLy As Single                                                      'effective length along Y
    Public Property KyLy() As Single Implements IMemberParams.KyLy
        Get
            Return Me.fKyLy
        End Get
        Set(ByVal value As Single)
            Me.fKyLy = value
        End Set
    End Property

    Friend fKtLt As Single                                                      'effective length along Z
    Public Property KtLt() As Single Implements IMemberParams.KtLt
        Get
            Return Me.fKtLt
        End Get
        Set(ByVal value As Single)
            Me.fKtLt = value
        End Set
    End Property


    ''' <summary>
    ''' Starts at 1, so a check run without setting Cbx or Cby uses a ratio of 1 rather than 0.
    ''' </summary>
    Friend fCbx As Single = 1                                                   'moment ratio for LTB  along X
    Public Property Cbx() As Single Implements IMemberParams.Cbx
        Get
            Return Me.fCbx
        End Get
        Set(ByVal value As Single)
            Me.fCbx = value
        End Set
    End Property

    Friend fCby As Single = 1                                                   'moment ratio for LTB along Y
    Public Property Cby() As Single Implements IMemberParams.Cby
        Get
            Return Me.fCby
        End Get
        Set(ByVal value As Single)
            Me.fCby = value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to 1 like Cbx; a caller that never sets it gets that value, not zero.
    ''' </summary>
    Friend fCmx As Single = 1                                                  'moment ratio for beam-columns along X
    Public Property Cmx() As Single Implements IMemberParams.Cmx
        Get
            Return Me.fCmx
        End Get
        Set(ByVal value As Single)
            Me.fCmx = value
        End Set
    End Property

    Friend fCmy As Single = 1                                                  'moment ratio for beam-columns along Y
    Public Property Cmy() As Single Implements IMemberParams.Cmy
        Get
            Return Me.fCmy
        End Get
        Set(ByVal value As Single)
            Me.fCmy = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as Int16 while the property is typed Flange, so the getter and setter convert between
    ''' them. The Flange values used must fit a 16-bit signed range, and a new instance reads as the
    ''' Flange member whose value is 0.
    ''' </summary>
    Friend fBracedFlange As Int16                                                'indicate braced flange
    Public Property BracedFlange() As Flange Implements IMemberParams.BracedFlange
        Get
            Return Me.fBracedFlange
        End Get
        Set(ByVal value As Flange)
            Me.fBracedFlange = value
        End Set
    End Property

    Friend fR As Single                                                        'reduction factor (in order to get net area for conn)
    Public Property R() As Single Implements IMemberParams.R
        Get
            Return Me.fR
        End Get
        Set(ByVal value As Single)
            Me.fR = value
        End Set
    End Property

    Friend fKf As Single                                                       'form factor for distortional bukling
    Public Property Kf() As Single Implements IMemberParams.Kf
        Get
            Return Me.fKf
        End Get
        Set(ByVal value As Single)
            Me.fKf = value
        End Set
    End Property

    Friend fLm As Single                                                       'half wave length for distortional buckling
    Public Property Lm() As Single Implements IMemberParams.Lm
        Get
            Return Me.fLm
        End Get
        Set(ByVal value As Single)
            Me.fLm = value
        End Set
    End Property


    Friend fex As Single                                                        'eccentricity from y axis
    Public Property ex() As Single Implements IMemberParams.ex
        Get
            Return Me.fex
        End Get
        Set(ByVal value As Single)
            Me.fex = value
        End Set
    End Property


    Friend fey As Single                                                        'eccentricity from x axis
    Public Property ey() As Single Implements IMemberParams.ey
        Get
            Return Me.fey
        End Get
        Set(ByVal value As Single)
            Me.fey = value
        End Set
    End Property

    ''' <summary>
    ''' Spec holds the enum's zero value until set, so a caller choosing an edition must assign it
    ''' explicitly.
    ''' </summary>
    Friend fSpec As Specification                                             'AISI specification edition/equation used
    Public Property Spec() As Specification Implements IMemberParams.Spec
        Get
            Return Me.fSpec
        End Get
        Set(ByVal value As Specification)
            Me.fSpec = value
        End Set
    End Property

    'Member combined analisys 
    Friend fMxMax As Single                                                     'max moment (more unfavorable) for Mx
    ''' <summary>
    ''' The four Max properties hold the governing member forces for combined checks; they start at
    ''' 0, and nothing in this class derives them from other fields.
    ''' </summary>
    Public Property MxMax() As Single Implements IMemberParams.MxMax
        Get
            Return Me.fMxMax
        End Get
        Set(ByVal value As Single)
            Me.fMxMax = value
        End Set
    End Property

    Friend fMyMax As Single                                                     'max moment (more unfavorable) for My
    Public Property MyMax() As Single Implements IMemberParams.MyMax
        Get
            Return Me.fMyMax
        End Get
        Set(ByVal value As Single)
            Me.fMyMax = value
        End Set
    End Property

    Friend fDyMax As Single                                                     'max shear (more unfavorable) for Dy
    Public Property DyMax() As Single Implements IMemberParams.DyMax
        Get
            Return Me.fDyMax
        End Get
        Set(ByVal value As Single)
            Me.fDyMax = value
        End Set
    End Property


    Friend fDxMax As Single                                                     'max shear (more unfavorable) for Dx
    Public Property DxMax() As Single Implements IMemberParams.DxMax
        Get
            Return Me.fDxMax
        End Get
        Set(ByVal value As Single)
            Me.fDxMax = value
        End Set
    End Property

End Class

''' <summary>
''' Results are read-only from outside the assembly: assembly code writes the Friend fields and
''' callers only read them. Every numeric field starts at 0, and Trace is Nothing until set.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E769313"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class MemberUnityCheck
    Implements IMemberUnityCheck

    Friend fP As Single               'normal acting force
    Public ReadOnly Property P() As Single Implements IMemberUnityCheck.P
        Get
            Return Me.fP
        End Get
    End Property

    Friend fMx As Single              'positive moment x 
    Public ReadOnly Property Mx() As Single Implements IMemberUnityCheck.Mx
        Get
            Return Me.fMx
        End Get
    End Property

    Friend fMy As Single              'positive moment y
    Public ReadOnly Property My() As Single Implements IMemberUnityCheck.My
        Get
            Return Me.fMy
        End Get
    End Property

    ''' <summary>
    ''' Each shear property reads the field with its own letter, not the field declared just above
    ''' it: Vx returns fVx and Vy returns fVy. When writing results, set fVx for Vx and fVy for Vy.
    ''' </summary>
    Friend fVy As Single              'shear x-direction force (Vy)
    Public ReadOnly Property Vx() As Single Implements IMemberUnityCheck.Vx
        Get
            Return Me.fVx
        End Get
    End Property

    Friend fVx As Single              'shear y-direction force (Vx)
    Public ReadOnly Property Vy() As Single Implements IMemberUnityCheck.Vy
        Get
            Return Me.fVy
        End Get
    End Property


    Friend fPMxMy1 As Single          'combined stress ratio #1
    Public ReadOnly Property PMxMy1() As Single Implements IMemberUnityCheck.PMxMy1
        Get
            Return Me.fPMxMy1
        End Get
    End Property

    Friend fPMxMy2 As Single          'combined stress ratio #2
    Public ReadOnly Property PMxMy2() As Single Implements IMemberUnityCheck.PMxMy2
        Get
            Return Me.fPMxMy2
        End Get
    End Property


    Friend fMxVy As Single            'combined shear-biaxial moment (Mxy)
    Public ReadOnly Property MxVy() As Single Implements IMemberUnityCheck.MxVy
        Get
            Return Me.fMxVy
        End Get
    End Property

    Friend fMyVx As Single            'combined shear-biaxial moment (Myx)
    Public ReadOnly Property MyVx() As Single Implements IMemberUnityCheck.MyVx
        Get
            Return Me.fMyVx
        End Get
    End Property

    ''' <summary>
    ''' Dx and Dy follow the same pattern as the shears: Dx returns fDx and Dy returns fDy, so set
    ''' the field whose letter matches the property a caller will read.
    ''' </summary>
    Friend fDy As Single              'x shear concurrent with bending moment y (Dy)
    Public ReadOnly Property Dx() As Single Implements IMemberUnityCheck.Dx
        Get
            Return Me.fDx
        End Get
    End Property

    Friend fDx As Single              'y shear concurrent with bending moment x (Dx)
    Public ReadOnly Property Dy() As Single Implements IMemberUnityCheck.Dy
        Get
            Return Me.fDy
        End Get
    End Property


    ''' <summary>
    ''' Held as Int32 and converted to NoteFlags on each read, so flag values must fit 32 bits; 0
    ''' means no flag bits are set.
    ''' </summary>
    Friend fFlags As Int32
    Public ReadOnly Property Flags() As NoteFlags Implements IMemberUnityCheck.Flags
        Get
            Return fFlags
        End Get
    End Property

    ''' <summary>
    ''' Nothing until assembly code assigns it, so a COM caller may receive a null string rather
    ''' than an empty one.
    ''' </summary>
    Friend fTrace As String
    Public ReadOnly Property Trace() As String Implements IMemberUnityCheck.Trace
        Get
            Return fTrace
        End Get
    End Property

End Class

''' <summary>
''' A default instance has Dir 1 and N 1. P, M, Lend and Lload are 0, Spec is the enum's zero value
''' and Fastened is False.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E769315"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class WebParams
    Implements IWebParams


    ''' <summary>
    ''' The setter stores any Int16 unchecked; per the field note, 1 and -1 select the two web
    ''' directions.
    ''' </summary>
    Friend fDir As Int16 = 1                        'web direction (1-X -1 +X)
    Public Property Dir() As Int16 Implements IWebParams.Dir
        Get
            Return fDir
        End Get
        Set(ByVal value As Int16)
            fDir = value
        End Set
    End Property

    Friend fP As Single                             'load
    Public Property P() As Single Implements IWebParams.P
        Get
            Return fP
        End Get
        Set(ByVal value As Single)
            fP = value
        End Set
    End Property

    Friend fM As Single                             'moment
    Public Property M() As Single Implements IWebParams.M
        Get
            Return fM
        End Get
        Set(ByVal value As Single)
            fM = value
        End Set
    End Property

    Friend fN As Single = 1                         'buckling coefficient
    Public Property N() As Single Implements IWebParams.N
        Get
            Return fN
        End Get
        Set(ByVal value As Single)
            fN = value
        End Set
    End Property


    ''' <summary>
    ''' Lend and Lload are independent inputs; neither setter checks sign or relates one value to
    ''' the other.
    ''' </summary>
    Friend fLend As Single                          'support length
    Public Property Lend() As Single Implements IWebParams.Lend
        Get
            Return fLend
        End Get
        Set(ByVal value As Single)
            fLend = value
        End Set
    End Property

    Friend fLload As Single                         'bearing length
    Public Property Lload() As Single Implements IWebParams.Lload
        Get
            Return fLload
        End Get
        Set(ByVal value As Single)
            fLload = value
        End Set
    End Property

    Friend fSpec As Specification                   'specification
    Public Property Spec() As Specification Implements IWebParams.Spec
        Get
            Return fSpec
        End Get
        Set(ByVal value As Specification)
            fSpec = value
        End Set
    End Property


    Friend fFastened As Boolean
    Public Property Fastened() As Boolean Implements IWebParams.Fastened
        Get
            Return Me.fFastened
        End Get
        Set(ByVal value As Boolean)
            Me.fFastened = value
        End Set
    End Property

End Class

''' <summary>
''' Read-only result of a web check. P, M and the combined PM are filled through the Friend fields
''' and are 0 until written. Flags is held as Int32 and converted to NoteFlags, and Trace is Nothing
''' until set.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E769317"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class WebUnityCheck
    Implements IWebUnityCheck


    Friend fP As Single
    Public ReadOnly Property P() As Single Implements IWebUnityCheck.P
        Get
            Return fP
        End Get
    End Property

    Friend fM As Single
    Public ReadOnly Property M() As Single Implements IWebUnityCheck.M
        Get
            Return fM
        End Get
    End Property


    Friend fPM As Single
    Public ReadOnly Property PM() As Single Implements IWebUnityCheck.PM
        Get
            Return fPM
        End Get
    End Property

    Friend fFlags As Int32
    Public ReadOnly Property Flags() As NoteFlags Implements IWebUnityCheck.Flags
        Get
            Return fFlags
        End Get
    End Property

    Friend fTrace As String
    Public ReadOnly Property Trace() As String Implements IWebUnityCheck.Trace
        Get
            Return fTrace
        End Get
    End Property

End Class

End Namespace
