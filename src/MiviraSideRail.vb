' Defines a COM-visible Mivira side-rail anti-sag joint that keeps the SideRailAntiSagType1
' behaviour and supplies only its own table names, dialog caption, manufacturer and version.
Option Strict Off
Option Explicit On

Imports System
Imports AstSTEELAUTOMATIONLib

<ComClass(MiviraSideRail.ClassId, MiviraSideRail.InterfaceId, MiviraSideRail.EventsId)> Public NotInheritable Class MiviraSideRail : Inherits DalleLor.SideRailAntiSagType1

  Public Const ClassId As String = "6CCCDE08-07A5-4757-84C8-BF49E721DECC"
  Public Const InterfaceId As String = "AF07BFFC-0FCA-44A0-9D77-916024DE2CE2"
  Public Const EventsId As String = "F2F438F0-3478-4825-8F3B-0E589B4768AE"

  ''' <summary>
  ''' The same two table names and caption number are repeated in GetExportData, so a change here
  ''' must be made there as well.
  ''' </summary>
  Public Sub New()
    Me.TemplateTableName = "UK2_TPT_MiviraSideRailAntiSag"
    Me.DefaultsTableName = "UK2_DFT_MiviraCRAccessories"
    Me.JointDialogCaption = 83900L
    Me.ManufacturerName = "Mivira"
    Me.Version = 1
  End Sub

#Region " Overrides "

  Public Overrides Sub GetExportData(ByVal pExportFiler As IRuleExportFiler)
    MyBase.GetExportData(pExportFiler)
    pExportFiler.ExportData("UK2_DFT_MiviraCRAccessories", eRuleExportDataType.eRuleExportDataTypeTable)   ' Defaults
    pExportFiler.ExportData("UK2_TPT_MiviraSideRailAntiSag", eRuleExportDataType.eRuleExportDataTypeTable)
    pExportFiler.ExportData(83900, eRuleExportDataType.eRuleExportDataTypeString)
  End Sub

  ''' <summary>
  ''' Always reports the cold-rolled joints feature name and returns True.
  ''' </summary>
  Public Overrides Function GetFeatureName(ByRef FeatureName As String) As Boolean
    FeatureName = "HSColdRolledJoints"
    Return True
  End Function


  Public Overrides Sub InvalidFeature(ByVal reserved As Int32)
  End Sub

#End Region

End Class
