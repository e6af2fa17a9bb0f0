Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib
Imports ASBaseLibrary.ConstructionHelpers

''' <summary>
''' The sag bars of the roof rule's SB strut type: at each restraint row a bar from a purlin to the
''' next one, hooked into holes in the purlin webs. All state is Shared, so only one rule is
''' configured at a time. Initialise and the setters must run before CreateSagBars.
''' </summary>
Friend Class ColdRolledStrutTypeB

    Private Shared m_Rule As ASBaseLibrary.ASRuleBase
    Private Shared m_Joint As Joint
    Private Shared m_MemberGuageLine1 As Double
    Private Shared m_MemberGuageLine2 As Double
    Private Shared m_NumberOfMembers As Integer
    Private Shared m_StrutSectionName As String
    Private Shared m_StrutTypeNameText As String
    Private Shared m_StrutSectionNameHD As String
    Private Shared m_StrutCSRotation As Single
    Private Shared m_StrutOffset As Single
    Private Shared m_StrutRailHoleType As String
    Private Shared m_StrutNumHoleOnRail_X As Integer
    Private Shared m_StrutNumHoleOnRail_Y As Integer
    Private Shared m_StrutHolesPitchAlong As Single
    Private Shared m_StrutPointRefFactor As Single
    Private Shared m_StrutBoltsDiameter As Single
    Private Shared m_Role_Struts As Role
    ''' <summary>
    ''' -1 puts the sag bars of a level half a hole pitch to -X of the row, 1 to +X.
    ''' </summary>
    Private Shared m_SagBarsStaggerPosition As Short
    ''' <summary>
    ''' The roof multiplies the stagger by this from one level to the next: 1 keeps the side, -1
    ''' alternates it. It is read before any table row sets it, so it starts at 1.
    ''' </summary>
    Private Shared m_StaggerPositionFactor As Short = 1
    Private Shared m_DiagonalBraceOffset As Single

    Friend Shared WriteOnly Property MemberThickness() As Double
        Set(ByVal Value As Double)
            ' Sag bars hook into their holes with no bolts, so no grip needs the thickness.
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
    ''' <summary>
    ''' The bar into the last purlin also makes that purlin's holes, as no bar leaves it.
    ''' </summary>
    Friend Shared WriteOnly Property NumberOfMembers() As Integer
        Set(ByVal Value As Integer)
            m_NumberOfMembers = Value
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
    ''' <summary>
    ''' The heavy-duty bar, used in a braced bay.
    ''' </summary>
    Friend Shared WriteOnly Property StrutSectionNameHD() As String
        Set(ByVal Value As String)
            m_StrutSectionNameHD = Value
        End Set
    End Property
    ''' <summary>
    ''' Roll of the bar about its own axis, in degrees.
    ''' </summary>
    Friend Shared WriteOnly Property StrutCSRotation() As Single
        Set(ByVal Value As Single)
            m_StrutCSRotation = Value
        End Set
    End Property
    Friend Shared WriteOnly Property StrutOffset() As Single
        Set(ByVal Value As Single)
            m_StrutOffset = Value
        End Set
    End Property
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
    Friend Shared WriteOnly Property StrutHolesPitchAlong() As Single
        Set(ByVal Value As Single)
            m_StrutHolesPitchAlong = Value
        End Set
    End Property
    ''' <summary>
    ''' The bar height measured from the middle between the purlin's two gauge lines, as a
    ''' fraction of their distance: 0.5 is the second gauge line. The eaves tie of a sag-bar roof
    ''' takes the same factor, so it continues the bar line.
    ''' </summary>
    Friend Shared WriteOnly Property StrutPointRefFactor() As Single
        Set(ByVal Value As Single)
            m_StrutPointRefFactor = Value
        End Set
    End Property
    ''' <summary>
    ''' The purlin holes are this plus 2.
    ''' </summary>
    Friend Shared WriteOnly Property StrutBoltsDiameter() As Single
        Set(ByVal Value As Single)
            m_StrutBoltsDiameter = Value
        End Set
    End Property
    Friend Shared WriteOnly Property Role_Struts() As Role
        Set(ByVal Value As Role)
            m_Role_Struts = Value
        End Set
    End Property
    Friend Shared Property SagBarsStaggerPosition() As Short
        Get
            Return m_SagBarsStaggerPosition
        End Get
        Set(ByVal Value As Short)
            m_SagBarsStaggerPosition = Value
        End Set
    End Property
    Friend Shared Property StaggerPositionFactor() As Short
        Get
            Return m_StaggerPositionFactor
        End Get
        Set(ByVal Value As Short)
            m_StaggerPositionFactor = Value
        End Set
    End Property
    ''' <summary>
    ''' How far the roof moves the braces and struts of a sag-bar roof off the bar line; only the
    ''' roof reads it.
    ''' </summary>
    Friend Shared Property DiagonalBraceOffset() As Single
        Get
            Return m_DiagonalBraceOffset
        End Get
        Set(ByVal Value As Single)
            m_DiagonalBraceOffset = Value
        End Set
    End Property

    ''' <summary>
    ''' This must run before CreateSagBars, which reads the rule's SagBar values.
    ''' </summary>
    Friend Shared Sub Initialise(ByRef CurrentRule As ASBaseLibrary.ASRuleBase)
        m_Rule = CurrentRule
        m_Joint = CurrentRule.Joint
    End Sub

    ''' <summary>
    ''' Makes Member's sag-bar holes half a hole pitch to the stagger side of StrutDist and, when
    ''' there is a next purlin, the bar from Member's centre plane to NextMember's, heavy-duty in a
    ''' braced bay. The bar ends on the next purlin's side of the next level, the stagger times
    ''' StaggerPositionFactor, where that purlin's own holes are, so alternating sides give a
    ''' zig-zag line. Both bar ends get the hooked end detail. Everything goes to ResultObjects.
    ''' </summary>
    Friend Shared Sub CreateSagBars(ByVal StrutDist As Double, ByVal Member As StraightBeam, ByVal NextMember As StraightBeam, ByVal CS As CS3d, ByRef ResultObjects As AstObjectsArr, ByVal LevelIndex As Integer, ByVal IsBraceLevel As Boolean)
        Dim BarZ As Double = m_MemberGuageLine1 + m_MemberGuageLine2 * (0.5 + m_StrutPointRefFactor) - m_StrutOffset
        Dim StartCS As CS3d = ColdRolledStrutTypeA.WebCS(CS, Member, StrutDist + m_SagBarsStaggerPosition * m_StrutHolesPitchAlong / 2, BarZ)
        If NextMember IsNot Nothing Then
            Dim EndCS As CS3d = ColdRolledStrutTypeA.WebCS(CS, NextMember, StrutDist + m_SagBarsStaggerPosition * m_StaggerPositionFactor * m_StrutHolesPitchAlong / 2, BarZ)
            Dim BarCS As New CS3d
            BarCS.Matrix3d = CS.Matrix3d
            BarCS.RotateCSAroundY(m_StrutCSRotation * Math.PI / 180)
            Dim SagBar As StraightBeam = m_Joint.CreateStraightBeam(m_StrutTypeNameText, If(IsBraceLevel, m_StrutSectionNameHD, m_StrutSectionName), m_Role_Struts, StartCS.Origin, EndCS.Origin, BarCS)
            SagBar.Material = m_Rule("SagBarMaterial").Value
            SagBar.Coating = m_Rule("SagBarCoating").Value
            SagBar.Denotation = m_Rule("SagBarName").Value
            SagBar.ItemNumber = m_Rule("SagBarCommodity").Value
            SagBar.IsMainPart = True
            SagBar.MainPartPrefix = m_Rule("SagBarPrefix").Value
            ResultObjects.Add(SagBar)
            Common.CreateSagBagBarEndDetail(SagBar, BeamEnd.BeamStart, ResultObjects)
            Common.CreateSagBagBarEndDetail(SagBar, BeamEnd.kBeamEnd, ResultObjects)
            If LevelIndex = m_NumberOfMembers - 2 Then CreateHoles(NextMember, EndCS, ResultObjects)
        End If
        CreateHoles(Member, StartCS, ResultObjects)
    End Sub

    Private Shared Sub CreateHoles(ByVal Purlin As StraightBeam, ByVal HoleCS As CS3d, ByVal ResultObjects As AstObjectsArr)
        ColdRolledStrutTypeA.CreateHoles(Purlin, HoleCS, m_StrutRailHoleType, m_StrutNumHoleOnRail_X, m_StrutNumHoleOnRail_Y, m_StrutHolesPitchAlong, m_MemberGuageLine2, m_StrutBoltsDiameter, ResultObjects)
    End Sub
End Class
