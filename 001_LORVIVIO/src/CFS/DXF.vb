Imports System.Globalization

Namespace CFS
''' <summary>
''' Writer of a minimal ASCII DXF file (HEADER with the extents, ENTITIES with LINE and ARC) for
''' Section.SaveAsDXF. Coordinates are multiplied by the Mult given to DXFOpen.
''' </summary>
Module DXF
    Friend Structure Point2D
        Dim X As Single
        Dim Y As Single
    End Structure

    Private sngMult As Single = 1

    ''' <summary>
    ''' Writes one group code and its value.
    ''' </summary>
    Private Sub DXFPair(ByVal hFile As Integer, ByVal intCode As Short, ByVal Value As Object)
        PrintLine(hFile, CStr(intCode).PadLeft(3))
        If TypeOf Value Is Single Or TypeOf Value Is Double Then
            PrintLine(hFile, CDbl(Value).ToString("0.0#####", CultureInfo.InvariantCulture))
        Else
            PrintLine(hFile, CStr(Value))
        End If
    End Sub

    Private Sub DXFPoint(ByVal hFile As Integer, ByVal intCode As Short, ByVal pnt As Point2D)
        DXFPair(hFile, intCode, pnt.X * sngMult)
        DXFPair(hFile, intCode + 10, pnt.Y * sngMult)
        DXFPair(hFile, intCode + 20, 0.0#)
    End Sub

    ''' <summary>
    ''' Layer, colour (0 = by block, left out) and, when given, the name as a comment before the
    ''' entity.
    ''' </summary>
    Private Sub DXFEntity(ByVal hFile As Integer, ByVal strType As String, ByVal strLayer As String,
                          ByVal intColor As Short, ByVal strName As String)
        If Len(strName) > 0 Then DXFPair(hFile, 999, strName)
        DXFPair(hFile, 0, strType)
        DXFPair(hFile, 8, strLayer)
        If intColor > 0 Then DXFPair(hFile, 62, intColor)
    End Sub

    Public Sub DXFOpen(ByVal hFile As Integer, ByVal strFileName As String, ByVal pMin As Point2D,
                       ByVal pMax As Point2D, ByVal Mult As Single)
        FileOpen(hFile, strFileName, OpenMode.Output)
        sngMult = Mult
        DXFPair(hFile, 0, "SECTION")
        DXFPair(hFile, 2, "HEADER")
        DXFPair(hFile, 9, "$EXTMIN")
        DXFPoint(hFile, 10, pMin)
        DXFPair(hFile, 9, "$EXTMAX")
        DXFPoint(hFile, 10, pMax)
        DXFPair(hFile, 0, "ENDSEC")
        DXFPair(hFile, 0, "SECTION")
        DXFPair(hFile, 2, "ENTITIES")
    End Sub

    Public Sub DXFLine(ByVal hFile As Integer, ByVal strLayer As String, ByVal intColor As Short,
                       ByVal strName As String, ByVal p1 As Point2D, ByVal p2 As Point2D)
        DXFEntity(hFile, "LINE", strLayer, intColor, strName)
        DXFPoint(hFile, 10, p1)
        DXFPoint(hFile, 11, p2)
    End Sub

    ''' <summary>
    ''' Arc about pCenter, counterclockwise from sngStart to sngEnd (radians; DXF takes degrees).
    ''' </summary>
    Public Sub DXFArc(ByVal hFile As Integer, ByVal strLayer As String, ByVal intColor As Short,
                      ByVal strName As String, ByVal pCenter As Point2D, ByVal sngRadius As Single,
                      ByVal sngStart As Single, ByVal sngEnd As Single)
        DXFEntity(hFile, "ARC", strLayer, intColor, strName)
        DXFPoint(hFile, 10, pCenter)
        DXFPair(hFile, 40, sngRadius * sngMult)
        DXFPair(hFile, 50, Degrees(sngStart))
        DXFPair(hFile, 51, Degrees(sngEnd))
    End Sub

    ''' <summary>
    ''' Angle in degrees, 0 to 360.
    ''' </summary>
    Private Function Degrees(ByVal sngAngle As Single) As Double
        Degrees = sngAngle * 180 / Math.PI
        Degrees -= 360 * Math.Floor(Degrees / 360)
    End Function

    Public Sub DXFClose(ByVal hFile As Integer)
        DXFPair(hFile, 0, "ENDSEC")
        DXFPair(hFile, 0, "EOF")
        FileClose(hFile)
    End Sub
End Module
End Namespace
