Imports System.IO
Imports System.Reflection

''' <summary>
''' Does the CAD host's part for one joint: reads a model file, creates the rule by its class
''' name, runs it as the host does and prints what it made.
''' Usage: Host MODELFILE [--pages] [--save FILE] [--load FILE] [--export]
''' </summary>
Public Module Program
    Private m_Values As Dictionary(Of String, String)
    Private m_MessagesShown As Integer

    Function Main(ByVal Args() As String) As Integer
        If Args.Length = 0 Then
            Console.WriteLine("Usage: Host MODELFILE [--pages] [--save FILE] [--load FILE] [--export]")
            Return 2
        End If
        Dim Model As ModelFile = ModelFile.Load(Args(0))
        Assembly.Load("DalleLor")
        Dim Rule As ASRuleBase = CreateObject(Model.RuleClass)

        ' The host's licence check is not rebuilt and no key is made: the run begins behind it.
        Dim Feature As String = ""
        Rule.GetFeatureName(Feature)
        Console.WriteLine("Licence feature: " & Feature)

        Model.Joint.Rule = Rule
        For Each Setting In Model.Settings
            Rule(Setting.Key).Value = Setting.Value
        Next
        Dim Loading As String = Argument(Args, "--load")
        If Loading IsNot Nothing Then
            Dim Stored As New Filer
            For Each Line As String In File.ReadAllLines(Loading)
                Dim Parts() As String = Line.Split(ControlChars.Tab)
                Stored.WriteItem(Parts(0), ModelFile.Value(Parts(1)))
            Next
            Rule.InField(Stored)
        End If

        Using Watcher As New DialogWatcher(Model.Answers)
            Snapshot(Rule, Model)
            Try
                Rule.Query(Model.UI)
                Rule.CreateObjects()
            Catch ex As Exception
                Console.WriteLine("Rule cancelled: " & ex.Message)
            End Try
            Report(Rule, Model)
            If Args.Contains("--pages") Then ShowPages(Rule, Model)
            For Each Shown As String In Watcher.Shown
                Console.WriteLine("Message box: " & Shown)
            Next
        End Using

        Dim Saving As String = Argument(Args, "--save")
        If Saving IsNot Nothing Then
            Dim Written As New Filer
            Rule.OutField(Written)
            File.WriteAllLines(Saving, From Item In Written.Items Select Item.Key & ControlChars.Tab & CStr(Item.Value))
        End If
        If Args.Contains("--export") Then
            Dim Exported As New ExportFiler
            Rule.GetExportData(Exported)
            For Each Item In Exported.Exported
                Console.WriteLine("Export " & Item.Value.ToString() & ": " & CStr(Item.Key))
            Next
        End If
        Return 0
    End Function

    Private Function Argument(ByVal Args() As String, ByVal Name As String) As String
        Dim At As Integer = Array.IndexOf(Args, Name)
        Return If(At >= 0 AndAlso At + 1 < Args.Length, Args(At + 1), Nothing)
    End Function

    ''' <summary>
    ''' Prints the parts the joint holds, the values changed since the last report and the
    ''' messages the rule showed since then.
    ''' </summary>
    Private Sub Report(ByVal Rule As ASRuleBase, ByVal Model As ModelFile)
        Console.WriteLine("Parts:")
        For Each Part As Object In Model.Joint.CreatedObjects
            Console.WriteLine("  " & Part.ToString())
        Next
        Console.WriteLine("Values written:")
        For Each Item As RuleItem In Rule.JointProperties
            If m_Values(Item.Name) <> CStr(Item.Value) Then Console.WriteLine("  " & Item.Name & " = " & CStr(Item.Value))
        Next
        For Each Message As String In Model.Joint.Messages.Skip(m_MessagesShown)
            Console.WriteLine("Message: " & Message)
        Next
        Snapshot(Rule, Model)
    End Sub

    Private Sub Snapshot(ByVal Rule As ASRuleBase, ByVal Model As ModelFile)
        m_Values = Rule.JointProperties.ToDictionary(Function(I) I.Name, Function(I) CStr(I.Value))
        m_MessagesShown = Model.Joint.Messages.Count
    End Sub

    ''' <summary>
    ''' Shows the rule's pages in one window, a tab each; every edit runs the joint again and the
    ''' new result is printed.
    ''' </summary>
    Private Sub ShowPages(ByVal Rule As ASRuleBase, ByVal Model As ModelFile)
        Dim Pages As New RulePageArray
        Rule.GetUserPages(Pages, New PropertySheetData)
        Dim Tabs As New TabControl With {.Dock = DockStyle.Fill}
        For Index As Integer = 0 To Pages.Pages.Count - 1
            ' The sheet holds each page in a form of its own, as the host's property sheet does.
            Dim Page As ASPropertyPageBase = Pages.Pages(Index)
            Dim Holder As New Form
            For Each Shown As Form In {Holder, Page}
                Shown.TopLevel = False
                Shown.FormBorderStyle = FormBorderStyle.None
                Shown.Dock = DockStyle.Fill
                Shown.Show()
            Next
            Holder.Controls.Add(Page)
            Dim Tab As New TabPage(GeneralHelpers.DatabaseUtilities.GetUPSString(Pages.Captions(Index)))
            Tab.Controls.Add(Holder)
            Tabs.TabPages.Add(Tab)
            Page.CurrentRule = Rule
        Next
        Dim Sheet As New Form With {.Text = GeneralHelpers.DatabaseUtilities.GetUPSString(Rule.Dialogs.MainTitle), .Width = 640, .Height = 520}
        Sheet.Controls.Add(Tabs)
        AddHandler Model.Joint.Updated, Sub() Report(Rule, Model)
        Application.Run(Sheet)
    End Sub
End Module
