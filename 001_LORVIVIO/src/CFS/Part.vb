Namespace CFS
''' <summary>
''' One part of a section: a chain of elements of one thickness. Elements are 1-based; Element(0)
''' is unused. Geometry sets the element coordinates and the extents, CalcProperties the
''' thin-walled properties about the part's own centroid (n suffix = net of holes).
''' </summary>
Friend Class Part
    Public Const MAXELEM As Short = 255 'nElem is a Byte
    'inputs
    Public Name As String
    Public Element() As Element
    Public nElem As Byte
    Public Closed As Boolean
    Public Centerline As Boolean 'element lengths are centerline dimensions
    Public Thickness As Single
    Public DefRad As Single 'default inside radius
    Public XPosition As Single 'section coordinates of the part centroid
    Public YPosition As Single
    Public iXPosition As Byte '0/1/2 = align left / centre / right
    Public iYPosition As Byte '0/1/2 = align bottom / centre / top
    'extents from the centroid, set by Geometry
    Public Xleft, Xright, Ytop, Ybottom As Single
    Public Xlefte, Xrighte, Ytope, Ybottome As Single
    'properties, set by CalcProperties
    Public A, An, Avx, Avy As Single
    Public Xcg, Ycg, Xcgn, Ycgn As Single
    Public Ix, Iy, Ixy, Ixn, Iyn, Ixyn As Single
    Public Xo, Yo, Xon, Yon As Single
    Public Cw, Cwn, J, Jn As Single
    Public SAX3, SAY3, SAXY2, SAYX2 As Single
    Public SAX3n, SAY3n, SAXY2n, SAYX2n As Single

    Public Sub New()
        Name = String.Empty
        ReDim Element(MAXELEM)
    End Sub

    ''' <summary>
    ''' Copy of the part; Element() is copied too, so editing the clone's elements leaves this part
    ''' alone.
    ''' </summary>
    Public Function Clone() As Part
        Dim NewObj As Part = CType(Me.MemberwiseClone, Part)
        NewObj.Element = CType(Element.Clone(), Element())
        Return NewObj
    End Function

    Public Sub Geometry(ByRef blnFlag As Boolean, ByRef strMsg As String)
        Throw New NotImplementedException()
    End Sub

    Public Sub CalcProperties(ByVal blnNet As Boolean)
        Throw New NotImplementedException()
    End Sub

    Public Function IsCylinder() As Boolean
        Throw New NotImplementedException()
    End Function

    Public Function FlangeElement(ByVal flg As Flanges) As Short
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
