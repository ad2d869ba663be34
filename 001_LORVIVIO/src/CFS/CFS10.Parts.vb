' Checks a cross-section's geometry against width-to-thickness, corner radius and edge-stiffener
' limits chosen by spec year, DSM use and a fatigue setting. Every element of every part gets its
' end stresses from P/A + Mx·y/Ix + My·x/Iy. The signs of those stresses and the element's place
' in the part pick which limit applies. Each breach clears the result and adds a message to
' Strength.Msg, unless that text is already there.
Namespace CFS
Partial Friend Class Section

    Public Function CheckLimits(ByVal Spec As Short,
                                ByVal blnDSM As Boolean,
                                ByVal P As Single,
                                ByVal Mx As Single,
                                ByVal My As Single
                               ) As Boolean

        Dim s As String, t As String
        Dim twb As Single, r_t As Single
        Dim x0 As Single, y0 As Single, x1 As Single, y1 As Single
        Dim xa As Single, xb As Single, dx As Single
        Dim ya As Single, yb As Single, dy As Single
        Dim r_bo As Single
        Dim f0 As Single, f1 As Single, f2 As Single, bo As Single
        Dim imax As Single
        Dim e As Integer, i As Integer
        Dim c As Boolean = True

        'AISI S100-12 Appendix A
        'AISI S100-16 Specification

        If blnDSM Then
            ' With DSM, a section that is not prequalified, or any spec before 2016, returns the
            ' prequalification flag without geometric checks.
            c = DSM.PreQualified
            If SpecYear(Spec) < 2016 Or Not c Then
                Return c
            End If
        End If

        ' A nonzero Material.N(2) counts as fatigue: it removes the R/t and do/bo limits and
        ' selects the fatigue ratio limits below.
        Dim blnFat As Boolean = Material.N(2) > 0.0!

        Dim rMax As Single = IIf(blnFat, Single.MaxValue, IIf(blnDSM, 20, 10))
        Dim boMax As Single = IIf(blnFat Or SpecYear(Spec) < 2016, Single.MaxValue, IIf(blnDSM, 0.7, 0.7))

        'axial load
        For e = 1 To Me.nPart
            With Me.Part(e)
                twb = Me.Part(e).Thickness
                xa = Me.Part(e).XPosition - .Xcg
                ya = Me.Part(e).YPosition - .Ycg
                x0 = xa + .Element(.nElem).X1
                y0 = ya + .Element(.nElem).Y1
                f0 = P / Prop.A + Mx * y0 / Prop.Ix + My * x0 / Prop.Iy
                For i = 1 To .nElem
                    r_t = .Element(i).Wid / twb
                    r_bo = .Element(i).Rad / twb
                    x1 = xa + .Element(i).X0
                    y1 = ya + .Element(i).Y0
                    f1 = P / Prop.A + Mx * y1 / Prop.Ix + My * x1 / Prop.Iy
                    'Axial Limits DSM S4.1.4(c)
                    If i > 1 Or .Closed Then
                        ' The corner before element i is checked only when both stresses around it
                        ' are positive: the previous end f0 and this start f1. In open parts,
                        ' element 1 is skipped because no corner comes before it. In closed parts,
                        ' f0 starts at the last element's end, so the first corner is checked
                        ' against the end where the part closes.
                        If f0 > 0 And f1 > 0 And r_bo > rMax Then
                            c = False
                            t = "R/t exceeds " & rMax & "."
                            If InStr(Strength.Msg, t) = 0 Then Strength.Msg &= t & vbCrLf
                        End If
                    End If
                    xb = xa + .Element(i).X1
                    yb = ya + .Element(i).Y1
                    ' f0 moves to this element's end, which is used for the classification below
                    ' and for the next element's corner check.
                    f0 = P / Prop.A + Mx * yb / Prop.Ix + My * xb / Prop.Iy
                    imax = Single.MaxValue
                    s = "w/t"
                    ' Outside DSM, an element with intermediate stiffeners fails on any positive
                    ' end stress, and no message is added.
                    If Not blnDSM And .Element(i).K > 0.0! Then
                        'Intermediate Stiffeners AISI S100-16 Sec. E4.2
                        If f1 > 0 Or f0 > 0 Then
                            c = False
                        End If
                    ElseIf f1 > 0 And f0 > 0 And Not .Closed And
                                     (i = 1 Or i = .nElem) Then
                        'Edge Stiffeners 
                        imax = IIf(blnFat, 50, IIf(blnDSM, 60, 60))
                        s = "d/t"
                    ElseIf f1 > 0 And f0 > 0 And Not .Closed And
                           (i = 2 Or i = .nElem - 1) And .nElem >= 4 Then
                        'Flanges C3.2.1
                        imax = IIf(blnFat, 50, IIf(blnDSM, 160, 90))
                        s = "b/t"
                        If r_t > 20 Then
                            'Flange Edge Stiffener?
                            dx = (.Element(i).Rad + twb) * Math.Tan(Math.Abs(.Element(i).Arc) / 2)
                            ' dx and dy add the corner extension at each flange end, which is
                            ' (radius + thickness) × tan(half arc). f2 is the lip's flat width
                            ' plus its shared extension, so f2/bo compares the lip to the flange.
                            dy = (.Element(i + 1).Rad + twb) * Math.Tan(Math.Abs(.Element(i + 1).Arc) / 2)
                            bo = .Element(i).Wid + dx + dy
                            If i = 2 Then f2 = .Element(i - 1).Wid + dx
                            If i > 2 Then f2 = .Element(i + 1).Wid + dy
                            If f2 / bo > boMax Then
                                c = False
                                t = .Name & " element " & i & " do/bo exceeds " & boMax & "."
                                If InStr(Strength.Msg, t) = 0 Then Strength.Msg &= t & vbCrLf
                            End If
                        End If
                    ElseIf f1 > 0 And f0 > 0 Then
                        'Webs
                        imax = IIf(blnFat, 400, IIf(blnDSM, 500, 500))
                    ElseIf f1 * f0 < 0 Then
                        'mixed
                        imax = IIf(blnFat, 200, IIf(blnDSM, 300, 200))
                        s = "h/t"
                    End If
                    ' An element that matches no case, such as one with both ends non-positive,
                    ' keeps imax at Single.MaxValue and passes. Example: a non-DSM flange 30 wide
                    ' and 0.5 thick gives b/t 60, which is under 90.
                    If r_t > imax Then
                        c = False
                        t = .Name & " element " & i & " " & s & " exceeds " & imax & "."
                        If InStr(Strength.Msg, t) = 0 Then Strength.Msg &= t & vbCrLf
                    End If
                Next
            End With
        Next

        ' True only if no limit was breached.
        Return c

    End Function

End Class
End Namespace
