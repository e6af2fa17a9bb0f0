' Builds cold-rolled diagonal braces between a bottom member and a top member, with optional
' bolting at the support rafters and an optional extra bolt on the bottom member. All state is
' shared, so Initialise must run first to store the joint and the current rule. The configuration
' properties must also be set before CreateDiagonalBrace is called, and their values persist
' between calls. CreateDiagonalBrace picks the side or sides from the current row and finds each
' brace's two end points by casting rays onto the members. It then hands them to CreateBrace,
' which checks the brace angle, creates and trims the beam and adds bolts and holes, with every
' created object going into the rule's ResultObjects.
Imports ASBaseLibrary

''' <summary>
''' The class has only shared members, so every caller works against one configuration.
''' </summary>
Friend Class ColdRolledDiagonalBraceTypeA
    ''' <summary>
    ''' Tells which side or sides of the setting-out point a row gets braces on; kBoth is chosen
    ''' only for the exact middle row.
    ''' </summary>
    Friend Enum eSideType
        kBoth = 0
        kLeft = -1
        kRight = 1
    End Enum

    Private Shared m_Joint As AstSTEELAUTOMATIONLib.Joint
    Private Shared m_TypeNameText As String
    Private Shared m_SectionName As String
    Private Shared m_NumberOfRows As Integer
    Private Shared m_StrutHolesPitchAlong As Single
    Private Shared m_BoltsDiameter As Single
    Private Shared m_RoleObject As AstSTEELAUTOMATIONLib.Role
    Private Shared m_BoltsRole As AstSTEELAUTOMATIONLib.Role
    Private Shared m_BoltsRoleStrut As AstSTEELAUTOMATIONLib.Role
    Private Shared m_MemberGaugeLine1 As Single
    Private Shared m_MemberGaugeLine2 As Single
    Private Shared m_ShortenStart As Single
    Private Shared m_ShortenEnd As Single
    Private Shared m_Offset_Z As Single
    Private Shared m_DBLocationFactor As Single
    ''' <summary>
    ''' The field is typed as the concrete rule, so its items, row and level counters, rafters and
    ''' ResultObjects can be read directly.
    ''' </summary>
    Private Shared m_ThisRule As RoofAntiSagType1
    Private Shared m_StrutBoltsDiameter As Single
    Private Shared m_MemberThickness As Single
    Private Shared m_FBCleat As AstSTEELAUTOMATIONLib.StraightBeam
    Private Shared m_IsFBCleat As Boolean

    ''' <summary>
    ''' Together with MidSettingOutOffset, this flag decides whether CreateDiagonalBrace adds the
    ''' extra bottom bolt; the sign of the offset selects the side.
    ''' </summary>
    Private Shared m_4HolesMayReqd As Boolean = False
    Private Shared m_MidSettingOutOffset As Double = 0.0

    Friend Shared Property IsFBCleat() As Boolean
        Get
            Return m_IsFBCleat
        End Get
        Set(ByVal Value As Boolean)
            m_IsFBCleat = Value
        End Set
    End Property
    Friend Shared Property FBCleat() As AstSTEELAUTOMATIONLib.StraightBeam
        Get
            Return m_FBCleat
        End Get
        Set(ByVal Value As AstSTEELAUTOMATIONLib.StraightBeam)
            m_FBCleat = Value
        End Set
    End Property
    Friend Shared Property DBLocationFactor() As Single
        Get
            Return m_DBLocationFactor
        End Get
        Set(ByVal Value As Single)
            m_DBLocationFactor = Value
        End Set
    End Property
    Friend Shared WriteOnly Property Offset_Z() As Single
        Set(ByVal Value As Single)
            m_Offset_Z = Value
        End Set
    End Property
    Friend Shared WriteOnly Property MemberGaugeLine1() As Single
        Set(ByVal Value As Single)
            m_MemberGaugeLine1 = Value
        End Set
    End Property
    Friend Shared WriteOnly Property MemberGaugeLine2() As Single
        Set(ByVal Value As Single)
            m_MemberGaugeLine2 = Value
        End Set
    End Property
    Friend Shared WriteOnly Property BoltsRole() As AstSTEELAUTOMATIONLib.Role
        Set(ByVal Value As AstSTEELAUTOMATIONLib.Role)
            m_BoltsRole = Value
        End Set
    End Property
    Friend Shared WriteOnly Property BoltsRoleStrut() As AstSTEELAUTOMATIONLib.Role
        Set(ByVal Value As AstSTEELAUTOMATIONLib.Role)
            m_BoltsRoleStrut = Value
        End Set
    End Property
    Friend Shared WriteOnly Property BoltsDiameter() As Single
        Set(ByVal Value As Single)
            m_BoltsDiameter = Value
        End Set
    End Property
    Friend Shared WriteOnly Property NumberOfRows() As Integer
        Set(ByVal Value As Integer)
            m_NumberOfRows = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutHolesPitchAlong() As Single
        Set(ByVal Value As Single)
            m_StrutHolesPitchAlong = Value
        End Set
    End Property
    Friend Shared WriteOnly Property TypeNameText() As String
        Set(ByVal Value As String)
            m_TypeNameText = Value
        End Set
    End Property
    Friend Shared WriteOnly Property SectionName() As String
        Set(ByVal Value As String)
            m_SectionName = Value
        End Set
    End Property
    Friend Shared WriteOnly Property RoleObject() As AstSTEELAUTOMATIONLib.Role
        Set(ByVal Value As AstSTEELAUTOMATIONLib.Role)
            m_RoleObject = Value
        End Set
    End Property
    Friend Shared WriteOnly Property ShortenStart() As Single
        Set(ByVal Value As Single)
            m_ShortenStart = Value
        End Set
    End Property
    Friend Shared WriteOnly Property ShortenEnd() As Single
        Set(ByVal Value As Single)
            m_ShortenEnd = Value
        End Set
    End Property
    Friend Shared Property FourHolesMayReqd() As Boolean
        Get
            Return m_4HolesMayReqd
        End Get
        Set(ByVal Value As Boolean)
            m_4HolesMayReqd = Value
        End Set
    End Property
    Friend Shared Property MidSettingOutOffset() As Double
        Get
            Return m_MidSettingOutOffset
        End Get
        Set(ByVal Value As Double)
            m_MidSettingOutOffset = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutBoltsDiameter() As Single
        Set(ByVal Value As Single)
            m_StrutBoltsDiameter = Value
        End Set
    End Property
    Friend Shared WriteOnly Property MemberThickness() As Double
        Set(ByVal Value As Double)
            m_MemberThickness = Value
        End Set
    End Property


    ''' <summary>
    ''' Must be called before CreateDiagonalBrace or CreateBoltAtDDB, since both use the stored
    ''' joint and rule. The rule is converted to RoofAntiSagType1 on assignment.
    ''' </summary>
    Friend Shared Sub Initialise(ByRef CurrentRule As ASBaseLibrary.ASRuleBase)
        m_Joint = CurrentRule.Joint
        m_ThisRule = CurrentRule

    End Sub
    Friend Shared Function CreateDiagonalBrace(ByVal SettingOut As Double, ByVal LeftSettingOut As Double, ByVal RightSettingOut As Double, ByVal SystemCS As DSCGEOMCOMLib.CS3d, ByRef BottomMember As AstSTEELAUTOMATIONLib.StraightBeam, ByRef TopMember As AstSTEELAUTOMATIONLib.StraightBeam, ByVal IsBrace As Boolean) As Boolean
        ' When the top brace is inverted and this is the level equal to NumberOfPurlins minus 2,
        ' InverseFactor becomes -1. The caller's members are then swapped through ByRef, and ray
        ' directions and diagonal offsets are flipped; the swap is undone before returning.
        Dim InverseFactor As Short
        If m_ThisRule.IsTopBraceInversed = True Then
            If m_ThisRule.LevelCount = m_ThisRule.Item("NumberOfPurlins").Value - 2 Then
                InverseFactor = -1
                Dim Temp As AstSTEELAUTOMATIONLib.StraightBeam
                Temp = BottomMember
                BottomMember = TopMember
                TopMember = Temp
            Else
                InverseFactor = 1
            End If
        Else
            InverseFactor = 1
        End If

        Dim SideType As eSideType
        ' Compares the 1-based row with the middle value (NumberOfRows + 1) / 2. With 3 rows the
        ' middle is 2, so rows 1, 2 and 3 give left, both and right. With 4 rows the middle is
        ' 2.5, so rows 1–2 are left, rows 3–4 are right, and no row gets both.
        If (m_ThisRule.RowCount + 1) < (m_NumberOfRows + 1) / 2 Then
            SideType = eSideType.kLeft
        ElseIf (m_ThisRule.RowCount + 1) > (m_NumberOfRows + 1) / 2 Then
            SideType = eSideType.kRight
        Else
            SideType = eSideType.kBoth
        End If

        Dim ShortenStart As Double
        Dim ShortenEnd As Double
        ' The start shortening is always the negated configured value, while the end shortening
        ' depends on the row below.
        ShortenStart = -m_ShortenStart

        Dim RealSettingOut As Double
        Dim DiagonalSettingOut As Double


        Dim SupportMember As Boolean
        ' The first row takes its setting-out from the left items and the last row from the right
        ' items, and both bolt to the rafter; a single-row layout takes the first branch. Middle
        ' rows use half the strut pitch, no diagonal offset, a positive end shortening and no
        ' rafter bolting.
        If (m_ThisRule.RowCount + 1) = 1 Then
            RealSettingOut = m_ThisRule.Item("SettingOutXLeft").Value
            DiagonalSettingOut = m_ThisRule.Item("SettingOutYLeft").Value * InverseFactor
            ShortenEnd = -m_ShortenEnd
            SupportMember = True
        ElseIf (m_ThisRule.RowCount + 1) = m_NumberOfRows Then
            RealSettingOut = m_ThisRule.Item("SettingOutXRight").Value
            DiagonalSettingOut = m_ThisRule.Item("SettingOutYRight").Value * InverseFactor
            ShortenEnd = -m_ShortenEnd
            SupportMember = True
        Else
            RealSettingOut = m_StrutHolesPitchAlong / 2
            DiagonalSettingOut = 0
            ShortenEnd = m_ShortenStart
            SupportMember = False
        End If

        Dim BraceCS As New DSCGEOMCOMLib.CS3d
        Dim Ptx As New DSCGEOMCOMLib.Point3d
        Dim Pt1 As New DSCGEOMCOMLib.Point3d
        Dim Vect As New DSCGEOMCOMLib.Vector3d
        Dim VectGauge As New DSCGEOMCOMLib.Vector3d
        Dim IsLeftCreated, IsRightCreated As Boolean
        ' The left brace starts half a pitch before the setting-out point along X.
        If SideType = eSideType.kLeft OrElse SideType = eSideType.kBoth Then

            BraceCS.Matrix3d = SystemCS.Matrix3d
            BraceCS.Origin = SystemCS.Origin
            BraceCS.TranslateCS(ConstructionHelpers.ConstructVector3d(SettingOut, 0, 0))
            ' A point far out along Y, at Z = MemberGaugeLine1 + MemberGaugeLine2 ×
            ' DBLocationFactor − Offset_Z, is cast back along −Y (flipped when inverted) onto the
            ' bottom member to get the start. From there, a ray along +Y onto the top member gives
            ' the end.
            Ptx.setFrom(ConstructionHelpers.ConstructPoint3d(-m_StrutHolesPitchAlong / 2, 999999 * InverseFactor, m_MemberGaugeLine1 + (m_MemberGaugeLine2 * m_DBLocationFactor) - m_Offset_Z))
            Ptx.TransformBy(BraceCS.Matrix3d)
            VectGauge.setFrom(BraceCS.YAxis)
            VectGauge.Multiply(-1 * InverseFactor)
            GeometryHelpers.IntersectionOfAxisAndBody(Ptx, VectGauge, BottomMember, Ptx, AstSTEELAUTOMATIONLib.eBodyContext.kNormalBody, True, False)
            GeometryHelpers.IntersectionOfAxisAndBody(Ptx, BraceCS.YAxis, TopMember, Pt1, AstSTEELAUTOMATIONLib.eBodyContext.kNormalBody, True, False)
            ' The end is shifted along X by the negated left setting-out less RealSettingOut and
            ' half a pitch, and by −DiagonalSettingOut along Y. For example, LeftSettingOut 100
            ' and pitch 70 on a middle row give 100 − 35 − 35 = 30, so the end moves 30 along −X.
            Vect.setFrom(ConstructionHelpers.ConstructVector3d((LeftSettingOut - RealSettingOut - m_StrutHolesPitchAlong / 2) * -1, -DiagonalSettingOut, 0))
            Vect.TransformBy(BraceCS.Matrix3d)
            Pt1.Add(Vect)
            ' The CS is rotated −90° about Y before being passed as the brace's setting-out CS.
            ' BraceCS is re-seeded from SystemCS before the right side, so neither this rotation
            ' nor any change CreateBrace makes carries over.
            BraceCS.RotateCSAroundY(-Math.PI / 2)
            ' A positive MidSettingOutOffset puts the extra bottom bolt on the left side and a
            ' negative one on the right; zero adds none.
            If IsBrace = True AndAlso m_4HolesMayReqd = True AndAlso m_MidSettingOutOffset > 0 Then
                CreateBoltAtDDB(SystemCS, BottomMember, Ptx)
            End If
            IsLeftCreated = CreateBrace(Ptx, Pt1, BraceCS, ShortenStart, ShortenEnd, m_ThisRule.Rafter1, SupportMember, InverseFactor, IsBrace)

        End If
        If SideType = eSideType.kRight OrElse SideType = eSideType.kBoth Then
            BraceCS.Matrix3d = SystemCS.Matrix3d
            BraceCS.Origin = SystemCS.Origin
            BraceCS.TranslateCS(ConstructionHelpers.ConstructVector3d(SettingOut, 0, 0))
            ' This mirrors the left side: the start is at +half pitch, and the end is offset by
            ' RightSettingOut without negation.
            Ptx.setFrom(ConstructionHelpers.ConstructPoint3d(m_StrutHolesPitchAlong / 2, 999999 * InverseFactor, m_MemberGaugeLine1 + (m_MemberGaugeLine2 * m_DBLocationFactor) - m_Offset_Z))
            Ptx.TransformBy(BraceCS.Matrix3d)
            VectGauge.setFrom(BraceCS.YAxis)
            VectGauge.Multiply(-1 * InverseFactor)
            GeometryHelpers.IntersectionOfAxisAndBody(Ptx, VectGauge, BottomMember, Ptx, AstSTEELAUTOMATIONLib.eBodyContext.kNormalBody, True, False)
            GeometryHelpers.IntersectionOfAxisAndBody(Ptx, BraceCS.YAxis, TopMember, Pt1, AstSTEELAUTOMATIONLib.eBodyContext.kNormalBody, True, False)
            Vect.setFrom(ConstructionHelpers.ConstructVector3d((RightSettingOut - RealSettingOut - m_StrutHolesPitchAlong / 2), -DiagonalSettingOut, 0))
            Vect.TransformBy(BraceCS.Matrix3d)
            Pt1.Add(Vect)
            BraceCS.RotateCSAroundY(-Math.PI / 2)
            If IsBrace = True AndAlso m_4HolesMayReqd = True AndAlso m_MidSettingOutOffset < 0 Then
                CreateBoltAtDDB(SystemCS, BottomMember, Ptx)
            End If
            IsRightCreated = CreateBrace(Ptx, Pt1, BraceCS, ShortenStart, ShortenEnd, m_ThisRule.Rafter2, SupportMember, InverseFactor, IsBrace)
        End If
        ' Restores the caller's members swapped above, since both are passed ByRef.
        If InverseFactor = -1 Then
            Dim Temp As AstSTEELAUTOMATIONLib.StraightBeam
            Temp = BottomMember
            BottomMember = TopMember
            TopMember = Temp
        End If
        ' For a cantilever or a one-sided row, one created brace is enough to return True; a
        ' two-sided row needs both.
        If m_ThisRule.Item("IsCantilever").Value = 1 OrElse SideType <> eSideType.kBoth Then
            If IsLeftCreated = True OrElse IsRightCreated = True Then
                Return True
            Else
                Return False
            End If
        Else
            If IsLeftCreated = True AndAlso IsRightCreated = True Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns False only when the angle is below the minimum and IsBrace is False. Otherwise it
    ''' returns True, either after creating the brace or, for a non-brace call at an acceptable
    ''' angle, without creating anything.
    ''' </summary>
    Private Shared Function CreateBrace(ByVal BraceStartPoint As DSCGEOMCOMLib.Point3d, ByVal BraceEndPoint As DSCGEOMCOMLib.Point3d, ByVal SettingOutCS As DSCGEOMCOMLib.CS3d, ByVal BraceEnd1Shorten As Double, ByVal BraceEnd2Shorten As Double, ByRef SupportMember As AstSTEELAUTOMATIONLib.StraightBeam, ByVal IsRafterBolting As Boolean, ByVal InverseFactor As Short, ByVal IsBrace As Boolean) As Boolean
        Dim IsOrphanCreated As Boolean = True
        Dim TypeName As String = m_TypeNameText
        Dim SectionName As String = m_SectionName
        Dim BraceVec As New DSCGEOMCOMLib.Vector3dClass
        BraceVec.setFrom(BraceEndPoint.Subtract(BraceStartPoint))
        BraceVec.Normalize()

        ' Computes the angle between the brace direction and the CS Z axis, folded into 0–90° by
        ' Abs; a dot product of 0.9 gives about 25.8°. Below MinAngleOfDiagonalBrace, a brace call
        ' is built as a cleat instead, with the type and section picked from the first six
        ' characters of the type name.
        If CSng(Math.Acos(Math.Abs(BraceVec.DotProduct(SettingOutCS.ZAxis))) * 180 / Math.PI) < m_ThisRule.Item("MinAngleOfDiagonalBrace").Value Then    ''' In case of Bracing Cleat
            If IsBrace = True Then
                IsOrphanCreated = True
                If Microsoft.VisualBasic.Left(m_TypeNameText, 6) = "Mivira" Then
                    TypeName = "Mivira Purlin Cleat"
                    SectionName = "MINELIA-Unavailable"
                Else
                    TypeName = "Jalvitix Purlin Cleat"
                    SectionName = "TELROZA-Unavailable"
                End If
            Else
                Return False
            End If

        Else
            If IsBrace = False Then
                Return True
            End If
        End If

        Dim CutVect As New DSCGEOMCOMLib.Vector3d
        Dim Brace As AstSTEELAUTOMATIONLib.StraightBeam

        ' For an inverted brace, the CS is turned 180° about Y only while the beam is created and
        ' then turned back, so the code below sees it unchanged.
        If InverseFactor = -1 Then
            SettingOutCS.RotateCSAroundY(Math.PI)
        End If
        Brace = m_Joint.CreateStraightBeam(TypeName, SectionName, m_RoleObject, BraceStartPoint, BraceEndPoint, SettingOutCS)
        If InverseFactor = -1 Then
            SettingOutCS.RotateCSAroundY(Math.PI)
        End If
        Brace.SetBeamRefAxis(AstSTEELAUTOMATIONLib.eProfRefAxis.kAxisPrincipal)
        Brace.Material = m_ThisRule.Item("DiagonalBraceMaterial").Value
        Brace.Coating = m_ThisRule.Item("DiagonalBraceCoating").Value
        Brace.ItemNumber = m_ThisRule.Item("DiagonalBraceCommodity").Value
        Dim PlaneCut As New DSCGEOMCOMLib.plane
        Dim PointCut As New DSCGEOMCOMLib.Point3d
        ' Each end gets a planar cut through the end point, moved along the brace's start X axis
        ' by the signed shortening, with that direction as the cut normal.
        PointCut.setFrom(BraceStartPoint)
        CutVect.setFrom(Brace.getSysCSStart.XAxis)
        CutVect.Normalize()
        CutVect.Multiply(BraceEnd1Shorten)
        PointCut.Add(CutVect)
        CutVect.Normalize()
        PlaneCut.CreateFromPointAndNormal(PointCut, CutVect)
        m_ThisRule.ResultObjects.Add(Brace.addBeamShortening(AstSTEELAUTOMATIONLib.eBeamEnd.kStart, PlaneCut))
        PointCut.setFrom(BraceEndPoint)
        CutVect.setFrom(Brace.getSysCSStart.XAxis)
        CutVect.Normalize()
        CutVect.Multiply(BraceEnd2Shorten)
        PointCut.Add(CutVect)
        PlaneCut.CreateFromPointAndNormal(PointCut, CutVect)
        m_ThisRule.ResultObjects.Add(Brace.addBeamShortening(AstSTEELAUTOMATIONLib.eBeamEnd.kEnd, PlaneCut))
        m_ThisRule.ResultObjects.Add(Brace)
        ' Only the first and last rows bolt here. One bolt is placed at the brace end and
        ' connected to the brace alone, with its grip extended by the rafter's profile width. A
        ' matching hole, 2 larger than the bolt diameter, is cut in the rafter at the same CS;
        ' this also rotates and moves the caller's CS.
        If IsRafterBolting = True Then
            SettingOutCS.RotateCSAroundY(Math.PI / 2)
            SettingOutCS.Origin = BraceEndPoint
            Dim BoltStart As AstSTEELAUTOMATIONLib.Bolt
            BoltStart = m_Joint.CreateBoltInfinitMid(m_BoltsRole, m_ThisRule.Item("DiagonalBraceFixingBoltsGrade").Value, m_ThisRule.Item("DiagonalBraceFixingBoltsType").Value, 0, 0, 1, 1, CDbl(m_BoltsDiameter), SettingOutCS)
            BoltStart.BoltSet = m_ThisRule.Item("DiagonalBraceFixingBoltsAssembly").Value
            BoltStart.SetHoleTolerance(2, True)
            Dim ObjArr As AstSTEELAUTOMATIONLib.AstObjectsArr
            ObjArr = m_Joint.CreateObjectsArray
            ObjArr.Add(Brace)
            BoltStart.Connect(ObjArr, AstSTEELAUTOMATIONLib.eAssembleLocation.SITE_)
            BoltStart.BindingLengthAddition = SupportMember.getProfType.getGeometricalData(AstSTEELAUTOMATIONLib.eProfCommonData.kWidth)
            m_ThisRule.ResultObjects.Add(BoltStart)
            Dim Holes As AstSTEELAUTOMATIONLib.Hole
            Holes = SupportMember.CreateHolePattern(ConstructionHelpers.ConstructRole("Hole", AstSTEELAUTOMATIONLib.eClassType.kClassDefaultType, False), AstSTEELAUTOMATIONLib.eHoleType.kRectangular, AstSTEELAUTOMATIONLib.ePatternArranger.kRectangular, m_BoltsDiameter + 2, AstSTEELAUTOMATIONLib.eBeamEnd.kStart, SettingOutCS)
            Holes.SetRectangularArrangerInfo(0, 0, 1, 1)
            m_ThisRule.ResultObjects.Add(Holes)

        End If
        Return IsOrphanCreated
    End Function
    ''' <summary>
    ''' Adds the bottom-member bolt at the brace start point, using BoltCS's orientation, lifted by
    ''' Offset_Z and turned −90° about X. The strut pitch and the absolute mid offset are passed as
    ''' spacings.
    ''' </summary>
    Friend Shared Sub CreateBoltAtDDB(ByVal BoltCS As DSCGEOMCOMLib.CS3d, ByRef BottomMember As AstSTEELAUTOMATIONLib.StraightBeam, ByVal BraceStPt As DSCGEOMCOMLib.Point3d)
        Dim BottomBoltCS As New DSCGEOMCOMLib.CS3d
        BottomBoltCS.Matrix3d = BoltCS.Matrix3d

        Dim BoltOriginPt As New DSCGEOMCOMLib.Point3d
        BoltOriginPt.setFrom(BraceStPt)
        BottomBoltCS.Origin = BoltOriginPt
        BottomBoltCS.TranslateCS(ConstructionHelpers.ConstructVector3d(0, 0, m_Offset_Z))
        BottomBoltCS.RotateCSAroundX(-Math.PI / 2)

        Dim BottomBolt As AstSTEELAUTOMATIONLib.Bolt
        Dim FBBoltRoleName As String = ""
        If m_IsFBCleat = True Then
            FBBoltRoleName = m_ThisRule.Item("StrutBoltsModelRoleName").Value + "#8"
        Else
            FBBoltRoleName = m_ThisRule.Item("StrutBoltsModelRoleName").Value + "#8"
        End If

        ' The bolt connects the bottom member on site, and also the FB cleat, added first, when
        ' IsFBCleat is set.
        BottomBolt = m_Joint.CreateBoltInfinitMid(ConstructionHelpers.ConstructRole(FBBoltRoleName, AstSTEELAUTOMATIONLib.eClassType.kAstBolt, True), m_ThisRule.Item("StrutBoltsGrade").Value, m_ThisRule.Item("StrutBoltsType").Value, m_StrutHolesPitchAlong, Math.Abs(m_MidSettingOutOffset), 1, 1, CDbl(m_StrutBoltsDiameter), BottomBoltCS)
        Dim ObjArr As AstSTEELAUTOMATIONLib.AstObjectsArr
        ObjArr = m_Joint.CreateObjectsArray
        If m_IsFBCleat = True Then
            ObjArr.Add(m_FBCleat)
        End If
        ObjArr.Add(BottomMember)
        BottomBolt.BoltSet = m_ThisRule.Item("StrutBoltsAssembly").Value
        BottomBolt.SetHoleTolerance(2, True)
        BottomBolt.Connect(ObjArr, AstSTEELAUTOMATIONLib.eAssembleLocation.SITE_)
        ' With a cleat, 6 plus the member thickness is added to the computed grip; without one, it
        ' sets the grip outright, so a thickness of 2 gives 8.
        If m_IsFBCleat = True Then
            BottomBolt.BindingLengthAddition = 6 + m_MemberThickness
        Else
            BottomBolt.BindingLength = 6 + m_MemberThickness
        End If
        m_ThisRule.ResultObjects.Add(BottomBolt)
    End Sub
End Class
