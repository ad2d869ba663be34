Namespace CFS
''' <summary>
''' Results of Section.WebCripCheck: per equation nominal (Pn, Pne), allowable (Pa, Pae) and
''' factored (QPn, QPne) strengths with their texts, their sums, the flexural strengths and the
''' interaction values Eq(0..3).
''' </summary>
Friend Structure WebCripCheck
    Dim nEq As Short
    Dim PeText() As String
    Dim Pne(), Pn(), Pae(), Pa(), QPne(), QPn() As Single
    Dim SPn, SPa, SQPn As Single
    Dim Mn, Ma, QMn As Single
    Dim Eq() As Single
    Dim EqText() As String
    Dim Msg As String
End Structure
End Namespace
