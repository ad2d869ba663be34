Namespace CFS
''' <summary>
''' Results of Section.MemberCheck: allowable (a) and factored (QMn, QPn) strengths, the moments
''' at the applied loads, effective properties, interaction values Eq(0..4) with their texts, part
''' shears Vx/Vy(0..nPart) and messages.
''' </summary>
Friend Structure MemberCheck
    Dim Pa, QPn As Single
    Dim Mx, My As Single
    Dim Max, May, Maxt, Mayt As Single
    Dim QMnx, QMny, QMnxt, QMnyt As Single
    Dim Cbx, Cby As Single
    Dim Ae, Ixe, Iye, Sxte, Sxbe, Syle, Syre As Single
    Dim Eq() As Single
    Dim EqText() As String
    Dim Vx(), Vy() As Single
    Dim Msg As String
End Structure
End Namespace
