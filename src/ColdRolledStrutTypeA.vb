Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib
Imports DSCODBCCOMLib
Imports ASBaseLibrary.GeometryHelpers
Imports ASBaseLibrary.ConstructionHelpers

''' <summary>
''' The struts of the roof and side-rail rules: a strut from a member (purlin or rail) to the next
''' one at a restraint row, a cleat welded to each strut end and the bolts through the member web.
''' All state is Shared, so only one rule is configured at a time. Initialise and the setters must
''' run before CreateStrut, and their values persist between calls.
''' </summary>
Friend Class ColdRolledStrutTypeA

    Private Shared m_Joint As Joint
    Private Shared m_Rule As AstRALNELIXRuleBase
    Private Shared m_MemberThickness As Double
    Private Shared m_MemberGuageLine1 As Double
    Private Shared m_MemberGuageLine2 As Double
    Private Shared m_StrutOffsetAlongX As Double
    Private Shared m_StrutHolesPitchAlong As Single
    Private Shared m_StrutSectionName As String
    Private Shared m_StrutTypeNameText As String
    Private Shared m_StrutCleatSectionName As String
    Private Shared m_StrutCleatTypeNameText As String
    Private Shared m_StrutCSRotation As Single
    Private Shared m_StrutEndGap As Single
    Private Shared m_StrutOffset As Single
    Private Shared m_StrutRailHoleType As String
    Private Shared m_StrutNumHoleOnRail_X As Integer
    Private Shared m_StrutNumHoleOnRail_Y As Integer
    Private Shared m_StrutCleatLength As Single
    Private Shared m_StrutRotationReference As Integer
    Private Shared m_StrutCleatRefAxis As Integer
    Private Shared m_StrutCleatOffset As Single
    Private Shared m_StrutCleatCSRotation As Single
    Private Shared m_StrutPointRefFactor As Single
    Private Shared m_StrutNumBolts_X As Integer
    Private Shared m_StrutNumBolts_Y As Integer
    Private Shared m_StrutBoltsDiameter As Single
    Private Shared m_Role_Bolts As Role
    Private Shared m_Role_Weld As Role
    Private Shared m_Role_Struts As Role
    Private Shared m_Role_Strut_Components As Role

    ''' <summary>
    ''' Extra grip for the bolts through the member, on top of the grip of the parts they join.
    ''' </summary>
    Friend Shared WriteOnly Property MemberThickness() As Double
        Set(ByVal Value As Double)
            m_MemberThickness = Value
        End Set
    End Property
    ''' <summary>
    ''' Bolts and holes sit on the member's gauge lines: the first at MemberGuageLine1 from the
    ''' member face the system CS starts at, the next MemberGuageLine2 further on.
    ''' </summary>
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
    ''' <summary>
    ''' The rules hand the member count over; each strut is laid out from its own call alone, so
    ''' nothing keeps it.
    ''' </summary>
    Friend Shared WriteOnly Property NumberOfMembers() As Integer
        Set(ByVal Value As Integer)
        End Set
    End Property
    ''' <summary>
    ''' Moves every strut row along the system X axis, for the roof's double diagonal brace.
    ''' </summary>
    Friend Shared Property StrutOffsetAlongX() As Double
        Get
            Return m_StrutOffsetAlongX
        End Get
        Set(ByVal Value As Double)
            m_StrutOffsetAlongX = Value
        End Set
    End Property
    ''' <summary>
    ''' The hole pitch along the member. A strut sits half a pitch to its stagger side, on the hole
    ''' line the diagonal brace of that row uses.
    ''' </summary>
    Friend Shared WriteOnly Property StrutHolesPitchAlong() As Single
        Set(ByVal Value As Single)
            m_StrutHolesPitchAlong = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutSectionName() As String
        Set(ByVal Value As String)
            m_StrutSectionName = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutTypeNameText() As String
        Set(ByVal Value As String)
            m_StrutTypeNameText = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutCleatSectionName() As String
        Set(ByVal Value As String)
            m_StrutCleatSectionName = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutCleatTypeNameText() As String
        Set(ByVal Value As String)
            m_StrutCleatTypeNameText = Value
        End Set
    End Property
    ''' <summary>
    ''' Roll of the strut about its own axis, in degrees.
    ''' </summary>
    Friend Shared WriteOnly Property StrutCSRotation() As Single
        Set(ByVal Value As Single)
            m_StrutCSRotation = Value
        End Set
    End Property
    ''' <summary>
    ''' The strut is shortened by this at each end, so it stops short of the member faces.
    ''' </summary>
    Friend Shared WriteOnly Property StrutEndGap() As Single
        Set(ByVal Value As Single)
            m_StrutEndGap = Value
        End Set
    End Property
    ''' <summary>
    ''' Lowers the strut axis from its reference point, as the diagonal brace's Offset_Z does.
    ''' </summary>
    Friend Shared WriteOnly Property StrutOffset() As Single
        Set(ByVal Value As Single)
            m_StrutOffset = Value
        End Set
    End Property
    ''' <summary>
    ''' "Square" punches square holes in the member, any other value round ones.
    ''' </summary>
    Friend Shared WriteOnly Property StrutRailHoleType() As String
        Set(ByVal Value As String)
            m_StrutRailHoleType = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutNumHoleOnRail_X() As Integer
        Set(ByVal Value As Integer)
            m_StrutNumHoleOnRail_X = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutNumHoleOnRail_Y() As Integer
        Set(ByVal Value As Integer)
            m_StrutNumHoleOnRail_Y = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutCleatLength() As Single
        Set(ByVal Value As Single)
            m_StrutCleatLength = Value
        End Set
    End Property
    ''' <summary>
    ''' 1 refers the strut roll to the stagger side, so a strut staggered to -X rolls the other
    ''' way; any other value keeps the roll as it is.
    ''' </summary>
    Friend Shared WriteOnly Property StrutRotationReference() As Integer
        Set(ByVal Value As Integer)
            m_StrutRotationReference = Value
        End Set
    End Property
    ''' <summary>
    ''' The reference axis code of the cleat section, which puts its side against the member face.
    ''' </summary>
    Friend Shared WriteOnly Property StrutCleatRefAxis() As Integer
        Set(ByVal Value As Integer)
            m_StrutCleatRefAxis = Value
        End Set
    End Property
    ''' <summary>
    ''' How far the strut sits from the stagger-side bolt line towards the setting-out, beside the
    ''' cleat it is welded to.
    ''' </summary>
    Friend Shared WriteOnly Property StrutCleatOffset() As Single
        Set(ByVal Value As Single)
            m_StrutCleatOffset = Value
        End Set
    End Property
    ''' <summary>
    ''' Roll of the cleat about its own axis, in degrees.
    ''' </summary>
    Friend Shared WriteOnly Property StrutCleatCSRotation() As Single
        Set(ByVal Value As Single)
            m_StrutCleatCSRotation = Value
        End Set
    End Property
    ''' <summary>
    ''' The strut axis lies this fraction of MemberGuageLine2 beyond the first gauge line.
    ''' </summary>
    Friend Shared WriteOnly Property StrutPointRefFactor() As Single
        Set(ByVal Value As Single)
            m_StrutPointRefFactor = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutNumBolts_X() As Integer
        Set(ByVal Value As Integer)
            m_StrutNumBolts_X = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutNumBolts_Y() As Integer
        Set(ByVal Value As Integer)
            m_StrutNumBolts_Y = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutBoltsDiameter() As Single
        Set(ByVal Value As Single)
            m_StrutBoltsDiameter = Value
        End Set
    End Property
    Friend Shared WriteOnly Property Role_Bolts() As Role
        Set(ByVal Value As Role)
            m_Role_Bolts = Value
        End Set
    End Property
    Friend Shared WriteOnly Property Role_Weld() As Role
        Set(ByVal Value As Role)
            m_Role_Weld = Value
        End Set
    End Property
    Friend Shared WriteOnly Property Role_Struts() As Role
        Set(ByVal Value As Role)
            m_Role_Struts = Value
        End Set
    End Property
    Friend Shared WriteOnly Property Role_Strut_Components() As Role
        Set(ByVal Value As Role)
            m_Role_Strut_Components = Value
        End Set
    End Property

    ''' <summary>
    ''' This must run before CreateStrut. The rule is kept as AstRALNELIXRuleBase, the base both
    ''' the roof and the side rail share, for its values, ResultObjects and bolt grips.
    ''' </summary>
    Friend Shared Sub Initialise(ByRef CurrentRule As ASBaseLibrary.ASRuleBase)
        m_Joint = CurrentRule.Joint
        m_Rule = CurrentRule
    End Sub

    ''' <summary>
    ''' Reads the UK_SPT_CR_Accessories_Struts row Table is positioned on, in the same columns the
    ''' roof maps by hand. Columns 1 and 2 are keys of UK_SPT_CR_Accessories_Sections for the strut
    ''' and its cleat.
    ''' </summary>
    Friend Shared Sub ReadValuesFromTable(ByVal Table As OdbcTable)
        ReadSection(Table.GetAt(1), m_StrutSectionName, m_StrutTypeNameText)
        ReadSection(Table.GetAt(2), m_StrutCleatSectionName, m_StrutCleatTypeNameText)
        m_StrutCSRotation = Table.GetAt(3)
        m_StrutEndGap = Table.GetAt(4)
        m_StrutOffset = Table.GetAt(5)
        m_StrutRailHoleType = Table.GetAt(6)
        m_StrutNumHoleOnRail_X = Table.GetAt(7)
        m_StrutNumHoleOnRail_Y = Table.GetAt(8)
        m_StrutHolesPitchAlong = Table.GetAt(9)
        m_StrutCleatLength = Table.GetAt(10)
        m_StrutRotationReference = Table.GetAt(11)
        m_StrutCleatRefAxis = Table.GetAt(12)
        m_StrutCleatCSRotation = Table.GetAt(13)
        m_StrutPointRefFactor = Table.GetAt(14)
        m_StrutCleatOffset = Table.GetAt(15)
        m_StrutNumBolts_X = Table.GetAt(17)
        m_StrutNumBolts_Y = Table.GetAt(18)
        m_StrutBoltsDiameter = Table.GetAt(20)
    End Sub

    ''' <summary>
    ''' Section name (column 1) and type name (column 2) of a Sections row, or "" for both when no
    ''' row has that key, as the roof's GetSectionName and GetTypeNameText give them.
    ''' </summary>
    Private Shared Sub ReadSection(ByVal Key As String, ByRef SectionName As String, ByRef TypeNameText As String)
        Dim Sections As New OdbcTable
        Sections.SetCurrent("AstorRules.UK_SPT_CR_Accessories_Sections")
        Sections.AddSearchCriteria(0, Key)
        SectionName = ""
        TypeNameText = ""
        If Sections.Search().ToString <> "-1" Then
            SectionName = CStr(Sections.GetAt(1))
            TypeNameText = CStr(Sections.GetAt(2))
        End If
    End Sub

    ''' <summary>
    ''' Works on Member at one restraint row. The strut of the level below (PreviousStrut) ends at
    ''' Member's face and gets its upper cleat there; when there is a next member, a new strut runs
    ''' square to the members along the system Y axis from Member's face to NextMember's face and
    ''' gets its lower cleat; one bolt group through Member's web joins Member and both cleats,
    ''' with the holes Member needs. Nothing is made when Member has neither strut. The bolt line
    ''' is half a hole pitch to the stagger side of SettingOut plus StrutOffsetAlongX; further bolt
    ''' columns go towards the setting-out. The new strut is handed back (Nothing when none), and
    ''' every part goes to the rule's ResultObjects.
    ''' </summary>
    Friend Shared Sub CreateStrut(ByVal SettingOut As Double, ByVal Member As StraightBeam, ByVal NextMember As StraightBeam, ByVal SystemCS As CS3d, ByVal HasNextMember As Boolean, ByVal LevelIndex As Integer, ByVal IsBraceLevel As Boolean, ByRef Strut As StraightBeam, ByVal PreviousStrut As StraightBeam, ByVal StaggerPosition As Integer, ByVal RowIndex As Integer, ByVal OffsetSide As String, ByVal IsUnused As Boolean, ByVal IsEndStrut As Boolean)
        Dim BoltX As Double = SettingOut + m_StrutOffsetAlongX + StaggerPosition * m_StrutHolesPitchAlong / 2
        Dim BoltsX As Double = BoltX - StaggerPosition * (m_StrutNumBolts_X - 1) * m_StrutHolesPitchAlong / 2
        Dim BoltsZ As Double = m_MemberGuageLine1 + (m_StrutNumBolts_Y - 1) * m_MemberGuageLine2 / 2
        Dim BoltedParts As AstObjectsArr = m_Joint.CreateObjectsArray
        BoltedParts.Add(Member)
        If PreviousStrut IsNot Nothing Then BoltedParts.Add(CreateCleat(PreviousStrut, eBeamEnd.kEnd, SystemCS, BoltsX, BoltsZ))
        Strut = Nothing
        If HasNextMember Then
            Dim StartPoint As Point3d = ConstructPoint3d(BoltX - StaggerPosition * m_StrutCleatOffset, 0, m_MemberGuageLine1 + m_MemberGuageLine2 * m_StrutPointRefFactor - m_StrutOffset)
            StartPoint.TransformBy(SystemCS.Matrix3d)
            Dim EndPoint As New Point3d
            ' From the system line the next member's near face is found first, then Member's face
            ' towards it.
            IntersectionOfAxisAndBody(StartPoint, SystemCS.YAxis, NextMember, EndPoint)
            IntersectionOfAxisAndBody(EndPoint, SystemCS.YAxis, Member, StartPoint)
            Dim StrutCS As New CS3d
            StrutCS.Matrix3d = SystemCS.Matrix3d
            StrutCS.RotateCSAroundY(m_StrutCSRotation * Math.PI / 180 * If(m_StrutRotationReference = 1 AndAlso StaggerPosition < 0, -1, 1))
            Strut = m_Joint.CreateStraightBeam(m_StrutTypeNameText, m_StrutSectionName, m_Role_Struts, StartPoint, EndPoint, StrutCS)
            Strut.Material = m_Rule("StrutMaterial").Value
            Strut.Coating = m_Rule("StrutCoating").Value
            Strut.Denotation = m_Rule("StrutName").Value
            Strut.ItemNumber = m_Rule("StrutCommodity").Value
            Strut.IsMainPart = True
            Strut.MainPartPrefix = m_Rule(If(m_Rule("StrutType").Value = "RS", "RestraintStrutPrefix", "VerticalStrutPrefix")).Value
            m_Rule.ResultObjects.Add(Strut)
            ' The end gap is cut off both ends; the beam keeps its face-to-face points, where
            ' the cleats go.
            Dim Gap As Vector3d = EndPoint.Subtract(StartPoint)
            Gap.Normalize()
            Gap.Multiply(m_StrutEndGap)
            Dim Cut As New plane
            StartPoint.Add(Gap)
            Cut.CreateFromPointAndNormal(StartPoint, Gap)
            m_Rule.ResultObjects.Add(Strut.addBeamShortening(eBeamEnd.kStart, Cut))
            Gap.Multiply(-1)
            EndPoint.Add(Gap)
            Cut.CreateFromPointAndNormal(EndPoint, Gap)
            m_Rule.ResultObjects.Add(Strut.addBeamShortening(eBeamEnd.kEnd, Cut))
            BoltedParts.Add(CreateCleat(Strut, eBeamEnd.kStart, SystemCS, BoltsX, BoltsZ))
        End If
        If BoltedParts.Count = 1 Then Exit Sub

        Dim Bolts As Bolt = m_Joint.CreateBoltInfinitMid(m_Role_Bolts, m_Rule("StrutBoltsGrade").Value, m_Rule("StrutBoltsType").Value, m_StrutHolesPitchAlong, m_MemberGuageLine2, m_StrutNumBolts_X, m_StrutNumBolts_Y, m_StrutBoltsDiameter, WebCS(SystemCS, Member, BoltsX, BoltsZ))
        Bolts.BoltSet = m_Rule("StrutBoltsAssembly").Value
        Bolts.SetHoleTolerance(2, True)
        Bolts.Connect(BoltedParts, eAssembleLocation.SITE_)
        ' A diagonal brace end bolted under the cleat adds its grip for this member and row.
        Bolts.BindingLengthAddition = m_MemberThickness + m_Rule.BoltsAdditionalGripLenghts(LevelIndex, RowIndex)
        m_Rule.ResultObjects.Add(Bolts)
        CreateHoles(Member, WebCS(SystemCS, Member, BoltX - StaggerPosition * (m_StrutNumHoleOnRail_X - 1) * m_StrutHolesPitchAlong / 2, m_MemberGuageLine1 + (m_StrutNumHoleOnRail_Y - 1) * m_MemberGuageLine2 / 2), m_StrutRailHoleType, m_StrutNumHoleOnRail_X, m_StrutNumHoleOnRail_Y, m_StrutHolesPitchAlong, m_MemberGuageLine2, m_StrutBoltsDiameter, m_Rule.ResultObjects)
    End Sub

    ''' <summary>
    ''' The cleat at one end of Strut: it stands on the member face the strut end points at, along
    ''' the system Z axis, centred on the bolt group at local X BoltsX and Z BoltsZ. It is welded to
    ''' the strut with the rule's strut weld values.
    ''' </summary>
    Private Shared Function CreateCleat(ByVal Strut As StraightBeam, ByVal AtEnd As eBeamEnd, ByVal SystemCS As CS3d, ByVal BoltsX As Double, ByVal BoltsZ As Double) As StraightBeam
        Dim Face As Point3d = If(AtEnd = eBeamEnd.kEnd, Strut.EndPoint, Strut.StartPoint)
        Dim CleatCS As New CS3d
        CleatCS.Matrix3d = SystemCS.Matrix3d
        Dim Centre As New Point3d
        Centre.setFrom(Face)
        Centre.TransformBy(SystemCS.Matrix3d.Inverse)
        CleatCS.TranslateCS(ConstructVector3d(BoltsX, Centre.y, BoltsZ))
        CleatCS.RotateCSAroundZ(m_StrutCleatCSRotation * Math.PI / 180)
        Dim Half As Vector3d = CleatCS.ZAxis
        Half.Multiply(m_StrutCleatLength / 2)
        Dim CleatEnd As Point3d = CleatCS.Origin
        CleatEnd.Add(Half)
        Half.Multiply(-1)
        Dim CleatStart As Point3d = CleatCS.Origin
        CleatStart.Add(Half)
        Dim Cleat As StraightBeam = m_Joint.CreateStraightBeam(m_StrutCleatTypeNameText, m_StrutCleatSectionName, m_Role_Strut_Components, CleatStart, CleatEnd, CleatCS)
        Cleat.SetBeamRefAxis(m_StrutCleatRefAxis)
        Cleat.Material = m_Rule("StrutFixingMaterial").Value
        Cleat.Coating = m_Rule("StrutFixingCoating").Value
        Cleat.Denotation = m_Rule("StrutFixingName").Value
        Cleat.ItemNumber = m_Rule("StrutFixingCommodity").Value
        m_Rule.ResultObjects.Add(Cleat)

        Dim StrutWeld As Weld = m_Joint.CreateWeld(m_Role_Weld, m_Rule("UpperWeldTypeStrut").Value, m_Rule("UpperWeldSizeStrut").Value, Face, CleatCS)
        StrutWeld.ChangeSeamType(eWeldSeam.UPPER, m_Rule("UpperWeldTypeStrut").Value, m_Rule("UpperWeldSurfaceShapeStrut").Value, m_Rule("UpperWeldPreparationStrut").Value, m_Rule("UpperWeldSizeStrut").Value, m_Rule("LowerWeldDistanceFromUpperStrut").Value)
        StrutWeld.ChangeSeamType(eWeldSeam.LOWER, m_Rule("LowerWeldTypeStrut").Value, m_Rule("LowerWeldSurfaceShapeStrut").Value, m_Rule("LowerWeldPreparationStrut").Value, m_Rule("LowerWeldSizeStrut").Value, m_Rule("LowerWeldDistanceFromUpperStrut").Value)
        StrutWeld.ChangeWeldInfos(m_Rule("WeldSingleLengthStrut").Value, m_Rule("WeldContinuousStrut").Value, m_Rule("WeldTextStrut").Value)
        Dim WeldedParts As AstObjectsArr = m_Joint.CreateObjectsArray
        WeldedParts.Add(Strut)
        WeldedParts.Add(Cleat)
        StrutWeld.Connect(WeldedParts, If(m_Rule("WeldLocationStrut").Value = "Shop", eAssembleLocation.SHOP_, eAssembleLocation.SITE_))
        m_Rule.ResultObjects.Add(StrutWeld)
        Return Cleat
    End Function

    ''' <summary>
    ''' A coordinate system in Member's centre plane at local X and Z of SystemCS, turned so that
    ''' its Z axis, the axis of bolts and holes, runs through the member along SystemCS Y.
    ''' </summary>
    Friend Shared Function WebCS(ByVal SystemCS As CS3d, ByVal Member As StraightBeam, ByVal X As Double, ByVal Z As Double) As CS3d
        Dim Centre As Point3d = CrossSectionCentre(Member)
        Centre.TransformBy(SystemCS.Matrix3d.Inverse)
        Dim Result As New CS3d
        Result.Matrix3d = SystemCS.Matrix3d
        Result.TranslateCS(ConstructVector3d(X, Centre.y, Z))
        Result.RotateCSAroundX(-Math.PI / 2)
        Return Result
    End Function

    ''' <summary>
    ''' Nx by Ny holes of the bolt diameter plus 2 (the bolts' hole tolerance) in Member, Dx and Dy
    ''' apart and centred on HoleCS: square holes when HoleType is "Square", round ones otherwise.
    ''' </summary>
    Friend Shared Sub CreateHoles(ByVal Member As StraightBeam, ByVal HoleCS As CS3d, ByVal HoleType As String, ByVal Nx As Integer, ByVal Ny As Integer, ByVal Dx As Double, ByVal Dy As Double, ByVal BoltDiameter As Double, ByVal CreatedObjects As AstObjectsArr)
        If HoleType = "Square" Then
            ' The square holes start at their system's origin, so it moves to the first one.
            HoleCS.TranslateCS(ConstructVector3d(-(Nx - 1) * Dx / 2, -(Ny - 1) * Dy / 2, 0))
            For Each SquareHole As Object In ASBaseLibrary.CreateASObjects.CreateRectangularHoles(Member, HoleCS, BoltDiameter + 2, BoltDiameter + 2, Nx, Ny, Dx, Dy)
                CreatedObjects.Add(SquareHole)
            Next
        Else
            Dim RoundHoles As Hole = Member.CreateHolePattern(ConstructRole("Hole", eClassType.HoleRole), eHoleType.BOLT_, ePatternArranger.RECTANGULAR, BoltDiameter + 2, eBeamEnd.kStart, HoleCS)
            RoundHoles.SetRectangularArrangerInfo(Dx, Dy, Nx, Ny)
            CreatedObjects.Add(RoundHoles)
        End If
    End Sub
End Class
