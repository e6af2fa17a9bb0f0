' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: the parts and features a
' rule creates (bolts, holes, welds, plates, special parts, shortenings, notches). Each records its
' geometry and attributes and describes itself in one line; nothing is modelled as a solid.
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    ''' <summary>A part placed by a coordinate system.</summary>
    Public MustInherit Class PlacedObject
        Inherits AstObject

        Protected ReadOnly m_CS As New CS3d

        Protected Sub New(ByVal PartRole As Role, ByVal PartCS As CS3d)
            m_Role = PartRole
            If PartCS IsNot Nothing Then m_CS.Matrix3d = PartCS.Matrix3d
        End Sub

        Protected Function Placement() As String
            Return " at " & Fmt(m_CS.Origin)
        End Function

        Friend Shared Function Names(ByVal Objects As AstObjectsArr) As String
            Dim Result As New List(Of String)
            For Each Item As Object In Objects
                Dim Part As AstObject = TryCast(Item, AstObject)
                If Part IsNot Nothing Then Result.Add(Part.RoleName())
            Next
            Return String.Join(", ", Result)
        End Function
    End Class

    Public Class Bolt
        Inherits PlacedObject

        Private ReadOnly m_Grade, m_Type As String
        Private ReadOnly m_Dx, m_Dy, m_Diameter As Double
        Private ReadOnly m_Nx, m_Ny As Integer
        Private m_Connected As String = ""
        Private m_Location As eAssembleLocation
        Private m_Tolerance As Double

        Public Property BoltSet As String = ""
        Public Property BindingLength As Double
        Public Property BindingLengthAddition As Double

        Public Sub New(ByVal BoltRole As Role, ByVal Grade As String, ByVal BoltType As String, ByVal Dx As Double, ByVal Dy As Double, ByVal Nx As Integer, ByVal Ny As Integer, ByVal Diameter As Double, ByVal BoltCS As CS3d)
            MyBase.New(BoltRole, BoltCS)
            m_Grade = Grade
            m_Type = BoltType
            m_Dx = Dx
            m_Dy = Dy
            m_Nx = Nx
            m_Ny = Ny
            m_Diameter = Diameter
        End Sub

        Public Sub Connect(ByVal Objects As AstObjectsArr, ByVal Location As eAssembleLocation)
            m_Connected = Names(Objects)
            m_Location = Location
        End Sub

        Public Sub SetHoleTolerance(ByVal Tolerance As Double, ByVal Flag As Boolean)
            m_Tolerance = Tolerance
        End Sub

        Public Overrides Function ToString() As String
            Return "Bolts " & RoleName() & " " & m_Nx & "x" & m_Ny & " pitch " & Fmt(m_Dx) & " x " & Fmt(m_Dy) &
                " M" & Fmt(m_Diameter) & " " & m_Grade & " " & m_Type & " set " & BoltSet & " grip " & Fmt(BindingLength) &
                " + " & Fmt(BindingLengthAddition) & " hole tolerance " & Fmt(m_Tolerance) & " " & m_Location.ToString() &
                " joining " & m_Connected & Placement()
        End Function
    End Class

    ''' <summary>A pattern of holes, Nx by Ny, Dx and Dy apart, centred on its coordinate system.</summary>
    Public Class Hole
        Inherits PlacedObject

        Private ReadOnly m_Member As AstObject
        Private ReadOnly m_HoleType As eHoleType
        Private ReadOnly m_Diameter As Double
        Private m_Dx, m_Dy As Double
        Private m_Nx As Integer = 1
        Private m_Ny As Integer = 1

        Public Sub New(ByVal Member As AstObject, ByVal HoleRole As Role, ByVal HoleType As eHoleType, ByVal Diameter As Double, ByVal HoleCS As CS3d)
            MyBase.New(HoleRole, HoleCS)
            m_Member = Member
            m_HoleType = HoleType
            m_Diameter = Diameter
        End Sub

        Public Sub SetRectangularArrangerInfo(ByVal Dx As Double, ByVal Dy As Double, ByVal Nx As Integer, ByVal Ny As Integer)
            m_Dx = Dx
            m_Dy = Dy
            m_Nx = Nx
            m_Ny = Ny
        End Sub

        Public Overrides Function ToString() As String
            Return "Holes " & If(m_HoleType = eHoleType.kRectangular, "square ", "round ") & Fmt(m_Diameter) & " " &
                m_Nx & "x" & m_Ny & " pitch " & Fmt(m_Dx) & " x " & Fmt(m_Dy) & " in " & m_Member.RoleName() & Placement()
        End Function
    End Class

    Public Class Weld
        Inherits PlacedObject

        Private ReadOnly m_Seams As New List(Of String)
        Private m_Connected As String = ""
        Private m_Location As eAssembleLocation
        Private m_Infos As String = ""

        Public Sub New(ByVal WeldRole As Role, ByVal WeldType As eWeldType, ByVal Thickness As Double, ByVal WeldPoint As Point3d, ByVal WeldCS As CS3d)
            MyBase.New(WeldRole, WeldCS)
            m_CS.Origin = WeldPoint
            m_Seams.Add(WeldType.ToString() & " " & Fmt(Thickness))
        End Sub

        Public Sub Connect(ByVal Objects As AstObjectsArr, ByVal Location As eAssembleLocation)
            m_Connected = Names(Objects)
            m_Location = Location
        End Sub

        Public Sub ChangeSeamType(ByVal Seam As eWeldSeam, ByVal WeldType As eWeldType, ByVal Surface As eWeldSurface, ByVal Preparation As eWeldSeamExecType, ByVal Thickness As Double, ByVal Distance As Double)
            m_Seams.Add(Seam.ToString() & " " & WeldType.ToString() & " " & Fmt(Thickness) & " at " & Fmt(Distance))
        End Sub

        Public Sub ChangeWeldInfos(ByVal SingleLength As Double, ByVal Continuous As Integer, ByVal Text As String)
            m_Infos = " length " & Fmt(SingleLength) & If(Continuous <> 0, " continuous", "") & " " & Text
        End Sub

        Public Overrides Function ToString() As String
            Return "Weld " & RoleName() & " " & String.Join("; ", m_Seams) & m_Infos & " " & m_Location.ToString() &
                " joining " & m_Connected & Placement()
        End Function
    End Class

    Public Class Plate
        Inherits PlacedObject

        Private ReadOnly m_Width, m_Length, m_Thickness As Double

        Public Sub New(ByVal PlateRole As Role, ByVal Width As Double, ByVal Length As Double, ByVal Thickness As Double, ByVal PlateCS As CS3d)
            MyBase.New(PlateRole, PlateCS)
            m_Width = Width
            m_Length = Length
            m_Thickness = Thickness
        End Sub

        ''' <summary>
        ''' Arranger is ignored in this stub, so every pattern starts as a single hole until
        ''' SetRectangularArrangerInfo gives it a grid, and the hole is returned without being added
        ''' to the plate; the host instead lays the holes out by the arranger kind it is given.
        ''' </summary>
        Public Function CreateHolePattern(ByVal HoleRole As Role, ByVal HoleType As eHoleType, ByVal Arranger As ePatternArranger, ByVal Diameter As Double, ByVal HoleCS As CS3d) As Hole
            Return New Hole(Me, HoleRole, HoleType, Diameter, HoleCS)
        End Function

        Public Overrides Function ToString() As String
            Return "Plate " & RoleName() & " " & Fmt(m_Width) & " x " & Fmt(m_Length) & " x " & Fmt(m_Thickness) & Placement()
        End Function
    End Class

    Public Class SpecialPart
        Inherits PlacedObject

        Private ReadOnly m_BlockName As String
        Private ReadOnly m_Scale As Double

        Public Property Material As String = ""
        Public Property Coating As String = ""
        Public Property Denotation As String = ""
        Public Property ItemNumber As String = ""
        Public Property Weight As Double
        Public Property IsMainPart As Boolean
        Public Property MainPartPrefix As String = ""

        Public Sub New(ByVal PartRole As Role, ByVal Scale As Double, ByVal BlockName As String, ByVal PartCS As CS3d)
            MyBase.New(PartRole, PartCS)
            m_Scale = Scale
            m_BlockName = BlockName
        End Sub

        Public Overrides Function ToString() As String
            Return "Special part " & RoleName() & " " & m_BlockName & " scale " & Fmt(m_Scale) & " material " & Material &
                " coating " & Coating & " name " & Denotation & " item " & ItemNumber & " weight " & Fmt(Weight) &
                If(IsMainPart, " main part " & MainPartPrefix, "") & Placement()
        End Function
    End Class

    ''' <summary>A cut of a beam's end by a plane, reported where the plane meets the beam's axis.</summary>
    Public Class BeamShortening
        Inherits AstObject

        Private ReadOnly m_Beam As StraightBeam
        Private ReadOnly m_End As eBeamEnd
        Private ReadOnly m_Plane As plane

        Public Sub New(ByVal Member As StraightBeam, ByVal AtEnd As eBeamEnd, ByVal CutPlane As plane)
            m_Beam = Member
            m_Role = Member.Role
            m_End = AtEnd
            m_Plane = New plane
            m_Plane.CreateFromPointAndNormal(CutPlane.PointOnPlane, CutPlane.Normal)
        End Sub

        Public Overrides Function ToString() As String
            Dim Axis As Vector3d = m_Beam.EndPoint.Subtract(m_Beam.StartPoint)
            Dim Across As Double = Axis.DotProduct(m_Plane.Normal)
            Dim Cut As String = "parallel to the axis"
            If Math.Abs(Across) > 0.000000001 Then
                Dim T As Double = m_Plane.PointOnPlane.Subtract(m_Beam.StartPoint).DotProduct(m_Plane.Normal) / Across
                Axis.Multiply(T)
                Dim Point As Point3d = m_Beam.StartPoint
                Point.Add(Axis)
                Cut = "axis cut at " & Fmt(Point)
            End If
            Return "Shortening of " & RoleName() & " at " & If(m_End = eBeamEnd.kBeamEnd, "end", "start") & ", " & Cut
        End Function
    End Class

    ''' <summary>A notch cut into a beam's end along a closed contour.</summary>
    Public Class BeamNotch
        Inherits AstObject

        Private ReadOnly m_Beam As StraightBeam
        Private ReadOnly m_End As eBeamEnd
        Private ReadOnly m_Contour As Point3d()

        Public Sub New(ByVal Member As StraightBeam, ByVal NotchRole As Role, ByVal AtEnd As eBeamEnd, ByVal Contour As AugPolygon3d)
            m_Beam = Member
            m_Role = NotchRole
            m_End = AtEnd
            m_Contour = Contour.Vertices
        End Sub

        Public Overrides Function ToString() As String
            Dim Points As New List(Of String)
            For Each Vertex As Point3d In m_Contour
                Points.Add(Fmt(Vertex))
            Next
            Return "Notch of " & m_Beam.RoleName() & " at " & If(m_End = eBeamEnd.kBeamEnd, "end", "start") & " contour " & String.Join(" ", Points)
        End Function
    End Class
End Namespace
