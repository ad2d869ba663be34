Namespace CFS
''' <summary>
''' Inputs of Section.MemberCheck: unbraced lengths, effective length factors, moment gradient and
''' end-moment coefficients, bracing of one flange and the forces on the member. Internal units
''' (kip, inch). A structure, so the copy passed ByVal leaves the caller's values alone.
''' </summary>
Friend Structure MemberParameters
    Dim Lx, Ly, Lt, Lm As Single 'unbraced lengths about x, y, in torsion, and between discrete braces
    Dim Kx, Ky, Kt As Single 'effective length factors
    Dim Cbx1, Cbx2, Cby1, Cby2 As Single 'bending coefficients
    Dim Cmx, Cmy As Single 'end moment coefficients
    Dim R As Single 'reduction factor for one flange braced members
    Dim Kf As Single 'rotational stiffness of the braced flange
    Dim P, ex, ey As Single 'axial force and its eccentricities
    Dim Mx, My As Single 'moments
    Dim Vx, Vy As Single 'shears
    Dim iBrcFlg As Flanges 'braced flange
    Dim Spec As Short 'Specifications
End Structure
End Namespace
