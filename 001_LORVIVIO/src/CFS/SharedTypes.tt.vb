' Defines the byte-sized enumerations and plain field structures shared within the CFS namespace:
' stress and load directions, load kinds, flanges, clipboard content, web shapes, design
' specifications, support restraints, loadings, and records for section input, element geometry,
' ribs, buckling ranges and thickness entries. Several enums start at 1 rather than 0, so a
' zero-initialised field of those types matches no named member. All types are Friend, so they are
' visible only inside this assembly.
Namespace CFS
#Region " Enumerations "

    ''' <summary>
    ''' Values run from dirLT = 1 to dirSH = 5, so a default Byte of 0 matches no member.
    ''' </summary>
    Friend Enum StressDirections As Byte
        dirLT = 1 'Longitudinal Tension
        dirLC 'Longitudinal Compression
        dirTT 'Transversal Tension
        dirTC 'Transversal Compression
        dirSH 'Shear
    End Enum

    Friend Enum LoadDirections As Byte
        dirY = 1 'Vertical Load
        dirX 'Lateral Load
        dirA 'Axial Load
    End Enum

    Friend Enum LoadTypes As Byte
        loadDist = 1 'Distributed load
        loadConc 'Concentrated load
        loadAxial 'Axial Force load
    End Enum

    ''' <summary>
    ''' Values run 0 to 4 in the same order as CFS10.Flange, so flgTop and Flange.Top both equal 2.
    ''' </summary>
    Friend Enum Flanges As Byte
        flgNone = 0 'Web
        flgBottom 'Bottom flange
        flgTop 'Top flange
        flgLeft 'Left flange
        flgRight 'Right flange
    End Enum

    Friend Enum EffectivePropertiesTypes As Byte
        effNet
        effGross
        effDefl 'Deflexion
    End Enum

    Friend Enum ClipBoardTypes As Byte
        cbNone = 0
        cbTextType
        cbElementType
        cbPartType
        cbRTF
        cbBeamType
        cbSupportType
        cbLoadType
        cbLdgType
        cbLFType
        cbCombType
        cbImage
    End Enum

    ''' <summary>
    ''' webNone is 1 rather than 0, so webDeck ends at 8.
    ''' </summary>
    Friend Enum WebTypes As Byte
        webNone = 1
        webSingle
        webDouble
        webNested
        webCee
        webZee
        webHat
        webDeck
    End Enum


    ''' <summary>
    ''' Values count up from 0 with none given explicitly. The two 1999 entries are 0 and 1, then
    ''' each edition adds five in the order USASD, USLRFD, MexASD, MexLRFD, CanLSD; for example
    ''' spc2010MexASD is 2 + 3×5 + 2 = 19. The 32 members line up value for value with
    ''' CFS10.Specification, and inserting one shifts every later value.
    ''' </summary>
    Friend Enum Specifications As Byte
        spc1999ASD
        spc1999LRFD
        spc2001USASD
        spc2001USLRFD
        spc2001MexASD
        spc2001MexLRFD
        spc2001CanLSD
        spc2004USASD
        spc2004USLRFD
        spc2004MexASD
        spc2004MexLRFD
        spc2004CanLSD
        spc2007USASD
        spc2007USLRFD
        spc2007MexASD
        spc2007MexLRFD
        spc2007CanLSD
        spc2010USASD
        spc2010USLRFD
        spc2010MexASD
        spc2010MexLRFD
        spc2010CanLSD
        spc2012USASD
        spc2012USLRFD
        spc2012MexASD
        spc2012MexLRFD
        spc2012CanLSD
        spc2016USASD
        spc2016USLRFD
        spc2016MexASD
        spc2016MexLRFD
        spc2016CanLSD
    End Enum

    ''' <summary>
    ''' Each value is a single bit, so restraints combine with Or: supX Or supRx is 9, and all five
    ''' together make 31, which fits in a Byte.
    ''' </summary>
    Friend Enum Supports As Byte
        supX = 1
        supY = 2
        supT = 4
        supRx = 8
        supRy = 16
    End Enum


    ''' <summary>
    ''' ldgB is 0 and the rest follow in order up to ldgE = 7.
    ''' </summary>
    Friend Enum Loadings As Byte
        ldgB = 0
        ldgD
        ldgL
        ldgP
        ldgLr
        ldgS
        ldgW
        ldgE
    End Enum

#End Region
#Region " Structures "

    ''' <summary>
    ''' Fields declared with Dim in a Structure are Public, and because this is a value type,
    ''' assigning one copies every field.
    ''' </summary>
    Friend Structure SectionWizard
        Dim SctType As Byte
        Dim ThicknessIndex As Short
        Dim Thickness As Single
        Dim SctDepth As Single
        Dim FlangeWid As Single
        Dim LipLen As Single
        Dim Rad As Single
        Dim WebAng As Single
        Dim LipAng As Single
        Dim RibSpa As Single
        Dim NumSpa As Short
    End Structure

    Friend Structure Element
        Dim Len As Single
        Dim Wid As Single
        Dim Ang As Single
        Dim Rad As Single
        Dim Web As Byte
        Dim K As Single
        Dim Hole As Single
        Dim Dist As Single
        Dim X0, Y0 As Single
        Dim X1, Y1 As Single
        Dim Xac, Yac As Single
        Dim Arc As Single
        Dim Xh0, Yh0 As Single
        Dim Xh1, Yh1 As Single
    End Structure

    Friend Structure InsertRibs
        Dim RibType As Byte
        Dim Side As Byte
        Dim RibHeight As Single
        Dim Angle As Single
        Dim RibWidth As Single
        Dim Radius As Single
        Dim NumRibs As Byte
    End Structure

    Friend Structure BuckleParameters
        Dim Lmin As Single
        Dim Lmax As Single
        Dim Fc As Single
        Dim Fbx As Single
        Dim Fby As Single
        Dim Resolution As Short
        Dim Adjust As Boolean
        Dim AltMethod As Boolean
        Dim Repeat As Boolean
        Dim intSection As Short
    End Structure

    Friend Structure Thickness
        Dim Name As String
        Dim j As Single
        Dim DefRad As Single
    End Structure

#End Region

End Namespace
