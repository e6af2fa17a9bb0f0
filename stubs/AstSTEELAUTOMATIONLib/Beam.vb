' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: beams. A beam is its
' profile, its start and end points on the system line and its orientation; its coordinate
' systems, reference axes and body are computed from them. Features added to a beam (shortenings,
' notches, hole patterns) record the beam they belong to. The host's solid modelling is not
' rebuilt.
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    Public MustInherit Class Beam
        Inherits AstObject
    End Class

    Public Class StraightBeam
        Inherits Beam
        Implements IStraightBeam

        Private Shared s_LastId As Integer
        Private ReadOnly m_Id As Integer
        Private ReadOnly m_Profile As ProfType
        Private ReadOnly m_Start As New Point3d
        Private ReadOnly m_End As New Point3d
        Private ReadOnly m_YAxis As New Vector3d
        Private ReadOnly m_ZAxis As New Vector3d
        Private m_RefAxis As eProfRefAxis = eProfRefAxis.kAxisPrincipal

        Public Property Material As String = ""
        Public Property Coating As String = ""
        Public Property Denotation As String = ""
        Public Property ItemNumber As String = ""
        Public Property IsMainPart As Boolean
        Public Property MainPartPrefix As String = ""
        ''' <summary>Whether the profile is placed mirrored, its flanges to the other side.</summary>
        Public Property Mirrored As Boolean
        ''' <summary>How far the physical beam runs past its start and end points.</summary>
        Public Property StartLengthOffset As Double
        Public Property EndLengthOffset As Double

        ''' <summary>
        ''' A beam whose Z axis (the profile depth) is the given direction turned square to the axis.
        ''' When that direction runs along the axis, the Y direction decides instead.
        ''' </summary>
        Public Sub New(ByVal Profile As ProfType, ByVal BeamRole As Role, ByVal StartPoint As Point3d, ByVal EndPoint As Point3d, ByVal ZDirection As Vector3d, ByVal YDirection As Vector3d)
            s_LastId += 1
            m_Id = s_LastId
            m_Profile = Profile
            m_Role = BeamRole
            m_Start.setFrom(StartPoint)
            m_End.setFrom(EndPoint)
            Dim XAxis As Vector3d = m_End.Subtract(m_Start)
            XAxis.Normalize()
            Dim ZAxis As Vector3d = SquareTo(ZDirection, XAxis)
            If ZAxis Is Nothing Then
                Dim YAxis As Vector3d = SquareTo(YDirection, XAxis)
                ZAxis = XAxis.CrossProduct(YAxis)
            End If
            m_ZAxis.setFrom(ZAxis)
            m_YAxis.setFrom(ZAxis.CrossProduct(XAxis))
        End Sub

        ''' <summary>
        ''' A beam as the model places it: the depth upwards (or along world X for a vertical
        ''' beam), turned by Roll radians about the beam's axis.
        ''' </summary>
        Public Shared Function Place(ByVal Profile As ProfType, ByVal StartPoint As Point3d, ByVal EndPoint As Point3d, ByVal Roll As Double) As StraightBeam
            Dim Up As New Vector3d
            Up.Create(0, 0, 1)
            Dim Across As New Vector3d
            Across.Create(1, 0, 0)
            Dim Member As New StraightBeam(Profile, Nothing, StartPoint, EndPoint, Up, Across)
            Dim Axes As CS3d = Member.getSysCSStart()
            Axes.RotateCSAroundX(Roll)
            Member.m_YAxis.setFrom(Axes.YAxis)
            Member.m_ZAxis.setFrom(Axes.ZAxis)
            Return Member
        End Function

        Private Shared Function SquareTo(ByVal Direction As Vector3d, ByVal Axis As Vector3d) As Vector3d
            If Direction Is Nothing Then Return Nothing
            Dim Result As New Vector3d
            Result.setFrom(Direction)
            Dim Along As New Vector3d
            Along.setFrom(Axis)
            Along.Multiply(Direction.DotProduct(Axis))
            Along.Multiply(-1)
            Result = Result.Add(Along)
            If Result.Length < 0.000001 Then Return Nothing
            Result.Normalize()
            Return Result
        End Function

        Public ReadOnly Property Id As Integer
            Get
                Return m_Id
            End Get
        End Property

        Public Function getProfType() As IProfType
            Return m_Profile
        End Function

        Public ReadOnly Property StartPoint As Point3d
            Get
                Return Copy(m_Start)
            End Get
        End Property

        Public ReadOnly Property EndPoint As Point3d
            Get
                Return Copy(m_End)
            End Get
        End Property

        Private Shared Function Copy(ByVal Point As Point3d) As Point3d
            Dim Result As New Point3d
            Result.setFrom(Point)
            Return Result
        End Function

        Private Function XAxis() As Vector3d
            Dim Result As Vector3d = m_End.Subtract(m_Start)
            Result.Normalize()
            Return Result
        End Function

        Public ReadOnly Property Length As Double
            Get
                Return m_Start.DistanceTo(m_End)
            End Get
        End Property

        ''' <summary>A new coordinate system with the beam's axes at the given point.</summary>
        Private Function SystemAt(ByVal Origin As Point3d) As CS3d
            Dim Result As New CS3d
            Result.XAxis = XAxis()
            Result.YAxis = m_YAxis
            Result.ZAxis = m_ZAxis
            Result.Origin = Origin
            Return Result
        End Function

        Public Function getSysCSStart() As CS3d
            Return SystemAt(m_Start)
        End Function

        Public Function getSysCSEnd() As CS3d
            Return SystemAt(m_End)
        End Function

        Public Function getSysCSMid() As CS3d
            Dim Middle As Point3d = Copy(m_Start)
            Dim Half As Vector3d = m_End.Subtract(m_Start)
            Half.Multiply(0.5)
            Middle.Add(Half)
            Return SystemAt(Middle)
        End Function

        Public ReadOnly Property cs As CS3d
            Get
                Return getSysCSStart()
            End Get
        End Property

        ''' <summary>The coordinate system at the physical start, StartLengthOffset before the start point.</summary>
        Public ReadOnly Property PhysicalCSStart As CS3d
            Get
                Dim Origin As Point3d = Copy(m_Start)
                Dim Back As Vector3d = XAxis()
                Back.Multiply(-StartLengthOffset)
                Origin.Add(Back)
                Return SystemAt(Origin)
            End Get
        End Property

        ''' <summary>
        ''' The offset of a reference point of the section from the section centre, in the beam's
        ''' own Y and Z: the points 0 to 8 of the bounding box, row by row from the upper left. A
        ''' mirrored profile has its left on the other side.
        ''' </summary>
        Private Sub Offset(ByVal RefAxis As eProfRefAxis, ByRef OffsetY As Double, ByRef OffsetZ As Double)
            If RefAxis = eProfRefAxis.kSysSys Then RefAxis = m_RefAxis
            Dim Index As Integer = RefAxis
            OffsetY = ((Index Mod 3) - 1) * m_Profile.Width / 2 * If(Mirrored, -1, 1)
            OffsetZ = (1 - (Index \ 3)) * m_Profile.Depth / 2
        End Sub

        ''' <summary>
        ''' The point of the given reference axis at the beam's start; Direction gets the whole
        ''' start-to-end vector.
        ''' </summary>
        Public Function BeamRefAxis(ByVal RefAxis As eProfRefAxis, ByRef Direction As Vector3d) As Point3d Implements IStraightBeam.BeamRefAxis
            Dim Run As Vector3d = m_End.Subtract(m_Start)
            If Direction Is Nothing Then Direction = New Vector3d
            Direction.setFrom(Run)
            Return SectionPoint(RefAxis, m_Start)
        End Function

        ''' <summary>The reference point of the section through the given point of the system line.</summary>
        Friend Function SectionPoint(ByVal RefAxis As eProfRefAxis, ByVal SystemPoint As Point3d) As Point3d
            Dim Y, Z, SystemY, SystemZ As Double
            Offset(RefAxis, Y, Z)
            Offset(m_RefAxis, SystemY, SystemZ)
            Dim Result As Point3d = Copy(SystemPoint)
            Dim Shift As New Vector3d
            Shift.setFrom(m_YAxis)
            Shift.Multiply(Y - SystemY)
            Result.Add(Shift)
            Shift.setFrom(m_ZAxis)
            Shift.Multiply(Z - SystemZ)
            Result.Add(Shift)
            Return Result
        End Function

        ''' <summary>The section centre at the start or the end of the beam.</summary>
        Friend Function CentreAt(ByVal BeamEnd As eBeamEnd) As Point3d
            Return SectionPoint(eProfRefAxis.kAxisPrincipal, If(BeamEnd = eBeamEnd.kBeamEnd, m_End, m_Start))
        End Function

        ''' <summary>The system line now runs through the given reference point of the section.</summary>
        Public Sub SetBeamRefAxis(ByVal RefAxis As eProfRefAxis)
            m_RefAxis = RefAxis
        End Sub

        ''' <summary>
        ''' Where the infinite line meets the beam's body (its section's bounding box swept from
        ''' the physical start to the physical end): the hit nearest to Point, or Nothing.
        ''' </summary>
        Friend Function HitBody(ByVal Point As Point3d, ByVal Direction As Vector3d) As Point3d
            Dim Local As CS3d = SystemAt(CentreAt(eBeamEnd.kBeamStart))
            Dim ToLocal As Matrix3d = Local.Matrix3d.Inverse
            Dim P As New Point3d
            P.setFrom(Point)
            P.TransformBy(ToLocal)
            Dim D As New Vector3d
            D.setFrom(Direction)
            D.TransformBy(ToLocal)
            Dim Low() As Double = {-StartLengthOffset, -m_Profile.Width / 2, -m_Profile.Depth / 2}
            Dim High() As Double = {Length + EndLengthOffset, m_Profile.Width / 2, m_Profile.Depth / 2}
            Dim Origin() As Double = {P.x, P.y, P.z}
            Dim Along() As Double = {D.x, D.y, D.z}
            Dim Enter As Double = Double.NegativeInfinity
            Dim Leave As Double = Double.PositiveInfinity
            For Axis As Integer = 0 To 2
                If Math.Abs(Along(Axis)) < 0.000000001 Then
                    If Origin(Axis) < Low(Axis) OrElse Origin(Axis) > High(Axis) Then Return Nothing
                Else
                    Dim T1 As Double = (Low(Axis) - Origin(Axis)) / Along(Axis)
                    Dim T2 As Double = (High(Axis) - Origin(Axis)) / Along(Axis)
                    Enter = Math.Max(Enter, Math.Min(T1, T2))
                    Leave = Math.Min(Leave, Math.Max(T1, T2))
                End If
            Next
            If Enter > Leave Then Return Nothing
            Dim T As Double = If(Math.Abs(Enter) <= Math.Abs(Leave), Enter, Leave)
            Dim Hit As Point3d = Copy(Point)
            Dim Step3d As New Vector3d
            Step3d.setFrom(Direction)
            Step3d.Multiply(T)
            Hit.Add(Step3d)
            Return Hit
        End Function

        ''' <summary>
        ''' The end of Other nearer to this beam, and a coordinate system on this beam's axis
        ''' opposite that end whose Z points from this beam's axis towards it.
        ''' </summary>
        Public Function GetOuterCS(ByVal Other As StraightBeam, ByRef OtherEnd As BeamEnd) As CS3d
            OtherEnd = If(DistanceToAxis(Other.m_End) < DistanceToAxis(Other.m_Start), BeamEnd.kBeamEnd, BeamEnd.BeamStart)
            Dim Near As Point3d = If(OtherEnd = BeamEnd.kBeamEnd, Other.m_End, Other.m_Start)
            Dim Foot As Point3d = FootOnAxis(Near)
            Dim Result As CS3d = SystemAt(Foot)
            Dim Outward As Vector3d = Near.Subtract(Foot)
            If Outward.Length > 0.000001 Then
                Outward.Normalize()
                Result.ZAxis = Outward
                Result.YAxis = Outward.CrossProduct(XAxis())
            End If
            Return Result
        End Function

        ''' <summary>
        ''' The mitre between this beam and Other where their axes meet: the end of this beam at
        ''' the joint, and a coordinate system at the joint whose Z is the normal of the plane
        ''' that halves the angle between the two beams, pointing towards this beam.
        ''' </summary>
        Public Function GetMiterCS(ByVal Other As StraightBeam, ByRef ThisEnd As BeamEnd) As CS3d
            Dim Joint As Point3d = ClosestPointTo(Other)
            ThisEnd = If(Joint.DistanceTo(m_End) < Joint.DistanceTo(m_Start), BeamEnd.kBeamEnd, BeamEnd.BeamStart)
            Dim Away As Vector3d = XAxis()
            If ThisEnd = BeamEnd.kBeamEnd Then Away.Multiply(-1)
            Dim OtherAway As Vector3d = Other.XAxis()
            If Joint.DistanceTo(Other.m_End) < Joint.DistanceTo(Other.m_Start) Then OtherAway.Multiply(-1)
            OtherAway.Multiply(-1)
            Dim Normal As Vector3d = Away.Add(OtherAway)
            Normal.Normalize()
            Dim Result As CS3d = SystemAt(Joint)
            Dim Side As Vector3d = Normal.CrossProduct(Away)
            If Side.Length > 0.000001 Then
                Side.Normalize()
                Result.ZAxis = Normal
                Result.YAxis = Side
                Result.XAxis = Side.CrossProduct(Normal)
            End If
            Return Result
        End Function

        Private Function FootOnAxis(ByVal Point As Point3d) As Point3d
            Dim Axis As Vector3d = XAxis()
            Axis.Multiply(Point.Subtract(m_Start).DotProduct(Axis))
            Dim Result As Point3d = Copy(m_Start)
            Result.Add(Axis)
            Return Result
        End Function

        Private Function DistanceToAxis(ByVal Point As Point3d) As Double
            Return Point.DistanceTo(FootOnAxis(Point))
        End Function

        ''' <summary>The point of this beam's axis nearest to Other's axis.</summary>
        Private Function ClosestPointTo(ByVal Other As StraightBeam) As Point3d
            Dim U As Vector3d = XAxis()
            Dim V As Vector3d = Other.XAxis()
            Dim W As Vector3d = m_Start.Subtract(Other.m_Start)
            Dim B As Double = U.DotProduct(V)
            Dim Denominator As Double = 1 - B * B
            Dim T As Double = 0
            If Denominator > 0.000000001 Then T = (B * V.DotProduct(W) - U.DotProduct(W)) / Denominator
            U.Multiply(T)
            Dim Result As Point3d = Copy(m_Start)
            Result.Add(U)
            Return Result
        End Function

        Public Function addBeamShortening(ByVal AtEnd As eBeamEnd, ByVal CutPlane As plane) As BeamShortening
            Return New BeamShortening(Me, AtEnd, CutPlane)
        End Function

        Public Function addBeamMultiContourNotch(ByVal NotchRole As Role, ByVal AtEnd As eBeamEnd, ByVal Contour As AugPolygon3d) As BeamNotch
            Return New BeamNotch(Me, NotchRole, AtEnd, Contour)
        End Function

        Public Function CreateHolePattern(ByVal HoleRole As Role, ByVal HoleType As eHoleType, ByVal Arranger As ePatternArranger, ByVal Diameter As Double, ByVal AtEnd As eBeamEnd, ByVal HoleCS As CS3d) As Hole
            Return New Hole(Me, HoleRole, HoleType, Diameter, HoleCS)
        End Function

        Public Overrides Function RoleName() As String
            If m_Role Is Nothing Then Return m_Profile.RunName & "#" & m_Id
            Return MyBase.RoleName()
        End Function

        Public Overrides Function ToString() As String
            Return "Beam " & RoleName() & " " & m_Profile.SectionClass & " " & m_Profile.SectionName &
                " material " & Material & " coating " & Coating & " name " & Denotation & " item " & ItemNumber &
                If(IsMainPart, " main part " & MainPartPrefix, "") & " from " & Fmt(m_Start) & " to " & Fmt(m_End)
        End Function
    End Class
End Namespace
