' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: the interfaces the rules
' name. The classes of the host's model in this folder implement them.
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    Public Interface IAstObject
        ReadOnly Property Role As Role
    End Interface

    Public Interface IAstObjectsArr
        Inherits IEnumerable
    End Interface

    Public Interface IStraightBeam
        Function BeamRefAxis(ByVal RefAxis As eProfRefAxis, ByRef Direction As Vector3d) As Point3d
    End Interface

    Public Interface IProfType
        Sub getSectionClass(ByRef SectionGroup As String, ByRef SectionName As String, ByRef SectionClass As String)
        Function getSectionName() As String
        Function getRunname() As String
        Function getKey() As Object
        Function getGeometricalData(ByVal Data As eProfCommonData) As Double
    End Interface

    ''' <summary>
    ''' The host's joint as the property pages see it: it keeps the rule's values and runs the
    ''' rule again.
    ''' </summary>
    Public Interface IJoint
        Sub SaveData(ByVal Rule As Object)
        Sub LoadData(ByVal Rule As Object)
        Sub UpdateDrivenConstruction()
    End Interface

    ''' <summary>
    ''' The host's persistence stream: a rule writes and reads its values by name.
    ''' </summary>
    Public Interface IFiler
        Sub WriteItem(ByVal Name As String, ByVal Value As Object)
        Function ReadItem(ByVal Name As String) As Object
    End Interface

    Public Interface IRuleExportFiler
        Sub ExportData(ByVal Data As Object, ByVal DataType As eRuleExportDataType)
    End Interface
End Namespace
