Imports ASBaseLibrary

''' <summary>
''' COM-visible apex tie rule for Jalvitix purlins. COM clients identify it by these GUIDs, so changing
''' them makes it a different COM class.
''' </summary>
<ComClass(JalvitixApexTie.ClassId, JalvitixApexTie.InterfaceId, JalvitixApexTie.EventsId)> _
Public NotInheritable Class JalvitixApexTie
    Inherits ApexTieLanriLor

#Region "COM GUIDs"
    Public Const ClassId As String = "8D43CB2A-9E04-4863-AF16-4887B5F77C2E"
    Public Const InterfaceId As String = "ACD4ADEC-745A-4930-BDF3-D1C90B430F5F"
    Public Const EventsId As String = "328E0520-458E-4276-8FD4-B84A64A3D46B"
#End Region

    Public Sub New()
        MyBase.New(eManufacturerAndType.kJalvitix)
    End Sub

    ''' <summary>
    ''' Exports the defaults table, the one the base constructor chose for this manufacturer.
    ''' </summary>
    Public Overrides Sub GetExportData(ByVal pExportFiler As AstSTEELAUTOMATIONLib.IRuleExportFiler)
        pExportFiler.ExportData(DefaultsTableName, AstSTEELAUTOMATIONLib.eRuleExportDataType.kExportSubactionDefaultTable)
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
