Namespace CFS
''' <summary>
''' Effective section properties (Section.PropEff) by the effective width method.
''' effType: 0 = net, 2 = deflection, anything else gross.
''' </summary>
Module EffectiveProperties
    Public Sub ResetProp(ByVal Sct As Section, ByVal effType As Short)
        Throw New NotImplementedException()
    End Sub

    Public Sub EffProp(ByVal Sct As Section, ByVal P As Single, ByVal Mx As Single, ByVal My As Single,
                       ByVal effType As Short, ByVal Spec As Short)
        Throw New NotImplementedException()
    End Sub
End Module
End Namespace
