Imports LORVIVIO.CFS
Imports Xunit

Public Class SpecificationTests
    <Fact>
    Public Sub SpecRulesFollowEnumOrder()
        Assert.Equal(1999, CFS.CFS.SpecYear(Specifications.spc1999LRFD))
        Assert.Equal(2016, CFS.CFS.SpecYear(Specifications.spc2016CanLSD))
        Assert.True(CFS.CFS.IsSpecASD(Specifications.spc2010MexASD))
        Assert.True(CFS.CFS.IsSpecLRFD(Specifications.spc2004USLRFD))
        Assert.True(CFS.CFS.IsSpecLSD(Specifications.spc2007CanLSD))
        Assert.False(CFS.CFS.IsSpecCan(Specifications.spc2012MexLRFD))
    End Sub
End Class
