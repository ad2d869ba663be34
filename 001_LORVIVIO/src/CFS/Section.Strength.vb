' Computes the section's design capacities for tension, shear, axial compression and flexure about
' both axes in both senses. Each nominal value is stored on Strength twice: divided by an Omega
' factor (allowable) and multiplied by a Phi factor (factored). A readable calculation trace with
' equation labels is appended to strTrace, and any warnings go to Strength.Msg. Spec chooses the
' equation labels and some factors, and Material.N(2) separates welded tubes from cold-formed
' steel. IsCylinder separates round tubes from general sections, which use either DSM buckling
' ratios or an iterative effective-section calculation. That calculation overwrites PropEff, so
' each load case reads PropEff before the next case resets it.
Imports System.Resources
Imports LORVIVIO.CFS.Tables
Namespace CFS
Partial Friend Class Section
    ' Calculate section strength from specified stress
    Public Sub CalcStrength(ByVal Spec As Short)
        ' i is reused as the counter for every iterative loop. j walks parts and k walks elements
        ' within a part.
        Dim i As Short, j As Short, k As Short
        Dim Ang As Single, Wid As Single, Thk As Single, Fy As Single, HoleD As Single
        ' Temp holds the elastic modulus Material.Eo(2) for the whole routine. Every buckling and
        ' slenderness expression below uses it.
        Dim Temp As Single, BoxD As Single, Kv As Single
        Dim Lambda As Single, LambdaC As Single, K1 As Single, Qs As Single
        Dim Vn As Single, Vy As Single, Vcr As Single, Vnd As Single, VndCr As Single, Vndo As Single
        Dim PhiVn As Single, PhiVcr As Single, PhiVcro As Single
        Dim OmegaT0 As Single, PhiT0 As Single, OmegaT As Single, PhiT As Single
        Dim OmegaV As Single, PhiV As Single, OmegaC As Single, PhiC As Single, OmegaB As Single, PhiB As Single
        Dim PhiC01 As Single, PhiC02 As Single, PhiC03 As Single, PhiC04 As Single
        Dim OmegaX01 As Single, PhiX01 As Single, OmegaX As Single, PhiX As Single
        Dim OmegaY01 As Single, PhiY01 As Single, OmegaY As Single, PhiY As Single
        Dim Pn As Single, Pnl As Single, Pcrl As Single, Pnm As Single
        Dim Mnxop As Single, Mnx As Single, Mny As Single, Mnxopo As Single, Mnyopo As Single, Mntop As Single
        Dim Mcrl As Single, Mcr As Single, Mnm As Single
        Dim MxTempT As Single, MxTempB As Single, MyTempR As Single, MyTempL As Single
        ' DimSqr holds only the symbol used to label the flexural stress line in the round-tube
        ' trace.
        Dim strRef As String, DimSqr As String
        ' The CodeRef strings are only labels printed in strTrace beside each result. They never
        ' change a computed value.
        Dim CodeRef1 As String, CodeRef2 As String, CodeRef3 As String, CodeRef3b As String, CodeRef4 As String, CodeRef4a As String, CodeRef5 As String
        Dim CodeRef3bApp As String, CodeRef6 As String, CodeRef7 As String, CodeRef8 As String, CodeRef9 As String, CodeRef10 As String
        Dim CodeRef1AsceTen As String, CodeRef1AsceShr As String, CodeRef2AsceAxial As String, CodeRef2AsceFlex As String, CodeRef2ASD As String
        Dim CodeRef3AsceAxial As String, CodeRef3ASD As String
        Dim CodeRefShr As String, CodeRefShrQs1 As String, CodeRefShrQs As String, CodeRefCr1 As String
        Dim CodeRefBs1 As String, CodeRefBs3 As String, CodeRefBs5 As String, CodeRefBs7 As String

        'Set equation references
        If Material.N(2) > 0 Then
            'Welded tubes
            CodeRef1AsceTen = "ASCE Eq. 3.2-1"
            CodeRef1AsceShr = "ASCE Eq. 5.3.2-1"
            CodeRef2AsceAxial = "ASCE Eq. 3.3.2-1"
            CodeRef2ASD = "ASCE Eq. 3.3.2"
            CodeRef3ASD = "ASCE Eq. 3.3.23"
            CodeRefShrQs1 = "NAS Eq. C3.2.2-1"
            CodeRefShrQs = "NAS Eq. C3.2.2-2"
            CodeRef2AsceFlex = "ASCE Eq. 3.4-1"
            CodeRef3AsceAxial = "ASCE Eq. 3.3.1.1-1"
            CodeRef2 = "ASCE Eq. 3.6.1-1"
            CodeRef1 = "ASCE Eq. 3.6.1-1"
            CodeRef3 = "ASCE Eq. 3.6.1-2"
            CodeRef4 = "ASCE Eq. 3.6.1-3"
            CodeRef7 = "ASCE Eq. 3.6.2-1"
            CodeRef8 = "ASCE Eq. 3.6.2-3"

        ElseIf IsSpec1999(Spec) Then
            CodeRef1AsceTen = "AISI Eq. C2-1"
            CodeRef1AsceShr = "AISI Eq. C2-2"
            CodeRef2AsceAxial = "AISI Eq. C3.2.1-1"
            CodeRef2ASD = "AISI Eq. C3.2.1-2"
            CodeRef3ASD = "AISI Eq. C3.2.1-3"
            CodeRefShrQs1 = "AISI Eq. C3.2.2-1"
            CodeRefShrQs = "AISI Eq. C3.2.2-2"
            CodeRef2AsceFlex = "AISI Eq. C4-1"
            CodeRef3AsceAxial = "AISI Eq. C3.1.1-1"
            CodeRef2 = "AISI Eq. C6.1-1"
            CodeRef1 = "AISI Eq. C6.1-1"
            CodeRef3 = "AISI Eq. C6.1-2"
            CodeRef4 = "AISI Eq. C6.1-3"
            CodeRef7 = "AISI Eq. C6.2-1"
            CodeRef8 = "AISI Eq. C6.2-7"
        ElseIf IsSpec2001(Spec) Then
            ' Within the same spec family, the IsSpecCan test switches only the tension yield and
            ' rupture labels.
            If IsSpecCan(Spec) Then
                CodeRef1AsceTen = "NAS Eq. C2.1-1"
                CodeRef1AsceShr = "NAS Eq. C2.2-1"
            Else
                CodeRef1AsceTen = "NAS Eq. C2-1"
                CodeRef1AsceShr = "NAS Eq. C2-2"
            End If
            CodeRef2AsceAxial = "NAS Eq. C3.2.1-2"
            CodeRef2ASD = "NAS Eq. C3.2.1-3"
            CodeRef3ASD = "NAS Eq. C3.2.1-4"
            CodeRefShrQs1 = "NAS Eq. C3.2.2-1"
            CodeRefShrQs = "NAS Eq. C3.2.2-2"
            CodeRef2AsceFlex = "NAS Eq. C4-1"
            CodeRef3AsceAxial = "NAS Eq. C3.1.1-1"
            CodeRef2 = "NAS Eq. C6.1-1"
            CodeRef1 = "NAS Eq. C6.1-2"
            CodeRef3 = "NAS Eq. C6.1-3"
            CodeRef4 = "NAS Eq. C6.1-4"
            CodeRef7 = "NAS Eq. C6.2-1"
            CodeRef8 = "NAS Eq. C6.2-7"
        ElseIf IsSpec2004(Spec) Then
            If IsSpecCan(Spec) Then
                CodeRef1AsceTen = "NAS Eq. C2.1-1"
                CodeRef1AsceShr = "NAS Eq. C2.2-1"
            Else
                CodeRef1AsceTen = "NAS Eq. C2-1"
                CodeRef1AsceShr = "NAS Eq. C2-2"
            End If
            CodeRef2AsceAxial = "NAS Eq. C3.2.1-2"
            CodeRef2ASD = "NAS Eq. C3.2.1-3"
            CodeRef3ASD = "NAS Eq. C3.2.1-4"
            CodeRefShrQs1 = "NAS Eq. C3.2.2-1"
            CodeRefShrQs = "NAS Eq. C3.2.2-2"
            CodeRef2AsceFlex = "NAS Eq. C4-1"
            CodeRef3AsceAxial = "NAS Eq. C3.1.1-1"
            CodeRef2 = "NAS Eq. C6.1-1"
            CodeRef1 = "NAS Eq. C6.1-2"
            CodeRef3 = "NAS Eq. C6.1-3"
            CodeRef4 = "NAS Eq. C6.1-4"
            CodeRef7 = "NAS Eq. C6.2-1"
            CodeRef8 = "NAS Eq. C6.2-7"
        ElseIf IsSpec2007(Spec) Then
            If IsSpecCan(Spec) Then
                CodeRef1AsceTen = "NAS Eq. C2.1-1"
                CodeRef1AsceShr = "NAS Eq. C2.2-1"
            Else
                CodeRef1AsceTen = "NAS Eq. C2-1"
                CodeRef1AsceShr = "NAS Eq. C2-2"
            End If
            CodeRef2AsceAxial = "NAS Eq. C3.2.1-2"
            CodeRef2ASD = "NAS Eq. C3.2.1-3"
            CodeRef3ASD = "NAS Eq. C3.2.1-4a"
            ' From this family on, CodeRefShrQs1 is an empty string, so a hole with qs = 1 prints
            ' no reference in the shear trace.
            CodeRefShrQs1 = ""
            CodeRefShrQs = "NAS Eq. C3.2.2-1"
            CodeRef2AsceFlex = "NAS Eq. C4.1-1"
            CodeRef3AsceAxial = "NAS Eq. C3.1.1-1"
            CodeRef2 = "NAS Eq. C3.1.3-1"
            CodeRef1 = "NAS Eq. C3.1.3-2"
            CodeRef3 = "NAS Eq. C3.1.3-3"
            CodeRef4 = "NAS Eq. C3.1.3-4"
            CodeRef7 = "NAS Eq. C4.1-1"
            CodeRef8 = "NAS Eq. C4.1.5-2"
        ElseIf IsSpec2010(Spec) Or IsSpec2012(Spec) Then
            CodeRef1AsceTen = "NAS Eq. C2.1-1"
            CodeRef1AsceShr = "NAS Eq. C2.2-1"
            CodeRef2AsceAxial = "NAS Eq. C3.2.1-2"
            CodeRef2ASD = "NAS Eq. C3.2.1-3"
            CodeRef3ASD = "NAS Eq. C3.2.1-4a"
            CodeRefShrQs1 = ""
            CodeRefShrQs = "NAS Eq. C3.2.2-1"
            CodeRef2AsceFlex = "NAS Eq. C4.1-1"
            CodeRef3AsceAxial = "NAS Eq. C3.1.1-1"
            CodeRef2 = "NAS Eq. C3.1.3-1"
            CodeRef1 = "NAS Eq. C3.1.3-2"
            CodeRef3 = "NAS Eq. C3.1.3-3"
            CodeRef4 = "NAS Eq. C3.1.3-4"
            CodeRef7 = "NAS Eq. C4.1-1"
            CodeRef8 = "NAS Eq. C4.1.5-2"
        Else
            CodeRef1AsceTen = "NAS Eq. D2-1"
            CodeRef1AsceShr = "NAS Eq. D3-1"
            CodeRef2AsceAxial = "NAS Eq. G2.1-1"
            CodeRef2ASD = "NAS Eq. G2.1-2"
            CodeRef3ASD = "NAS Eq. G2.1-3"
            CodeRefShrQs1 = ""
            CodeRefShrQs = "NAS Eq. G3-1"
            CodeRef2AsceFlex = "NAS Eq. E3.1-1"
            CodeRef3AsceAxial = "NAS Eq. F3.1-1"
            CodeRef2 = "NAS Eq. F2.3-1"
            CodeRef1 = "NAS Eq. F2.3-2"
            CodeRef3 = "NAS Eq. F2.3-3"
            CodeRef4 = "NAS Eq. F2.3-4"
            CodeRef7 = "NAS Eq. E3.1-1"
            CodeRef8 = "NAS Eq. E3.1.1.1-2"
        End If
        ' These defaults apply to every spec, and the two branches below replace them for the 2012
        ' and 2016 checks. DSM compression and flexure read these labels, not the family-specific
        ' ones above.
        CodeRef3bApp = "NAS Eq. 1.2.1-5"
        CodeRef3b = "NAS Eq. 1.2.1-6"
        CodeRef6 = "NAS Eq. 1.2.1-9 (2012)"
        CodeRef5 = "NAS Eq. 1.2.2-5"
        CodeRef4a = "NAS Eq. 1.2.2-6"
        CodeRef10 = "NAS Eq. 1.2.2-16 (2012)"
        If IsSpec2012(Spec) Then
            CodeRef3bApp = "NAS Eq. 1.2.1-5"
            CodeRef3b = "NAS Eq. 1.2.1-6"
            CodeRef6 = "NAS Eq. 1.2.1-9"
            CodeRef5 = "NAS Eq. 1.2.2-7"
            CodeRef4a = "NAS Eq. 1.2.2-8"
            CodeRef10 = "NAS Eq. 1.2.2-16"
        ElseIf IsSpec2016(Spec) Then
            CodeRef3bApp = "NAS Eq. E3.2.1-1"
            CodeRef3b = "NAS Eq. E3.2.1-2"
            CodeRef6 = "NAS Eq. E3.2.2-2"
            CodeRef5 = "NAS Eq. F3.2.1-1"
            CodeRef4a = "NAS Eq. F3.2.1-2"
            CodeRef10 = "NAS Eq. F3.2.2-2"
        End If
        ' The label reads "Fn" only for cold-formed material with a spec year of 2016 or later,
        ' and "Fc" otherwise. It is printed only in the cold-formed round-tube flexure trace.
        DimSqr = IIf(Material.N(2) = 0 And SpecYear(Spec) >= 2016, "Fn", "Fc")

        ' strTrace is a shared field. It is cleared here, and every section below appends to it in
        ' calculation order.
        strTrace = ""
        'Initialze some properties
        Call ColdWorkStress(Spec)

        Temp = Material.Eo(2)
        Fy = Material.Fy(2)

        'Set factors of safety/resistance for rational analysis
        If Material.N(2) = 0 Then
            'Cold formed steel
            OmegaT0 = 2.0!
            ' For cold-formed steel, PhiT0 is 0.75 under an LSD spec and 0.8 otherwise.
            PhiT0 = IIf(IsSpecLSD(Spec), 0.75, 0.8)
        Else
            OmegaT0 = 2.15
            PhiT0 = 0.8
        End If

        ' Strength.Msg is cleared once here. Every later warning is appended to it.
        Strength.Msg = ""

        'Axial tension
        strTrace = strTrace & "Axial Tension Strength" & vbCrLf
        ' blnRupture becomes True only when the fracture check gives a lower allowable or factored
        ' value than yielding. Together with An < A, it decides whether the rupture lines appear
        ' in the trace.
        Dim blnRupture As Boolean
        If Material.N(2) > 0.0! Then
            'Welded tubes
            OmegaT = 1.85!
            PhiT = 0.85!

            'Yielding
            Pn = Stress.Fyat * Prop.An
            Strength.Ta = Pn / OmegaT
            Strength.QTn = PhiT * Pn
            strTrace = strTrace & "  A=" & DisplayLen2(Prop.An, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Stress.Fyat, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Tn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRef1AsceTen & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "t=" & CStr(OmegaT) & ", " & Symbol("f") & "t=" & CStr(PhiT) & vbCrLf & vbCrLf

            'Rupture
            OmegaT = 2.4!
            PhiT = 0.7!
            Pn = Material.Fu * Prop.An
            ' Allowable and factored values are lowered independently, so one may come from yield
            ' and the other from rupture. Example: Pn yield = 100 gives Ta = 100/1.85 ≈ 54.1; Pn
            ' rupture = 120 gives 120/2.4 = 50, so rupture governs Ta.
            If Pn / OmegaT < Strength.Ta Then
                Strength.Ta = Pn / OmegaT
                blnRupture = True
            End If
            If PhiT * Pn < Strength.QTn Then
                Strength.QTn = PhiT * Pn
                blnRupture = True
            End If
            ' Rupture is written to the trace only when a net area smaller than the gross area
            ' exists and rupture actually governed.
            If Prop.An < Prop.A And blnRupture Then
                strTrace = strTrace & "  An=" & DisplayLen2(Prop.An, 0, True, "", 0, 0) & ", Fu=" & DisplayStress(Material.Fu, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Pn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRef1AsceShr & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "t=" & CStr(OmegaT) & ", " & Symbol("f") & "t=" & CStr(PhiT) & vbCrLf & vbCrLf
            End If
        Else
            'Cold formed steel
            OmegaT = 1.67!
            PhiT = 0.9!

            'Strength limited by yielding
            Pn = Stress.Fyat * Prop.A
            Strength.Ta = Pn / OmegaT
            Strength.QTn = PhiT * Pn
            strTrace = strTrace & "  Ag=" & DisplayLen2(Prop.A, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Stress.Fyat, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Tn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRef1AsceTen & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "t=" & CStr(OmegaT) & ", " & Symbol("f") & "t=" & CStr(PhiT) & vbCrLf & vbCrLf

            'Strength limited by fracture
            OmegaT = 2.0!
            PhiT = 0.75!
            Pn = Material.Fu * Prop.An
            ' Example: Ag = An = 1, Fyat = 50, Fu = 65. Yield gives Ta = 50/1.67 ≈ 29.9 and
            ' fracture gives 65/2 = 32.5, so yield governs and blnRupture stays False.
            If Pn / OmegaT < Strength.Ta Then
                Strength.Ta = Pn / OmegaT
                blnRupture = True
            End If
            If PhiT * Pn < Strength.QTn Then
                Strength.QTn = PhiT * Pn
                blnRupture = True
            End If
            If Prop.An < Prop.A And blnRupture Then
                strTrace = strTrace & "  An=" & DisplayLen2(Prop.An, 0, True, "", 0, 0) & ", Fu=" & DisplayStress(Material.Fu, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Tn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRef1AsceShr & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "t=" & CStr(OmegaT) & ", " & Symbol("f") & "t=" & CStr(PhiT) & vbCrLf & vbCrLf
            End If
        End If

        If IsCylinder Then
            'Cylinders
            Thk = Part(1).Thickness
            ' BoxD is twice the sum of the first element's radius and the thickness. Every D/t
            ' ratio below is BoxD/Thk.
            BoxD = 2.0! * (Part(1).Element(1).Rad + Thk)

            'Shear
            Vn = Prop.Avx * Material.Fy(5)
            ' PropEff is reset before K1 scales its area and before its Sx is read for flexure.
            EffectiveProperties.ResetProp(Me, EffectivePropertiesTypes.effNet)

            If Material.N(2) > 0.0! Then
                'Welded round tubes
                OmegaV = 1.64!
                PhiV = 0.95!
                OmegaC = 2.15
                PhiC = 0.8
                OmegaB = 1.85
                PhiB = 0.9
                ' When D/t exceeds 0.88101·E/Fy, all three welded-tube factor pairs are replaced
                ' by the fallback factors and a warning is added.
                If BoxD / Thk > 0.88101 * Temp / Fy Then
                    Strength.Msg = Strength.Msg & "D/t exceeds 0.881E/Fy." & vbCrLf
                    OmegaV = OmegaT0
                    PhiV = PhiT0
                    OmegaC = OmegaT0
                    PhiC = PhiT0
                    OmegaB = OmegaT0
                    PhiB = PhiT0
                End If
                strTrace = strTrace & "Shear Strength" & vbCrLf
                strTrace = strTrace & "  Av=" & DisplayLen2(Prop.Avx, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Material.Fy(5), 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "v=" & CStr(OmegaV) & ", " & Symbol("f") & "v=" & CStr(PhiV) & vbCrLf & vbCrLf

                'Axial compression
                Lambda = Material.FprFy(2)
                ' LambdaC is E/Fy divided by D/t, capped at 3.048 times Lambda
                ' (Material.FprFy(2)). It feeds the denominator of K1.
                LambdaC = Temp / Fy / (BoxD / Thk)
                If LambdaC > 3.048 * Lambda Then
                    LambdaC = 3.048 * Lambda
                End If
                ' K1 reduces the gross area to an effective area and is capped at 1, so
                ' compression never exceeds Fy·A.
                K1 = ((1.0! - Lambda) * (Temp / Fy) / (BoxD / Thk) + 5.882 * Lambda) / (8.93 - LambdaC)
                If K1 > 1.0! Then
                    K1 = 1.0!
                End If
                strTrace = strTrace & "Strength Parameters" & vbCrLf
                strTrace = strTrace & "  D=" & DisplayLen1(BoxD, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  t=" & DisplayLen1(Thk, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  C=" & DisplayNone(Lambda, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  " & Symbol("l") & "c=" & DisplayNone(LambdaC, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Kc=" & DisplayNone(K1, "", 0, 0) & vbTab & CodeRef4 & vbCrLf
                ' PropEff.A is overwritten with K1·A, and Strength.Ae later reports this value.
                PropEff.A = K1 * Prop.A
                Pn = Fy * PropEff.A
                Strength.Pno = Pn
                strTrace = strTrace & "Axial Compression Strength" & vbCrLf
                strTrace = strTrace & "  Ae=Ao=" & DisplayLen2(PropEff.A, 0, True, "", 0, 0) & vbTab & CodeRef8 & vbCrLf
                strTrace = strTrace & "  Pn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRef7 & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "c=" & CStr(OmegaC) & ", " & Symbol("f") & "c=" & CStr(PhiC) & vbCrLf & vbCrLf

                'Flexure
                Mnxop = K1 * Fy * PropEff.Sx
                If K1 = 1.0! Then
                    CodeRef2 = CodeRef1
                Else
                    CodeRef2 = CodeRef3
                End If
                strTrace = strTrace & "Flexural Strength" & vbCrLf
                strTrace = strTrace & "  Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Sf=" & DisplayLen3(PropEff.Sx, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Mn=" & DisplayMoment(Mnxop, 0, True, "", 0, 0) & vbTab & CodeRef2 & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "b=" & CStr(OmegaB) & ", " & Symbol("f") & "b=" & CStr(PhiB) & vbCrLf & vbCrLf
            Else
                'Cold formed round tubes
                'Set capacity factors first
                OmegaV = 1.6!
                PhiV = IIf(IsSpecLSD(Spec), 0.8, 0.95)
                If IsSpec1999(Spec) Then 'Safety factors based on allowable stress design
                    OmegaV = 1.5
                    PhiV = 1.0
                End If
                OmegaC = 1.8!
                PhiC = IIf(IsSpecLSD(Spec), 0.8, 0.85)
                OmegaB = 1.67!
                PhiB = IIf(IsSpecLSD(Spec), 0.9, 0.95)
                ' The cold-formed limit compares D/t with 0.44101·E/Fyacn, using the cold-work
                ' compression stress rather than Fy.
                If BoxD / Thk > 0.44101 * Temp / Stress.Fyacn Then
                    Strength.Msg = Strength.Msg & "D/t exceeds 0.441E/Fy." & vbCrLf
                    OmegaV = OmegaT0
                    PhiV = PhiT0
                    OmegaC = OmegaT0
                    PhiC = PhiT0
                    OmegaB = OmegaT0
                    PhiB = PhiT0
                End If

                strTrace = strTrace & "Shear Strength" & vbCrLf
                strTrace = strTrace & "  Av=" & DisplayLen2(Prop.Avx, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Material.Fy(5), 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "v=" & CStr(OmegaV) & ", " & Symbol("f") & "v=" & CStr(PhiV) & vbCrLf & vbCrLf

                'Axial compression
                K1 = 0.037 * (Temp / Stress.Fyacn) / (BoxD / Thk) + 0.667
                If K1 > 1.0! Then
                    K1 = 1.0!
                End If
                PropEff.A = K1 * Prop.A
                Pn = Stress.Fyacn * PropEff.A
                Strength.Pno = Pn
                strTrace = strTrace & "Axial Compression Strength" & vbCrLf
                strTrace = strTrace & "  Fn=" & DisplayStress(Stress.Fyacn, 0, True, "", 0, 0) & vbCrLf
                strTrace = strTrace & "  Ae=Ao=" & DisplayLen2(PropEff.A, 0, True, "", 0, 0) & vbTab & CodeRef8 & vbCrLf
                strTrace = strTrace & "  Pn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRef7 & vbCrLf
                strTrace = strTrace & "  " & Symbol("W") & "c=" & CStr(OmegaC) & ", " & Symbol("f") & "c=" & CStr(PhiC) & vbCrLf & vbCrLf

                'Flexure
                If BoxD / Thk <= 0.07142857142857142 * Temp / Stress.Fyaxpn Then
                    K1 = 1.25
                    CodeRef9 = CodeRef1
                ElseIf BoxD / Thk <= 0.31752577319587627 * Temp / Stress.Fyaxpn Then
                    K1 = 0.02 * (Temp / Stress.Fyaxpn) / (BoxD / Thk) + 0.97
                    CodeRef9 = CodeRef3
                Else
                    K1 = 0.328 * (Temp / Stress.Fyaxpn) / (BoxD / Thk)
                    CodeRef9 = CodeRef4
                End If
                Mnxop = K1 * Stress.Fyaxpn * PropEff.Sx
                strTrace = strTrace & "Flexural Strength" & vbCrLf
                ' Spec 1999 prints Fy and Mn. Other specs print the reduced stress K1·Fyaxpn,
                ' labelled with DimSqr, followed by Mn.
                If IsSpec1999(Spec) Then 'Allowable stress design method based on yielding
                    strTrace = strTrace & "  Fy=" & DisplayStress(Stress.Fyaxpn, 0, True, "", 0, 0) & vbCrLf
                    strTrace = strTrace & "  Mn=" & DisplayMoment(Mnxop, 0, True, "", 0, 0) & vbTab & CodeRef9 & vbCrLf
                Else
                    strTrace = strTrace & "  " & DimSqr & "=" & DisplayStress(K1 * Stress.Fyaxpn, 0, True, "", 0, 0) & vbTab & CodeRef9 & vbCrLf
                    strTrace = strTrace & "  Mn=" & DisplayMoment(Mnxop, 0, True, "", 0, 0) & vbTab & CodeRef2 & vbCrLf
                End If
                strTrace = strTrace & "  " & Symbol("W") & "b=" & CStr(OmegaB) & ", " & Symbol("f") & "b=" & CStr(PhiB) & vbCrLf & vbCrLf
            End If
            ' A round section has no preferred axis, so the shear value fills both directions.
            ' Below, the one Mnxop fills all four flexure directions together with the matching
            ' PropEff properties.
            Strength.Vax = Vn / OmegaV
            Strength.QVnx = PhiV * Vn
            Strength.Vay = Vn / OmegaV
            Strength.QVny = PhiV * Vn
            Strength.Pao = Pn / OmegaC
            Strength.QPno = PhiC * Pn
            Strength.Ae = PropEff.A
            Strength.Maxop = Mnxop / OmegaB
            Strength.QMnxop = PhiB * Mnxop
            Strength.Ixep = PropEff.Ix
            Strength.Sxtep = PropEff.Sxt
            Strength.Sxbep = PropEff.Sxb
            Strength.Maxon = Mnxop / OmegaB
            Strength.QMnxon = PhiB * Mnxop
            Strength.Ixen = PropEff.Ix
            Strength.Sxten = PropEff.Sxt
            Strength.Sxben = PropEff.Sxb
            Strength.Mayop = Mnxop / OmegaB
            Strength.QMnyop = PhiB * Mnxop
            Strength.Iyep = PropEff.Iy
            Strength.Sylep = PropEff.Syl
            Strength.Syrep = PropEff.Syr
            Strength.Mayon = Mnxop / OmegaB
            Strength.QMnyon = PhiB * Mnxop
            Strength.Iyen = PropEff.Iy
            Strength.Sylen = PropEff.Syl
            Strength.Syren = PropEff.Syr
            ' The net-section moments use full yield times Sx without the K1 factor. These reuse
            ' OmegaB and PhiB from the branch above.
            If Material.N(2) > 0.0! Then
                'Welded round tubes
                Mnxop = Fy * PropEff.Sx
            Else 'Cold formed round tubes
                Mnxop = Stress.Fyaxpn * PropEff.Sx
            End If
            Strength.Maxtop = Mnxop / OmegaB
            Strength.QMnxtop = PhiB * Mnxop
            Strength.Maxton = Mnxop / OmegaB
            Strength.QMnxton = PhiB * Mnxop
            Strength.Maytop = Mnxop / OmegaB
            Strength.QMnytop = PhiB * Mnxop
            Strength.Mayton = Mnxop / OmegaB
            Strength.QMnyton = PhiB * Mnxop
        Else

            'Noncylindrical sections
            Dim blnStrengthDSM As Boolean = Material.N(2) = 0 And DSM.UseDSM And DSM.Pcrl > 0

            'Axial strength
            Strength.PQual = CheckLimits(Spec, blnStrengthDSM, 1.0, 0, 0)

            'Flexural strength about X axis for positive moment
            blnStrengthDSM = Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxp > 0
            Strength.MxpQual = CheckLimits(Spec, blnStrengthDSM, 0, 1.0, 0)

            'Flexural strength about X axis for negative moment
            blnStrengthDSM = Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxn > 0
            Strength.MxnQual = CheckLimits(Spec, blnStrengthDSM, 0, -1.0, 0)

            'Flexural strength about Y axis for positive moment
            blnStrengthDSM = Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyp > 0
            Strength.MypQual = CheckLimits(Spec, blnStrengthDSM, 0, 0, 1.0)

            'Flexural strength about Y axis for negative moment
            blnStrengthDSM = Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyn > 0
            Strength.MynQual = CheckLimits(Spec, blnStrengthDSM, 0, 0, -1.0)

            'Vertical shear strength for bending about the X axis
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Vcry > 0 Then
                Strength.VyQual = True
                If DSM.Mcrlxp > 0 Then
                    Strength.VyQual = Strength.VyQual And Strength.MxpQual
                Else
                    Strength.VyQual = Strength.VyQual And CheckLimits(Spec, True, 0, 1.0, 0)
                End If
                If DSM.Mcrlxn > 0 Then
                    Strength.VyQual = Strength.VyQual And Strength.MxnQual
                Else
                    Strength.VyQual = Strength.VyQual And CheckLimits(Spec, True, 0, -1.0, 0)
                End If
            End If

            'Horizontal shear strength for bending about the Y axis
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Vcrx > 0 Then
                Strength.VxQual = True
                If DSM.Mcrlyp > 0 Then
                    Strength.VxQual = Strength.VxQual And Strength.MypQual
                Else
                    Strength.VxQual = Strength.VxQual And CheckLimits(Spec, True, 0, 0, 1.0)
                End If
                If DSM.Mcrlyn > 0 Then
                    Strength.VxQual = Strength.VxQual And Strength.MynQual
                Else
                    Strength.VxQual = Strength.VxQual And CheckLimits(Spec, True, 0, 0, -1.0)
                End If
            End If

            'Shear strength of web elements
            strTrace = strTrace & "Shear Strength" & vbCrLf
            ' An area below one thousandth of the gross area counts as no web for that shear
            ' direction. Only a warning is added; the summation still runs.
            If Prop.Avy < Prop.A / 1000 Then Strength.Msg = Strength.Msg & "Section contains no web elements for vertical shear." & vbCrLf
            If Prop.Avx < Prop.A / 1000 Then Strength.Msg = Strength.Msg & "Section contains no web elements for horizontal shear." & vbCrLf
            ' Kv = 5.34 is fixed and feeds every cold-formed buckling formula in the element loop.
            Kv = 5.34
            ' All four shear totals are zeroed because the loop accumulates into them.
            Strength.Vax = 0.0!
            Strength.Vay = 0.0!
            Strength.QVnx = 0.0!
            Strength.QVny = 0.0!
            'First compute capacity for elements without holes
            blnStrengthDSM = Material.N(2) = 0 And DSM.UseDSM And DSM.Vcry > 0 And DSM.Vcrx > 0
            For j = 1 To nPart
                Thk = Part(j).Thickness
                For k = 1 To Part(j).nElem
                    ' Width, angle and hole diameter are copied out, and the part thickness
                    ' applies to every element of that part.
                    With Part(j).Element(k)
                        Wid = .Wid
                        Ang = .Ang
                        HoleD = .Hole
                    End With
                    ' Elements whose Web value is 1 are skipped. Every other element adds its
                    ' shear capacity, projected by its angle.
                    If Part(j).Element(k).Web <> 1 Then
                        strTrace = strTrace & "  " & Part(j).Name & " element " & CStr(k) & vbCrLf
                        ' The welded and cold-formed choice here tests Material.N(5), the
                        ' shear-side material index, rather than N(2).
                        If Material.N(5) > 0 Then
                            'Welded tube
                            Vn = Material.Fy(5) * Wid * Thk
                            OmegaV = 1.64!
                            Vnd = Vn / OmegaV
                            PhiV = 0.95!
                            PhiVn = PhiV * Vn
                            CodeRefShr = CodeRef2AsceAxial
                            ' Buckling is checked only when w/t exceeds half of √(4.84·E/Fy5).
                            ' Otherwise the yield values Vnd and PhiVn stand.
                            If Wid / Thk > 0.5 * Math.Sqrt(4.84 * Temp / Material.Fy(5)) Then
                                'Compute shear stability coefficient
                                Vcr = 4.84 * Temp * Thk * Thk * Thk / Wid
                                'Compute direct strength
                                OmegaV = 1.85
                                VndCr = Vcr / OmegaV
                                ' Fixed-point iteration for the allowable buckling force. Each
                                ' pass scales Vcr by the modulus ratio Material.EsEo at the
                                ' current shear stress and caps it at the yield allowable. It
                                ' stops when the change is under 0.1% and otherwise averages old
                                ' and new values. It makes at most 20 passes.
                                For i = 1 To 20
                                    Vndo = VndCr
                                    VndCr = Vcr * Material.EsEo(VndCr * OmegaV / (Wid * Thk), 5) / OmegaV
                                    If VndCr > Vnd Then
                                        VndCr = Vnd
                                    End If
                                    If Math.Abs(VndCr / Vndo - 1.0!) < 0.001! Then Exit For
                                    VndCr = (Vndo + VndCr) / 2.0!
                                Next
                                ' Only a buckling result below the yield allowable replaces it. Vn
                                ' is then back-computed with OmegaV = 1.85.
                                If VndCr < Vnd Then
                                    Vnd = VndCr
                                    Vn = Vnd * OmegaV
                                    CodeRefShr = CodeRef2ASD
                                End If
                                PhiV = 0.85
                                PhiVcr = PhiV * Vcr
                                ' This loop repeats the same iteration for the factored value with
                                ' Phi = 0.85, capped at the yield PhiVn.
                                For i = 1 To 20
                                    PhiVcro = PhiVcr
                                    PhiVcr = PhiV * Vcr * Material.EsEo(PhiVcr / PhiV / (Wid * Thk), 5)
                                    If PhiVcr > PhiVn Then PhiVcr = PhiVn
                                    If Math.Abs(PhiVcr / PhiVcro - 1.0!) < 0.001! Then Exit For
                                    PhiVcr = (PhiVcro + PhiVcr) / 2.0!
                                Next
                                If PhiVcr < PhiVn Then PhiVn = PhiVcr
                            End If
                        Else 'Cold formed tube
                            ' Spec 1999 uses three w/t ranges with limits 0.96 and 1.415 times
                            ' √(E·Kv·0.6/Fy5). Each range sets its own Omega, Phi and equation
                            ' label.
                            If IsSpec1999(Spec) Then
                                'Limiting h/t for webs
                                If Wid / Thk <= 0.96 * Math.Sqrt(Temp * Kv * 0.6 / Material.Fy(5)) Then
                                    'Cold formed, shear yielding
                                    Vn = Material.Fy(5) * Wid * Thk
                                    OmegaV = 1.5
                                    PhiV = 1.0!
                                    CodeRefShr = CodeRef2AsceAxial
                                ElseIf Wid / Thk <= 1.415 * Math.Sqrt(Temp * Kv * 0.6 / Material.Fy(5)) Then
                                    'Cold formed, inelastic shear buckling
                                    Vn = 0.64 * Thk * Thk * Math.Sqrt(Kv * Material.Fy(5) / 0.6 * Temp)
                                    OmegaV = 1.67!
                                    PhiV = 0.9!
                                    CodeRefShr = CodeRef2ASD
                                Else
                                    'Cold formed, elastic shear buckling
                                    Vn = 9.869604401089358# * Temp * Kv * Thk * Thk * Thk / (10.92 * Wid)
                                    OmegaV = 1.67!
                                    PhiV = 0.9!
                                    CodeRefShr = CodeRef3ASD
                                End If
                            Else
                                ' Later specs use 1.6/0.95, and Canadian specs lower Phi to 0.8.
                                OmegaV = 1.6!
                                PhiV = 0.95!
                                If IsSpecCan(Spec) Then
                                    PhiV = 0.8!
                                End If

                                'Cold formed, shear yielding
                                Vy = Material.Fy(5) * Wid * Thk

                                'Cold formed, shear buckling
                                Vcr = 9.869604401089358# * Temp * Kv * Thk * Thk * Thk / (10.92 * Wid)

                                ' Example: Vy = 100 and Vcr = 100 give Lambda = 1, which lies
                                ' between 0.815 and 1.227, so Vn = 0.815·√(100·100) = 81.5.
                                Lambda = Math.Sqrt(Vy / Vcr)
                                If Lambda <= 0.815 Then
                                    Vn = Vy
                                    CodeRefShr = CodeRef2AsceAxial
                                ElseIf Lambda <= 1.227 Then
                                    Vn = 0.815 * Math.Sqrt(Vcr * Vy)
                                    CodeRefShr = CodeRef2ASD
                                Else
                                    Vn = Vcr
                                    CodeRefShr = CodeRef3ASD
                                End If
                            End If

                            ' Allowable and factored element values are formed here only for
                            ' cold-formed webs. The welded branch already set them.
                            Vnd = Vn / OmegaV
                            PhiVn = PhiV * Vn
                        End If
                        ' A hole reduces the element capacity when its diameter exceeds 0.5625 or
                        ' 70% of the width. Example: w = 6, d = 1.5, t = 0.05 gives qs = (3 −
                        ' 0.75)/2.7 ≈ 0.833. qs is capped at 1.
                        If HoleD > 0.5625 Or HoleD / Wid > 0.7 Then
                            Qs = (Wid / 2.0! - HoleD / 2.0!) / (54.0! * Thk) 'Section B2.2 Item 4 of AISI 2016
                            If Qs > 1.0! Then Qs = 1.0!
                            Vnd = Vnd * Qs
                            PhiVn = PhiVn * Qs
                            strTrace = strTrace & "    qs=" & DisplayNone(Qs, "", 0, 0) & vbTab & IIf(Qs = 1, CodeRefShrQs1, CodeRefShrQs) & vbCrLf
                        End If
                        ' For w/t above 200, the element is switched to the fallback factors. Vn
                        ' is recovered from each of Vnd·Omega and PhiVn/Phi before re-dividing.
                        ' Example: Vnd = 10 at 1.6 gives Vn = 16, and OmegaT0 = 2 gives Vnd = 8.
                        If Wid / Thk > 200.0! Then
                            strRef = Part(j).Name & " element " & k & " h/t exceeds 200."
                            ' InStr prevents the same element warning from being added twice to
                            ' Strength.Msg.
                            If InStr(Strength.Msg, strRef) = 0 Then Strength.Msg = Strength.Msg & strRef & vbCrLf
                            strTrace = strTrace & "    h/t exceeds 200 (rational analysis)" & vbCrLf
                            Vn = Vnd * OmegaV
                            OmegaV = OmegaT0
                            Vnd = Vn / OmegaV
                            Vn = PhiVn / PhiV
                            PhiV = PhiT0
                            PhiVn = PhiV * Vn
                        End If
                        ' A hole above 70% of the width triggers the same fallback rescaling. If
                        ' both this and the h/t test apply, the rescale runs twice from the
                        ' already-switched factors.
                        If HoleD / Wid > 0.7 Then
                            strRef = Part(j).Name & " element " & k & " do/h exceeds 0.7."
                            If InStr(Strength.Msg, strRef) = 0 Then Strength.Msg = Strength.Msg & strRef & vbCrLf
                            strTrace = strTrace & "    do/h exceeds 0.7 (rational analysis)" & vbCrLf
                            Vn = Vnd * OmegaV
                            OmegaV = OmegaT0
                            Vnd = Vn / OmegaV
                            Vn = PhiVn / PhiV
                            PhiV = PhiT0
                            PhiVn = PhiV * Vn
                        End If
                        strTrace = strTrace & "    Vn=" & DisplayForce(Vnd * OmegaV, 0, True, "", 0, 0) & " at " & DisplayAngle(Ang, 0, True, "", 0, 0) & vbTab & CodeRefShr & vbCrLf
                        strTrace = strTrace & "    " & Symbol("W") & "v=" & CStr(OmegaV) & ", " & Symbol("f") & "v=" & CStr(PhiV) & vbCrLf
                        ' Ang is used in radians by Math.Cos and Math.Sin. A horizontal element
                        ' adds fully to x, a vertical one fully to y, and one at 45° adds about
                        ' 0.707 of its value to each. Absolute values keep every contribution
                        ' positive.
                        Strength.Vax = Strength.Vax + Vnd * Math.Abs(Math.Cos(Ang))
                        Strength.QVnx = Strength.QVnx + PhiVn * Math.Abs(Math.Cos(Ang))
                        Strength.Vay = Strength.Vay + Vnd * Math.Abs(Math.Sin(Ang))
                        Strength.QVny = Strength.QVny + PhiVn * Math.Abs(Math.Sin(Ang))
                    End If
                Next
            Next
            strTrace = strTrace & vbCrLf
            'Vertical shear
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Vcry > 0 Then
                strTrace = strTrace & "  Vertical Shear - Direct Strength Method" & vbCrLf
                Vy = Prop.Avy * Material.Fy(5)
                Vcr = DSM.Vcry * Vy
                strTrace = strTrace & "    Aw=" & DisplayLen2(Prop.Avy, 0, True, "", 0, 0) & ", Vy=" & DisplayForce(Vy, 0, True, "", 0, 0) & ", Vcr=" & DisplayForce(Vcr, 0, True, "", 0, 0) & vbCrLf
                ' When Vcr is not positive, Lambda is forced to 0, which selects the yield branch
                ' and avoids dividing by zero.
                If Vcr > 0 Then
                    Lambda = Math.Sqrt(Vy / Vcr)
                Else
                    Lambda = 0
                End If
                If Lambda <= 0.815 Then
                    Vn = Vy
                    strTrace = strTrace & "    Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                ElseIf Lambda <= 1.227 Then
                    Vn = 0.815 * Math.Sqrt(Vcr * Vy)
                    strTrace = strTrace & "    Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                Else
                    Vn = Vcr
                    strTrace = strTrace & "    Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                End If
                OmegaV = 1.6!
                PhiV = 0.95!
                If IsSpecLSD(Spec) Then
                    PhiV = 0.8!
                End If
                ' Failed vertical-shear qualification switches to the fallback factors. It does
                ' not change Vn.
                If Strength.VyQual = False Then
                    OmegaV = OmegaT0
                    PhiV = PhiT0
                End If
                strTrace = strTrace & "    " & Symbol("W") & "v=" & CStr(OmegaV) & ", " & Symbol("f") & "v=" & CStr(PhiV) & vbCrLf & vbCrLf
                Strength.Vay = Vn / OmegaV
                Strength.QVny = PhiV * Vn
            End If
            'Horizontal shear
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Vcrx > 0 Then
                strTrace = strTrace & "  Horizontal Shear - Direct Strength Method" & vbCrLf
                Vy = Prop.Avx * Material.Fy(5)
                Vcr = DSM.Vcrx * Vy
                strTrace = strTrace & "    Aw=" & DisplayLen2(Prop.Avx, 0, True, "", 0, 0) & ", Vy=" & DisplayForce(Vy, 0, True, "", 0, 0) & ", Vcr=" & DisplayForce(Vcr, 0, True, "", 0, 0) & vbCrLf
                If Vcr > 0 Then
                    Lambda = Math.Sqrt(Vy / Vcr)
                Else
                    Lambda = 0
                End If
                If Lambda <= 0.815 Then
                    Vn = Vy
                    strTrace = strTrace & "    Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                ElseIf Lambda <= 1.227 Then
                    Vn = 0.815 * Math.Sqrt(Vcr * Vy)
                    strTrace = strTrace & "    Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                Else
                    Vn = Vcr
                    strTrace = strTrace & "    Vn=" & DisplayForce(Vn, 0, True, "", 0, 0) & vbCrLf
                End If
                OmegaV = 1.6!
                PhiV = 0.95!
                If IsSpecLSD(Spec) Then
                    PhiV = 0.8!
                End If
                If Strength.VxQual = False Then
                    OmegaV = OmegaT0
                    PhiV = PhiT0
                End If
                strTrace = strTrace & "    " & Symbol("W") & "v=" & CStr(OmegaV) & ", " & Symbol("f") & "v=" & CStr(PhiV) & vbCrLf & vbCrLf
                Strength.Vax = Vn / OmegaV
                Strength.QVnx = PhiV * Vn
            End If

            'Factors for axial compression and flexure
            If Material.N(2) > 0 Then
                'Welded tubes
                OmegaC = 2.15
                PhiC = 0.85
                'Flexure
                OmegaB = 1.85
                PhiB = 0.85
                'Unstiffened elements
                PhiC01 = IIf(IsUnstiffened(LoadDirections.dirY, 1, False), 0.85, 0.9)
                PhiC02 = IIf(IsUnstiffened(LoadDirections.dirY, -1, False), 0.85, 0.9)
                PhiC03 = IIf(IsUnstiffened(LoadDirections.dirX, 1, False), 0.85, 0.9)
                PhiC04 = IIf(IsUnstiffened(LoadDirections.dirX, -1, False), 0.85, 0.9)
            ElseIf IsSpecLSD(Spec) Then
                OmegaC = 1.8
                PhiC = 0.8
                OmegaB = 1.67!
                PhiB = 0.9
                ' Under an LSD spec, PhiB drops to 0.85 before 2016.
                If SpecYear(Spec) < 2016 Then
                    PhiB = 0.85
                End If
                PhiC01 = 0.9
                PhiC02 = 0.9
                PhiC03 = 0.9
                PhiC04 = 0.9
            Else
                OmegaC = 1.8!
                PhiC = 0.85
                OmegaB = 1.67!
                PhiB = 0.9
                PhiC01 = 0.9
                PhiC02 = 0.9
                PhiC03 = 0.9
                PhiC04 = 0.9
                ' Before 2010, a direction for which IsUnstiffened is false gets a Phi of 0.95
                ' instead of 0.9.
                If SpecYear(Spec) < 2010 Then
                    'Unstiffened elements
                    If Not IsUnstiffened(LoadDirections.dirY, 1, False) Then
                        PhiC01 = 0.95
                    End If
                    If Not IsUnstiffened(LoadDirections.dirY, -1, False) Then
                        PhiC02 = 0.95
                    End If
                    If Not IsUnstiffened(LoadDirections.dirX, 1, False) Then
                        PhiC03 = 0.95
                    End If
                    If Not IsUnstiffened(LoadDirections.dirX, -1, False) Then
                        PhiC04 = 0.95
                    End If
                End If
            End If

            'Axial compression
            Fy = Stress.Fyacn
            strTrace = strTrace & "Axial Compression Strength" & vbCrLf

            If Material.N(2) = 0 And DSM.UseDSM And DSM.Pcrl > 0 Then
                'Check local buckling
                Pnl = Prop.A * Fy
                ' DSM.Pcrl is a ratio to the yield load A·Fy(2), so Pcrl is a force.
                Pcrl = DSM.Pcrl * Prop.A * Material.Fy(2)
                Lambda = Math.Sqrt(Pnl / Pcrl)
                ' Example: Pnl = 100 and Pcrl = 50 give Lambda ≈ 1.414 > 0.776. Then
                ' (Pcrl/Pnl)^0.4 ≈ 0.758 and Pn ≈ (1 − 0.114)·0.758·100 ≈ 67.2.
                If Lambda <= 0.776 Then
                    Pn = Pnl
                    CodeRefCr1 = CodeRef3bApp
                Else
                    Pn = (1.0 - 0.15 * (Pcrl / Pnl) ^ 0.4) * (Pcrl / Pnl) ^ 0.4 * Pnl
                    CodeRefCr1 = CodeRef3b
                End If
                Pnm = Prop.An * Fy 'Net section strength
                ' The DSM value is capped by the net-section squash load An·Fy, and the label
                ' changes to CodeRef6 when the cap applies.
                If Pn > Pnm Then
                    Pn = Pnm
                    CodeRefCr1 = CodeRef6
                End If
                ' The effective area is back-derived from the DSM strength so that Strength.Ae
                ' stays consistent with Pn.
                PropEff.A = Pn / Fy
            Else
                'Get effective area
                EffectiveProperties.ResetProp(Me, EffectivePropertiesTypes.effNet)
                ' Called right after ResetProp, so the load passed is the reset PropEff.A times
                ' the compression stress. EffProp overwrites PropEff.A, Msg, Trace and
                ' RationalAnalysis.
                EffectiveProperties.EffProp(Me, PropEff.A * Fy, 0, 0, EffectivePropertiesTypes.effNet, Spec)
                Strength.Msg = Strength.Msg & PropEff.Msg
                If CFS.blnTraceEffProp Then
                    strTrace = strTrace & PropEff.Trace & vbCrLf
                End If
                Pn = PropEff.A * Fy
                CodeRefCr1 = CodeRef2AsceFlex
                ' When EffProp reports rational analysis, the compression factors fall back to
                ' OmegaT0 and PhiT0.
                If PropEff.RationalAnalysis Then
                    OmegaC = OmegaT0
                    PhiC = PhiT0
                End If
            End If
            ' A failed axial qualification overrides any factor chosen above.
            If Strength.PQual = False Then
                OmegaC = OmegaT0
                PhiC = PhiT0
            End If
            Strength.Pno = Pn
            Strength.Pao = Pn / OmegaC
            Strength.QPno = PhiC * Pn
            Strength.Ae = PropEff.A
            strTrace = strTrace & "  Ae=" & DisplayLen2(PropEff.A, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Pn=" & DisplayForce(Pn, 0, True, "", 0, 0) & vbTab & CodeRefCr1 & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "c=" & CStr(OmegaC) & ", " & Symbol("f") & "c=" & CStr(PhiC) & vbCrLf & vbCrLf

            'Positive flexure about the x axis
            Fy = Stress.Fyaxpn
            'Set capacity factors
            OmegaX01 = OmegaB
            PhiX01 = PhiC01

            strTrace = strTrace & "Positive Flexural Strength about X-axis" & vbCrLf
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxp > 0 Then
                'Check local buckling
                PhiX01 = PhiB
                ' Here Mcrl holds the yield moment Sx·Fy, and Mcr holds the local buckling moment
                ' from the DSM ratio. Their square-root ratio gives the slenderness.
                Mcrl = Prop.Sx * Fy
                Mcr = DSM.Mcrlxp * Prop.Sx * Material.Fy(2)
                Lambda = Math.Sqrt(Mcrl / Mcr)
                If Lambda <= 0.776 Then
                    Mnx = Mcrl
                    CodeRefBs1 = CodeRef5
                Else
                    Mnx = (1.0 - 0.15 * (Mcr / Mcrl) ^ 0.4) * (Mcr / Mcrl) ^ 0.4 * Mcrl
                    CodeRefBs1 = CodeRef4a
                End If
                Mnm = Prop.Sxn * Fy 'Net section strength
                ' The DSM moment is capped at the net-section yield moment Sxn·Fy.
                If Mnx > Mnm Then
                    Mnx = Mnm
                    CodeRefBs1 = CodeRef10
                End If
                'Get effective properties
                PropEff.Sx = Mnx / Fy
                PropEff.Ix = Prop.Ix * PropEff.Sx / Prop.Sx
                PropEff.Sxt = Prop.Sxt * PropEff.Sx / Prop.Sx
                PropEff.Sxb = Prop.Sxb * PropEff.Sx / Prop.Sx
            Else
                ' PropEff is reset first, so the first pass reads the reset moduli before any
                ' effective-property call.
                EffectiveProperties.ResetProp(Me, EffectivePropertiesTypes.effNet)
                ' Iteration: form Mnx from the current PropEff. Stop if EffProp said no iteration
                ' is needed, or if Mnx changed by less than 0.1%. Otherwise recompute the
                ' effective properties at Mnx. At most 10 passes are made.
                For i = 1 To 10 'limit of 10 iterations
                    If Material.N(2) > 0 Then
                        'Bending about the x axis
                        MxTempT = PropEff.Sxt * Material.Fy(2)
                        MxTempB = PropEff.Sxb * Material.Fy(1)
                        If MxTempT < MxTempB Then
                            Mnx = MxTempT
                            Fy = Material.Fy(2)
                        Else
                            Mnx = MxTempB
                            Fy = Material.Fy(1)
                        End If
                    Else
                        Mnx = PropEff.Sx * Fy
                    End If
                    ' These exits start only from the second pass, because Mnxopo is set only
                    ' after the first EffProp call.
                    If i > 1 AndAlso PropEff.Iterate = False Then Exit For
                    If i > 1 AndAlso Math.Abs(Mnx / Mnxopo - 1.0!) < 0.001! Then Exit For
                    EffectiveProperties.EffProp(Me, 0, Mnx, 0, EffectivePropertiesTypes.effNet, Spec)
                    Mnxopo = Mnx
                Next
                If CFS.blnTraceEffProp Then
                    strTrace = strTrace & PropEff.Trace & vbCrLf
                End If
                ' The trace reports how far the effective neutral axis moved from the net-section
                ' centroid.
                strTrace = strTrace & "  Center of gravity shift: y=" & DisplayLen1(PropEff.Ycg - Prop.Ycgn, 0, True, "", 0, 0) & vbCrLf
                CodeRefBs1 = CodeRef3AsceAxial
                If PropEff.RationalAnalysis Then
                    OmegaX01 = OmegaT0
                    PhiX01 = PhiT0
                End If
            End If
            ' A failed positive-x qualification overrides the factors set by either path.
            If Strength.MxpQual = False Then
                OmegaX01 = OmegaT0
                PhiX01 = PhiT0
            End If
            ' Nominal, allowable and factored moments are stored with the effective stiffness and
            ' moduli of this case. The next case's ResetProp overwrites PropEff.
            Strength.Mnxop = Mnx
            Strength.Maxop = Mnx / OmegaX01
            Strength.QMnxop = PhiX01 * Mnx
            Strength.Ixep = PropEff.Ix
            Strength.Sxtep = PropEff.Sxt
            Strength.Sxbep = PropEff.Sxb
            strTrace = strTrace & "  Sxe=" & DisplayLen3(PropEff.Sx, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Mnx=" & DisplayMoment(Mnx, 0, True, "", 0, 0) & vbTab & CodeRefBs1 & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "b=" & CStr(OmegaX01) & ", " & Symbol("f") & "b=" & CStr(PhiX01) & vbCrLf & vbCrLf

            'Positive flexure about the x axis based on the net section
            Mntop = Prop.Sxbn * Stress.Fyaxpn
            Strength.Maxtop = Mntop / OmegaB
            Strength.QMnxtop = PhiC01 * Mntop

            'Negative flexure about the x axis
            Fy = Stress.Fyaxnn
            'Set capacity factors
            OmegaX = OmegaB
            PhiX = PhiC02

            strTrace = strTrace & "Negative Flexural Strength about X-axis" & vbCrLf
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlxn > 0 Then
                'Check local buckling
                PhiX = PhiB
                Mcrl = Prop.Sx * Fy
                Mcr = DSM.Mcrlxn * Prop.Sx * Material.Fy(2)
                Lambda = Math.Sqrt(Mcrl / Mcr)
                If Lambda <= 0.776 Then
                    Mnx = Mcrl
                    CodeRefBs5 = CodeRef5
                Else
                    Mnx = (1.0 - 0.15 * (Mcr / Mcrl) ^ 0.4) * (Mcr / Mcrl) ^ 0.4 * Mcrl
                    CodeRefBs5 = CodeRef4a
                End If
                Mnm = Prop.Sxn * Fy  'Net section strength
                ' The net-section cap for negative x uses the same Sxn modulus as positive x.
                If Mnx > Mnm Then
                    Mnx = Mnm
                    CodeRefBs5 = CodeRef10
                End If
                'Get effective properties
                PropEff.Sx = Mnx / Fy
                PropEff.Ix = Prop.Ix * PropEff.Sx / Prop.Sx
                PropEff.Sxt = Prop.Sxt * PropEff.Sx / Prop.Sx
                PropEff.Sxb = Prop.Sxb * PropEff.Sx / Prop.Sx
            Else
                EffectiveProperties.ResetProp(Me, EffectivePropertiesTypes.effNet)
                For i = 1 To 10 'limit of 10 iterations
                    If Material.N(2) > 0 Then
                        'Bending about the x axis
                        MxTempT = PropEff.Sxt * Material.Fy(1)
                        MxTempB = PropEff.Sxb * Material.Fy(2)
                        If MxTempT < MxTempB Then
                            Mnx = MxTempT
                            Fy = Material.Fy(1)
                        Else
                            Mnx = MxTempB
                            Fy = Material.Fy(2)
                        End If
                    Else
                        Mnx = PropEff.Sx * Fy
                    End If
                    If i > 1 AndAlso PropEff.Iterate = False Then Exit For
                    If i > 1 AndAlso Math.Abs(Mnx / Mnxopo - 1.0!) < 0.001! Then Exit For
                    ' The negative sign tells EffProp that the moment is negative about x.
                    EffectiveProperties.EffProp(Me, 0, -Mnx, 0, EffectivePropertiesTypes.effNet, Spec)
                    Mnxopo = Mnx
                Next
                If CFS.blnTraceEffProp Then
                    strTrace = strTrace & PropEff.Trace & vbCrLf
                End If
                strTrace = strTrace & "  Center of gravity shift: y=" & DisplayLen1(PropEff.Ycg - Prop.Ycgn, 0, True, "", 0, 0) & vbCrLf
                CodeRefBs5 = CodeRef3AsceAxial
                If PropEff.RationalAnalysis Then
                    OmegaX = OmegaT0
                    PhiX = PhiT0
                End If
            End If
            ' A failed negative-x qualification forces the fallback factors.
            If Strength.MxnQual = False Then
                OmegaX = OmegaT0
                PhiX = PhiT0
            End If
            Strength.Mnxon = Mnx
            Strength.Maxon = Mnx / OmegaX
            Strength.QMnxon = PhiX * Mnx
            Strength.Ixen = PropEff.Ix
            Strength.Sxten = PropEff.Sxt
            Strength.Sxben = PropEff.Sxb
            strTrace = strTrace & "  Sxe=" & DisplayLen3(PropEff.Sx, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Mnx=" & DisplayMoment(Mnx, 0, True, "", 0, 0) & vbTab & CodeRefBs5 & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "b=" & CStr(OmegaX) & ", " & Symbol("f") & "b=" & CStr(PhiX) & vbCrLf & vbCrLf

            'Negative flexure about the x axis based on the net section
            Mntop = Prop.Sxtn * Stress.Fyaxnn
            Strength.Maxton = Mntop / OmegaB
            Strength.QMnxton = PhiC02 * Mntop

            'Positive flexure about the y axis
            'Set capacity factors
            Fy = Stress.Fyaypn
            OmegaY01 = OmegaB
            PhiY01 = PhiC03

            strTrace = strTrace & "Positive Flexural Strength about Y-axis" & vbCrLf
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyp > 0 Then
                'Check local buckling
                PhiY01 = PhiB
                Mcrl = Prop.Sy * Fy
                Mcr = DSM.Mcrlyp * Prop.Sy * Material.Fy(2)
                Lambda = Math.Sqrt(Mcrl / Mcr)
                If Lambda <= 0.776 Then
                    Mny = Mcrl
                    CodeRefBs3 = CodeRef5
                Else
                    Mny = (1.0 - 0.15 * (Mcr / Mcrl) ^ 0.4) * (Mcr / Mcrl) ^ 0.4 * Mcrl
                    CodeRefBs3 = CodeRef4a
                End If
                Mnm = Prop.Syn * Fy 'Net section strength
                If Mny > Mnm Then
                    Mny = Mnm
                    CodeRefBs3 = CodeRef10
                End If
                'Get effective properties
                PropEff.Sy = Mny / Fy
                PropEff.Iy = Prop.Iy * PropEff.Sy / Prop.Sy
                PropEff.Syr = Prop.Syr * PropEff.Sy / Prop.Sy
                PropEff.Syl = Prop.Syl * PropEff.Sy / Prop.Sy
            Else
                EffectiveProperties.ResetProp(Me, EffectivePropertiesTypes.effNet)
                For i = 1 To 10 'limit of 10 iterations
                    If Material.N(2) > 0 Then
                        'Bending about the y axis
                        MyTempR = PropEff.Syr * Material.Fy(2)
                        MyTempL = PropEff.Syl * Material.Fy(1)
                        If MyTempR < MyTempL Then
                            Mny = MyTempR
                            Fy = Material.Fy(2)
                        Else
                            Mny = MyTempL
                            Fy = Material.Fy(1)
                        End If
                    Else
                        Mny = PropEff.Sy * Fy
                    End If
                    If i > 1 AndAlso PropEff.Iterate = False Then Exit For
                    If i > 1 AndAlso Math.Abs(Mny / Mnyopo - 1.0!) < 0.001! Then Exit For
                    EffectiveProperties.EffProp(Me, 0, 0, Mny, EffectivePropertiesTypes.effNet, Spec)
                    Mnyopo = Mny
                Next
                If CFS.blnTraceEffProp Then
                    strTrace = strTrace & PropEff.Trace & vbCrLf
                End If
                ' The y cases report the shift along x of the effective centroid from the
                ' net-section centroid.
                strTrace = strTrace & "  Center of gravity shift: x=" & DisplayLen1(PropEff.Xcg - Prop.Xcgn, 0, True, "", 0, 0) & vbCrLf
                CodeRefBs3 = CodeRef3AsceAxial
                If PropEff.RationalAnalysis Then
                    OmegaY01 = OmegaT0
                    PhiY01 = PhiT0
                End If
            End If
            ' A failed positive-y qualification forces the fallback factors.
            If Strength.MypQual = False Then
                OmegaY01 = OmegaT0
                PhiY01 = PhiT0
            End If
            Strength.Mnyop = Mny
            Strength.Mayop = Mny / OmegaY01
            Strength.QMnyop = PhiY01 * Mny
            Strength.Iyep = PropEff.Iy
            Strength.Sylep = PropEff.Syl
            Strength.Syrep = PropEff.Syr
            strTrace = strTrace & "  Sye=" & DisplayLen3(PropEff.Sy, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Mny=" & DisplayMoment(Mny, 0, True, "", 0, 0) & vbTab & CodeRefBs3 & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "b=" & CStr(OmegaY01) & ", " & Symbol("f") & "b=" & CStr(PhiY01) & vbCrLf & vbCrLf

            'Positive flexure about the y axis based on the net section
            Mntop = Prop.Syln * Stress.Fyaypn
            Strength.Maytop = Mntop / OmegaB
            Strength.QMnytop = PhiC03 * Mntop

            'Negative flexure about the y axis
            'Set capacity factors
            Fy = Stress.Fyaynn
            OmegaY = OmegaB
            PhiY = PhiC04

            strTrace = strTrace & "Negative Flexural Strength about Y-axis" & vbCrLf
            If Material.N(2) = 0 And DSM.UseDSM And DSM.Mcrlyn > 0 Then
                'Check local buckling
                PhiY = PhiB
                Mcrl = Prop.Sy * Fy
                Mcr = DSM.Mcrlyn * Prop.Sy * Material.Fy(2)
                Lambda = Math.Sqrt(Mcrl / Mcr)
                If Lambda <= 0.776 Then
                    Mny = Mcrl
                    CodeRefBs7 = CodeRef5
                Else
                    Mny = (1.0 - 0.15 * (Mcr / Mcrl) ^ 0.4) * (Mcr / Mcrl) ^ 0.4 * Mcrl
                    CodeRefBs7 = CodeRef4a
                End If
                Mnm = Prop.Syn * Fy  'Net section strength
                If Mny > Mnm Then
                    Mny = Mnm
                    CodeRefBs7 = CodeRef10
                End If
                'Get effective properties
                PropEff.Sy = Mny / Fy
                PropEff.Iy = Prop.Iy * PropEff.Sy / Prop.Sy
                PropEff.Syr = Prop.Syr * PropEff.Sy / Prop.Sy
                PropEff.Syl = Prop.Syl * PropEff.Sy / Prop.Sy
            Else
                EffectiveProperties.ResetProp(Me, EffectivePropertiesTypes.effNet)
                For i = 1 To 10 'limit of 10 iterations
                    If Material.N(2) > 0 Then
                        'Bending about the y axis
                        MyTempR = PropEff.Syr * Material.Fy(1)
                        MyTempL = PropEff.Syl * Material.Fy(2)
                        If MyTempR < MyTempL Then
                            Mny = MyTempR
                            Fy = Material.Fy(1)
                        Else
                            Mny = MyTempL
                            Fy = Material.Fy(2)
                        End If
                    Else
                        Mny = PropEff.Sy * Fy
                    End If
                    If i > 1 AndAlso PropEff.Iterate = False Then Exit For
                    If i > 1 AndAlso Math.Abs(Mny / Mnyopo - 1.0!) < 0.001! Then Exit For
                    ' The negative sign tells EffProp that the moment is negative about y.
                    EffectiveProperties.EffProp(Me, 0, 0, -Mny, EffectivePropertiesTypes.effNet, Spec)
                    Mnyopo = Mny
                Next
                If CFS.blnTraceEffProp Then
                    strTrace = strTrace & PropEff.Trace & vbCrLf
                End If
                strTrace = strTrace & "  Center of gravity shift: x=" & DisplayLen1(PropEff.Xcg - Prop.Xcgn, 0, True, "", 0, 0) & vbCrLf
                CodeRefBs7 = CodeRef3AsceAxial
                If PropEff.RationalAnalysis Then
                    OmegaY = OmegaT0
                    PhiY = PhiT0
                End If
            End If
            ' A failed negative-y qualification forces the fallback factors.
            If Strength.MynQual = False Then
                OmegaY = OmegaT0
                PhiY = PhiT0
            End If
            Strength.Mnyon = Mny
            Strength.Mayon = Mny / OmegaY
            Strength.QMnyon = PhiY * Mny
            Strength.Iyen = PropEff.Iy
            Strength.Sylen = PropEff.Syl
            Strength.Syren = PropEff.Syr
            strTrace = strTrace & "  Sye=" & DisplayLen3(PropEff.Sy, 0, True, "", 0, 0) & ", Fy=" & DisplayStress(Fy, 0, True, "", 0, 0) & vbCrLf
            strTrace = strTrace & "  Mny=" & DisplayMoment(Mny, 0, True, "", 0, 0) & vbTab & CodeRefBs7 & vbCrLf
            strTrace = strTrace & "  " & Symbol("W") & "b=" & CStr(OmegaY) & ", " & Symbol("f") & "b=" & CStr(PhiY) & vbCrLf & vbCrLf

            'Negative flexure about the y axis based on the net section
            Mntop = Prop.Syrn * Stress.Fyaynn
            Strength.Mayton = Mntop / OmegaB
            Strength.QMnyton = PhiC04 * Mntop

        End If
    End Sub
End Class
End Namespace
