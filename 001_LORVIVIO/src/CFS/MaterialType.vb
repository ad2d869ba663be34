Namespace CFS
''' <summary>
''' Material of a section. Fy, Eo and N are indexed by StressDirections (1 longitudinal tension,
''' 2 longitudinal compression, 3 transverse tension, 4 transverse compression, 5 shear); index 0
''' is unused. N(i) > 0 is the Ramberg-Osgood exponent of a material without a sharp yield
''' (stainless steel, welded tubes); N(i) = 0 is carbon steel, linear up to Fy. A class, so a
''' variable taken from Section.Material edits the section's own material; Clone gives a copy.
''' </summary>
Friend Class MaterialType
    Public Name As String
    Public Fy() As Single 'yield stress (0.2% offset where N > 0)
    Public Eo() As Single 'initial modulus
    Public N() As Single 'Ramberg-Osgood exponent, 0 = carbon steel
    Public Fu As Single 'tensile strength
    Public FyMin As Single 'minimum of Fy(1..4)
    Public FuMin As Single
    Public FuMax As Single

    Public Sub New()
        ' Carbon steel, Fy = 50 ksi, Fu = 65 ksi; shear yield 0.6 Fy on the shear modulus.
        ReDim Fy(5), Eo(5), N(5)
        Name = "Carbon Steel"
        For i As Short = 1 To 4
            Fy(i) = 50 : Eo(i) = 29500
        Next
        Fy(5) = 30 : Eo(5) = 11300
        Fu = 65 : FyMin = 50 : FuMin = 65 : FuMax = 65
    End Sub

    Public Function Clone() As MaterialType
        Dim NewObj As MaterialType = CType(Me.MemberwiseClone, MaterialType)
        NewObj.Fy = CType(Fy.Clone(), Single())
        NewObj.Eo = CType(Eo.Clone(), Single())
        NewObj.N = CType(N.Clone(), Single())
        Return NewObj
    End Function

    ''' <summary>
    ''' Proportional limit over yield stress. With the Ramberg-Osgood curve
    ''' e = f/Eo + 0.002*(f/Fy)^n the proportional limit is taken at a plastic strain of 0.0001,
    ''' so Fpr/Fy = 0.05^(1/n). For example n = 4.58 gives 0.52; carbon steel gives 1.
    ''' </summary>
    Public Function FprFy(ByVal intDir As Short) As Single
        If N(intDir) > 0 Then Return CSng(0.05 ^ (1 / N(intDir)))
        Return 1
    End Function

    ''' <summary>
    ''' Secant modulus over initial modulus at a stress: Es/Eo = 1/(1 + 0.002*Eo/f*(f/Fy)^n).
    ''' 1 for carbon steel and for no stress.
    ''' </summary>
    Public Function EsEo(ByVal sngStress As Single, ByVal intDir As Short) As Single
        Dim f As Double = Math.Abs(sngStress)
        If N(intDir) <= 0 Or f = 0 Or Fy(intDir) <= 0 Then Return 1
        Return CSng(1 / (1 + 0.002 * Eo(intDir) / f * (f / Fy(intDir)) ^ N(intDir)))
    End Function

    ''' <summary>
    ''' Tangent modulus over initial modulus at a stress: Et/Eo = 1/(1 + 0.002*n*Eo/Fy*(f/Fy)^(n-1)).
    ''' 1 for carbon steel.
    ''' </summary>
    Public Function EtEo(ByVal sngStress As Single, ByVal intDir As Short) As Single
        Dim f As Double = Math.Abs(sngStress)
        If N(intDir) <= 0 Or Fy(intDir) <= 0 Then Return 1
        Return CSng(1 / (1 + 0.002 * N(intDir) * Eo(intDir) / Fy(intDir) * (f / Fy(intDir)) ^ (N(intDir) - 1)))
    End Function
End Class
End Namespace
