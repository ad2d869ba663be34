' Declares the COM-visible Short enumerations of the CFS10 interface: note bits, section shapes,
' design specifications and flange positions. Each carries a fixed Guid, so COM clients keep
' binding to the same type identity. Changing a Guid or a member value breaks clients built
' against the old one.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Namespace CFS10
#Region " Enumerations "
    ''' <summary>
    ''' Each member is a single bit, so notes combine with Or: SlenderElement Or ConnectorSpacing is
    ''' 130, and all eight together make 255.
    ''' </summary>
    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769307")>
    Public Enum NoteFlags As Short
        ThinTubeWall = 1
        SlenderElement = 2
        LongEdgeStiffener = 4
        EdgeStiffenerAngle = 8
        SlenderColumn = 16
        SheathedColumnLimits = 32
        SheathedColumnFastener = 64
        ConnectorSpacing = 128
    End Enum

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769304")>
    Public Enum SectionType As Short
        ''' <summary>
        ''' Unknown is 0, the value a newly created field of this type holds.
        ''' </summary>
        Unknown = 0
        Cee = 1
        CeeStiffened = 2
        Zee = 3
        ZeeStiffened = 4
        DoubleCee = 5
        DoubleCeeStiffened = 6
        Box = 7
        Tube = 8
        Angle = 9
        AngleStiffened = 10
        Hat = 11
        Cylinder = 12
    End Enum


    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769305")>
    Public Enum Specification As Short
        ''' <summary>
        ''' Implicit values run 0 to 31, for example NAS2010MexASD = 19, and they match
        ''' CFS.Specifications member for member.
        ''' </summary>
        AISI1999ASD
        AISI1999LRFD
        NAS2001USASD
        NAS2001USLRFD
        NAS2001MexASD
        NAS2001MexLRFD
        NAS2001CanLSD
        NAS2004USASD
        NAS2004USLRFD
        NAS2004MexASD
        NAS2004MexLRFD
        NAS2004CanLSD
        NAS2007USASD
        NAS2007USLRFD
        NAS2007MexASD
        NAS2007MexLRFD
        NAS2007CanLSD
        NAS2010USASD
        NAS2010USLRFD
        NAS2010MexASD
        NAS2010MexLRFD
        NAS2010CanLSD
        NAS2012USASD
        NAS2012USLRFD
        NAS2012MexASD
        NAS2012MexLRFD
        NAS2012CanLSD
        NAS2016USASD
        NAS2016USLRFD
        NAS2016MexASD
        NAS2016MexLRFD
        NAS2016CanLSD
    End Enum

    <ComVisible(True)>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769306")>
    Public Enum Flange As Short
        None = 0
        Bottom = 1
        Top = 2
        Left = 3
        Right = 4
    End Enum

#End Region
End Namespace
