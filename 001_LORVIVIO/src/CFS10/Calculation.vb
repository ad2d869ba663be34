' Wraps a LORVIVIO.CFS.Section in a COM-visible calculation object. A caller first loads a section
' from a file or builds one from SectionData. It can then ask for gross, net or effective
' properties, strength, member and web crippling checks, or a drawable outline. Every public
' method first tests the license flag set by the constructor, and all but SectionProfile throw
' when no valid section is held. Strength results are cached by specification in intStrengthSpec
' and recomputed only when the specification changes or a new section replaces the old one. The
' private point, arc and outline classes only carry profile geometry back out.
Imports System.Runtime.InteropServices

Namespace CFS10
    ''' <summary>
    ''' CFS10 calculation object
    ''' </summary>
    <Guid("EC062BDD-238C-4FE4-86D3-7F506E769302")> _
    <ClassInterface(ClassInterfaceType.None)> _
    <ComVisible(True)> _
    Public Class Calculation
        Implements ICalculation

#Region "Private Structures for normalizing input and output"
        ''' <summary>
        ''' Simple point
        ''' </summary>
        Private Class SimplePoint
            Implements ISimplePoint

            ''' <summary>
            ''' X coordinate
            ''' </summary>
            Private dblX As Double
            ''' <summary>
            ''' Y coordinate
            ''' </summary>
            Private dblY As Double
            ''' <summary>
            ''' Creates a new point
            ''' </summary>
            Public Sub New()
                dblX = 0
                dblY = 0
            End Sub
            ''' <summary>
            ''' Creates a new point
            ''' </summary>
            ''' <param name="X">X coordinate</param>
            ''' <param name="Y">Y coordinate</param>
            Public Sub New(ByVal X As Double, ByVal Y As Double)
                dblX = X
                dblY = Y
            End Sub
            ''' <summary>
            ''' X coordinate
            ''' </summary>
            ''' <value>x coordinate</value>
            ''' <returns>x coordinate</returns>
            Public Property X As Double Implements ISimplePoint.X
                Get
                    Return dblX
                End Get
                Set(ByVal value As Double)
                    dblX = value
                End Set
            End Property
            ''' <summary>
            '''  Y coordinate
            ''' </summary>
            ''' <value>y coordinate</value>
            ''' <returns>y coordinate</returns>
            Public Property Y As Double Implements ISimplePoint.Y
                Get
                    Return dblY
                End Get
                Set(ByVal value As Double)
                    dblY = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' 2D Arc
        ''' </summary>
        Private Class SimpleArc2D
            Implements ISimpleArc2D

            ''' <summary>
            ''' Center, start and end points and sweep angle
            ''' </summary>
            Private _Center As ISimplePoint
            Private _Start As ISimplePoint
            Private _End As ISimplePoint
            ''' <summary>
            ''' The angle is Single while the point coordinates are Double; SectionProfile fills it
            ''' from an element's Arc value when it builds bend sides.
            ''' </summary>
            Private _Angle As Single
            ''' <summary>
            ''' Creates a new arc segment
            ''' </summary>
            ''' <param name="StartPoint">start point of the arc</param>
            ''' <param name="EndPoint">end point of the arc</param>
            ''' <param name="CenterPoint">center point</param>
            ''' <param name="Angle">sweep angle</param>
            Public Sub New(ByVal StartPoint As ISimplePoint, ByVal EndPoint As ISimplePoint, Optional ByVal CenterPoint As ISimplePoint = Nothing, Optional ByVal Angle As Single = 0)
                _Start = StartPoint
                _End = EndPoint
                _Center = CenterPoint
                ' A centre is what makes the side a curve. Without one, the sweep angle is forced
                ' to 0 whatever Angle was passed, and SectionProfile relies on this when it builds
                ' straight faces and end caps with a Nothing centre.
                If CenterPoint Is Nothing Then _Angle = 0 Else _Angle = Angle
            End Sub
            ''' <summary>
            ''' Center point
            ''' </summary>
            ''' <returns>center point</returns>
            ''' <value>point</value>
            ''' <remarks>returns nothing if arc is a fillet</remarks>
            Public Property CenterPoint As ISimplePoint Implements ISimpleArc2D.CenterPoint
                Get
                    Return _Center
                End Get
                Set(ByVal value As ISimplePoint)
                    _Center = value
                End Set
            End Property
            ''' <summary>
            ''' End point
            ''' </summary>
            ''' <value>point</value>
            ''' <returns>point</returns>
            Public Property EndPoint As ISimplePoint Implements ISimpleArc2D.EndPoint
                Get
                    Return _End
                End Get
                Set(ByVal value As ISimplePoint)
                    _End = value
                End Set
            End Property
            ''' <summary>
            ''' Sweep angle
            ''' </summary>
            ''' <value>angle</value>
            ''' <returns>angle</returns>
            ''' <remarks>returns 0 if fillet</remarks>
            Public Property SweepAngle As Single Implements ISimpleArc2D.SweepAngle
                Get
                    Return _Angle
                End Get
                Set(ByVal value As Single)
                    _Angle = value
                End Set
            End Property
            ''' <summary>
            ''' Start point
            ''' </summary>
            ''' <value>point</value>
            ''' <returns>point</returns>
            Public Property StartPoint As ISimplePoint Implements ISimpleArc2D.StartPoint
                Get
                    Return _Start
                End Get
                Set(ByVal value As ISimplePoint)
                    _Start = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Part outline
        ''' </summary>
        Private Class PartOutline
            Implements ISimpleOutline

            ''' <summary>
            ''' Number of sides in part
            ''' </summary>
            Private _NumSides As Integer
            ''' <summary>
            ''' List of sides
            ''' </summary>
            Private _Sides() As ISimpleArc2D
            ''' <summary>
            ''' Creates a new part outline
            ''' </summary>
            Public Sub New()
                _NumSides = 0
                ' The array starts with one slot holding Nothing while the count is 0. An empty
                ' outline therefore still enumerates one Nothing entry, and SideCount is the value
                ' to trust for how many sides exist.
                ReDim _Sides(0)
            End Sub
            ''' <summary>
            ''' Adds a side to the outline
            ''' </summary>
            ''' <param name="Side">side</param>
            Public Sub AddSide(ByVal Side As ISimpleArc2D)
                ' Grows the array by exactly one slot per call. The first call reuses the
                ' constructor's slot 0, the second makes slots 0–1, and so on, so once any side
                ' exists the array length equals _NumSides.
                _NumSides += 1
                ReDim Preserve _Sides(_NumSides - 1)
                _Sides(_NumSides - 1) = Side
            End Sub
            ''' <summary>
            ''' Number of sides
            ''' </summary>
            ''' <value>number</value>
            ''' <returns>number</returns>
            Public Property SideCount As Integer Implements ISimpleOutline.SideCount
                Get
                    Return _NumSides
                End Get
                Set(ByVal value As Integer)
                    ' Setting the count changes only _NumSides. The array is neither resized nor
                    ' trimmed, so a caller that sets it has to keep it within the array length.
                    _NumSides = value
                End Set
            End Property
            ''' <summary>
            ''' Sides in outline
            ''' </summary>
            ''' <value>list of sides</value>
            ''' <returns>list of sides</returns>
            Public Property Sides As System.Collections.Generic.IEnumerable(Of ISimpleArc2D) Implements ISimpleOutline.Sides
                Get
                    ' Returns the backing array itself. Because arrays are reference types, its
                    ' length and contents are exactly what AddSide built.
                    Return _Sides
                End Get
                Set(ByVal value As System.Collections.Generic.IEnumerable(Of ISimpleArc2D))
                    _Sides = value
                End Set
            End Property
        End Class
        ''' <summary>
        ''' Outline of a section
        ''' </summary>
        Private Class SectionOutline
            Implements ICFSShape
            ''' <summary>
            ''' Number of parts in outline
            ''' </summary>
            Private _NumParts As Integer
            ''' <summary>
            ''' List of outline's parts
            ''' </summary>
            Private _Outlines() As ISimpleOutline
            ''' <summary>
            ''' Creates a new section outline
            ''' </summary>
            Public Sub New()
                _NumParts = 0
                ' Same one-slot start as PartOutline: OutlineParts, not the enumeration, tells
                ' whether any part outline was added.
                ReDim _Outlines(0)
            End Sub
            ''' <summary>
            ''' Adds a new outline part
            ''' </summary>
            ''' <param name="Outline">outline</param>
            Public Sub AddOutline(ByVal Outline As ISimpleOutline)
                ' Appends one part outline per call. SectionProfile calls this once for each
                ' section part that has at least one element.
                _NumParts += 1
                ReDim Preserve _Outlines(_NumParts - 1)
                _Outlines(_NumParts - 1) = Outline
            End Sub
            ''' <summary>
            ''' Number of parts in outline
            ''' </summary>
            ''' <value>number of parts</value>
            ''' <returns>number of parts</returns>
            Public Property OutlineParts As Integer Implements ICFSShape.OutlineParts
                Get
                    Return _NumParts
                End Get
                Set(ByVal value As Integer)
                    ' Changes only the count; _Outlines keeps its size and contents.
                    _NumParts = value
                End Set
            End Property
            ''' <summary>
            ''' List of parts
            ''' </summary>
            ''' <value>list of parts</value>
            ''' <returns>list of parts</returns>
            Public Property Outlines As System.Collections.Generic.IEnumerable(Of ISimpleOutline) Implements ICFSShape.Outlines
                Get
                    Return _Outlines
                End Get
                Set(ByVal value As System.Collections.Generic.IEnumerable(Of ISimpleOutline))
                    _Outlines = value
                End Set
            End Property
        End Class
#End Region

#Region "Private variables"
        ''' <summary>
        ''' Section currently analyzed
        ''' </summary>
        Private Sct As LORVIVIO.CFS.Section
        ''' <summary>
        ''' True if a valid section has been loaded
        ''' </summary>
        Private blnValidSection As Boolean
        ''' <summary>
        ''' True if a valid license has been found
        ''' </summary>
        Private blnInitialized As Boolean
        ''' <summary>
        ''' Strength effects currently loaded
        ''' </summary>
        Private intStrengthSpec As Specification
#End Region

#Region "Public functions"
        ''' <summary>
        ''' Creates a new calculation
        ''' </summary>
        Public Sub New()
            'Initialize license and get license type
            blnInitialized = InitializeLicense()

            'Initialize material database
            LORVIVIO.CFS.CFS.iMaterial = 0
            ' The material table, units and trace switches are held on shared LORVIVIO.CFS
            ' members, so creating any Calculation resets them process-wide. The license result is
            ' the only part of this setup kept per instance, in blnInitialized.
            LORVIVIO.CFS.CFS.Materials(0) = New LORVIVIO.CFS.MaterialType
            ' The default material is a clone taken right after slot 0 has been replaced with a
            ' fresh MaterialType.
            LORVIVIO.CFS.CFS.MaterialDefault = LORVIVIO.CFS.CFS.Materials(0).Clone

            'Initialize units
            LORVIVIO.CFS.Units.InitializeFormats()
            LORVIVIO.CFS.Units.InitializeUnits()
            LORVIVIO.CFS.CFSBase.RegistryUnits(0)

            'Set tracing
            LORVIVIO.CFS.CFS.blnTraceStrength = True
            ' These switches are set once here and never turned off in this class. Strength,
            ' MemberCheck and WebCheck copy LORVIVIO.CFS.CFS.strTrace into their fTrace results,
            ' while EffectiveProperties reads Sct.PropEff.Trace instead.
            LORVIVIO.CFS.CFS.blnTraceMemberChk = True
            LORVIVIO.CFS.CFS.blnTraceWebCrip = True
            LORVIVIO.CFS.CFS.blnTraceEffProp = True

            'No strength effects loaded yet
            intStrengthSpec = -1
        End Sub
        ''' <summary>
        ''' Initializes sentinel or standalone licenses
        ''' </summary>
        ''' <returns>true if a valid license has been found</returns>
        Private Function InitializeLicense() As Boolean
            ' Never set to True. The method returns True only from the three license branches
            ' below.
            Dim blnResult As Boolean = False

            'Set license type to unknown
            LORVIVIO.CFS.CFS.intLicenseType = LORVIVIO.CFS.CFS.LicenseTypes.None

            'Look for a sub-license
            If LORVIVIO.CFS.CFSBase.CheckSubLicense Then
                ' A sub-license wins outright: no computer code is generated, and neither the
                ' standalone nor the sentinel lookup is tried.
                LORVIVIO.CFS.CFS.intLicenseType = LORVIVIO.CFS.CFS.LicenseTypes.Sublicense
                Return True
            End If

            'Generate computer code
            LORVIVIO.CFS.CFS.strComputerCode = LORVIVIO.CFS.CFS.GetComputerCode

            'Look for a standalone license
            If LORVIVIO.CFS.CFS.CheckLicenseUnits(1) Then
                ' strComputerCode is assigned just above, so it is already set before both the
                ' standalone and the sentinel checks run.
                LORVIVIO.CFS.CFS.intLicenseType = LORVIVIO.CFS.CFS.LicenseTypes.Standalone
                Return True
            End If

            'Look for a sentinel license
            LORVIVIO.CFS.CFSBase.GetSentinelServer()
            ' The sentinel server is looked up first, then CFS.InitializeLicense(False) decides.
            ' This branch does not assign intLicenseType itself. LoadSection and DefineSection
            ' repeat a CheckSentinelPro test only when intLicenseType equals Network.
            If LORVIVIO.CFS.CFS.InitializeLicense(False) Then Return True

            ' Reached only when no branch found a license. The constructor stores this False in
            ' blnInitialized, after which every public method refuses to work.
            Return blnResult
        End Function
        ''' <summary>
        ''' Loads a section from a file
        ''' </summary>
        ''' <param name="Filename">file name</param>
        ''' <param name="Fy"> yield stress</param>
        ''' <param name="Fu">tensile stress</param>
        ''' <param name="ColdWork">if true, cold worked zones will be identified</param>
        Public Sub LoadSection(Filename As String, Optional Fy As Single = 0, Optional Fu As Single = 0, Optional ColdWork As Boolean = False) Implements ICalculation.LoadSection
            Dim strMsg As String = String.Empty
            Dim ind As Short

            ' Cleared first so that any exception below leaves the object reporting no valid
            ' section. Sct is replaced a few lines down, so the previously held section is gone
            ' even if this load then fails.
            blnValidSection = False

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")
            ' Network licenses are rechecked on every load. Other license types rely only on the
            ' check made in the constructor.
            If LORVIVIO.CFS.CFS.intLicenseType = LORVIVIO.CFS.CFS.LicenseTypes.Network Then
                If Not LORVIVIO.CFS.CFSBase.CheckSentinelPro() Then Throw New CalculationException("No license found")
            End If

            'Check file name
            Sct = New LORVIVIO.CFS.Section()
            ' A file name may carry a suffix after '|'. Only the text before the first '|' has to
            ' exist on disk, while Sct.Load still receives the whole string; for example
            ' 'beam.cfs|2' checks for 'beam.cfs'.
            ind = InStr(Filename, "|")
            If ind > 0 Then
                If Not System.IO.File.Exists(Left(Filename, ind - 1)) Then Throw New System.IO.FileNotFoundException
            Else
                If Not System.IO.File.Exists(Filename) Then Throw New System.IO.FileNotFoundException
            End If

            'Load section from file
            If Not Sct.Load(Filename, strMsg) Then Throw New CalculationException("Error loading section: " & strMsg)

            'Apply material definition if any
            If Not (Fy = 0 And Fu = 0) Then
                ' Material overrides apply only when at least one of Fy and Fu is nonzero. With
                ' both left at 0, the section keeps the material read from the file.
                Dim mat As LORVIVIO.CFS.MaterialType = Sct.Material
                mat.Name = "Carbon Steel"
                ' A missing Fy is taken from the file's Fy(2) and then still range-checked, so a
                ' stored value outside 10–150 also throws here.
                If Fy = 0 Then Fy = Sct.Material.Fy(2)
                If Fy < 10 Or Fy > 150 Then Throw New CalculationException("Invalid yield stress")
                ' Fu defaults to Fy and must lie between Fy and 2.5×Fy, so Fy = 50 allows 50 to
                ' 125. CreateSection accepts only up to 2×Fy for the same pair.
                If Fu = 0 Then Fu = Fy
                If Fu < Fy Or Fu > 2.5 * Fy Then Throw New CalculationException("Invalid tensile strength")
                ' Runs with the final Fy value, before the material arrays are overwritten below.
                LORVIVIO.CFS.CFSBase.ModifyDSMValues(Sct, Fy)
                ' Indexes 1–4 get the same Eo constant and Fy, with N = 0. Index 5 gets its own Eo
                ' constant and 0.6×Fy, so Fy = 50 gives 30 there.
                mat.Eo(1) = 29500 : mat.Fy(1) = Fy : mat.N(1) = 0
                mat.Eo(2) = 29500 : mat.Fy(2) = Fy : mat.N(2) = 0
                mat.Eo(3) = 29500 : mat.Fy(3) = Fy : mat.N(3) = 0
                mat.Eo(4) = 29500 : mat.Fy(4) = Fy : mat.N(4) = 0
                mat.Eo(5) = 11300 : mat.Fy(5) = 0.6 * Fy : mat.N(5) = 0
                ' Fu, FuMin and FuMax all collapse to the one tensile value, and FyMin to Fy, so
                ' no strength range survives the override.
                mat.Fu = Fu
                mat.FyMin = Fy
                mat.FuMin = Fu
                mat.FuMax = Fu
            End If

            'Set cold work option
            Sct.ColdWork = ColdWork

            'Get section properties
            Sct.CalcProperties(strMsg, False)
            ' CalcProperties reports failure through Sct.SctProp and its reason through strMsg.
            ' That is why the flag is tested after the call rather than a return value.
            If Not Sct.SctProp Then Throw New CalculationException("Properties error: " & strMsg)

            'Check for valid license
            If Not LORVIVIO.CFS.CFS.DeductLicenseUnits(1) Then Throw New CalculationException("No license found")

            'section has been successfully loaded but there is no specific strength properties yet
            blnValidSection = True
            ' License units are taken only after properties succeed, so a load that throws earlier
            ' consumes none. Resetting intStrengthSpec to −1, which no valid specification code
            ' equals, forces the next strength-based call to run CalcStrength for this section.
            intStrengthSpec = -1
        End Sub
        ''' <summary>
        ''' Defines a new section
        ''' </summary>
        ''' <param name="SctData">section data</param>
        Public Sub DefineSection(ByVal SctData As SectionData) Implements ICalculation.DefineSection
            Dim strMsg = String.Empty

            ' Follows the same order as LoadSection: clear validity, check the license, build the
            ' section, compute properties, deduct a unit, and only then mark the section valid.
            blnValidSection = False

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")
            If LORVIVIO.CFS.CFS.intLicenseType = LORVIVIO.CFS.CFS.LicenseTypes.Network Then
                If Not LORVIVIO.CFS.CFSBase.CheckSentinelPro() Then Throw New CalculationException("No license found")
            End If

            'Create section
            Sct = CreateSection(SctData)
            ' CreateSection reports bad input by throwing CalculationException, so this Nothing
            ' test is only a second guard on its result.
            If IsNothing(Sct) Then
                Throw New CalculationException("Invalid section definition")
            End If

            'Get section properties
            Sct.CalcProperties(strMsg, False)
            ' For double channels CreateSection has already run CalcProperties once and then
            ' cleared SctProp. This call's outcome therefore decides whether the section is
            ' accepted, and it runs with the warping override in place.
            If Not Sct.SctProp Then Throw New CalculationException("Properties error: " & strMsg)

            'Check for valid license
            If Not LORVIVIO.CFS.CFS.DeductLicenseUnits(1) Then Throw New CalculationException("No license found")

            'section has been successfully loaded but there is no specific strength properties yet
            blnValidSection = True
            ' Drops any cached strength, since it belonged to the previous section.
            intStrengthSpec = -1
        End Sub
        ''' <summary>
        ''' Creates a new cold-formed section
        ''' </summary>
        ''' <param name="SctData">section definition</param>
        ''' <returns>newly created section</returns>
        Private Function CreateSection(ByVal SctData As SectionData) As LORVIVIO.CFS.Section
            ' blnFull starts False and is handed to each part's Geometry call. strMsg collects
            ' geometry and property messages for the exceptions below.
            Dim blnFull As Boolean
            Dim strMsg As String = String.Empty
            Dim Sct As LORVIVIO.CFS.Section

            'Assume failure
            CreateSection = Nothing

            'Check section data
            With SctData
                ' Every range is checked before anything is built, so out-of-range input throws
                ' without creating a section. Angles are in radians, and 5π/6 (150°) is the upper
                ' limit for both web and lip angles.
                If .fThickness < 0.001 Or .fThickness > 1 Then Throw New CalculationException("Invalid thickness")
                If .fRadius < 0 Or .fRadius > 10 Then Throw New CalculationException("Invalid radius")
                If .fDepth < 0.5 Or .fDepth > 60 Then Throw New CalculationException("Invalid section depth")
                If .fFlange < 0.5 Or .fFlange > 30 Then Throw New CalculationException("Invalid flange width")
                If .fLip < 0 Or .fLip > 10 Then Throw New CalculationException("Invalid lip length")
                If .fWebAngle < 0 Or .fWebAngle > 5 * Math.PI / 6 Then Throw New CalculationException("Invalid web angle")
                If .fLipAngle < 0 Or .fLipAngle > 5 * Math.PI / 6 Then Throw New CalculationException("Invalid lip angle")
                ' Fy must be 10–150 and Fu between Fy and 2×Fy; with Fy = 50, Fu may be 50 to 100.
                If .fFy < 10 Or .fFy > 150 Then Throw New CalculationException("Invalid yield stress")
                If .fFu < .fFy Or .fFu > 2 * .fFy Then Throw New CalculationException("Invalid tensile strength")
                ' Only type codes 1–12 pass this check. The build Select Case below names twelve
                ' SectionType members, one branch each.
                If .fSctType < 1 Or .fSctType > 12 Then Throw New CalculationException("Invalid section type")
                ' Connector spacing may be 0–1200 and the net section length ratio 0–0.5.
                If .fConnSpacing < 0 Or .fConnSpacing > 1200 Then Throw New CalculationException("Invalid connector spacing")
                If .fNetRatio < 0 Or .fNetRatio > 0.5 Then Throw New CalculationException("Invalid net section length ratio")
                Select Case .fSctType
                    Case SectionType.CeeStiffened, SectionType.ZeeStiffened, SectionType.DoubleCeeStiffened, SectionType.AngleStiffened, SectionType.Hat
                        ' Types with stiffening lips, Hat included, need a lip of at least 0.1 and
                        ' a lip angle of at least π/6 (30°). These limits are stricter than the
                        ' general 0–10 and 0–5π/6 ranges above.
                        If .fLip < 0.1 Then Throw New CalculationException("Invalid lip length")
                        If .fLipAngle < Math.PI / 6 Then Throw New CalculationException("Invalid lip angle")
                End Select
                Select Case .fSctType
                    Case SectionType.Zee, SectionType.ZeeStiffened, SectionType.Angle, SectionType.AngleStiffened, SectionType.Hat
                        ' Sloped webs and legs need at least π/6. The Zee and Hat web length
                        ' divides by sin θ, which is 0.5 at π/6, so the web is then about twice
                        ' the depth.
                        If .fWebAngle < Math.PI / 6 Then Throw New CalculationException("Invalid web angle")
                End Select

                'Set revision date and by, no job or description name yet, etc.
                .fRevDate = Now()
                .fRevUser = "Calling Application"
                .fProject = ""
            End With

            'Create a new section 
            Sct = New LORVIVIO.CFS.Section

            'Use Carbon Steel material with specified yield and tensile stress
            With Sct.Material
                ' Fy(1) to Fy(4) take the given yield stress and Fy(5) takes 0.6 of it, so fFy =
                ' 50 yields 30. Fu, FuMin and FuMax all take fFu.
                .Name = "Carbon Steel"
                .FyMin = SctData.fFy
                .Fy(1) = SctData.fFy
                .Fy(2) = SctData.fFy
                .Fy(3) = SctData.fFy
                .Fy(4) = SctData.fFy
                .Fy(5) = 0.6 * SctData.fFy
                .Fu = SctData.fFu
                .FuMin = .Fu
                .FuMax = .Fu
            End With

            'Set cold-worked effective area and spacing of connectors
            With Sct
                .ColdWork = SctData.ColdWork
                .ConnSpacing = SctData.ConnSpacing
                .NetRatio = SctData.NetRatio
            End With

            'Create sections elements
            Select Case SctData.fSctType
                Case SectionType.Cee
                    ' Elements are listed in path order, with Ang as the heading measured from +x.
                    ' A flange heading −x (π), the web heading up (π/2) and a flange heading +x
                    ' (0) trace a channel that opens toward +x.
                    Sct.Description = "Channel"
                    Sct.Part(1).Name = "Channel"
                    Sct.Part(1).Element(1).Len = SctData.fFlange
                    Sct.Part(1).Element(1).Ang = Math.PI
                    ' Web codes are written as given in each case. This class never reads them
                    ' back; SectionData classifies by angles, lengths and placement only.
                    Sct.Part(1).Element(1).Web = 2
                    Sct.Part(1).Element(2).Len = SctData.fDepth
                    Sct.Part(1).Element(2).Ang = Math.PI / 2
                    Sct.Part(1).Element(2).Web = 5
                    Sct.Part(1).Element(3).Len = SctData.fFlange
                    Sct.Part(1).Element(3).Ang = 0
                    Sct.Part(1).Element(3).Web = 2
                    ' nElem and nPart must match the elements filled in, because every later loop
                    ' in this class runs from 1 to these counts.
                    Sct.Part(1).nElem = 3
                    Sct.nPart = 1
                Case SectionType.CeeStiffened
                    Sct.Description = "Channel"
                    Sct.Part(1).Name = "Stiffened Channel"
                    ' Tracing a lip angle of π/2 from (0,0): the first lip heads down (3π/2) to
                    ' (0,−L), the flange goes left to (−F,−L), and the web rises by D. The top
                    ' flange then returns right and the last lip heads down (−π/2), so both lips
                    ' turn inward.
                    Sct.Part(1).Element(1).Len = SctData.fLip
                    Sct.Part(1).Element(1).Ang = Math.PI + SctData.fLipAngle
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = SctData.fFlange
                    Sct.Part(1).Element(2).Ang = Math.PI
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).Element(3).Len = SctData.fDepth
                    Sct.Part(1).Element(3).Ang = Math.PI / 2
                    Sct.Part(1).Element(3).Web = 5
                    Sct.Part(1).Element(4).Len = SctData.fFlange
                    Sct.Part(1).Element(4).Ang = 0
                    Sct.Part(1).Element(4).Web = 2
                    Sct.Part(1).Element(5).Len = SctData.fLip
                    Sct.Part(1).Element(5).Ang = -SctData.fLipAngle
                    Sct.Part(1).Element(5).Web = 1
                    Sct.Part(1).nElem = 5
                    Sct.nPart = 1
                Case SectionType.Zee
                    Sct.Description = "Zee"
                    Sct.Part(1).Name = "Zee"
                    ' Both flanges head +x on either side of the sloped web, which gives the Z
                    ' shape rather than a channel.
                    Sct.Part(1).Element(1).Len = SctData.fFlange
                    Sct.Part(1).Element(1).Ang = 0
                    Sct.Part(1).Element(1).Web = 2
                    ' The sloped web spans the depth less the thickness's vertical projection:
                    ' (depth − t·cos θ)/sin θ. Depth 8, t 0.1 and θ = π/2 give 8; θ = π/3 gives (8
                    ' − 0.05)/0.866 ≈ 9.18.
                    Sct.Part(1).Element(2).Len = (SctData.fDepth - SctData.fThickness * Math.Cos(SctData.fWebAngle)) / Math.Sin(SctData.fWebAngle)
                    Sct.Part(1).Element(2).Ang = SctData.fWebAngle
                    Sct.Part(1).Element(2).Web = 6
                    Sct.Part(1).Element(3).Len = SctData.fFlange
                    Sct.Part(1).Element(3).Ang = 0
                    Sct.Part(1).Element(3).Web = 2
                    Sct.Part(1).nElem = 3
                    Sct.nPart = 1
                Case SectionType.ZeeStiffened
                    Sct.Description = "Zee"
                    Sct.Part(1).Name = "Stiffened Zee"
                    Sct.Part(1).Element(1).Len = SctData.fLip
                    ' Both lips head −φ. With φ = π/2 the first lip stands up from the start of
                    ' the bottom flange and the last hangs down from the end of the top flange, so
                    ' both face the web side.
                    Sct.Part(1).Element(1).Ang = -SctData.fLipAngle
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = SctData.fFlange
                    Sct.Part(1).Element(2).Ang = 0
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).Element(3).Len = (SctData.fDepth - SctData.fThickness * Math.Cos(SctData.fWebAngle)) / Math.Sin(SctData.fWebAngle)
                    Sct.Part(1).Element(3).Ang = SctData.fWebAngle
                    Sct.Part(1).Element(3).Web = 6
                    Sct.Part(1).Element(4).Len = SctData.fFlange
                    Sct.Part(1).Element(4).Ang = 0
                    Sct.Part(1).Element(4).Web = 2
                    Sct.Part(1).Element(5).Len = SctData.fLip
                    Sct.Part(1).Element(5).Ang = -SctData.fLipAngle
                    Sct.Part(1).Element(5).Web = 1
                    Sct.Part(1).nElem = 5
                    Sct.nPart = 1
                Case SectionType.DoubleCee
                    Sct.Description = "Double Channel"
                    ' Part 1 repeats the plain channel layout; part 2 mirrors it with flanges
                    ' heading 0 then π. The two parts are positioned after their geometry is
                    ' built, further down.
                    Sct.Part(1).Name = "Right Channel"
                    Sct.Part(1).Element(1).Len = SctData.fFlange
                    Sct.Part(1).Element(1).Ang = Math.PI
                    Sct.Part(1).Element(1).Web = 2
                    Sct.Part(1).Element(2).Len = SctData.fDepth
                    Sct.Part(1).Element(2).Ang = Math.PI / 2
                    Sct.Part(1).Element(2).Web = 3
                    Sct.Part(1).Element(3).Len = SctData.fFlange
                    Sct.Part(1).Element(3).Ang = 0
                    Sct.Part(1).Element(3).Web = 2
                    Sct.Part(1).nElem = 3
                    ' ReDim Preserve grows the part array to index 2 while keeping part 1. The new
                    ' slot must then be filled with a New Part before its elements can be set.
                    ReDim Preserve Sct.Part(2)
                    Sct.Part(2) = New LORVIVIO.CFS.Part
                    Sct.Part(2).Name = "Left Channel"
                    Sct.Part(2).Element(1).Len = SctData.fFlange
                    Sct.Part(2).Element(1).Ang = 0
                    Sct.Part(2).Element(1).Web = 2
                    Sct.Part(2).Element(2).Len = SctData.fDepth
                    Sct.Part(2).Element(2).Ang = Math.PI / 2
                    Sct.Part(2).Element(2).Web = 3
                    Sct.Part(2).Element(3).Len = SctData.fFlange
                    Sct.Part(2).Element(3).Ang = Math.PI
                    Sct.Part(2).Element(3).Web = 2
                    Sct.Part(2).nElem = 3
                    Sct.nPart = 2
                Case SectionType.DoubleCeeStiffened
                    Sct.Description = "Double Channel"
                    Sct.Part(1).Name = "Right Channel"
                    ' Each part uses the stiffened channel layout. Part 2 is mirrored: its lips
                    ' head −φ first and π+φ last, so they still turn inward.
                    Sct.Part(1).Element(1).Len = SctData.fLip
                    Sct.Part(1).Element(1).Ang = Math.PI + SctData.fLipAngle
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = SctData.fFlange
                    Sct.Part(1).Element(2).Ang = Math.PI
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).Element(3).Len = SctData.fDepth
                    Sct.Part(1).Element(3).Ang = Math.PI / 2
                    Sct.Part(1).Element(3).Web = 3
                    Sct.Part(1).Element(4).Len = SctData.fFlange
                    Sct.Part(1).Element(4).Ang = 0
                    Sct.Part(1).Element(4).Web = 2
                    Sct.Part(1).Element(5).Len = SctData.fLip
                    Sct.Part(1).Element(5).Ang = -SctData.fLipAngle
                    Sct.Part(1).Element(5).Web = 1
                    Sct.Part(1).nElem = 5
                    ReDim Preserve Sct.Part(2)
                    Sct.Part(2) = New LORVIVIO.CFS.Part
                    Sct.Part(2).Name = "Left Channel"
                    Sct.Part(2).Element(1).Len = SctData.fLip
                    Sct.Part(2).Element(1).Ang = -SctData.fLipAngle
                    Sct.Part(2).Element(1).Web = 1
                    Sct.Part(2).Element(2).Len = SctData.fFlange
                    Sct.Part(2).Element(2).Ang = 0
                    Sct.Part(2).Element(2).Web = 2
                    Sct.Part(2).Element(3).Len = SctData.fDepth
                    Sct.Part(2).Element(3).Ang = Math.PI / 2
                    Sct.Part(2).Element(3).Web = 3
                    Sct.Part(2).Element(4).Len = SctData.fFlange
                    Sct.Part(2).Element(4).Ang = Math.PI
                    Sct.Part(2).Element(4).Web = 2
                    Sct.Part(2).Element(5).Len = SctData.fLip
                    Sct.Part(2).Element(5).Ang = Math.PI + SctData.fLipAngle
                    Sct.Part(2).Element(5).Web = 1
                    Sct.Part(2).nElem = 5
                    Sct.nPart = 2
                Case SectionType.Box
                    Sct.Description = "Box"
                    ' Uses the same element layout as the stiffened double channel but a different
                    ' web code, and part 1 is named Left Channel. The two types are told apart
                    ' later by XPosition, which is set in opposite senses for them.
                    Sct.Part(1).Name = "Left Channel"
                    Sct.Part(1).Element(1).Len = SctData.fLip
                    Sct.Part(1).Element(1).Ang = Math.PI + SctData.fLipAngle
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = SctData.fFlange
                    Sct.Part(1).Element(2).Ang = Math.PI
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).Element(3).Len = SctData.fDepth
                    Sct.Part(1).Element(3).Ang = Math.PI / 2
                    Sct.Part(1).Element(3).Web = 5
                    Sct.Part(1).Element(4).Len = SctData.fFlange
                    Sct.Part(1).Element(4).Ang = 0
                    Sct.Part(1).Element(4).Web = 2
                    Sct.Part(1).Element(5).Len = SctData.fLip
                    Sct.Part(1).Element(5).Ang = -SctData.fLipAngle
                    Sct.Part(1).Element(5).Web = 1
                    Sct.Part(1).nElem = 5
                    ReDim Preserve Sct.Part(2)
                    Sct.Part(2) = New LORVIVIO.CFS.Part
                    Sct.Part(2).Name = "Right Channel"
                    Sct.Part(2).Element(1).Len = SctData.fLip
                    Sct.Part(2).Element(1).Ang = -SctData.fLipAngle
                    Sct.Part(2).Element(1).Web = 1
                    Sct.Part(2).Element(2).Len = SctData.fFlange
                    Sct.Part(2).Element(2).Ang = 0
                    Sct.Part(2).Element(2).Web = 2
                    Sct.Part(2).Element(3).Len = SctData.fDepth
                    Sct.Part(2).Element(3).Ang = Math.PI / 2
                    Sct.Part(2).Element(3).Web = 5
                    Sct.Part(2).Element(4).Len = SctData.fFlange
                    Sct.Part(2).Element(4).Ang = Math.PI
                    Sct.Part(2).Element(4).Web = 2
                    Sct.Part(2).Element(5).Len = SctData.fLip
                    Sct.Part(2).Element(5).Ang = Math.PI + SctData.fLipAngle
                    Sct.Part(2).Element(5).Web = 1
                    Sct.Part(2).nElem = 5
                    Sct.nPart = 2
                Case SectionType.Tube
                    ' Four sides heading 0, π/2, π and 3π/2 walk once around a fFlange by fDepth
                    ' rectangle. Closed marks that the last side meets the first.
                    Sct.Description = "Tube"
                    Sct.Part(1).Name = "Tube"
                    Sct.Part(1).Element(1).Len = SctData.fFlange
                    Sct.Part(1).Element(1).Ang = 0
                    Sct.Part(1).Element(1).Web = 2
                    Sct.Part(1).Element(2).Len = SctData.fDepth
                    Sct.Part(1).Element(2).Ang = Math.PI / 2
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).Element(3).Len = SctData.fFlange
                    Sct.Part(1).Element(3).Ang = Math.PI
                    Sct.Part(1).Element(3).Web = 2
                    Sct.Part(1).Element(4).Len = SctData.fDepth
                    Sct.Part(1).Element(4).Ang = 3 * Math.PI / 2
                    Sct.Part(1).Element(4).Web = 2
                    Sct.Part(1).nElem = 4
                    Sct.Part(1).Closed = True
                    Sct.nPart = 1
                Case SectionType.Angle
                    Sct.Description = "Angle"
                    Sct.Part(1).Name = "Angle"
                    Sct.Part(1).Element(1).Len = SctData.fFlange
                    ' The legs head π−θ then θ, mirror images about the vertical, and the included
                    ' angle between them is 2θ. θ = π/4 gives headings 3π/4 and π/4 with a right
                    ' angle between; θ = π/6 gives π/3.
                    Sct.Part(1).Element(1).Ang = Math.PI - SctData.fWebAngle
                    Sct.Part(1).Element(1).Web = 2
                    Sct.Part(1).Element(2).Len = SctData.fFlange
                    Sct.Part(1).Element(2).Ang = SctData.fWebAngle
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).nElem = 2
                    Sct.nPart = 1
                Case SectionType.AngleStiffened
                    Sct.Description = "Angle"
                    Sct.Part(1).Name = "Stiffened Angle"
                    Sct.Part(1).Element(1).Len = SctData.fLip
                    ' A lip heading π+φ comes before the first leg and one heading −φ after the
                    ' second. SectionData later recovers φ from the turn into the first leg.
                    Sct.Part(1).Element(1).Ang = Math.PI + SctData.fLipAngle
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = SctData.fFlange
                    Sct.Part(1).Element(2).Ang = Math.PI - SctData.fWebAngle
                    Sct.Part(1).Element(2).Web = 2
                    Sct.Part(1).Element(3).Len = SctData.fFlange
                    Sct.Part(1).Element(3).Ang = SctData.fWebAngle
                    Sct.Part(1).Element(3).Web = 2
                    Sct.Part(1).Element(4).Len = SctData.fLip
                    Sct.Part(1).Element(4).Ang = -SctData.fLipAngle
                    Sct.Part(1).Element(4).Web = 1
                    Sct.Part(1).nElem = 4
                    Sct.nPart = 1
                Case SectionType.Hat
                    Sct.Description = "Hat"
                    Sct.Part(1).Name = "Hat"
                    ' One length serves both sloped webs, from the same formula as the Zee web, so
                    ' the hat is symmetric. Lips and top flange all head +x, and the second web
                    ' heads −θ.
                    Dim webLength As Single
                    webLength = (SctData.fDepth - SctData.fThickness * Math.Cos(SctData.fWebAngle)) / Math.Sin(SctData.fWebAngle)
                    Sct.Part(1).Element(1).Len = SctData.fLip
                    Sct.Part(1).Element(1).Ang = 0
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = webLength
                    Sct.Part(1).Element(2).Ang = SctData.fWebAngle
                    Sct.Part(1).Element(2).Web = 7
                    Sct.Part(1).Element(3).Len = SctData.fFlange
                    Sct.Part(1).Element(3).Ang = 0
                    Sct.Part(1).Element(3).Web = 2
                    Sct.Part(1).Element(4).Len = webLength
                    Sct.Part(1).Element(4).Ang = -SctData.fWebAngle
                    Sct.Part(1).Element(4).Web = 7
                    Sct.Part(1).Element(5).Len = SctData.fLip
                    Sct.Part(1).Element(5).Ang = 0
                    Sct.Part(1).Element(5).Web = 1
                    Sct.Part(1).nElem = 5
                    Sct.nPart = 1
                Case SectionType.Cylinder
                    Sct.Description = "Cylindrical Tube"
                    Sct.Part(1).Name = "Cylindrical Tube"
                    Dim r As Single
                    ' r is the bend radius given to all four elements: half the depth less the
                    ' thickness, so depth 6 and t 0.1 give 2.9.
                    r = SctData.fDepth / 2 - SctData.fThickness
                    Sct.Part(1).Element(1).Len = SctData.fDepth
                    Sct.Part(1).Element(1).Ang = 0
                    Sct.Part(1).Element(1).Rad = r
                    Sct.Part(1).Element(1).Web = 1
                    Sct.Part(1).Element(2).Len = SctData.fDepth
                    Sct.Part(1).Element(2).Ang = Math.PI / 2
                    Sct.Part(1).Element(2).Rad = r
                    Sct.Part(1).Element(2).Web = 1
                    Sct.Part(1).Element(3).Len = SctData.fDepth
                    Sct.Part(1).Element(3).Ang = Math.PI
                    Sct.Part(1).Element(3).Rad = r
                    Sct.Part(1).Element(3).Web = 1
                    Sct.Part(1).Element(4).Len = SctData.fDepth
                    Sct.Part(1).Element(4).Ang = 3 * Math.PI / 2
                    Sct.Part(1).Element(4).Rad = r
                    Sct.Part(1).Element(4).Web = 1
                    Sct.Part(1).nElem = 4
                    Sct.Part(1).Closed = True
                    Sct.nPart = 1
            End Select

            'Set thickness and radius
            For i As Integer = 1 To Sct.nPart
                ' Every part gets the same thickness and default radius, and every element the
                ' fRadius bend. A Cylinder is the exception: its per-element Rad of r is kept.
                With Sct.Part(i)
                    .Thickness = SctData.fThickness
                    .DefRad = SctData.fRadius
                    If SctData.fSctType <> SectionType.Cylinder Then
                        For k As Integer = 1 To .nElem
                            .Element(k).Rad = SctData.fRadius
                        Next
                    End If

                    'Create part geometry
                    .Geometry(blnFull, strMsg)
                    ' Geometry reports trouble only through strMsg, so any non-empty text aborts
                    ' creation. strMsg is not cleared between parts; the first message ends the
                    ' loop with this throw.
                    If Len(strMsg) > 0 Then Throw New CalculationException("Geometry error: " & strMsg)
                End With
            Next

            'Set user-defined parameters
            Select Case SctData.fSctType

                ' Runs after geometry because the placement and override formulas need each part's
                ' computed extents (Xleft, Xright) and, for double channels, the section's Iy.
                Case SectionType.DoubleCee, SectionType.DoubleCeeStiffened
                    'Override torsion constants with fixed base value
                    With Sct
                        ' Part 1's first flange heads −x, so the part is placed at its Xleft; part
                        ' 2's first flange heads +x, so it takes −Xright. SectionData requires
                        ' exactly these values to recognise a double channel.
                        .Part(1).XPosition = .Part(1).Xleft
                        .Part(1).iXPosition = 0
                        .Part(2).XPosition = -.Part(2).Xright
                        .Part(2).iXPosition = 2
                        ' Properties are computed once here so that Prop.Iy exists for the warping
                        ' override that follows.
                        .CalcProperties(strMsg, False)
                        ' The warping override is (depth − t)²·Iy/4; depth 8 and t 0.1 give
                        ' 62.41·Iy/4 ≈ 15.6·Iy.
                        .CwOverride = (SctData.fDepth - SctData.fThickness) ^ 2 * .Prop.Iy / 4
                        ' Clearing SctProp after this interim calculation leaves the verdict to
                        ' the CalcProperties call DefineSection makes next.
                        .SctProp = False
                    End With

                Case SectionType.Box
                    'Override torsion constants with tube solution
                    Dim h As Single = (SctData.fDepth - SctData.fThickness) / 2
                    Dim b As Single = SctData.fFlange - SctData.fThickness / 2
                    With Sct
                        ' The reverse of the double channel placement: part 1 takes −Xright and
                        ' part 2 Xleft. This is what steers SectionData to the Box branch instead
                        ' of the stiffened double channel one.
                        .Part(1).XPosition = -.Part(1).Xright
                        .Part(1).iXPosition = 2
                        .Part(2).XPosition = .Part(2).Xleft
                        .Part(2).iXPosition = 0
                        ' Depth 8, t 0.1 and flange 3 give h = 3.95, b = 2.95 and h²b² ≈ 135.78.
                        ' That makes J ≈ 16·135.78·0.1/6.9 ≈ 31.5 and Cw ≈ (4/3)·135.78·0.1·1/6.9
                        ' ≈ 2.62. Cw is 0 whenever h equals b because of the (h − b)² factor.
                        .CwOverride = 4 / 3 * h ^ 2 * b ^ 2 * SctData.fThickness * (h - b) ^ 2 / (h + b)
                        .JOverride = 16 * h ^ 2 * b ^ 2 * SctData.fThickness / (h + b)
                    End With

            End Select

            'Successful Exit
            CreateSection = Sct
        End Function
        ''' <summary>
        ''' Returns section data of the loaded or defined section
        ''' </summary>
        ''' <returns>section data</returns>
        Public Function SectionData() As SectionData Implements ICalculation.SectionData
            ' Rebuilds a SectionData from the current section by pattern matching. Each candidate
            ' type is assumed, then reset to Unknown by any check that fails, and later candidates
            ' run only while the type is still Unknown, so the first match wins. Dimensions that
            ' should match but differ are returned negative.
            Dim SctData As New SectionData

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Get general data
            SctData.fRevDate = Sct.RevDate
            SctData.fRevUser = Sct.RevBy
            SctData.fDescription = Sct.Description
            SctData.fProject = Sct.Project
            SctData.fMaterial = Sct.Material.Name
            ' Fy(2) is reported as the yield stress; LoadSection's override and CreateSection both
            ' set indexes 1–4 to the same value.
            SctData.fFy = Sct.Material.Fy(2)
            SctData.fFu = Sct.Material.Fu
            SctData.fColdWork = Sct.ColdWork
            SctData.fConnSpacing = Sct.ConnSpacing
            SctData.fNetRatio = Sct.NetRatio

            'Initialize
            SctData.fSctType = SectionType.Unknown
            ' Part 1 is the reference part for every comparison below.
            Dim Part As LORVIVIO.CFS.Part = Sct.Part(1)

            'Initialize section dimensions
            If Sct.nPart > 0 Then
                SctData.fThickness = Part.Thickness
                SctData.fRadius = Part.DefRad
                ' Depth comes from part 1's vertical extents, Ytop + Ybottom, not from element
                ' lengths.
                SctData.fDepth = Part.Ytop + Part.Ybottom

                'Check uniform thickness and radius
                For j As Integer = 1 To Sct.nPart
                    ' A thickness or radius that differs by more than 1e-5 anywhere flips the
                    ' reported value negative; thickness 0.1 becomes −0.1. This flags a
                    ' non-uniform section while keeping the magnitude.
                    If Math.Abs(Sct.Part(j).Thickness - Part.Thickness) > 0.00001F Then SctData.fThickness = -Math.Abs(SctData.fThickness)
                    For k As Integer = 1 To Sct.Part(j).nElem
                        If Math.Abs(Sct.Part(j).Element(k).Rad - Part.DefRad) > 0.00001F Then SctData.fRadius = -Math.Abs(SctData.fRadius)
                    Next
                Next
            End If

            'Try Channel, no stiffener
            If Sct.nPart = 1 Then
                ' The checks treat Arc as the turn from the previous element's heading. For a
                ' plain channel the first flange must be horizontal and the web turn must be a
                ' right angle (cos ≈ 0). Both turns must be equal, and the part must sit at the
                ' origin.
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 3 And Part.Closed = False Then
                    SctData.fSctType = SectionType.Cee
                    If Math.Abs(Math.Sin(Part.Element(1).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Math.Cos(Part.Element(2).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(3).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    ' The > 0 test is how each branch sees that none of its checks reset the type.
                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = Math.PI / 2
                        SctData.fFlange = Part.Element(1).Len
                        ' Unequal flanges keep the first flange's length but negative, so lengths
                        ' 3 and 2.5 give −3.
                        If Math.Abs(Part.Element(3).Len - Part.Element(1).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                    End If
                End If

                'Try Channel, with stiffener
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 5 And Part.Closed = False Then
                    SctData.fSctType = SectionType.CeeStiffened
                    ' The flange (element 2) must be horizontal, and each lip turn must share the
                    ' sign of the adjacent web-side turn, so the lips bend the same way as the
                    ' web.
                    If Math.Abs(Math.Sin(Part.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Math.Cos(Part.Element(3).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Arc - Part.Element(3).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(2).Arc) <> Math.Sign(Part.Element(3).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(5).Arc) <> Math.Sign(Part.Element(4).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = Math.PI / 2
                        SctData.fFlange = Part.Element(2).Len
                        If Math.Abs(Part.Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        SctData.fLip = Part.Element(1).Len
                        If Math.Abs(Part.Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        ' The lip angle is the size of the turn from the first lip into the
                        ' flange. A lip built at π+φ meets a flange at π with a turn of −φ, giving
                        ' φ back.
                        SctData.fLipAngle = Math.Abs(Part.Element(2).Arc)
                        If Math.Abs(Part.Element(5).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fLipAngle = -Math.Abs(SctData.fLipAngle)
                    End If
                End If

                'Try Zee, no stiffener
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 3 And Part.Closed = False Then
                    ' Reached for three elements only after the channel test failed. Here the web
                    ' turn and the next flange turn must cancel (Arc3 = −Arc2), which equal
                    ' channel turns cannot do.
                    SctData.fSctType = SectionType.Zee
                    If Math.Abs(Math.Sin(Part.Element(1).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(3).Arc + Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        ' The web angle is the size of the first turn: a flange at 0 followed by a
                        ' web at θ turns by θ.
                        SctData.fWebAngle = Math.Abs(Part.Element(2).Arc)
                        SctData.fFlange = Part.Element(1).Len
                        If Math.Abs(Part.Element(3).Len - Part.Element(1).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                    End If
                End If

                'Try Zee, with stiffener
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 5 And Part.Closed = False Then
                    ' The lip sign checks match the stiffened channel, but the two turns at the
                    ' web must cancel as in the plain Zee.
                    SctData.fSctType = SectionType.ZeeStiffened
                    If Math.Abs(Math.Sin(Part.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Arc + Part.Element(3).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(2).Arc) <> Math.Sign(Part.Element(3).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(5).Arc) <> Math.Sign(Part.Element(4).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = Math.Abs(Part.Element(3).Arc)
                        SctData.fFlange = Part.Element(2).Len
                        If Math.Abs(Part.Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        SctData.fLip = Part.Element(1).Len
                        If Math.Abs(Part.Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        SctData.fLipAngle = Math.Abs(Part.Element(2).Arc)
                        ' The lips mirror each other when the last turn cancels the first. Lip −φ
                        ' into flange 0 turns +φ, and flange 0 into lip −φ turns −φ.
                        If Math.Abs(Part.Element(5).Arc + Part.Element(2).Arc) > 0.00001F Then SctData.fLipAngle = -Math.Abs(SctData.fLipAngle)
                    End If
                End If

                'Try Tube, no stiffener
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 4 And Part.Closed = True Then
                    SctData.fSctType = SectionType.Tube
                    ' Element 1 must lie along an axis, and every turn must equal the first and be
                    ' a right angle, so four equal ±π/2 turns close the rectangle. The width is
                    ' taken from the part extents, Xright + Xleft.
                    If Math.Abs(Math.Cos(Part.Element(1).Ang)) > 0.00001F And Math.Abs(Math.Sin(Part.Element(1).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Math.Cos(Part.Element(1).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(2).Arc - Part.Element(1).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(3).Arc - Part.Element(1).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Arc - Part.Element(1).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = Math.PI / 2
                        SctData.fFlange = Part.Xright + Part.Xleft
                    End If
                End If

                'Try Angle, no stiffener
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 2 And Part.Closed = False Then
                    SctData.fSctType = SectionType.Angle
                    ' The legs must mirror about the vertical, so their heading cosines cancel, as
                    ' with CreateSection's π−θ and θ.
                    If Math.Abs(Math.Cos(Part.Element(1).Ang) + Math.Cos(Part.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        ' The turn between the legs is 2θ − π, so θ = (π − |Arc|)/2. Legs at 3π/4
                        ' and π/4 turn by −π/2, which gives θ = π/4.
                        SctData.fWebAngle = (Math.PI - Math.Abs(Part.Element(2).Arc)) / 2
                        SctData.fFlange = Part.Element(1).Len
                        If Math.Abs(Part.Element(2).Len - Part.Element(1).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                    End If
                End If

                'Try Angle, with stiffener
                If SctData.fSctType = SectionType.Unknown And Sct.Part(1).nElem = 4 And Sct.Part(1).Closed = False Then
                    ' Tried only after every three- and five-element single-part pattern above has
                    ' failed; this one needs four elements.
                    SctData.fSctType = SectionType.AngleStiffened
                    If Math.Abs(Math.Cos(Part.Element(2).Ang) + Math.Cos(Part.Element(3).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(2).Arc) <> Math.Sign(Part.Element(3).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(4).Arc) <> Math.Sign(Part.Element(3).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = (Math.PI - Math.Abs(Part.Element(3).Arc)) / 2
                        SctData.fFlange = Part.Element(2).Len
                        If Math.Abs(Part.Element(3).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        SctData.fLip = Part.Element(1).Len
                        If Math.Abs(Part.Element(4).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        ' The turn from a π+φ lip into a π−θ leg is −(θ + φ), so subtracting θ
                        ' from its size leaves φ. θ = π/4 and φ = π/2 give 3π/4 − π/4 = π/2.
                        SctData.fLipAngle = Math.Abs(Part.Element(2).Arc) - SctData.fWebAngle
                        If Math.Abs(Part.Element(4).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fLipAngle = -Math.Abs(SctData.fLipAngle)
                    End If
                End If

                'Try hat section
                If SctData.fSctType = SectionType.Unknown And Sct.Part(1).nElem = 5 And Sct.Part(1).Closed = False Then
                    SctData.fSctType = SectionType.Hat
                    ' Tried after the stiffened channel and Zee, which share the five-element
                    ' count. Headings 0, θ, 0, −θ, 0 give turns +θ, −θ, −θ, +θ, and both webs must
                    ' have equal length. Lips are horizontal, so the lip angle is reported as 0.
                    If Math.Abs(Math.Sin(Part.Element(1).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(3).Arc + Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Arc - Part.Element(3).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(5).Arc + Part.Element(4).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Part.XPosition <> 0 Or Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fFlange = Part.Element(3).Len
                        SctData.fWebAngle = Math.Abs(Part.Element(2).Arc)
                        SctData.fLip = Part.Element(1).Len
                        If Math.Abs(Part.Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        SctData.fLipAngle = 0
                    End If
                End If

                'Try cylindrical tube
                If SctData.fSctType = SectionType.Unknown Then
                    ' Only when no element-based pattern matched is the section asked whether it
                    ' is a cylinder, and it must still sit at the origin.
                    SctData.fSctType = SectionType.Cylinder
                    If Sct.IsCylinder() = False Then SctData.fSctType = SectionType.Unknown
                    If Sct.Part(1).XPosition <> 0 Or Sct.Part(1).YPosition <> 0 Then SctData.fSctType = SectionType.Unknown
                End If
            End If

            'See if Double Channel or Box
            If Sct.nPart = 2 Then

                'Try double channel, no stiffeners
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 3 And Part.Closed = False And Sct.Part(2).nElem = 3 And Sct.Part(2).Closed = False Then
                    ' Each part must pass the plain channel checks and be placed at −Xright when
                    ' its first flange heads +x, or at Xleft otherwise. This matches the placement
                    ' CreateSection applies.
                    SctData.fSctType = SectionType.DoubleCee
                    If Math.Abs(Math.Sin(Part.Element(1).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Math.Cos(Part.Element(2).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(3).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.XPosition - IIf(Math.Cos(Part.Element(1).Ang) > 0, -Part.Xright, Part.Xleft)) > 0.00001F Then
                        SctData.fSctType = SectionType.Unknown
                    End If
                    If Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    With Sct.Part(2)
                        If Math.Abs(Math.Sin(.Element(1).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(Math.Cos(.Element(2).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.Element(3).Arc - .Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.XPosition - IIf(Math.Cos(.Element(1).Ang) > 0, -.Xright, .Xleft)) > 0.00001F Then
                            SctData.fSctType = SectionType.Unknown
                        End If
                        If .YPosition <> 0 Then SctData.fSctType = SectionType.Unknown
                    End With

                    ' Equal cosine signs mean both channels open the same way, which rules out a
                    ' double channel.
                    If Math.Sign(Math.Cos(Part.Element(1).Ang)) = Math.Sign(Math.Cos(Sct.Part(2).Element(1).Ang)) Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = Math.PI / 2
                        SctData.fFlange = Part.Element(1).Len
                        ' Any of the four flanges that differs from part 1's first flange makes
                        ' the reported flange negative.
                        If Math.Abs(Sct.Part(1).Element(3).Len - Part.Element(1).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        If Math.Abs(Sct.Part(2).Element(1).Len - Part.Element(1).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        If Math.Abs(Sct.Part(2).Element(3).Len - Part.Element(1).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                    End If
                End If

                'Try double channel, with stiffeners
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 5 And Part.Closed = False And Sct.Part(2).nElem = 5 And Sct.Part(2).Closed = False Then
                    ' Same structure for five-element parts, measuring heading and placement on
                    ' the flange (element 2) instead of element 1.
                    SctData.fSctType = SectionType.DoubleCeeStiffened
                    If Math.Abs(Math.Sin(Part.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Math.Cos(Part.Element(3).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Arc - Part.Element(3).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(2).Arc) <> Math.Sign(Part.Element(3).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Math.Sign(Part.Element(5).Arc) <> Math.Sign(Part.Element(4).Arc) Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.XPosition - IIf(Math.Cos(Part.Element(2).Ang) > 0, -Part.Xright, Part.Xleft)) > 0.00001F Then
                        SctData.fSctType = SectionType.Unknown
                    End If
                    If Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    With Sct.Part(2)
                        If Math.Abs(Math.Sin(.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(Math.Cos(.Element(3).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.Element(4).Arc - .Element(3).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Sign(.Element(2).Arc) <> Math.Sign(.Element(3).Arc) Then SctData.fSctType = SectionType.Unknown
                        If Math.Sign(.Element(5).Arc) <> Math.Sign(.Element(4).Arc) Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.XPosition - IIf(Math.Cos(.Element(2).Ang) > 0, -.Xright, .Xleft)) > 0.00001F Then
                            SctData.fSctType = SectionType.Unknown
                        End If
                        If .YPosition <> 0 Then SctData.fSctType = SectionType.Unknown
                    End With

                    If Math.Sign(Math.Cos(Part.Element(2).Ang)) = Math.Sign(Math.Cos(Sct.Part(2).Element(2).Ang)) Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        SctData.fWebAngle = Math.PI / 2
                        SctData.fFlange = Part.Element(2).Len
                        If Math.Abs(Part.Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        If Math.Abs(Sct.Part(2).Element(2).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        If Math.Abs(Sct.Part(2).Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        SctData.fLip = Part.Element(1).Len
                        If Math.Abs(Part.Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        If Math.Abs(Sct.Part(2).Element(1).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        If Math.Abs(Sct.Part(2).Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        ' Part 2's turns are compared with a + sign because the part is mirrored,
                        ' so its turns carry the opposite sign to part 1's.
                        SctData.fLipAngle = Math.Abs(Part.Element(2).Arc)
                        If Math.Abs(Part.Element(5).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fLipAngle = -Math.Abs(SctData.fLipAngle)
                        If Math.Abs(Sct.Part(2).Element(2).Arc + Part.Element(2).Arc) > 0.00001F Then SctData.fLipAngle = -Math.Abs(SctData.fLipAngle)
                        If Math.Abs(Sct.Part(2).Element(5).Arc + Part.Element(2).Arc) > 0.00001F Then SctData.fLipAngle = -Math.Abs(SctData.fLipAngle)
                    End If
                End If

                'Try box
                If SctData.fSctType = SectionType.Unknown And Part.nElem = 5 And Part.Closed = False And Sct.Part(2).nElem = 5 And Sct.Part(2).Closed = False Then
                    ' Box parts need all turns equal to the first and at right angles, with the
                    ' opposite placement rule to the double channel: Xleft when the flange heads
                    ' +x, −Xright otherwise. This placement test is what lets a CreateSection Box
                    ' fail the earlier stiffened double channel branch and match here.
                    SctData.fSctType = SectionType.Box
                    If Math.Abs(Math.Sin(Part.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Math.Cos(Part.Element(2).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(3).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(4).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.Element(5).Arc - Part.Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                    If Math.Abs(Part.XPosition - IIf(Math.Cos(Part.Element(2).Ang) > 0, Part.Xleft, -Part.Xright)) > 0.00001F Then
                        SctData.fSctType = SectionType.Unknown
                    End If
                    If Part.YPosition <> 0 Then SctData.fSctType = SectionType.Unknown

                    With Sct.Part(2)
                        If Math.Abs(Math.Sin(.Element(2).Ang)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(Math.Cos(.Element(2).Arc)) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.Element(3).Arc - .Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.Element(4).Arc - .Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.Element(5).Arc - .Element(2).Arc) > 0.00001F Then SctData.fSctType = SectionType.Unknown
                        If Math.Abs(.XPosition - IIf(Math.Cos(.Element(2).Ang) > 0, .Xleft, -.Xright)) > 0.00001F Then
                            SctData.fSctType = SectionType.Unknown
                        End If
                        If .YPosition <> 0 Then SctData.fSctType = SectionType.Unknown
                    End With

                    If Math.Sign(Math.Cos(Part.Element(2).Ang)) = Math.Sign(Math.Cos(Sct.Part(2).Element(2).Ang)) Then SctData.fSctType = SectionType.Unknown

                    If SctData.fSctType > 0 Then
                        ' The lip angle is reported as π/2 because every turn was required to be a
                        ' right angle.
                        SctData.fWebAngle = Math.PI / 2
                        SctData.fLipAngle = Math.PI / 2
                        SctData.fFlange = Part.Element(2).Len
                        If Math.Abs(Part.Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        If Math.Abs(Sct.Part(2).Element(2).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        If Math.Abs(Sct.Part(2).Element(4).Len - Part.Element(2).Len) > 0.00001F Then SctData.fFlange = -Math.Abs(SctData.fFlange)
                        SctData.fLip = Part.Element(1).Len
                        If Math.Abs(Part.Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        If Math.Abs(Sct.Part(2).Element(1).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                        If Math.Abs(Sct.Part(2).Element(5).Len - Part.Element(1).Len) > 0.00001F Then SctData.fLip = -Math.Abs(SctData.fLip)
                    End If
                End If
            End If

            'Return calculated section data
            Return SctData
        End Function
        ''' <summary>
        ''' Returns gross section properties of the loaded or defined section
        ''' </summary>
        ''' <returns>gross section properties</returns>
        Public Function GrossProperties() As SectionProperties Implements ICalculation.GrossProperties
            ' Reads the properties computed when the section was loaded or defined; unlike the
            ' calculation methods, it deducts no license units.
            Dim sctProp As New SectionProperties

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Get Gross section properties
            With Sct.Prop
                sctProp.fArea = .A
                sctProp.fIx = .Ix
                sctProp.fSxt = .Sxt
                sctProp.fSxb = .Sxb
                sctProp.fRx = .Rx
                ' Extreme-fibre distances run from the centroid to the section bounds, so Ymax 4
                ' and Ycg 0.5 give fYt 3.5.
                sctProp.fYt = Sct.Ymax - .Ycg
                sctProp.fYb = .Ycg - Sct.Ymin
                sctProp.fIy = .Iy
                sctProp.fSyr = .Syr
                sctProp.fSyl = .Syl
                sctProp.fRy = .Ry
                sctProp.fXr = Sct.Xmax - .Xcg
                sctProp.fXl = .Xcg - Sct.Xmin
                sctProp.fIxy = .Ixy
                sctProp.fAlpha = .Alpha
                sctProp.fXo = .Xo
                sctProp.fYo = .Yo
                sctProp.fjx = .jx
                sctProp.fjy = .jy
                sctProp.fCw = .Cw
                sctProp.fJ = .J
                sctProp.fIc = .Ic
                sctProp.fIo = .Io
                sctProp.fRc = .Rc
                sctProp.fRo = .Ro
            End With

            Return sctProp
        End Function
        ''' <summary>
        ''' Returns net section properties of the loaded or defined section
        ''' </summary>
        ''' <returns>net section properties</returns>
        Public Function NetProperties() As SectionProperties Implements ICalculation.NetProperties
            Dim sctProp As New SectionProperties

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Get Net section properties
            With Sct.Prop
                ' Area, inertias, moduli, radii and centroid use the n-suffixed values. Alpha, Xo,
                ' Yo, jx, jy, Cw, J, Ic, Io, Rc and Ro come from the same fields GrossProperties
                ' reads.
                sctProp.fArea = .An
                sctProp.fIx = .Ixn
                sctProp.fSxt = .Sxtn
                sctProp.fSxb = .Sxbn
                sctProp.fRx = .Rxn
                sctProp.fYt = Sct.Ymax - .Ycgn
                sctProp.fYb = .Ycgn - Sct.Ymin
                sctProp.fIy = .Iyn
                sctProp.fSyr = .Syrn
                sctProp.fSyl = .Syln
                sctProp.fRy = .Ryn
                sctProp.fXr = Sct.Xmax - .Xcgn
                sctProp.fXl = .Xcgn - Sct.Xmin
                sctProp.fIxy = .Ixyn
                sctProp.fAlpha = .Alpha
                sctProp.fXo = .Xo
                sctProp.fYo = .Yo
                sctProp.fjx = .jx
                sctProp.fjy = .jy
                sctProp.fCw = .Cw
                sctProp.fJ = .J
                sctProp.fIc = .Ic
                sctProp.fIo = .Io
                sctProp.fRc = .Rc
                sctProp.fRo = .Ro
            End With

            Return sctProp
        End Function
        ''' <summary>
        ''' Returns effective section properties of the section, assuming given forces 
        ''' </summary>
        ''' <param name="Forces">section forces</param>
        ''' <param name="Spec">specification</param>
        ''' <returns>effective section properties</returns>
        Public Function EffectiveProperties(Forces As SectionForces, Spec As Specification) As SectionProperties Implements ICalculation.EffectiveProperties
            Dim Params As New LORVIVIO.CFS.MemberParameters
            Dim Check As New LORVIVIO.CFS.MemberCheck
            Dim sctProp As New SectionProperties

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Check specification
            If Spec < 0 Or Spec > 31 Then
                ' Specification codes 0–31 are accepted here, in Strength, in MemberCheck and in
                ' WebCheck.
                Throw New CalculationException("Invalid specification")
            End If

            'Global parameters
            Params.Kx = 1
            ' Every member parameter is fixed: K = 1 and L = 0 on all axes, Cb and Cm 1 with their
            ' second terms 0, no braced flange, and R, Kf and both eccentricities 0. Only the
            ' forces and the specification come from the caller.
            Params.Ky = 1
            Params.Kt = 1
            Params.Lx = 0
            Params.Ly = 0
            Params.Lt = 0
            Params.Cbx1 = 1
            Params.Cbx2 = 0
            Params.Cby1 = 1
            Params.Cby2 = 0
            Params.Cmx = 1
            Params.Cmy = 1
            Params.iBrcFlg = LORVIVIO.CFS.Flanges.flgNone
            Params.R = 0
            Params.Kf = 0

            'Set forces
            Params.P = Forces.P
            Params.ex = 0
            Params.ey = 0
            Params.Mx = Forces.Mx
            Params.My = Forces.My
            Params.Vy = Forces.Vy
            Params.Vx = Forces.Vx
            Params.Spec = Spec

            'Calculate strength
            If Spec <> intStrengthSpec Then
                ' CalcStrength runs only when the specification differs from the cached one, so
                ' alternating between two specifications recomputes on every switch.
                Sct.CalcStrength(Spec)
                intStrengthSpec = Spec
            End If

            'Calculate nominal strength based on effective section properties
            Sct.MemberCheck(Params, Check, False)

            'Check for valid license
            If Not LORVIVIO.CFS.CFS.DeductLicenseUnits(1) Then Throw New CalculationException("No license found")

            'Store results
            With sctProp
                .fArea = Check.Ae
                .fIx = Check.Ixe
                .fSxt = Check.Sxte
                .fSxb = Check.Sxbe
                ' Radii and fibre distances are derived from the effective values: r = √(I/A) and
                ' y = I/S. Ixe 10 and Sxte 2.5 give fYt 4.
                .fRx = Math.Sqrt(Check.Ixe / Check.Ae)
                .fYt = Check.Ixe / Check.Sxte
                .fYb = Check.Ixe / Check.Sxbe
                .fIy = Check.Iye
                .fSyr = Check.Syre
                .fSyl = Check.Syle
                .fRy = Math.Sqrt(Check.Iye / Check.Ae)
                .fXr = Check.Iye / Check.Syre
                .fXl = Check.Iye / Check.Syle
                ' Alpha, Xo, Yo, jx, jy, Cw and J are not recomputed for the effective section;
                ' they come from the gross Prop.
                .fIxy = Sct.Prop.Ixy
                .fAlpha = Sct.Prop.Alpha
                .fXo = Sct.Prop.Xo
                .fYo = Sct.Prop.Yo
                .fjx = Sct.Prop.jx
                .fjy = Sct.Prop.jy
                .fCw = Sct.Prop.Cw
                .fJ = Sct.Prop.J
                ' Ic is Ixe + Iye, and Io adds Ae·(Xo² + Yo²) using the gross Xo and Yo. fRc and
                ' fRo then divide by the effective area already stored in fArea.
                .fIc = Check.Ixe + Check.Iye
                .fIo = Check.Ixe + Check.Iye + Check.Ae * (Sct.Prop.Xo ^ 2 + Sct.Prop.Yo ^ 2)
                .fRc = Math.Sqrt(.fIc / .fArea)
                .fRo = Math.Sqrt(.fIo / .fArea)
                ' The trace comes from Sct.PropEff rather than the shared strTrace the other
                ' calculations return.
                .fTrace = Sct.PropEff.Trace
            End With

            Return sctProp
        End Function
        ''' <summary>
        ''' Returns strength of the loaded or defined section according to the given specification
        ''' </summary>
        ''' <param name="Spec">specification</param>
        ''' <returns>strength</returns>
        Public Function Strength(Spec As Specification) As SectionStrength Implements ICalculation.Strength
            Dim sctStrength As New SectionStrength

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Check specification
            If Spec < 0 Or Spec > 31 Then
                Throw New CalculationException("Invalid specification")
            End If

            'Calculate strength according to specification
            If Spec <> intStrengthSpec Then
                ' Shares the intStrengthSpec cache with EffectiveProperties, MemberCheck and
                ' WebCheck, so whichever runs first for a specification pays for CalcStrength.
                Sct.CalcStrength(Spec)
                intStrengthSpec = Spec
            End If

            'Check for valid license
            If Not LORVIVIO.CFS.CFS.DeductLicenseUnits(2) Then Throw New CalculationException("No license found")

            'Store results
            With Sct.Strength
                ' ASD specifications return the allowable values (Ta, Pao, …) and all others the
                ' Q-prefixed ones. The effective section values after the branch are the same
                ' either way.
                If LORVIVIO.CFS.CFS.IsSpecASD(Spec) Then
                    sctStrength.fT = .Ta
                    sctStrength.fP = .Pao
                    sctStrength.fVy = .Vay
                    sctStrength.fVx = .Vax
                    sctStrength.fMxp = .Maxop
                    sctStrength.fMxn = .Maxon
                    sctStrength.fMyp = .Mayop
                    sctStrength.fMyn = .Mayon
                Else
                    sctStrength.fT = .QTn
                    sctStrength.fP = .QPno
                    sctStrength.fVy = .QVny
                    sctStrength.fVx = .QVnx
                    sctStrength.fMxp = .QMnxop
                    sctStrength.fMxn = .QMnxon
                    sctStrength.fMyp = .QMnyop
                    sctStrength.fMyn = .QMnyon
                End If
                sctStrength.fAe = .Ae
                sctStrength.fIxep = .Ixep
                sctStrength.fSxtep = .Sxtep
                sctStrength.fSxbep = .Sxbep
                sctStrength.fIxen = .Ixen
                sctStrength.fSxten = .Sxten
                sctStrength.fSxben = .Sxben
                sctStrength.fIyep = .Iyep
                sctStrength.fSyrep = .Syrep
                sctStrength.fSylep = .Sylep
                sctStrength.fIyen = .Iyen
                sctStrength.fSyren = .Syren
                sctStrength.fSylen = .Sylen
                ' Flags come from scanning the strength message text, and the trace from the
                ' shared string filled by this calculation.
                sctStrength.fFlags = MsgFlags(.Msg)
                sctStrength.fTrace = LORVIVIO.CFS.CFS.strTrace
            End With

            Return sctStrength
        End Function
        ''' <summary>
        ''' Calculates the unity check for the section given the nominal strength and the forces
        ''' </summary>
        ''' <param name="Params">Nominal strength parameters</param>
        ''' <param name="Forces">section forces including deformations</param>
        ''' <returns>unity checks</returns>
        Public Function MemberCheck(Params As MemberParams, Forces As SectionForces, Optional FixCG As Boolean = False) As MemberUnityCheck Implements ICalculation.MemberCheck
            Dim Prm As New LORVIVIO.CFS.MemberParameters
            Dim Check As New LORVIVIO.CFS.MemberCheck
            Dim Unity As New MemberUnityCheck

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Initialize default values
            If Params.fCbx = 0 Then Params.fCbx = 1
            ' A zero in any Cb or Cm field means 1, so callers may leave them unset; the range
            ' checks below then see 1.
            If Params.fCby = 0 Then Params.fCby = 1
            If Params.fCmx = 0 Then Params.fCmx = 1
            If Params.fCmy = 0 Then Params.fCmy = 1

            'Check input data
            If Params.fKxLx < 0 Or Params.fKyLy < 0 Or Params.fKtLt < 0 Or Params.fLm < 0 Then
                Throw New CalculationException("Invalid unbraced length")
            End If
            ' Sections with Symmetry 0 are refused when both flexural lengths are nonzero, when
            ' any torsional length is given, or when any flange bracing is requested.
            If Sct.Prop.Symmetry = 0 And Params.fKxLx > 0 And Params.fKyLy > 0 Then
                Throw New CalculationException("Unbraced unsymmetrical section")
            End If
            If Sct.Prop.Symmetry = 0 And Params.fKtLt > 0 Then
                Throw New CalculationException("Unbraced unsymmetrical section")
            End If
            If Params.fBracedFlange < 0 Or Params.fBracedFlange > 4 Then
                Throw New CalculationException("Invalid braced flange")
            End If
            ' R is range-checked (0–1) only when a flange is braced; with no bracing, any R is
            ' passed on unchanged.
            If Params.fBracedFlange > 0 And (Params.fR < 0 Or Params.fR > 1) Then
                Throw New CalculationException("Invalid moment reduction factor")
            End If
            If Sct.Prop.Symmetry = 0 And Params.fBracedFlange > 0 Then
                Throw New CalculationException("Cannot apply one-flange bracing to an unsymmetrical section")
            End If
            ' Codes 1 and 2 need nonzero KxLx and KtLt, and codes 3 and 4 need nonzero KyLy and
            ' KtLt. A zero length on that axis means the member is already fully braced there, so
            ' one-flange bracing is refused.
            If (Params.fBracedFlange = 1 Or Params.fBracedFlange = 2) And (Params.fKxLx = 0 Or Params.fKtLt = 0) Then
                Throw New CalculationException("Cannot apply one-flange bracing to a fully braced member")
            End If
            If (Params.fBracedFlange = 3 Or Params.fBracedFlange = 4) And (Params.fKyLy = 0 Or Params.fKtLt = 0) Then
                Throw New CalculationException("Cannot apply one-flange bracing to a fully braced member")
            End If
            ' Cb must be 1–5 and Cm 0.2–1, tested after the zero defaults above.
            If Params.fCbx < 1 Or Params.fCbx > 5 Or Params.fCby < 1 Or Params.fCby > 5 Then
                Throw New CalculationException("Invalid value for Cb")
            End If
            If Params.fCmx < 0.2 Or Params.fCmx > 1 Or Params.fCmy < 0.2 Or Params.fCmy > 1 Then
                Throw New CalculationException("Invalid value for Cm")
            End If
            If Params.fDyMax < 0 Or Params.fDxMax < 0 Then
                Throw New CalculationException("Invalid value for maximum deflection")
            End If
            If Params.fSpec < 0 Or Params.fSpec > 31 Then
                Throw New CalculationException("Invalid specification")
            End If

            'Calculate strength
            If Params.fSpec <> intStrengthSpec Then
                ' Uses the same per-specification cache as the other strength-based methods.
                Sct.CalcStrength(Params.fSpec)
                intStrengthSpec = Params.fSpec
            End If

            'Set parameters
            With Prm
                ' The caller supplies effective lengths K·L directly, so the products go into Lx,
                ' Ly and Lt and every K is fixed at 1.
                .Lx = Params.fKxLx
                .Ly = Params.fKyLy
                .Lt = Params.fKtLt
                .Lm = Params.fLm
                .Kx = 1
                .Ky = 1
                .Kt = 1
                .Cbx1 = Params.fCbx
                .Cbx2 = 0
                .Cby1 = Params.fCby
                .Cby2 = 0
                .Cmx = Params.fCmx
                .Cmy = Params.fCmy
                .iBrcFlg = Params.fBracedFlange
                .R = Params.fR
                .Kf = Params.fKf

                'Set forces
                .P = Forces.fP
                .ex = Params.fex
                .ey = Params.fey
                .Mx = Forces.fMx
                .Vy = Forces.fVy
                .My = Forces.fMy
                .Vx = Forces.fVx

                'Set basic parameters
                .Spec = Params.fSpec
            End With

            'Calculate nominal strength based on effective section properties
            Sct.MemberCheck(Prm, Check, FixCG)

            'Check for valid license
            If Not LORVIVIO.CFS.CFS.DeductLicenseUnits(4) Then Throw New CalculationException("No license found")

            'Store results
            If LORVIVIO.CFS.CFS.IsSpecASD(Prm.Spec) Then
                ' Axial and bending values come from the member check, while shear comes from the
                ' section strength. The other branch does the same with the Q-prefixed values.
                Unity.fP = Check.Pa
                Unity.fMx = Check.Max
                Unity.fMy = Check.May
                Unity.fVy = Sct.Strength.Vay
                Unity.fVx = Sct.Strength.Vax
            Else
                Unity.fP = Check.QPn
                Unity.fMx = Check.QMnx
                Unity.fMy = Check.QMny
                Unity.fVy = Sct.Strength.QVny
                Unity.fVx = Sct.Strength.QVnx
            End If
            ' Interaction results, flags and trace are copied before any deflection rerun, because
            ' those reruns overwrite Check.
            Unity.fPMxMy1 = Check.Eq(1)
            Unity.fPMxMy2 = Check.Eq(2)
            Unity.fMxVy = Check.Eq(3)
            Unity.fMyVx = Check.Eq(4)
            Unity.fFlags = MsgFlags(Check.Msg)
            Unity.fTrace = LORVIVIO.CFS.CFS.strTrace

            'Deflection checks using effective moments of inertia
            If Forces.fDy <> 0 And Params.fDyMax <> 0 Then
                ' Prm is reused with only the service moment fMxMax, so Ixe reflects that moment
                ' alone. With fMxMax 0 the gross Ix stands in, and the ratio Ix/Ixe becomes 1.
                Prm.P = 0
                Prm.Mx = Params.fMxMax
                Prm.My = 0
                If Prm.Mx <> 0 Then
                    Sct.MemberCheck(Prm, Check, FixCG)
                Else
                    Check.Ixe = Sct.Prop.Ix
                End If
                ' The deflection ratio scales |Dy|/DyMax by Ix/Ixe, so Dy 0.5, DyMax 1, Ix 10 and
                ' Ixe 8 give 0.625.
                Unity.fDy = Math.Abs(Forces.fDy) / Params.fDyMax * Sct.Prop.Ix / Check.Ixe
            End If
            If Not Forces.Dx = 0 And Not Params.fDxMax = 0 Then
                ' Mirrors the y check with fMyMax and Iy. Mx is set back to 0 because Prm may
                ' still hold fMxMax from the step above.
                Prm.P = 0
                Prm.Mx = 0
                Prm.My = Params.fMyMax
                If Prm.My <> 0 Then
                    Sct.MemberCheck(Prm, Check, FixCG)
                Else
                    Check.Iye = Sct.Prop.Iy
                End If
                Unity.fDx = Math.Abs(Forces.fDx) / Params.fDxMax * Sct.Prop.Iy / Check.Iye
            End If

            Return Unity
        End Function
        ''' <summary>
        ''' Calculates the unity check for web crippling
        ''' </summary>
        ''' <param name="Params">web crippling parameters</param>
        ''' <returns>unity checks</returns>
        Public Function WebCheck(Params As WebParams) As WebUnityCheck Implements ICalculation.WebCheck
            Dim Prm As New LORVIVIO.CFS.WebCripParameters
            Dim Check As New LORVIVIO.CFS.WebCripCheck
            Dim Unity As New WebUnityCheck

            'Check license
            If Not blnInitialized Then Throw New CalculationException("No license found")

            'Check if a section has been loaded or defined
            If Not blnValidSection Or IsNothing(Sct) Then Throw New CalculationException("No section has been loaded or defined yet")

            'Check input data
            If Params.fDir <> 1 And Params.Dir <> 2 Then Throw New CalculationException("Invalid load direction")
            ' Bearing length must be at least 0.75.
            If Params.fN < 0.75 Then Throw New CalculationException("Invalid bearing length")
            If Params.fSpec < 0 Or Params.fSpec > 31 Then
                Throw New CalculationException("Invalid specification")
            End If

            'Calculate strength
            If Params.fSpec <> intStrengthSpec Then
                ' Uses the same per-specification strength cache as the other calculations.
                Sct.CalcStrength(Params.fSpec)
                intStrengthSpec = Params.fSpec
            End If

            'Set parameters
            With Prm
                .Dir = Params.fDir
                .P = Params.fP
                .M = Params.fM
                .N = Params.fN
                ' End and load distances are passed as absolute values, so their signs are
                ' ignored.
                .Zend = Math.Abs(Params.fLend)
                .Zload = Math.Abs(Params.fLload)
                .Fastened = Params.fFastened
                .Spec = Params.fSpec
            End With

            'Calculate nominal strength based on effective section properties
            Sct.WebCripCheck(Prm, Check)

            'Check for valid license
            If Not LORVIVIO.CFS.CFS.DeductLicenseUnits(4) Then Throw New CalculationException("No license found")

            'Store results
            If LORVIVIO.CFS.CFS.IsSpecASD(Prm.Spec) Then
                ' Unity ratios divide the absolute load and moment by the capacities from the
                ' check: allowable ones for ASD, Q-prefixed ones otherwise.
                Unity.fP = Math.Abs(Prm.P) / Check.SPa
                Unity.fM = Math.Abs(Prm.M) / Check.Ma
            Else
                Unity.fP = Math.Abs(Prm.P) / Check.SQPn
                Unity.fM = Math.Abs(Prm.M) / Check.QMn
            End If
            ' fPM keeps the largest of the three interaction results, so 0.4, 0.7 and 0.5 give
            ' 0.7.
            Unity.fPM = Check.Eq(1)
            If Check.Eq(2) > Unity.fPM Then Unity.fPM = Check.Eq(2)
            If Check.Eq(3) > Unity.fPM Then Unity.fPM = Check.Eq(3)
            Unity.fFlags = MsgFlags(Check.Msg)
            Unity.fTrace = LORVIVIO.CFS.CFS.strTrace

            Return Unity
        End Function
        ''' <summary>
        ''' Returns the section profile
        ''' </summary>
        ''' <returns>section profile</returns>
        <ComVisible(False)>
        Public Function SectionProfile() As ICFSShape
            ' Unlike the other public methods this one never throws: without a license or section
            ' it returns an outline with OutlineParts 0.
            Dim S As New SectionOutline
            If Not blnInitialized Then Return S
            If Not blnValidSection Or IsNothing(Sct) Then Return S

            'Loop on each part
            For i As Integer = 1 To Sct.nPart
                Dim P As LORVIVIO.CFS.Part = Sct.Part(i)
                Dim thickness As Single = P.Thickness
                ' dX and dY shift each part's element coordinates by its placement minus its own
                ' centroid before any outline point is made.
                Dim dX As Single = P.XPosition - P.Xcg
                Dim dY As Single = P.YPosition - P.Ycg
                ' Parts with no elements add no outline, so OutlineParts can end up smaller than
                ' nPart.
                If Sct.Part(i).nElem > 0 Then

                    'Create part outline
                    Dim O As New PartOutline
                    ' The walk starts from the end of the last element, which for closed parts is
                    ' where the first bend begins. Open parts replace that first bend with an end
                    ' cap.
                    Dim Angle As Single = P.Element(P.nElem).Ang
                    ' (dx0, dy0) is half the thickness along the right-hand normal of the heading.
                    ' Heading 0 gives (0, −t/2) and heading π/2 gives (t/2, 0), so each centreline
                    ' point yields one point on each face.
                    Dim dx0 As Single = thickness / 2 * Math.Sin(Angle)
                    Dim dy0 As Single = -thickness / 2 * Math.Cos(Angle)
                    Dim P0s As New SimplePoint(dX + P.Element(P.nElem).X1 + dx0, dY + P.Element(P.nElem).Y1 + dy0)
                    Dim P0e As New SimplePoint(dX + P.Element(P.nElem).X1 - dx0, dY + P.Element(P.nElem).Y1 - dy0)

                    'Add each side to outline
                    For j As Integer = 1 To P.nElem
                        Angle = P.Element(j).Ang
                        dx0 = thickness / 2 * Math.Sin(Angle)
                        dy0 = -thickness / 2 * Math.Cos(Angle)
                        ' P1e and P1s are this element's start on the two faces. P0s and P0e hold
                        ' the previous end on the same faces, so each face is traced as one chain
                        ' of sides.
                        Dim P1e As New SimplePoint(dX + P.Element(j).X0 + dx0, dY + P.Element(j).Y0 + dy0)
                        Dim P1s As New SimplePoint(dX + P.Element(j).X0 - dx0, dY + P.Element(j).Y0 - dy0)
                        Dim C As New SimplePoint(dX + P.Element(j).Xac, dY + P.Element(j).Yac)
                        ' An open part's first element gets a straight cap across the thickness.
                        ' Every other element gets a bend on both faces around (Xac, Yac), using
                        ' the element's Arc as the sweep.
                        If j = 1 And P.Closed = False Then
                            O.AddSide(New SimpleArc2D(P1e, P1s, Nothing, 0))
                        Else
                            O.AddSide(New SimpleArc2D(P0s, P1e, C, P.Element(j).Arc))
                            O.AddSide(New SimpleArc2D(P0e, P1s, C, P.Element(j).Arc))
                        End If
                        ' Moves the chain ends to this element's start before its straight faces
                        ' are added.
                        P0s = P1e
                        P0e = P1s

                        'Add end part
                        P1e = New SimplePoint(dX + P.Element(j).X1 + dx0, dY + P.Element(j).Y1 + dy0)
                        P1s = New SimplePoint(dX + P.Element(j).X1 - dx0, dY + P.Element(j).Y1 - dy0)
                        ' Each element contributes its two straight faces, each running from the
                        ' element's start to its end.
                        O.AddSide(New SimpleArc2D(P0s, P1e, Nothing, 0))
                        O.AddSide(New SimpleArc2D(P0e, P1s, Nothing, 0))
                        ' The last element of an open part gets a closing cap. An open part of n
                        ' elements thus yields 4n sides (12 for a plain channel), and a closed one
                        ' two bends plus two straights per element (16 for a tube).
                        If j = P.nElem And P.Closed = False Then
                            O.AddSide(New SimpleArc2D(P1e, P1s, Nothing, 0))
                        End If
                        P0s = P1e
                        P0e = P1s
                    Next
                    S.AddOutline(O)
                End If
            Next

            Return S
        End Function
#End Region

#Region "Public functions helpers"
        ''' <summary>
        ''' Returns flags for a given message
        ''' </summary>
        ''' <param name="strMsg">message</param>
        ''' <returns>flags</returns>
        Private Function MsgFlags(ByVal strMsg As String) As Integer
            ' Builds a bit mask from substrings of the message: 1 for 'D/t', 2 for any of 'w/t',
            ' 'h/t', 'b/t' or 'd/t', 4 for 'D/w', 8 for '40°'. Further bits are &H10 for 'KL/r
            ' exceeds', &H20 for 'not meet all', &H40 for ' x ' and &H80 for 'a/ri'. Four texts
            ' share bit 2, so the mask cannot tell which of them occurred.
            Dim I As Integer = 0

            If InStr(strMsg, "D/t") <> 0 Then I = I Or 1
            If InStr(strMsg, "w/t") <> 0 Then I = I Or 2
            If InStr(strMsg, "h/t") <> 0 Then I = I Or 2
            If InStr(strMsg, "b/t") <> 0 Then I = I Or 2
            If InStr(strMsg, "d/t") <> 0 Then I = I Or 2
            If InStr(strMsg, "D/w") <> 0 Then I = I Or 4
            If InStr(strMsg, "40°") <> 0 Then I = I Or 8
            If InStr(strMsg, "KL/r exceeds") <> 0 Then I = I Or &H10
            If InStr(strMsg, "not meet all") <> 0 Then I = I Or &H20
            If InStr(strMsg, " x ") <> 0 Then I = I Or &H40
            If InStr(strMsg, "a/ri") <> 0 Then I = I Or &H80

            ' Tests are independent and OR together, so a message containing 'w/t' and 'KL/r
            ' exceeds' gives 2 Or 16 = 18, and an empty message gives 0.
            Return I
        End Function
#End Region

    End Class
End Namespace
