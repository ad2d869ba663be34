Namespace CFS
''' <summary>
''' Effective section properties (Section.PropEff) by the effective width method.
''' effType: 0 = net, 2 = deflection, anything else gross (True arrives as -1 or 255).
''' Stresses are positive in compression: f = P/A + Mx*(y - Ycg)/Ix + My*(x - Xcg)/Iy, the axial
''' part on the full section of the type and the bending part on the effective section as it
''' stands, so the neutral axis is iterated. The ineffective strips of the flat elements are taken
''' off the full section (corners stay fully effective), as NetProp takes off the holes.
''' </summary>
Module EffectiveProperties
    ''' <summary>
    ''' Sets PropEff to the full section of the type (net or gross), with no reduction, no
    ''' message and no trace.
    ''' </summary>
    Public Sub ResetProp(ByVal Sct As Section, ByVal effType As Short)
        With Sct.PropEff
            If effType = EffectivePropertiesTypes.effNet Then
                .A = Sct.Prop.An : .Xcg = Sct.Prop.Xcgn : .Ycg = Sct.Prop.Ycgn
                .Ix = Sct.Prop.Ixn : .Sxt = Sct.Prop.Sxtn : .Sxb = Sct.Prop.Sxbn : .Sx = Sct.Prop.Sxn
                .Iy = Sct.Prop.Iyn : .Syl = Sct.Prop.Syln : .Syr = Sct.Prop.Syrn : .Sy = Sct.Prop.Syn
                .Ixy = Sct.Prop.Ixyn
            Else
                .A = Sct.Prop.A : .Xcg = Sct.Prop.Xcg : .Ycg = Sct.Prop.Ycg
                .Ix = Sct.Prop.Ix : .Sxt = Sct.Prop.Sxt : .Sxb = Sct.Prop.Sxb : .Sx = Sct.Prop.Sx
                .Iy = Sct.Prop.Iy : .Syl = Sct.Prop.Syl : .Syr = Sct.Prop.Syr : .Sy = Sct.Prop.Sy
                .Ixy = Sct.Prop.Ixy
            End If
            .ColdWorkAllowed = True
            .RationalAnalysis = False
            .Iterate = False
            .Trace = String.Empty
            .Msg = String.Empty
        End With
    End Sub

    ''' <summary>
    ''' Effective properties under P (compression positive), Mx (compression at the top) and My
    ''' (compression at the right). One pass from the neutral axis PropEff holds; Iterate comes
    ''' back True when a moment acts and the centroid moved, so callers that derive the load from
    ''' PropEff call again (deflection passes run here to the end). ColdWorkAllowed is False when
    ''' an element compressed over its whole width is reduced (strength increase from cold work
    ''' needs it fully effective).
    ''' </summary>
    Public Sub EffProp(ByVal Sct As Section, ByVal P As Single, ByVal Mx As Single, ByVal My As Single,
                       ByVal effType As Short, ByVal Spec As Short)
        Dim blnNet As Boolean = (effType = EffectivePropertiesTypes.effNet)
        Dim intYear As Integer = IIf(Sct.Material.N(2) > 0, 1999, SpecYear(Spec))
        Dim E As Single = Sct.Material.Eo(2)
        Dim R(5) As Double 'removed area, first moments (x, y), second moments (y², x², xy) about the origin
        Dim Full(5) As Double 'the same sums of the full section
        Dim iPass, i, j As Short
        With Sct.Prop
            If blnNet Then
                Full(0) = .An : Full(1) = .An * .Xcgn : Full(2) = .An * .Ycgn
                Full(3) = .Ixn + Full(2) * .Ycgn : Full(4) = .Iyn + Full(1) * .Xcgn : Full(5) = .Ixyn + Full(1) * .Ycgn
            Else
                Full(0) = .A : Full(1) = .A * .Xcg : Full(2) = .A * .Ycg
                Full(3) = .Ix + Full(2) * .Ycg : Full(4) = .Iy + Full(1) * .Xcg : Full(5) = .Ixy + Full(1) * .Ycg
            End If
        End With
        If Full(0) <= 0 Then Exit Sub
        ' The bending stresses start from the neutral axis PropEff holds: the full section after
        ' ResetProp, or the caller's last pass when it calls again.
        Dim Cur As Section.EffectivePropertiesType = Sct.PropEff
        Dim fP As Single = P / Full(0)
        For iPass = 1 To 10
            Array.Clear(R, 0, 6)
            Dim Eff As Section.EffectivePropertiesType = Cur
            Eff.ColdWorkAllowed = True : Eff.RationalAnalysis = False : Eff.Msg = String.Empty
            Eff.Trace = "  P=" & DisplayForce(P, 0, True, "", 0, 0) & ", Mx=" & DisplayMoment(Mx, 0, True, "", 0, 0) &
                ", My=" & DisplayMoment(My, 0, True, "", 0, 0) & vbCrLf
            For i = 1 To Sct.nPart
                For j = 1 To Sct.Part(i).nElem
                    ElementWidth(Sct, i, j, fP, Mx, My, Cur, E, intYear, blnNet, R, Eff)
                Next j
            Next i
            ' Effective section = full section less the ineffective strips.
            Dim Ae As Double = Full(0) - R(0)
            If Ae <= 0 Then Exit For
            Eff.A = Ae
            Eff.Xcg = (Full(1) - R(1)) / Ae
            Eff.Ycg = (Full(2) - R(2)) / Ae
            Eff.Ix = Full(3) - R(3) - Ae * Eff.Ycg * Eff.Ycg
            Eff.Iy = Full(4) - R(4) - Ae * Eff.Xcg * Eff.Xcg
            Eff.Ixy = Full(5) - R(5) - Ae * Eff.Xcg * Eff.Ycg
            Eff.Sxt = Eff.Ix / (Sct.Ymax - Eff.Ycg) : Eff.Sxb = Eff.Ix / (Eff.Ycg - Sct.Ymin)
            Eff.Sx = Min(Eff.Sxt, Eff.Sxb)
            Eff.Syl = Eff.Iy / (Eff.Xcg - Sct.Xmin) : Eff.Syr = Eff.Iy / (Sct.Xmax - Eff.Xcg)
            Eff.Sy = Min(Eff.Syl, Eff.Syr)
            ' Only the bending stresses depend on the effective section: Iterate while its
            ' centroid still moves.
            Dim Shift As Single = Math.Abs(Eff.Xcg - Cur.Xcg) + Math.Abs(Eff.Ycg - Cur.Ycg)
            Eff.Iterate = (Mx <> 0 Or My <> 0) And Shift > 0.0001 * (Sct.Xmax - Sct.Xmin + Sct.Ymax - Sct.Ymin)
            Sct.PropEff = Eff
            Cur = Eff
            ' Strength callers set the load from PropEff (M = Se Fy) and call again while Iterate
            ' holds; at given loads (deflection) the neutral axis is iterated here.
            If Not Eff.Iterate Or effType <> EffectivePropertiesTypes.effDefl Then Exit For
        Next iPass
    End Sub

    ''' <summary>
    ''' Stress (compression positive) at a point of part i given in the part's own coordinates.
    ''' </summary>
    Private Function StressAt(ByVal Sct As Section, ByVal i As Short, ByVal X As Single, ByVal Y As Single,
                              ByVal fP As Single, ByVal Mx As Single, ByVal My As Single,
                              ByVal Cur As Section.EffectivePropertiesType) As Single
        Dim xs As Single = Sct.Part(i).XPosition - Sct.Part(i).Xcg + X
        Dim ys As Single = Sct.Part(i).YPosition - Sct.Part(i).Ycg + Y
        StressAt = fP
        If Mx <> 0 And Cur.Ix > 0 Then StressAt += Mx * (ys - Cur.Ycg) / Cur.Ix
        If My <> 0 And Cur.Iy > 0 Then StressAt += My * (xs - Cur.Xcg) / Cur.Iy
    End Function

    ''' <summary>
    ''' Reduction factor of B2.1: lambda = (1.052/sqrt(k))(w/t)sqrt(f/E); rho = 1 up to
    ''' lambda = 0.673, then (1 - 0.22/lambda)/lambda.
    ''' </summary>
    Private Function Rho(ByVal k As Single, ByVal w As Single, ByVal t As Single, ByVal f As Single,
                         ByVal E As Single, ByRef Lambda As Single) As Single
        Lambda = 1.052 / Math.Sqrt(k) * (w / t) * Math.Sqrt(f / E)
        If Lambda <= 0.673 Then Return 1
        Return Min((1 - 0.22 / Lambda) / Lambda, 1)
    End Function

    ''' <summary>
    ''' Effective width of element j of part i: finds its kind (stiffened, unstiffened, flange
    ''' with an edge stiffener and its lip), its ineffective strip, adds the strip to R and the
    ''' lines to Eff.Trace. Lips of an edge-stiffened flange are done with their flange.
    ''' </summary>
    Private Sub ElementWidth(ByVal Sct As Section, ByVal i As Short, ByVal j As Short, ByVal fP As Single,
                             ByVal Mx As Single, ByVal My As Single, ByVal Cur As Section.EffectivePropertiesType,
                             ByVal E As Single, ByVal intYear As Integer, ByVal blnNet As Boolean, ByRef R() As Double,
                             ByRef Eff As Section.EffectivePropertiesType)
        Dim Prt As Part = Sct.Part(i)
        Dim t As Single = Prt.Thickness
        Dim n As Short = Prt.nElem
        Dim El As Element = Prt.Element(j)
        Dim w As Single = El.Wid
        If w <= 0 Or t <= 0 Then Exit Sub
        Dim fa As Single = StressAt(Sct, i, El.X0, El.Y0, fP, Mx, My, Cur)
        Dim fb As Single = StressAt(Sct, i, El.X1, El.Y1, fP, Mx, My, Cur)
        Dim blnOpen As Boolean = Not Prt.Closed
        Dim L As Short 'lip of an edge-stiffened flange, 0 = none
        If blnOpen And n >= 4 And El.K = 0 Then
            If j = 2 And Prt.Element(1).K = 0 Then L = 1
            If j = n - 1 And Prt.Element(n).K = 0 Then L = n
        End If
        ' A lip whose flange takes it as edge stiffener is left to the flange.
        If blnOpen And n >= 4 And (j = 1 Or j = n) And El.K = 0 Then
            Dim jf As Short = IIf(j = 1, 2, n - 1)
            If Prt.Element(jf).K = 0 AndAlso EdgeStiffened(Sct, i, jf, j, fP, Mx, My, Cur) Then Exit Sub
        End If
        If Math.Max(fa, fb) <= 0 Then Exit Sub
        Dim s1, s2, k, Lam, Rh As Single
        Dim strLine As String = "  " & Prt.Name & " element " & CStr(j) & vbCrLf &
            "    w=" & DisplayLen1(w, 0, True, "", 0, 0) & ", f1=" & DisplayStress(fa, 0, True, "", 0, 0) &
            ", f2=" & DisplayStress(fb, 0, True, "", 0, 0) & vbCrLf
        If L > 0 AndAlso EdgeStiffened(Sct, i, j, L, fP, Mx, My, Cur) Then
            '--- flange with an edge stiffener (B4), uniformly compressed at its larger stress
            Dim Lip As Element = Prt.Element(L)
            Dim f As Single = Math.Max(fa, fb)
            Dim d As Single = Lip.Wid
            Dim Theta As Single = Turn(El.Ang, Lip.Ang)
            Dim D0 As Single = OutWidth(Prt, L) 'overall lip depth
            Dim S As Single = 1.28 * Math.Sqrt(E / f)
            Dim RI As Single = 1, Ia, nExp As Single
            Dim Is0 As Single = d ^ 3 * t * Math.Sin(Theta) ^ 2 / 12
            k = 4
            Dim blnRange As Boolean = Theta >= 0.6981 And Theta <= 2.4435 And D0 / w <= 0.8
            If w / t > 0.328 * S Then
                If intYear < 2001 Then
                    ' Two cases of the 1996 edition, split at w/t = S.
                    If w / t < S Then
                        Ia = 399 * t ^ 4 * (w / t / S - 0.328) ^ 3 : nExp = 0.5
                    Else
                        Ia = t ^ 4 * (115 * w / t / S + 5) : nExp = 1 / 3
                    End If
                Else
                    Ia = Min(399 * t ^ 4 * (w / t / S - 0.328) ^ 3, t ^ 4 * (115 * w / t / S + 5))
                    nExp = Max(0.582 - w / t / (4 * S), 1 / 3)
                End If
                RI = Min(Is0 / Ia, 1)
                ' Simple lip: ka = 5.25 - 5D/w <= 4; out of range the other-shapes ka = 4 is taken.
                Dim ka As Single = IIf(blnRange, Min(5.25 - 5 * D0 / w, 4), 4)
                k = (ka - 0.43) * RI ^ nExp + 0.43
                ' A flange that needs its stiffener has no rule for a lip out of range.
                If Not blnRange Then
                    Eff.RationalAnalysis = True
                    If Theta < 0.6981 Or Theta > 2.4435 Then AddMsg(Eff, Prt.Name & " element " & CStr(L) & " lip angle is not between 40° and 140°.")
                    If D0 / w > 0.8 Then AddMsg(Eff, Prt.Name & " element " & CStr(L) & " D/w exceeds 0.8.")
                End If
            End If
            Rh = Rho(k, w, t, f, E, Lam)
            Dim b As Single = Rh * w
            Dim b1 As Single = b / 2 * RI 'next to the stiffener
            ' s runs from the web end; the lip is at the start of element 2 and the end of n-1.
            s1 = b - b1 : s2 = w - b1
            strLine &= "    S=" & DisplayNone(S, "", 0, 0) & ", Is=" & DisplayLen4(Is0, 0, True, "", 0, 0) &
                ", Ia=" & DisplayLen4(Ia, 0, True, "", 0, 0) & ", RI=" & DisplayNone(RI, "", 0, 0) & vbCrLf
            strLine &= "    k=" & DisplayNone(k, "", 0, 0) & ", " & Symbol("l") & "=" & DisplayNone(Lam, "", 0, 0) &
                ", " & Symbol("r") & "=" & DisplayNone(Rh, "", 0, 0) & ", b1=" & DisplayLen1(b1, 0, True, "", 0, 0) &
                ", b2=" & DisplayLen1(b - b1, 0, True, "", 0, 0) & vbCrLf
            Strip(Sct, i, j, IIf(L = 1, w - s2, s1), IIf(L = 1, w - s1, s2), blnNet, R, Eff, f > 0 And Math.Min(fa, fb) > 0)
            ' The lip: ds' as an unstiffened element, ds = ds'*RI from the flange.
            Dim fLa As Single = StressAt(Sct, i, Lip.X0, Lip.Y0, fP, Mx, My, Cur)
            Dim fLb As Single = StressAt(Sct, i, Lip.X1, Lip.Y1, fP, Mx, My, Cur)
            Dim ff As Single = IIf(L = 1, fLa, fLb), fs As Single = IIf(L = 1, fLb, fLa)
            Dim u1, u2, kL, LamL, RhL As Single
            Unstiffened(ff, fs, d, t, E, intYear, u1, u2, kL, LamL, RhL)
            Dim ds As Single = (d - (u2 - u1)) * RI
            strLine &= "  " & Prt.Name & " element " & CStr(L) & vbCrLf &
                "    d=" & DisplayLen1(d, 0, True, "", 0, 0) & ", f3=" & DisplayStress(Math.Max(ff, fs), 0, True, "", 0, 0) &
                ", k=" & DisplayNone(kL, "", 0, 0) & ", " & Symbol("l") & "=" & DisplayNone(LamL, "", 0, 0) &
                ", ds=" & DisplayLen1(ds, 0, True, "", 0, 0) & vbCrLf
            ' ds is kept next to the flange; the rest, toward the free end, is taken off.
            Strip(Sct, i, L, IIf(L = 1, 0, ds), IIf(L = 1, d - ds, d), blnNet, R, Eff, Math.Min(fLa, fLb) > 0)
        ElseIf blnOpen And (j = 1 Or j = n) And El.K = 0 Then
            '--- unstiffened element (B3.1, B3.2); the free edge is the start of element 1
            Dim blnFreeStart As Boolean = (j = 1)
            Dim ff As Single = IIf(blnFreeStart, fa, fb), fs As Single = IIf(blnFreeStart, fb, fa)
            Unstiffened(ff, fs, w, t, E, intYear, s1, s2, k, Lam, Rh)
            strLine &= "    k=" & DisplayNone(k, "", 0, 0) & ", " & Symbol("l") & "=" & DisplayNone(Lam, "", 0, 0) &
                ", " & Symbol("r") & "=" & DisplayNone(Rh, "", 0, 0) & ", b=" & DisplayLen1(w - (s2 - s1), 0, True, "", 0, 0) & vbCrLf
            If blnFreeStart Then
                Strip(Sct, i, j, s1, s2, blnNet, R, Eff, Math.Min(fa, fb) > 0)
            Else
                Strip(Sct, i, j, w - s2, w - s1, blnNet, R, Eff, Math.Min(fa, fb) > 0)
            End If
        Else
            '--- stiffened element, uniform compression or stress gradient (B2.1, B2.3)
            Dim f1 As Single = Math.Max(fa, fb), f2 As Single = Math.Min(fa, fb)
            Dim Psi As Single = f2 / f1
            k = IIf(El.K > 0, El.K, 4 + 2 * (1 - Psi) ^ 3 + 2 * (1 - Psi))
            Rh = Rho(k, w, t, f1, E, Lam)
            If blnNet And El.Hole > 0 And f2 > 0 And Lam > 0.673 Then
                ' Circular hole in a uniformly compressed element (B2.2).
                Rh = Math.Max((1 - 0.22 / Lam - 0.8 * El.Hole / w) / Lam, 0)
            End If
            Dim be As Single = Rh * w, b1, b2 As Single
            If f2 >= 0 Then
                b1 = be / (3 - Psi) : b2 = be - b1
                s1 = b1 : s2 = w - b2
            Else
                Dim wc As Single = w * f1 / (f1 - f2)
                b1 = be / (3 - Psi)
                b2 = IIf(-Psi > 0.236, be / 2, be - b1)
                ' Webs deep for their flanges (ho/bo > 4), from the 2001 edition on.
                If intYear >= 2001 AndAlso DeepWeb(Prt, j) Then b2 = be / (1 - Psi) - b1
                s1 = b1 : s2 = Math.Max(wc - b2, b1)
            End If
            strLine &= "    k=" & DisplayNone(k, "", 0, 0) & ", " & Symbol("y") & "=" & DisplayNone(Psi, "", 0, 0) &
                ", " & Symbol("l") & "=" & DisplayNone(Lam, "", 0, 0) & ", " & Symbol("r") & "=" & DisplayNone(Rh, "", 0, 0) &
                ", b1=" & DisplayLen1(b1, 0, True, "", 0, 0) & ", b2=" & DisplayLen1(b2, 0, True, "", 0, 0) & vbCrLf
            ' s runs from the more compressed end.
            If fa >= fb Then
                Strip(Sct, i, j, s1, s2, blnNet, R, Eff, f2 > 0)
            Else
                Strip(Sct, i, j, w - s2, w - s1, blnNet, R, Eff, f2 > 0)
            End If
        End If
        Eff.Trace &= strLine
    End Sub

    ''' <summary>
    ''' True when flange jf takes end element L as its edge stiffener: the flange is compressed
    ''' at both ends and the lip at the end it shares with the flange.
    ''' </summary>
    Private Function EdgeStiffened(ByVal Sct As Section, ByVal i As Short, ByVal jf As Short, ByVal L As Short,
                                   ByVal fP As Single, ByVal Mx As Single, ByVal My As Single,
                                   ByVal Cur As Section.EffectivePropertiesType) As Boolean
        With Sct.Part(i)
            If .Element(jf).Wid <= 0 Or .Element(L).Wid <= 0 Then Return False
            If StressAt(Sct, i, .Element(jf).X0, .Element(jf).Y0, fP, Mx, My, Cur) <= 0 Then Return False
            If StressAt(Sct, i, .Element(jf).X1, .Element(jf).Y1, fP, Mx, My, Cur) <= 0 Then Return False
            If L = 1 Then Return StressAt(Sct, i, .Element(1).X1, .Element(1).Y1, fP, Mx, My, Cur) > 0
            Return StressAt(Sct, i, .Element(L).X0, .Element(L).Y0, fP, Mx, My, Cur) > 0
        End With
    End Function

    ''' <summary>
    ''' Ineffective strip [s1, s2] of an unstiffened element, measured from its free edge, with
    ''' ff and fs the stresses at the free and the supported edge. Before the 2007 edition the
    ''' element takes k = 0.43 at its largest compression (B3.2 refers to B3.1); from 2007 on the
    ''' stress gradient sets k and, with one edge in tension, the compressed width wc is reduced.
    ''' </summary>
    Private Sub Unstiffened(ByVal ff As Single, ByVal fs As Single, ByVal w As Single, ByVal t As Single,
                            ByVal E As Single, ByVal intYear As Integer, ByRef s1 As Single, ByRef s2 As Single,
                            ByRef k As Single, ByRef Lam As Single, ByRef Rh As Single)
        Dim f1 As Single = Math.Max(ff, fs)
        Dim wc As Single = w, Psi As Single
        s1 = 0 : s2 = 0 : k = 0.43 : Rh = 1 : Lam = 0
        If f1 <= 0 Then Exit Sub
        If Math.Min(ff, fs) < 0 Then wc = w * f1 / (f1 - Math.Min(ff, fs))
        If intYear < 2007 Then
            Rh = Rho(k, w, t, f1, E, Lam)
            Dim Lw As Single = Min(w - Rh * w, wc)
            If ff >= fs Then s2 = Lw Else s1 = w - wc : s2 = s1 + Lw
        ElseIf fs >= 0 And ff >= 0 Then
            Psi = Math.Min(ff, fs) / f1
            k = IIf(fs >= ff, 0.578 / (Psi + 0.34), 0.57 - 0.21 * Psi + 0.07 * Psi ^ 2)
            If Psi > 0.999 Then k = 0.43 'uniform compression (B3.1)
            Rh = Rho(k, w, t, f1, E, Lam)
            s2 = w - Rh * w
        ElseIf ff > 0 Then
            ' Free edge compressed, supported edge in tension.
            Psi = -fs / ff
            k = 0.57 + 0.21 * Psi + 0.07 * Psi ^ 2
            Rh = Rho(k, w, t, f1, E, Lam)
            s2 = wc - Rh * wc
        Else
            ' Supported edge compressed, free edge in tension.
            Psi = -ff / fs
            k = 1.7 + 5 * Psi + 17.1 * Psi ^ 2
            Rh = Rho(k, w, t, f1, E, Lam)
            If Lam > 0.673 * (1 + Psi) Then
                Rh = Min((1 + Psi) * (1 - 0.22 * (1 + Psi) / Lam) / Lam, 1)
            Else
                Rh = 1
            End If
            s1 = w - wc : s2 = s1 + (wc - Rh * wc)
        End If
    End Sub

    ''' <summary>
    ''' Out-to-out width of element j: its flat width and, at each end joined to another element,
    ''' the corner out to the intersection of the outer faces.
    ''' </summary>
    Private Function OutWidth(ByVal Prt As Part, ByVal j As Short) As Single
        With Prt
            OutWidth = .Element(j).Wid
            Dim jp As Short = IIf(j > 1, j - 1, IIf(.Closed, .nElem, 0))
            Dim jn As Short = IIf(j < .nElem, j + 1, IIf(.Closed, 1, 0))
            If jp > 0 Then OutWidth += (.Element(j).Rad + .Thickness) * Math.Tan(Turn(.Element(jp).Ang, .Element(j).Ang) / 2)
            If jn > 0 Then OutWidth += (.Element(jn).Rad + .Thickness) * Math.Tan(Turn(.Element(j).Ang, .Element(jn).Ang) / 2)
        End With
    End Function

    ''' <summary>
    ''' Deflection between two element directions, 0 to pi (held below a full fold back).
    ''' </summary>
    Private Function Turn(ByVal Ang1 As Single, ByVal Ang2 As Single) As Single
        Turn = Math.Abs(Ang2 - Ang1) Mod (2 * Math.PI)
        If Turn > Math.PI Then Turn = 2 * Math.PI - Turn
        If Turn > 3 Then Turn = 3
    End Function

    ''' <summary>
    ''' True when element j is a web more than four times as deep as its widest flange
    ''' (ho/bo > 4), out to out.
    ''' </summary>
    Private Function DeepWeb(ByVal Prt As Part, ByVal j As Short) As Boolean
        Dim bo As Single
        With Prt
            If j > 1 Then bo = OutWidth(Prt, j - 1)
            If j < .nElem Then bo = Math.Max(bo, OutWidth(Prt, j + 1))
            If .Closed And j = 1 Then bo = Math.Max(bo, OutWidth(Prt, .nElem))
            If .Closed And j = .nElem Then bo = Math.Max(bo, OutWidth(Prt, 1))
        End With
        Return bo > 0 And OutWidth(Prt, j) > 4.001 * bo
    End Function

    ''' <summary>
    ''' Takes the strip from s1 to s2 (distances from the element start) off the section: adds
    ''' its area, first and second moments about the origin to R. On the net section a hole in
    ''' the element is already off, so the strip shrinks by the hole size (the hole is taken to
    ''' lie in the ineffective zone).
    ''' </summary>
    Private Sub Strip(ByVal Sct As Section, ByVal i As Short, ByVal j As Short, ByVal s1 As Single, ByVal s2 As Single,
                      ByVal blnNet As Boolean, ByRef R() As Double, ByRef Eff As Section.EffectivePropertiesType,
                      ByVal blnUniform As Boolean)
        Dim Prt As Part = Sct.Part(i)
        Dim El As Element = Prt.Element(j)
        If blnNet And El.Hole > 0 Then
            Dim h As Single = Min(El.Hole, s2 - s1) / 2
            s1 += h : s2 -= h
        End If
        If s2 - s1 <= 0.000001 * El.Wid Then Exit Sub
        Dim dx As Double = El.X1 - El.X0, dy As Double = El.Y1 - El.Y0
        Dim Ln As Double = Math.Sqrt(dx * dx + dy * dy)
        If Ln <= 0 Then Exit Sub
        dx /= Ln : dy /= Ln
        Dim sm As Double = (s1 + s2) / 2 * Ln / El.Wid, Lr As Double = s2 - s1
        Dim xc As Double = Prt.XPosition - Prt.Xcg + El.X0 + dx * sm
        Dim yc As Double = Prt.YPosition - Prt.Ycg + El.Y0 + dy * sm
        Dim a As Double = Prt.Thickness * Lr
        R(0) += a : R(1) += a * xc : R(2) += a * yc
        R(3) += a * yc * yc + a * Lr * Lr * dy * dy / 12
        R(4) += a * xc * xc + a * Lr * Lr * dx * dx / 12
        R(5) += a * xc * yc + a * Lr * Lr * dx * dy / 12
        If blnUniform Then Eff.ColdWorkAllowed = False
    End Sub

    Private Sub AddMsg(ByRef Eff As Section.EffectivePropertiesType, ByVal strMsg As String)
        If InStr(Eff.Msg, strMsg) = 0 Then Eff.Msg &= strMsg & vbCrLf
    End Sub
End Module
End Namespace
