' Derives geometric extents, net section properties with hole areas removed, single-part cylinder
' and unstiffened-edge tests, and cold-work-raised yield stresses for the section. Extents must
' run before NetProp, because NetProp divides by the distances from the net centroid to Xmin,
' Xmax, Ymin and Ymax. ColdWorkStress reads the net values that NetProp writes (An, Sxn, Syn).
' ColdWorkStress first resets the Stress yield values to Fy(2), then builds an averaged
' corner-enhanced stress for axial load and for bending about each axis. It sets each raised value
' either from the DSM critical loads or by a halving search that repeatedly calls
' EffectiveProperties.ResetProp and EffProp and reads PropEff.ColdWorkAllowed.
Imports System.Math

Namespace CFS
Partial Friend Class Section

    ''' <summary>
    ''' Finds the bounding box of all parts in section coordinates, using each part's position plus
    ''' its edge offsets. It keeps two boxes: one from Xleft/Xright/Ybottom/Ytop and one from the
    ''' e-suffixed offsets.
    ''' </summary>
    Public Sub Extents()

        ' Start at zero, so a section with nPart = 0 reports a zero box.
        Xmin = 0

        Ymin = 0

        Xmax = 0

        Ymax = 0

        Xmine = 0

        Ymine = 0

        Xmaxe = 0

        Ymaxe = 0

        Dim i As Short

        Dim X As Single

        Dim Y As Single

        ' The i = 1 test seeds every bound from the first part, so a section lying wholly away
        ' from the origin is not pulled back to zero.
        For i = 1 To Me.nPart

            X = Me.Part(i).XPosition - Me.Part(i).Xleft

            If i = 1 Or X < Xmin Then Xmin = X

            Y = Me.Part(i).YPosition - Me.Part(i).Ybottom

            If i = 1 Or Y < Ymin Then Ymin = Y

            X = Me.Part(i).XPosition + Me.Part(i).Xright

            If i = 1 Or X > Xmax Then Xmax = X

            Y = Me.Part(i).YPosition + Me.Part(i).Ytop

            If i = 1 Or Y > Ymax Then Ymax = Y

            ' Same min/max pass as above, but for the second box built from the e-suffixed
            ' offsets.
            X = Me.Part(i).XPosition - Me.Part(i).Xlefte

            If i = 1 Or X < Xmine Then Xmine = X

            Y = Me.Part(i).YPosition - Me.Part(i).Ybottome

            If i = 1 Or Y < Ymine Then Ymine = Y

            X = Me.Part(i).XPosition + Me.Part(i).Xrighte

            If i = 1 Or X > Xmaxe Then Xmaxe = X

            Y = Me.Part(i).YPosition + Me.Part(i).Ytope

            If i = 1 Or Y > Ymaxe Then Ymaxe = Y

        Next i

    End Sub

    ''' <summary>
    ''' Starts from the gross sums about the global origin and subtracts each hole rectangle, then
    ''' moves back to the net centroid with the parallel-axis rule.
    ''' </summary>
    Private Sub NetProp()
        'Calculates Net Section Properties by Removing Non Effective Hole Areas
        'Effective Area (As)
        'Neutral Axis Location (Xcg,Ycg)
        'Moment of Inertia  (Ixx,Iyy,Ixy)
        'Section Modulus (Sx,Sy)
        'Polar Moment of Inertia (Ic)
        'Radius of Gyration (Rx,Ry)

        With Me.Prop

            Dim i As Short

            Dim j As Short

            Dim Ai As Single

            Dim Pt As Single

            Dim Sinp As Single

            Dim Cosp As Single

            Dim Ang As Single

            Dim Eh As Single

            Dim dXhg As Single

            Dim dYhg As Single

            Dim Ahg As Single

            Dim Ahyh As Single

            Dim Ahxh As Single

            Dim Ixxh As Single

            Dim Iyyh As Single

            Dim Ixyh As Single

            Dim Part As Part

            Pt = 0

            ' Seed the first moments (A·Xcg, A·Ycg) from the gross section so holes can be
            ' subtracted directly.
            Ahg = .A

            Ahyh = .A * .Xcg

            Ahxh = .A * .Ycg

            ' Ixxh collects the sum of x²·dA, so it is seeded from Iy; Iyyh collects y²·dA and is
            ' seeded from Ix. The names follow the squared coordinate, not the bending axis.
            Ixxh = .Iy + .A * .Xcg * .Xcg

            Iyyh = .Ix + .A * .Ycg * .Ycg

            Ixyh = .Ixy + .A * .Xcg * .Ycg

            '-------- Remove Effective Hole Area And Radii Of Corners --------'

            For i = 1 To Me.nPart

                Part = Me.Part(i)

                Ai = Part.Thickness

                For j = 1 To Part.nElem

                    ' Hole is the length of hole cut out along element j; zero or less means no
                    ' hole, and the element is left alone.
                    Pt = Part.Element(j).Hole

                    If Pt > 0 Then

                        Ang = Part.Element(j).Ang
                        Sinp = CSng(Sin(Ang))
                        Cosp = CSng(Cos(Ang))

                        ' Hole midpoint in section coordinates: the part offset (XPosition − part
                        ' Xcg) plus the mean of the hole end points Xh0/Xh1 (likewise for Y).
                        dXhg = Part.XPosition - Part.Xcg + (Part.Element(j).Xh0 + Part.Element(j).Xh1) / 2
                        dYhg = Part.YPosition - Part.Ycg + (Part.Element(j).Yh0 + Part.Element(j).Yh1) / 2

                        ' The hole is removed as a rectangle Pt long by Ai thick. For example, Ai
                        ' = 0.1 and Pt = 0.5 gives Eh = 0.05.
                        Eh = Ai * Pt
                        Ahg = Ahg - Eh
                        Ahyh = Ahyh - Eh * dXhg
                        Ahxh = Ahxh - Eh * dYhg
                        ' Each hole removes its own centroidal term for a rectangle rotated by
                        ' Ang. With Ang = 0 the x²-term is Eh·Pt²/12, so 0.05·0.25/12 ≈ 0.00104
                        ' plus 0.05·dX².
                        Ixxh = CSng(Ixxh - Eh * dXhg * dXhg - Eh * ((Pt * Cosp) ^ 2 + (Ai * Sinp) ^ 2) / 12)
                        Iyyh = CSng(Iyyh - Eh * dYhg * dYhg - Eh * ((Pt * Sinp) ^ 2 + (Ai * Cosp) ^ 2) / 12)
                        Ixyh = Ixyh - Eh * dXhg * dYhg - Eh * ((Pt * Pt - Ai * Ai) * Sinp * Cosp) / 12

                    End If

                Next j

                Part = Nothing

            Next i

            ' No guard for Ahg = 0: holes equal to the full area make the divisions below divide
            ' by zero.
            .An = Ahg

            ' The net centroid is the remaining first moment over the remaining area.
            .Xcgn = Ahyh / Ahg

            .Ycgn = Ahxh / Ahg

            ' Parallel-axis shift from the global origin back to the net centroid. Ixn comes from
            ' the y² sum and Iyn from the x² sum.
            .Ixn = Iyyh - Ahg * .Ycgn * .Ycgn

            .Iyn = Ixxh - Ahg * .Xcgn * .Xcgn

            .Ixyn = Ixyh - Ahg * .Xcgn * .Ycgn

            .Icn = .Ixn + .Iyn

            ' Top and bottom fibre moduli use the gross extents, so Extents must have run first.
            .Sxtn = .Ixn / (Me.Ymax - .Ycgn)

            .Sxbn = .Ixn / (.Ycgn - Me.Ymin)

            ' The governing modulus is the smaller one, at the fibre farther from the centroid.
            ' Syn below is chosen the same way.
            If .Sxtn < .Sxbn Then .Sxn = .Sxtn Else .Sxn = .Sxbn

            .Syln = .Iyn / (.Xcgn - Me.Xmin)

            .Syrn = .Iyn / (Me.Xmax - .Xcgn)

            If .Syln < .Syrn Then .Syn = .Syln Else .Syn = .Syrn

            ' Radii of gyration are sqrt(I/A) on the net area.
            .Rxn = CSng(Sqrt(.Ixn / .An))

            .Ryn = CSng(Sqrt(.Iyn / .An))

            .Rcn = CSng(Sqrt(.Icn / .An))

            'Centroid

            .Xon = .Xo + .Xcg - .Xcgn

            ' Xo, Yo are measured from the gross centroid. Adding Xcg − Xcgn re-references them to
            ' the net centroid, assuming the located point itself does not move.
            .Yon = .Yo + .Ycg - .Ycgn

            'Torsional Properties

            .Ion = .Icn + .An * (.Xon * .Xon + .Yon * .Yon)

            ' Ion moves the net polar moment Icn out to the point (Xon, Yon) by adding An·(Xon² +
            ' Yon²); Ron is sqrt(Ion/An).
            .Ron = CSng(Sqrt(.Ion / .An))

        End With

    End Sub

    Public Function IsCylinder() As Boolean

        IsCylinder = False

        ' Only a single-part section can be a cylinder; the test is handed to that part.
        If Me.nPart <> 1 Then Exit Function

        Return Me.Part(1).IsCylinder

    End Function

    ''' <summary>
    ''' Returns True at the first open part whose first or last element has K = 0 and a free end on
    ''' the iSign side of the centroid, while that element or its neighbour crosses back. Closed
    ''' parts are skipped, and False means no such edge was found.
    ''' </summary>
    Private Function IsUnstiffened(ByVal iDir As LoadDirections, _
                                   ByVal iSign As Short, _
                                   ByVal blnGrossSct As Boolean) As Boolean

        IsUnstiffened = False

        Dim i As Short
        Dim dx As Single 'distance from the centroid
        Dim dy As Single

        For i = 1 To Me.nPart

            With Me.Part(i)

                If .Closed = False Then

                    ' dy converts part-local element coordinates to coordinates relative to the
                    ' section centroid, taken as gross or net according to blnGrossSct.
                    If iDir = LoadDirections.dirY Then

                        If blnGrossSct Then
                            dy = .YPosition - .Ycg - Me.Prop.Ycg
                        Else
                            dy = .YPosition - .Ycg - Me.Prop.Ycgn
                        End If

                        'top edge
                        If .Element(1).K = 0.0# And Sign(dy + .Element(1).Y0) = iSign Then
                            ' A one-element part needs only its free end on the iSign side.
                            ' Otherwise the edge counts only if its other end, or either end of
                            ' element 2, lies off that side. A coordinate exactly on the axis
                            ' gives Sign 0, which never equals iSign = ±1.
                            If .nElem = 1 Then
                                IsUnstiffened = True
                                Exit For
                            Else
                                If Sign(dy + .Element(1).Y1) <> iSign _
                                    Or Sign(dy + .Element(2).Y0) <> iSign _
                                    Or Sign(dy + .Element(2).Y1) <> iSign Then
                                    IsUnstiffened = True
                                    Exit For
                                End If
                            End If
                        End If

                        'bottom edge
                        If .Element(.nElem).K = 0.0# And _
                           Sign(dy + .Element(.nElem).Y1) = iSign Then

                            ' Mirror of the top-edge rule. The last element's free end is Y1, and
                            ' its neighbour is element nElem − 1.
                            If .nElem = 1 Then
                                IsUnstiffened = True
                                Exit For
                            Else
                                If Sign(dy + .Element(.nElem).Y0) <> iSign _
                                    Or Sign(dy + .Element(.nElem - 1).Y1) <> iSign _
                                    Or Sign(dy + .Element(.nElem - 1).Y0) <> iSign Then

                                    IsUnstiffened = True
                                    Exit For

                                End If
                            End If
                        End If

                    ElseIf iDir = LoadDirections.dirX Then

                        ' Same tests as dirY, using X distances from the gross or net centroid.
                        If blnGrossSct Then
                            dx = .XPosition - .Xcg - Me.Prop.Xcg
                        Else
                            dx = .XPosition - .Xcg - Me.Prop.Xcgn
                        End If

                        'left edge
                        If .Element(1).K = 0.0# And Sign(dx + .Element(1).X0) = iSign Then
                            ' Left edge: element 1's free end is X0; element 2 is checked for
                            ' crossing to the other side.
                            If .nElem = 1 Then
                                IsUnstiffened = True
                                Exit For
                            Else
                                If Sign(dx + .Element(1).X1) <> iSign _
                                    Or Sign(dx + .Element(2).X0) <> iSign _
                                    Or Sign(dx + .Element(2).X1) <> iSign Then

                                    IsUnstiffened = True
                                    Exit For

                                End If
                            End If

                        End If

                        'right edge
                        If .Element(.nElem).K = 0.0# _
                            And Sign(dx + .Element(.nElem).X1) = iSign Then

                            ' Right edge: the last element's free end is X1; element nElem − 1 is
                            ' checked.
                            If .nElem = 1 Then
                                IsUnstiffened = True
                                Exit For
                            Else
                                If Sign(dx + .Element(.nElem).X0) <> iSign _
                                    Or Sign(dx + .Element(.nElem - 1).X1) <> iSign _
                                    Or Sign(dx + .Element(.nElem - 1).X0) <> iSign Then

                                    IsUnstiffened = True
                                    Exit For

                                End If
                            End If
                        End If

                    End If

                End If

            End With
        Next

    End Function

    ''' <summary>
    ''' Every yield value starts at Fy(2), and only raised values replace it. Each effective-method
    ''' search leaves PropEff as its last trial set it.
    ''' </summary>
    Friend Sub ColdWorkStress(ByVal Spec As Specifications)
        Dim i As Short
        Dim j As Short
        Dim t As Single
        Dim Fyh As Single
        Dim Ru As Single
        Dim Rob As Single
        Dim Ruk As Single
        Dim wArc As Single
        Dim wAngCW As Single
        Dim C As Single
        Dim wFy As Single
        Dim wA As Single
        Dim wAFy As Single
        Dim Loop1 As Short
        Dim FyhTry As Single
        Dim FyhIncr As Single

        Fyh = Me.Material.Fy(2)
        ' Ru is the Fu/Fy ratio here. After Ruk and Rob are formed it is reused for the bend
        ' radius.
        Ru = Me.Material.Fu / Fyh

        Stress.Fyat = Fyh

        Stress.Fyacf = Fyh

        Stress.Fyacn = Fyh

        Stress.Fyaxpf = Fyh

        Stress.Fyaxpn = Fyh

        Stress.Fyaxnf = Fyh

        Stress.Fyaxnn = Fyh

        Stress.Fyaypf = Fyh

        Stress.Fyaypn = Fyh

        Stress.Fyaynf = Fyh

        Stress.Fyaynn = Fyh

        ' Cold work applies only when enabled, both N values are zero, both Fy values match, and
        ' Fu/Fy ≥ 1.2. Otherwise the plain Fy(2) values set above stand.
        If Not (Me.ColdWork) OrElse Me.Material.N(1) <> 0.0# OrElse Me.Material.N(2) <> 0.0# OrElse Me.Material.Fy(1) <> Me.Material.Fy(2) OrElse Ru < 1.2 Then Exit Sub 'no cold work

        ' Worked example: Fy = 50, Fu = 65 gives Ru = 1.3, Ruk ≈ 1.623 and Rob ≈ 0.182.
        Ruk = CSng(3.69 * Ru - 0.819 * Ru * Ru - 1.79)

        Rob = CSng(0.192 * Ru - 0.068)

        For i = 1 To Me.nPart

            With Me.Part(i)

                t = .Thickness

                For j = 1 To .nElem

                    If j > 1 OrElse .Closed = True Then

                        ' The first element of an open part contributes no bend. For other
                        ' elements, Rad and Arc describe the bend.
                        Ru = .Element(j).Rad

                        wArc = Abs(.Element(j).Arc)

                        ' Bend area is the centreline arc length (R + t/2)·|Arc| times t.
                        wAngCW = (Ru + t / 2) * t * wArc

                        wFy = Fyh

                        ' Only bends of at least π/3 radians with R ≤ 7t are raised; others count
                        ' at Fyh.
                        If wArc >= 1.0471975511965976 AndAlso Ru <= 7 * t Then

                            If Ru > t Then
                                ' With the example, R = 2t gives 1.623·50/2^0.182 ≈ 71.6; R ≤ t
                                ' gives Ruk·Fyh ≈ 81.1.
                                wFy = Ruk * Fyh / (Ru / t) ^ Rob
                            Else
                                wFy = Ruk * Fyh
                            End If

                        End If

                        ' wA and wAFy are unassigned locals, so they start at zero.
                        wA += wAngCW

                        wAFy += wAngCW * wFy

                    End If

                Next j

            End With
        Next i

        ' Area-weighted average over the gross area: bends at their raised stress, the rest at
        ' Fyh. For example, A = 1, bend area 0.1 at 80 and Fyh = 50 gives C = 8 + 0.9·50 = 53.
        C = (wAFy + (Me.Prop.A - wA) * Fyh) / Me.Prop.A

        If C > Me.Material.Fu Then C = Me.Material.Fu

        If C > Fyh Then

            Stress.Fyat = C

            ' DSM path: no search is done. The value comes from Pcrl, is clamped between Fyh and
            ' C, and the net value copies the full one.
            If Me.DSM.UseDSM AndAlso Me.DSM.Pcrl > 0.0# Then

                Stress.Fyacf = CSng((0.776 ^ 2) * Me.DSM.Pcrl * Fyh)

                If Stress.Fyacf < Fyh Then Stress.Fyacf = Fyh

                If Stress.Fyacf > C Then Stress.Fyacf = C

                ' For spec years before 2016 the DSM path keeps the plain yield.
                If CFS.SpecYear(Spec) < 2016 Then Stress.Fyacf = Fyh 'DSM changes

                Stress.Fyacn = Stress.Fyacf

            Else 'the effective method

                'Full Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                ' Halving search from Fyh toward C. Trial 1 at Fyh must pass, or Fyacf stays Fyh.
                ' Trial 2 jumps to C and stops if that passes. Later trials step up or down by
                ' half the last step. Example: Fyh = 50, C = 58 tries 50, 58, 54, 56, and keeps
                ' the last passing value.
                For Loop1 = 1 To 10

                    ' Effective properties are reset before every trial, so each check stands
                    ' alone.
                    Call EffectiveProperties.ResetProp(Me, True)

                    Call EffectiveProperties.EffProp(Me, Me.Prop.A * FyhTry, 0.0, 0.0, True, Spec)

                    If Me.PropEff.ColdWorkAllowed = True Then

                        Stress.Fyacf = FyhTry

                        If Loop1 = 2 Then Exit For

                        FyhTry = FyhTry + FyhIncr

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

                ' The net search runs only if the full search rose. Its ceiling is Fyacf, not C,
                ' so Fyacn ≤ Fyacf.
                If Stress.Fyacf > Fyh Then 'if full stress is above Fy then check net stress

                    FyhTry = Fyh
                    FyhIncr = Stress.Fyacf - Fyh

                    For Loop1 = 1 To 10

                        Call EffectiveProperties.ResetProp(Me, False)

                        ' Same search with the False flag and axial load An·FyhTry on the net
                        ' area.
                        EffectiveProperties.EffProp(Me, Me.Prop.An * FyhTry, 0.0, 0.0, False, Spec)

                        If Me.PropEff.ColdWorkAllowed Then

                            Stress.Fyacn = FyhTry

                            If Loop1 = 2 Then Exit For

                            FyhTry = FyhTry + FyhIncr

                        Else

                            If Loop1 = 1 Then Exit For

                            FyhTry = FyhTry - FyhIncr

                        End If

                        FyhIncr = FyhIncr / 2

                    Next Loop1

                End If

            End If

        End If

        'YY moments

        wA = 0.0#

        ' Bending about x: only bends and flats near the extreme fibre in Y take part.
        wAFy = 0.0#

        Dim wAs As Single = 0.0#

        Dim wArc1 As Single
        Dim havY As Single
        Dim hbIY As Single
        Dim hC As Single
        Dim hI As Single

        ' hC is the larger distance from the gross centroid to the top or bottom extent.
        If Me.Ymax - Me.Prop.Ycg > Me.Prop.Ycg - Me.Ymin Then
            hC = Me.Ymax - Me.Prop.Ycg
        Else
            hC = Me.Prop.Ycg - Me.Ymin
        End If

        For i = 1 To Me.nPart

            With Me.Part(i)

                t = .Thickness

                havY = .YPosition - .Ycg

                ' hI starts at the end of the last element. Inside the loop it then holds the end
                ' of the previous element, which adjoins element j's bend.
                hI = hC - Abs(havY + .Element(.nElem).Y1 - Me.Prop.Ycg)

                For j = 1 To .nElem

                    hbIY = hC - Abs(havY + .Element(j).Y0 - Me.Prop.Ycg)

                    ' A bend counts if either adjoining end lies within 0.501t of the extreme
                    ' fibre distance hC.
                    If (j > 1 OrElse .Closed) AndAlso _
                        (hI < 0.501 * t OrElse hbIY < 0.501 * t) Then

                        Ru = .Element(j).Rad

                        wArc = Abs(.Element(j).Arc)

                        wAngCW = (Ru + t / 2) * t * wArc

                        wFy = Fyh

                        If wArc >= 1.0471975511965976 AndAlso Ru <= 7 * t Then

                            If Ru > t Then
                                wFy = Ruk * Fyh / (Ru / t) ^ Rob
                            Else
                                wFy = Ruk * Fyh
                            End If

                        End If

                        wA = wA + wAngCW

                        wAFy = wAFy + wAngCW * wFy

                    End If

                    hI = hC - Abs(havY + .Element(j).Y1 - Me.Prop.Ycg)

                    ' A flat counts toward wAs only when both of its own ends sit at the extreme
                    ' fibre.
                    If hbIY < 0.501 * t And hI < 0.501 * t Then
                        wAs = wAs + .Element(j).Wid * t
                    End If

                Next j

            End With

        Next i

        ' Raised values are computed only when at least one counted bend is above Fyh. Otherwise
        ' bending stays at Fyh.
        If wAFy > wA * Fyh Then

            ' Average over the counted bends and extreme-fibre flats. For example, a bend of 0.05
            ' at 80 and flats of 0.2 at 50 give C = 14/0.25 = 56.
            C = (wAFy + wAs * Fyh) / (wA + wAs)

            If C > Me.Material.Fu Then C = Me.Material.Fu 'otherwise in infinite loop

            ' The same DSM clamp as the axial case, using Mcrlxp for positive bending about x.
            If Me.DSM.UseDSM AndAlso Me.DSM.Mcrlxp > 0.0# Then

                Stress.Fyaxpf = CSng((0.776 ^ 2) * Me.DSM.Mcrlxp * Fyh)

                If Stress.Fyaxpf < Fyh Then Stress.Fyaxpf = Fyh

                If Stress.Fyaxpf > C Then Stress.Fyaxpf = C

                If CFS.SpecYear(Spec) < 2016 Then Stress.Fyaxpf = Fyh

                Stress.Fyaxpn = Stress.Fyaxpf

            Else 'the effective method

                'Full Stress

                FyhTry = Fyh

                ' Full search for positive bending about x: the moment is Sxt·FyhTry, with the
                ' same halving steps as the axial search.
                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    Call EffectiveProperties.EffProp(Me, 0.0, Me.Prop.Sxt * FyhTry, 0.0, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Stress.Fyaxpf = FyhTry

                        If Loop1 = 2 Then Exit For

                        FyhTry = FyhTry + FyhIncr

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

                'Net Stress

                FyhTry = Fyh

                ' The net search is not capped by the full result. It starts again over Fyh…C.
                FyhIncr = C - Fyh

                ' A trial passes only if both the full check at Sx·FyhTry and the net check at
                ' Sxn·FyhTry allow cold work. Failing either steps down.
                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    Call EffectiveProperties.EffProp(Me, 0.0, Me.Prop.Sx * FyhTry, 0.0, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Call EffectiveProperties.ResetProp(Me, False)

                        Call EffectiveProperties.EffProp(Me, 0.0, Me.Prop.Sxn * FyhTry, 0.0, False, Spec)

                        If PropEff.ColdWorkAllowed Then

                            Stress.Fyaxpn = FyhTry

                            If Loop1 = 2 Then Exit For

                            FyhTry = FyhTry + FyhIncr

                        Else

                            If Loop1 = 1 Then Exit For

                            FyhTry = FyhTry - FyhIncr

                        End If

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

            End If

            ' Negative bending reuses the same C and tally, with Mcrlxn for DSM.
            If Me.DSM.UseDSM AndAlso Me.DSM.Mcrlxn > 0.0# Then

                Stress.Fyaxnf = CSng((0.776 ^ 2) * Me.DSM.Mcrlxn * Fyh)

                If Stress.Fyaxnf < Fyh Then Stress.Fyaxnf = Fyh

                If Stress.Fyaxnf > C Then Stress.Fyaxnf = C

                If CFS.SpecYear(Spec) < 2016 Then Stress.Fyaxnf = Fyh

                Stress.Fyaxnn = Stress.Fyaxnf

            Else 'the effective method

                'Full Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    ' Negative moment uses the bottom modulus Sxb with a minus sign; the net loop
                    ' below uses −Sx and −Sxn.
                    Call EffectiveProperties.EffProp(Me, 0.0, -Me.Prop.Sxb * FyhTry, 0.0, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Stress.Fyaxnf = FyhTry

                        If Loop1 = 2 Then Exit For

                        FyhTry = FyhTry + FyhIncr

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

                'Net Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    Call EffectiveProperties.EffProp(Me, 0.0, -Me.Prop.Sx * FyhTry, 0.0, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Call EffectiveProperties.ResetProp(Me, False)

                        Call EffectiveProperties.EffProp(Me, 0.0, -Me.Prop.Sxn * FyhTry, 0.0, False, Spec)

                        If PropEff.ColdWorkAllowed Then

                            Stress.Fyaxnn = FyhTry

                            If Loop1 = 2 Then Exit For

                            FyhTry = FyhTry + FyhIncr

                        Else

                            If Loop1 = 1 Then Exit For

                            FyhTry = FyhTry - FyhIncr

                        End If

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

            End If

        End If

        'XX moments

        wA = 0.0#

        ' Bending about y: the same tally, using X distances to the left/right extremes.
        wAFy = 0.0#

        wAs = 0.0#

        Dim havX As Single
        Dim hL As Single
        Dim hR As Single
        Dim wp As Single

        ' wp is the larger distance from the gross centroid to Xmin or Xmax.
        If Me.Xmax - Me.Prop.Xcg > Me.Prop.Xcg - Me.Xmin Then
            wp = Me.Xmax - Me.Prop.Xcg
        Else
            wp = Me.Prop.Xcg - Me.Xmin
        End If

        For i = 1 To Me.nPart

            With Me.Part(i)

                t = .Thickness

                havX = .XPosition - .Xcg

                ' hL plays the role of hI above: the end of the previous element, starting from
                ' the last element's X1.
                hL = wp - Abs(havX + .Element(.nElem).X1 - Me.Prop.Xcg)

                For j = 1 To .nElem

                    hR = wp - Abs(havX + .Element(j).X0 - Me.Prop.Xcg)

                    If (j > 1 OrElse .Closed) AndAlso
                       (hL < 0.501 * t OrElse hR < 0.501 * t) Then

                        Ru = .Element(j).Rad

                        wArc1 = Abs(.Element(j).Arc)

                        wAngCW = (Ru + t / 2) * t * wArc1

                        wFy = Fyh

                        If wArc1 >= 1.0471975511965976 And Ru <= 7 * t Then

                            If Ru > t Then
                                wFy = Ruk * Fyh / (Ru / t) ^ Rob
                            Else
                                wFy = Ruk * Fyh
                            End If

                        End If

                        wA = wA + wAngCW

                        wAFy = wAFy + wAngCW * wFy

                    End If

                    hL = wp - Abs(havX + .Element(j).X1 - Me.Prop.Xcg)

                    If hR < 0.501 * t And hL < 0.501 * t Then
                        wAs = wAs + .Element(j).Wid * t
                    End If

                Next j

            End With

        Next i

        ' As for x bending, raised values are computed only when a counted bend is above Fyh, and
        ' the same C serves both signs.
        If wAFy > wA * Fyh Then

            C = (wAFy + wAs * Fyh) / (wA + wAs)

            If C > Me.Material.Fu Then C = Me.Material.Fu 'otherwise in infinite loop

            If Me.DSM.UseDSM AndAlso Me.DSM.Mcrlyp > 0.0# Then

                Stress.Fyaypf = CSng((0.776 ^ 2) * Me.DSM.Mcrlyp * Fyh)

                If Stress.Fyaypf < Fyh Then Stress.Fyaypf = Fyh

                If Stress.Fyaypf > C Then Stress.Fyaypf = C

                If CFS.SpecYear(Spec) < 2016 Then Stress.Fyaypf = Fyh

                Stress.Fyaypn = Stress.Fyaypf

            Else 'the effective method

                'Full Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    ' Positive bending about y uses the right-side modulus Syr. The net loop below
                    ' checks both Sy and Syn.
                    Call EffectiveProperties.EffProp(Me, 0.0, 0.0, Me.Prop.Syr * FyhTry, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Stress.Fyaypf = FyhTry

                        If Loop1 = 2 Then Exit For

                        FyhTry = FyhTry + FyhIncr

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

                'Net Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    Call EffectiveProperties.EffProp(Me, 0.0, 0.0, Me.Prop.Sy * FyhTry, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Call EffectiveProperties.ResetProp(Me, False)

                        Call EffectiveProperties.EffProp(Me, 0.0, 0.0, Me.Prop.Syn * FyhTry, False, Spec)

                        If PropEff.ColdWorkAllowed Then

                            Stress.Fyaypn = FyhTry

                            If Loop1 = 2 Then Exit For

                            FyhTry = FyhTry + FyhIncr

                        Else

                            If Loop1 = 1 Then Exit For

                            FyhTry = FyhTry - FyhIncr

                        End If

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

            End If

            If Me.DSM.UseDSM AndAlso Me.DSM.Mcrlyn > 0.0# Then

                Stress.Fyaynf = CSng((0.776 ^ 2) * Me.DSM.Mcrlyn * Fyh)

                If Stress.Fyaynf < Fyh Then Stress.Fyaynf = Fyh

                If Stress.Fyaynf > C Then Stress.Fyaynf = C

                If CFS.SpecYear(Spec) < 2016 Then Stress.Fyaynf = Fyh

                Stress.Fyaynn = Stress.Fyaynf

            Else 'the effective method

                'Full Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    ' Negative bending about y uses −Syl; the net loop uses −Sy and −Syn.
                    Call EffectiveProperties.EffProp(Me, 0.0, 0.0, -Me.Prop.Syl * FyhTry, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Stress.Fyaynf = FyhTry

                        If Loop1 = 2 Then Exit For

                        FyhTry = FyhTry + FyhIncr

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

                'Net Stress

                FyhTry = Fyh

                FyhIncr = C - Fyh

                For Loop1 = 1 To 10

                    Call EffectiveProperties.ResetProp(Me, True)

                    Call EffectiveProperties.EffProp(Me, 0.0, 0.0, -Me.Prop.Sy * FyhTry, True, Spec)

                    If PropEff.ColdWorkAllowed Then

                        Call EffectiveProperties.ResetProp(Me, False)

                        Call EffectiveProperties.EffProp(Me, 0.0, 0.0, -Me.Prop.Syn * FyhTry, False, Spec)

                        If PropEff.ColdWorkAllowed Then

                            Stress.Fyaynn = FyhTry

                            If Loop1 = 2 Then Exit For

                            FyhTry = FyhTry + FyhIncr

                        Else

                            If Loop1 = 1 Then Exit For

                            FyhTry = FyhTry - FyhIncr

                        End If

                    Else

                        If Loop1 = 1 Then Exit For

                        FyhTry = FyhTry - FyhIncr

                    End If

                    FyhIncr = FyhIncr / 2

                Next Loop1

            End If

        End If

    End Sub

End Class
End Namespace
