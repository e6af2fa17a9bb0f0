Imports DSCGEOMCOMLib

' The Windows Forms of Mono take one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Each page opened on a placed rule and set as a user would, through its controls.</summary>
Public Class PageTests

    ''' <summary>Runs of the rule's joint since its page opened.</summary>
    Private Runs As Integer

    Private Shared ReadOnly Zeta As New ProfType With {.SectionClass = "Mivira Zeta Sections", .SectionName = "Z17016", .Depth = 170, .Width = 65}

    Private Shared Function Place(ByVal Profile As ProfType, ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double, ByVal Roll As Double) As StraightBeam
        Return StraightBeam.Place(Profile, New Point3d With {.x = X1, .y = Y1, .z = Z1}, New Point3d With {.x = X2, .y = Y2, .z = Z2}, Roll)
    End Function

    ''' <summary>Places Rule on the members and runs it once, as the host does.</summary>
    Private Shared Function Run(Of T As ASRuleBase)(ByVal Rule As T, ByVal Members As IEnumerable(Of StraightBeam)) As T
        Dim Joint As New Joint With {.Rule = Rule}
        For Each Member In Members
            Joint.InputObjects.Add(Member)
        Next
        Rule.CreateObjects()
        Return Rule
    End Function

    ''' <summary>A 6 m roof bay at 5 degrees: two rafters, an eaves beam, four purlins 2 m apart.</summary>
    Private Shared Function Roof(Optional ByVal Cantilever As Integer = 0) As MiviraRoofAntiSag
        Dim Rule As New MiviraRoofAntiSag, A = 5 * Math.PI / 180, T = Math.Tan(A)
        Rule("NumberOfRafters").Value = 2
        Rule("NumberOfEavesBeams").Value = 1
        Rule("NumberOfPurlins").Value = 4
        Rule("IsCantilever").Value = Cantilever
        Dim Members As New List(Of StraightBeam)
        For X = 0 To 6000 Step 6000
            Members.Add(Place(New ProfType With {.Depth = 400}, X, 0, -200, X, 8000, 8000 * T - 200, A))
        Next
        Members.Add(Place(New ProfType With {.SectionClass = "Mivira C Section", .SectionName = "C20017", .Depth = 200}, 0, -200, 100 - 200 * T, 6000, -200, 100 - 200 * T, 0))
        For Y = 0 To 6000 Step 2000
            Members.Add(Place(Zeta, 0, Y, Y * T + 85, 6000, Y, Y * T + 85, A))
        Next
        Return Run(Rule, Members)
    End Function

    ''' <summary>
    ''' A 6 m side-rail bay: two columns, three rails 1.5 m apart. No brace levels: the braces on
    ''' this wall fall below the minimum angle, and the rule would say so in a message box.
    ''' </summary>
    Private Shared Function SideRail(ByVal ParamArray Values() As Object) As MiviraSideRail
        Dim Rule As New MiviraSideRail
        Rule("DiagonalBraceRailLevels").Value = ""
        For I = 0 To Values.Length - 1 Step 2
            Rule(CStr(Values(I))).Value = Values(I + 1)
        Next
        Dim Members As New List(Of StraightBeam)
        For X = 0 To 6000 Step 6000
            Members.Add(Place(New ProfType With {.Depth = 200}, X, 0, 0, X, 0, 6000, 0))
        Next
        For Z = 1500 To 4500 Step 1500
            Members.Add(Place(Zeta, 0, -185, Z, 6000, -185, Z, Math.PI / 2))
        Next
        Return Run(Rule, Members)
    End Function

    ''' <summary>Opens the rule's page of type T as the host does; each run of the joint refreshes it.</summary>
    Private Function Open(Of T As ASPropertyPageBase)(ByVal Rule As ASRuleBase) As T
        AddHandler Rule.Joint.Updated, Sub() Runs += 1
        Rule.GetUserPages(New RulePageArray, Nothing)
        Dim Page = Rule.Dialogs.Pages.OfType(Of T).Single
        Page.CurrentRule = Rule
        Return Page
    End Function

    ''' <summary>Picks the row a user sees as Text in the page's list Name.</summary>
    Private Shared Sub Pick(ByVal Page As Form, ByVal Name As String, ByVal Text As String)
        Dim List = Page.Controls(Name).Controls.OfType(Of ComboBox).Single
        List.SelectedIndex = List.FindStringExact(Text)
    End Sub

    ''' <summary>Types Text into the page's edit Name and leaves it.</summary>
    Private Shared Sub Type(ByVal Page As Form, ByVal Name As String, ByVal Text As String)
        Page.Controls(Name).Controls.OfType(Of TextBox).Single.Text = Text
        Page.ValidateChildren(ValidationConstraints.None)
    End Sub

    Private Shared Function StrutRows(ByVal Rule As ASRuleBase) As Integer
        Return (From Part In Rule.Joint.CreatedObjects.OfType(Of StraightBeam)() Where Part.Role.Name Like "*Strut[#]*" Select Part.Role.Name.Last).Distinct.Count
    End Function

    <Fact>
    Public Sub ThirdSpanGivesTwoRestraintRows()
        Dim Rule = Roof()
        Assert.Equal(1, StrutRows(Rule))
        Pick(Open(Of MineliaRoofRestraintSystemPage)(Rule), "RestraintSystemTypeList", "Third span")
        Assert.Equal("ThirdSpan", Rule("RoofSystemType").Value)
        Assert.Equal(1, Runs)
        Assert.Equal(2, StrutRows(Rule))
    End Sub

    <Fact>
    Public Sub AShallowPitchTakesNoValleyCondition()
        Dim Rule = Roof()
        Dim Page = Open(Of MineliaRoofRestraintSystemPage)(Rule)
        Assert.True(Page.Controls("ValleyConditionCheck").Enabled)
        ' This roof has no straddle purlin, so the run is cancelled and only the page refreshes itself.
        Pick(Page, "RoofConditionList", "Shallow pitch")
        Assert.Equal("ShallowPitch", Rule("RoofCondition").Value)
        Assert.False(Page.Controls("ValleyConditionCheck").Enabled)
    End Sub

    <Fact>
    Public Sub CantileverOffsetRunsTheJointAgain()
        Dim Rule = Roof(1)
        Type(Open(Of MineliaRoofCantileverSystemPage)(Rule), "CantileverRestraintOffsetEdit", "300")
        Assert.Equal(300.0, Rule("CantileverPurlinRestraintOffset").Value)
        Assert.Equal(1, Runs)
    End Sub

    <Fact>
    Public Sub EavesTiePositionMovesTheStaggerToTheOtherSide()
        Dim Rule = Roof()
        Assert.Equal("Left", Rule("RestraintStaggerPosition").Value)
        Pick(Open(Of MineliaRoofEavesTiePage)(Rule), "EavesTiePositionList", "Left")
        Assert.Equal("Left", Rule("EavesTiePosition").Value)
        Assert.Equal("Right", Rule("RestraintStaggerPosition").Value)
        Assert.Equal(1, Runs)
    End Sub

    <Fact>
    Public Sub RigidTopFixingEnablesItsSettingOuts()
        Dim Rule = SideRail()
        Dim Page = Open(Of DiagonalBracesPage)(Rule)
        Assert.False(Page.Controls("SettingOutXLeftEdit").Enabled)
        Pick(Page, "TopFixingLeftList", "Rigid fixing")
        Assert.Equal("RigidFix", Rule("TopFixingLeft").Value)
        Assert.Equal(1, Runs)
        Assert.True(Page.Controls("SettingOutXLeftEdit").Enabled)
    End Sub

    <Fact>
    Public Sub BraceLevelsAreListedOnceWhenTheRuleIsSetAgain()
        Dim Rule = SideRail()
        Dim Page = Open(Of DiagonalBracesPage)(Rule)
        Page.CurrentRule = Rule
        Assert.Equal(2, CType(Page.Controls("DiagonalBraceRailLevelsList"), CheckedListBox).Items.Count)
    End Sub

    <Fact>
    Public Sub TopFixingPlateWidthRunsTheJointAgain()
        Dim Rule = SideRail("TopFixingLeft", "RigidFixPlate")
        Type(Open(Of MineliaSideRailDiagonalBraceTopFixingPage)(Rule), "PlateWidthEdit", "120")
        Assert.Equal(120.0, Rule("PlateWidthDBTF").Value)
        Assert.Equal(1, Runs)
    End Sub

    <Fact>
    Public Sub StrutSystemRefusesThreeZeroSettingOuts()
        Dim Rule = SideRail("StrutSystemType", "UserDefined", "SettingOut1", 3000.0, "SettingOut2", 0.0)
        Dim Page = Open(Of StrutSystemPage)(Rule)
        Using Watcher As New Host.DialogWatcher(New Queue(Of String))
            Type(Page, "SettingOut1Edit", "0")
            Assert.EndsWith(": " & GeneralHelpers.DatabaseUtilities.GetGUIString(83555), Assert.Single(Watcher.Shown))
        End Using
        Assert.Equal(3000.0, CType(Page.Controls("SettingOut1Edit"), AxASTCONTROLSLib.AxAstUnitControl).DoubleValue)
        Assert.Equal(0, Runs)
        Type(Page, "SettingOut1Edit", "2000")
        Assert.Equal(2000.0, Rule("SettingOut1").Value)
        Assert.Equal(1, Runs)
    End Sub

    <Fact>
    Public Sub TestPageOpensEmpty()
        Using Page As New TestPage
            Page.Show()
            Assert.Empty(Page.Controls)
            Assert.Equal("TestPage", Page.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PictureLoaderGivesTheEmbeddedPictureOrNothing()
        Dim Tests = GetType(PageTests).Assembly
        Assert.Equal(New Drawing.Size(1, 1), Common.LoadPictureFromEmbeddedResource("Pixel.gif", Tests).Size)
        Assert.Null(Common.LoadPictureFromEmbeddedResource("Missing.gif", Tests))
    End Sub
End Class
