' Defines the value groups a Section fills for allowable stresses, strengths, effective, gross and
' net properties and critical buckling values, and computes the elastic distortional buckling load
' and moment. Both routines walk every open part from each end and take the run of elements up to
' the first slender one as a flange. That run is cloned into a standalone part for its own
' properties, and the next element is treated as the web. Flange and web stiffnesses give Fcrd,
' which is scaled to a load or a moment. The lowest result is returned, and its trace is left in
' strTraceDB, which every call clears and overwrites.
Imports LORVIVIO.CFS.Input
Imports LORVIVIO.CFS.Base
Imports LORVIVIO.CFS.Shapes
Imports LORVIVIO.CFS.Code
Imports LORVIVIO.CFS.W

Namespace CFS
Partial Class Section

  ''' <summary>
  ''' Groups allowable yield stresses: one for tension, two for the compression flanges, and four
  ''' for each bending axis, covering positive and negative bending at the two levels named in the
  ''' field comments.
  ''' </summary>
  Structure StressType
    Dim Fyat, Fyacf, Fyacn As Single 'allowable yield stress in tension and cold formed top and bottom flange
    Dim Fyaxpf, Fyaxpn, Fyaxnf, Fyaxnn As Single 'allowable yield stress in bending x positive and negative (tslow and tshigh)
    Dim Fyaypf, Fyaypn, Fyaynf, Fyaynn As Single 'allowable yield stress in bending y positive and negative (tslow and tshigh)
  End Structure


  ''' <summary>
  ''' Collects the capacities of one section: tension, axial load with its effective area, shear
  ''' about each axis, and, for each bending axis and sign, an Mn/Ma/Mat set with its reduction
  ''' factors and effective inertia and moduli. The Qual flags hold the pre-qualified status for
  ''' each action.
  ''' </summary>
  Structure StrengthType
    Dim Ta As Single  'allowable tension capacity, Pt = A Fy/omega
    Dim QTn, Pno, Pao, QPno As Single 'web local buckling factor, Pn capacities and reduction factor
    Dim Ae As Single  'effective area
    Dim Vay, QVny As Single 'Vn capacities and reduction factor
    Dim Vax, QVnx As Single 'Vn capacities and reduction factor
    Dim Mnxop, Maxop, Maxtop As Single 'Mn, Ma, Mat capacities and reduction factor - tension (neg) y, open section
    Dim QMnxop, QMnxtop As Single 'reduction factor for Ma and Mat
    Dim Ixep As Single
    Dim Sxtep, Sxbep As Single
    Dim Mnxon, Maxon, Maxton As Single 'Mn, Ma, Mat capacities and reduction factor - compression (pos) y, open section
    Dim QMnxon, QMnxton As Single 'reduction factor for Ma and Mat
    Dim Ixen As Single
    Dim Sxten, Sxben As Single
    Dim Mnyop, Mayop, Maytop As Single 'Mn, Ma, Mat capacities and reduction factor - tension (neg) x, open section
    Dim QMnyop, QMnytop As Single 'reduction factor for Ma and Mat
    Dim Iyep As Single
    Dim Sylep, Syrep As Single
    Dim Mnyon, Mayon, Mayton As Single 'Mn, Ma, Mat capacities and reduction factor - compression (pos) x, open section
    Dim QMnyon, QMnyton As Single 'reduction factor for Ma and Mat
    Dim Iyen As Single
    Dim Sylen, Syren As Single
    Dim PQual As Boolean 'flat width/thickness pre-qualified status
    Dim MxpQual As Boolean 'flat width/thickness pre-qualified status
    Dim MxnQual As Boolean 'flat width/thickness pre-qualified status
    Dim MypQual As Boolean 'flat width/thickness pre-qualified status
    Dim MynQual As Boolean 'flat width/thickness pre-qualified status
    Dim VyQual As Boolean 'shear
    Dim VxQual As Boolean 'shear
    Dim Msg As String
  End Structure


  ''' <summary>
  ''' Effective section properties, stored together with three Boolean switches and the Trace and
  ''' Msg text that goes with them.
  ''' </summary>
  Structure EffectivePropertiesType
    Dim A As Single          'cross sectional area, area of homogeneous section
    Dim Xcg, Ycg As Single   'centroid
    Dim Ix As Single         'moments of inertia
    Dim Sxt, Sxb As Single   'section moduli
    Dim Sx As Single         'min section modulus
    Dim Iy As Single         'moments of inertia
    Dim Syl, Syr As Single   'section moduli
    Dim Sy As Single         'min section modulus
    Dim Ixy As Single        'product of inertia
    Dim ColdWorkAllowed As Boolean
    Dim RationalAnalysis As Boolean
    Dim Iterate As Boolean
    Dim Trace As String
    Dim Msg As String
  End Structure


  ''' <summary>
  ''' Gross section properties. From An onward, the fields repeat the same quantities with an n
  ''' suffix for the net section.
  ''' </summary>
  Structure PropertiesType
    Dim A      As Single    'cross sectional area
    Dim Weight     As Single    'weight
    Dim FlatWidth As Single 'flat width
    Dim Xcg, Ycg As Single   'centroid
    Dim Ix    As Single      'moments of inertia
    Dim Sxt, Sxb As Single   'section moduli
    Dim Sx      As Single    'min modula
    Dim Rx      As Single    'radii of gyration
    Dim Iy    As Single      'moments of inertia
    Dim Syl, Syr As Single   'section moduli
    Dim Sy      As Single    'min modula
    Dim Ry      As Single    'radii of gyration
    Dim Ixy    As Single     'product of inertia
    Dim Alpha As Single      'principal axes tilt
    Dim Xo, Yo As Single     'shear center location wrt ref coord
    Dim jx, jy As Single     'monosymmetry parameters
    Dim Cw     As Single     'warping
    Dim J      As Single     'torsion
    Dim I1, I2 As Single     'moment of inertia at x-y
    Dim Ic, Io As Single     'moment of inertia at c-c, o-o
    Dim R1, R2 As Single      'radii of inertia
    Dim Rc, Ro As Single     'radii of inertia
    Dim Symmetry As Byte
    Dim Avx, Avy As Single   'shear area
    Dim An As Single         'net area
    Dim Xcgn, Ycgn As Single 'centroid
    Dim Ixn As Single        'moments of inertia
    Dim Sxtn, Sxbn As Single 'section moduli
    Dim Sxn As Single        'min modulus
    Dim Rxn As Single        'radii of gyration
    Dim Iyn As Single        'moments of inertia
    Dim Syln, Syrn As Single 'section moduli
    Dim Syn As Single        'min modulus
    Dim Ryn As Single        'radii of gyration
    Dim Ixyn As Single       'product of inertia
    Dim Alphan As Single     'principal axes tilt
    Dim Icn As Single        'moment of inertia at c-c
    Dim Rcn As Single        'radii of inertia
    Dim Xon, Yon As Single     'shear center location wrt ref coord
    Dim Ion As Single        'moment of inertia at o-o
    Dim Ron As Single        'radii of inertia
    Dim jxn, jyn As Single     'monosymmetry parameters
    Dim Cwn As Single     'warping
    Dim Jn As Single      'torsion
  End Structure

  ''' <summary>
  ''' Critical buckling values for axial load, for bending about x and y in each sign, and for
  ''' shear, together with two Boolean switches.
  ''' </summary>
  Structure DSMType
    Dim UseDSM As Boolean
    Dim PreQualified As Boolean
    Dim Pcrl, Pcrd As Single
    Dim Mcrlxp, Mcrdxp As Single
    Dim Mcrlxn, Mcrdxn As Single
    Dim Mcrlyp, Mcrdyp As Single
    Dim Mcrlyn, Mcrdyn As Single
    Dim Vcry, Vcrx As Single
    ''' <summary>
    ''' Returns True when none of the twelve critical values is positive, so negative entries count
    ''' as zero. UseDSM and PreQualified are not examined. For example, all values zero except Vcrx
    ''' = -1 still returns True.
    ''' </summary>
    Function IsAllZero() As Boolean
      Dim AllZero As Boolean = True
      If Pcrl > 0 Then AllZero = False
      If Pcrd > 0 Then AllZero = False
      If Mcrlxp > 0 Then AllZero = False
      If Mcrlxn > 0 Then AllZero = False
      If Mcrlyp > 0 Then AllZero = False
      If Mcrlyn > 0 Then AllZero = False
      If Mcrdxp > 0 Then AllZero = False
      If Mcrdxn > 0 Then AllZero = False
      If Mcrdyp > 0 Then AllZero = False
      If Mcrdyn > 0 Then AllZero = False
      If Vcry > 0 Then AllZero = False
      If Vcrx > 0 Then AllZero = False
      Return AllZero
    End Function
  End Structure


  ''' <summary>
  ''' Returns the lowest elastic distortional buckling load over all flange runs found, as Prop.A
  ''' times Fcrd, with no rotational restraint. A result of 1.0E+10 means no run produced a value,
  ''' or the spec is not 2007, 2010, 2012 or 2016.
  ''' </summary>
  Friend Function DistortionalBucklingLoad(Param As MemberParameters) As Single
    Dim DistLength, hx As Single
    Dim DistCal As Boolean = False
    Dim blnGeom As Boolean
    Dim strGeom As String = String.Empty
    Dim strMsg As String = String.Empty
    Dim OtherDistData(0) As TorsionData
    ' Cleared first so that a trace left by an earlier call, including a moment call, does not
    ' survive when no case is found.
    strTraceDB = String.Empty
    Dim A, Xo, Yo, Ixy, Ix, Iy, Cw, J, tw As Single
    Dim P As Single
    ' Sentinel value. Any computed load replaces it through the minimum test below, and it is what
    ' is returned when the spec branch exits early.
    Dim Pcrd As Single = 1.0E+10F
    DistortionalBucklingLoad = Pcrd
    Dim strCode, strFeFormula, strFweFormula As String
    Dim strFgFormula, strFwgFormula, strFcrdFormula, strPcrdFormula As String
    ' The spec only picks the equation labels written into the trace, apart from the hole
    ' reduction of the web thickness from 2016 on.
    If IsSpec2007(Param.Spec) Then
      strPcrdFormula = "NAS Eq. C4.2-5"
      strFcrdFormula = "NAS Eq. C4.2-10"
      strFeFormula = "NAS Eq. C4.2-13"
      strFweFormula = "NAS Eq. C3.1.4-13"
      strFgFormula = "NAS Eq. C4.2-11"
      strFwgFormula = "NAS Eq. C3.1.4-15"
      strCode = "NAS Eq. C4.2-12"
    ElseIf IsSpec2010(Param.Spec) Or IsSpec2012(Param.Spec) Then
      strPcrdFormula = "NAS Eq. C4.2-5"
      strFcrdFormula = "NAS Eq. C4.2-6"
      strFeFormula = "NAS Eq. C4.2-9"
      strFweFormula = "NAS Eq. C3.1.4-9"
      strFgFormula = "NAS Eq. C4.2-7"
      strFwgFormula = "NAS Eq. C3.1.4-11"
      strCode = "NAS Eq. C4.2-8"
    ElseIf IsSpec2016(Param.Spec) Then
      strPcrdFormula = "NAS Eq. 2.3.1.3-1"
      strFcrdFormula = "NAS Eq. 2.3.1.3-2"
      strFeFormula = "NAS Eq. 2.3.1.3-7"
      strFweFormula = "NAS Eq. 2.3.1.3-3"
      strFgFormula = "NAS Eq. 2.3.1.3-4"
      strFwgFormula = "NAS Eq. 2.3.1.3-5"
      strCode = "NAS Eq. 2.3.1.3-6"
    Else
      Exit Function
    End If
    Dim intElem1, intElem, intElem2, nElement As Int16
    Dim E As Single = Material.Eo(2)
    Dim G As Single = Material.Eo(5)
    Dim Fy As Single = Material.Fy(2)
    Dim t, Wd, Theta1, Lcrd, Leff, Fcrlx, Fcrdx, Fgx, Fgd, Fcrd, Fyd As Single
    Dim Kf As Single
    ' Kf stays zero for axial load, unlike the moment routine, which can take Param.Kf.
    Kf = 0
    For intPart As Int16 = 1 To nPart
      With Part(intPart)
        If Not .Closed Then
          t = .Thickness
          ' Each open part is searched twice, forward from element 1 and backward from the last
          ' element, so a flange at either end of the part can be found.
          For intDir As Int16 = 1 To -1 Step -2 'start with standard direction DB
            If intDir > 0 Then
              intElem1 = 1
              intElem = .nElem
            Else
              intElem1 = .nElem
              intElem = 1
            End If
                        ' Reset for each pass, so a flag set on the last element of the previous
                        ' pass does not trigger a calculation on this pass's first element.
                        DistCal = False
                        'check for distortional buckling
                        For intElement As Int16 = intElem1 To intElem Step intDir
                            Wd = .Element(intElement).Wid
                            ' DistCal was set on the previous element, the slender one. The
                            ' current element is taken as the web, and elements intElem1 through
                            ' intElem2 as the flange.
                            If DistCal Then
                                'find duplicate part and compute the properties
                                DistLength = .Element(intElement).Len
                                ' With centerline geometry, the web length grows by half the
                                ' thickness times tan(|Arc|/2) at each end that meets a bend. For
                                ' example, t = 0.1 and an arc of PI/2 add 0.05 per end.
                                If .Centerline And intElement > 1 Then DistLength += 0.5 * t * Math.Tan(Math.Abs(.Element(intElement).Arc / 2))
                                If .Centerline And intElement < .nElem Then DistLength += 0.5 * t * Math.Tan(Math.Abs(.Element(intElement + 1).Arc / 2))
                                'adjust web thickness for reduced section
                                If .Element(intElement).Hole > 0 And SpecYear(Param.Spec) >= 2016 Then
                                    tw = t * (1 - NetRatio) ^ 0.333
                                Else
                                    tw = t
                                End If

                                ' The flange run is copied into a clone placed at the origin, so
                                ' its properties are computed on their own axes rather than on the
                                ' section's.
                                Dim tPart As Part = Part(intPart).Clone()
                                ' Counts intElem1 through intElem2 inclusive. In the backward pass
                                ' intElem2 is below intElem1, hence the absolute value.
                                tPart.nElem = Math.Abs(intElem2 - intElem1) + 1
                                tPart.iXPosition = 1
                                tPart.XPosition = 0
                                tPart.iYPosition = 1
                                tPart.YPosition = 0
                                ' Forward pass: the order is kept and every angle is turned by
                                ' -Theta1, so the slender element ends up last at angle PI.
                                ' Backward pass: intElem2..intElem1 are copied, so the slender
                                ' element comes first at angle 0. Either way it lies along the x
                                ' axis.
                                If intDir > 0 Then
                                    Theta1 = .Element(intElem2).Ang - Math.PI
                                    For nElement = intElem1 To intElem2
                                        tPart.Element(nElement - intElem1 + 1).Len = .Element(nElement).Len
                                        tPart.Element(nElement - intElem1 + 1).Ang = .Element(nElement).Ang - Theta1
                                        tPart.Element(nElement - intElem1 + 1).Rad = .Element(nElement).Rad
                                        ' Holes are cleared so the flange properties are gross
                                        ' ones.
                                        tPart.Element(nElement - intElem1 + 1).Hole = 0
                                    Next nElement
                                Else
                                    Theta1 = .Element(intElem2).Ang
                                    For nElement = intElem2 To intElem1
                                        tPart.Element(nElement - intElem2 + 1).Len = .Element(nElement).Len
                                        tPart.Element(nElement - intElem2 + 1).Ang = .Element(nElement).Ang - Theta1
                                        tPart.Element(nElement - intElem2 + 1).Rad = .Element(nElement).Rad
                                        tPart.Element(nElement - intElem2 + 1).Hole = 0
                                    Next nElement
                                End If
                                ' The geometry is rebuilt from the copied lengths and angles, then
                                ' CalcProperties fills the flange properties read below. The
                                ' blnGeom and strGeom results are not looked at.
                                tPart.Geometry(blnGeom, strGeom)
                                tPart.CalcProperties(True)
                                Xo = tPart.Xo
                                Yo = tPart.Yo
                                Cw = tPart.Cw
                                J = tPart.J
                                A = tPart.A
                                Ixy = tPart.Ixy
                                Ix = tPart.Ix
                                Iy = tPart.Iy
                                ' hx is the negated Xleft of the clone and is paired with Xo in
                                ' every (Xo - hx) term that follows.
                                hx = -tPart.Xleft
                                ' A run holding more than half the part's area is not treated as a
                                ' flange. The pass ends here with no result, before DistCal is
                                ' cleared.
                                If A > .A / 2 Then Exit For
                                strMsg = "  Distortional buckling for part " & intPart & " elements "
                                strMsg += Min(intElem1, intElem2) & " to " & Max(intElem1, intElem2) & vbCrLf
                                strMsg += "    Af=" & DisplayLen2(A) & ", Ixf=" & DisplayLen4(Ix) & ", Iyf=" & DisplayLen4(Iy) & ", Ixyf=" & DisplayLen4(Ixy) & vbCrLf
                                strMsg += "    xof=" & DisplayLen1(Xo) & ", yof=" & DisplayLen1(Yo) & ", Cwf=" & DisplayLen6(Cw) & ", Jf=" & DisplayLen4(J) & vbCrLf
                                strMsg += "    hx=" & DisplayLen1(hx) & ", ho=" & DisplayLen1(DistLength) & ", tweb=" & DisplayLen1(tw) & vbCrLf
                                ' Half-wavelength from the fourth root of the web length over t^3
                                ' times the flange bracket Ix(Xo-hx)^2 + Cw - Ixy^2/Iy(Xo-hx)^2.
                                ' The same bracket reappears in Fcrlx.
                                Lcrd = (584.4545462040145 * DistLength * 0.91 / t ^ 3 * (Ix * (Xo - hx) ^ 2 + Cw - Ixy ^ 2 / Iy * (Xo - hx) ^ 2)) ^ 0.25
                                Leff = Lcrd
                                ' The member length caps the half-wavelength, so a short member
                                ' uses Lm and gets larger (PI/L) terms.
                                If Param.Lm < Leff Then Leff = Param.Lm
                                ' A length not above t is skipped, leaving that run without a
                                ' result.
                                If Leff > t Then
                                    ' Flange elastic stiffness: the bracket times E(PI/L)^4, plus
                                    ' torsion G J (PI/L)^2.
                                    Fcrlx = (Math.PI / Leff) ^ 4 * E * (Ix * (Xo - hx) ^ 2 + Cw - Ixy ^ 2 / Iy * (Xo - hx) ^ 2) + (Math.PI / Leff) ^ 2 * G * J
                                    ' For axial load, the web elastic stiffness depends only on
                                    ' tw^3 and the web length, not on L.
                                    Fcrdx = E * tw ^ 3 / (6 * DistLength * 0.91)
                                    ' Flange geometric stiffness: the flange area times the
                                    ' squared offsets built from Xo, Yo and hx, plus Ix + Iy, all
                                    ' scaled by (PI/L)^2.
                                    Fgx = (Math.PI / Leff) ^ 2 * (A * ((Xo - hx) ^ 2 * (Ixy / Iy) ^ 2 - 2 * Yo * (Xo - hx) * (Ixy / Iy) + hx ^ 2 + Yo ^ 2) + Ix + Iy)
                                    Fgd = (Math.PI / Leff) ^ 2 * tw * DistLength ^ 3 / 60
                                    ' Total elastic rotational stiffness over total geometric
                                    ' stiffness. For example, (300 + 100 + 0) / (8 + 2) gives 40.
                                    Fcrd = (Fcrlx + Fcrdx + Kf) / (Fgx + Fgd)
                                    ' The stress is applied to the whole section area Prop.A, not
                                    ' to the flange area A.
                                    P = Prop.A * Fcrd
                                    strMsg += "    Lcrd=" & DisplayLen1(Lcrd) & vbTab & strFeFormula & vbCrLf
                                    If Leff < Lcrd Then strMsg += "    L=" & DisplayLen1(Leff) & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "fe=" & DisplayForce(Fcrlx) & vbTab & strFweFormula & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "we=" & DisplayForce(Fcrdx) & vbTab & strFgFormula & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "=" & DisplayForce(Kf) & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "fg=" & DisplayLen2(Fgx) & vbTab & strFwgFormula & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "wg=" & DisplayLen2(Fgd) & vbTab & strCode & vbCrLf
                                    strMsg += "    Fcrd=" & DisplayStress(Fcrd) & vbTab & strFcrdFormula & vbCrLf
                                    strMsg += "    Pcrd=" & DisplayForce(P) & vbTab & strPcrdFormula & vbCrLf
                                    ' Only the lowest load across parts and passes is kept,
                                    ' together with the trace text that produced it.
                                    If P < Pcrd Then
                                        Pcrd = P
                                        strTraceDB = strMsg
                                    End If
                                End If
                                DistCal = False
                            End If
                            ' Slenderness limit at full yield. With E = 29500 and Fy = 50, Fyd =
                            ' 1.28 * sqrt(590) = 31.1, so elements with w/t above about 10.2
                            ' qualify.
                            Fyd = 1.28 * Math.Sqrt(E / Fy)
                            'adjusted check for distorsional buckling ratio to reduce
                            If intElement <> intElem1 And Wd / t > 0.328 * Fyd Then
                                ' The first element of a pass is never flagged. A flagged element
                                ' becomes the flange end and the next element is evaluated as its
                                ' web. A flag on the last element of a pass lapses when the pass
                                ' ends.
                                intElem2 = intElement
                                DistCal = True
                            End If
                        Next intElement
                    Next intDir
                End If
            End With
        Next intPart
        ' Either the minimum found or the 1.0E+10 sentinel.
        DistortionalBucklingLoad = Pcrd
    End Function
    ''' <summary>
    ''' Returns the lowest elastic distortional buckling moment for the flange chosen by intFlg. The
    ''' walk visits only elements on that side of the centroidal axis and scales Fcrd from the
    ''' flange's mean depth to the extreme fiber. A result of 1.0E+10 means no case was found, the
    ''' spec is unsupported, or intFlg matched no case.
    ''' </summary>
    Friend Function DistortionalBucklingMoment(Param As MemberParameters, ByVal intFlg As Byte) As Single
        Dim DistLength, hx As Single
        Dim DistCal As Boolean = False
        Dim blnGeom As Boolean
        Dim strGeom As String = String.Empty
        Dim strMsg As String = String.Empty
        Dim OtherDistData(0) As TorsionData
        ' Shared with the load routine, so calling either one replaces the other's trace.
        strTraceDB = String.Empty
        Dim A, Xo, Yo, Ixy, Ix, Iy, Cw, J, tw As Single
        Dim M As Single
        Dim Mcrd As Single = 1.0E+10F
        DistortionalBucklingMoment = Mcrd
        Dim strCode, strFeFormula, strFweFormula As String
        Dim strFgFormula, strFwgFormula, strFcrdFormula, strMcrdFormula As String
        If IsSpec2007(Param.Spec) Then
            strMcrdFormula = "NAS Eq. C3.1.4-5"
            strFcrdFormula = "NAS Eq. C3.1.4-10"
            strFeFormula = "NAS Eq. C3.1.4-12"
            strFweFormula = "NAS Eq. C3.1.4-13"
            strFgFormula = "NAS Eq. C3.1.4-14"
            strFwgFormula = "NAS Eq. C3.1.4-15"
            strCode = "NAS Eq. C3.1.4-16"
        ElseIf IsSpec2010(Param.Spec) Or IsSpec2012(Param.Spec) Then
            strMcrdFormula = "NAS Eq. C3.1.4-5"
            strFcrdFormula = "NAS Eq. C3.1.4-6"
            strFeFormula = "NAS Eq. C3.1.4-8"
            strFweFormula = "NAS Eq. C3.1.4-9"
            strFgFormula = "NAS Eq. C3.1.4-10"
            strFwgFormula = "NAS Eq. C3.1.4-11"
            strCode = "NAS Eq. C3.1.4-12"
        ElseIf IsSpec2016(Param.Spec) Then
            strMcrdFormula = "NAS Eq. 2.3.3.3-1"
            strFcrdFormula = "NAS Eq. 2.3.3.3-2"
            strFeFormula = "NAS Eq. 2.3.3.3-4"
            strFweFormula = "NAS Eq. 2.3.1.3-3"
            strFgFormula = "NAS Eq. 2.3.3.3-5"
            strFwgFormula = "NAS Eq. 2.3.1.3-5"
            strCode = "NAS Eq. 2.3.3.3-6"
        Else
            Exit Function
        End If
        Dim intElem1, intElem, intElem2, nElement As Int16
        Dim E As Single = Material.Eo(2)
        Dim G As Single = Material.Eo(5)
        Dim Fy As Single = Material.Fy(2)
        Dim t, Wd, Theta1, Lcrd, Leff, Fcrlx, Fcrdx, Fgx, Fcrd, Fyd, Sx As Single
        Dim Kf As Single
        ' Param.Kf counts only when the requested flange is the one named by Param.iBrcFlg.
        ' Otherwise no restraint is added.
        If intFlg = Param.iBrcFlg Then Kf = Param.Kf Else Kf = 0
        Dim Sign, SignX As Single
        Dim ybar, yavg, y0, x0, y1, x1, alp, Fco As Single
        ' Exactly one of Sign and SignX becomes nonzero, which selects a vertical or a horizontal
        ' distance. ybar is the distance from the centroid to that extreme fiber, and Sx is the
        ' matching modulus. Any other intFlg leaves all three at zero, so the first element ends
        ' each pass and the sentinel is returned.
        Select Case intFlg
            Case Flanges.flgTop
                'top of section
                Sign = 1
                ybar = Ymax - Prop.Ycg
                Sx = Prop.Sxt
            Case Flanges.flgBottom
                'bottom of section
                Sign = -1
                ybar = Prop.Ycg - Ymin
                Sx = Prop.Sxb
            Case Flanges.flgLeft
                'left of section
                SignX = -1
                ybar = Prop.Xcg - Xmin
                Sx = Prop.Syl
            Case Flanges.flgRight
                'right of section
                SignX = 1
                ybar = Xmax - Prop.Xcg
                Sx = Prop.Syr
        End Select
        For intPart As Int16 = 1 To nPart
            With Part(intPart)
                If Not .Closed Then
                    t = .Thickness
                    For intDir As Int16 = 1 To -1 Step -2 'start with standard direction DB
                        If intDir > 0 Then
                            intElem1 = 1
                            intElem = .nElem
                        Else
                            intElem1 = .nElem
                            intElem = 1
                        End If
                        DistCal = False
                        'check for distortional buckling
                        For intElement As Int16 = intElem1 To intElem Step intDir
                            Wd = .Element(intElement).Wid
                            ' Element end coordinates are moved to section axes: part position
                            ' minus part centroid, plus the element end, minus the section
                            ' centroid.
                            x0 = .XPosition - .Xcg + .Element(intElement).X0 - Prop.Xcg
                            y0 = .YPosition - .Ycg + .Element(intElement).Y0 - Prop.Ycg
                            x1 = .XPosition - .Xcg + .Element(intElement).X1 - Prop.Xcg
                            y1 = .YPosition - .Ycg + .Element(intElement).Y1 - Prop.Ycg
                            ' Projected onto the chosen direction, each end becomes a distance
                            ' toward the selected extreme fiber. For the bottom flange, a point 3
                            ' below the centroid gives 3.
                            y0 = Sign * y0 + SignX * x0
                            y1 = Sign * y1 + SignX * x1
                            ' Afterward y0 >= y1, which the gradient ratio alp and the exit test
                            ' below rely on.
                            If y0 < y1 Then Swap(y0, y1)
                            If DistCal Then
                                'find duplicate part and compute the properties
                                DistLength = .Element(intElement).Len
                                If .Centerline And intElement > 1 Then DistLength += 0.5 * t * Math.Tan(Math.Abs(.Element(intElement).Arc / 2))
                                If .Centerline And intElement < .nElem Then DistLength += 0.5 * t * Math.Tan(Math.Abs(.Element(intElement + 1).Arc / 2))
                                'adjust web thickness for reduced section
                                If .Element(intElement).Hole > 0 And SpecYear(Param.Spec) >= 2016 Then
                                    tw = t * (1 - NetRatio) ^ 0.333
                                Else
                                    tw = t
                                End If

                                Dim tPart As Part = Part(intPart).Clone()
                                tPart.nElem = Math.Abs(intElem2 - intElem1) + 1
                                tPart.iXPosition = 1
                                tPart.XPosition = 0
                                tPart.iYPosition = 1
                                tPart.YPosition = 0
                                If intDir > 0 Then
                                    Theta1 = .Element(intElem2).Ang - Math.PI
                                    For nElement = intElem1 To intElem2
                                        tPart.Element(nElement - intElem1 + 1).Len = .Element(nElement).Len
                                        tPart.Element(nElement - intElem1 + 1).Ang = .Element(nElement).Ang - Theta1
                                        tPart.Element(nElement - intElem1 + 1).Rad = .Element(nElement).Rad
                                        tPart.Element(nElement - intElem1 + 1).Hole = 0
                                    Next nElement
                                Else
                                    Theta1 = .Element(intElem2).Ang
                                    For nElement = intElem2 To intElem1
                                        tPart.Element(nElement - intElem2 + 1).Len = .Element(nElement).Len
                                        tPart.Element(nElement - intElem2 + 1).Ang = .Element(nElement).Ang - Theta1
                                        tPart.Element(nElement - intElem2 + 1).Rad = .Element(nElement).Rad
                                        tPart.Element(nElement - intElem2 + 1).Hole = 0
                                    Next nElement
                                End If
                                tPart.Geometry(blnGeom, strGeom)
                                tPart.CalcProperties(True)
                                Xo = tPart.Xo
                                Yo = tPart.Yo
                                Cw = tPart.Cw
                                J = tPart.J
                                A = tPart.A
                                Ixy = tPart.Ixy
                                Ix = tPart.Ix
                                Iy = tPart.Iy
                                hx = -tPart.Xleft
                                ' No half-area limit applies here, unlike in the load routine, so
                                ' every run that ends at a slender element is evaluated.
                                strMsg = "  Distortional buckling for part " & intPart & " elements "
                                strMsg += Min(intElem1, intElem2) & " to " & Max(intElem1, intElem2) & vbCrLf
                                strMsg += "    Af=" & DisplayLen2(A) & ", Ixf=" & DisplayLen4(Ix) & ", Iyf=" & DisplayLen4(Iy) & ", Ixyf=" & DisplayLen4(Ixy) & vbCrLf
                                strMsg += "    xof=" & DisplayLen1(Xo) & ", yof=" & DisplayLen1(Yo) & ", Cwf=" & DisplayLen6(Cw) & ", Jf=" & DisplayLen4(J) & vbCrLf
                                strMsg += "    hx=" & DisplayLen1(hx) & ", ho=" & DisplayLen1(DistLength) & ", tweb=" & DisplayLen1(tw) & vbCrLf
                                ' Unlike the axial case, PI^4 ho^4/720 is added inside the fourth
                                ' root, so the web length raises the half-wavelength even for a
                                ' very stiff flange.
                                Lcrd = (389.63636413600966 * DistLength * 0.91 / t ^ 3 * (Ix * (Xo - hx) ^ 2 + Cw - Ixy ^ 2 / Iy * (Xo - hx) ^ 2) + Math.PI ^ 4 * (DistLength) ^ 4 / 720) ^ 0.25
                                Leff = Lcrd
                                If Param.Lm < Leff Then Leff = Param.Lm
                                If Leff > t Then
                                    Fcrlx = (Math.PI / Leff) ^ 4 * E * (Ix * (Xo - hx) ^ 2 + Cw - Ixy ^ 2 / Iy * (Xo - hx) ^ 2) + (Math.PI / Leff) ^ 2 * G * J
                                    ' In bending, the web elastic stiffness also depends on L
                                    ' through its (PI/L)^2 and (PI/L)^4 terms, so a shorter Leff
                                    ' stiffens the web.
                                    Fcrdx = E * tw ^ 3 / 10.92 * (3 / DistLength + (Math.PI / Leff) ^ 2 * 19 * DistLength / 60 + (Math.PI / Leff) ^ 4 * (DistLength) ^ 3 / 240)
                                    Fgx = (Math.PI / Leff) ^ 2 * (A * ((Xo - hx) ^ 2 * (Ixy / Iy) ^ 2 - 2 * Yo * (Xo - hx) * (Ixy / Iy) + hx ^ 2 + Yo ^ 2) + Ix + Iy)
                                    ' The web geometric stiffness uses the stress gradient over
                                    ' the web element. alp = (y0 - y1)/y0 is 0 for uniform stress,
                                    ' 1 when the web ends at the centroid, and 2 for y0 = 5, y1 =
                                    ' -5. A web whose far end is at or below 0.0001 ybar gets Fco
                                    ' = 0.
                                    If y0 > 0.0001 * ybar Then
                                        ' Ends closer together than 0.0001 ybar are treated as
                                        ' equal, giving alp = 0.
                                        If y0 - y1 < 0.0001 * ybar Then y1 = y0
                                        alp = (y0 - y1) / y0
                                        Fco = DistLength * tw * 9.869604401089358 / 13440 * (((45360 * (1 - alp) + 62160) * (Leff / DistLength) ^ 2 + 4421.582771688032 + (DistLength / Leff) ^ 2 * (53 + 3 * (1 - alp)) * 97.40909103400242) / (Math.PI ^ 4 + 276.348923230502 * (Leff / DistLength) ^ 2 + 420 * (Leff / DistLength) ^ 4))
                                        ' A negative Fco is clamped to zero rather than lowering
                                        ' the geometric stiffness.
                                        If Fco < 0 Then Fco = 0
                                    Else
                                        Fco = 0
                                    End If
                                    ' Kf is nonzero here only for the braced flange.
                                    Fcrd = (Fcrlx + Fcrdx + Kf) / (Fgx + Fco)
                                    ' yavg still holds the mean distance of the flagged flange
                                    ' element, because it is updated only after this block, and
                                    ' ybar/yavg lifts Fcrd to the extreme fiber. For example, Sx =
                                    ' 2, Fcrd = 30, ybar = 4 and yavg = 3.8 give M ≈ 63.2.
                                    M = Sx * Fcrd * (ybar / yavg)
                                    strMsg += "    Lcrd=" & DisplayLen1(Lcrd) & vbTab & strFeFormula & vbCrLf
                                    If Leff < Lcrd Then strMsg += "    L=" & DisplayLen1(Leff) & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "fe=" & DisplayForce(Fcrlx) & vbTab & strFweFormula & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "we=" & DisplayForce(Fcrdx) & vbTab & strFgFormula & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "=" & DisplayForce(Kf) & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "fg=" & DisplayLen2(Fgx) & vbTab & strFwgFormula & vbCrLf
                                    strMsg += "    k" & Symbol("f") & "wg=" & DisplayLen2(Fco) & vbTab & strCode & vbCrLf
                                    strMsg += "    Fcrd=" & DisplayStress(Fcrd) & vbTab & strFcrdFormula & vbCrLf
                                    strMsg += "    Mcrd=" & DisplayMoment(M) & vbTab & strMcrdFormula & vbCrLf
                                    ' Keeps the lowest moment and its trace.
                                    If M < Mcrd Then
                                        Mcrd = M
                                        strTraceDB = strMsg
                                    End If
                                End If
                                DistCal = False
                            End If
                            'adjusted check for distorsional buckling ratio to reduce
                            If y0 <= 0 Or y1 <= 0 Then Exit For
                            ' Both ends now lie strictly on the selected side. An element touching
                            ' or crossing the axis ended the pass just above, after possibly
                            ' serving as a web. A first element on the other side ends the pass at
                            ' once.
                            yavg = (y0 + y1) / 2
                            If yavg = 0 Then Exit For
                            'use stress in the distortional buckling calculations
                            Fyd = 1.28 * Math.Sqrt(E / (Fy * yavg / ybar))
                            ' The limit uses the stress at the element's mean depth, Fy *
                            ' yavg/ybar. With E = 29500, Fy = 50 and yavg/ybar = 0.5, the stress
                            ' is 25, Fyd ≈ 43.97, and the w/t limit is about 14.4, against 10.2 at
                            ' the extreme fiber.
                            If intElement <> intElem1 And Wd / t > 0.328 * Fyd Then
                                intElem2 = intElement
                                DistCal = True
                            End If
                        Next intElement
                    Next intDir
                End If
            End With
        Next intPart
        ' Either the minimum found or the 1.0E+10 sentinel.
        DistortionalBucklingMoment = Mcrd
    End Function
End Class
End Namespace
