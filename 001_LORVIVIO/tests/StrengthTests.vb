Imports LORVIVIO.CFS
Imports Xunit

''' <summary>
''' Section strength, member check and web crippling on channels built as CreateSection builds a
''' SectionType.Cee (flange, web, flange), against the specification's equations worked by hand.
''' </summary>
Public Class StrengthTests
    Private Const E As Single = 29500

    Private Shared Function Channel(D As Single, B As Single, t As Single, Fy As Single) As Section
        Units.InitializeFormats()
        Units.InitializeUnits()
        Dim Sct As New Section()
        With Sct.Material
            .Fy(1) = Fy : .Fy(2) = Fy : .Fy(3) = Fy : .Fy(4) = Fy : .Fy(5) = 0.6 * Fy
            .FyMin = Fy : .Fu = 1.3 * Fy : .FuMin = .Fu : .FuMax = .Fu
        End With
        With Sct.Part(1)
            .Name = "Channel"
            .Element(1).Len = B : .Element(1).Ang = Math.PI : .Element(1).Web = 2
            .Element(2).Len = D : .Element(2).Ang = Math.PI / 2 : .Element(2).Web = 5
            .Element(3).Len = B : .Element(3).Ang = 0 : .Element(3).Web = 2
            .nElem = 3
            .Thickness = t : .DefRad = 0.1
            For k As Integer = 1 To 3
                .Element(k).Rad = 0.1
            Next
            Dim blnFull As Boolean, strGeom As String = String.Empty
            .Geometry(blnFull, strGeom)
            Assert.Equal(String.Empty, strGeom)
        End With
        Sct.nPart = 1
        Dim msg As String = String.Empty
        Sct.CalcProperties(msg, False)
        Assert.True(Sct.SctProp, msg)
        Return Sct
    End Function

    ''' <summary>rho of B2.1 at stress f.</summary>
    Private Shared Function Rho(k As Single, w As Single, t As Single, f As Single) As Single
        Dim Lambda As Single = 1.052 / Math.Sqrt(k) * (w / t) * Math.Sqrt(f / E)
        Return IIf(Lambda <= 0.673, 1, (1 - 0.22 / Lambda) / Lambda)
    End Function

    <Fact>
    Public Sub AxialEffectiveAreaOfSlenderChannel()
        Dim Sct As Section = Channel(8, 2, 0.06, 50)
        Sct.CalcStrength(Specifications.spc2016USASD)
        ' Uniform compression at Fy: flanges unstiffened (k = 0.43), web stiffened (k = 4).
        Dim t As Single = 0.06, Lost As Single = 0
        With Sct.Part(1)
            Lost += 2 * (1 - Rho(0.43, .Element(1).Wid, t, 50)) * .Element(1).Wid * t
            Lost += (1 - Rho(4, .Element(2).Wid, t, 50)) * .Element(2).Wid * t
        End With
        Assert.Equal(Sct.Prop.A - Lost, Sct.Strength.Ae, 4)
        Assert.Equal(Sct.Strength.Ae * 50 / 1.8, Sct.Strength.Pao, 3)
    End Sub

    <Fact>
    Public Sub YieldMomentOfCompactChannelAsdAndLrfd()
        ' 3 x 1 x 0.125: every element is fully effective at Fy, so Mn = Sx Fy.
        Dim Sct As Section = Channel(3, 1, 0.125, 50)
        Sct.CalcStrength(Specifications.spc2016USASD)
        Assert.Equal(Sct.Prop.Sx * 50 / 1.67, Sct.Strength.Maxop, 3)
        Assert.Equal(Sct.Prop.A, Sct.Strength.Ae, 4)
        Sct.CalcStrength(Specifications.spc2016USLRFD)
        Assert.Equal(0.9 * Sct.Prop.Sx * 50, Sct.Strength.QMnxop, 3)
    End Sub

    <Fact>
    Public Sub SlenderFlangeTakesRationalAnalysisFactor()
        ' A 4.5 in flange of t = 0.06 has d/t over 60: the section does not qualify, and the
        ' moment takes Omega = 2 with the code's message.
        Dim Sct As Section = Channel(8, 4.5, 0.06, 50)
        Sct.CalcStrength(Specifications.spc2016USASD)
        Assert.Contains("Channel element 1 d/t exceeds 60.", Sct.Strength.Msg)
        Assert.Equal(Sct.Strength.Mnxop / 2, Sct.Strength.Maxop, 4)
    End Sub

    <Fact>
    Public Sub BackToBackChannelsBentAboutYTakeOneFactorForBothFlanges()
        ' Placed as CreateSection places a double channel, the webs meet at the centroid, so each
        ' flange lies on its web's side. Before 2010, LRFD then counts the top flange as it counts
        ' the bottom one, not unstiffened, and gives 0.95 rather than 0.90.
        Dim Sct As Section = Channel(8, 2, 0.06, 50), Flag As Boolean, Msg As String = String.Empty
        ReDim Preserve Sct.Part(2)
        Sct.Part(2) = Sct.Part(1).Clone()
        Sct.Part(2).Element(1).Ang = 0 : Sct.Part(2).Element(3).Ang = Math.PI
        Sct.Part(2).Geometry(Flag, Msg)
        Sct.Part(1).XPosition = Sct.Part(1).Xleft
        Sct.Part(2).XPosition = -Sct.Part(2).Xright : Sct.Part(2).iXPosition = 2
        Sct.nPart = 2
        Sct.CalcProperties(Msg, False)
        Sct.CalcStrength(Specifications.spc2007USLRFD)
        Assert.Equal(0.95 * 1.67, Sct.Strength.QMnytop / Sct.Strength.Maytop, 4)
    End Sub

    <Fact>
    Public Sub MemberCheckUnderSmallLoadIsFullyEffective()
        Dim Sct As Section = Channel(8, 2, 0.06, 50)
        Sct.CalcStrength(Specifications.spc2016USASD)
        Dim Param As New MemberParameters With {.Kx = 1, .Ky = 1, .Kt = 1, .Cbx1 = 1, .Cby1 = 1, .Cmx = 1, .Cmy = 1,
                                                .P = 1, .Mx = 2, .Spec = Specifications.spc2016USASD}
        Dim Check As New MemberCheck()
        Sct.MemberCheck(Param, Check, False)
        ' 1 kip and 2 kip-in give a few ksi: no element buckles, so the effective section is
        ' the gross one.
        Assert.Equal(Sct.Prop.A, Check.Ae, 4)
        Assert.Equal(Sct.Prop.Ix, Check.Ixe, 3)
        ' Braced member: Eq. H1.2-1 is P/Pa + Mx/Max with the section strengths.
        Assert.Equal(1 / Sct.Strength.Pao + 2 / Sct.Strength.Maxop, Check.Eq(1), 4)
    End Sub

    <Fact>
    Public Sub WebCripplingOfUnfastenedChannelAtEnd()
        Dim Sct As Section = Channel(8, 2, 0.06, 50)
        Sct.CalcStrength(Specifications.spc2016USASD)
        Dim Param As New WebCripParameters With {.Dir = 1, .P = 1, .N = 3, .Zend = 0, .Zload = 100,
                                                 .Fastened = False, .Spec = Specifications.spc2016USASD}
        Dim Check As New WebCripCheck()
        Sct.WebCripCheck(Param, Check)
        ' UU-EOF of a Cee web: Pn = C t^2 Fy sin(theta) (1 - CR sqrt(R/t)) (1 + CN sqrt(N/t))
        ' (1 - Ch sqrt(h/t)) with C = 4, CR = 0.40, CN = 0.60, Ch = 0.03, Omega = 1.80.
        Dim t As Single = 0.06, h As Single = Sct.Part(1).Element(2).Wid
        Dim Pn As Single = 4 * t * t * 50 * (1 - 0.4 * Math.Sqrt(0.1 / t)) * (1 + 0.6 * Math.Sqrt(3 / t)) * (1 - 0.03 * Math.Sqrt(h / t))
        Assert.Equal(1, Check.nEq)
        Assert.Equal(Pn, Check.SPn, 3)
        Assert.Equal(Pn / 1.8, Check.SPa, 3)
    End Sub
    <Fact>
    Public Sub WebCripplingOverTheLimitIsMarkedUnderACommaCulture()
        ' 0.9 against 0.782 prints as "0,900" under de-DE; the text must still show it exceeded.
        Dim Sct As Section = Channel(8, 2, 0.06, 50), Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Sct.CalcStrength(Specifications.spc2016USASD)
        Dim Param As New WebCripParameters With {.Dir = 1, .P = 1, .N = 3, .Zend = 0, .Zload = 100,
                                                 .Fastened = False, .Spec = Specifications.spc2016USASD}
        Dim Check As New WebCripCheck()
        Sct.WebCripCheck(Param, Check)
        Param.P = 0.9 * Check.SPn / 0.91
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Sct.WebCripCheck(Param, Check)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
        Assert.Contains("0,900 >  0,782", Check.EqText(1))
    End Sub

    <Fact>
    Public Sub WebCripplingOfClosedTubeTakesTheBendAtEachWebsBearingEnd()
        ' A 4 x 8 tube drawn from its bottom flange, with the bottom bends tighter than the top
        ' ones. The last element is the left web; its bearing bend is the one before element 1, so
        ' both webs mirror each other and carry the same Pn.
        Dim Sct As Section = Channel(8, 2, 0.06, 50), Flag As Boolean, Msg As String = String.Empty
        Dim L() As Single = {0, 4, 8, 4, 8}, Rad() As Single = {0, 0.1, 0.1, 0.3, 0.3}
        With Sct.Part(1)
            For i As Integer = 1 To 4
                .Element(i).Len = L(i) : .Element(i).Ang = CSng((i - 1) * Math.PI / 2) : .Element(i).Rad = Rad(i) : .Element(i).Web = 2
            Next
            .nElem = 4 : .Closed = True
            .Geometry(Flag, Msg)
        End With
        Sct.CalcProperties(Msg, False)
        Sct.CalcStrength(Specifications.spc2016USASD)
        Dim Param As New WebCripParameters With {.Dir = 1, .P = 1, .N = 3, .Zend = 0, .Zload = 100,
                                                 .Fastened = False, .Spec = Specifications.spc2016USASD}
        Dim Check As New WebCripCheck()
        Sct.WebCripCheck(Param, Check)
        Assert.Equal(2, Check.nEq)
        Assert.Equal(Check.Pne(1), Check.Pne(2), 4)
    End Sub
End Class
