Namespace CFS
''' <summary>
''' One part of a section: a chain of elements of one thickness. Elements are 1-based; Element(0)
''' is unused. Geometry sets the element coordinates and the extents, CalcProperties the
''' thin-walled properties about the part's own centroid (n suffix = net of holes).
''' </summary>
Friend Class Part
    Public Const MAXELEM As Short = 255 'nElem is a Byte
    'inputs
    Public Name As String
    Public Element() As Element
    Public nElem As Byte
    Public Closed As Boolean
    Public Centerline As Boolean 'element lengths are centerline dimensions
    Public Thickness As Single
    Public DefRad As Single 'default inside radius
    Public XPosition As Single 'section coordinates of the part centroid
    Public YPosition As Single
    Public iXPosition As Byte '0/1/2 = align left / centre / right
    Public iYPosition As Byte '0/1/2 = align bottom / centre / top
    'extents from the centroid, set by Geometry
    Public Xleft, Xright, Ytop, Ybottom As Single
    Public Xlefte, Xrighte, Ytope, Ybottome As Single
    'properties, set by CalcProperties
    Public A, An, Avx, Avy As Single
    Public Xcg, Ycg, Xcgn, Ycgn As Single
    Public Ix, Iy, Ixy, Ixn, Iyn, Ixyn As Single
    Public Xo, Yo, Xon, Yon As Single
    Public Cw, Cwn, J, Jn As Single
    Public SAX3, SAY3, SAXY2, SAYX2 As Single
    Public SAX3n, SAY3n, SAXY2n, SAYX2n As Single

    Public Sub New()
        Name = String.Empty
        ReDim Element(MAXELEM)
    End Sub

    ''' <summary>
    ''' Copy of the part; Element() is copied too, so editing the clone's elements leaves this part
    ''' alone.
    ''' </summary>
    Public Function Clone() As Part
        Dim NewObj As Part = CType(Me.MemberwiseClone, Part)
        NewObj.Element = CType(Element.Clone(), Element())
        Return NewObj
    End Function

    ''' <summary>
    ''' Lays out the part from its element inputs. Len is the outside dimension of the element
    ''' (to the intersections of the faces on the outer side of its corners), or its centerline
    ''' dimension when Centerline is set; Ang is its direction; Rad is the inside radius of the
    ''' corner before it. Element coordinates are on the centerline, in the part's own frame with
    ''' the first corner point at the origin: X0,Y0 to X1,Y1 is the flat, Wid its width, Arc the
    ''' signed sweep of the corner before it (0 for the first element of an open part) and
    ''' Xac,Yac that corner's centre. A hole of length Hole is centred on the flat, moved Dist
    ''' along it; Xh0..Yh1 are its ends. The extents are measured from the centroid: Xleft..Ytop
    ''' to the outer faces, Xlefte..Ytope to the centerline. A part aligned left/right
    ''' (iXPosition 0/2) or bottom/top (iYPosition 0/2) keeps that edge where it was when its
    ''' extents change. blnFlag is True and strMsg empty when the input is valid.
    ''' </summary>
    Public Sub Geometry(ByRef blnFlag As Boolean, ByRef strMsg As String)
        Dim t As Double = Thickness, n As Integer = nElem, i As Integer, k As Integer
        Dim Tn(n + 1) As Double 'tangent length of the corner before element i, on the centerline
        Dim Ot(n + 1) As Double 'outside dimension less centerline dimension at that corner
        Dim X, Y, Lc, c, s, r As Double, Perim As Double
        strMsg = String.Empty : blnFlag = False
        If n = 0 Then strMsg += Name + " has no elements." + vbNewLine
        If t <= 0 Then strMsg += Name + " thickness must be greater than zero." + vbNewLine
        If Len(strMsg) > 0 Then Exit Sub
        For i = 1 To n
            With Element(i)
                If .Rad < 0 Then strMsg += Name + " element " + CStr(i) + " radius is negative." + vbNewLine
                If i > 1 Or Closed Then
                    .Arc = CSng(Sweep(.Ang - Element(If(i = 1, n, i - 1)).Ang))
                Else
                    .Arc = 0
                End If
                Tn(i) = (.Rad + t / 2) * Math.Tan(Math.Abs(.Arc) / 2)
                Ot(i) = t / 2 * Math.Tan(Math.Abs(.Arc) / 2)
            End With
        Next
        If Closed Then Tn(n + 1) = Tn(1) : Ot(n + 1) = Ot(1)
        For i = 1 To n
            With Element(i)
                c = Math.Cos(.Ang) : s = Math.Sin(.Ang)
                Lc = .Len
                If Not Centerline Then Lc -= Ot(i) + Ot(i + 1)
                ' A flat that vanishes (a round tube) may come out a rounding error below zero.
                r = Lc - Tn(i) - Tn(i + 1)
                .Wid = CSng(If(r < 0 And r > -0.00001 * Math.Abs(.Len), 0, r))
                .X0 = CSng(X + Tn(i) * c) : .Y0 = CSng(Y + Tn(i) * s)
                .X1 = CSng(X + (Lc - Tn(i + 1)) * c) : .Y1 = CSng(Y + (Lc - Tn(i + 1)) * s)
                ' The corner centre lies on the side the part turns to, a centerline radius away.
                r = (.Rad + t / 2) * Math.Sign(.Arc)
                .Xac = CSng(.X0 - r * s) : .Yac = CSng(.Y0 + r * c)
                .Xh0 = 0 : .Yh0 = 0 : .Xh1 = 0 : .Yh1 = 0
                If .Hole > 0 Then
                    If Math.Abs(.Dist) + .Hole / 2 > .Wid / 2 + 0.00001 Then
                        strMsg += Name + " element " + CStr(i) + " hole does not fit in the flat width." + vbNewLine
                    End If
                    r = (.X0 + .X1) / 2 + (.Dist - .Hole / 2) * c : .Xh0 = CSng(r) : .Xh1 = CSng(r + .Hole * c)
                    r = (.Y0 + .Y1) / 2 + (.Dist - .Hole / 2) * s : .Yh0 = CSng(r) : .Yh1 = CSng(r + .Hole * s)
                End If
                X += Lc * c : Y += Lc * s : Perim += Math.Abs(Lc)
            End With
        Next
        If Closed And Math.Sqrt(X * X + Y * Y) > 0.0001 * Perim Then
            strMsg += Name + " is not closed: its last element does not end at the start of its first." + vbNewLine
        End If
        If Len(strMsg) > 0 Then Exit Sub

        'Extents about the centroid, outer faces (Eo) and centerline (Ec): min x, max x, min y, max y
        CalcProperties(False)
        Dim Eo() As Double = {Double.MaxValue, -Double.MaxValue, Double.MaxValue, -Double.MaxValue}
        Dim Ec() As Double = CType(Eo.Clone(), Double())
        For i = 1 To n
            With Element(i)
                c = t / 2 * Math.Sin(.Ang) : s = -t / 2 * Math.Cos(.Ang)
                Grow(Ec, .X0, .Y0) : Grow(Ec, .X1, .Y1)
                Grow(Eo, .X0 + c, .Y0 + s) : Grow(Eo, .X0 - c, .Y0 - s)
                Grow(Eo, .X1 + c, .Y1 + s) : Grow(Eo, .X1 - c, .Y1 - s)
                If .Arc <> 0 Then
                    ' The corner runs from the previous element's normal through its sweep; the
                    ' extreme points inside it are where it crosses the axis directions.
                    X = Element(If(i = 1, n, i - 1)).Ang - Math.Sign(.Arc) * Math.PI / 2
                    If .Arc < 0 Then X += .Arc
                    For k = 0 To 3
                        Y = k * Math.PI / 2 - X
                        Y -= 2 * Math.PI * Math.Floor(Y / (2 * Math.PI))
                        If Y <= Math.Abs(.Arc) Then
                            c = Math.Cos(k * Math.PI / 2) : s = Math.Sin(k * Math.PI / 2)
                            Grow(Ec, .Xac + (.Rad + t / 2) * c, .Yac + (.Rad + t / 2) * s)
                            Grow(Eo, .Xac + (.Rad + t) * c, .Yac + (.Rad + t) * s)
                        End If
                    Next
                End If
            End With
        Next
        Dim OldL As Single = Xleft, OldR As Single = Xright, OldB As Single = Ybottom, OldT As Single = Ytop
        Xleft = CSng(Xcg - Eo(0)) : Xright = CSng(Eo(1) - Xcg) : Ybottom = CSng(Ycg - Eo(2)) : Ytop = CSng(Eo(3) - Ycg)
        Xlefte = CSng(Xcg - Ec(0)) : Xrighte = CSng(Ec(1) - Xcg) : Ybottome = CSng(Ycg - Ec(2)) : Ytope = CSng(Ec(3) - Ycg)
        ' XPosition/YPosition place the centroid; an aligned edge of a part laid out before stays put.
        If OldL + OldR + OldB + OldT > 0 Then
            If iXPosition = 0 Then XPosition += Xleft - OldL
            If iXPosition = 2 Then XPosition -= Xright - OldR
            If iYPosition = 0 Then YPosition += Ybottom - OldB
            If iYPosition = 2 Then YPosition -= Ytop - OldT
        End If
        blnFlag = True
    End Sub

    ''' <summary>
    ''' Thin-walled properties of the part from the line and arc model that Geometry laid out:
    ''' area, centroid (in the part's frame), Ix, Iy, Ixy and the third-moment sums SAX3 = Sx^3dA,
    ''' SAY3 = Sy^3dA, SAXY2 = Sxy^2dA, SAYX2 = Syx^2dA about the centroid, the shear centre Xo, Yo
    ''' from the centroid, the warping constant Cw about the shear centre (sectorial coordinates;
    ''' for a closed part those of the single cell) and St Venant's J (Sbt^3/3, or Bredt's
    ''' 4Ae^2/S(ds/t) for a closed part). The n values leave out each hole's strip of the flat
    ''' (equal to the gross values when blnNet is False). Avx, Avy project the flats of the shear
    ''' elements (Web not 1) on x and y.
    ''' </summary>
    Public Sub CalcProperties(ByVal blnNet As Boolean)
        Dim t As Double = Thickness, i As Integer
        Dim Pts As New List(Of Double()) 'x, y, gross dA, net dA, sectorial coordinate, s
        Dim Om As Double, S As Double
        For i = 1 To nElem
            With Element(i)
                If .Arc <> 0 Then
                    AddArc(Pts, Om, S, .Xac, .Yac, .Rad + t / 2, Element(If(i = 1, nElem, i - 1)).Ang - Math.Sign(.Arc) * Math.PI / 2, .Arc)
                End If
                If .Hole > 0 And blnNet Then
                    AddLine(Pts, Om, S, .X0, .Y0, .Xh0, .Yh0, 1)
                    AddLine(Pts, Om, S, .Xh0, .Yh0, .Xh1, .Yh1, 0)
                    AddLine(Pts, Om, S, .Xh1, .Yh1, .X1, .Y1, 1)
                Else
                    AddLine(Pts, Om, S, .X0, .Y0, .X1, .Y1, 1)
                End If
            End With
        Next
        ' In a closed cell the shear flow of free torsion takes Om/S(ds/t) off the sectorial
        ' coordinate; Om is then twice the enclosed area.
        If Closed And S > 0 Then
            For Each P As Double() In Pts
                P(4) -= Om / S * P(5)
            Next
        End If
        Dim G() As Double = Sums(Pts, 2), Nt() As Double = Sums(Pts, 3)
        A = CSng(G(0)) : Xcg = CSng(G(1)) : Ycg = CSng(G(2)) : Ix = CSng(G(3)) : Iy = CSng(G(4)) : Ixy = CSng(G(5))
        Xo = CSng(G(6)) : Yo = CSng(G(7)) : Cw = CSng(G(8))
        SAX3 = CSng(G(9)) : SAY3 = CSng(G(10)) : SAXY2 = CSng(G(11)) : SAYX2 = CSng(G(12))
        An = CSng(Nt(0)) : Xcgn = CSng(Nt(1)) : Ycgn = CSng(Nt(2)) : Ixn = CSng(Nt(3)) : Iyn = CSng(Nt(4)) : Ixyn = CSng(Nt(5))
        Xon = CSng(Nt(6)) : Yon = CSng(Nt(7)) : Cwn = CSng(Nt(8))
        SAX3n = CSng(Nt(9)) : SAY3n = CSng(Nt(10)) : SAXY2n = CSng(Nt(11)) : SAYX2n = CSng(Nt(12))
        If Closed Then
            J = CSng(Om * Om * t / S) : Jn = J
        Else
            J = CSng(G(0) * t * t / 3) : Jn = CSng(Nt(0) * t * t / 3)
        End If
        Avx = 0 : Avy = 0
        For i = 1 To nElem
            If Element(i).Web <> 1 And Element(i).Wid > 0 Then
                Avx += CSng(Element(i).Wid * t * Math.Abs(Math.Cos(Element(i).Ang)))
                Avy += CSng(Element(i).Wid * t * Math.Abs(Math.Sin(Element(i).Ang)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' A round tube: a closed part whose flats have all vanished, so that every element is a
    ''' corner of one radius turning the same way.
    ''' </summary>
    Public Function IsCylinder() As Boolean
        If Not Closed Or nElem = 0 Then Return False
        For i As Integer = 1 To nElem
            If Math.Abs(Element(i).Wid) > 0.0001 * (Element(1).Rad + Thickness) Then Return False
            If Math.Abs(Element(i).Rad - Element(1).Rad) > 0.00001 Then Return False
            If Math.Sign(Element(i).Arc) <> Math.Sign(Element(1).Arc) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The flange on side flg: of the elements that run more along that side than across it, the
    ''' one whose flat lies farthest out on that side (the first of equals). 0 when there is none.
    ''' </summary>
    Public Function FlangeElement(ByVal flg As Flanges) As Short
        Dim Best, V As Double, Along As Boolean
        FlangeElement = 0
        For i As Short = 1 To nElem
            With Element(i)
                Along = Math.Abs(Math.Cos(.Ang)) > Math.Abs(Math.Sin(.Ang))
                Select Case flg
                    Case Flanges.flgBottom : V = -(.Y0 + .Y1)
                    Case Flanges.flgTop : V = .Y0 + .Y1
                    Case Flanges.flgLeft : V = -(.X0 + .X1) : Along = Not Along
                    Case Flanges.flgRight : V = .X0 + .X1 : Along = Not Along
                    Case Else : Return 0
                End Select
                If Along And (FlangeElement = 0 Or V > Best + 0.00001) Then FlangeElement = i : Best = V
            End With
        Next
    End Function

    'Angle folded into (-pi, pi]
    Private Shared Function Sweep(ByVal a As Double) As Double
        a -= 2 * Math.PI * Math.Floor(a / (2 * Math.PI))
        If a > Math.PI Then a -= 2 * Math.PI
        Return a
    End Function

    Private Shared Sub Grow(ByVal E() As Double, ByVal X As Double, ByVal Y As Double)
        E(0) = Math.Min(E(0), X) : E(1) = Math.Max(E(1), X) : E(2) = Math.Min(E(2), Y) : E(3) = Math.Max(E(3), Y)
    End Sub

    'Three-point Gauss rule on (-1, 1): exact on the straight flats, where every integrand is a cubic
    Private Shared ReadOnly GaussX() As Double = {-Math.Sqrt(0.6), 0, Math.Sqrt(0.6)}
    Private Shared ReadOnly GaussW() As Double = {5 / 9, 8 / 9, 5 / 9}

    ''' <summary>
    ''' Adds the Gauss points of the straight strip from (X0, Y0) to (X1, Y1), its net area
    ''' scaled by Net. Om and S carry the sectorial coordinate (pole at the origin) and the length
    ''' along the part.
    ''' </summary>
    Private Sub AddLine(ByVal Pts As List(Of Double()), ByRef Om As Double, ByRef S As Double,
                        ByVal X0 As Double, ByVal Y0 As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal Net As Double)
        Dim L As Double = Math.Sqrt((X1 - X0) ^ 2 + (Y1 - Y0) ^ 2)
        If L <= 0 Then Exit Sub
        Dim H As Double = (X0 * (Y1 - Y0) - Y0 * (X1 - X0)) / L 'distance of the pole from the line
        For g As Integer = 0 To 2
            Dim u As Double = (1 + GaussX(g)) / 2, dA As Double = Thickness * L / 2 * GaussW(g)
            Pts.Add({X0 + u * (X1 - X0), Y0 + u * (Y1 - Y0), dA, dA * Net, Om + u * L * H, S + u * L})
        Next
        Om += L * H : S += L
    End Sub

    ''' <summary>
    ''' Adds the Gauss points of the corner arc of centerline radius R about (Xc, Yc), from angle
    ''' Th0 through Arc, in pieces of at most pi/8.
    ''' </summary>
    Private Sub AddArc(ByVal Pts As List(Of Double()), ByRef Om As Double, ByRef S As Double,
                       ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal Th0 As Double, ByVal Arc As Double)
        Dim m As Integer = CInt(Math.Ceiling(Math.Abs(Arc) / (Math.PI / 8))), Th As Double, dA As Double
        For p As Integer = 0 To m - 1
            For g As Integer = 0 To 2
                Th = Th0 + Arc * (p + (1 + GaussX(g)) / 2) / m
                dA = Thickness * R * Math.Abs(Arc) / m / 2 * GaussW(g)
                Pts.Add({Xc + R * Math.Cos(Th), Yc + R * Math.Sin(Th), dA, dA, Om + ArcOm(Xc, Yc, R, Th0, Th),
                         S + R * Math.Abs(Th - Th0)})
            Next
        Next
        Om += ArcOm(Xc, Yc, R, Th0, Th0 + Arc) : S += R * Math.Abs(Arc)
    End Sub

    'Sectorial coordinate (pole at the origin) gained along an arc from Th0 to Th
    Private Shared Function ArcOm(ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByVal Th0 As Double, ByVal Th As Double) As Double
        Return R * (Xc * (Math.Sin(Th) - Math.Sin(Th0)) - Yc * (Math.Cos(Th) - Math.Cos(Th0))) + R * R * (Th - Th0)
    End Function

    ''' <summary>
    ''' Sums over the points with area column W: A, Xcg, Ycg, Ix, Iy, Ixy, Xo, Yo, Cw, SAX3, SAY3,
    ''' SAXY2, SAYX2. The shear centre makes the sectorial coordinate orthogonal to x and y.
    ''' </summary>
    Private Shared Function Sums(ByVal Pts As List(Of Double()), ByVal W As Integer) As Double()
        Dim R(12) As Double, dA, X, Y, Swx, Swy, D, Xs, Ys, Om, Om1, Om2 As Double
        For Each P As Double() In Pts
            R(0) += P(W) : R(1) += P(W) * P(0) : R(2) += P(W) * P(1)
        Next
        If R(0) <= 0 Then Return R
        R(1) /= R(0) : R(2) /= R(0)
        For Each P As Double() In Pts
            dA = P(W) : X = P(0) - R(1) : Y = P(1) - R(2)
            R(3) += dA * Y * Y : R(4) += dA * X * X : R(5) += dA * X * Y
            Swx += dA * P(4) * X : Swy += dA * P(4) * Y
            R(9) += dA * X * X * X : R(10) += dA * Y * Y * Y : R(11) += dA * X * Y * Y : R(12) += dA * Y * X * X
        Next
        ' Moving the pole to (Xs, Ys) adds Ys*x - Xs*y to the sectorial coordinate.
        D = R(3) * R(4) - R(5) * R(5)
        If D > 0.000000001 * (R(3) + R(4)) ^ 2 Then
            Xs = (R(4) * Swy - R(5) * Swx) / D : Ys = (R(5) * Swy - R(3) * Swx) / D
        Else
            Xs = R(1) : Ys = R(2) 'all on one line
        End If
        R(6) = Xs - R(1) : R(7) = Ys - R(2)
        For Each P As Double() In Pts
            Om = P(4) - Xs * P(1) + Ys * P(0)
            Om1 += P(W) * Om : Om2 += P(W) * Om * Om
        Next
        R(8) = Math.Max(Om2 - Om1 * Om1 / R(0), 0)
        Return R
    End Function
End Class
End Namespace
