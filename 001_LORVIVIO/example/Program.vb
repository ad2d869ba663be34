Imports LORVIVIO.CFS10

''' <summary>
''' What a caller of the library does: define a lipped C section and ask for its gross
''' properties, printing them or the library's own error message.
''' </summary>
Module Program
    Function Main() As Integer
        Try
            Dim calc As New Calculation()
            Dim data As New SectionData()
            data.SectionType = SectionType.CeeStiffened
            data.Depth = 8 : data.Flange = 2.5 : data.Lip = 0.6
            data.Thickness = 0.06 : data.Radius = 0.09375
            data.LipAngle = Math.PI / 2 : data.WebAngle = Math.PI / 2
            data.Fy = 50 : data.Fu = 65
            calc.DefineSection(data)
            Dim prop As SectionProperties = calc.GrossProperties()
            Console.WriteLine("A = {0:0.0000} in^2, Ix = {1:0.0000} in^4, Iy = {2:0.0000} in^4", prop.Area, prop.Ix, prop.Iy)
            Console.WriteLine("Xo = {0:0.0000} in, J = {1:0.000000} in^4, Cw = {2:0.0000} in^6", prop.Xo, prop.J, prop.Cw)
            Return 0
        Catch ex As CalculationException
            Console.WriteLine("CFS: " & ex.Message)
            Return 1
        End Try
    End Function
End Module
