' Stand-in for the rule framework ASBaseLibrary that the host lends its rules: the rule base
' class, its named values and their validation, the rule's dialog pages, and the framework's
' enumerations and exceptions.
Imports AstSTEELAUTOMATIONLib

Namespace ASBaseLibrary

    <Flags()> Public Enum ePersistency
        NotPersistent = 0
        kNotPersistent = 0
        Persistent = 1
        kPersistent = 1
        Design = 2
    End Enum

    <Flags()> Public Enum UserInterfaceOptions
        DefaultVisible = 1
        ReadWrite = 2
        [ReadOnly] = 4
    End Enum

    Public Enum eTemplateMatching
        eSectionClass = 1
        eSectionType = 2
        eTemplateWebFlangeMatching = 3
        eTemplateOrientationMatching = 4
    End Enum

    ''' <summary>Picture ids of the framework's string database.</summary>
    Public Enum eGUIStringID
        kCladdingRestraintPicture = 20955
    End Enum

    ''' <summary>The COM error codes the framework's selection helpers raise.</summary>
    Public NotInheritable Class ASErrorCodes
        ''' <summary>The user selected nothing, or something of the wrong kind.</summary>
        Public Const InputErrorCode As Integer = 909990
        ''' <summary>The user cancelled the prompt.</summary>
        Public Const InputAbortCode As Integer = 909991
    End Class

    ''' <summary>Thrown by a rule to tell the host that it placed nothing.</summary>
    Public Class CancelRuleException
        Inherits Exception

        Public Sub New()
            MyBase.New("The rule was cancelled.")
        End Sub

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    ''' <summary>Refuses a negative number for the value it guards.</summary>
    Public Class NonNegativeValidation
        Friend Sub Check(ByVal Name As String, ByVal Value As Object)
            If IsNumeric(Value) AndAlso CDbl(Value) < 0 Then
                Throw New ArgumentException(Name & " must not be negative.")
            End If
        End Sub
    End Class

    ''' <summary>One named value of a rule.</summary>
    Public Class RuleItem
        Private m_Value As Object

        Friend Sub New(ByVal Name As String, ByVal Value As Object, ByVal Persistency As ePersistency, ByVal Validation As NonNegativeValidation)
            Me.Name = Name
            Me.Persistency = Persistency
            Me.Validation = Validation
            m_Value = Value
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property Persistency As ePersistency
        Public ReadOnly Property Validation As NonNegativeValidation

        Public Property Value As Object
            Get
                Return m_Value
            End Get
            Set(ByVal NewValue As Object)
                If Validation IsNot Nothing Then Validation.Check(Name, NewValue)
                m_Value = NewValue
            End Set
        End Property
    End Class

    ''' <summary>A rule's named values, in the order they were registered.</summary>
    Public Class RuleItems
        Inherits System.Collections.ObjectModel.KeyedCollection(Of String, RuleItem)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Protected Overrides Function GetKeyForItem(ByVal Item As RuleItem) As String
            Return Item.Name
        End Function

        ''' <summary>
        ''' Registers a value. The flags after the validation (whether the value comes from the
        ''' defaults table, whether it is a design value, how it is matched to a template) belong
        ''' to the host's template handling, which is not rebuilt.
        ''' </summary>
        Public Overloads Sub Add(ByVal Name As String, ByVal Value As Object, ByVal Persistency As ePersistency, ByVal Options As UserInterfaceOptions, Optional ByVal Validation As NonNegativeValidation = Nothing, Optional ByVal FromDefaults As Boolean = False, Optional ByVal DesignFlag As Object = Nothing, Optional ByVal Matching As eTemplateMatching = 0)
            Add(New RuleItem(Name, Value, Persistency, Validation))
        End Sub
    End Class

    ''' <summary>The property pages a rule shows, with their caption ids.</summary>
    Public Class RuleDialogs
        Public ReadOnly Property Pages As New List(Of ASPropertyPageBase)
        Public ReadOnly Property Captions As New List(Of Integer)
        Public Property MainTitle As Integer
        Public Property FirstPageBitmap As Integer

        Public Sub Add(ByVal Page As ASPropertyPageBase, ByVal CaptionId As Integer)
            Pages.Add(Page)
            Captions.Add(CaptionId)
        End Sub

        ''' <summary>Refreshes every page that shows a rule.</summary>
        Public Sub UpdateDisplays()
            For Each Page As ASPropertyPageBase In Pages
                If Page.CurrentRule IsNot Nothing Then Page.UpdateDisplay()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' The base of every rule. The host creates the rule, places it in a joint and calls the
    ''' overridable members; the rule keeps its named values and its pages here.
    ''' </summary>
    Public Class ASRuleBase
        Public ReadOnly Property JointProperties As New RuleItems
        Public ReadOnly Property Dialogs As New RuleDialogs
        Public Property Joint As Joint
        Public Property Version As Integer
        Public Property TemplateTableName As String = ""
        Public Property DefaultsTableName As String = ""
        Public Property ApplicationPrompt As Integer

        Public ReadOnly Property ThisJoint As Joint
            Get
                Return Joint
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Name As String) As RuleItem
            Get
                If Not JointProperties.Contains(Name) Then Throw New ArgumentException("The rule has no value named " & Name & ".")
                Return JointProperties(Name)
            End Get
        End Property

        Friend Sub WriteValues(ByVal Filer As IFiler)
            For Each Value As RuleItem In JointProperties
                If (Value.Persistency And ePersistency.Persistent) <> 0 Then Filer.WriteItem(Value.Name, Value.Value)
            Next
        End Sub

        Friend Sub ReadValues(ByVal Filer As IFiler)
            For Each Value As RuleItem In JointProperties
                If (Value.Persistency And ePersistency.Persistent) <> 0 Then
                    Dim Stored As Object = Filer.ReadItem(Value.Name)
                    If Stored IsNot Nothing Then Value.Value = Stored
                End If
            Next
        End Sub

        Public Overridable Sub Query(ByVal pAstUI As AstUI)
        End Sub

        Public Overridable Sub CreateObjects()
        End Sub

        ''' <summary>Hands the pages in Dialogs to the host's property sheet.</summary>
        Public Overridable Sub GetUserPages(ByVal pagesRet As RulePageArray, ByVal pPropSheetData As PropertySheetData)
            For Index As Integer = 0 To Dialogs.Pages.Count - 1
                pagesRet.Add(Dialogs.Pages(Index), Dialogs.Captions(Index))
            Next
        End Sub

        Public Overridable Sub InField(ByVal pFiler As IFiler)
            ReadValues(pFiler)
        End Sub

        Public Overridable Sub OutField(ByVal pFiler As IFiler)
            WriteValues(pFiler)
        End Sub

        Public Overridable Sub GetExportData(ByVal pExportFiler As IRuleExportFiler)
        End Sub

        ''' <summary>The licence feature the rule needs; the base rule names none.</summary>
        Public Overridable Function GetFeatureName(ByRef FeatureName As String) As Boolean
            FeatureName = ""
            Return False
        End Function

        Public Overridable Sub InvalidFeature(ByVal reserved As Integer)
        End Sub
    End Class
End Namespace
