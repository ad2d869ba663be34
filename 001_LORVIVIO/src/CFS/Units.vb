Imports System.Globalization

Namespace CFS
''' <summary>
''' Display units and number formats. Values are held in kip, inch, ksi and radians; a unit's
''' Mult turns an internal value into that unit (display = value * Mult).
''' DefaultUnitIndex(1..11) picks the unit of each quantity: 1 section dimension, 2 member
''' length, 3 stress, 4 force, 5 moment, 6 angle, 7-10 area, modulus, inertia and warping
''' (powers 2, 3, 4 and 6 of unit 1, so they follow it), 11 distributed load.
''' </summary>
Module Units
    Friend Structure UnitType
        Dim Name As String
        Dim Mult As Single
    End Structure

    Public untLength() As UnitType
    Public untForce() As UnitType
    Public untLoad() As UnitType
    Public untStress() As UnitType
    Public untMoment() As UnitType
    Public untAngle() As UnitType
    Public DefaultUnitIndex(11) As Byte
    Public strFormat(11) As String 'number format of each quantity, 0 = no units

    ''' <summary>
    ''' Number formats of each quantity, as indexed in DefaultUnitIndex.
    ''' </summary>
    Public Sub InitializeFormats()
        strFormat(0) = "0.000"
        strFormat(1) = "0.0000" : strFormat(2) = "0.000" : strFormat(3) = "0.00"
        strFormat(4) = "0.000" : strFormat(5) = "0.000" : strFormat(6) = "0.00"
        strFormat(7) = "0.0000" : strFormat(8) = "0.0000" : strFormat(9) = "0.0000"
        strFormat(10) = "0.000" : strFormat(11) = "0.0000"
    End Sub

    ''' <summary>
    ''' Unit tables (1-based) and the US defaults: in, ft, ksi, kip, kip-in, deg, kip/ft.
    ''' </summary>
    Public Sub InitializeUnits()
        untLength = MakeUnits("in", 1, "ft", 1 / 12, "mm", 25.4, "cm", 2.54, "m", 0.0254)
        untForce = MakeUnits("kip", 1, "lb", 1000, "kN", 4.448222, "N", 4448.222)
        untStress = MakeUnits("ksi", 1, "psi", 1000, "MPa", 6.894757)
        untMoment = MakeUnits("kip-in", 1, "kip-ft", 1 / 12, "lb-in", 1000, "kN-m", 0.1129848, "N-mm", 112984.8)
        untAngle = MakeUnits("deg", 180 / Math.PI, "rad", 1)
        untLoad = MakeUnits("kip/ft", 12, "kip/in", 1, "lb/ft", 12000, "lb/in", 1000, "kN/m", 175.1268, "N/mm", 175.1268)
        DefaultUnitIndex(1) = 1 : DefaultUnitIndex(2) = 2 : DefaultUnitIndex(3) = 1
        DefaultUnitIndex(4) = 1 : DefaultUnitIndex(5) = 1 : DefaultUnitIndex(6) = 1
        CFSBase.DepedentUnits(DefaultUnitIndex)
    End Sub

    ''' <summary>
    ''' Builds a 1-based unit table from name, multiplier pairs.
    ''' </summary>
    Private Function MakeUnits(ByVal ParamArray NameMult() As Object) As UnitType()
        Dim unt(NameMult.Length \ 2) As UnitType
        For i As Integer = 1 To UBound(unt)
            unt(i).Name = NameMult(2 * i - 2)
            unt(i).Mult = NameMult(2 * i - 1)
        Next
        Return unt
    End Function

    ''' <summary>
    ''' Units table of a quantity index (1-11), as in DefaultUnitIndex.
    ''' </summary>
    Public Function UnitTable(ByVal intQuantity As Short) As UnitType()
        Select Case intQuantity
            Case 3 : Return untStress
            Case 4 : Return untForce
            Case 5 : Return untMoment
            Case 6 : Return untAngle
            Case 11 : Return untLoad
            Case Else : Return untLength
        End Select
    End Function

    ''' <summary>
    ''' Text of a value in the unit of a quantity raised to a power. intUnit picks a unit of the
    ''' table (0 = the default one), blnUnits appends its name, strFmt replaces the default number
    ''' format. X and Y are taken for the callers' six-argument form and not used.
    ''' </summary>
    Private Function Display(ByVal Value As Single, ByVal intQuantity As Short, ByVal intPower As Short,
                             ByVal intUnit As Short, ByVal blnUnits As Boolean, ByVal strFmt As String) As String
        Dim unt As UnitType = UnitTable(intQuantity)(IIf(intUnit > 0, intUnit, DefaultUnitIndex(intQuantity)))
        If strFmt.Length = 0 Then strFmt = strFormat(intQuantity)
        Display = (Value * unt.Mult ^ intPower).ToString(strFmt, CultureInfo.InvariantCulture)
        If blnUnits Then Display &= " " & unt.Name & IIf(intPower > 1, "^" & intPower, "")
    End Function

    Public Function DisplayLen1(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 1, 1, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayLen2(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 7, 2, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayLen3(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 8, 3, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayLen4(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 9, 4, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayLen6(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 10, 6, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayStress(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                  Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 3, 1, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayForce(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                 Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 4, 1, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayMoment(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                  Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 5, 1, intUnit, blnUnits, strFmt)
    End Function

    Public Function DisplayAngle(ByVal Value As Single, Optional ByVal intUnit As Short = 0, Optional ByVal blnUnits As Boolean = True,
                                 Optional ByVal strFmt As String = "", Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        Return Display(Value, 6, 1, intUnit, blnUnits, strFmt)
    End Function

    ''' <summary>
    ''' Text of a number without units.
    ''' </summary>
    Public Function DisplayNone(ByVal Value As Single, Optional ByVal strFmt As String = "",
                                Optional ByVal X As Single = 0, Optional ByVal Y As Single = 0) As String
        If strFmt.Length = 0 Then strFmt = strFormat(0)
        Return Value.ToString(strFmt, CultureInfo.InvariantCulture)
    End Function
End Module
End Namespace
