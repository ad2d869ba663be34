Imports System.Runtime.InteropServices
Namespace CFS10


''' <summary>
''' Computed section properties. Every member is read-only to COM clients and is written only
''' through the Friend fields inside this assembly.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E76930B"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class SectionProperties
    Implements ISectionProperties

    ''' <summary>
    ''' All values are Single, so each carries about seven significant digits.
    ''' </summary>
    Friend fArea As Single         'gross area
    Public ReadOnly Property Area() As Single Implements ISectionProperties.Area
        Get
            Return Me.fArea
        End Get
    End Property

    Friend fIx As Single      'moment of inertia about x axis
    Public ReadOnly Property Ix() As Single Implements ISectionProperties.Ix
        Get
            Return Me.fIx
        End Get
    End Property


    ''' <summary>
    ''' Separate top and bottom moduli allow for sections that are not symmetric about the x axis.
    ''' </summary>
    Friend fSxt As Single     'section modulus x, top
    Public ReadOnly Property Sxt() As Single Implements ISectionProperties.Sxt
        Get
            Return Me.fSxt
        End Get
    End Property

    Friend fSxb As Single     'section modulus x, bottom
    Public ReadOnly Property Sxb() As Single Implements ISectionProperties.Sxb
        Get
            Return Me.fSxb
        End Get
    End Property


    Friend fRx As Single      'radius of gyration, x axis
    Public ReadOnly Property Rx() As Single Implements ISectionProperties.Rx
        Get
            Return Me.fRx
        End Get
    End Property


    Friend fYt As Single      'location on y axis where stress = fi(top)
    Public ReadOnly Property Yt() As Single Implements ISectionProperties.Yt
        Get
            Return Me.fYt
        End Get
    End Property

    Friend fYb As Single      'location on y axis where stress = 0 (bottom)
    Public ReadOnly Property Yb() As Single Implements ISectionProperties.Yb
        Get
            Return Me.fYb
        End Get
    End Property

    Friend fIy As Single      'moment of inertia about y axis
    Public ReadOnly Property Iy() As Single Implements ISectionProperties.Iy
        Get
            Return Me.fIy
        End Get
    End Property

    ''' <summary>
    ''' Syr and Syl split the y-axis modulus the same way, by side of the section.
    ''' </summary>
    Friend fSyr As Single     'section modulus y, right or top lip in
    Public ReadOnly Property Syr() As Single Implements ISectionProperties.Syr
        Get
            Return Me.fSyr
        End Get
    End Property

    Friend fSyl As Single     'section modulus y, left or bottom lip out
    Public ReadOnly Property Syl() As Single Implements ISectionProperties.Syl
        Get
            Return Me.fSyl
        End Get
    End Property


    Friend fRy As Single      'radius of gyration, y axis
    Public ReadOnly Property Ry() As Single Implements ISectionProperties.Ry
        Get
            Return Me.fRy
        End Get
    End Property


    Friend fXr As Single      'location on x axis when relative stress is 1 (top or right)
    Public ReadOnly Property Xr() As Single Implements ISectionProperties.Xr
        Get
            Return Me.fXr
        End Get
    End Property

    Friend fXl As Single      'location on x axis when relative stress is 0 (bottom or left)
    Public ReadOnly Property Xl() As Single Implements ISectionProperties.Xl
        Get
            Return Me.fXl
        End Get
    End Property


    Friend fIxy As Single     'product of inertia about xy axes
    Public ReadOnly Property Ixy() As Single Implements ISectionProperties.Ixy
        Get
            Return Me.fIxy
        End Get
    End Property


    Friend fAlpha As Single    'orientation of principal inertia axes
    Public ReadOnly Property Alpha() As Single Implements ISectionProperties.Alpha
        Get
            Return Me.fAlpha
        End Get
    End Property


    Friend fXo As Single       'shear center x-coordinate
    Public ReadOnly Property Xo() As Single Implements ISectionProperties.Xo
        Get
            Return Me.fXo
        End Get
    End Property

    Friend fYo As Single       'shear center y-coordinate
    Public ReadOnly Property Yo() As Single Implements ISectionProperties.Yo
        Get
            Return Me.fYo
        End Get
    End Property

    Friend fjx As Single       'torsion constant, local
    Public ReadOnly Property jx() As Single Implements ISectionProperties.jx
        Get
            Return Me.fjx
        End Get
    End Property

    Friend fjy As Single       'torsion constant, distortional
    Public ReadOnly Property jy() As Single Implements ISectionProperties.jy
        Get
            Return Me.fjy
        End Get
    End Property

    Friend fCw As Single       'warping constant 
    Public ReadOnly Property Cw() As Single Implements ISectionProperties.Cw
        Get
            Return Me.fCw
        End Get
    End Property


    Friend fJ As Single        'relative rotation stiffness
    Public ReadOnly Property J() As Single Implements ISectionProperties.J
        Get
            Return Me.fJ
        End Get
    End Property


    Friend fIc As Single       'relative warping stiffness
    Public ReadOnly Property Ic() As Single Implements ISectionProperties.Ic
        Get
            Return Me.fIc
        End Get
    End Property

    Friend fIo As Single       'polar moment of inertia about shear center 
    Public ReadOnly Property Io() As Single Implements ISectionProperties.Io
        Get
            Return Me.fIo
        End Get
    End Property


    Friend fRc As Single       'compression of the centroidal axis
    Public ReadOnly Property Rc() As Single Implements ISectionProperties.Rc
        Get
            Return Me.fRc
        End Get
    End Property

    Friend fRo As Single       'radius of gyration about the shear center
    Public ReadOnly Property Ro() As Single Implements ISectionProperties.Ro
        Get
            Return Me.fRo
        End Get
    End Property

    ''' <summary>
    ''' Starts as an empty string, so Trace is never Nothing unless it is reassigned.
    ''' </summary>
    Friend fTrace As String = ""
    Public ReadOnly Property Trace() As String Implements ISectionProperties.Trace
        Get
            Return fTrace
        End Get
    End Property

End Class
End Namespace
