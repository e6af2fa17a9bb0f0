' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: the small objects of the
' host's model (roles, object arrays, profiles, the user's picks) and the filers the host hands to
' a rule. Every created part records what it is so that a run can print it.
Imports System.Globalization
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    ''' <summary>
    ''' What every object in the model has: a role, and a one-line description for printing.
    ''' </summary>
    Public MustInherit Class AstObject
        Implements IAstObject

        Protected m_Role As Role

        Public ReadOnly Property Role As Role Implements IAstObject.Role
            Get
                Return m_Role
            End Get
        End Property

        Friend Shared Function Fmt(ByVal Value As Double) As String
            Return Value.ToString("0.#", CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function Fmt(ByVal Point As Point3d) As String
            Return "(" & Fmt(Point.x) & ", " & Fmt(Point.y) & ", " & Fmt(Point.z) & ")"
        End Function

        ''' <summary>The role's name, or for an object without a role how the model names it.</summary>
        Public Overridable Function RoleName() As String
            If m_Role Is Nothing Then Return "-"
            Return m_Role.Name
        End Function
    End Class

    Public Class Role
        Private ReadOnly m_Attributes As New Dictionary(Of eAttributeCodes, Integer)

        Public Sub New(ByVal Name As String, ByVal ClassType As eClassType)
            Me.Name = Name
            Me.ClassType = ClassType
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property ClassType As eClassType

        Public Property Attribute(ByVal Code As eAttributeCodes) As Integer
            Get
                Dim Value As Integer
                m_Attributes.TryGetValue(Code, Value)
                Return Value
            End Get
            Set(ByVal Value As Integer)
                m_Attributes(Code) = Value
            End Set
        End Property
    End Class

    Public Class AstObjectsArr
        Implements IAstObjectsArr

        Private ReadOnly m_Items As New List(Of Object)

        Public Sub Add(ByVal Obj As Object)
            m_Items.Add(Obj)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As Object
            Get
                Return m_Items(Index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A profile of the host's catalogue: its names, key and the dimensions the rules read.
    ''' Depth is measured along the beam's Z axis and width along its Y axis.
    ''' </summary>
    Public Class ProfType
        Implements IProfType

        Public Property SectionClass As String = ""
        Public Property SectionName As String = ""
        Public Property Key As Object = ""
        Public Property RunName As String = ""
        Public Property Depth As Double
        Public Property Width As Double
        Public Property FlangeWidth As Double
        Public Property WebThickness As Double
        Public Property Epsilon As Double

        ''' <summary>
        ''' Only the third output, the section class, carries a value; the first two stay as the
        ''' caller set them.
        ''' </summary>
        Public Sub getSectionClass(ByRef SectionGroup As String, ByRef Name As String, ByRef Section As String) Implements IProfType.getSectionClass
            Section = SectionClass
        End Sub

        Public Function getSectionName() As String Implements IProfType.getSectionName
            Return SectionName
        End Function

        Public Function getRunname() As String Implements IProfType.getRunname
            Return RunName
        End Function

        Public Function getKey() As Object Implements IProfType.getKey
            Return Key
        End Function

        Public Function getGeometricalData(ByVal Data As eProfCommonData) As Double Implements IProfType.getGeometricalData
            Select Case Data
                Case eProfCommonData.AST_ProfTypeData_Eps
                    Return Epsilon
                Case eProfCommonData.cdProfileDepth
                    Return Depth
                Case eProfCommonData.kWidth
                    Return Width
                Case eProfCommonData.cdFlangeWidth
                    Return FlangeWidth
                Case Else
                    Return WebThickness
            End Select
        End Function
    End Class

    ''' <summary>
    ''' The host's selection prompts. Each prompt takes the next pick in turn: one or more model
    ''' objects, an empty pick (the user selected nothing) or a cancelled one.
    ''' </summary>
    Public Class AstUI
        Private ReadOnly m_Picks As New Queue(Of Object())

        ''' <summary>Queues a pick; no objects means the user selected nothing.</summary>
        Public Sub AddPick(ByVal ParamArray Objects() As Object)
            m_Picks.Enqueue(Objects)
        End Sub

        ''' <summary>Queues a prompt the user cancels.</summary>
        Public Sub AddCancel()
            m_Picks.Enqueue(Nothing)
        End Sub

        ''' <summary>The next pick; Nothing when the user cancels or no pick is left.</summary>
        Public Function NextPick() As Object()
            If m_Picks.Count = 0 Then Return Nothing
            Return m_Picks.Dequeue()
        End Function
    End Class

    ''' <summary>
    ''' The pages a rule hands to the host's property sheet, with their caption ids.
    ''' </summary>
    Public Class RulePageArray
        Public ReadOnly Property Pages As New List(Of Object)
        Public ReadOnly Property Captions As New List(Of Integer)

        Public Sub Add(ByVal Page As Object, ByVal CaptionId As Integer)
            Pages.Add(Page)
            Captions.Add(CaptionId)
        End Sub
    End Class

    Public Class PropertySheetData
    End Class

    ''' <summary>
    ''' The host's filer: values written by name, read back by name.
    ''' </summary>
    Public Class Filer
        Implements IFiler

        Public ReadOnly Property Items As New Dictionary(Of String, Object)

        Public Sub WriteItem(ByVal Name As String, ByVal Value As Object) Implements IFiler.WriteItem
            Items(Name) = Value
        End Sub

        Public Function ReadItem(ByVal Name As String) As Object Implements IFiler.ReadItem
            Dim Value As Object = Nothing
            Items.TryGetValue(Name, Value)
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' The host's export filer: it records every item a rule exports, in order.
    ''' </summary>
    Public Class ExportFiler
        Implements IRuleExportFiler

        Public ReadOnly Property Exported As New List(Of KeyValuePair(Of Object, eRuleExportDataType))

        Public Sub ExportData(ByVal Data As Object, ByVal DataType As eRuleExportDataType) Implements IRuleExportFiler.ExportData
            Exported.Add(New KeyValuePair(Of Object, eRuleExportDataType)(Data, DataType))
        End Sub
    End Class
End Namespace
