Imports LORVIVIO.CFS
Imports Xunit

''' <summary>
''' Section properties from Part.Geometry and Part.CalcProperties, built as CreateSection builds a
''' stiffened channel (outside dimensions, the inside radius on every element) and compared with
''' the textbook thin-walled formulas for a lipped channel 8 x 2.5 x 0.6, t = 0.06, inside radius 0
''' (centerline corner radius r = t/2): a = 7.88, b = 2.38, c = 0.54, u = 1.57r flat and corner
''' lengths; square-corner a' = 7.94, b' = 2.44, c' = 0.57 for the shear centre and Cw.
''' </summary>
Public Class PartTests
    Private Shared Function LippedChannel(ByVal WebHole As Single) As Section
        Dim Sct As New Section()
        Dim L() As Single = {0, 0.6, 2.5, 8, 2.5, 0.6}
        Dim Ang() As Double = {0, Math.PI + Math.PI / 2, Math.PI, Math.PI / 2, 0, -Math.PI / 2}
        With Sct.Part(1)
            .Name = "Stiffened Channel"
            For i As Integer = 1 To 5
                .Element(i).Len = L(i) : .Element(i).Ang = CSng(Ang(i)) : .Element(i).Rad = 0
            Next
            .Element(3).Hole = WebHole
            .nElem = 5 : .Thickness = 0.06
            Dim Flag As Boolean, Msg As String = String.Empty
            .Geometry(Flag, Msg)
            Assert.Equal(String.Empty, Msg)
        End With
        Sct.nPart = 1
        Return Sct
    End Function

    Private Shared Sub Near(ByVal Expected As Double, ByVal Actual As Double, ByVal RelTol As Double)
        Assert.True(Math.Abs(Actual - Expected) <= RelTol * Math.Abs(Expected), $"expected {Expected}, got {Actual}")
    End Sub

    <Fact>
    Public Sub GrossPropertiesOfLippedChannel()
        Dim Sct As Section = LippedChannel(0), Msg As String = String.Empty
        Sct.CalcProperties(Msg, False)
        Assert.True(Sct.SctProp, Msg)
        Near(0.834504, Sct.Prop.A, 0.001) 'A = t(a + 2b + 4u + 2c)
        Near(8.001334, Sct.Prop.Ix, 0.001) 'Ix = 2t[a^3/24 + b(a/2+r)^2 + 2u(a/2+0.637r)^2 + c^3/12 + c(a-c)^2/4 + 0.298r^3]
        Near(0.001001405, Sct.Prop.J, 0.001) 'J = t^3/3 (a + 2b + 4u + 2c)
        Near(-1.647644, Sct.Prop.Xo, 0.005) 'xo = -(x + m), x = 0.623526 to the web centerline, m = 1.024118
        Near(8.100882, Sct.Prop.Cw, 0.015) 'Cw for square corners; the model keeps a t/2 centerline arc
    End Sub

    <Fact>
    Public Sub NetPropertiesLeaveOutTheHole()
        ' A 1.0 hole centred in the web: a 1.0 x t strip at mid-depth on the web centerline.
        Dim Sct As Section = LippedChannel(1), Msg As String = String.Empty
        Sct.CalcProperties(Msg, False)
        Assert.True(Sct.SctProp, Msg)
        Near(Sct.Prop.A - 0.06, Sct.Prop.An, 0.00001)
        Near(Sct.Prop.Ix - 0.06 / 12, Sct.Prop.Ixn, 0.00001)
        Near(Sct.Prop.Xcg + 0.06 * Sct.Part(1).Xlefte / Sct.Prop.An, Sct.Prop.Xcgn, 0.0001)
    End Sub

    <Fact>
    Public Sub ClosedTubeTakesBredtJ()
        ' 4 x 8 tube, t = 0.06, inside radius 0.1 (r = 0.13): J = 4Ae^2 t / L with
        ' Ae = 3.94 x 7.94 - (4 - pi)r^2 and L = 2(3.94 + 7.94) - 8r + 2 pi r.
        Dim P As New Part(), Flag As Boolean, Msg As String = String.Empty
        Dim L() As Single = {0, 4, 8, 4, 8}
        For i As Integer = 1 To 4
            P.Element(i).Len = L(i) : P.Element(i).Ang = CSng((i - 1) * Math.PI / 2) : P.Element(i).Rad = 0.1
        Next
        P.nElem = 4 : P.Closed = True : P.Thickness = 0.06
        P.Geometry(Flag, Msg)
        P.CalcProperties(True)
        Dim Ae As Double = 3.94 * 7.94 - (4 - Math.PI) * 0.13 ^ 2, Lc As Double = 2 * (3.94 + 7.94) - 8 * 0.13 + 2 * Math.PI * 0.13
        Near(4 * Ae * Ae * 0.06 / Lc, P.J, 0.0001)
    End Sub

    <Fact>
    Public Sub CylinderHasNoFlats()
        ' CreateSection's round tube, D = 6, t = 0.06: four quarter corners of inside radius
        ' D/2 - t on 6.0 outside sides; A = 2 pi r t with r = 2.97.
        Dim Sct As New Section(), Flag As Boolean, Msg As String = String.Empty
        With Sct.Part(1)
            For i As Integer = 1 To 4
                .Element(i).Len = 6 : .Element(i).Ang = CSng((i - 1) * Math.PI / 2) : .Element(i).Rad = 2.94F
            Next
            .nElem = 4 : .Closed = True : .Thickness = 0.06
            .Geometry(Flag, Msg)
        End With
        Sct.nPart = 1
        Sct.CalcProperties(Msg, False)
        Assert.True(Sct.SctProp, Msg)
        Assert.True(Sct.IsCylinder())
        Near(2 * Math.PI * 2.97 * 0.06, Sct.Prop.A, 0.00001)
    End Sub

    <Fact>
    Public Sub GeometryRejectsAnOpenLoop()
        Dim P As New Part(), Flag As Boolean = True, Msg As String = String.Empty
        Dim L() As Single = {0, 4, 8, 4, 7}
        P.Name = "Tube"
        For i As Integer = 1 To 4
            P.Element(i).Len = L(i) : P.Element(i).Ang = CSng((i - 1) * Math.PI / 2)
        Next
        P.nElem = 4 : P.Closed = True : P.Thickness = 0.06
        P.Geometry(Flag, Msg)
        Assert.False(Flag)
        Assert.Equal("Tube is not closed: its last element does not end at the start of its first." + vbNewLine, Msg)
    End Sub
End Class
