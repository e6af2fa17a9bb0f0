Imports System.IO

''' <summary>The example host run on the README's models, as a user runs it.</summary>
Public Class HostTests

    ''' <summary>
    ''' Runs the host's Main on Args and returns everything it printed. The test fails unless Main
    ''' returns 0.
    ''' </summary>
    Private Shared Function Host(ByVal ParamArray Args() As String) As String
        Dim Output As New StringWriter
        Dim Before As TextWriter = Console.Out
        Console.SetOut(Output)
        Try
            Assert.Equal(0, Global.Host.Program.Main(Args))
        Finally
            ' Restored in Finally, so a throwing Main or a failed assert still leaves later tests
            ' writing to the real console.
            Console.SetOut(Before)
        End Try
        Return Output.ToString()
    End Function

    <Fact>
    Public Sub SavedValuesLoadIntoANewRule()
        Dim Model As String = "../../../../examples/roof-anti-sag.model"
        Dim Saved As String = Path.GetTempFileName()
        Assert.Contains("Beam Cold_Rolled_Strut#200", Host(Model, "--save", Saved))
        ' Only the tab-separated RoofSystemType line is changed, to ThirdSpan. Every other saved
        ' value is kept.
        File.WriteAllLines(Saved, From Line In File.ReadAllLines(Saved) Select If(Line.StartsWith("RoofSystemType" & vbTab), "RoofSystemType" & vbTab & "ThirdSpan", Line))
        Dim Output As String = Host(Model, "--load", Saved)
        ' The loaded value reaches the new rule: a third setting out appears, and a second strut
        ' row #201 besides the #200 of the first run.
        Assert.Contains("SettingOut3 = 1333.3", Output)
        Assert.Contains("Beam Cold_Rolled_Strut#201", Output)
    End Sub

    <Theory>
    <InlineData("MiviraRoofAntiSag", 10, "UK_SPT_ColdRolledAccessoriesStds")>
    <InlineData("JalvitixRoofAntiSag", 0, Nothing)>
    <InlineData("MiviraSideRail", 54, "83900")>
    <InlineData("JalvitixSideRail", 54, "83906")>
    <InlineData("MiviraApexTie", 1, "UK2_DFT_MiviraCRAccessories")>
    <InlineData("JalvitixApexTie", 1, "UK2_DFT_JalvitixCRAccessories")>
    Public Sub EachMakerClassExportsItsOwnData(ByVal RuleClass As String, ByVal Count As Integer, ByVal Last As String)
        Dim Exported As New ExportFiler
        ' Each rule class is created by its "DalleLor." name and exports without being placed on a
        ' joint.
        CType(CreateObject("DalleLor." & RuleClass), ASRuleBase).GetExportData(Exported)
        Assert.Equal(Count, Exported.Exported.Count)
        ' The key of the last exported entry is checked only when something was exported.
        Assert.Equal(Last, If(Count = 0, Nothing, CStr(Exported.Exported.Last().Key)))
    End Sub
End Class
