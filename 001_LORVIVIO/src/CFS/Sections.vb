' Checks one member under combined axial load, moments and shears, and fills Check with reduced
' strengths, interaction sums with their report lines, and effective properties at the applied
' loads. It works in stages: it picks equation reference strings for the spec, blends gross and
' net section properties, then adjusts the applied moments for load eccentricity, the single-angle
' extra moment and P-delta. After that it finds the axial strength (global, local, distortional
' and one-flange-braced), then the flexural strength for each sign of moment about x and y, and
' finally the interaction ratios and per-part shears. Two pieces of state are shared across the
' stages: strTrace collects the report text, and each ResetProp/EffProp pair overwrites PropEff.
' Any read of PropEff therefore sees the most recent pair.
Namespace CFS
Partial Friend Class Section

#Region " Strength Check "

   '*******************************************************************************
   '
   'Purpose:  Member strength check
   '
   'Input:    Param - parameters
   '          blnFixCG - if True use gross CG
   '
   'Output:   Check - results
   '
   '*******************************************************************************
   Public Sub MemberCheck(ByVal Param As MemberParameters, ByRef Check As MemberCheck, Optional ByVal blnFixCG As Boolean = False)

      Dim Depth, OmegaC, PhiC, OmegaP, InvFe, Fn, Pne, SumIx, SumIy As Single
      Dim iPart, iFlange, iNext, iter As Short
      ' A holds the blended area only until the P-delta block. From there on it is reused as the
      ' amplification denominator, so all later code that needs the area uses Ag (the gross area)
      ' instead.
      Dim A, KLx, KLy, KLt, KLmin, KLtEff, KLr, Eo, Pi2E, Fy, Ag, Xo, Yo, ro, jx, jy, Ix, Iy, Ipolar, Ixy, J, Cw, IxyFactor As Single
      Dim t, FlangeLen, FlangeWid, Temp, OmegaRA, PhiRA, Omega, Phi, OmegaB, PhiB, PhiBL, PhiBD, PhiBR, OmegaM, PhiM As Single
      Dim InvSigEx, InvSigEy, InvSigT, InvSigExM, InvSigEyM, riMin, Spacing, C1, C2, C3, Fe As Single
      Dim SigX, SigY, SigXY, SigT, LambdaC, AeRatio, FprFy, Sf, MaLimit, QMnLimit, Work As Single
      Dim CoefA, CoefB, CoefC, CoefD As Double
      Dim ThetaC As Single
      ' Qd is first used as the single-angle trial moment and later as the Q term of the
      ' flexural-torsional cubic. The two uses never overlap, so reusing the variable is harmless.
      Dim Qd, Rd As Double
      Dim bOverLimit As Boolean
      Dim fmt, eqRef As String
      Dim Ratio1, Ratio2, Ratio3, RatioSum, RatioMax, LambdaL As Single
      Dim effType As Short
      Dim Pn, PnPart, Pcrl, Py, PyNet, Mnl, Mne, Mcre, Mcrl, Myield, MyNet, Lambda1, Lambda2, Pnd, Pd2, Pcrd, Mnd, Md2, Mcrd As Single
      Dim eqRefSex, eqRefSey, eqRefSt, eqRefCb, eqRefCtf, eqRefBuiltUp, eqRefLambdaC, eqRefFn1, eqRefFn2 As String
      Dim eqRefPnl, eqRefPnlEWM, eqRefPnlDSM2, eqRefPnlDSM1, eqRefPnlDSM3, eqRefPnd1, eqRefPnd2, eqRefPnd3, eqRefPnd As String
      Dim eqRefCylAe As String = String.Empty
      Dim eqRefCylPn As String = String.Empty
      Dim eqRefC1, eqRefC2, eqRefC3, eqRefPnOFB, eqRefFcrSym, eqRefFcrAnalytical, eqRefFcrUnsym As String
      Dim eqRefFnYield, eqRefFnInelastic, eqRefFnElastic, eqRefTFB As String
      Dim eqRefMnl As String = String.Empty
      ' The distortional references start empty because only the 2007-2012 branch and the final
      ' Else branch assign them. For every other spec the distortional lines in the trace show a
      ' blank reference.
      eqRefPnd1 = String.Empty
      eqRefPnd2 = String.Empty
      eqRefPnd3 = String.Empty
      Dim eqRefMnlEWM, eqRefMnlDSM2, eqRefMnlDSM1, eqRefMnlDSM3 As String
      Dim eqRefMnd1 As String = String.Empty
      Dim eqRefMnd2 As String = String.Empty
      Dim eqRefMnd3 As String = String.Empty
      Dim eqRefMnd, eqRefAlphaX, eqRefAlphaY, eqRefAlphaXLRFD, eqRefAlphaYLRFD As String

      ' A positive Material.N(2) selects the ASCE reference set, and this test is made before any
      ' spec-year test. The same test also routes the axial and flexural strengths through the
      ' iterative EtEo paths further down. Any spec that fails every helper test lands in the
      ' final Else branch.
      If Material.N(2) > 0 Then
         eqRefSex = "ASCE Eq. 3.3.1.2.1-6"
         eqRefSey = "ASCE Eq. 3.3.1.2.1-7"
         eqRefSt = "ASCE Eq. 3.3.1.2.1-8"
         eqRefCb = String.Empty
         eqRefCtf = String.Empty
         eqRefBuiltUp = String.Empty
         eqRefLambdaC = String.Empty
         eqRefFn1 = String.Empty
         eqRefFn2 = String.Empty
         eqRefPnlEWM = "ASCE Eq. 3.4-1"
         eqRefC1 = "NAS Eq. C4.6-2"
         eqRefC2 = "NAS Eq. C4.6-3"
         eqRefC3 = "NAS Eq. C4.6-4"
         eqRefPnOFB = "NAS Eq. C4.6-1"
         eqRefFcrSym = "ASCE Eq. 3.3.1.2-4"
         eqRefFcrAnalytical = "Analytical"
         eqRefFcrUnsym = "ASCE Eq. 3.3.1.2-5"
         eqRefFnYield = String.Empty
         eqRefFnInelastic = String.Empty
         eqRefFnElastic = String.Empty
         eqRefMnlEWM = "ASCE Eq. 3.3.1.2-1"
         eqRefTFB = "NAS Eq. C3.1.3-1"
         eqRefAlphaX = "ASCE Eq. 3.5-4"
         eqRefAlphaY = "ASCE Eq. 3.5-4"
         eqRefAlphaXLRFD = "ASCE Eq. 3.5-4"
         eqRefAlphaYLRFD = "ASCE Eq. 3.5-4"

      ElseIf CFS.IsSpec1999(Param.Spec) Then
         eqRefSex = "AISI Eq. C3.1.2.1-7"
         eqRefSey = "AISI Eq. C3.1.2.1-8"
         eqRefSt = "AISI Eq. C3.1.2.1-9"
         eqRefCb = "AISI Eq. C3.1.2.1-10"
         eqRefCtf = "AISI Eq. C3.1.2.1-11"
         eqRefBuiltUp = String.Empty
         eqRefLambdaC = "AISI Eq. C4-4"
         eqRefFn1 = "AISI Eq. C4-2"
         eqRefFn2 = "AISI Eq. C4-3"
         eqRefPnlEWM = "AISI Eq. C4-1"
         eqRefC1 = "AISI Eq. C4.4-2"
         eqRefC2 = "AISI Eq. C4.4-3"
         eqRefC3 = "AISI Eq. C4.4-5"
         eqRefPnOFB = "AISIEq.  C4.4-1"
         eqRefFcrSym = "AISI Eq. C3.1.2.1-5"
         eqRefFcrAnalytical = "Analytical"
         eqRefFcrUnsym = "AISI Eq. C3.1.2.1-6"
         eqRefFnYield = "AISI Eq. C3.1.2.1-2"
         eqRefFnInelastic = "AISI Eq. C3.1.2.1-3"
         eqRefFnElastic = "AISI Eq. C3.1.2.1-4"
         eqRefMnlEWM = "AISI Eq. C3.1.2.1-1"
         eqRefTFB = "AISI Eq. C3.1.3-1"
         eqRefAlphaX = "AISI Eq. C5.2.1-4"
         eqRefAlphaY = "AISI Eq. C5.2.1-5"
         eqRefAlphaXLRFD = "AISI Eq. C5.2.2-4"
         eqRefAlphaYLRFD = "AISI Eq. C5.2.2-5"

      ElseIf CFS.IsSpec2001(Param.Spec) Then
         eqRefSex = "NAS Eq. C3.1.2.1-7"
         eqRefSey = "NAS Eq. C3.1.2.1-8"
         eqRefSt = "NAS Eq. C3.1.2.1-9"
         eqRefCb = "NAS Eq. C3.1.2.1-10"
         eqRefCtf = "NAS Eq. C3.1.2.1-11"
         eqRefBuiltUp = "NAS Eq. C4.5-1"
         eqRefLambdaC = "NAS Eq. C4-4"
         eqRefFn1 = "NAS Eq. C4-2"
         eqRefFn2 = "NAS Eq. C4-3"
         eqRefPnlEWM = "NAS Eq. C4-1"
         eqRefC1 = "NAS Eq. C4.6-2"
         eqRefC2 = "NAS Eq. C4.6-3"
         eqRefC3 = "NAS Eq. C4.6-4"
         eqRefPnOFB = "NAS Eq. C4.6-1"
         eqRefFcrSym = "NAS Eq. C3.1.2.1-5"
         eqRefFcrAnalytical = "Analytical"
         eqRefFcrUnsym = "NAS Eq. C3.1.2.1-6"
         eqRefFnYield = "NAS Eq. C3.1.2.1-2"
         eqRefFnInelastic = "NAS Eq. C3.1.2.1-3"
         eqRefFnElastic = "NAS Eq. C3.1.2.1-4"
         eqRefMnlEWM = "NAS Eq. C3.1.2.1-1"
         eqRefTFB = "NAS Eq. C3.1.3-1"
         eqRefAlphaX = "NAS Eq. C5.2.1-4"
         eqRefAlphaY = "NAS Eq. C5.2.1-5"
         eqRefAlphaXLRFD = "NAS Eq. C5.2.2-4"
         eqRefAlphaYLRFD = "NAS Eq. C5.2.2-5"

      ElseIf CFS.IsSpec2004(Param.Spec) Then
         eqRefSex = "NAS Eq. C3.1.2.1-6"
         eqRefSey = "NAS Eq. C3.1.2.1-7"
         eqRefSt = "NAS Eq. C3.1.2.1-8"
         eqRefCb = "NAS Eq. C3.1.2.1-9"
         eqRefCtf = "NAS Eq. C3.1.2.1-10"
         eqRefBuiltUp = "NAS Eq. C4.5-1"
         eqRefLambdaC = "NAS Eq. C4-4"
         eqRefFn1 = "NAS Eq. C4-2"
         eqRefFn2 = "NAS Eq. C4-3"
         eqRefPnlEWM = "NAS Eq. C4-1"
         eqRefC1 = "NAS Eq. C4.6-2"
         eqRefC2 = "NAS Eq. C4.6-3"
         eqRefC3 = "NAS Eq. C4.6-4"
         eqRefPnOFB = "NAS Eq. C4.6-1"
         eqRefFcrSym = "NAS Eq. C3.1.2.1-4"
         eqRefFcrAnalytical = "Analytical"
         eqRefFcrUnsym = "NAS Eq. C3.1.2.1-5"
         eqRefFnYield = String.Empty
         eqRefFnInelastic = "NAS Eq. C3.1.2.1-2"
         eqRefFnElastic = "NAS Eq. C3.1.2.1-3"
         eqRefMnlEWM = "NAS Eq. C3.1.2.1-1"
         eqRefTFB = "NAS Eq. C3.1.3-1"
         eqRefAlphaX = "NAS Eq. C5.2.1-4"
         eqRefAlphaY = "NAS Eq. C5.2.1-5"
         eqRefAlphaXLRFD = "NAS Eq. C5.2.2-4"
         eqRefAlphaYLRFD = "NAS Eq. C5.2.2-5"

      ElseIf CFS.IsSpec2007(Param.Spec) Or CFS.IsSpec2010(Param.Spec) Or CFS.IsSpec2012(Param.Spec) Then
         eqRefSex = "NAS Eq. C3.1.2.1-11"
         eqRefSey = "NAS Eq. C3.1.2.1-8"
         eqRefSt = "NAS Eq. C3.1.2.1-9"
         eqRefCb = "NAS Eq. C3.1.2.1-6"
         eqRefCtf = "NAS Eq. C3.1.2.1-12"
         eqRefBuiltUp = "NAS Eq. D1.2-1"
         eqRefLambdaC = "NAS Eq. C4.1-4"
         eqRefFn1 = "NAS Eq. C4.1-2"
         eqRefFn2 = "NAS Eq. C4.1-3"
         eqRefPnlEWM = "NAS Eq. C4.1-1"
         eqRefPnd1 = "NAS Eq. C4.2-1"
         eqRefPnd2 = "NAS Eq. 1.2.1-14"
         eqRefPnd3 = "NAS Eq. C4.2-2"
         eqRefC1 = "NAS Eq. D6.1.3-2"
         eqRefC2 = "NAS Eq. D6.1.3-3"
         eqRefC3 = "NAS Eq. D6.1.3-4"
         eqRefPnOFB = "NAS Eq. D6.1.3-1"
         eqRefFcrSym = "NAS Eq. C3.1.2.1-4"
         eqRefFcrAnalytical = "Analytical"
         eqRefFcrUnsym = "NAS Eq. C3.1.2.1-10"
         eqRefFnYield = String.Empty
         eqRefFnInelastic = "NAS Eq. C3.1.2.1-2"
         eqRefFnElastic = "NAS Eq. C3.1.2.1-3"
         eqRefMnlEWM = "NAS Eq. C3.1.2.1-1"
         eqRefMnd1 = "NAS Eq. C3.1.4-1"
         eqRefMnd2 = "NAS Eq. 1.2.2-25"
         eqRefMnd3 = "NAS Eq. C3.1.4-2"
         eqRefTFB = "NAS Eq. D6.1.1-1"
         eqRefAlphaX = "NAS Eq. C5.2.1-4"
         eqRefAlphaY = "NAS Eq. C5.2.1-5"
         eqRefAlphaXLRFD = "NAS Eq. C5.2.2-4"
         eqRefAlphaYLRFD = "NAS Eq. C5.2.2-5"

      Else 'Spec2016

         ' This branch is reached by every spec not matched above, not only by one that is
         ' strictly 2016.
         eqRefSex = "NAS Eq. F2.1.2-2"
         eqRefSey = "NAS Eq. F2.1.1-4"
         eqRefSt = "NAS Eq. F2.1.1-5"
         eqRefCb = "NAS Eq. F2.1.1-2"
         eqRefCtf = "NAS Eq. F2.1.2-3"
         eqRefBuiltUp = "NAS Eq. I1.2-1"
         eqRefLambdaC = "NAS Eq. E2-4"
         eqRefFn1 = "NAS Eq. E2-2"
         eqRefFn2 = "NAS Eq. E2-3"
         eqRefPnlEWM = "NAS Eq. E3.1-1"
         eqRefPnd1 = "NAS Eq. E4.2-1"
         eqRefPnd2 = "NAS Eq. E4.2-2"
         eqRefPnd3 = "NAS Eq. E4.1-2"
         eqRefC1 = "NAS Eq. I6.2.3-2"
         eqRefC2 = "NAS Eq. I6.2.3-3"
         eqRefC3 = "NAS Eq. I6.2.3-4"
         eqRefPnOFB = "NAS Eq. I6.2.3-1"
         eqRefFcrSym = "NAS Eq. F2.1.1-1"
         eqRefFcrAnalytical = "Analytical"
         eqRefFcrUnsym = "NAS Eq. F2.1.2-1"
         eqRefFnYield = "NAS Eq. F2.1-2"
         eqRefFnInelastic = "NAS Eq. F2.1-3"
         eqRefFnElastic = "NAS Eq. F2.1-4"
         eqRefMnlEWM = "NAS Eq. F3.1-1"
         eqRefMnd1 = "NAS Eq. F4.2-1"
         eqRefMnd2 = "NAS Eq. F4.2-2"
         eqRefMnd3 = "NAS Eq. F4.1-2"
         eqRefTFB = "NAS Eq. I6.2.1-1"
         eqRefAlphaX = "NAS Eq. C1.2.1.1-3"
         eqRefAlphaY = "NAS Eq. C1.2.1.1-3"
         eqRefAlphaXLRFD = "NAS Eq. C1.2.1.1-3"
         eqRefAlphaYLRFD = "NAS Eq. C1.2.1.1-3"

      End If

      'direct strength method references
      eqRefPnlDSM1 = "NAS Eq. 1.2.1-5"
      ' The direct-strength references default to the older numbering, with "(2012)" marking the
      ' net-section cap equation. The 2012 and 2016 specs overwrite all six of them.
      eqRefPnlDSM2 = "NAS Eq. 1.2.1-6"
      eqRefPnlDSM3 = "NAS Eq. 1.2.1-9 (2012)"
      eqRefMnlDSM1 = "NAS Eq. 1.2.2-5"
      eqRefMnlDSM2 = "NAS Eq. 1.2.2-6"
      eqRefMnlDSM3 = "NAS Eq. 1.2.2-16 (2012)"
      If CFS.IsSpec2012(Param.Spec) Then
         eqRefPnlDSM1 = "NAS Eq. 1.2.1-5"
         eqRefPnlDSM2 = "NAS Eq. 1.2.1-6"
         eqRefPnlDSM3 = "NAS Eq. 1.2.1-9"
         eqRefMnlDSM1 = "NAS Eq. 1.2.2-7"
         eqRefMnlDSM2 = "NAS Eq. 1.2.2-8"
         eqRefMnlDSM3 = "NAS Eq. 1.2.2-16"
      ElseIf CFS.IsSpec2016(Param.Spec) Then
         eqRefPnlDSM1 = "NAS Eq. E3.2.1-1"
         eqRefPnlDSM2 = "NAS Eq. E3.2.1-2"
         eqRefPnlDSM3 = "NAS Eq. E3.2.2-2"
         eqRefMnlDSM1 = "NAS Eq. F3.2.1-1"
         eqRefMnlDSM2 = "NAS Eq. F3.2.1-2"
         eqRefMnlDSM3 = "NAS Eq. F3.2.2-2"
      End If

      Dim strNoLTB, Fcr_String, Fn_String As String

      'strings for printing
      If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2016 Then
         ' These labels change only the trace text, never the computed numbers.
         Fcr_String = "Fcre"
         Fn_String = "Fn"
      Else
         Fcr_String = "Fe"
         Fn_String = "Fc"
      End If

      'reset to 0
      strTrace = String.Empty

      'message header
      Check.Msg = Strength.Msg

      'elastic modulus & yield stress
      Eo = Material.Eo(2)
      ' Fy is reloaded from Material.Fy(2) several times below because the flexural blocks
      ' overwrite it with the stress for each direction from Stress.
      Fy = Material.Fy(2)

      'properties
      Dim NetPart As Single = NetRatio
      ' NetPart blends gross and net properties linearly. A value of 0 gives pure gross
      ' properties; for example, 0.25 gives 0.75 times gross plus 0.25 times net. It is forced to
      ' 0 for ASCE material and for any spec before 2016.
      If Material.N(2) > 0 Or CFS.SpecYear(Param.Spec) < 2016 Then NetPart = 0

      Xo = Prop.Xo * (1 - NetPart) + Prop.Xon * NetPart
      Yo = Prop.Yo * (1 - NetPart) + Prop.Yon * NetPart
      jx = Prop.jx * (1 - NetPart) + Prop.jxn * NetPart
      jy = Prop.jy * (1 - NetPart) + Prop.jyn * NetPart
      Ix = Prop.Ix * (1 - NetPart) + Prop.Ixn * NetPart
      Iy = Prop.Iy * (1 - NetPart) + Prop.Iyn * NetPart
      Ixy = Prop.Ixy * (1 - NetPart) + Prop.Ixyn * NetPart
      J = Prop.J * (1 - NetPart) + Prop.Jn * NetPart
      ' Cw is not blended: any nonzero NetPart switches it wholly to the net value Prop.Cwn.
      Cw = IIf(NetPart = 0, Prop.Cw, Prop.Cwn)
      A = Prop.A * (1 - NetPart) + Prop.An * NetPart

      ' This is the polar moment about the point offset by (Xo, Yo), found with the parallel-axis
      ' term. ro is the matching radius and enters every torsional and flexural-torsional buckling
      ' formula below.
      Ipolar = Ix + Iy + A * (Xo ^ 2 + Yo ^ 2)
      ro = Math.Sqrt(Ipolar / A)

      ' Ag stays the gross area even when the other properties are blended. The inverse buckling
      ' stresses, Pne and the amplification factors all use Ag.
      Ag = Prop.A

      ' An effective length of zero on an axis means that axis is fully braced. Its inverse
      ' buckling stress becomes 0, and its eccentricity moment is skipped.
      KLx = Param.Kx * Param.Lx
      KLy = Param.Ky * Param.Ly
      KLt = Param.Kt * Param.Lt
      If Material.N(2) = 0 Then
         ' OmegaRA and PhiRA replace the normal factors whenever EffProp reports a rational
         ' analysis or Strength flags a strength as not qualified.
         OmegaRA = 2 : PhiRA = IIf(CFS.IsSpecLSD(Param.Spec), 0.75, 0.8)
      Else
         OmegaRA = 2.15 : PhiRA = 0.8
      End If

      'initialize upper bound for effective widths
      Check.Mx = Param.Mx
      Check.My = Param.My

      'initialize effective properties object
      ResetProp(Me, EffectivePropertiesTypes.effGross)

      'ignore P-delta with DSM
      If DSM.UseDSM And DSM.Pcrl > 0 Then blnFixCG = True
      'ignore P-delta with new direct strength design spec
      If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2016 Then blnFixCG = True
      'find effective properties for P
      If Param.P > 0 And Not blnFixCG Then EffProp(Me, Param.P, 0, 0, EffectivePropertiesTypes.effGross, Param.Spec)

      'calculate additional moments due to eccentricity of P
      If KLx > 0 Then Check.Mx = Check.Mx + Param.P * (Param.ey - PropEff.Ycg)
      ' The eccentricity moment is P times the distance from the load point (ex, ey) to PropEff's
      ' centroid; the line above does the same for Mx with ey. If blnFixCG was set (by the caller,
      ' by DSM with Pcrl > 0, or by a 2016+ non-ASCE spec), EffProp did not run and PropEff keeps
      ' the state ResetProp gave it. Example: P=10, ey=0.5 and PropEff.Ycg=-0.2 add 7 to Mx.
      If KLy > 0 Then Check.My = Check.My + Param.P * (Param.ex - PropEff.Xcg)

      'trace info
      If Param.P <> 0 And (KLx > 0 Or KLy > 0) Then
         ' For tension (P < 0) only T = -P is reported. No centroid shift is shown because EffProp
         ' ran only for compression.
         If Param.P > 0 Then
            strTrace = strTrace & "Axial Load Eccentricity, P=" & Units.DisplayForce(Param.P) & vbCrLf
            If blnTraceEffProp And Not IsCylinder() Then strTrace = strTrace & PropEff.Trace & vbCrLf
            strTrace = strTrace & "  Center of gravity shift: x=" & Units.DisplayLen1(PropEff.Xcg - Prop.Xcg) & ", y=" & Units.DisplayLen1(PropEff.Ycg - Prop.Ycg) & vbCrLf
         Else
            strTrace = strTrace & "Axial Load Eccentricity, T=" & Units.DisplayForce(-Param.P) & vbCrLf
         End If

         ' ex and ey are in the same frame as Prop.Xcg, so the overall eccentricity is the
         ' specified value minus the effective centroid.
         strTrace = strTrace & "  Initial eccentricity: x=" & Units.DisplayLen1(-Prop.Xcg) & ", y=" & Units.DisplayLen1(-Prop.Ycg) & vbCrLf
         strTrace = strTrace & "  Specified eccentricity: x=" & Units.DisplayLen1(Param.ex) & ", y=" & Units.DisplayLen1(Param.ey) & vbCrLf
         strTrace = strTrace & "  Overall eccentricity: x=" & Units.DisplayLen1(Param.ex - PropEff.Xcg) & ", y=" & Units.DisplayLen1(Param.ey - PropEff.Ycg) & vbCrLf
         If KLx <= 0 Then strTrace = strTrace & "  Fully braced about X axis" & vbCrLf
         If KLy <= 0 Then strTrace = strTrace & "  Fully braced about Y axis" & vbCrLf
         ' This recomputes the eccentricity moments for display only. A braced axis shows zero.
         strTrace = strTrace & "  Additional moments: My=" & Units.DisplayMoment(IIf(KLy > 0, Param.P * (Param.ex - PropEff.Xcg), 0)) & ", Mx=" & Units.DisplayMoment(IIf(KLx > 0, Param.P * (Param.ey - PropEff.Ycg), 0)) & vbCrLf & vbCrLf
      End If

      'single angle section - additional moment PL/1000
      If nPart = 1 And Part(1).nElem = 2 And Prop.Symmetry > 1 And Param.P > 0 Then

         ' The single-angle step needs one part with two elements, Prop.Symmetry above 1 and
         ' compression. Its ResetProp/EffProp overwrites PropEff, so the eccentricity moments and
         ' their trace must be computed before this point. The effective area at Ag*Fyacf decides
         ' whether the extra moment is considered.
         ResetProp(Me, EffectivePropertiesTypes.effGross)
         EffProp(Me, Ag * Stress.Fyacf, 0, 0, EffectivePropertiesTypes.effGross, Param.Spec)
         ' The extra moment is considered for the 1999 spec, when the angle loses area at that
         ' stress, or when the two legs differ in length.
         If CFS.IsSpec1999(Param.Spec) Or PropEff.A < Ag Or Part(1).Element(1).Len <> Part(1).Element(2).Len Then
            ' The axis is chosen by comparing |jy| with |jx|. If |jy| is larger, the PL/1000
            ' moment goes on Mx with jy's sign; otherwise it goes on My with jx's sign. If the
            ' chosen axis is braced (KL = 0), nothing is added.
            If Math.Abs(jy) > Math.Abs(jx) Then
               If KLx > 0 Then
                  strTrace = strTrace & "Angle Section" & vbCrLf
                  strTrace = strTrace & "  Additional moment Mx=PL/1000=" & Units.DisplayMoment(Math.Sign(jy) * Param.P * Param.Lx / 1000) & vbCrLf
                  ' Qd is a trial moment. It replaces Check.Mx only if its ratio to the fully
                  ' braced strength for its sign exceeds the current ratio. Example: Mx=0, P=10
                  ' and Lx=120 give Qd=±1.2; Ratio2 is then above Ratio1 = 0, so the moment is
                  ' applied.
                  Qd = Check.Mx + Math.Sign(jy) * Param.P * Param.Lx / 1000
                  If Check.Mx >= 0 Then
                     Ratio1 = Check.Mx / Strength.Maxop
                  Else
                     Ratio1 = -Check.Mx / Strength.Maxon
                  End If
                  If Qd >= 0 Then
                     Ratio2 = Qd / Strength.Maxop
                  Else
                     Ratio2 = -Qd / Strength.Maxon
                  End If
                  ' Because the ratios are compared, an added term that would shrink |M| (because
                  ' its sign opposes the existing moment) is discarded. The extra moment can
                  ' therefore never lower the demand ratio.
                  If Ratio2 > Ratio1 Then
                     Check.Mx = Qd
                  Else
                     strTrace = strTrace & "  Not applied because it results in a lower interaction value." & vbCrLf
                  End If
                  strTrace = strTrace & vbCrLf
               End If
            ElseIf KLy > 0 Then
               strTrace = strTrace & "Angle Section" & vbCrLf
               strTrace = strTrace & "  Additional moment My=PL/1000=" & Units.DisplayMoment(Math.Sign(jx) * Param.P * Param.Ly / 1000) & vbCrLf
               ' This mirrors the Mx case for My, using Ly, jx's sign and the y-axis fully braced
               ' strengths.
               Qd = Check.My + Math.Sign(jx) * Param.P * Param.Ly / 1000
               If Check.My >= 0 Then
                  Ratio1 = Check.My / Strength.Mayop
               Else
                  Ratio1 = -Check.My / Strength.Mayon
               End If
               If Qd >= 0 Then
                  Ratio2 = Qd / Strength.Mayop
               Else
                  Ratio2 = -Qd / Strength.Mayon
               End If
               If Ratio2 > Ratio1 Then
                  Check.My = Qd
               Else
                  strTrace = strTrace & "  Not applied because it results in a lower interaction value." & vbCrLf
               End If
               strTrace = strTrace & vbCrLf
            End If
         End If
      End If

      'elastic buckling stresses (inverse)
      Pi2E = Math.PI * Math.PI * Eo
      ' Each elastic buckling stress is stored inverted: Ag*KL²/(π²E*I) = 1/σ. A braced axis (KL =
      ' 0) then gives 0 rather than an infinite stress, so taking the maximum inverse picks the
      ' lowest, governing stress. Example: I/Ag = 4 and KLx = 100 give (KL/r)² = 2500, so InvSigEx
      ' = 2500/π²E.
      InvSigEx = Ag * KLx ^ 2 / (Pi2E * Ix)
      InvSigEy = Ag * KLy ^ 2 / (Pi2E * Iy)
      ' Only the M copies receive the built-up slenderness correction. The unmodified InvSigEx and
      ' InvSigEy still feed lateral-torsional buckling and the moment amplification.
      InvSigExM = InvSigEx
      InvSigEyM = InvSigEy

      ' IxyFactor is 1 when Ixy = 0 and falls below 1 as Ixy grows relative to sqrt(Ix*Iy). It
      ' scales Mcre for sections whose axes are not principal.
      IxyFactor = 1 - Ixy ^ 2 / (Ix * Iy)

      'slenderness
      KLr = CFS.Min(KLx, KLy) / Prop.R2
      KLr = CFS.Max(KLr, KLx / Prop.Rx, KLy / Prop.Ry)

      'if fully braced on one axis
      If Param.iBrcFlg = Flanges.flgBottom Or Param.iBrcFlg = Flanges.flgTop Then KLr = KLx / Prop.Rx
      ' Combined with the line above: bracing a top or bottom flange leaves only the x-axis
      ' slenderness, and bracing a left or right flange leaves only the y-axis slenderness.
      If Param.iBrcFlg = Flanges.flgLeft Or Param.iBrcFlg = Flanges.flgRight Then KLr = KLy / Prop.Ry

      'P-delta effects
      If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2016 And Param.P > 0 Then
         ' For 2016+ non-ASCE compression the moments are amplified by B1 = max(Cm/(1 - α*P/Pe),
         ' 1), with α = 1.6 for ASD and 1 otherwise. P*InvSigEx/Ag equals P/Pex. Example: ASD with
         ' P/Pex = 0.2 and Cmx = 0.85 gives a denominator of 0.68, so B1 = 1.25. The 2016
         ' interaction later divides the moments without any alpha term.
         Dim B1 As Single
         strTrace = strTrace & "P-" & Symbol("d") & " effects" & vbCrLf
         A = IIf(CFS.IsSpecASD(Param.Spec), 1.6, 1)
         A = 1 - A * Param.P * InvSigEx / Ag
         If A > 0 Then B1 = CFS.Max(Param.Cmx / A, 1) Else B1 = 1
         Check.Mx = Check.Mx * B1
         strTrace = strTrace & "  B1x=" & Units.DisplayNone(B1) & vbTab & eqRefAlphaX & vbCrLf

         A = IIf(CFS.IsSpecASD(Param.Spec), 1.6, 1)
         A = 1 - A * Param.P * InvSigEy / Ag
         If A > 0 Then B1 = CFS.Max(Param.Cmy / A, 1) Else B1 = 1
         Check.My = Check.My * B1
         strTrace = strTrace & "  B1y=" & Units.DisplayNone(B1) & vbTab & eqRefAlphaY & vbCrLf
      End If

      'axial compression strength

      If Param.P >= 0 Then
         strTrace = strTrace & "Axial Compression Strength" & vbCrLf
         ' sqrt(InvSig*π²E) turns each inverse back into KL/r. A braced axis shows 0.
         strTrace = strTrace & "  (KL/r)x=" & Units.DisplayNone(Math.Sqrt(InvSigExM * Pi2E)) & ", (KL/r)y=" & Units.DisplayNone(Math.Sqrt(InvSigEyM * Pi2E)) & vbCrLf
      End If

      'check for built-up section
      Spacing = ConnSpacing
      ' The built-up correction applies only to specs after 1999 with non-ASCE material. The
      ' spacing is never allowed to exceed the longer unbraced length.
      If CFS.IsSpec1999(Param.Spec) Or Material.N(2) > 0 Then Spacing = 0

      If Spacing > CFS.Max(Param.Lx, Param.Ly) Then Spacing = CFS.Max(Param.Lx, Param.Ly)

      ' The correction needs more than one part and a positive spacing. Otherwise the M inverses
      ' keep their unmodified values.
      If nPart > 1 And Spacing > 0 Then

         'use R2 as first guess
         riMin = Prop.R2

         'find minimum ri for all parts
         For iPart = 1 To nPart
            ' Each part's minimum principal radius is sqrt(Imin/A), with Imin = (Ix+Iy)/2 -
            ' sqrt(((Ix-Iy)/2)² + Ixy²). riMin starts at Prop.R2 and keeps the smallest value
            ' found. SumIx and SumIy start at 0, the VB default for locals, and add up the parts'
            ' own inertias.
            With Part(iPart)
               Temp = Math.Sqrt(((.Ix + .Iy) / 2 - Math.Sqrt((.Ix - .Iy) ^ 2 / 4 + .Ixy ^ 2)) / .A)
               If Temp < riMin Then riMin = Temp
               SumIx = SumIx + .Ix
               SumIy = SumIy + .Iy
            End With
         Next iPart

         ' The modified slenderness (KL/r)m² = (KL/r)² + (a/ri)² is added in inverse form. It is
         ' applied on an axis only when the assembled inertia exceeds the parts' own sum by more
         ' than 1%, or when |Ixy/Ipolar| exceeds 0.001. Example: a/ri = 50 adds 2500/π²E to that
         ' axis's inverse.
         If Ix > 1.01 * SumIx Or Math.Abs(Ixy / Ipolar) > 0.001! Then
            InvSigExM = InvSigExM + (Spacing / riMin) ^ 2 / Pi2E
         End If
         If Iy > 1.01 * SumIy Or Math.Abs(Ixy / Ipolar) > 0.001! Then
            InvSigEyM = InvSigEyM + (Spacing / riMin) ^ 2 / Pi2E
         End If

         If Param.P >= 0 Then
            strTrace = strTrace & "  Built-Up Member - Modified column slenderness" & vbCrLf
            strTrace = strTrace & "    Connector spacing a=" & Units.DisplayLen1(Spacing) & ", ri=" & Units.DisplayLen1(riMin) & vbCrLf
            strTrace = strTrace & "    (KL/r)x=" & Units.DisplayNone(Math.Sqrt(InvSigExM * Pi2E)) & ", (KL/r)y=" & Units.DisplayNone(Math.Sqrt(InvSigEyM * Pi2E)) & vbTab & eqRefBuiltUp & vbCrLf
         End If

         ' This is a warning only; the strength is not changed.
         If Spacing / riMin > 0.5 * KLr And Param.P > 0 Then
            Check.Msg = Check.Msg & "Connector spacing: a/ri exceeds 0.5KL/r." & vbCrLf
         End If

      End If

      'torsional buckling
      If KLt > 0 Then
         ' InvSigT = Ag*ro²/(Eo(5)*J + π²E*Cw/KLt²). A torsionally braced member (KLt = 0) gets 0,
         ' so the torsional mode drops out of every maximum below.
         InvSigT = Ag * ro ^ 2 / (Material.Eo(5) * J + Pi2E * Cw / KLt ^ 2)
      Else
         InvSigT = 0
      End If

      If Param.P >= 0 Then
         ' A zero inverse is printed as the Symbol placeholder instead of being divided into,
         ' which avoids 1/0.
         strTrace = strTrace & "  " & Symbol("s") & "ex="
         If InvSigExM > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigExM)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSex & vbCrLf
         strTrace = strTrace & "  " & Symbol("s") & "ey="
         If InvSigEyM > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigEyM)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSey & vbCrLf
         strTrace = strTrace & "  " & Symbol("s") & "t="
         If InvSigT > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigT)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSt & vbCrLf

         'governing elastic buckling stress (largest inverse)
         InvFe = CFS.Max(InvSigT, InvSigExM, InvSigEyM)
         KLmin = CFS.Min(KLx, KLy)
         If KLmin <> 0 Then
            If KLt = 0 Then
               ' With no torsional length, the extra candidate is the Euler stress about R2 at the
               ' shorter of the two flexural lengths.
               Fe = Pi2E / (KLmin / Prop.R2) ^ 2
               If 1 / Fe > InvFe Then InvFe = 1 / Fe
            Else
               'flexural-torsional buckling - cubic equation
               SigX = Pi2E * Ix / (Ag * KLmin ^ 2)
               SigY = Pi2E * Iy / (Ag * KLmin ^ 2)
               SigXY = Pi2E * Ixy / (Ag * KLmin ^ 2)
               KLtEff = KLt
               ' KLtEff drops to 0.7*Lt when Lt is under 0.99*KLmin, 0.7 < Kt <= 1, and Kx, Ky <=
               ' 1. It is then capped at KLmin, so the length ratio in the offset terms never
               ' exceeds 1.
               If Param.Lt < 0.99 * KLmin And Param.Kt > 0.7 And Param.Kt <= 1 And Param.Kx <= 1 And Param.Ky <= 1 Then KLtEff = 0.7 * Param.Lt
               If KLtEff > KLmin Then KLtEff = KLmin
               SigT = (Material.Eo(5) * J + Pi2E * Cw / KLtEff ^ 2) / (Ag * ro ^ 2)
               CoefA = 1 - (Yo / ro) ^ 2 * (KLtEff / KLmin) ^ 2 - (Xo / ro) ^ 2 * (KLtEff / KLmin) ^ 2
               CoefB = SigX * (1 - (Yo / ro) ^ 2 * (KLtEff / KLmin) ^ 2) + SigY * (1 - (Xo / ro) ^ 2 * (KLtEff / KLmin) ^ 2) + SigT - 2 * SigXY * Xo * Yo / ro ^ 2 * (KLtEff / KLmin) ^ 2
               CoefC = SigX * SigY + SigX * SigT + SigY * SigT - SigXY ^ 2
               CoefD = (SigX * SigY - SigXY ^ 2) * SigT
               CoefB /= CoefA
               CoefC /= CoefA
               CoefD /= CoefA
               Qd = CoefB * CoefB / 9 - CoefC / 3
               Rd = CoefB * CoefB * CoefB / 27 - CoefB * CoefC / 6 + CoefD / 2
               ' Rounding can push Q slightly below 0 or |R| slightly above Q^1.5. The clamps keep
               ' Sqrt and Acos inside their domains. When Q = 0, all three roots collapse to B/3.
               If Qd < 0 Then Qd = 0
               If Math.Abs(Rd) > Qd ^ 1.5 Then Rd = Math.Sign(Rd) * Qd ^ 1.5
               If Qd > 0 Then
                  ThetaC = Math.Acos(Rd / Qd ^ 1.5)
               Else
                  ThetaC = 0
               End If
               ' This is the trigonometric form, so the three roots lie at θ/3, (θ+2π)/3 and
               ' (θ+4π)/3 around B/3. Each positive root is a candidate, and the smallest positive
               ' root governs because it has the largest inverse.
               Fe = 2 * Math.Sqrt(Qd) * Math.Cos(ThetaC / 3) + CoefB / 3
               If Fe > 0 AndAlso 1 / Fe > InvFe Then InvFe = 1 / Fe
               Fe = 2 * Math.Sqrt(Qd) * Math.Cos((ThetaC + 2 * Math.PI) / 3) + CoefB / 3
               If Fe > 0 AndAlso 1 / Fe > InvFe Then InvFe = 1 / Fe
               Fe = 2 * Math.Sqrt(Qd) * Math.Cos((ThetaC + 4 * Math.PI) / 3) + CoefB / 3
               If Fe > 0 AndAlso 1 / Fe > InvFe Then InvFe = 1 / Fe
            End If
         End If

         'flexural-torsional buckling about x
         If InvSigExM > 0 And InvSigT > 0 Then
            ' The two-mode buckling about x takes the smaller root: Fe = [(σex+σt) -
            ' sqrt((σex+σt)² - 4βσexσt)]/(2β), with β = 1 - (Xo/ro)²(KLtEff/KLx)². It uses the
            ' built-up-modified σex. Example: σex = σt = 100 and β = 0.5 give (200 - 141.4)/1 =
            ' 58.6.
            SigX = 1 / InvSigExM
            KLtEff = KLt
            If Param.Lt < 0.99 * KLx And Param.Kt > 0.7 And Param.Kt <= 1 And Param.Kx <= 1 Then KLtEff = 0.7 * Param.Lt
            If KLtEff > KLx Then KLtEff = KLx
            SigT = (Material.Eo(5) * J + Pi2E * Cw / KLtEff ^ 2) / (Ag * ro ^ 2)
            CoefB = 1 - (Xo / ro) ^ 2 * (KLtEff / KLx) ^ 2
            Fe = (SigX + SigT - Math.Sqrt((SigX + SigT) ^ 2 - 4 * CoefB * SigX * SigT)) / (2 * CoefB)
            If 1 / Fe > InvFe Then InvFe = 1 / Fe
         End If

         'flexural-torsional buckling about y
         If InvSigEyM > 0 And InvSigT > 0 Then
            ' This is the same two-mode formula about y, using σey, Yo, KLy and Ky in its length
            ' rule.
            SigY = 1 / InvSigEyM
            KLtEff = KLt
            If Param.Lt < 0.99 * KLy And Param.Kt > 0.7 And Param.Kt <= 1 And Param.Ky <= 1 Then KLtEff = 0.7 * Param.Lt
            If KLtEff > KLy Then KLtEff = KLy
            SigT = (Material.Eo(5) * J + Pi2E * Cw / KLtEff ^ 2) / (Ag * ro ^ 2)
            CoefB = 1 - (Yo / ro) ^ 2 * (KLtEff / KLy) ^ 2
            Fe = (SigY + SigT - Math.Sqrt((SigY + SigT) ^ 2 - 4 * CoefB * SigY * SigT)) / (2 * CoefB)
            If 1 / Fe > InvFe Then InvFe = 1 / Fe
         End If

         'torsional buckling with continuous bracing
         If InvSigT > 0 Then
            ' For continuous bracing, Fe is the positive root of CoefA*Fe² + CoefB*Fe - CoefB*σt =
            ' 0, where σt = 1/InvSigT. CoefB can be formed safely because InvSigT > 0 implies KLt
            ' > 0.
            CoefA = (Yo / ro) ^ 2 * Ix + (Xo / ro) ^ 2 * Iy + 2 * Xo * Yo / ro ^ 2 * Ixy
            CoefB = Pi2E / (Ag * KLt ^ 2) * (Ix * Iy - Ixy ^ 2)
            Fe = 0.5 * (-CoefB + Math.Sqrt(CoefB ^ 2 + 4 * CoefA * CoefB / InvSigT)) / CoefA
            If 1 / Fe > InvFe Then InvFe = 1 / Fe
         End If

         'if fully braced on one axis
         If Param.iBrcFlg = Flanges.flgBottom Or Param.iBrcFlg = Flanges.flgTop Then InvFe = InvSigExM
         ' Together with the line above, flange bracing overrides every mode found so far. Only
         ' flexural buckling about the unbraced axis remains, including any built-up modification.
         If Param.iBrcFlg = Flanges.flgLeft Or Param.iBrcFlg = Flanges.flgRight Then InvFe = InvSigEyM

         If InvFe > 0 Then
            strTrace = strTrace & "  " & Fcr_String & "=" & Units.DisplayStress(1 / InvFe) & vbTab & "Analytical" & vbCrLf
         Else
            strTrace = strTrace & "  " & Fcr_String & "=" & Symbol("¥") & vbCrLf
         End If

         ' The ASCE path solves the fixed point Fn = Fe*EtEo(Fn), capped at Fy. Each pass averages
         ' the old and new values to damp oscillation, with up to 20 passes that stop at a 0.1%
         ' change. Fe is floored at 10*Fy when InvFe is below 1/(10*Fy), which also covers InvFe =
         ' 0 and avoids 1/0.
         If Material.N(2) > 0 Then
            OmegaC = 2.15
            PhiC = 0.85
            If InvFe < 1 / (10 * Fy) Then
               Fe = 10 * Fy
            Else
               Fe = 1 / InvFe
            End If
            Fn = Fe
            For iter = 1 To 20
               Work = Fn
               Fn = Fe * Material.EtEo(Fn, 2)
               If Fn > Fy Then Fn = Fy
               If Math.Abs(Fn / Work - 1) < 0.001! Then Exit For
               Fn = (Work + Fn) / 2
            Next iter
            strTrace = strTrace & "  Fy=" & Units.DisplayStress(Fy) & vbCrLf
            strTrace = strTrace & "  Fn=" & Units.DisplayStress(Fn) & vbCrLf
         Else
            OmegaC = 1.8
            PhiC = 0.85
            If CFS.IsSpecLSD(Param.Spec) Then PhiC = 0.8
            ' LambdaC = sqrt(Fyacn/Fe). InvFe = 0 gives λ = 0 and Fn = Fyacn. The two curves meet
            ' at λ = 1.5, because 0.658^2.25 ≈ 0.390 and 0.877/2.25 ≈ 0.390. Example: λ = 1 gives
            ' Fn = 0.658*Fyacn.
            LambdaC = Math.Sqrt(Stress.Fyacn * InvFe)
            strTrace = strTrace & "  Fy=" & Units.DisplayStress(Stress.Fyacn) & vbCrLf
            strTrace = strTrace & "  " & Symbol("l") & "c=" & Units.DisplayNone(LambdaC) & vbTab & eqRefLambdaC & vbCrLf
            If LambdaC <= 1.5 Then
               Fn = 0.658 ^ (LambdaC * LambdaC) * Stress.Fyacn
               strTrace = strTrace & "  Fn=" & Units.DisplayStress(Fn) & vbTab & eqRefFn1 & vbCrLf
            Else
               Fn = 0.877 / (LambdaC * LambdaC) * Stress.Fyacn
               strTrace = strTrace & "  Fn=" & Units.DisplayStress(Fn) & vbTab & eqRefFn2 & vbCrLf
            End If
         End If

         ' Pne uses the gross area. It is the starting point for the direct-strength local check,
         ' while the EWM path uses Fn directly.
         Pne = Fn * Ag
         strTrace = strTrace & "  Pne=" & Units.DisplayForce(Pne) & vbCrLf

         If KLr > 200 And Param.P > 0 Then
            Check.Msg = Check.Msg & "KL/r exceeds 200." & vbCrLf
         End If
      Else
         ' In tension the axial strengths are copied from the fully braced tension values. OmegaP
         ' stays unset, which is harmless because the ASD amplification that uses it runs only for
         ' compression.
         strTrace = strTrace & "Axial Tension Strength - same as fully braced strength" & vbCrLf & vbCrLf
         Check.Pa = Strength.Ta
         Check.QPn = Strength.QTn
      End If

      Dim k As Integer
      ' A cylinder's axial strength comes from an effective-area ratio written straight into
      ' PropEff.A, and its flexural strengths are copied from the fully braced values with Cb = 1.
      If IsCylinder() Then
         If Param.P >= 0 Then
            t = Part(1).Thickness
            ' Depth is twice (Rad + t), and Depth/t drives the area ratio.
            Depth = 2 * (Part(1).Element(1).Rad + t)
            If Material.N(2) > 0 Then
               Omega = 2.15
               Phi = 0.8
               FprFy = Material.FprFy(2)
               ' On the ASCE path, LambdaC is capped at 3.048*FprFy and AeRatio at 1. The
               ' remaining area is weighted by EtEo at the Fn from the axial block, squared.
               LambdaC = Eo / Fy / (Depth / t)
               If LambdaC > 3.048 * FprFy Then LambdaC = 3.048 * FprFy
               AeRatio = ((1 - FprFy) * (Eo / Fy) / (Depth / t) + 5.882 * FprFy) / (8.93 - LambdaC)
               If AeRatio > 1 Then AeRatio = 1
               PropEff.A = (AeRatio + Material.EtEo(Fn, 2) ^ 2 * (1 - AeRatio)) * Ag
            Else
               Omega = OmegaC
               Phi = PhiC
               ' On the non-ASCE path, Ae/Ag = 0.037*(E/Fy)/(D/t) + 0.667, capped at 1, and is
               ' then blended toward the full area by Fy/(2Fe), also capped at 1. Example: E/Fy =
               ' 600, D/t = 100 and Fy/(2Fe) = 0.5 give 0.889 + 0.5*0.111 ≈ 0.944 of Ag.
               AeRatio = 0.037 * (Eo / Stress.Fyacf) / (Depth / t) + 0.667
               If AeRatio > 1 Then AeRatio = 1
               Temp = Stress.Fyacf * InvFe / 2
               If Temp > 1 Then Temp = 1
               PropEff.A = (AeRatio + Temp * (1 - AeRatio)) * Ag
            End If
            Pn = Fn * PropEff.A
            strTrace = strTrace & "  Ae=" & Units.DisplayLen2(PropEff.A) & vbTab & eqRefCylAe & vbCrLf
            strTrace = strTrace & "  Pn=" & Units.DisplayForce(Pn) & vbTab & eqRefCylPn & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "c=" & Omega & ", " & Symbol("f") & "c=" & Phi & vbCrLf & vbCrLf
            ' Both the ASD and factored axial values are capped at the fully braced Pao and QPno.
            Check.Pa = Pn / Omega
            OmegaP = Omega
            If Check.Pa > Strength.Pao Then Check.Pa = Strength.Pao
            Check.QPn = Phi * Pn
            If Check.QPn > Strength.QPno Then Check.QPn = Strength.QPno
         End If
         strTrace = strTrace & "Flexural Strength - same as fully braced strength" & vbCrLf & vbCrLf
         Check.Cbx = 1
         Check.Cby = 1
         Check.Max = Strength.Maxop
         Check.QMnx = Strength.QMnxop
         Check.May = Strength.Mayop
         Check.QMny = Strength.QMnyop
         Check.Maxt = Strength.Maxtop
         Check.QMnxt = Strength.QMnxtop
         Check.Mayt = Strength.Maytop
         Check.QMnyt = Strength.QMnytop
      Else
         If Param.P >= 0 Then
            Omega = OmegaC
            Phi = PhiC

            'local buckling
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Pcrl > 0 Then
               ' DSM.Pcrl is a multiple of Ag*Fy. If λl <= 0.776 the strength is Pne; otherwise it
               ' is (1 - 0.15r^0.4)r^0.4*Pne with r = Pcrl/Pne. At λl = 0.776, r ≈ 1.66 and the
               ' formula gives about 1.0*Pne, so the curve is continuous. The result is capped at
               ' the net yield An*Fyacn, which switches the reference to the cap equation.
               Pcrl = DSM.Pcrl * Ag * Fy
               strTrace = strTrace & "  Local buckling (DSM)" & vbCrLf
               strTrace = strTrace & "    Pcrl=" & Units.DisplayForce(Pcrl) & vbCrLf
               LambdaL = Math.Sqrt(Pne / Pcrl)
               If LambdaL <= 0.776 Then
                  Pn = Pne
                  eqRefPnl = eqRefPnlDSM1
               Else
                  Pn = (1 - 0.15 * (Pcrl / Pne) ^ 0.4) * (Pcrl / Pne) ^ 0.4 * Pne
                  eqRefPnl = eqRefPnlDSM2
               End If
               PyNet = Prop.An * Stress.Fyacn
               If Pn > PyNet Then
                  Pn = PyNet
                  eqRefPnl = eqRefPnlDSM3
               End If
            Else
               strTrace = strTrace & "  Local buckling (EWM)" & vbCrLf
               'compute effective area at stress Fn
               ResetProp(Me, EffectivePropertiesTypes.effNet)
               ' EWM finds the effective area at stress Fn by loading EffProp with PropEff.A*Fn,
               ' read after ResetProp, and takes Pn = Ae*Fn. A rational-analysis flag from EffProp
               ' swaps in the RA factors.
               EffProp(Me, PropEff.A * Fn, 0, 0, EffectivePropertiesTypes.effNet, Param.Spec)
               If blnTraceEffProp Then strTrace = strTrace & PropEff.Trace & vbCrLf
               Pn = PropEff.A * Fn
               eqRefPnl = eqRefPnlEWM
               If PropEff.RationalAnalysis Then Omega = OmegaRA : Phi = PhiRA
               strTrace = strTrace & "    Ae=" & Units.DisplayLen2(PropEff.A) & vbCrLf
            End If

            ' An axial strength that is not qualified forces the RA factors, overriding whichever
            ' factors were chosen above.
            If Not Strength.PQual Then Omega = OmegaRA : Phi = PhiRA

            ' OmegaP records the Omega behind the governing Pa, because the ASD amplification
            ' factor later needs that same factor.
            Check.Pa = Pn / Omega
            OmegaP = Omega
            Check.QPn = Phi * Pn

            strTrace = strTrace & "    Pnl=" & Units.DisplayForce(Pn) & vbTab & eqRefPnl & vbCrLf
            strTrace = strTrace & "    " & Symbol("W") & "c=" & Omega & ", " & Symbol("f") & "c=" & Phi & vbCrLf & vbCrLf

            'distortional buckling
            Omega = OmegaC
            ' The distortional step restarts from OmegaC and PhiC, so an RA switch made during the
            ' local step does not carry over. It runs only for non-ASCE material with Lm > 0.
            Phi = PhiC
            If Material.N(2) = 0 And Param.Lm > 0 Then
               Fy = Material.Fy(2)
               Py = Ag * Fy
               PyNet = Prop.An * Fy
               ' A DSM Pcrd is taken as a multiple of Py. Otherwise DistortionalBucklingLoad
               ' supplies it, and before 2016 both Py and PyNet become Ag*Fyacf. On that path this
               ' routine does not set strTraceDB itself.
               If DSM.UseDSM And DSM.Pcrd > 0 Then
                  Pcrd = DSM.Pcrd * Py
                  strTraceDB = "  Distortional buckling (DSM)" & vbCrLf
                  strTraceDB = strTraceDB & "    Pcrd=" & Units.DisplayForce(Pcrd) & vbCrLf
               Else
                  If CFS.SpecYear(Param.Spec) < 2016 Then
                     Py = Ag * Stress.Fyacf
                     PyNet = Py
                  End If
                  Pcrd = DistortionalBucklingLoad(Param)
               End If
               If Not Strength.PQual Then Omega = OmegaRA : Phi = PhiRA
               LambdaL = Math.Sqrt(Py / Pcrd)
               ' Lambda1 = 0.561*PyNet/Py and Lambda2 = 0.561*(14*(Py/PyNet)^0.4 - 13). With no
               ' holes (PyNet = Py) both equal 0.561, so the middle branch can never be reached.
               ' Example: PyNet = 0.9*Py gives λ1 ≈ 0.505 and λ2 ≈ 0.899.
               Lambda1 = 0.561 * PyNet / Py
               Lambda2 = 0.561 * (14 * (Py / PyNet) ^ 0.4 - 13)
               Pd2 = Py * (1 - 0.25 / Lambda2 ^ 1.2) / Lambda2 ^ 1.2
               ' There are three zones. The first gives An*min(Pcrd*λ1²/Ag, Fyacf), which is
               ' replaced by PyNet before 2016. The second interpolates linearly from PyNet at λ1
               ' to Pd2 at λ2. The third gives (1 - 0.25r^0.6)r^0.6*Py with r = Pcrd/Py; at λ =
               ' 0.561, r ≈ 3.18 and this equals about Py.
               If LambdaL <= Lambda1 Then
                  Pnd = Prop.An * CFS.Min(Pcrd * Lambda1 ^ 2 / Ag, Stress.Fyacf)
                  If CFS.SpecYear(Param.Spec) < 2016 Then Pnd = PyNet
                  eqRefPnd = eqRefPnd1
               ElseIf LambdaL <= Lambda2 Then
                  Pnd = PyNet - (PyNet - Pd2) * (LambdaL - Lambda1) / (Lambda2 - Lambda1)
                  eqRefPnd = eqRefPnd2
               Else
                  Pnd = (1 - 0.25 * (Pcrd / Py) ^ 0.6) * (Pcrd / Py) ^ 0.6 * Py
                  eqRefPnd = eqRefPnd3
               End If
               ' The lower of the local and distortional strengths is kept, and OmegaP follows
               ' whichever ASD value wins.
               If Pnd / Omega < Check.Pa Then Check.Pa = Pnd / Omega : OmegaP = Omega
               If Phi * Pnd < Check.QPn Then Check.QPn = Phi * Pnd
               ' The distortional lines are printed only when λ > 0.5, but the limit has already
               ' been applied either way.
               If LambdaL > 0.5 Then
                  strTrace = strTrace & strTraceDB
                  strTrace = strTrace & "    Pnd=" & Units.DisplayForce(Pnd) & vbTab & eqRefPnd & vbCrLf
                  strTrace = strTrace & "    " & Symbol("W") & "c=" & Omega & ", " & Symbol("f") & "c=" & Phi & vbCrLf & vbCrLf
               End If
            End If

            'use these limits on strength
            If Check.Pa > Strength.Pao Then Check.Pa = Strength.Pao
            If Check.QPn > Strength.QPno Then Check.QPn = Strength.QPno

            'apply when one flange is braced
            If Param.iBrcFlg <> Flanges.flgNone Then

               ' With one flange braced, the strength is the sum of per-part strengths and can
               ' only lower Pa and QPn further. Closed parts contribute nothing.
               Omega = OmegaC
               Phi = PhiC

               strTrace = strTrace & "  One Flange Braced" & vbCrLf

               'step through parts
               bOverLimit = False
               Pn = 0

               For iPart = 1 To nPart
                  If Not Part(iPart).Closed Then
                     'get dimensions
                     t = Part(iPart).Thickness
                     If Param.iBrcFlg = Flanges.flgBottom Or Param.iBrcFlg = Flanges.flgTop Then
                        ' Depth is the section's extent in y when a top or bottom flange is
                        ' braced, and its extent in x when a left or right flange is braced.
                        Depth = Ymax - Ymin
                     End If
                     If Param.iBrcFlg = Flanges.flgLeft Or Param.iBrcFlg = Flanges.flgRight Then
                        Depth = Xmax - Xmin
                     End If
                     ' FlangeElement gives the braced flange's element index. An index of 0 or
                     ' less means there is no flange, so the length and width are set to 0 and the
                     ' result is flagged as outside the limits.
                     iFlange = Part(iPart).FlangeElement(Param.iBrcFlg)
                     If iFlange > 0 Then
                        FlangeLen = Part(iPart).Element(iFlange).Len
                        'for centerline dimensions adjust flange height
                        If Part(iPart).Centerline Then
                           ' For centreline dimensions, each end of the flange gains
                           ' t/2*tan(|arc|/2). The ends use the flange's own arc and the next
                           ' element's arc, wrapping to element 1 after the last. Example: two 90°
                           ' corners add t/2 each, a total of t.
                           FlangeLen = FlangeLen + t / 2 * Math.Tan(Math.Abs(Part(iPart).Element(iFlange).Arc) / 2)
                           If iFlange < Part(iPart).nElem Then iNext = iFlange + 1 Else iNext = 1
                           FlangeLen = FlangeLen + t / 2 * Math.Tan(Math.Abs(Part(iPart).Element(iNext).Arc) / 2)
                        End If
                        FlangeWid = Part(iPart).Element(iFlange).Wid
                     Else
                        FlangeLen = 0
                        FlangeWid = 0
                        bOverLimit = True
                     End If

                     'coefficients
                     Work = 0.5!
                     ' Work is the x that the later message reports as 0.5, so C1 = 0.79*0.5 +
                     ' 0.54 = 0.935. C3 is clipped at 0, so a deep section with a short flange
                     ' contributes nothing. Each part's Pn is scaled by its own area times
                     ' Eo/29500.
                     C1 = 0.79 * Work + 0.54
                     C2 = 1.17 * t + 0.93
                     C3 = 2.5 * FlangeLen - 1.63 * Depth + 22.8

                     If C3 < 0 Then C3 = 0
                     PnPart = C1 * C2 * C3 * Part(iPart).A * Eo / 29500
                     Pn = Pn + PnPart

                     strTrace = strTrace & "    Part: " & Part(iPart).Name & vbCrLf
                     strTrace = strTrace & "      C1=" & Units.DisplayNone(C1) & vbTab & eqRefC1 & vbCrLf
                     strTrace = strTrace & "      C2=" & Units.DisplayNone(C2) & vbTab & eqRefC2 & vbCrLf
                     strTrace = strTrace & "      C3=" & Units.DisplayNone(C3) & vbTab & eqRefC3 & vbCrLf
                     strTrace = strTrace & "      Pn=" & Units.DisplayForce(PnPart) & vbTab & eqRefPnOFB & vbCrLf

                     'limits of applicability
                     If t > 0.125 Or Depth < 6 Or Depth > 12 Then bOverLimit = True
                     If iFlange = 1 Then bOverLimit = True
                     If iFlange = Part(iPart).nElem Then bOverLimit = True
                     If Depth < 70 * t Or Depth > 170 * t Then bOverLimit = True
                     If Depth < 2.8 * FlangeLen Or Depth > 5 * FlangeLen Then bOverLimit = True
                     If FlangeWid < 16 * t Or FlangeWid > 50 * t Then bOverLimit = True
                     If Fy < 33 Then bOverLimit = True
                     If KLx > 396 Or KLy > 396 Or KLt > 396 Then bOverLimit = True
                  End If
               Next iPart

               If nPart > 1 Then
                  strTrace = strTrace & "    Total Pn=" & Units.DisplayForce(Pn) & vbCrLf
               End If

               strTrace = strTrace & "    " & Symbol("W") & "c=" & Omega & ", " & Symbol("f") & "c=" & Phi & vbCrLf & vbCrLf

               ' These caps keep Pn/Omega at or below Pao and Phi*Pn at or below QPno.
               If Pn > Strength.Pao * Omega Then Pn = Strength.Pao * Omega
               If Pn > Strength.QPno / Phi Then Pn = Strength.QPno / Phi

               If Pn / Omega < Check.Pa Then Check.Pa = Pn / Omega : OmegaP = Omega
               If Phi * Pn < Check.QPn Then Check.QPn = Phi * Pn

               'warning messages
               If Param.P > 0 Then
                  ' The clause named in the messages follows the spec year. The messages are added
                  ' only for compression.
                  Select Case CFS.SpecYear(Param.Spec)
                     Case Is <= 1999
                        eqRef = "AISI C4.4"
                     Case Is <= 2004
                        eqRef = "NAS C4.6"
                     Case Is <= 2012
                        eqRef = "NAS D6.1.3"
                     Case Else
                        eqRef = "NAS I6.2.3"
                  End Select
                  If bOverLimit Then Check.Msg = Check.Msg & "Section does not meet all requirements of " & eqRef & "." & vbCrLf
                  Check.Msg = Check.Msg & "Value of x in " & eqRef & " assumed to be 0.5." & vbCrLf
               End If
            End If
         End If

         'save Cb values
         Check.Cbx = Param.Cbx1
         ' Cbx1 and Cby1 are the defaults. For non-ASCE material they may be replaced below
         ' depending on jy, jx and the K factors.
         Check.Cby = Param.Cby1

         'flexural strength factors
         If Material.N(2) > 0 Then
            ' ASCE material uses a single set of flexural factors and gross effective properties.
            OmegaB = 1.85
            PhiB = 0.85
            PhiBL = 0.85
            PhiBD = 0.85
            PhiBR = 0.85
            effType = EffectivePropertiesTypes.effGross
         Else
            OmegaB = 1.67
            PhiB = 0.9
            PhiBL = 0.9
            PhiBD = 0.9
            PhiBR = 0.9
            ' For LSD, specs before 2016 lower the local and distortional φ, and specs before 2007
            ' also lower φ for the braced-flange R method.
            If CFS.IsSpecLSD(Param.Spec) Then
               If CFS.SpecYear(Param.Spec) < 2016 Then PhiBL = 0.85 : PhiBD = 0.85
               If CFS.SpecYear(Param.Spec) < 2007 Then PhiBR = 0.8
            End If

            'Cb about x
            If Math.Abs(jy) > 0.001! * ro Then
               If Param.Cbx2 > 0 Then
                  Check.Cbx = Param.Cbx2
                  If Check.Cbx > 3.1 Then Check.Cbx = 3.1
                  Check.Cbx = 1 / (1.3 - Math.Sqrt(0.49 - 0.16 * (1.75 - Check.Cbx) / 0.3))
               End If
            ElseIf Param.Ky > 1 Or Param.Kt > 1 Then
               Check.Cbx = 1
            End If
            'Cb about y
            If Math.Abs(jx) > 0.001! * ro Then
               If Param.Cby2 > 0 Then
                  Check.Cby = Param.Cby2
                  If Check.Cby > 3.1 Then Check.Cby = 3.1
                  Check.Cby = 1 / (1.3 - Math.Sqrt(0.49 - 0.16 * (1.75 - Check.Cby) / 0.3))
               End If
            ElseIf Param.Kx > 1 Or Param.Kt > 1 Then
               Check.Cby = 1
            End If
            ' Local-buckling effective properties for flexure are gross before 2016 and net from
            ' 2016 on.
            effType = IIf(CFS.SpecYear(Param.Spec) < 2016, EffectivePropertiesTypes.effGross, EffectivePropertiesTypes.effNet)
         End If

         strNoLTB = "  Not subject to lateral-torsional buckling - same as fully braced strength" & vbCrLf & vbCrLf

         'x axis
         strTrace = strTrace & "Flexural Strength about X-axis" & vbCrLf

         ' Flexure about x reports the unmodified σey (without the built-up correction) alongside
         ' σt.
         strTrace = strTrace & "  " & Symbol("s") & "ey="
         If InvSigEy > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigEy)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSey & vbCrLf
         strTrace = strTrace & "  " & Symbol("s") & "t="
         If InvSigT > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigT)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSt & vbCrLf

         ' The trace shows Cb for sections with jy near 0 or ASCE material, and Ctf = 1/Cbx
         ' otherwise.
         If Math.Abs(jy) <= ro * 0.001! Or Material.N(2) > 0 Then
            strTrace = strTrace & "  Cb=" & Units.DisplayNone(Check.Cbx) & vbTab & eqRefCb & vbCrLf
         Else
            strTrace = strTrace & "  Ctf=" & Units.DisplayNone(1 / Check.Cbx) & vbTab & eqRefCtf & vbCrLf
         End If

         ' Mx = 0 takes this positive branch only, because the negative branch below requires Mx <
         ' 0.
         If Check.Mx >= 0 Then

            ' Each strength starts at the fully braced value, and the tension-side strengths are
            ' copied for the tension interaction.
            MaLimit = Strength.Maxop
            Check.Max = MaLimit
            QMnLimit = Strength.QMnxop
            Check.QMnx = QMnLimit
            Check.Maxt = Strength.Maxtop
            Check.QMnxt = Strength.QMnxtop

            ' And binds tighter than Or, so there is no lateral-torsional buckling if any of these
            ' holds: InvSigT = 0; InvSigEy = 0 together with jy <= 0; or a braced top flange.
            If InvSigT = 0 Or InvSigEy = 0 And jy <= 0 Or Param.iBrcFlg = Flanges.flgTop Then

               strTrace = strTrace & strNoLTB

            Else

               If InvSigEy > 0 Then
                  ' With jy = 0 and IxyFactor = 1 this reduces to Cb*Ag*ro*sqrt(σey*σt). When
                  ' InvSigEy = 0 the code uses the limit of the expression as σey grows without
                  ' bound, Ag*ro²*σt/(2*jy), which the guard above reaches only for jy > 0,
                  ' keeping Mcre positive.
                  Mcre = Check.Cbx * Ag * IxyFactor / InvSigEy * (-jy + Math.Sqrt(jy * jy + ro * ro * InvSigEy / IxyFactor / InvSigT))
               Else
                  Mcre = Ag * ro ^ 2 / (2 * InvSigT * jy)
               End If

               Sf = Prop.Sxt
               ' Fe is the critical stress at the top-fibre modulus Sxt, and it is compared with
               ' the direction-specific yield Stress.Fyaxpf.
               Fe = Mcre / Sf

               strTrace = strTrace & "  " & Fcr_String & "=" & Units.DisplayStress(Fe) & vbTab & IIf(Prop.Symmetry <= 1, eqRefFcrAnalytical, IIf(Math.Abs(jy) <= ro * 0.001!, eqRefFcrSym, eqRefFcrUnsym)) & vbCrLf
               strTrace = strTrace & "  Mcre=" & Units.DisplayMoment(Mcre) & vbCrLf

               Fy = Stress.Fyaxpf

               strTrace = strTrace & "  Fy=" & Units.DisplayStress(Fy) & vbCrLf
               ' The ASCE path uses the same damped EtEo fixed point as the axial path, but starts
               ' from min(Fe, Fy). The result Mne = Fn*Sf is labelled Mc in the trace.
               If Material.N(2) > 0 Then
                  If Fe > Fy Then Fn = Fy Else Fn = Fe
                  For iter = 1 To 20
                     Work = Fn
                     Fn = Fe * Material.EtEo(Fn, 2)
                     If Fn > Fy Then Fn = Fy
                     If Math.Abs(Fn / Work - 1) < 0.001! Then Exit For
                     Fn = (Work + Fn) / 2
                  Next iter
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mc=" & Units.DisplayMoment(Mne) & vbCrLf
               ElseIf DSM.UseDSM And DSM.Mcrlxp > 0 And CFS.SpecYear(Param.Spec) < 2016 Then
                  Myield = Prop.Sx * Fy
                  If Mcre >= 2.7777777777777777 * Myield Then
                     Mne = Myield
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthX1
                  ElseIf Mcre >= 0.5555555555555556 * Myield Then
                     Mne = Myield / 0.9 * (1 - Myield / Mcre / 3.6)
                  Else
                     Mne = Mcre
                  End If
                  Fn = Mne / Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               Else
                  ' Fe >= 2.78*Fy gives full yield and jumps past local buckling, so Max keeps its
                  ' fully braced value. Fe between 0.56*Fy and 2.78*Fy uses the inelastic formula;
                  ' lower Fe uses Fe itself. The formula matches both ends: 1 - 1/10 = 0.9 gives
                  ' Fy, and 1 - 1/2 = 0.5 gives 0.556*Fy = Fe.
                  If Fe >= 2.7777777777777777 * Fy Then
                     Fn = Fy
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnYield & vbCrLf
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthX1
                  ElseIf Fe >= 0.5555555555555556 * Fy Then
                     Fn = Fy / 0.9 * (1 - Fy / Fe / 3.6)
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnInelastic & vbCrLf
                  Else
                     Fn = Fe
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnElastic & vbCrLf
                  End If
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               End If

               'local buckling
               OmegaM = OmegaB
               PhiM = PhiB
               ' The direct-strength local moment uses the same curve as the axial case, with Mcrl
               ' scaled from Sx*Fy. It is capped at the net-section yield Sxn*Fyaxpn.
               If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxp > 0 Then
                  PhiM = PhiBL
                  Mcrl = DSM.Mcrlxp * Prop.Sx * Material.Fy(2)
                  strTrace = strTrace & "  Local buckling (DSM)" & vbCrLf
                  strTrace = strTrace & "    Mcrl=" & Units.DisplayMoment(Mcrl) & vbCrLf
                  LambdaL = Math.Sqrt(Mne / Mcrl)
                  If LambdaL <= 0.776 Then
                     Mnl = Mne
                     eqRefMnl = eqRefMnlDSM1
                  Else
                     Mnl = (1 - 0.15 * (Mcrl / Mne) ^ 0.4) * (Mcrl / Mne) ^ 0.4 * Mne
                     eqRefMnl = eqRefMnlDSM2
                  End If
                  MyNet = Prop.Sxn * Stress.Fyaxpn
                  If Mnl > MyNet Then
                     Mnl = MyNet
                     eqRefMnl = eqRefMnlDSM3
                  End If
               Else
                  strTrace = strTrace & "  Local buckling (EWM)" & vbCrLf
                  ' EWM runs up to 10 passes, each loading EffProp with the moment Fn times the
                  ' current effective Sxt. It stops when EffProp clears Iterate or Sxt changes by
                  ' less than 0.1%, and Mnl = Fn*Sxt(eff).
                  ResetProp(Me, effType)
                  For iter = 1 To 10
                     Work = PropEff.Sxt
                     EffProp(Me, 0, Fn * PropEff.Sxt, 0, effType, Param.Spec)
                     If Not PropEff.Iterate Then Exit For
                     If Math.Abs(PropEff.Sxt / Work - 1) < 0.001! Then Exit For
                  Next iter
                  Mnl = Fn * PropEff.Sxt
                  eqRefMnl = eqRefMnlEWM
                  If PropEff.RationalAnalysis Then OmegaM = OmegaRA : PhiM = PhiRA
                  If blnTraceEffProp Then
                     strTrace = strTrace & PropEff.Trace & vbCrLf
                  End If
                  strTrace = strTrace & "    Center of gravity shift: y=" & Units.DisplayLen1(PropEff.Ycg - Prop.Ycg) & vbCrLf
                  strTrace = strTrace & "    Sec=" & Units.DisplayLen3(PropEff.Sxt) & vbCrLf
               End If
               ' A moment strength that is not qualified forces the RA factors, overriding any
               ' factor chosen above.
               If Not Strength.MxpQual Then OmegaM = OmegaRA : PhiM = PhiRA
               Check.Max = Mnl / OmegaM
               Check.QMnx = PhiM * Mnl
               strTrace = strTrace & "    Mnl=" & Units.DisplayMoment(Mnl) & vbTab & eqRefMnl & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
            End If
' The GoTo jumps here on full yield, leaving Max and QMnx at MaLimit and QMnLimit; distortional
' buckling and the braced-flange rule still apply afterwards.
SkipBasicStrengthX1:
            'distortional buckling
            OmegaM = OmegaB
            PhiM = PhiBD
            ' For positive Mx, distortional buckling uses the top flange. Mcrd is either a DSM
            ' multiple of Myield or comes from DistortionalBucklingMoment, and before 2016 that
            ' second path sets Myield = MyNet = Sx*Fyaxpf.
            If Material.N(2) = 0 And Param.Lm > 0 Then
               Fy = Material.Fy(2)
               Myield = Prop.Sx * Fy
               MyNet = Prop.Sxn * Fy
               If DSM.UseDSM And DSM.Mcrdxp > 0 Then
                  Mcrd = DSM.Mcrdxp * Myield
                  strTraceDB = "  Distortional buckling (DSM)" & vbCrLf
                  strTraceDB = strTraceDB & "    Mcrd=" & Units.DisplayMoment(Mcrd) & vbCrLf
               Else
                  If CFS.SpecYear(Param.Spec) < 2016 Then
                     Myield = Prop.Sx * Stress.Fyaxpf
                     MyNet = Myield
                  End If
                  Mcrd = DistortionalBucklingMoment(Param, Flanges.flgTop)
               End If
               If Not Strength.MxpQual Then OmegaM = OmegaRA : PhiM = PhiRA
               LambdaL = Math.Sqrt(Myield / Mcrd)
               ' With MyNet = Myield, Lambda1 and Lambda2 both equal 0.673 and the interpolation
               ' band vanishes. Example: MyNet = 0.9*Myield gives λ1 ≈ 0.491 and λ2 ≈ 1.049. At λ2
               ' = 0.673, Md2 ≈ Myield, so the zones join.
               Lambda1 = 0.673 * (MyNet / Myield) ^ 3
               Lambda2 = 0.673 * (1.7 * (Myield / MyNet) ^ 2.7 - 0.7)
               Md2 = Myield * (1 - 0.22 / Lambda2) / Lambda2
               ' The zones mirror the axial ones, but the last uses (1 - 0.22r^0.5)r^0.5*Myield
               ' with r = Mcrd/Myield; at λ = 0.673 this gives about Myield.
               If LambdaL <= Lambda1 Then
                  Mnd = Prop.Sxn * CFS.Min(Mcrd * Lambda1 ^ 2 / Prop.Sx, Stress.Fyaxpf)
                  If CFS.SpecYear(Param.Spec) < 2016 Then Mnd = MyNet
                  eqRefMnd = eqRefMnd1
               ElseIf LambdaL <= Lambda2 Then
                  Mnd = MyNet - (MyNet - Md2) * (LambdaL - Lambda1) / (Lambda2 - Lambda1)
                  eqRefMnd = eqRefMnd2
               Else
                  Mnd = (1 - 0.22 * (Mcrd / Myield) ^ 0.5) * (Mcrd / Myield) ^ 0.5 * Myield
                  eqRefMnd = eqRefMnd3
               End If
               ' The distortional strength can only lower what the lateral-torsional and local
               ' steps left.
               If Mnd / OmegaM < Check.Max Then Check.Max = Mnd / OmegaM
               If PhiM * Mnd < Check.QMnx Then Check.QMnx = PhiM * Mnd
               If LambdaL > 0.5 Then
                  strTrace = strTrace & strTraceDB
                  strTrace = strTrace & "    Mnd=" & Units.DisplayMoment(Mnd) & vbTab & eqRefMnd & vbCrLf
                  strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
               End If
            End If

            'apply when tension flange is braced
            If Param.iBrcFlg = Flanges.flgBottom Then
               ' A braced bottom flange under positive Mx gives R*Mnxop. This can only raise Max
               ' and QMnx, and the cap below still holds them at or below the fully braced values.
               OmegaM = OmegaB
               PhiM = PhiBR
               Mnl = Param.R * Strength.Mnxop

               strTrace = strTrace & "  Tension Flange Braced" & vbCrLf
               strTrace = strTrace & "    R=" & Units.DisplayNone(Param.R) & ",  SeFy=" & Units.DisplayMoment(Strength.Mnxop) & vbCrLf
               strTrace = strTrace & "    Mn=" & Units.DisplayMoment(Mnl) & vbTab & eqRefTFB & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf

               If Check.Max < Mnl / OmegaM Then Check.Max = Mnl / OmegaM
               If Check.QMnx < PhiM * Mnl Then Check.QMnx = PhiM * Mnl
            End If

            ' As a final limit, the result never exceeds the fully braced strength for this sign.
            If Check.Max > MaLimit Then Check.Max = MaLimit
            If Check.QMnx > QMnLimit Then Check.QMnx = QMnLimit

         End If

         ' Negative Mx mirrors the positive case with jy's sign flipped. It uses Sxb, Fyaxnf,
         ' Mcrlxn and Mcrdxn, and the bottom flange for distortional buckling.
         If Check.Mx < 0 Then

            MaLimit = Strength.Maxon
            Check.Max = MaLimit
            QMnLimit = Strength.QMnxon
            Check.QMnx = QMnLimit
            Check.Maxt = Strength.Maxton
            Check.QMnxt = Strength.QMnxton

            ' The guard is mirrored: there is no lateral-torsional buckling if InvSigT = 0, if
            ' InvSigEy = 0 and jy >= 0, or if the bottom flange is braced.
            If InvSigT = 0 Or InvSigEy = 0 And jy >= 0 Or Param.iBrcFlg = Flanges.flgBottom Then

               strTrace = strTrace & strNoLTB

            Else

               If InvSigEy > 0 Then
                  Mcre = Check.Cbx * Ag * IxyFactor / InvSigEy * (jy + Math.Sqrt(jy * jy + ro * ro * InvSigEy / IxyFactor / InvSigT))
               Else
                  ' In the limit form the minus sign turns a negative jy into a positive Mcre.
                  Mcre = -Ag * ro ^ 2 / (2 * InvSigT * jy)
               End If

               Sf = Prop.Sxb
               Fe = Mcre / Sf

               strTrace = strTrace & "  " & Fcr_String & "=" & Units.DisplayStress(Fe) & vbTab & IIf(Prop.Symmetry <= 1, eqRefFcrAnalytical, IIf(Math.Abs(jy) <= ro * 0.001!, eqRefFcrSym, eqRefFcrUnsym)) & vbCrLf
               strTrace = strTrace & "  Mcre=" & Units.DisplayMoment(Mcre) & vbCrLf

               Fy = Stress.Fyaxnf

               strTrace = strTrace & "  Fy=" & Units.DisplayStress(Fy) & vbCrLf
               If Material.N(2) > 0 Then
                  If Fe > Fy Then Fn = Fy Else Fn = Fe
                  For iter = 1 To 20
                     Work = Fn
                     Fn = Fe * Material.EtEo(Fn, 2)
                     If Fn > Fy Then Fn = Fy
                     If Math.Abs(Fn / Work - 1) < 0.001! Then Exit For
                     Fn = (Work + Fn) / 2
                  Next iter
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mc=" & Units.DisplayMoment(Mne) & vbCrLf
               ElseIf DSM.UseDSM And DSM.Mcrlxn > 0 And CFS.SpecYear(Param.Spec) < 2016 Then
                  Myield = Prop.Sx * Fy
                  If Mcre >= 2.7777777777777777 * Myield Then
                     Mne = Myield
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthX2
                  ElseIf Mcre >= 0.5555555555555556 * Myield Then
                     Mne = Myield / 0.9 * (1 - Myield / Mcre / 3.6)
                  Else
                     Mne = Mcre
                  End If
                  Fn = Mne / Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               Else
                  If Fe >= 2.7777777777777777 * Fy Then
                     Fn = Fy
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnYield & vbCrLf
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthX2
                  ElseIf Fe >= 0.5555555555555556 * Fy Then
                     Fn = Fy / 0.9 * (1 - Fy / Fe / 3.6)
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnInelastic & vbCrLf
                  Else
                     Fn = Fe
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnElastic & vbCrLf
                  End If
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               End If

               'local buckling
               OmegaM = OmegaB
               PhiM = PhiB
               If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxn > 0 Then
                  PhiM = PhiBL
                  Mcrl = DSM.Mcrlxn * Prop.Sx * Material.Fy(2)
                  strTrace = strTrace & "  Local buckling (DSM)" & vbCrLf
                  strTrace = strTrace & "    Mcrl=" & Units.DisplayMoment(Mcrl) & vbCrLf
                  LambdaL = Math.Sqrt(Mne / Mcrl)
                  If LambdaL <= 0.776 Then
                     Mnl = Mne
                     eqRefMnl = eqRefMnlDSM1
                  Else
                     Mnl = (1 - 0.15 * (Mcrl / Mne) ^ 0.4) * (Mcrl / Mne) ^ 0.4 * Mne
                     eqRefMnl = eqRefMnlDSM2
                  End If
                  MyNet = Prop.Sxn * Stress.Fyaxnn
                  If Mnl > MyNet Then
                     Mnl = MyNet
                     eqRefMnl = eqRefMnlDSM3
                  End If
               Else
                  strTrace = strTrace & "  Local buckling (EWM)" & vbCrLf
                  ' The EWM loop loads EffProp with a negative moment, -Fn*Sxb, so that it works
                  ' on the bottom-compression side.
                  ResetProp(Me, effType)
                  For iter = 1 To 10
                     Work = PropEff.Sxb
                     EffProp(Me, 0, -Fn * PropEff.Sxb, 0, effType, Param.Spec)
                     If Not PropEff.Iterate Then Exit For
                     If Math.Abs(PropEff.Sxb / Work - 1) < 0.001! Then Exit For
                  Next iter
                  Mnl = Fn * PropEff.Sxb
                  eqRefMnl = eqRefMnlEWM
                  If PropEff.RationalAnalysis Then OmegaM = OmegaRA : PhiM = PhiRA
                  If blnTraceEffProp Then
                     strTrace = strTrace & PropEff.Trace & vbCrLf
                  End If
                  strTrace = strTrace & "    Center of gravity shift: y=" & Units.DisplayLen1(PropEff.Ycg - Prop.Ycg) & vbCrLf
                  strTrace = strTrace & "    Sec=" & Units.DisplayLen3(PropEff.Sxb) & vbCrLf
               End If
               If Not Strength.MxnQual Then OmegaM = OmegaRA : PhiM = PhiRA
               Check.Max = Mnl / OmegaM
               Check.QMnx = PhiM * Mnl
               strTrace = strTrace & "    Mnl=" & Units.DisplayMoment(Mnl) & vbTab & eqRefMnl & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
            End If
SkipBasicStrengthX2:
            'distortional buckling
            OmegaM = OmegaB
            PhiM = PhiBD
            If Material.N(2) = 0 And Param.Lm > 0 Then
               Fy = Material.Fy(2)
               Myield = Prop.Sx * Fy
               MyNet = Prop.Sxn * Fy
               If DSM.UseDSM And DSM.Mcrdxn > 0 Then
                  Mcrd = DSM.Mcrdxn * Myield
                  strTraceDB = "  Distortional buckling (DSM)" & vbCrLf
                  strTraceDB = strTraceDB & "    Mcrd=" & Units.DisplayMoment(Mcrd) & vbCrLf
               Else
                  If CFS.SpecYear(Param.Spec) < 2016 Then
                     Myield = Prop.Sx * Stress.Fyaxnf
                     MyNet = Myield
                  End If
                  ' The bottom flange is used here because negative Mx, per the guard above, puts
                  ' it in compression.
                  Mcrd = DistortionalBucklingMoment(Param, Flanges.flgBottom)
               End If
               If Not Strength.MxnQual Then OmegaM = OmegaRA : PhiM = PhiRA
               LambdaL = Math.Sqrt(Myield / Mcrd)
               Lambda1 = 0.673 * (MyNet / Myield) ^ 3
               Lambda2 = 0.673 * (1.7 * (Myield / MyNet) ^ 2.7 - 0.7)
               Md2 = Myield * (1 - 0.22 / Lambda2) / Lambda2
               If LambdaL <= Lambda1 Then
                  Mnd = Prop.Sxn * CFS.Min(Mcrd * Lambda1 ^ 2 / Prop.Sx, Stress.Fyaxnf)
                  If CFS.SpecYear(Param.Spec) < 2016 Then Mnd = MyNet
                  eqRefMnd = eqRefMnd1
               ElseIf LambdaL <= Lambda2 Then
                  Mnd = MyNet - (MyNet - Md2) * (LambdaL - Lambda1) / (Lambda2 - Lambda1)
                  eqRefMnd = eqRefMnd2
               Else
                  Mnd = (1 - 0.22 * (Mcrd / Myield) ^ 0.5) * (Mcrd / Myield) ^ 0.5 * Myield
                  eqRefMnd = eqRefMnd3
               End If
               If Mnd / OmegaM < Check.Max Then Check.Max = Mnd / OmegaM
               If PhiM * Mnd < Check.QMnx Then Check.QMnx = PhiM * Mnd
               If LambdaL > 0.5 Then
                  strTrace = strTrace & strTraceDB
                  strTrace = strTrace & "    Mnd=" & Units.DisplayMoment(Mnd) & vbTab & eqRefMnd & vbCrLf
                  strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
               End If
            End If

            ' A braced top flange under negative Mx applies the R method with Mnxon.
            If Param.iBrcFlg = Flanges.flgTop Then
               OmegaM = OmegaB
               PhiM = PhiBR
               Mnl = Param.R * Strength.Mnxon

               strTrace = strTrace & "  Tension Flange Braced" & vbCrLf
               strTrace = strTrace & "    R=" & Units.DisplayNone(Param.R) & ",  SeFy=" & Units.DisplayMoment(Strength.Mnxon) & vbCrLf
               strTrace = strTrace & "    Mn=" & Units.DisplayMoment(Mnl) & vbTab & eqRefTFB & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf

               If Check.Max < Mnl / OmegaM Then Check.Max = Mnl / OmegaM
               If Check.QMnx < PhiM * Mnl Then Check.QMnx = PhiM * Mnl
            End If

            If Check.Max > MaLimit Then Check.Max = MaLimit
            If Check.QMnx > QMnLimit Then Check.QMnx = QMnLimit

         End If

         'y axis
         strTrace = strTrace & "Flexural Strength about Y-axis" & vbCrLf

         ' Flexure about y reports the unmodified σex alongside σt.
         strTrace = strTrace & "  " & Symbol("s") & "ex="
         If InvSigEx > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigEx)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSex & vbCrLf
         strTrace = strTrace & "  " & Symbol("s") & "t="
         If InvSigT > 0 Then
            strTrace = strTrace & Units.DisplayStress(1 / InvSigT)
         Else
            strTrace = strTrace & Symbol("¥")
         End If
         strTrace = strTrace & vbTab & eqRefSt & vbCrLf

         ' The trace shows Cb or Ctf for y using the same rule as for x, but testing jx.
         If Math.Abs(jx) <= ro * 0.001! Or Material.N(2) > 0 Then
            strTrace = strTrace & "  Cb=" & Units.DisplayNone(Check.Cby) & vbTab & eqRefCb & vbCrLf
         Else
            strTrace = strTrace & "  Ctf=" & Units.DisplayNone(1 / Check.Cby) & vbTab & eqRefCtf & vbCrLf
         End If

         ' Positive My uses Syr and Fyaypf and the right flange. Bracing the right flange removes
         ' lateral-torsional buckling, and bracing the left flange triggers the R method.
         If Check.My >= 0 Then

            MaLimit = Strength.Mayop
            Check.May = MaLimit
            QMnLimit = Strength.QMnyop
            Check.QMny = QMnLimit
            Check.Mayt = Strength.Maytop
            Check.QMnyt = Strength.QMnytop

            ' This mirrors the x guard, with InvSigEx and jx <= 0.
            If InvSigT = 0 Or InvSigEx = 0 And jx <= 0 Or Param.iBrcFlg = Flanges.flgRight Then

               strTrace = strTrace & strNoLTB

            Else

               If InvSigEx > 0 Then
                  Mcre = Check.Cby * Ag * IxyFactor / InvSigEx * (-jx + Math.Sqrt(jx * jx + ro * ro * InvSigEx / IxyFactor / InvSigT))
               Else
                  ' This is the σex-infinite limit, Ag*ro²*σt/(2*jx), reached only for jx > 0.
                  Mcre = Ag * ro ^ 2 / (2 * InvSigT * jx)
               End If

               Sf = Prop.Syr
               Fe = Mcre / Sf

               strTrace = strTrace & "  " & Fcr_String & "=" & Units.DisplayStress(Fe) & vbTab & IIf(Prop.Symmetry <= 1, eqRefFcrAnalytical, IIf(Math.Abs(jx) <= ro * 0.001!, eqRefFcrSym, eqRefFcrUnsym)) & vbCrLf
               strTrace = strTrace & "  Mcre=" & Units.DisplayMoment(Mcre) & vbCrLf

               Fy = Stress.Fyaypf

               strTrace = strTrace & "  Fy=" & Units.DisplayStress(Fy) & vbCrLf
               If Material.N(2) > 0 Then
                  If Fe > Fy Then Fn = Fy Else Fn = Fe
                  For iter = 1 To 20
                     Work = Fn
                     Fn = Fe * Material.EtEo(Fn, 2)
                     If Fn > Fy Then Fn = Fy
                     If Math.Abs(Fn / Work - 1) < 0.001! Then Exit For
                     Fn = (Work + Fn) / 2
                  Next iter
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mc=" & Units.DisplayMoment(Mne) & vbCrLf
               ElseIf DSM.UseDSM And DSM.Mcrlyp > 0 And CFS.SpecYear(Param.Spec) < 2016 Then
                  Myield = Prop.Sy * Fy
                  If Mcre >= 2.7777777777777777 * Myield Then
                     Mne = Myield
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthY1
                  ElseIf Mcre >= 0.5555555555555556 * Myield Then
                     Mne = Myield / 0.9 * (1 - Myield / Mcre / 3.6)
                  Else
                     Mne = Mcre
                  End If
                  Fn = Mne / Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               Else
                  If Fe >= 2.7777777777777777 * Fy Then
                     Fn = Fy
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnYield & vbCrLf
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthY1
                  ElseIf Fe >= 0.5555555555555556 * Fy Then
                     Fn = Fy / 0.9 * (1 - Fy / Fe / 3.6)
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnInelastic & vbCrLf
                  Else
                     Fn = Fe
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnElastic & vbCrLf
                  End If
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               End If

               'local buckling
               OmegaM = OmegaB
               PhiM = PhiB
               If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyp > 0 Then
                  PhiM = PhiBL
                  Mcrl = DSM.Mcrlyp * Prop.Sy * Material.Fy(2)
                  strTrace = strTrace & "  Local buckling (DSM)" & vbCrLf
                  strTrace = strTrace & "    Mcrl=" & Units.DisplayMoment(Mcrl) & vbCrLf
                  LambdaL = Math.Sqrt(Mne / Mcrl)
                  If LambdaL <= 0.776 Then
                     Mnl = Mne
                     eqRefMnl = eqRefMnlDSM1
                  Else
                     Mnl = (1 - 0.15 * (Mcrl / Mne) ^ 0.4) * (Mcrl / Mne) ^ 0.4 * Mne
                     eqRefMnl = eqRefMnlDSM2
                  End If
                  MyNet = Prop.Syn * Stress.Fyaypn
                  If Mnl > MyNet Then
                     Mnl = MyNet
                     eqRefMnl = eqRefMnlDSM3
                  End If
               Else
                  strTrace = strTrace & "  Local buckling (EWM)" & vbCrLf
                  ResetProp(Me, effType)
                  For iter = 1 To 10
                     Work = PropEff.Syr
                     ' The loop passes the y moment in EffProp's third load slot, updated from the
                     ' current effective Syr.
                     EffProp(Me, 0, 0, Fn * PropEff.Syr, effType, Param.Spec)
                     If Not PropEff.Iterate Then Exit For
                     If Math.Abs(PropEff.Syr / Work - 1) < 0.001! Then Exit For
                  Next iter
                  Mnl = Fn * PropEff.Syr
                  eqRefMnl = eqRefMnlEWM
                  If PropEff.RationalAnalysis Then OmegaM = OmegaRA : PhiM = PhiRA
                  If blnTraceEffProp Then
                     strTrace = strTrace & PropEff.Trace & vbCrLf
                  End If
                  strTrace = strTrace & "    Center of gravity shift: x=" & Units.DisplayLen1(PropEff.Xcg - Prop.Xcg) & vbCrLf
                  strTrace = strTrace & "    Sec=" & Units.DisplayLen3(PropEff.Syr) & vbCrLf
               End If
               If Not Strength.MypQual Then OmegaM = OmegaRA : PhiM = PhiRA
               Check.May = Mnl / OmegaM
               Check.QMny = PhiM * Mnl
               strTrace = strTrace & "    Mnl=" & Units.DisplayMoment(Mnl) & vbTab & eqRefMnl & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
            End If
SkipBasicStrengthY1:
            'distortional buckling
            OmegaM = OmegaB
            PhiM = PhiBD
            If Material.N(2) = 0 And Param.Lm > 0 Then
               Fy = Material.Fy(2)
               Myield = Prop.Sy * Fy
               MyNet = Prop.Syn * Fy
               If DSM.UseDSM And DSM.Mcrdyp > 0 Then
                  Mcrd = DSM.Mcrdyp * Myield
                  strTraceDB = "  Distortional buckling (DSM)" & vbCrLf
                  strTraceDB = strTraceDB & "    Mcrd=" & Units.DisplayMoment(Mcrd) & vbCrLf
               Else
                  If CFS.SpecYear(Param.Spec) < 2016 Then
                     Myield = Prop.Sy * Stress.Fyaypf
                     MyNet = Myield
                  End If
                  ' Distortional buckling for positive My uses the right flange.
                  Mcrd = DistortionalBucklingMoment(Param, Flanges.flgRight)
               End If
               If Not Strength.MypQual Then OmegaM = OmegaRA : PhiM = PhiRA
               LambdaL = Math.Sqrt(Myield / Mcrd)
               Lambda1 = 0.673 * (MyNet / Myield) ^ 3
               Lambda2 = 0.673 * (1.7 * (Myield / MyNet) ^ 2.7 - 0.7)
               Md2 = Myield * (1 - 0.22 / Lambda2) / Lambda2
               If LambdaL <= Lambda1 Then
                  Mnd = Prop.Syn * CFS.Min(Mcrd * Lambda1 ^ 2 / Prop.Sy, Stress.Fyaypf)
                  If CFS.SpecYear(Param.Spec) < 2016 Then Mnd = MyNet
                  eqRefMnd = eqRefMnd1
               ElseIf LambdaL <= Lambda2 Then
                  Mnd = MyNet - (MyNet - Md2) * (LambdaL - Lambda1) / (Lambda2 - Lambda1)
                  eqRefMnd = eqRefMnd2
               Else
                  Mnd = (1 - 0.22 * (Mcrd / Myield) ^ 0.5) * (Mcrd / Myield) ^ 0.5 * Myield
                  eqRefMnd = eqRefMnd3
               End If
               If Mnd / OmegaM < Check.May Then Check.May = Mnd / OmegaM
               If PhiM * Mnd < Check.QMny Then Check.QMny = PhiM * Mnd
               If LambdaL > 0.5 Then
                  strTrace = strTrace & strTraceDB
                  strTrace = strTrace & "    Mnd=" & Units.DisplayMoment(Mnd) & vbTab & eqRefMnd & vbCrLf
                  strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
               End If
            End If

            ' A braced left flange under positive My applies the R method with Mnyop.
            If Param.iBrcFlg = Flanges.flgLeft Then
               OmegaM = OmegaB
               PhiM = PhiBR
               Mnl = Param.R * Strength.Mnyop

               strTrace = strTrace & "  Tension Flange Braced" & vbCrLf
               strTrace = strTrace & "    R=" & Units.DisplayNone(Param.R) & ",  SeFy=" & Units.DisplayMoment(Strength.Mnyop) & vbCrLf
               strTrace = strTrace & "    Mn=" & Units.DisplayMoment(Mnl) & vbTab & eqRefTFB & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf

               If Check.May < Mnl / OmegaM Then Check.May = Mnl / OmegaM
               If Check.QMny < PhiM * Mnl Then Check.QMny = PhiM * Mnl
            End If

            If Check.May > MaLimit Then Check.May = MaLimit
            If Check.QMny > QMnLimit Then Check.QMny = QMnLimit

         End If

         ' Negative My mirrors the positive case with Syl, Fyaynf, Mcrlyn and Mcrdyn and the left
         ' flange. Bracing the left flange removes lateral-torsional buckling.
         If Check.My < 0 Then

            MaLimit = Strength.Mayon
            Check.May = MaLimit
            QMnLimit = Strength.QMnyon
            Check.QMny = QMnLimit
            Check.Mayt = Strength.Mayton
            Check.QMnyt = Strength.QMnyton

            If InvSigT = 0 Or InvSigEx = 0 And jx >= 0 Or Param.iBrcFlg = Flanges.flgLeft Then

               strTrace = strTrace & strNoLTB

            Else

               If InvSigEx > 0 Then
                  Mcre = Check.Cby * Ag * IxyFactor / InvSigEx * (jx + Math.Sqrt(jx * jx + ro * ro * InvSigEx / IxyFactor / InvSigT))
               Else
                  ' The minus sign keeps Mcre positive, since the guard allows this branch only
                  ' for jx < 0.
                  Mcre = -Ag * ro ^ 2 / (2 * InvSigT * jx)
               End If

               Sf = Prop.Syl
               Fe = Mcre / Sf

               strTrace = strTrace & "  " & Fcr_String & "=" & Units.DisplayStress(Fe) & vbTab & IIf(Prop.Symmetry <= 1, eqRefFcrAnalytical, IIf(Math.Abs(jx) <= ro * 0.001!, eqRefFcrSym, eqRefFcrUnsym)) & vbCrLf
               strTrace = strTrace & "  Mcre=" & Units.DisplayMoment(Mcre) & vbCrLf

               Fy = Stress.Fyaynf

               strTrace = strTrace & "  Fy=" & Units.DisplayStress(Fy) & vbCrLf
               If Material.N(2) > 0 Then
                  If Fe > Fy Then Fn = Fy Else Fn = Fe
                  For iter = 1 To 20
                     Work = Fn
                     Fn = Fe * Material.EtEo(Fn, 2)
                     If Fn > Fy Then Fn = Fy
                     If Math.Abs(Fn / Work - 1) < 0.001! Then Exit For
                     Fn = (Work + Fn) / 2
                  Next iter
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mc=" & Units.DisplayMoment(Mne) & vbCrLf
               ElseIf DSM.UseDSM And DSM.Mcrlyn > 0 And CFS.SpecYear(Param.Spec) < 2016 Then
                  Myield = Prop.Sy * Fy
                  If Mcre >= 2.7777777777777777 * Myield Then
                     Mne = Myield
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthY2
                  ElseIf Mcre >= 0.5555555555555556 * Myield Then
                     Mne = Myield / 0.9 * (1 - Myield / Mcre / 3.6)
                  Else
                     Mne = Mcre
                  End If
                  Fn = Mne / Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               Else
                  If Fe >= 2.7777777777777777 * Fy Then
                     Fn = Fy
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnYield & vbCrLf
                     strTrace = strTrace & strNoLTB
                     GoTo SkipBasicStrengthY2
                  ElseIf Fe >= 0.5555555555555556 * Fy Then
                     Fn = Fy / 0.9 * (1 - Fy / Fe / 3.6)
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnInelastic & vbCrLf
                  Else
                     Fn = Fe
                     strTrace = strTrace & "  " & Fn_String & "=" & Units.DisplayStress(Fn) & vbTab & eqRefFnElastic & vbCrLf
                  End If
                  Mne = Fn * Sf
                  strTrace = strTrace & "  Mne=" & Units.DisplayMoment(Mne) & vbCrLf
               End If

               'local buckling
               OmegaM = OmegaB
               PhiM = PhiB
               If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyn > 0 Then
                  PhiM = PhiBL
                  Mcrl = DSM.Mcrlyn * Prop.Sy * Material.Fy(2)
                  strTrace = strTrace & "  Local buckling (DSM)" & vbCrLf
                  strTrace = strTrace & "    Mcrl=" & Units.DisplayMoment(Mcrl) & vbCrLf
                  LambdaL = Math.Sqrt(Mne / Mcrl)
                  If LambdaL <= 0.776 Then
                     Mnl = Mne
                     eqRefMnl = eqRefMnlDSM1
                  Else
                     Mnl = (1 - 0.15 * (Mcrl / Mne) ^ 0.4) * (Mcrl / Mne) ^ 0.4 * Mne
                     eqRefMnl = eqRefMnlDSM2
                  End If
                  MyNet = Prop.Syn * Stress.Fyaynn
                  If Mnl > MyNet Then
                     Mnl = MyNet
                     eqRefMnl = eqRefMnlDSM3
                  End If
               Else
                  strTrace = strTrace & "  Local buckling (EWM)" & vbCrLf
                  ResetProp(Me, effType)
                  For iter = 1 To 10
                     Work = PropEff.Syl
                     ' The negative moment in the third slot sets EffProp to work on the
                     ' left-compression side.
                     EffProp(Me, 0, 0, -Fn * PropEff.Syl, effType, Param.Spec)
                     If Not PropEff.Iterate Then Exit For
                     If Math.Abs(PropEff.Syl / Work - 1) < 0.001! Then Exit For
                  Next iter
                  Mnl = Fn * PropEff.Syl
                  eqRefMnl = eqRefMnlEWM
                  If PropEff.RationalAnalysis Then OmegaM = OmegaRA : PhiM = PhiRA
                  If blnTraceEffProp Then
                     strTrace = strTrace & PropEff.Trace & vbCrLf
                  End If
                  strTrace = strTrace & "    Center of gravity shift: x=" & Units.DisplayLen1(PropEff.Xcg - Prop.Xcg) & vbCrLf
                  strTrace = strTrace & "    Sec=" & Units.DisplayLen3(PropEff.Syl) & vbCrLf
               End If
               If Not Strength.MynQual Then OmegaM = OmegaRA : PhiM = PhiRA
               Check.May = Mnl / OmegaM
               Check.QMny = PhiM * Mnl
               strTrace = strTrace & "    Mnl=" & Units.DisplayMoment(Mnl) & vbTab & eqRefMnl & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
            End If
SkipBasicStrengthY2:
            'distortional buckling
            OmegaM = OmegaB
            PhiM = PhiBD
            If Material.N(2) = 0 And Param.Lm > 0 Then
               Fy = Material.Fy(2)
               Myield = Prop.Sy * Fy
               MyNet = Prop.Syn * Fy
               If DSM.UseDSM And DSM.Mcrdyn > 0 Then
                  Mcrd = DSM.Mcrdyn * Myield
                  strTraceDB = "  Distortional buckling (DSM)" & vbCrLf
                  strTraceDB = strTraceDB & "    Mcrd=" & Units.DisplayMoment(Mcrd) & vbCrLf
               Else
                  If CFS.SpecYear(Param.Spec) < 2016 Then
                     Myield = Prop.Sy * Stress.Fyaynf
                     MyNet = Myield
                  End If
                  ' Distortional buckling for negative My uses the left flange.
                  Mcrd = DistortionalBucklingMoment(Param, Flanges.flgLeft)
               End If
               If Not Strength.MynQual Then OmegaM = OmegaRA : PhiM = PhiRA
               LambdaL = Math.Sqrt(Myield / Mcrd)
               Lambda1 = 0.673 * (MyNet / Myield) ^ 3
               Lambda2 = 0.673 * (1.7 * (Myield / MyNet) ^ 2.7 - 0.7)
               Md2 = Myield * (1 - 0.22 / Lambda2) / Lambda2
               If LambdaL <= Lambda1 Then
                  Mnd = Prop.Syn * CFS.Min(Mcrd * Lambda1 ^ 2 / Prop.Sy, Stress.Fyaynf)
                  If CFS.SpecYear(Param.Spec) < 2016 Then Mnd = MyNet
                  eqRefMnd = eqRefMnd1
               ElseIf LambdaL <= Lambda2 Then
                  Mnd = MyNet - (MyNet - Md2) * (LambdaL - Lambda1) / (Lambda2 - Lambda1)
                  eqRefMnd = eqRefMnd2
               Else
                  Mnd = (1 - 0.22 * (Mcrd / Myield) ^ 0.5) * (Mcrd / Myield) ^ 0.5 * Myield
                  eqRefMnd = eqRefMnd3
               End If
               If Mnd / OmegaM < Check.May Then Check.May = Mnd / OmegaM
               If PhiM * Mnd < Check.QMny Then Check.QMny = PhiM * Mnd
               If LambdaL > 0.5 Then
                  strTrace = strTrace & strTraceDB
                  strTrace = strTrace & "    Mnd=" & Units.DisplayMoment(Mnd) & vbTab & eqRefMnd & vbCrLf
                  strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf
               End If
            End If

            ' A braced right flange under negative My applies the R method with Mnyon.
            If Param.iBrcFlg = Flanges.flgRight Then
               OmegaM = OmegaB
               PhiM = PhiBR
               Mnl = Param.R * Strength.Mnyon

               strTrace = strTrace & "  Tension Flange Braced" & vbCrLf
               strTrace = strTrace & "    R=" & Units.DisplayNone(Param.R) & ",  SeFy=" & Units.DisplayMoment(Strength.Mnyon) & vbCrLf
               strTrace = strTrace & "    Mn=" & Units.DisplayMoment(Mnl) & vbTab & eqRefTFB & vbCrLf
               strTrace = strTrace & "    " & Symbol("W") & "b=" & OmegaM & ", " & Symbol("f") & "b=" & PhiM & vbCrLf & vbCrLf

               If Check.May < Mnl / OmegaM Then Check.May = Mnl / OmegaM
               If Check.QMny < PhiM * Mnl Then Check.QMny = PhiM * Mnl
            End If

            If Check.May > MaLimit Then Check.May = MaLimit
            If Check.QMny > QMnLimit Then Check.QMny = QMnLimit

         End If
      End If

      'no moment amplification about a braced axis
      If Param.iBrcFlg = Flanges.flgBottom Or Param.iBrcFlg = Flanges.flgTop Then InvSigEy = 0
      ' This comes after the flexure blocks, so lateral-torsional buckling still used the real σ
      ' values. Setting the inverse to 0 makes alpha equal 1 and B1 irrelevant for the braced
      ' axis.
      If Param.iBrcFlg = Flanges.flgLeft Or Param.iBrcFlg = Flanges.flgRight Then InvSigEx = 0

      'interaction equations
      fmt = "0.000"
      ' RatioMax caps only the printed ratios; Check.Eq keeps the raw sums. ReDim leaves Eq(1) to
      ' Eq(4) at 0 until they are assigned.
      RatioMax = 9.999!
      ReDim Check.Eq(4), Check.EqText(4)
      ' LRFD and LSD compare against the φ-scaled strengths (QPn, QMn); the Else branch compares
      ' against the Ω-divided ASD values (Pa, Ma).
      If CFS.IsSpecLRFD(Param.Spec) Or CFS.IsSpecLSD(Param.Spec) Then

         'bending/tension interaction
         If Param.P < 0 Then

            If CFS.IsSpec1999(Param.Spec) Then
               Check.EqText(1) = "AISI Eq. C5.1.2-1 (Mx, My, T)  "
               Check.EqText(2) = "AISI Eq. C5.1.2-2 (Mx, My, T)  "
            ElseIf CFS.SpecYear(Param.Spec) < 2016 Then
               Check.EqText(1) = "NAS Eq. C5.1.2-1  (Mx, My, T)  "
               Check.EqText(2) = "NAS Eq. C5.1.2-2  (Mx, My, T)  "
            Else
               Check.EqText(1) = "NAS Eq. H1.1-1    (Mx, My, T)  "
               Check.EqText(2) = "NAS Eq. H1.1-2    (Mx, My, T)  "
            End If

            'interaction equation 1
            Ratio1 = Math.Abs(Check.Mx) / Check.QMnxt
            ' Equation 1 uses the tension-side moment strengths and the tension capacity. Equation
            ' 2 subtracts the tension ratio from the compression-side ratios, so its sum can be
            ' negative, and it is clipped at -RatioMax for display.
            Ratio2 = Math.Abs(Check.My) / Check.QMnyt
            Ratio3 = Math.Abs(Param.P) / Check.QPn
            RatioSum = Ratio1 + Ratio2 + Ratio3
            Check.Eq(1) = RatioSum
            If Ratio1 > RatioMax Then Ratio1 = RatioMax
            If Ratio2 > RatioMax Then Ratio2 = RatioMax
            If Ratio3 > RatioMax Then Ratio3 = RatioMax
            If RatioSum > RatioMax Then RatioSum = RatioMax
            Check.EqText(1) = Check.EqText(1) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " + " &
                              Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
            ' Val parses invariant-culture text, so the check follows the printed rounding. For
            ' example, 1.0004 prints as 1.000 and keeps "<=", while 1.0006 prints as 1.001 and Mid
            ' overwrites "<=" with "> ".
            If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(1), InStr(Check.EqText(1), "<=")) = "> "

            'interaction equation 2
            Ratio1 = Math.Abs(Check.Mx) / Check.QMnx
            Ratio2 = Math.Abs(Check.My) / Check.QMny
            Ratio3 = Math.Abs(Param.P) / Check.QPn
            RatioSum = Ratio1 + Ratio2 - Ratio3
            Check.Eq(2) = RatioSum
            If Ratio1 > RatioMax Then Ratio1 = RatioMax
            If Ratio2 > RatioMax Then Ratio2 = RatioMax
            If Ratio3 > RatioMax Then Ratio3 = RatioMax
            If RatioSum > RatioMax Then RatioSum = RatioMax
            If RatioSum < -RatioMax Then RatioSum = -RatioMax
            Check.EqText(2) = Check.EqText(2) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " - " &
                              Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
            If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(2), InStr(Check.EqText(2), "<=")) = "> "

         Else

            If Material.N(2) > 0 Then
               Check.EqText(1) = "ASCE Eq. 3.5-1    (P, Mx, My)  "
               Check.EqText(2) = "ASCE Eq. 3.5-2    (P, Mx, My)  "
            ElseIf CFS.IsSpec1999(Param.Spec) Then
               Check.EqText(1) = "AISI Eq. C5.2.2-1 (P, Mx, My)  "
               Check.EqText(2) = "AISI Eq. C5.2.2-2 (P, Mx, My)  "
            ElseIf CFS.SpecYear(Param.Spec) < 2016 Then
               Check.EqText(1) = "NAS Eq. C5.2.2-1  (P, Mx, My)  "
               Check.EqText(2) = "NAS Eq. C5.2.2-2  (P, Mx, My)  "
            Else
               Check.EqText(1) = "NAS Eq. H1.2-1    (P, Mx, My)  "
               Check.EqText(2) = String.Empty
            End If

            'axial strength
            Ratio1 = Math.Abs(Param.P) / Check.QPn

            ' Before 2016, or for ASCE material, each moment ratio is divided by alpha = 1 - P/Pe
            ' and multiplied by Cm. Example: P/Pex = 0.3, Cmx = 0.85 and |Mx|/QMnx = 0.5 give
            ' 0.85*0.5/0.7 ≈ 0.607. An alpha of 0 or less gives RatioMax. From 2016, B1 is already
            ' in the moments.
            If Material.N(2) > 0 Or CFS.SpecYear(Param.Spec) < 2016 Then

               strTrace = strTrace & "Compression and Bending Interaction" & vbCrLf

               A = 1 - Param.P * InvSigEx / Ag
               strTrace = strTrace & "  " & Symbol("a") & "x=" & Units.DisplayNone(A) & vbTab & eqRefAlphaXLRFD & vbCrLf
               If A > 0 Then Ratio2 = Param.Cmx * Math.Abs(Check.Mx) / (Check.QMnx * A) Else Ratio2 = RatioMax

               A = 1 - Param.P * InvSigEy / Ag
               strTrace = strTrace & "  " & Symbol("a") & "y=" & Units.DisplayNone(A) & vbTab & eqRefAlphaYLRFD & vbCrLf & vbCrLf
               If A > 0 Then Ratio3 = Param.Cmy * Math.Abs(Check.My) / (Check.QMny * A) Else Ratio3 = RatioMax

            Else

               Ratio2 = Math.Abs(Check.Mx) / Check.QMnx
               Ratio3 = Math.Abs(Check.My) / Check.QMny

            End If

            'interaction equation 1
            RatioSum = Ratio1 + Ratio2 + Ratio3
            Check.Eq(1) = RatioSum
            If Ratio1 > RatioMax Then Ratio1 = RatioMax
            If Ratio2 > RatioMax Then Ratio2 = RatioMax
            If Ratio3 > RatioMax Then Ratio3 = RatioMax
            If RatioSum > RatioMax Then RatioSum = RatioMax
            Check.EqText(1) = Check.EqText(1) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " + " &
                              Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
            If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(1), InStr(Check.EqText(1), "<=")) = "> "

            'interaction equation 2
            If Material.N(2) > 0 Or CFS.SpecYear(Param.Spec) < 2016 Then
               ' The second equation uses the fully braced QPno and exists only before 2016 or for
               ' ASCE material. From 2016, Eq(2) stays 0 and its text is empty.
               Ratio1 = Math.Abs(Param.P) / Strength.QPno
               Ratio2 = Math.Abs(Check.Mx) / Check.QMnx
               Ratio3 = Math.Abs(Check.My) / Check.QMny
               RatioSum = Ratio1 + Ratio2 + Ratio3
               Check.Eq(2) = RatioSum
               If Ratio1 > RatioMax Then Ratio1 = RatioMax
               If Ratio2 > RatioMax Then Ratio2 = RatioMax
               If Ratio3 > RatioMax Then Ratio3 = RatioMax
               If RatioSum > RatioMax Then RatioSum = RatioMax
               Check.EqText(2) = Check.EqText(2) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " + " &
                                 Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
               If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(2), InStr(Check.EqText(2), "<=")) = "> "
            End If

         End If

         ' The text ends in "Sqrt(" only for non-ASCE specs from 2004, matching the square root
         ' taken below.
         If Material.N(2) > 0 Then
            Check.EqText(3) = "ASCE Eq. 3.3.3-1     (Mx, Vy)          "
            Check.EqText(4) = "ASCE Eq. 3.3.3-1     (My, Vx)          "
         ElseIf CFS.IsSpec1999(Param.Spec) Then
            Check.EqText(3) = "AISI Eq. C3.3.2-1    (Mx, Vy)          "
            Check.EqText(4) = "AISI Eq. C3.3.2-1    (My, Vx)          "
         ElseIf CFS.IsSpec2001(Param.Spec) Then
            Check.EqText(3) = "NAS Eq. C3.3.2-1     (Mx, Vy)          "
            Check.EqText(4) = "NAS Eq. C3.3.2-1     (My, Vx)          "
         ElseIf CFS.SpecYear(Param.Spec) < 2016 Then
            Check.EqText(3) = "NAS Eq. C3.3.2-1     (Mx, Vy)     Sqrt("
            Check.EqText(4) = "NAS Eq. C3.3.2-1     (My, Vx)     Sqrt("
         Else
            Check.EqText(3) = "NAS Eq. H2-1         (Mx, Vy)     Sqrt("
            Check.EqText(4) = "NAS Eq. H2-1         (My, Vx)     Sqrt("
         End If

         'bending and shear about x
         If Check.Mx >= 0 Then
            ' Both terms are squared, and the moment uses the fully braced strength rather than
            ' the lateral-torsional one. Example: 0.6 and 0.5 give 0.36 + 0.25 = 0.61, which the
            ' rooted specs report as 0.781. The printed terms are the squared values.
            Ratio1 = (Math.Abs(Check.Mx) / Strength.QMnxop) ^ 2
         Else
            Ratio1 = (Math.Abs(Check.Mx) / Strength.QMnxon) ^ 2
         End If
         ' With no positive shear strength, the shear term is set to RatioMax, so the check fails
         ' visibly.
         If Strength.QVny > 0 Then Ratio2 = (Math.Abs(Param.Vy) / Strength.QVny) ^ 2 Else Ratio2 = RatioMax
         RatioSum = Ratio1 + Ratio2
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then RatioSum = Math.Sqrt(RatioSum)
         Check.Eq(3) = RatioSum
         If Ratio1 > RatioMax Then Ratio1 = RatioMax
         If Ratio2 > RatioMax Then Ratio2 = RatioMax
         If RatioSum > RatioMax Then RatioSum = RatioMax
         Check.EqText(3) = Check.EqText(3) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt)
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then
            Check.EqText(3) = Check.EqText(3) & ")= " & RatioSum.ToString(fmt) & " <= 1.0"
         Else
            Check.EqText(3) = Check.EqText(3) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
         End If
         If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(3), InStr(Check.EqText(3), "<=")) = "> "

         'bending and shear about y
         If Check.My >= 0 Then
            Ratio1 = (Math.Abs(Check.My) / Strength.QMnyop) ^ 2
         Else
            Ratio1 = (Math.Abs(Check.My) / Strength.QMnyon) ^ 2
         End If
         If Strength.QVnx > 0 Then Ratio2 = (Math.Abs(Param.Vx) / Strength.QVnx) ^ 2 Else Ratio2 = RatioMax
         RatioSum = Ratio1 + Ratio2
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then RatioSum = Math.Sqrt(RatioSum)
         Check.Eq(4) = RatioSum
         If Ratio1 > RatioMax Then Ratio1 = RatioMax
         If Ratio2 > RatioMax Then Ratio2 = RatioMax
         If RatioSum > RatioMax Then RatioSum = RatioMax
         Check.EqText(4) = Check.EqText(4) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt)
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then
            Check.EqText(4) = Check.EqText(4) & ")= " & RatioSum.ToString(fmt) & " <= 1.0"
         Else
            Check.EqText(4) = Check.EqText(4) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
         End If
         If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(4), InStr(Check.EqText(4), "<=")) = "> "

      Else

         'bending/tension interaction
         If Param.P < 0 Then

            If CFS.IsSpec1999(Param.Spec) Then
               Check.EqText(1) = "AISI Eq. C5.1.1-1 (Mx, My, T)  "
               Check.EqText(2) = "AISI Eq. C5.1.1-2 (Mx, My, T)  "
            ElseIf CFS.SpecYear(Param.Spec) < 2016 Then
               Check.EqText(1) = "NAS Eq. C5.1.1-1  (Mx, My, T)  "
               Check.EqText(2) = "NAS Eq. C5.1.1-2  (Mx, My, T)  "
            Else
               Check.EqText(1) = "NAS Eq. H1.1-1    (Mx, My, T)  "
               Check.EqText(2) = "NAS Eq. H1.1-2    (Mx, My, T)  "
            End If

            'interaction equation 1
            Ratio1 = Math.Abs(Check.Mx) / Check.Maxt
            ' The ASD tension interaction mirrors the LRFD form, with Maxt, Mayt and Pa as
            ' denominators.
            Ratio2 = Math.Abs(Check.My) / Check.Mayt
            Ratio3 = Math.Abs(Param.P) / Check.Pa
            RatioSum = Ratio1 + Ratio2 + Ratio3
            Check.Eq(1) = RatioSum
            If Ratio1 > RatioMax Then Ratio1 = RatioMax
            If Ratio2 > RatioMax Then Ratio2 = RatioMax
            If Ratio3 > RatioMax Then Ratio3 = RatioMax
            If RatioSum > RatioMax Then RatioSum = RatioMax
            Check.EqText(1) = Check.EqText(1) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " + " &
                              Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
            If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(1), InStr(Check.EqText(1), "<=")) = "> "

            'interaction equation 2
            Ratio1 = Math.Abs(Check.Mx) / Check.Max
            ' The ASD equation 2 subtracts the tension ratio from the compression-side ratios, as
            ' in the LRFD form.
            Ratio2 = Math.Abs(Check.My) / Check.May
            Ratio3 = Math.Abs(Param.P) / Check.Pa
            RatioSum = Ratio1 + Ratio2 - Ratio3
            Check.Eq(2) = RatioSum
            If Ratio1 > RatioMax Then Ratio1 = RatioMax
            If Ratio2 > RatioMax Then Ratio2 = RatioMax
            If Ratio3 > RatioMax Then Ratio3 = RatioMax
            If RatioSum > RatioMax Then RatioSum = RatioMax
            If RatioSum < -RatioMax Then RatioSum = -RatioMax
            Check.EqText(2) = Check.EqText(2) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " - " &
                              Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
            If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(2), InStr(Check.EqText(2), "<=")) = "> "

         Else

            If Material.N(2) > 0 Then
               Check.EqText(1) = "ASCE Eq. 3.5-1    (P, Mx, My)  "
               Check.EqText(2) = "ASCE Eq. 3.5-2    (P, Mx, My)  "
            ElseIf CFS.IsSpec1999(Param.Spec) Then
               Check.EqText(1) = "AISI Eq. C5.2.1-1 (P, Mx, My)  "
               Check.EqText(2) = "AISI Eq. C5.2.1-2 (P, Mx, My)  "
            ElseIf CFS.SpecYear(Param.Spec) < 2016 Then
               Check.EqText(1) = "NAS Eq. C5.2.1-1  (P, Mx, My)  "
               Check.EqText(2) = "NAS Eq. C5.2.1-2  (P, Mx, My)  "
            Else
               Check.EqText(1) = "NAS Eq. H1.2-1    (P, Mx, My)  "
               Check.EqText(2) = String.Empty
            End If

            'axial strength
            Ratio1 = Math.Abs(Param.P) / Check.Pa

            If Material.N(2) > 0 Or CFS.SpecYear(Param.Spec) < 2016 Then

               strTrace = strTrace & "Compression and Bending Interaction" & vbCrLf

               ' ASD alpha is 1 - OmegaP*P/Pe, using the Ω behind the governing Pa. Example:
               ' OmegaP = 1.8 and P/Pe = 0.25 give 0.55.
               A = 1 - OmegaP * Param.P * InvSigEx / Ag
               strTrace = strTrace & "  " & Symbol("a") & "x=" & Units.DisplayNone(A) & vbTab & eqRefAlphaX & vbCrLf
               If A > 0 Then Ratio2 = Param.Cmx * Math.Abs(Check.Mx) / (Check.Max * A) Else Ratio2 = RatioMax

               A = 1 - OmegaP * Param.P * InvSigEy / Ag
               strTrace = strTrace & "  " & Symbol("a") & "y=" & Units.DisplayNone(A) & vbTab & eqRefAlphaY & vbCrLf & vbCrLf
               If A > 0 Then Ratio3 = Param.Cmy * Math.Abs(Check.My) / (Check.May * A) Else Ratio3 = RatioMax

            Else

               Ratio2 = Math.Abs(Check.Mx) / Check.Max
               Ratio3 = Math.Abs(Check.My) / Check.May

            End If

            'interaction equation 1
            RatioSum = Ratio1 + Ratio2 + Ratio3
            Check.Eq(1) = RatioSum
            If Ratio1 > RatioMax Then Ratio1 = RatioMax
            If Ratio2 > RatioMax Then Ratio2 = RatioMax
            If Ratio3 > RatioMax Then Ratio3 = RatioMax
            If RatioSum > RatioMax Then RatioSum = RatioMax
            Check.EqText(1) = Check.EqText(1) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " + " &
                              Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
            If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(1), InStr(Check.EqText(1), "<=")) = "> "

            'interaction equation 2
            If Material.N(2) > 0 Or CFS.SpecYear(Param.Spec) < 2016 Then
               ' The ASD second equation compares the axial load with the fully braced Pao, and,
               ' as in LRFD, it exists only before 2016 or for ASCE material.
               Ratio1 = Math.Abs(Param.P) / Strength.Pao
               Ratio2 = Math.Abs(Check.Mx) / Check.Max
               Ratio3 = Math.Abs(Check.My) / Check.May
               RatioSum = Ratio1 + Ratio2 + Ratio3
               Check.Eq(2) = RatioSum
               If Ratio1 > RatioMax Then Ratio1 = RatioMax
               If Ratio2 > RatioMax Then Ratio2 = RatioMax
               If Ratio3 > RatioMax Then Ratio3 = RatioMax
               If RatioSum > RatioMax Then RatioSum = RatioMax
               Check.EqText(2) = Check.EqText(2) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt) & " + " &
                                 Ratio3.ToString(fmt) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
               If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(2), InStr(Check.EqText(2), "<=")) = "> "
            End If

         End If

         If Material.N(2) > 0 Then
            Check.EqText(3) = "ASCE Eq. 3.3.3-1     (Mx, Vy)          "
            Check.EqText(4) = "ASCE Eq. 3.3.3-1     (My, Vx)          "
         ElseIf CFS.IsSpec1999(Param.Spec) Then
            Check.EqText(3) = "AISI Eq. C3.3.1-1    (Mx, Vy)          "
            Check.EqText(4) = "AISI Eq. C3.3.1-1    (My, Vx)          "
         ElseIf CFS.IsSpec2001(Param.Spec) Then
            Check.EqText(3) = "NAS Eq. C3.3.1-1     (Mx, Vy)          "
            Check.EqText(4) = "NAS Eq. C3.3.1-1     (My, Vx)          "
         ElseIf CFS.SpecYear(Param.Spec) < 2016 Then
            Check.EqText(3) = "NAS Eq. C3.3.1-1     (Mx, Vy)     Sqrt("
            Check.EqText(4) = "NAS Eq. C3.3.1-1     (My, Vx)     Sqrt("
         Else
            Check.EqText(3) = "NAS Eq. H2-1         (Mx, Vy)     Sqrt("
            Check.EqText(4) = "NAS Eq. H2-1         (My, Vx)     Sqrt("
         End If

         'bending and shear about x
         If Check.Mx >= 0 Then
            ' The ASD shear-moment check uses the fully braced allowable moments and Vay/Vax, with
            ' the same squaring and rooting rules as the LRFD branch.
            Ratio1 = (Math.Abs(Check.Mx) / Strength.Maxop) ^ 2
         Else
            Ratio1 = (Math.Abs(Check.Mx) / Strength.Maxon) ^ 2
         End If
         If Strength.Vay > 0 Then Ratio2 = (Math.Abs(Param.Vy) / Strength.Vay) ^ 2 Else Ratio2 = RatioMax
         RatioSum = Ratio1 + Ratio2
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then RatioSum = Math.Sqrt(RatioSum)
         Check.Eq(3) = RatioSum
         If Ratio1 > RatioMax Then Ratio1 = RatioMax
         If Ratio2 > RatioMax Then Ratio2 = RatioMax
         If RatioSum > RatioMax Then RatioSum = RatioMax
         Check.EqText(3) = Check.EqText(3) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt)
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then
            Check.EqText(3) = Check.EqText(3) & ")= " & RatioSum.ToString(fmt) & " <= 1.0"
         Else
            Check.EqText(3) = Check.EqText(3) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
         End If
         If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(3), InStr(Check.EqText(3), "<=")) = "> "

         'bending and shear about y
         If Check.My >= 0 Then
            Ratio1 = (Math.Abs(Check.My) / Strength.Mayop) ^ 2
         Else
            Ratio1 = (Math.Abs(Check.My) / Strength.Mayon) ^ 2
         End If
         If Strength.Vax > 0 Then Ratio2 = (Math.Abs(Param.Vx) / Strength.Vax) ^ 2 Else Ratio2 = RatioMax
         RatioSum = Ratio1 + Ratio2
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then RatioSum = Math.Sqrt(RatioSum)
         Check.Eq(4) = RatioSum
         If Ratio1 > RatioMax Then Ratio1 = RatioMax
         If Ratio2 > RatioMax Then Ratio2 = RatioMax
         If RatioSum > RatioMax Then RatioSum = RatioMax
         Check.EqText(4) = Check.EqText(4) & Ratio1.ToString(fmt) & " + " & Ratio2.ToString(fmt)
         If Material.N(2) = 0 And CFS.SpecYear(Param.Spec) >= 2004 Then
            Check.EqText(4) = Check.EqText(4) & ")= " & RatioSum.ToString(fmt) & " <= 1.0"
         Else
            Check.EqText(4) = Check.EqText(4) & " = " & RatioSum.ToString(fmt) & " <= 1.0"
         End If
         If Val(RatioSum.ToString(fmt, Globalization.CultureInfo.InvariantCulture)) > 1 Then Mid(Check.EqText(4), InStr(Check.EqText(4), "<=")) = "> "

      End If

      'effective properties at specified loads

      Fy = Material.Fy(2)

      ' A value of 0 marks a property as not yet set. The direct-strength blocks fill what they
      ' can, and EffProp fills the rest.
      Check.Ae = 0
      Check.Ixe = 0
      Check.Iye = 0

      If Material.N(2) = 0 And DSM.UseDSM And DSM.Pcrl > 0 Then
         Pcrl = DSM.Pcrl * Ag * Fy
         ' The direct-strength Ae uses the applied P. P <= 0 gives λ = 0 and Ae = Ag. Example: P =
         ' Pcrl gives λ = 1, r = 1 and a factor of 0.85.
         If Param.P > 0 Then LambdaL = Math.Sqrt(Param.P / Pcrl) Else LambdaL = 0
         'reduction factor
         If LambdaL > 0.776 Then
            Temp = (1 - 0.15 * (Pcrl / Param.P) ^ 0.4) * (Pcrl / Param.P) ^ 0.4
         Else
            Temp = 1
         End If
         Check.Ae = Ag * Temp
      End If

      If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxp > 0 And Check.Mx >= 0 Then
         Mcrl = DSM.Mcrlxp * Prop.Sx * Fy
         ' The factor is taken at the applied |Mx|, which includes the eccentricity and
         ' amplification. Mx = 0 gives λ = 0 and a factor of 1, so Mcrl/|Mx| is never evaluated.
         LambdaL = Math.Sqrt(Math.Abs(Check.Mx) / Mcrl)
         'reduction factor
         If LambdaL > 0.776 Then
            Temp = (1 - 0.15 * (Mcrl / Math.Abs(Check.Mx)) ^ 0.4) * (Mcrl / Math.Abs(Check.Mx)) ^ 0.4
         Else
            Temp = 1
         End If
         Check.Ixe = Prop.Ix * Temp
         Check.Sxte = Prop.Sxt * Temp
         Check.Sxbe = Prop.Sxb * Temp
      End If

      ' Mx = 0 meets both sign tests, so the Ixe = 0 guard stops the negative block from
      ' overwriting a value the positive block already set.
      If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxn > 0 And Check.Mx <= 0 And Check.Ixe = 0 Then
         Mcrl = DSM.Mcrlxn * Prop.Sx * Fy
         LambdaL = Math.Sqrt(Math.Abs(Check.Mx) / Mcrl)
         'reduction factor
         If LambdaL > 0.776 Then
            Temp = (1 - 0.15 * (Mcrl / Math.Abs(Check.Mx)) ^ 0.4) * (Mcrl / Math.Abs(Check.Mx)) ^ 0.4
         Else
            Temp = 1
         End If
         Check.Ixe = Prop.Ix * Temp
         Check.Sxte = Prop.Sxt * Temp
         Check.Sxbe = Prop.Sxb * Temp
      End If

      If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyp > 0 And Check.My >= 0 Then
         Mcrl = DSM.Mcrlyp * Prop.Sy * Fy
         LambdaL = Math.Sqrt(Math.Abs(Check.My) / Mcrl)
         'reduction factor
         If LambdaL > 0.776 Then
            Temp = (1 - 0.15 * (Mcrl / Math.Abs(Check.My)) ^ 0.4) * (Mcrl / Math.Abs(Check.My)) ^ 0.4
         Else
            Temp = 1
         End If
         Check.Iye = Prop.Iy * Temp
         Check.Syle = Prop.Syl * Temp
         Check.Syre = Prop.Syr * Temp
      End If

      ' The y blocks follow the same rule, with Iye as the guard.
      If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyn > 0 And Check.My <= 0 And Check.Iye = 0 Then
         Mcrl = DSM.Mcrlyn * Prop.Sy * Fy
         LambdaL = Math.Sqrt(Math.Abs(Check.My) / Mcrl)
         'reduction factor
         If LambdaL > 0.776 Then
            Temp = (1 - 0.15 * (Mcrl / Math.Abs(Check.My)) ^ 0.4) * (Mcrl / Math.Abs(Check.My)) ^ 0.4
         Else
            Temp = 1
         End If
         Check.Iye = Prop.Iy * Temp
         Check.Syle = Prop.Syl * Temp
         Check.Syre = Prop.Syr * Temp
      End If

      If Check.Ae = 0 Or Check.Ixe = 0 Or Check.Iye = 0 Then

         'return effective properties at specified loads
         ResetProp(Me, EffectivePropertiesTypes.effDefl)
         ' Anything still 0 is taken from EffProp at the applied P, Mx and My; values already set
         ' by the direct-strength blocks are kept.
         EffProp(Me, Param.P, Check.Mx, Check.My, EffectivePropertiesTypes.effDefl, Param.Spec)

         If Check.Ae = 0 Then Check.Ae = PropEff.A
         If Check.Ixe = 0 Then Check.Ixe = PropEff.Ix : Check.Sxte = PropEff.Sxt : Check.Sxbe = PropEff.Sxb
         If Check.Iye = 0 Then Check.Iye = PropEff.Iy : Check.Syle = PropEff.Syl : Check.Syre = PropEff.Syr

         If blnTraceEffProp And Not IsCylinder() Then
            strTrace = strTrace & "Effective section at applied loads" & vbCrLf & PropEff.Trace & vbCrLf
         End If
      End If

      'part forces
      ReDim Check.Vy(nPart), Check.Vx(nPart)
      For k = 1 To nPart
         ' Each part's share of shear is V*A_k*(its position - centroid)/I, using gross
         ' properties. Example: A_k = 2, Y - Ycg = 3 and Ix = 60 give 0.1*Vy. Parts on opposite
         ' sides of the centroid get opposite signs.
         Check.Vy(k) = Param.Vy * Part(k).A * (Part(k).YPosition - Prop.Ycg) / Prop.Ix
         Check.Vx(k) = Param.Vx * Part(k).A * (Part(k).XPosition - Prop.Xcg) / Prop.Iy
      Next k

   End Sub
#End Region

End Class
End Namespace
