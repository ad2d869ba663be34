Imports Microsoft.Win32

Namespace CFS
Partial Module CFSBase
    ''' <summary>
    ''' Reads (READ_REG) or saves (WRITE_REG) the chosen units, Units.DefaultUnitIndex(1..6), in
    ''' the registry key of the program; the dependent units are then set again. A missing or
    ''' out-of-range value keeps the current unit.
    ''' </summary>
    Public Sub RegistryUnits(ByVal bytMode As Byte)
        Const strKey As String = "Software\LORVIVIO Software, Inc.\CFS\Units"
        Dim rk As RegistryKey
        Dim i As Short, intIndex As Integer
        If bytMode = WRITE_REG Then
            rk = Registry.CurrentUser.CreateSubKey(strKey)
            For i = 1 To 6
                rk.SetValue("Unit" & CStr(i), CInt(Units.DefaultUnitIndex(i)))
            Next
        Else
            rk = Registry.CurrentUser.OpenSubKey(strKey)
            If rk Is Nothing Then Exit Sub
            For i = 1 To 6
                intIndex = rk.GetValue("Unit" & CStr(i), 0)
                If intIndex >= 1 And intIndex <= UBound(Units.UnitTable(i)) Then Units.DefaultUnitIndex(i) = intIndex
            Next
            DepedentUnits(Units.DefaultUnitIndex)
        End If
        rk.Close()
    End Sub
End Module
End Namespace
