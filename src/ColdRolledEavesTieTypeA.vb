' Builds a cold-rolled eaves tie joint in the steel model: a bracket or cleat bolted to the eaves
' beam, a cleat on the eaves purlin, a straight tie between them, and the bolts that join them.
' All state lives in shared fields. Initialise must run first: it binds the rule, the joint and
' the eaves beam, and loads section dimensions and bolt diameters from two linked ODBC tables. The
' caller also sets the roles, tie section names, purlin gauges, pitch and tie position through the
' write-only properties. CreateEavesTie reads that state, picks the bracket kind from the rule's
' EavesTieType value, and appends the parts, bolts and trims it makes to the caller's array.
Imports AstSTEELAUTOMATIONLib
Imports DSCODBCCOMLib
Imports DSCGEOMCOMLib
Imports ASBaseLibrary.GeometryHelpers
Imports ASBaseLibrary.ConstructionHelpers

Partial Friend Class ColdRolledEavesTieTypeA

    ''' <summary>
    ''' CreateEavesTie compares these three values with the rule's EavesTieType. The fixing-bracket
    ''' kind puts a cleat on the eaves beam, and both restraint kinds put a special part there. Only
    ''' the RBOnly kind stops before the purlin cleat and the tie are built.
    ''' </summary>
    Private Const EAVES_TIE_FIXING_BRACKET As String = "EavesTieFB"
    Private Const EAVES_TIE_RESTRAINT_BRACKET As String = "EavesTieRB"
    Private Const EAVES_TIE_RESTRAINT_BRACKET_ONLY As String = "EavesTieRBOnly"

    ''' <summary>
    ''' Initialise sets these. Every rule-backed property below indexes m_Rule each time it is read,
    ''' so reading one before Initialise has run dereferences Nothing.
    ''' </summary>
    Private Shared m_Joint As Joint
    Private Shared m_Rule As RoofAntiSagType1
    Private Shared m_EavesBeam As StraightBeam
    Private Shared m_EavesBeamThickness As Single
    Private Shared m_EavesBeamGaugeLine1 As Single
    Private Shared m_EavesBeamGaugeLine2 As Single
    Private Shared m_EavesBeamGaugeLineFlange As Single
    ''' <summary>
    ''' This value multiplies each along-beam offset and each quarter-turn rotation in
    ''' CreateEavesTie, so its sign decides which way the bracket, the tie start and the cleats are
    ''' set out.
    ''' </summary>
    Private Shared m_EavesTiePosistion As Int16

    Private Shared m_EavesTieTypeNameText As String
    Private Shared m_EavesTieSectionName As String
    Private Shared m_FixingBracketTypeNameText As String
    Private Shared m_FixingBracketSectionName As String
    Private Shared m_EavesBracketSectionName As String
    Private Shared m_EavesBracketSPCommodity As String
    ''' <summary>
    ''' Row count for the web bolt group on the eaves beam bracket.
    ''' </summary>
    Private Shared m_NumberOfHoles_EB_Y As Integer

    Private Shared m_RestraintBracketWeight As Single

    ''' <summary>
    ''' Purlin dimensions come from the caller through the setters, not from the tables.
    ''' </summary>
    Private Shared m_MemberThickness As Single
    Private Shared m_MemberGuageLine1 As Single
    Private Shared m_MemberGuageLine2 As Single

    Private Shared m_EBBoltsDiameter As Single
    Private Shared m_ETBoltsDiameter As Single
    Private Shared m_PurlinBoltsDiameter As Single

    ''' <summary>
    ''' Strut hole pitch. Half of it offsets the bracket from the setting-out point and also offsets
    ''' the purlin cleat point. While the bracket bolts are created, a zero value is temporarily
    ''' replaced by 100.
    ''' </summary>
    Private Shared m_StrutHolesPitchAlong As Single

    ''' <summary>
    ''' Sets the purlin cleat height: the Z used is MemberGuageLine1 + MemberGuageLine2 × (0.5 +
    ''' factor).
    ''' </summary>
    Private Shared m_StrutPointRefFactor As Single

    Private Shared m_Role_EavesTie As Role
    Private Shared m_Role_EB_Bracket As Role
    Private Shared m_Role_TIE_Bracket As Role
    Private Shared m_Role_Bolts_EB As Role
    Private Shared m_Role_Bolts_TIE As Role

    ''' <summary>
    ''' Set-out distances read by Initialise from columns 4 to 12 of the eaves-ties table, in
    ''' declaration order.
    ''' </summary>
    Private Shared m_EB_WEB_BEND_DISTANCE As Single
    Private Shared m_EB_CLEAT_VERTICAL_GAP As Single
    Private Shared m_EB_CLEAT_SETOUT_DISTANCE As Single
    Private Shared m_EB_CLEAT_THICKNESS As Single
    Private Shared m_EB_TIE_POSITION_X As Single
    Private Shared m_EB_TIE_POSITION_Y As Single
    Private Shared m_EB_TIE_POSITION_Z As Single
    Private Shared m_EB_FIXING_CLEAT_HOLE_DISTANCE As Single
    Private Shared m_EAVES_TIE_END_DISTANCE As Single
    ''' <summary>
    ''' Added to SettingOut along the system X axis before anything is placed.
    ''' </summary>
    Private Shared m_StrutOffsetAlongX As Double

    ''' <summary>
    ''' Purlin-side cleat from the last CreateEavesTie call that built a tie. CreateEavesTie only
    ''' ever sets m_IsFBCleat to True.
    ''' </summary>
    Private Shared m_FBCleat As AstSTEELAUTOMATIONLib.StraightBeam

    Private Shared m_IsFBCleat As Boolean

#Region "Public Properties"
    Friend Shared Property IsFBCleat() As Boolean
        Get
            Return m_IsFBCleat
        End Get
        Set(ByVal value As Boolean)
            m_IsFBCleat = value
        End Set
    End Property

    Friend Shared Property FBCleat() As AstSTEELAUTOMATIONLib.StraightBeam
        Get
            Return m_FBCleat
        End Get
        Set(value As AstSTEELAUTOMATIONLib.StraightBeam)
            m_FBCleat = value
        End Set
    End Property
#End Region

#Region "Private Properties"

#End Region

#Region "Shared Properties"

    Private Shared ReadOnly Property EavesBeam() As StraightBeam
        Get
            Return m_EavesBeam
        End Get
    End Property

    Friend Shared WriteOnly Property EavesTiePosistion() As Int16
        Set(ByVal Value As Int16)
            m_EavesTiePosistion = Value
        End Set
    End Property

    Private Shared ReadOnly Property EavesBracketType() As String
        Get
            ' Read live from the rule. CreateEavesTie branches on it twice: once to build the
            ' bracket and once to decide whether to build the tie.
            Return m_Rule("EavesTieType").Value
        End Get
    End Property

    Friend Shared WriteOnly Property EavesTieTypeNameText() As String
        Set(ByVal Value As String)
            m_EavesTieTypeNameText = Value
        End Set
    End Property
    Friend Shared WriteOnly Property EavesTieSectionName() As String
        Set(ByVal Value As String)
            m_EavesTieSectionName = Value
        End Set
    End Property
    Friend Shared WriteOnly Property EavesTieFBTypeNameText() As String
        Set(ByVal Value As String)
            m_FixingBracketTypeNameText = Value
        End Set
    End Property
    Friend Shared WriteOnly Property EavesTieFBSectionName() As String
        Set(ByVal Value As String)
            m_FixingBracketSectionName = Value
        End Set
    End Property

    ''' <summary>
    ''' The field is a Single, so the Double value is rounded to single precision. The same holds
    ''' for the other Double setters here, except StrutOffsetAlongX.
    ''' </summary>
    Friend Shared WriteOnly Property MemberThickness() As Double
        Set(ByVal Value As Double)
            m_MemberThickness = Value
        End Set
    End Property

    Friend Shared WriteOnly Property MemberGuageLine1() As Double
        Set(ByVal Value As Double)
            m_MemberGuageLine1 = Value
        End Set
    End Property

    Friend Shared WriteOnly Property MemberGuageLine2() As Double
        Set(ByVal Value As Double)
            m_MemberGuageLine2 = Value
        End Set
    End Property

    Friend Shared WriteOnly Property StrutHolesPitchAlong() As Double
        Set(ByVal Value As Double)
            m_StrutHolesPitchAlong = Value
        End Set
    End Property
    Friend Shared Property StrutPointRefFactor() As Double
        Get
            Return m_StrutPointRefFactor
        End Get
        Set(Value As Double)
            m_StrutPointRefFactor = Value
        End Set
    End Property

    Private Shared ReadOnly Property EavesBraceMaterial() As String
        Get
            Return m_Rule("EavesTieMaterial").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceCoating() As String
        Get
            Return m_Rule("EavesTieCoating").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceName() As String
        Get
            Return m_Rule("EavesTieName").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceCommodity() As String
        Get
            Return m_Rule("EavesTieCommodity").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBracePrefix() As String
        Get
            Return m_Rule("EavesTiePrefix").Value
        End Get
    End Property

    Friend Shared WriteOnly Property Role_EavesBrace() As Role
        Set(ByVal Value As Role)
            m_Role_EavesTie = Value
        End Set
    End Property

    Friend Shared WriteOnly Property Role_EB_Bracket() As Role
        Set(ByVal Value As Role)
            m_Role_EB_Bracket = Value
        End Set
    End Property

    Friend Shared WriteOnly Property Role_TIE_Bracket() As Role
        Set(ByVal Value As Role)
            m_Role_TIE_Bracket = Value
        End Set
    End Property

    Friend Shared WriteOnly Property Role_EB_Bolts() As Role
        Set(ByVal Value As Role)
            m_Role_Bolts_EB = Value
        End Set
    End Property

    Friend Shared WriteOnly Property Role_TIE_Bolts() As Role
        Set(ByVal Value As Role)
            m_Role_Bolts_TIE = Value
        End Set
    End Property

    ''' <summary>
    ''' These ETRestraintBracket bolt settings go to the bolts joining the restraint bracket to the
    ''' eaves beam. The EavesTie bolt settings below go to the bolts at both ends of the tie.
    ''' </summary>
    Private Shared ReadOnly Property EavesBeamBoltsType() As String
        Get
            Return m_Rule("ETRestraintBracketFixingBoltsType").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBeamBoltsMaterial() As String
        Get
            Return m_Rule("ETRestraintBracketFixingBoltsGrade").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBeamBoltsCoating() As String
        Get
            Return m_Rule("ETRestraintBracketFixingBoltsCoating").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBeamBoltsAssembly() As String
        Get
            Return m_Rule("ETRestraintBracketFixingBoltsAssembly").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesTieBoltsType() As String
        Get
            Return m_Rule("EavesTieFixingBoltsType").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesTieBoltsMaterial() As String
        Get
            Return m_Rule("EavesTieFixingBoltsGrade").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesTieBoltsCoating() As String
        Get
            Return m_Rule("EavesTieFixingBoltsCoating").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesTieBoltsAssembly() As String
        Get
            Return m_Rule("EavesTieFixingBoltsAssembly").Value
        End Get
    End Property

    ''' <summary>
    ''' CreateEavesTie applies these to the restraint bracket special part.
    ''' </summary>
    Private Shared ReadOnly Property EavesBraceCleatMaterial() As String
        Get
            Return m_Rule("ETRestraintBracketMaterial").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceCleatCoating() As String
        Get
            Return m_Rule("ETRestraintBracketCoating").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceCleatName() As String
        Get
            Return m_Rule("ETRestraintBracketName").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceCleatCommodity() As String
        Get
            Return m_Rule("ETRestraintBracketCommodity").Value
        End Get
    End Property

    Private Shared ReadOnly Property EavesBraceCleatPrefix() As String
        Get
            Return m_Rule("ETRestraintBracketPrefix").Value
        End Get
    End Property

    Friend Shared Property StrutOffsetAlongX() As Double
        Get
            Return m_StrutOffsetAlongX
        End Get
        Set(ByVal Value As Double)
            m_StrutOffsetAlongX = Value
        End Set
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Binds the rule, its joint and the eaves beam, then loads the eaves beam's accessory row and
    ''' the eaves-tie row it links to. The first table is searched by section class, section name,
    ''' the rule's manufacturer name and a fixed 1 in column 12. Column 13 of the match is the key
    ''' that positions the second table. Inside this method EavesBeam means the parameter, which
    ''' hides the shared property of the same name.
    ''' </summary>
    Friend Shared Sub Initialise(ByRef CurrentRule As AstRALNELIXRuleBase, ByRef EavesBeam As AstSTEELAUTOMATIONLib.StraightBeam)
        Dim EavesBeamSectionName As String
        Dim KeyObject As Object
        Dim CrossSectionTable As OdbcTable

        m_Rule = CurrentRule
        m_Joint = CurrentRule.Joint
        m_EavesBeam = EavesBeam

        CrossSectionTable = New OdbcTable
        CrossSectionTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories")

        EavesBeamSectionName = EavesBeam.getProfType.getSectionName
        Dim l_eSectionClass As String
        Dim l_sSectionGroupName As String = ""
        Dim l_sSectionName As String = ""
        ' Fills the section class by reference. It becomes the first search criterion.
        EavesBeam.getProfType.getSectionClass(l_sSectionGroupName, l_sSectionName, l_eSectionClass)
        CrossSectionTable.AddSearchCriteria(1, l_eSectionClass)
        CrossSectionTable.AddSearchCriteria(2, EavesBeamSectionName)
        CrossSectionTable.AddSearchCriteria(3, m_Rule.ManufacturerName)
        CrossSectionTable.AddSearchCriteria(12, 1)
        CrossSectionTable.Search()

        ' Columns 5, 7, 8 and 9 give the thickness and the three gauge values that CreateEavesTie
        ' uses as Y and Z offsets on the eaves beam.
        m_EavesBeamThickness = CrossSectionTable.GetAt(5)
        m_EavesBeamGaugeLine1 = CrossSectionTable.GetAt(7)
        m_EavesBeamGaugeLine2 = CrossSectionTable.GetAt(8)
        m_EavesBeamGaugeLineFlange = CrossSectionTable.GetAt(9)

        ' Key of the matched row. SetCurrentKey uses it to select this section's row in the
        ' eaves-tie table.
        KeyObject = CrossSectionTable.GetAt(13)

        Dim EaveTieCrossSectionTable = New OdbcTable
        EaveTieCrossSectionTable.SetCurrent("AstorRules.UK_SPT_CR_Accessories_EavesTies")
        EaveTieCrossSectionTable.SetCurrentKey(KeyObject)

        m_EavesBracketSectionName = EaveTieCrossSectionTable.GetAt(1)
        m_RestraintBracketWeight = EaveTieCrossSectionTable.GetAt(2)
        m_NumberOfHoles_EB_Y = EaveTieCrossSectionTable.GetAt(3)

        m_EB_WEB_BEND_DISTANCE = EaveTieCrossSectionTable.GetAt(4)
        m_EB_CLEAT_VERTICAL_GAP = EaveTieCrossSectionTable.GetAt(5)
        m_EB_CLEAT_SETOUT_DISTANCE = EaveTieCrossSectionTable.GetAt(6)
        m_EB_CLEAT_THICKNESS = EaveTieCrossSectionTable.GetAt(7)
        m_EB_TIE_POSITION_X = EaveTieCrossSectionTable.GetAt(8)
        m_EB_TIE_POSITION_Y = EaveTieCrossSectionTable.GetAt(9)
        m_EB_TIE_POSITION_Z = EaveTieCrossSectionTable.GetAt(10)
        m_EB_FIXING_CLEAT_HOLE_DISTANCE = EaveTieCrossSectionTable.GetAt(11)
        m_EAVES_TIE_END_DISTANCE = EaveTieCrossSectionTable.GetAt(12)

        ' Bolt diameters, in order: the bracket-to-eaves-beam bolts (also passed to the eaves-side
        ' fixing cleat), the tie bolts, and the purlin cleat bolts.
        m_EBBoltsDiameter = EaveTieCrossSectionTable.GetAt(13)
        m_ETBoltsDiameter = EaveTieCrossSectionTable.GetAt(14)
        m_PurlinBoltsDiameter = EaveTieCrossSectionTable.GetAt(15)

        m_EavesBracketSPCommodity = EaveTieCrossSectionTable.GetAt(16)

    End Sub

    ''' <summary>
    ''' Builds one eaves tie at SettingOut along the system X axis. Two frames drive it. MainCS is
    ''' the system frame moved to the setting-out point and later turned for the purlin side.
    ''' PurlinAxesCs is the eaves beam frame, stepped along by translations and rotations. Each step
    ''' changes a frame in place, so reordering them moves every later part. CreatedObjectBoltedSet
    ''' gathers the eaves-side bracket or cleat and the tie, so the start bolts join them in one
    ''' Connect.
    ''' </summary>
    Friend Shared Sub CreateEavesTie(ByVal SettingOut As Double,
                                     ByVal EavesPurlin As AstSTEELAUTOMATIONLib.StraightBeam,
                                     ByVal SystemCS As CS3d,
                                     ByVal IsBoltingToTopFB As Boolean,
                                     ByRef CreatedObjects As AstSTEELAUTOMATIONLib.AstObjectsArr)

        Dim RestraintBolts As AstSTEELAUTOMATIONLib.Bolt
        Dim SpecialPart As AstSTEELAUTOMATIONLib.SpecialPart
        Dim EavesTie As StraightBeam
        Dim FBCleat As StraightBeam
        Dim TieStartPoint As New Point3d
        Dim TieEndPoint As New Point3d

        Dim MainCS As New CS3d
        MainCS.Matrix3d = SystemCS.Matrix3d
        MainCS.Origin = SystemCS.Origin
        ' MainCS now sits at SettingOut + StrutOffsetAlongX along the system X axis; for example,
        ' 1200 and 50 give 1250.
        MainCS.TranslateCS(ConstructVector3d(SettingOut + m_StrutOffsetAlongX, 0, 0))

        Dim PurlinAxesCs As New CS3d
        PurlinAxesCs = EavesBeam.getSysCSStart()
        SetMirrCS(EavesBeam, PurlinAxesCs)

        ' The origin is placed on the bottom flange tip surface. The Y offset below is then
        ' measured from there by the web bend distance plus the beam thickness.
        PurlinAxesCs.Origin = EavesBeam.BeamRefAxis(AstSTEELAUTOMATIONLib.eProfRefAxis.BottomFlangeTipSurface, New Vector3d)

        ' Transforming by the inverse matrix expresses the setting-out point in the eaves beam
        ' frame, so E.x is its distance along the beam from the flange-tip origin.
        Dim E As New Point3d
        E.setFrom(MainCS.Origin)
        E.TransformBy(PurlinAxesCs.Matrix3d.Inverse)

        ' Moves the bracket frame to E.x plus half the pitch, signed by the tie position. With E.x
        ' 1250 and pitch 100, position 1 gives 1300 and position -1 gives 1200.
        PurlinAxesCs.TranslateCS(ConstructVector3d(E.x + (m_StrutHolesPitchAlong / 2) * m_EavesTiePosistion, m_EB_WEB_BEND_DISTANCE + m_EavesBeamThickness, 0))

        ' If EavesBracketType matches none of the cases, this spacing and the bolt count stay at
        ' their zero defaults.
        Dim RestraintBracketBoltsPosCS As Double

        Dim RestraintBracketBolts As Int32

        Dim CreatedObjectBoltedSet As AstSTEELAUTOMATIONLib.AstObjectsArr

        CreatedObjectBoltedSet = m_Joint.CreateObjectsArray

        Select Case EavesBracketType

            Case EAVES_TIE_RESTRAINT_BRACKET, EAVES_TIE_RESTRAINT_BRACKET_ONLY
                ' The restraint bracket carries two tie bolts at a pitch of 40. The same value
                ' lengthens the tie's start trim.
                RestraintBracketBoltsPosCS = 40

                RestraintBracketBolts = 2

                ' The tie start point is taken before the setout shift below. It is therefore
                ' measured from the web bend position, not from the bracket origin.
                TieStartPoint.setFrom(ConstructPoint3d(m_EB_TIE_POSITION_X * m_EavesTiePosistion, m_EB_TIE_POSITION_Y, m_EB_TIE_POSITION_Z + m_EavesBeamGaugeLine2 + m_EB_CLEAT_VERTICAL_GAP))
                TieStartPoint.TransformBy(PurlinAxesCs.Matrix3d)

                ' Shifts the bracket origin by the setout distance in the tie direction and lifts
                ' it by the vertical gap. The web bolt shift further down subtracts the same gap.
                PurlinAxesCs.TranslateCS(ConstructVector3d(m_EB_CLEAT_SETOUT_DISTANCE * m_EavesTiePosistion, 0, m_EB_CLEAT_VERTICAL_GAP))

                SpecialPart = m_Joint.CreateSpecialPart(m_Role_EB_Bracket, 1.0, m_EavesBracketSectionName, PurlinAxesCs)

                SpecialPart.Material = EavesBraceCleatMaterial
                SpecialPart.Coating = EavesBraceCleatCoating
                SpecialPart.Denotation = EavesBraceCleatName
                SpecialPart.ItemNumber = m_EavesBracketSPCommodity

                SpecialPart.Weight = m_RestraintBracketWeight
                SpecialPart.IsMainPart = True
                SpecialPart.MainPartPrefix = m_Rule("ETRestraintBracketPrefix").Value

                CreatedObjects.Add(SpecialPart)
                ' Also goes into the bolted set, so the tie start bolts pass through this bracket.
                CreatedObjectBoltedSet.Add(SpecialPart)

                ' This moves to the flange gauge line for the flange bolts. The shift after those
                ' bolts reverses this Y shift and then moves up to the web bolt level.
                PurlinAxesCs.TranslateCS(ConstructVector3d(0, m_EavesBeamGaugeLineFlange - (m_EB_WEB_BEND_DISTANCE + m_EavesBeamThickness), 0))

                ' Zero is swapped for 100 only while this bolt group is created, then restored.
                ' Code further down still reads the caller's pitch.
                Dim ChangeRestraintBracketPitchAlong As Boolean = False

                If m_StrutHolesPitchAlong = 0 Then
                    ChangeRestraintBracketPitchAlong = True
                    m_StrutHolesPitchAlong = 100
                End If

                ' Flange bolts: two bolts in one row at the flange gauge level, spaced by the
                ' strut pitch.
                RestraintBolts = m_Joint.CreateBoltInfinitMid(m_Role_Bolts_EB, EavesBeamBoltsMaterial, EavesBeamBoltsType, m_StrutHolesPitchAlong, 0, 2, 1, m_EBBoltsDiameter, PurlinAxesCs)
                If ChangeRestraintBracketPitchAlong = True Then
                    m_StrutHolesPitchAlong = 0
                End If
                ChangeRestraintBracketPitchAlong = False

                RestraintBolts.BoltSet = EavesBeamBoltsAssembly

                RestraintBolts.SetHoleTolerance(2, True)

                ' The same beam-and-bracket set is reused for the web bolts below.
                Dim BoltingParts As AstObjectsArr = m_Joint.CreateObjectsArray
                ' The flange and web bolt groups join only the eaves beam and the bracket. The tie
                ' is joined to the bracket later, by the start bolts.
                BoltingParts.Add(EavesBeam)
                BoltingParts.Add(SpecialPart)

                RestraintBolts.Connect(BoltingParts, eAssembleLocation.SITE_)

                CreatedObjects.Add(RestraintBolts)
                ' Undoes the flange Y shift and centres Z between the web gauge lines. With flange
                ' gauge 35, bend 20 and thickness 2, Y moves +13 and then −13. With gap 10,
                ' GaugeLine1 50 and GaugeLine2 60, Z goes from 10 to 10 + 50 + 30 − 10 = 80.
                PurlinAxesCs.TranslateCS(ConstructVector3d(0, m_EB_WEB_BEND_DISTANCE + m_EavesBeamThickness - m_EavesBeamGaugeLineFlange, m_EavesBeamGaugeLine1 + m_EavesBeamGaugeLine2 / 2 - m_EB_CLEAT_VERTICAL_GAP))
                ' The quarter turn about X sets this group at right angles to the flange group.
                PurlinAxesCs.RotateCSAroundX(Math.PI / 2)

                ' This is the same temporary swap for the web bolt group. Keep the restore after it,
                ' or the tie offset further down moves by 50.
                If m_StrutHolesPitchAlong = 0 Then
                    ChangeRestraintBracketPitchAlong = True
                    m_StrutHolesPitchAlong = 100
                End If

                ' Web bolts: two along X at the pitch and m_NumberOfHoles_EB_Y rows spaced by
                ' GaugeLine2.
                RestraintBolts = m_Joint.CreateBoltInfinitMid(m_Role_Bolts_EB, EavesBeamBoltsMaterial, EavesBeamBoltsType, m_StrutHolesPitchAlong, m_EavesBeamGaugeLine2, 2, m_NumberOfHoles_EB_Y, m_EBBoltsDiameter, PurlinAxesCs)
                If ChangeRestraintBracketPitchAlong = True Then
                    m_StrutHolesPitchAlong = 0
                End If
                ChangeRestraintBracketPitchAlong = False

                RestraintBolts.BoltSet = EavesBeamBoltsAssembly

                RestraintBolts.SetHoleTolerance(2, True)

                RestraintBolts.Connect(BoltingParts, eAssembleLocation.SITE_)

                CreatedObjects.Add(RestraintBolts)

            Case EAVES_TIE_FIXING_BRACKET
                RestraintBracketBoltsPosCS = 0
                RestraintBracketBolts = 1 'Only one bolt

                EavesTieSectionName = m_EavesTieSectionName

                ' In the frame after the half-pitch shift, the start point sits TIE_POSITION_X
                ' along (signed by the position), the hole distance out in Y, and GaugeLine1 +
                ' GaugeLine2 up in Z.
                TieStartPoint.setFrom(ConstructPoint3d(m_EB_TIE_POSITION_X * m_EavesTiePosistion, m_EB_FIXING_CLEAT_HOLE_DISTANCE, m_EavesBeamGaugeLine1 + m_EavesBeamGaugeLine2))
                TieStartPoint.TransformBy(PurlinAxesCs.Matrix3d)

                ' Moves the cleat frame to the same X and Z as the tie start but not the same Y.
                ' The tie start therefore lies one hole distance from the cleat origin.
                PurlinAxesCs.TranslateCS(ConstructVector3d(m_EB_TIE_POSITION_X * m_EavesTiePosistion, 0, m_EavesBeamGaugeLine1 + m_EavesBeamGaugeLine2))

                ' The cleat is turned a quarter turn whose direction follows the tie position. The
                ' rotation after the cleat is made reverses it.
                PurlinAxesCs.RotateCSAroundY(Math.PI / 2 * m_EavesTiePosistion)

                ' Cleat on the eaves beam with zero member thickness. True goes in the slot that
                ' the purlin call fills with IsBoltingToTopFB, and the eaves beam bolt diameter is
                ' used.
                FBCleat = CreateFixingCleat(m_Role_Bolts_TIE, PurlinAxesCs, EavesBeam, 0, True, m_EBBoltsDiameter, CreatedObjects)

                FBCleat.IsMainPart = True
                FBCleat.MainPartPrefix = m_Rule("ETRestraintBracketPrefix").Value

                CreatedObjects.Add(FBCleat)
                CreatedObjectBoltedSet.Add(FBCleat)

                PurlinAxesCs.RotateCSAroundY(Math.PI / 2 * m_EavesTiePosistion * -1)

        End Select

        ' The RBOnly kind finishes with just the bracket and its bolts. The other kinds go on to
        ' the purlin cleat, the tie and the tie bolts.
        If EavesBracketType <> EAVES_TIE_RESTRAINT_BRACKET_ONLY Then

            ' Z = MemberGuageLine1 + MemberGuageLine2 × (0.5 + factor), because −f + 2f = f. With
            ' gauges 50 and 60, factor 0 gives 80 and factor 0.5 gives 110. X is half the pitch
            ' plus TIE_POSITION_X, signed by the position. Y starts 999999 back, so the cast along
            ' Y starts well clear of the purlin.
            E.setFrom(ConstructPoint3d((m_StrutHolesPitchAlong / 2 + m_EB_TIE_POSITION_X) * m_EavesTiePosistion, -999999, m_MemberGuageLine1 + m_MemberGuageLine2 * (0.5 - m_StrutPointRefFactor + (m_StrutPointRefFactor * 2))))
            ' Converts E from MainCS local coordinates into world coordinates before the cast onto
            ' the purlin body.
            E.TransformBy(MainCS.Matrix3d)

            ASBaseLibrary.GeometryHelpers.IntersectionOfAxisAndBody(E, MainCS.YAxis, EavesPurlin, MainCS.Origin, eBodyContext.kNormalBody, True, False)

            ' Turns MainCS for the purlin side: a half turn about Z, then a quarter turn about Y
            ' opposite in sign to the eaves-side cleat turn.
            MainCS.RotateCSAroundZ(Math.PI)
            MainCS.RotateCSAroundY(Math.PI / 2 * m_EavesTiePosistion * -1)
            ' The end point sits one hole distance along the turned frame's Y. This matches the Y
            ' offset the fixing bracket start point uses.
            TieEndPoint.setFrom(ConstructPoint3d(0, m_EB_FIXING_CLEAT_HOLE_DISTANCE, 0))
            TieEndPoint.TransformBy(MainCS.Matrix3d)

            ' The purlin cleat uses the caller's member thickness, the caller's top-flange choice
            ' and the purlin bolt diameter.
            FBCleat = CreateFixingCleat(m_Role_Bolts_TIE, MainCS, EavesPurlin, m_MemberThickness, IsBoltingToTopFB, m_PurlinBoltsDiameter, CreatedObjects)
            FBCleat.IsMainPart = True
            FBCleat.MainPartPrefix = m_Rule("ETRestraintBracketPrefix").Value
            CreatedObjects.Add(FBCleat)

            ' Stored in shared state so callers can reach this purlin cleat after the call
            ' returns.
            m_FBCleat = FBCleat
            m_IsFBCleat = True

            ' One more quarter turn about Y gives the frame that the new tie is created in.
            MainCS.RotateCSAroundY(Math.PI / 2)

            EavesTie = m_Joint.CreateStraightBeam(m_EavesTieTypeNameText, m_EavesTieSectionName, m_Role_EavesTie, TieStartPoint, TieEndPoint, MainCS)

            EavesTie.SetBeamRefAxis(eProfRefAxis.kMidLeft)
            EavesTie.Material = EavesBraceMaterial
            EavesTie.Coating = EavesBraceCoating
            EavesTie.Denotation = EavesBraceName
            EavesTie.ItemNumber = EavesBraceCommodity
            EavesTie.IsMainPart = True

            EavesTie.MainPartPrefix = m_Rule("EavesTiePrefix").Value

            Dim EaveTieShorteningPlane As New Plane
            Dim EaveTieShorteningPlanePoint As New Point3d
            Dim EaveTieShorteningPlaneVector As New Vector3d
            Dim EaveTieShorteningPlaneCS As New CS3d

            ' Start frame of the tie. Its X axis runs along the tie and is the normal for both
            ' trim planes.
            EaveTieShorteningPlaneCS = EavesTie.getSysCSStart

            EaveTieShorteningPlanePoint.setFrom(EavesTie.StartPoint)
            EaveTieShorteningPlaneVector.setFrom(EaveTieShorteningPlaneCS.XAxis)

            EaveTieShorteningPlaneVector.Normalize()
            ' Start trim distance is the end distance plus the bolt spacing. For example, 30 + 40
            ' = 70 for a restraint bracket and 30 + 0 = 30 for the fixing bracket.
            EaveTieShorteningPlaneVector.Multiply(m_EAVES_TIE_END_DISTANCE + RestraintBracketBoltsPosCS)
            EaveTieShorteningPlanePoint.Add(EaveTieShorteningPlaneVector)
            EaveTieShorteningPlane.CreateFromPointAndNormal(EaveTieShorteningPlanePoint, EaveTieShorteningPlaneCS.XAxis)

            ' The shortening feature returned here goes into CreatedObjects with the other
            ' objects.
            CreatedObjects.Add(EavesTie.addBeamShortening(eBeamEnd.eStartEnd, EaveTieShorteningPlane))

            EaveTieShorteningPlanePoint.setFrom(EavesTie.EndPoint)
            ' The vector was scaled above, so it is normalised again before scaling. The end
            ' plane keeps the start X axis as its normal, and the negative length pulls the point
            ' back from the end.
            EaveTieShorteningPlaneVector.Normalize()
            EaveTieShorteningPlaneVector.Multiply(-m_EAVES_TIE_END_DISTANCE)
            EaveTieShorteningPlanePoint.Add(EaveTieShorteningPlaneVector)
            EaveTieShorteningPlane.CreateFromPointAndNormal(EaveTieShorteningPlanePoint, EaveTieShorteningPlaneCS.XAxis)

            CreatedObjects.Add(EavesTie.addBeamShortening(eBeamEnd.eEndEnd, EaveTieShorteningPlane))

            CreatedObjects.Add(EavesTie)

            ' Frame for the start bolts: origin on the tie start point, turned a quarter turn
            ' about X from the tie's start frame.
            EaveTieShorteningPlaneCS.Origin = EavesTie.StartPoint
            EaveTieShorteningPlaneCS.RotateCSAroundX(Math.PI / 2)
            ' The bolt origin moves half a pitch along the tie, which is 20 for the restraint
            ' bracket and 0 for the single fixing bolt. This matches the extra start trim added
            ' above.
            EaveTieShorteningPlaneCS.TranslateCS(ConstructVector3d(RestraintBracketBoltsPosCS / 2, 0, 0))
            ' RestraintBracketBolts bolts in one row at the RestraintBracketBoltsPosCS spacing.
            ' That is two bolts 40 apart for restraint brackets, or one bolt for the fixing
            ' bracket.
            RestraintBolts = m_Joint.CreateBoltInfinitMid(m_Role_Bolts_TIE, EavesTieBoltsMaterial, EavesTieBoltsType, RestraintBracketBoltsPosCS, 0, RestraintBracketBolts, 1, m_ETBoltsDiameter, EaveTieShorteningPlaneCS)
            RestraintBolts.BoltSet = EavesTieBoltsAssembly
            RestraintBolts.SetHoleTolerance(2, True)

            CreatedObjectBoltedSet.Add(EavesTie)

            ' Joins the tie to the eaves-side bracket or cleat collected earlier.
            RestraintBolts.Connect(CreatedObjectBoltedSet, eAssembleLocation.SITE_)
            CreatedObjects.Add(RestraintBolts)

            ' The end bolt keeps the quarter turn from above, but resetting the origin drops the
            ' half-pitch shift.
            EaveTieShorteningPlaneCS.Origin = EavesTie.EndPoint
            RestraintBolts = m_Joint.CreateBoltInfinitMid(m_Role_Bolts_TIE, EavesTieBoltsMaterial, EavesTieBoltsType, 0, 0, 1, 1, m_ETBoltsDiameter, EaveTieShorteningPlaneCS)
            RestraintBolts.BoltSet = EavesTieBoltsAssembly
            RestraintBolts.SetHoleTolerance(2, True)

            ' A fresh array, so the end bolt joins only the tie and the purlin cleat, not the
            ' eaves-side part.
            CreatedObjectBoltedSet = m_Joint.CreateObjectsArray
            CreatedObjectBoltedSet.Add(EavesTie)
            CreatedObjectBoltedSet.Add(FBCleat)

            RestraintBolts.Connect(CreatedObjectBoltedSet, eAssembleLocation.SITE_)
            CreatedObjects.Add(RestraintBolts)

        End If

    End Sub

#End Region

#Region "Private Methods"

#End Region

End Class
