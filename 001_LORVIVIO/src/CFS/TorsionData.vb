Namespace CFS
''' <summary>
''' Torsion data of a part outside the flange in the distortional buckling solution. The present
''' code only declares arrays of it, so it holds nothing.
''' </summary>
Friend Class TorsionData
End Class
End Namespace
