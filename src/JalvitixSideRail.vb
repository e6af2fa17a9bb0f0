Option Strict Off
Option Explicit On

Imports AstSTEELAUTOMATIONLib
Imports ASBaseLibrary
Imports DSCODBCCOMLib
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
''' <summary>
''' COM-visible side rail anti-sag rule. COM clients identify it by these GUIDs, so changing them
''' makes it a different COM class.
''' </summary>
<ComClass(JalvitixSideRail.ClassId, JalvitixSideRail.InterfaceId, JalvitixSideRail.EventsId)> _
Public NotInheritable Class JalvitixSideRail
    Inherits SideRailAntiSagType1

#Region "COM GUIDs"
    Public Const ClassId As String = "A81EA7D8-E88A-455B-9FDB-4E7E34E035E5"
    Public Const InterfaceId As String = "56823534-F339-46B7-A3EB-6A72E7E98CB5"
    Public Const EventsId As String = "352F6468-4833-4E6F-B8E5-FC1F95537509"
#End Region

    Public Sub New()
        MyBase.New()
        ' The table names are repeated as literals in GetExportData and must stay in step with
        ' these.
        TemplateTableName = "UK2_TPT_JalvitixSideRailAntiSag"
        DefaultsTableName = "UK2_DFT_JalvitixCRAccessories"
        ' The same string ID is exported as the rule name.
        JointDialogCaption = 83906 'Side Rail Anti-Sag
        ManufacturerName = "Jalvitix"
        Version = 1
    End Sub

    ''' <summary>
    ''' Exports the base data first, then the defaults and template tables.
    ''' </summary>
    Public Overrides Sub GetExportData(ByVal pExportFiler As AstSTEELAUTOMATIONLib.IRuleExportFiler)
        MyBase.GetExportData(pExportFiler)

        'SUPLIBTable
        pExportFiler.ExportData("UK2_DFT_JalvitixCRAccessories", AstSTEELAUTOMATIONLib.eRuleExportDataType.kExportSubactionDefaultTable)

        'AUTOLIBTable
        pExportFiler.ExportData("UK2_TPT_JalvitixSideRailAntiSag", AstSTEELAUTOMATIONLib.eRuleExportDataType.kExportSubactionDefaultTable)

        pExportFiler.ExportData(83906, AstSTEELAUTOMATIONLib.eRuleExportDataType.kExportRuleName)
    End Sub

    ''' <summary>
    ''' This rule needs the HSColdRolledJoints licence feature. It always reports success.
    ''' </summary>
    Public Overrides Function GetFeatureName(ByRef FeatureName As String) As Boolean
        'Get the License needed for this rule
        'In the Automation Kernel COM component, functions are provided to
        'handle gloabl license information. You call GetFeatureName to get the
        'License needed for this rule.
        FeatureName = "HSColdRolledJoints"
        Return True
    End Function

    Public Overrides Sub InvalidFeature(ByVal reserved As Integer)
    End Sub
End Class
