Imports ASBaseLibrary

''' <summary>
''' COM-visible apex tie rule for Mivira purlins. COM clients identify it by these GUIDs, so changing
''' them makes it a different COM class.
''' </summary>
<ComClass(MiviraApexTie.ClassId, MiviraApexTie.InterfaceId, MiviraApexTie.EventsId)> _
Public NotInheritable Class MiviraApexTie
    Inherits ApexTieLanriLor

#Region "COM GUIDs"
    Public Const ClassId As String = "9EAD2CD6-2883-4007-8861-B533D45C6470"
    Public Const InterfaceId As String = "6CCF76D3-2E91-49DB-BB12-0A04F2D032D9"
    Public Const EventsId As String = "97EBD68B-D744-43F9-92C4-AF8500AD37D3"
#End Region

    Public Sub New()
        MyBase.New(eManufacturerAndType.kMivira)
    End Sub

    ''' <summary>
    ''' Exports the defaults table, the one the base constructor chose for this manufacturer.
    ''' </summary>
    Public Overrides Sub GetExportData(ByVal pExportFiler As AstSTEELAUTOMATIONLib.IRuleExportFiler)
        pExportFiler.ExportData(DefaultsTableName, AstSTEELAUTOMATIONLib.eRuleExportDataType.eRuleExportDataTypeTable)
    End Sub

    ''' <summary>
    ''' This rule needs the HSColdRolledJoints licence feature. It always reports success.
    ''' </summary>
    Public Overrides Function GetFeatureName(ByRef FeatureName As String) As Boolean
        FeatureName = "HSColdRolledJoints"
        Return True
    End Function

    Public Overrides Sub InvalidFeature(ByVal reserved As Integer)
    End Sub
End Class
