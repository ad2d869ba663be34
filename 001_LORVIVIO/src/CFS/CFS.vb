Namespace CFS
''' <summary>
''' Shared state of the library (material table, defaults, trace switches and the trace text)
''' and the specification rules. The licence members are in CFS.License.vb.
''' </summary>
Module CFS
    ''' <summary>
    ''' Licensee shown in new sections (RevBy) and read with the licence heading.
    ''' </summary>
    Friend Structure UserType
        Dim Name As String
        Dim Company As String
    End Structure

    Public User As UserType
    ''' <summary>
    ''' Material table, 0-based; slot 0 is the custom material. iMaterial = 0 makes new sections
    ''' take a clone of MaterialDefault.
    ''' </summary>
    Public Materials() As MaterialType = {New MaterialType}
    Public MaterialDefault As MaterialType = New MaterialType
    Public iMaterial As Short
    Public blnColdWork As Boolean 'default cold-work option of new sections
    Public blnTraceStrength As Boolean
    Public blnTraceMemberChk As Boolean
    Public blnTraceWebCrip As Boolean
    Public blnTraceEffProp As Boolean
    Public strTrace As String = String.Empty 'trace text of the last calculation

    ''' <summary>
    ''' Edition of a Specifications value. 0-1 are 1999; from 2 on each edition has five members
    ''' in the order US-ASD, US-LRFD, Mex-ASD, Mex-LRFD, Can-LSD.
    ''' </summary>
    Public Function SpecYear(ByVal Spec As Short) As Integer
        If Spec <= Specifications.spc1999LRFD Then Return 1999
        Return {2001, 2004, 2007, 2010, 2012, 2016}((Spec - Specifications.spc2001USASD) \ 5)
    End Function

    ''' <summary>
    ''' Place of a spec within its edition: 0 US-ASD, 1 US-LRFD, 2 Mex-ASD, 3 Mex-LRFD, 4 Can-LSD
    ''' (1999 has 0 and 1 only).
    ''' </summary>
    Private Function SpecKind(ByVal Spec As Short) As Short
        If Spec <= Specifications.spc1999LRFD Then Return Spec
        Return (Spec - Specifications.spc2001USASD) Mod 5
    End Function

    Public Function IsSpec1999(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 1999
    End Function

    Public Function IsSpec2001(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 2001
    End Function

    Public Function IsSpec2004(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 2004
    End Function

    Public Function IsSpec2007(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 2007
    End Function

    Public Function IsSpec2010(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 2010
    End Function

    Public Function IsSpec2012(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 2012
    End Function

    Public Function IsSpec2016(ByVal Spec As Short) As Boolean
        Return SpecYear(Spec) = 2016
    End Function

    Public Function IsSpecASD(ByVal Spec As Short) As Boolean
        Return SpecKind(Spec) = 0 Or SpecKind(Spec) = 2
    End Function

    Public Function IsSpecLRFD(ByVal Spec As Short) As Boolean
        Return SpecKind(Spec) = 1 Or SpecKind(Spec) = 3
    End Function

    ''' <summary>
    ''' Limit states design, which only the Canadian specs use.
    ''' </summary>
    Public Function IsSpecLSD(ByVal Spec As Short) As Boolean
        Return SpecKind(Spec) = 4
    End Function

    Public Function IsSpecCan(ByVal Spec As Short) As Boolean
        Return IsSpecLSD(Spec)
    End Function

    Public Function Min(ByVal A As Single, ByVal B As Single) As Single
        If A < B Then Return A
        Return B
    End Function

    Public Function Max(ByVal ParamArray Values() As Single) As Single
        Max = Values(0)
        For Each V As Single In Values
            If V > Max Then Max = V
        Next
    End Function

    Public Sub Swap(ByRef A As Single, ByRef B As Single)
        Dim T As Single = A
        A = B
        B = T
    End Sub
End Module
End Namespace
