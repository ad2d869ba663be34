Imports LORVIVIO.CFS
Imports Xunit

Public Class MaterialTypeTests
    <Fact>
    Public Sub CloneCopiesArrays()
        Dim mat As New MaterialType()
        Dim copy As MaterialType = mat.Clone()
        copy.Fy(2) = 33
        copy.N(2) = 5
        Assert.Equal(50.0F, mat.Fy(2))
        Assert.Equal(0.0F, mat.N(2))
    End Sub
End Class
