Imports System.IO

Public Class ApexTieTests

    ''' <summary>
    ''' The apex tie example with other answers to the selection prompts, placed and queried as the
    ''' host does; the message boxes the rule shows are answered from Answers.
    ''' </summary>
    Private Shared Function Run(ByVal Picks As String, ParamArray Answers() As String) As ModelFile
        ' Keeps only the text before the example's first "pick ", so the picks passed in replace
        ' the example's own answers to the selection prompts. With a count of 2 the split stops at
        ' that first occurrence. The path is relative to the current directory, four levels up.
        Dim Text As String = File.ReadAllText("../../../../examples/apex-tie.model").Split({"pick "}, 2, StringSplitOptions.None)(0)
        Dim Path As String = System.IO.Path.GetTempFileName()
        ' Each answer goes on its own "answer" line after the picks. With no Answers the file ends
        ' with the picks.
        File.WriteAllText(Path, Text & Picks & String.Concat(From A In Answers Select vbLf & "answer " & A))
        Dim Model As ModelFile = ModelFile.Load(Path)
        ' A new rule replaces whatever rule the model file gave the joint, before Query and
        ' CreateObjects run on it.
        Model.Joint.Rule = New MiviraApexTie
        ' The watcher answers the message boxes shown during Query and CreateObjects from the
        ' model's Answers, and stops once both calls return.
        Using New Host.DialogWatcher(Model.Answers)
            Model.Joint.Rule.Query(Model.UI)
            Model.Joint.Rule.CreateObjects()
        End Using
        Return Model
    End Function

    Private Shared Function CentreTies(ByVal Model As ModelFile) As List(Of StraightBeam)
        ' Only the main-part straight beams the joint created count as centre ties.
        Return Model.Joint.CreatedObjects.OfType(Of StraightBeam)().Where(Function(B) B.IsMainPart).ToList()
    End Function

    ''' <summary>
    ''' Two purlins, none at the third prompt, then two rafters.
    ''' </summary>
    Private Const RafterPicks As String = "pick P1" & vbLf & "pick P2" & vbLf & "pick none" & vbLf & "pick R1" & vbLf & "pick R2"

    <Fact>
    Public Sub PurlinsAndRaftersGiveTiesAtMidSpan()
        Dim Model As ModelFile = Run(RafterPicks)
        Assert.Equal(eDesignSystemExist.kDSNotExist, CType(Model.Joint.Rule("DesignSystemExist").Value, eDesignSystemExist))
        Dim Tie As StraightBeam = Assert.Single(CentreTies(Model))
        ' Half way between the rafters (x = 0 and 6000), moved half the hole pitch (70) to the left.
        Assert.Equal(3000 - 35, Tie.StartPoint.x, 1)
        ' The end point mirrors the start point's y, so the tie runs symmetrically across y = 0.
        Assert.Equal(-Tie.StartPoint.y, Tie.EndPoint.y, 1)
    End Sub

    <Fact>
    Public Sub PickedTiesGiveTheDesignSystem()
        ' Two ties picked at the third prompt, instead of none and then rafters, make the rule
        ' report an existing design system and give two centre ties.
        Dim Model As ModelFile = Run("pick P1" & vbLf & "pick P2" & vbLf & "pick T1 T2")
        Assert.Equal(eDesignSystemExist.kDSExist, CType(Model.Joint.Rule("DesignSystemExist").Value, eDesignSystemExist))
        Assert.Equal(2, CentreTies(Model).Count)
    End Sub

    <Fact>
    Public Sub ThirdSpanOnThePageGivesTwoTies()
        Dim Model As ModelFile = Run(RafterPicks)
        Dim Rule As ASRuleBase = Model.Joint.Rule
        Rule.GetUserPages(New RulePageArray, Nothing)
        Dim Page As ApexTieDesignSystem = Rule.Dialogs.Pages.OfType(Of ApexTieDesignSystem).Single
        Page.CurrentRule = Rule
        ' With the default system type the first setting-out edit starts disabled.
        Assert.False(Page.Controls("SettingOut1Edit").Enabled)
        Dim List As ComboBox = Page.Controls("ApexSystemTypeList").Controls.OfType(Of ComboBox).Single
        List.SelectedIndex = List.FindStringExact("Third span")
        Assert.Equal("ThirdSpan", Rule("ApexSystemType").Value)
        ' Choosing Third span runs the joint again. The ties sit at the thirds, 2000 and 4000,
        ' each moved the same 35 as at mid-span, and are compared rounded to whole numbers.
        Assert.Equal({2000 - 35, 4000 - 35}, From Tie In CentreTies(Model) Select Math.Round(Tie.StartPoint.x))
    End Sub

    <Fact>
    Public Sub TheSamePurlinTwiceAsksAndCancelCancels()
        ' Answering Cancel to the box about the repeated purlin ends the run with
        ' CancelRuleException.
        Assert.Throws(Of CancelRuleException)(Sub() Run("pick P1" & vbLf & "pick P1", "Cancel"))
    End Sub
End Class
