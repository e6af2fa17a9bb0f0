''' <summary>
''' Runs the roof and side-rail rules as the host does: members 1800 apart between two supports
''' 4000 (roof) or 4500 (wall) apart along world X, the values the host sets, Query, CreateObjects.
''' </summary>
Public Class RuleRunTests

    Private Shared Function Member(ByVal Section As String, ByVal Depth As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double, Optional ByVal Roll As Double = 0) As StraightBeam
        Dim Profile As New ProfType With {.SectionClass = If(Section.StartsWith("Z"), "Mivira Zeta Sections", "Mivira C Section"), .SectionName = Section, .Key = Section, .Depth = Depth, .Width = 80}
        Return StraightBeam.Place(Profile, ConstructionHelpers.ConstructPoint3d(X1, Y1, Z1), ConstructionHelpers.ConstructPoint3d(X2, Y2, Z2), Roll)
    End Function

    Private Shared Function Place(ByVal Rule As ASRuleBase, ByVal ParamArray Inputs() As StraightBeam) As Joint
        Dim Joint As New Joint With {.Rule = Rule}
        For Each Input As StraightBeam In Inputs
            Joint.InputObjects.Add(Input)
        Next
        Rule.Query(New AstUI)
        Return Joint
    End Function

    ''' <summary>Two rafters, an eaves beam and three purlins of the given section, at mid span.</summary>
    Private Shared Function Roof(ByVal Purlin As String, ByVal Condition As String, ByVal Valley As Integer, ByVal Cladding As String) As Joint
        Dim Rule As New MiviraRoofAntiSag
        For Each Value In {("NumberOfRafters", 2), ("NumberOfEavesBeams", 1), ("NumberOfPurlins", 3), ("ValleyCondition", Valley)}
            Rule(Value.Item1).Value = Value.Item2
        Next
        Rule("RoofSystemType").Value = "MidSpan"
        Rule("RoofCondition").Value = Condition
        Rule("CladdingType").Value = Cladding
        Return Place(Rule, Member("C300", 300, 0, -2000, -235, 0, 5000, -235), Member("C300", 300, 4000, -2000, -235, 4000, 5000, -235),
                     Member("C20017", 200, -300, -1500, 0, 4300, -1500, 0),
                     Member(Purlin, 170, -300, 0, 0, 4300, 0, 0), Member(Purlin, 170, -300, 1800, 0, 4300, 1800, 0), Member(Purlin, 170, -300, 3600, 0, 4300, 3600, 0))
    End Function

    ''' <summary>
    ''' Two columns and Rails rails of the given section 1800 apart, given bottom-up or top-down,
    ''' struts at thirds, braces at the chosen levels, created with any message box closed and
    ''' noted with the joint's messages.
    ''' </summary>
    Private Shared Function SideRail(ByVal Rail As String, ByVal Rails As Integer, ByVal Chosen As String, Optional ByVal Gap As Integer = 1800, Optional ByVal Span As Integer = 4500, Optional ByVal TopDown As Boolean = False) As Joint
        Dim Rule As New MiviraSideRail
        Rule("StrutSystemType").Value = "ThirdSpan"
        Rule("DiagonalBraceRailLevels").Value = Chosen
        Dim Joint As Joint = Place(Rule, {Member("C300", 200, 0, 185, 0, 0, 185, 2000 * Rails), Member("C300", 200, Span, 185, 0, Span, 185, 2000 * Rails)}.Concat(
                                   Enumerable.Range(0, Rails).Select(Function(I) If(TopDown, Rails - 1 - I, I)).Select(Function(Level) Member(Rail, CInt(Rail.Substring(1, 3)), -300, 0, 1000 + Gap * Level, Span + 300, 0, 1000 + Gap * Level, Math.PI / 2))).ToArray())
        Using Watcher As New Host.DialogWatcher(New Queue(Of String))
            Rule.CreateObjects()
            Joint.Messages.AddRange(Watcher.Shown)
        End Using
        Return Joint
    End Function

    Private Shared Function Parts(ByVal Joint As Joint, ByVal Role As String) As IEnumerable(Of StraightBeam)
        Return Joint.CreatedObjects.OfType(Of StraightBeam)().Where(Function(Part) Part.Role.Name.StartsWith(Role))
    End Function

    ''' <summary>The levels, the digit after Role, of the parts whose role names start with Role.</summary>
    Private Shared Function Levels(ByVal Joint As Joint, ByVal Role As String) As String
        Return String.Concat(Parts(Joint, Role).Select(Function(Part) Part.Role.Name(Role.Length)).Distinct().OrderBy(Function(Level) Level))
    End Function

    <Theory>
    <InlineData("Standard", 0, "Restrained", "VS", "0", "01", "")>
    <InlineData("Standard", 0, "NonRestrained", "RS", "01", "01", "")>
    <InlineData("MonoPitch", 1, "Restrained", "SB", "1", "1", "MINELIA SB12 MINELIA SBHD12")>
    Public Sub RoofRestrainsTheMidSpanRowAsTheStandardAsks(ByVal Condition As String, ByVal Valley As Integer, ByVal Cladding As String, ByVal StrutType As String, ByVal BraceLevels As String, ByVal StrutLevels As String, ByVal SagBars As String)
        Dim Joint As Joint = Roof("Z17016", Condition, Valley, Cladding)
        Joint.Rule.CreateObjects()
        Assert.Equal(StrutType, Joint.Rule("StrutType").Value)
        Assert.Equal(BraceLevels, Levels(Joint, "Cold_Rolled_Diag_Tie#4"))
        Assert.Single(Parts(Joint, "Cold_Rolled_Tie#5"))
        Assert.Equal(StrutLevels, Levels(Joint, "Cold_Rolled_Strut#2"))
        For Each Strut As StraightBeam In Parts(Joint, "Cold_Rolled_Strut#2")
            ' Square to the purlins near half the span, from one purlin face to the next.
            Assert.Equal(Strut.StartPoint.x, Strut.EndPoint.x, 6)
            Assert.InRange(Strut.StartPoint.x, 1900, 2100)
            Assert.Equal(1720, Strut.EndPoint.y - Strut.StartPoint.y, 6)
        Next
        Assert.Equal(SagBars, String.Join(" ", Parts(Joint, "Cold_Rolled_Acc#1").Select(Function(Bar) Bar.getProfType.getSectionName)))
    End Sub

    <Fact>
    Public Sub ARunAfterAReversedStandardBracesAsAFreshRun()
        Dim Braces As Func(Of Joint, String) = Function(Joint) String.Join(vbLf, Parts(Joint, "Cold_Rolled_Diag_Tie#4"))
        Dim Edited As Joint = Roof("Z17016", "Standard", 1, "NonRestrained")
        Edited.Rule.CreateObjects()
        Edited.Rule("ValleyCondition").Value = 0
        Edited.Rule.CreateObjects()
        Dim Fresh As Joint = Roof("Z17016", "Standard", 0, "NonRestrained")
        Fresh.Rule.CreateObjects()
        Assert.Equal(Braces(Fresh), Braces(Edited))
    End Sub

    ''' <summary>Steep braces are diagonal ties, with no substitute and no message, whichever way the rails are given.</summary>
    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub SideRailStrutsTheThirdsAndBracesTheChosenLevel(ByVal TopDown As Boolean)
        Dim Joint As Joint = SideRail("Z17016", 3, "1", TopDown:=TopDown)
        Dim Struts As List(Of StraightBeam) = Parts(Joint, "Cold_Rolled_Strut#11").ToList()
        Assert.Equal({1500.0, 1500.0, 3000.0, 3000.0}, Struts.Select(Function(Strut) Math.Round(Strut.StartPoint.x)).OrderBy(Function(X) X))
        Assert.All(Struts, Sub(Strut) Assert.Equal(1720, Math.Abs(Strut.EndPoint.z - Strut.StartPoint.z), 6))
        Assert.Equal("0", Levels(Joint, "Cold_Rolled_Diag_Tie#12"))
        Assert.All(Parts(Joint, "Cold_Rolled_Diag_Tie#12"), Sub(Brace) Assert.Contains(" Mivira Diagonal Tie MINELIA DB50 ", Brace.ToString()))
        ' Each brace starts on the level's first rail, where its first strut starts, as the checking pass measured it.
        Assert.All(Parts(Joint, "Cold_Rolled_Diag_Tie#12"), Sub(Brace) Assert.InRange(Brace.StartPoint.z - Struts(0).StartPoint.z, -100, 100))
        Assert.Empty(Joint.Messages)
    End Sub

    ''' <summary>
    ''' Levels past 9 are found in the chosen list, which is not sorted as text, and kept. A RailCleat
    ''' brace is rolled a quarter turn to the side its table row gives (Z17016 one way, Z20017 the
    ''' other), also when it lies flat.
    ''' </summary>
    <Theory>
    <InlineData("Z17016", 12, 1800, 4500, "2,10", "19", 1)>
    <InlineData("Z20017", 3, 600, 9000, "1", "0", -1)>
    Public Sub SideRailBracesEveryChosenLevelRolledAsTheTableSays(ByVal Rail As String, ByVal Rails As Integer, ByVal Gap As Integer, ByVal Span As Integer, ByVal Chosen As String, ByVal BraceLevels As String, ByVal Side As Integer)
        Dim Joint As Joint = SideRail(Rail, Rails, Chosen, Gap, Span)
        Assert.Equal(Chosen, Joint.Rule("DiagonalBraceRailLevels").Value)
        Assert.Equal(BraceLevels, Levels(Joint, "Cold_Rolled_Diag_Tie#12"))
        Assert.All(Parts(Joint, "Cold_Rolled_Diag_Tie#12"), Sub(Brace) Assert.Equal(Side, Brace.getSysCSStart().YAxis.y, 6))
    End Sub

    ''' <summary>A Mivira roof's too-flat braces become Mivira cleats; the eaves-tie cleats carry the bracket commodity.</summary>
    <Theory>
    <InlineData("MinAngleOfDiagonalBrace", 89, "Cold_Rolled_Diag_Tie#4", " Mivira Purlin Cleat MINELIA-Unavailable ")>
    <InlineData("ETRestraintBracketCommodity", "EC1", "Cold_Rolled_Acc#7", " item EC1 ")>
    Public Sub RoofCleatsFollowTheMakerAndTheBracketValues(ByVal Name As String, ByVal Value As Object, ByVal Role As String, ByVal Text As String)
        Dim Joint As Joint = Roof("Z17016", "Standard", 0, "Restrained")
        Joint.Rule(Name).Value = Value
        Using New Host.DialogWatcher(New Queue(Of String))
            Joint.Rule.CreateObjects()
        End Using
        Assert.Equal(2, Parts(Joint, Role).Count(Function(Part) Part.ToString().Contains(Text)))
    End Sub

    <Fact>
    Public Sub PurlinSectionMissingFromTheTableCancelsTheRun()
        Dim Joint As Joint = Roof("Z99999", "Standard", 0, "Restrained")
        Assert.Throws(Of CancelRuleException)(AddressOf Joint.Rule.CreateObjects)
        Assert.Contains(String.Format(GeneralHelpers.DatabaseUtilities.GetGUIString(83550), "Z99999"), Joint.Messages)
    End Sub
End Class
