Option Strict Off
Option Explicit On 

Imports AstSTEELAUTOMATIONLib
Imports ASBaseLibrary
Imports DSCODBCCOMLib
Imports System
Imports System.Runtime.InteropServices
''' <summary>
''' Roof anti-sag rule. It shares its defaults table with the side rail rule.
''' </summary>
<ComClass(JalvitixRoofAntiSag.ClassId, JalvitixRoofAntiSag.InterfaceId, JalvitixRoofAntiSag.EventsId)> _
Public Class JalvitixRoofAntiSag
    Inherits RoofAntiSagType1

#Region "COM GUIDs"
Public Const ClassId As String = "B7DA39C9-9A4F-4D75-95DC-784B96A56170"
Public Const InterfaceId As String = "614ACCFF-6B57-43C6-B8EE-62E1FAAD1588"
Public Const EventsId As String = "704828FC-6044-45A9-B90D-47014DE89FB8"
#End Region

Public Sub New()
    MyBase.New()
    TemplateTableName = "UK2_TPT_JalvitixRoofAntiSag"
    DefaultsTableName = "UK2_DFT_JalvitixCRAccessories"
    JointDialogCaption = 83908 'Roof Anti-Sag
    ManufacturerName = "Jalvitix"
    Version = 1
End Sub

''' <summary>
''' Empty, and MyBase.GetExportData is not called, so this rule exports nothing.
''' </summary>
Public Overrides Sub GetExportData(ByVal pExportFiler As AstSTEELAUTOMATIONLib.IRuleExportFiler)

End Sub

''' <summary>
''' Needs the same licence feature as the side rail rule.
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
