Imports LORVIVIO.CFS
Imports LORVIVIO.CFS10
Imports Xunit

Public Class LicenseTests
    <Fact>
    Public Sub JobWithoutLicenseThrows()
        Dim calc As New Calculation()
        Dim ex = Assert.Throws(Of CalculationException)(Sub() calc.DefineSection(New SectionData()))
        Assert.Equal("No license found", ex.Message)
    End Sub

    <Fact>
    Public Sub StandaloneWithoutRecordRefusesUnits()
        CFS.CFS.intLicenseType = CFS.CFS.LicenseTypes.Standalone
        Try
            Assert.False(CFS.CFS.DeductLicenseUnits(1))
        Finally
            CFS.CFS.intLicenseType = CFS.CFS.LicenseTypes.None
        End Try
    End Sub
End Class
