' Holds one cross section made of parts and their elements, along with file details, material,
' manual overrides, view state and the computed property sets. Initialize resets the object to an
' empty state: the Part array has slots 0 and 1 but nPart is 0, and every loop here runs from 1 to
' nPart. Clone gives the copy its own Material, Part array and dimension point arrays. SaveAsDXF
' and CalcProperties both call Extents before they use Xmin..Ymax. CalcProperties checks the
' input, has each part compute its own properties, then combines them into gross and net section
' values.
Namespace CFS
Partial Friend Class Section

    Public Filename As String
    Public RevDate As Date
    Public RevBy As String
    Public Description As String
    Public Project As String
    ''' <summary>
    ''' Initialize sets this to -1.
    ''' </summary>
    Public AppVer As Short
    Public Material As MaterialType
    Public MaterialIndex As Short
    Public ColdWork As Boolean 'Uses ColdWork of Forming
    Public JOverride As Single  'Manual override of J (any units)
    Public CwOverride As Single 'Manual override of Cw (any units)
    Public ConnSpacing As Single 'longitudinal spacing of connections
    Public NetRatio As Single 'net area ratio to total area
    Public GeomChange As Boolean 'Flag indicating that the section geometry changed, so m and Cw overrides are not valid at start of SolveSection
    Public GeomChangeDSM As Boolean 'Flag indicating that the section geometry changed, so DSM values are not valid at start of SolveSection
    Public Saved As Boolean 'True if file is saved
    ''' <summary>
    ''' Slot 0 is allocated but never read by the loops in this class, which run from 1 to nPart.
    ''' </summary>
    Public Part() As Part
    ''' <summary>
    ''' After Initialize this is 1 while nPart is 0, so it points at the slot that will hold the
    ''' first part.
    ''' </summary>
    Public iPart As Byte 'Index to current part
    Public nPart As Byte 'Number of parts in cross section
    ''' <summary>
    ''' Refreshed by Extents; SaveAsDXF uses these four values as the drawing bounds, and
    ''' CalcProperties uses them as the outer fibres for the section moduli.
    ''' </summary>
    Public Xmin As Single
    Public Xmax As Single
    Public Ymin As Single
    Public Ymax As Single
    Public Xmine As Single
    Public Xmaxe As Single
    Public Ymine As Single
    Public Ymaxe As Single
    Public Report As String 'Filename of fort.8 file
    Public DSM As DSMType 'Direct Strength parameters
    Public Prop As PropertiesType 'Section properties
    Public PropEff As EffectivePropertiesType 'Effective section properties
    Public Stress As StressType 'Stress
    Public Strength As StrengthType 'Strength
    Public SctProp As Boolean 'flag for available section properties
    Public Zoom As Short 'Zoom level (nonzero: #steps in or out, 0: all)
    Public ZoomX As Single 'Fraction for screen width point to center zoom
    Public ZoomY As Single 'Fraction for screen height point to center zoom
    Public ExtXmin As Single
    Public ExtXmax As Single
    Public ExtYmin As Single
    Public ExtYmax As Single
    ''' <summary>
    ''' New sizes both arrays with ReDim (2), which gives three entries, indices 0 to 2.
    ''' </summary>
    Public XPt() As Single 'begin and end point of dimension line
    Public YPt() As Single 'begin and end point of dimension line
    Public iPt As Byte
    Private strTraceDB As String

    Public Sub New()
        ' The point arrays are sized here and not in Initialize, so calling Initialize again
        ' leaves them as they are.
        ReDim XPt(2)
        ReDim YPt(2)
        Initialize()
    End Sub

    ''' <summary>
    ''' Resets every field to its default state; nothing else is cleared first. The material is a
    ''' Clone of the global selection Materials(iMaterial), or of MaterialDefault when iMaterial is
    ''' 0 or less. MaterialIndex records iMaterial, and CheckBasicSection treats an index of 0 as a
    ''' custom material.
    ''' </summary>
    Public Sub Initialize()
        Filename = String.Empty
        RevDate = Now
        RevBy = User.Name
        Description = String.Empty
        Project = String.Empty
        AppVer = -1
        MaterialIndex = iMaterial
        If iMaterial > 0 Then
            Material = Materials(iMaterial).Clone()
        Else
            Material = MaterialDefault.Clone()
        End If
        ColdWork = blnColdWork
        JOverride = 0
        CwOverride = 0
        ConnSpacing = 0.0
        NetRatio = 0.1
        GeomChange = False
        GeomChangeDSM = False
        Saved = False
        ' Two fresh Part objects are created, but with nPart = 0 the section counts as having no
        ' parts until nPart is raised.
        ReDim Part(1)
        Part(0) = New Part()
        Part(1) = New Part()
        iPart = 1
        nPart = 0
        Xmin = 0
        Xmax = 0
        Ymin = 0
        Ymax = 0
        SctProp = False
        Zoom = 1
        ZoomX = 0.5
        ZoomY = 0.5
        ExtXmin = 0
        ExtXmax = 0
        ExtYmin = 0
        ExtYmax = 0
        DSM = New DSMType
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies only references for reference-type fields. Without the steps below,
    ''' the copy would share Material, the Part array and XPt/YPt with this instance, so editing one
    ''' section would change the other.
    ''' </summary>
    Public Function Clone() As Section
        Dim NewObj As Section = CType(Me.MemberwiseClone, Section)
        NewObj.Material = Material.Clone
        If Not IsNothing(Part) Then
            ' The new array keeps the same upper bound. Slots that are Nothing in the source stay
            ' Nothing in the copy.
            ReDim NewObj.Part(UBound(Part))
            For i As Integer = LBound(Part) To UBound(Part) 'Clone each Part
                If Not IsNothing(Part(i)) Then NewObj.Part(i) = Part(i).Clone
            Next
        End If
        NewObj.XPt = CType(XPt.Clone(), Single())
        NewObj.YPt = CType(YPt.Clone(), Single())
        Return NewObj
    End Function

    ''' <summary>
    ''' Reads one DXF group from a file opened for line input. The first line is the group code, and
    ''' Val turns text that is not numeric into 0. The second line is the value, returned as text
    ''' and also as a number. dblValue is 0 whenever the trimmed value is not numeric.
    ''' </summary>
    Private Sub ImportDXFData(ByVal hFile As Integer, ByRef strCode As String, ByRef intCode As Short,
                              ByRef strValue As String, ByRef dblValue As Double)
        strCode = LineInput(hFile)
        intCode = CShort(Val(Trim(strCode)))
        strValue = LineInput(hFile)
        If IsNumeric(Trim(strValue)) Then
            dblValue = Val(Trim(strValue))
        Else
            dblValue = 0
        End If
    End Sub

    ''' <summary>
    ''' Writes the outline of every part as DXF lines and arcs, and returns True only when DXFClose
    ''' is reached. On any exception it appends Err.Description to strMsg, which is not cleared
    ''' first, closes the handle and returns False.
    ''' </summary>
    Public Function SaveAsDXF(ByVal strFileName As String, ByVal Mult As Single, ByRef strMsg As String) As Boolean

        Dim hDXF As Integer
        Try
            SaveAsDXF = False
            hDXF = FreeFile()
            ' Extents must run before the bounds are read below, so the drawing limits match the
            ' current geometry.
            Extents()
            Dim strLayer As String, intColor As Short, strName As String
            Dim Thick As Single, X0 As Single, Xc As Single, X1 As Single
            Dim Y0 As Single, Yc As Single, Y1 As Single, dX As Single, dY As Single
            ' This local iPart hides the class field, so exporting does not move the current-part
            ' index.
            Dim iPart As Short, iElem As Short, Ang As Single, BCRad As Single, SAng As Single, EAng As Single
            Dim pnt1 As DXF.Point2D, pnt2 As DXF.Point2D
            pnt1.X = Xmin : pnt1.Y = Ymin : pnt2.X = Xmax : pnt2.Y = Ymax
            DXFOpen(hDXF, strFileName, pnt1, pnt2, Mult)
            strLayer = "0" : intColor = 0 : strName = String.Empty
            With Me
                For iPart = 1 To .nPart
                    Thick = .Part(iPart).Thickness
                    ' Every element coordinate of the part is shifted by XPosition − Xcg (and
                    ' YPosition − Ycg) to place it in section coordinates.
                    Xc = .Part(iPart).XPosition - .Part(iPart).Xcg
                    Yc = .Part(iPart).YPosition - .Part(iPart).Ycg
                    If .Part(iPart).nElem > 0 Then
                        With .Part(iPart)
                            ' Ang starts as the direction of the last element. For a closed part,
                            ' the corner before element 1 then turns from the last element's
                            ' direction.
                            Ang = .Element(.nElem).Ang
                            For iElem = 1 To .nElem
                                ' A corner arc belongs to the start of each element. The first
                                ' element of an open part has no corner before it.
                                If iElem > 1 Or .Closed Then
                                    pnt1.X = Xc + .Element(iElem).Xac
                                    pnt1.Y = Yc + .Element(iElem).Yac
                                    BCRad = .Element(iElem).Arc
                                    If BCRad <> 0.0# Then
                                        Dim RCrv As Single = .Element(iElem).Rad
                                        ' The arc is centred at Xac/Yac. BCRad is a signed turn
                                        ' angle. Example: previous Ang = 0 and BCRad = π/2 give
                                        ' SAng = −π/2 and EAng = 0. With BCRad = −π/2 the values
                                        ' are π/2 and 0, and the swap makes them 0 to π/2, so the
                                        ' arc always runs from the smaller to the larger angle.
                                        SAng = Ang - Math.Sign(BCRad) * Math.PI / 2
                                        EAng = SAng + BCRad
                                        If BCRad < 0.0# Then Swap(SAng, EAng)
                                        ' Arcs are drawn at radius Rad and Rad + Thick, the two
                                        ' faces of the bend. A zero inner radius gives a sharp
                                        ' corner, so only the outer arc is written.
                                        If RCrv > 0.0# Then DXFArc(hDXF, strLayer, intColor, strName, pnt1, RCrv, SAng, EAng)
                                        RCrv = RCrv + Thick
                                        If RCrv > 0.0# Then DXFArc(hDXF, strLayer, intColor, strName, pnt1, RCrv, SAng, EAng)
                                    End If
                                End If
                                Ang = .Element(iElem).Ang
                                ' (dX, dY) is half the thickness, perpendicular to the element.
                                ' For Ang = 0, dX = 0 and dY = −Thick/2, so the two face lines
                                ' below are drawn at Y0 + Thick/2 and Y0 − Thick/2.
                                dX = Thick / 2 * Math.Sin(Ang)
                                dY = -Thick / 2 * Math.Cos(Ang)
                                X0 = Xc + .Element(iElem).X0
                                Y0 = Yc + .Element(iElem).Y0
                                X1 = Xc + .Element(iElem).X1
                                Y1 = Yc + .Element(iElem).Y1
                                pnt1.X = X0 - dX
                                pnt1.Y = Y0 - dY
                                ' The first element of an open part gets a line across its start.
                                ' Closed parts have no free ends.
                                If iElem = 1 And Not .Closed Then
                                    pnt2.X = X0 + dX
                                    pnt2.Y = Y0 + dY
                                    DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2)
                                End If
                                pnt2.X = X1 - dX
                                pnt2.Y = Y1 - dY
                                DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2)
                                pnt1.X = X0 + dX
                                pnt1.Y = Y0 + dY
                                pnt2.X = X1 + dX
                                pnt2.Y = Y1 + dY
                                DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2)
                                If iElem = .nElem And Not .Closed Then
                                    ' pnt2 still holds (X1 + dX, Y1 + dY) from the previous line,
                                    ' so this line joins the two face ends of the last element.
                                    pnt1.X = X1 - dX 'end cap
                                    pnt1.Y = Y1 - dY 'end cap
                                    DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2) 'end cap
                                End If
                                ' A hole is drawn as a line across the thickness at each end,
                                ' joined by a line through its centre.
                                If .Element(iElem).Hole > 0.0# Then
                                    X0 = Xc + .Element(iElem).Xh0
                                    Y0 = Yc + .Element(iElem).Yh0
                                    X1 = Xc + .Element(iElem).Xh1
                                    Y1 = Yc + .Element(iElem).Yh1
                                    pnt1.X = X0 - dX
                                    pnt1.Y = Y0 - dY
                                    pnt2.X = X0 + dX
                                    pnt2.Y = Y0 + dY
                                    DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2)
                                    pnt1.X = X0
                                    pnt1.Y = Y0
                                    pnt2.X = X1
                                    pnt2.Y = Y1
                                    DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2)
                                    pnt1.X = X1 - dX
                                    pnt1.Y = Y1 - dY
                                    pnt2.X = X1 + dX
                                    pnt2.Y = Y1 + dY
                                    DXFLine(hDXF, strLayer, intColor, strName, pnt1, pnt2)
                                End If
                            Next iElem
                        End With
                    End If
                Next iPart
            End With
            DXFClose(hDXF)
            SaveAsDXF = True
        Catch ex As Exception
            strMsg = strMsg + Err.Description + vbNewLine
            FileClose(hDXF)
        End Try

    End Function

    ''' <summary>
    ''' Returns 0 when the section uses no restricted feature. If it does, it returns intUnits when
    ''' CheckLicenseUnits(intUnits) succeeds; otherwise it shows the message and returns -1.
    ''' </summary>
    Public Function CheckBasicSection(ByVal intUnits As Short) As Short
        Dim strMsg As String = String.Empty
        If nPart > 1 Then
            strMsg = "This calculation requires a full CFS license for sections with more than 1 part."
        Else
            ' The If/Else chain keeps only the first matching section-level message. The loop over
            ' parts still runs afterwards and can replace it.
            If Material.N(2) > 0 Then
                strMsg = "This calculation requires a full CFS license for stainless steel sections."
            Else
                If MaterialIndex = 0 Then
                    strMsg = "This calculation requires a full CFS license for custom materials."
                Else
                    If ColdWork Then
                        strMsg = "This calculation requires a full CFS license to use strength increase from cold work of forming."
                    Else
                        If DSM.UseDSM Then strMsg = "This calculation requires a full CFS license to use the Direct Strength Method."
                    End If
                End If
            End If
        End If
        With Me
            For i As Short = 1 To .nPart
                ' A part that breaks an element-count limit ends the search at once. Otherwise its
                ' elements are checked for holes or a positive K.
                If .Part(i).Closed And .Part(i).nElem > 6 Then
                    strMsg = "This calculation requires a full CFS license for closed parts with more than 6 elements."
                    Exit For
                ElseIf Not .Part(i).Closed And .Part(i).nElem > 5 Then
                    strMsg = "This calculation requires a full CFS license for parts with more than 5 elements."
                    Exit For
                Else
                    With .Part(i)
                        For j As Short = 1 To .nElem
                            If .Element(j).Hole > 0 Then
                                strMsg = "This calculation requires a full CFS license for elements with holes."
                                ' This Exit For leaves only the element loop. The test after the
                                ' inner loop then ends the part loop.
                                Exit For
                            ElseIf .Element(j).K > 0 Then
                                strMsg = "This calculation requires a full CFS license for elements with k overrides."
                                Exit For
                            End If
                        Next
                    End With
                End If
                If Len(strMsg) > 0 Then Exit For
            Next
        End With
        If strMsg.Length = 0 Then
            CheckBasicSection = 0
        Else
            If CheckLicenseUnits(intUnits) Then
                CheckBasicSection = intUnits
            Else
                MsgBox(strMsg, MsgBoxStyle.Information)
                CheckBasicSection = -1
            End If
        End If
    End Function

    ''' <summary>
    ''' Clears strMsg and SctProp first, so an early exit leaves SctProp False. After success,
    ''' strMsg can still hold notes, so callers should check SctProp rather than whether strMsg is
    ''' empty. Validation runs in order: license, material, then geometry.
    ''' </summary>
    Public Sub CalcProperties(ByRef strMsg As String, Optional ByVal blnCheckLicense As Boolean = True) 'Calculate Section Properties         
        strMsg = String.Empty : SctProp = False
        If blnCheckLicense AndAlso Not CheckLicense(True) Then
            strMsg += "License is no longer available." + vbNewLine
            Exit Sub
        End If
        ' ------------------------------------------------------------------
        Dim iMatl As Short
        ' Rejects a yield strain above 0.01 for material indices 1 to 4. Example: Fy = 50 with Eo
        ' = 29500 passes, because 50 is less than 295.
        For iMatl = 1 To 4
            If Material.Fy(iMatl) > 0.01 * Material.Eo(iMatl) Then
                strMsg += "Yield strain exceeds 0.01." + vbNewLine
                Exit Sub
            End If
        Next iMatl
        If Material.N(2) > 0 And Material.Fy(5) > Material.FyMin Then
            strMsg += "Shear yield greater than tensile yield." + vbNewLine
            Exit Sub
        End If
        If ColdWork And Material.Fu > 2.5 * Material.Fy(2) Then
            strMsg += "Tensile Strength exceeds 2.5Fy." + vbNewLine
            Exit Sub
        End If
        If nPart = 0 Then
            strMsg += "Section has no parts." + vbNewLine
            Exit Sub
        End If
        Dim Eps As Single, P As Single, Pxp As Single, Pyp As Single, Pxm As Single, Pym As Single
        Dim Iyp As Single, Ixp As Single, Ixyp As Single, WxPc As Single, WyPc As Single
        Dim WxyPc As Single, WyxPc As Single, Avxp As Single, Avyp As Single, Ixcp As Single
        Dim Iycp As Single, Ixwp As Single, Iywp As Single, Cwp As Single, Jp As Single
        Dim pn As Single, Pxpn As Single, Pypn As Single, Iynp As Single, Ixnp As Single
        Dim Ixynp As Single, WxnPc As Single, WynPc As Single, WxynPc As Single
        Dim WyxnPc As Single, Ixcnp As Single, Iycnp As Single, Ixwnp As Single, Iywnp As Single
        Dim Cwnp As Single, Jnp As Single
        Dim W1 As Single, W2 As Single
        Dim i As Short, j As Short, k As Short
        For i = 1 To nPart
            If Part(i).nElem = 0 Then strMsg += Part(i).Name + " has no elements." + vbNewLine
            With Part(i)
                For j = 1 To .nElem
                    If .Element(j).Len = 0 Then strMsg += .Name + " element " + CStr(j) + " length is zero and should be removed." + vbNewLine
                    If .Element(j).Wid < 0 Then strMsg += .Name + " element " + CStr(j) + " is too short." + vbNewLine
                    ' Each element is compared with the next one. For the last element, an open
                    ' part stops here, while a closed part compares it with element 1.
                    If j = .nElem Then
                        If Not .Closed Then Exit For
                        k = 1
                    Else
                        k = j + 1
                    End If
                    ' The absolute angle difference is reduced by 2π once if it is larger. A
                    ' result within 0.0001 of π means the two elements double back on each other.
                    ' Example: angles 0 and 3.14159 are flagged.
                    Eps = Math.Abs(.Element(k).Ang - .Element(j).Ang)
                    If Eps > 2.0# * Math.PI Then Eps = Eps - 2 * Math.PI
                    If Math.Abs(Math.PI - Eps) < 0.0001F Then
                        strMsg += .Name + " elements " + CStr(j) + " and " + CStr(k) + " are in " +
                                "opposite directions." + vbNewLine
                    End If
                Next j
            End With
        Next i
        If Len(strMsg) > 0 Then Exit Sub
        Prop.FlatWidth = 0.0#
        For i = 1 To nPart
            With Part(i)
                ' Each part computes its own properties first. All sums below start at zero, the
                ' VB default for locals, and are taken about the section origin.
                .CalcProperties(True)
                Pxp = .XPosition : Pyp = .YPosition
                Prop.FlatWidth += .A / .Thickness
                P += .A : Pxm += .A * Pxp : Pym += .A * Pyp
                ' Parallel-axis shift to the origin: for example, Iyp adds A·x² + Iy for each
                ' part, with x the part's XPosition.
                Iyp += .A * Pxp * Pxp + .Iy : Ixp += .A * Pyp * Pyp + .Ix : Ixyp += .A * Pxp * Pyp + .Ixy
                ' Third-order integrals (∫x³, ∫y³, ∫xy², ∫yx²) are moved to the origin by binomial
                ' expansion. The expansion has no first-moment term, so each part's values are
                ' taken about its own centroid.
                WxPc += .SAX3 + 3 * .Iy * Pxp + .A * Pxp * Pxp * Pxp
                WyPc += .SAY3 + 3 * .Ix * Pyp + .A * Pyp * Pyp * Pyp
                WxyPc += .SAXY2 + .Ix * Pxp + 2 * .Ixy * Pyp + .A * Pxp * Pyp * Pyp
                WyxPc += .SAYX2 + .Iy * Pyp + 2 * .Ixy * Pxp + .A * Pyp * Pxp * Pxp
                Avxp += .Avx : Avyp += .Avy : Ixcp += .Ix : Iycp += .Iy
                ' The section shear centre is an Ix- (or Iy-) weighted average of the part shear
                ' centres. Cw and J are simply added over all parts.
                Ixwp += .Ix * (Pxp + .Xo) : Iywp += .Iy * (Pyp + .Yo) : Cwp += .Cw : Jp += .J
                ' The net-section sums use the part's net centroid, which sits Xcgn − Xcg away
                ' from its gross centroid.
                Pxp = .XPosition - .Xcg + .Xcgn : Pyp = .YPosition - .Ycg + .Ycgn
                pn += .An : Pxpn += .An * Pxp : Pypn += .An * Pyp
                Iynp += .An * Pxp * Pxp + .Iyn : Ixnp += .An * Pyp * Pyp + .Ixn
                Ixynp += .An * Pxp * Pyp + .Ixyn
                WxnPc += .SAX3n + 3 * .Iyn * Pxp + .An * Pxp * Pxp * Pxp
                WynPc += .SAY3n + 3 * .Ixn * Pyp + .An * Pyp * Pyp * Pyp
                WxynPc += .SAXY2n + .Ixn * Pxp + 2 * .Ixyn * Pyp + .An * Pxp * Pyp * Pyp
                WyxnPc += .SAYX2n + .Iyn * Pyp + 2 * .Ixyn * Pxp + .An * Pyp * Pxp * Pxp
                Ixcnp += .Ixn : Iycnp += .Iyn : Ixwnp += .Ixn * (Pxp + .Xon)
                Iywnp += .Iyn * (Pyp + .Yon) : Cwnp += .Cwn : Jnp += .Jn
            End With
        Next i
        With Me.Prop
            ' The sums are moved from the origin back to the section centroid. For example, Ix =
            ' Σ(A·y² + Ix) − A·Ycg².
            .A = P : .Xcg = Pxm / P : .Ycg = Pym / P
            .Ix = Ixp - P * .Ycg * .Ycg : .Iy = Iyp - P * .Xcg * .Xcg
            .Ixy = Ixyp - P * .Ycg * .Xcg : .Xo = Ixwp / Ixcp - .Xcg
            .Yo = Iywp / Iycp - .Ycg
            .Ic = .Ix + .Iy : .Io = .Ic + P * (.Xo * .Xo + .Yo * .Yo)
            ' The cubic sums are likewise moved from the origin to the centroid before jx and jy
            ' are formed. Both divide by Ix·Iy − Ixy².
            WxPc = WxPc - 3 * .Iy * .Xcg - P * .Xcg * .Xcg * .Xcg
            WyPc = WyPc - 3 * .Ix * .Ycg - P * .Ycg * .Ycg * .Ycg
            WxyPc = WxyPc - .Ix * .Xcg - 2 * .Ixy * .Ycg - P * .Xcg * .Ycg * .Ycg
            WyxPc = WyxPc - .Iy * .Ycg - 2 * .Ixy * .Xcg - P * .Ycg * .Xcg * .Xcg
            W1 = WyPc + WyxPc : W2 = WxPc + WxyPc
            .jy = 0.5# * (W1 * .Iy - W2 * .Ixy) / (.Ix * .Iy - .Ixy * .Ixy) - .Yo
            .jx = 0.5# * (W2 * .Ix - W1 * .Ixy) / (.Ix * .Iy - .Ixy * .Ixy) - .Xo
            .Cw = Cwp : .J = Jp
            ' A positive Cw override replaces the computed value. The J override applies only when
            ' it is larger: computed J = 0.002 with JOverride = 0.001 keeps 0.002.
            If CwOverride > 0 Then .Cw = CwOverride
            If JOverride > .J Then .J = JOverride
            ' I1 is the larger principal moment, and I2 follows from the fact that I1 + I2 = Ix +
            ' Iy.
            .I1 = (.Ix + .Iy) / 2 + Math.Sqrt((.Iy - .Ix) ^ 2 / 4 + .Ixy ^ 2)
            .I2 = .Ix + .Iy - .I1
            ' When Ix and Iy are nearly equal the tangent form is ill-conditioned. The angle is
            ' then 0 if Ixy is negligible, or ±π/4 with the opposite sign of Ixy.
            If Math.Abs(.Ix / .Iy - 1) < 0.0001F Then
                If Math.Abs(.Ixy / .Io) < 0.0001F Then
                    .Alpha = 0
                Else
                    .Alpha = -Math.Sign(.Ixy) * Math.PI / 4
                End If
            Else
                ' The result ends up in (−π/2, π/2]. Example: Ix = 1, Iy = 2, Ixy = 0 gives 0,
                ' then π/2 because Ix < Iy, and π/2 is kept.
                .Alpha = Math.Atan(2 * .Ixy / (.Iy - .Ix)) / 2.0#
                If .Ix < .Iy Then .Alpha = .Alpha + Math.PI / 2
                If .Alpha > Math.PI / 2 Then .Alpha = .Alpha - Math.PI
            End If
            If Math.Abs(.Alpha) < 0.000001 Then .Alpha = 0
            ' Extents is refreshed so the moduli use the current outer fibres. Sx and Sy keep the
            ' smaller of each pair of values.
            Extents() : .Sxt = .Ix / (Ymax - .Ycg) : .Sxb = .Ix / (.Ycg - Ymin)
            If .Sxt < .Sxb Then .Sx = .Sxt Else .Sx = .Sxb
            .Syl = .Iy / (.Xcg - Xmin) : .Syr = .Iy / (Xmax - .Xcg)
            If .Syl < .Syr Then .Sy = .Syl Else .Sy = .Syr
            .Rx = Math.Sqrt(.Ix / .A) : .Ry = Math.Sqrt(.Iy / .A) : .R1 = Math.Sqrt(.I1 / .A)
            .R2 = Math.Sqrt(.I2 / .A) : .Rc = Math.Sqrt(.Ic / .A) : .Ro = Math.Sqrt(.Io / .A)
            ' Symmetry is a bit set. Bit 1 means Io is within 5% of Ic (shear centre near the
            ' centroid), and bit 2 means Ixy is under 5% of Ic, so both together give 3.
            .Symmetry = 0 : If (.Io - .Ic) / .Ic < 0.05 Then .Symmetry = 1
            If Math.Abs(.Ixy) / .Ic < 0.05 Then .Symmetry = .Symmetry Or 2
            .Weight = .A * 3.4 / 12000.0#
            ' The net section repeats the gross steps with the net sums. Its moduli reuse the
            ' gross extents Xmin..Ymax.
            .An = pn : .Xcgn = Pxpn / pn : .Ycgn = Pypn / pn
            .Ixn = Ixnp - pn * .Ycgn * .Ycgn : .Iyn = Iynp - pn * .Xcgn * .Xcgn
            .Ixyn = Ixynp - pn * .Xcgn * .Ycgn : .Xon = Ixwnp / Ixcnp - .Xcgn
            .Yon = Iywnp / Iycnp - .Ycgn
            .Icn = .Ixn + .Iyn
            .Ion = .Icn + .An * (.Xon * .Xon + .Yon * .Yon)
            WxnPc = WxnPc - 3 * .Iyn * .Xcgn - pn * .Xcgn * .Xcgn * .Xcgn
            WynPc = WynPc - 3 * .Ixn * .Ycgn - pn * .Ycgn * .Ycgn * .Ycgn
            WxynPc = WxynPc - .Ixn * .Xcgn - 2 * .Ixyn * .Ycgn - pn * .Xcgn * .Ycgn * .Ycgn
            WyxnPc = WyxnPc - .Iyn * .Ycgn - 2 * .Ixyn * .Xcgn - pn * .Ycgn * .Xcgn * .Xcgn
            W1 = WynPc + WyxnPc : W2 = WxnPc + WxynPc
            .jyn = 0.5# * (W1 * .Iyn - W2 * .Ixyn) / (.Ixn * .Iyn - .Ixyn * .Ixyn) - .Yon
            .jxn = 0.5# * (W2 * .Ixn - W1 * .Ixyn) / (.Ixn * .Iyn - .Ixyn * .Ixyn) - .Xon
            .Cwn = Cwnp : .Jn = Jnp
            If CwOverride > 0 Then .Cwn = CwOverride
            If JOverride > .Jn Then .Jn = JOverride
            ' Same principal-angle logic as Alpha, applied to the net values.
            If Math.Abs(.Ixn / .Iyn - 1) < 0.0001F Then
                If Math.Abs(.Ixyn / .Ion) < 0.0001F Then
                    .Alphan = 0
                Else
                    .Alphan = -Math.Sign(.Ixyn) * Math.PI / 4
                End If
            Else
                .Alphan = Math.Atan(2 * .Ixyn / (.Iyn - .Ixn)) / 2.0#
                If .Ixn < .Iyn Then .Alphan = .Alphan + Math.PI / 2
                If .Alphan > Math.PI / 2 Then .Alphan = .Alphan - Math.PI
            End If
            If Math.Abs(.Alphan) < 0.000001 Then .Alphan = 0
            .Sxtn = .Ixn / (Ymax - .Ycgn) : .Sxbn = .Ixn / (.Ycgn - Ymin)
            If .Sxtn < .Sxbn Then .Sxn = .Sxtn Else .Sxn = .Sxbn
            .Syln = .Iyn / (.Xcgn - Xmin)
            .Syrn = .Iyn / (Xmax - .Xcgn)
            If .Syln < .Syrn Then .Syn = .Syln Else .Syn = .Syrn
            .Rxn = Math.Sqrt(.Ixn / .An) : .Ryn = Math.Sqrt(.Iyn / .An)
            .Rcn = Math.Sqrt(.Icn / .An) : .Ron = Math.Sqrt(.Ion / .An)
            ' Shear areas are the part sums, except for a cylinder. There, with Rc = Ro the ratio
            ' is 0.75·2R²/3R² = 0.5, giving Avx = Avy = A/2.
            .Avx = Avxp : .Avy = Avyp
            If IsCylinder() Then
                Dim Thick As Single = Part(1).Thickness
                Dim RadC As Single = Part(1).Element(1).Rad
                Dim RadO As Single = RadC + Thick
                .Avx = .A * 0.75 * (RadO * RadO + RadC * RadC) / (RadO * RadO + RadO * RadC + RadC * RadC)
                .Avy = .Avx
            End If
            ' From here on, anything added to strMsg is only a note; the properties are already
            ' valid.
            SctProp = True
            ' The note appears only when an override exists. The flag is cleared once the note is
            ' issued, so it is shown once per geometry change.
            If GeomChange And (CwOverride > 0 Or JOverride > 0) Then
                strMsg += "Note: the section geometry changed since Cw and J override values were entered." + vbNewLine +
                            "Make sure that the override values are still valid." + vbNewLine
                GeomChange = False
            End If
            ' This note requires DSM to be in use with at least one value that is not zero. Its
            ' flag is cleared in the same way.
            If GeomChangeDSM And DSM.UseDSM And Not DSM.IsAllZero() Then
                strMsg += "Note: the section geometry changed since Direct Strength values were entered." +
                " Make sure the Direct Strength values are still valid." + vbNewLine
                GeomChangeDSM = False
            End If

        End With
    End Sub

End Class
End Namespace
