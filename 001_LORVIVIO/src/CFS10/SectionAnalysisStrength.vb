' Holds the section-level forces going into a strength check and the strengths coming out.
' SectionForces is read-write, so a caller can set the acting P, moments, shears and concurrent
' shears D. SectionStrength is read-only from outside, with assembly code writing its Friend
' fields. For each bending direction and sign, SectionStrength pairs a capacity with an effective
' inertia and two effective moduli, one per extreme fiber. Both classes are exposed to COM only
' through their interfaces.
Imports System.Runtime.InteropServices
Namespace CFS10


''' <summary>
''' All seven values start at 0, and no setter validates sign, so negative moments and forces are
''' stored as given.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E76930D"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class SectionForces
    Implements ISectionForces


    Friend fP As Single
    Public Property P() As Single Implements ISectionForces.P
        Get
            Return Me.fP
        End Get
        Set(ByVal value As Single)
            Me.fP = value
        End Set
    End Property


    Friend fMx As Single
    Public Property Mx() As Single Implements ISectionForces.Mx
        Get
            Return Me.fMx
        End Get
        Set(ByVal value As Single)
            Me.fMx = value
        End Set
    End Property


    Friend fMy As Single
    Public Property My() As Single Implements ISectionForces.My
        Get
            Return Me.fMy
        End Get
        Set(ByVal value As Single)
            Me.fMy = value
        End Set
    End Property


    ''' <summary>
    ''' Each property reads the field with its own letter, whatever field is declared just above it:
    ''' Vx uses fVx and Vy uses fVy. Dx and Dy follow the same pattern with fDx and fDy.
    ''' </summary>
    Friend fVy As Single
    Public Property Vx() As Single Implements ISectionForces.Vx
        Get
            Return Me.fVx
        End Get
        Set(ByVal value As Single)
            Me.fVx = value
        End Set
    End Property


    Friend fVx As Single
    Public Property Vy() As Single Implements ISectionForces.Vy
        Get
            Return Me.fVy
        End Get
        Set(ByVal value As Single)
            Me.fVy = value
        End Set
    End Property


    Friend fDy As Single
    Public Property Dx() As Single Implements ISectionForces.Dx
        Get
            Return Me.fDx
        End Get
        Set(ByVal value As Single)
            Me.fDx = value
        End Set
    End Property


    Friend fDx As Single
    Public Property Dy() As Single Implements ISectionForces.Dy
        Get
            Return Me.fDy
        End Get
        Set(ByVal value As Single)
            Me.fDy = value
        End Set
    End Property

End Class

''' <summary>
''' Every number starts at 0 until assembly code writes it, so a 0 capacity can mean either a
''' computed zero or a field that was never filled.
''' </summary>
<Guid("EC062BDD-238C-4FE4-86D3-7F506E76930F"), ClassInterface(ClassInterfaceType.None), ComVisible(True)> Public Class SectionStrength
    Implements ISectionStrength

    Friend fT As Single                'tension yield force (T/n)
    Public ReadOnly Property T() As Single Implements ISectionStrength.T
        Get
            Return Me.fT
        End Get
    End Property


    Friend fP As Single                'compression acting force (P)
    Public ReadOnly Property P() As Single Implements ISectionStrength.P
        Get
            Return Me.fP
        End Get
    End Property


    Friend fAe As Single               'effective area (Ae)
    Public ReadOnly Property Ae() As Single Implements ISectionStrength.Ae
        Get
            Return Me.fAe
        End Get
    End Property


    ''' <summary>
    ''' As in SectionForces, Vx returns fVx and Vy returns fVy; write the field whose letter matches
    ''' the property to be read.
    ''' </summary>
    Friend fVy As Single               'shear x-direction force (Vy)
    Public ReadOnly Property Vx() As Single Implements ISectionStrength.Vx
        Get
            Return Me.fVx
        End Get
    End Property

    Friend fVx As Single               'shear y-direction force (Vx)
    Public ReadOnly Property Vy() As Single Implements ISectionStrength.Vy
        Get
            Return Me.fVy
        End Get
    End Property


    ''' <summary>
    ''' Positive and negative X bending each carry a moment, an effective inertia and two effective
    ''' moduli, top and bottom. Per the field notes, which fiber is in compression flips with the
    ''' sign, so each sign keeps its own effective values.
    ''' </summary>
    Friend fMxp As Single              'positive moment x (+Mx) 
    Public ReadOnly Property Mxp() As Single Implements ISectionStrength.Mxp
        Get
            Return Me.fMxp
        End Get
    End Property

    Friend fIxep As Single             'effective inertia for +Mx (Ie)
    Public ReadOnly Property Ixep() As Single Implements ISectionStrength.Ixep
        Get
            Return Me.fIxep
        End Get
    End Property

    Friend fSxtep As Single            'effective modulus for +Mx (Se), top compression
    Public ReadOnly Property Sxtep() As Single Implements ISectionStrength.Sxtep
        Get
            Return Me.fSxtep
        End Get
    End Property

    Friend fSxbep As Single            'effective modulus for +Mx (Se), bottom tension
    Public ReadOnly Property Sxbep() As Single Implements ISectionStrength.Sxbep
        Get
            Return Me.fSxbep
        End Get
    End Property

    Friend fMxn As Single              'negative moment x (-Mx) capacity 
    Public ReadOnly Property Mxn() As Single Implements ISectionStrength.Mxn
        Get
            Return Me.fMxn
        End Get
    End Property


    Friend fIxen As Single             'effective inertia for -Mx (Ie)
    Public ReadOnly Property Ixen() As Single Implements ISectionStrength.Ixen
        Get
            Return Me.fIxen
        End Get
    End Property

    Friend fSxten As Single            'effective modulus for -Mx (Se), top tension
    Public ReadOnly Property Sxten() As Single Implements ISectionStrength.Sxten
        Get
            Return Me.fSxten
        End Get
    End Property

    Friend fSxben As Single            'effective modulus for -Mx (Se), bottom compression
    Public ReadOnly Property Sxben() As Single Implements ISectionStrength.Sxben
        Get
            Return Me.fSxben
        End Get
    End Property


    ''' <summary>
    ''' Y bending mirrors the X set, with the moduli named r and l for the two sides; the field
    ''' notes give which side is in or out for each sign.
    ''' </summary>
    Friend fMyp As Single              'positive moment y (+My) 
    Public ReadOnly Property Myp() As Single Implements ISectionStrength.Myp
        Get
            Return Me.fMyp
        End Get
    End Property

    Friend fIyep As Single             'effective inertia for +My (Ie)
    Public ReadOnly Property Iyep() As Single Implements ISectionStrength.Iyep
        Get
            Return Me.fIyep
        End Get
    End Property

    Friend fSyrep As Single            'effective modulus for +My (Se), left in
    Public ReadOnly Property Syrep() As Single Implements ISectionStrength.Syrep
        Get
            Return Me.fSyrep
        End Get
    End Property

    Friend fSylep As Single            'effective modulus for +My (Se), right out
    Public ReadOnly Property Sylep() As Single Implements ISectionStrength.Sylep
        Get
            Return Me.fSylep
        End Get
    End Property


    Friend fMyn As Single              'negative moment y (-My) 
    Public ReadOnly Property Myn() As Single Implements ISectionStrength.Myn
        Get
            Return Me.fMyn
        End Get
    End Property

    Friend fIyen As Single             'effective inertia for -My (Ie)
    Public ReadOnly Property Iyen() As Single Implements ISectionStrength.Iyen
        Get
            Return Me.fIyen
        End Get
    End Property

    Friend fSyren As Single            'effective modulus for -My (Se), left out
    Public ReadOnly Property Syren() As Single Implements ISectionStrength.Syren
        Get
            Return Me.fSyren
        End Get
    End Property


    Friend fSylen As Single            'effective modulus for -My (Se), right in
    Public ReadOnly Property Sylen() As Single Implements ISectionStrength.Sylen
        Get
            Return Me.fSylen
        End Get
    End Property

    ''' <summary>
    ''' Held as Long, unlike the Int32 flag fields of the member and web results; the getter
    ''' converts it to NoteFlags on each read.
    ''' </summary>
    Friend fFlags As Long
    Public ReadOnly Property Flags() As NoteFlags Implements ISectionStrength.Flags
        Get
            Return fFlags
        End Get
    End Property

    ''' <summary>
    ''' Nothing until assigned, so COM callers may receive a null string.
    ''' </summary>
    Friend fTrace As String
    Public ReadOnly Property Trace() As String Implements ISectionStrength.Trace
        Get
            Return fTrace
        End Get
    End Property

End Class

End Namespace
