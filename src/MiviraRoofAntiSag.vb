' Adapts the inherited roof anti-sag joint to one manufacturer by setting its template and
' defaults tables, dialog caption and version in the constructor. It reports a fixed feature name
' and passes export straight to the base class.
Option Explicit On
Option Strict On

Imports ASBaseLibrary
Imports Microsoft.VisualBasic.ComClassAttribute

<ComClass("4E4A2F51-1A8A-4FEA-BD4D-9C893EA25601", "1A2E26F2-52A3-43DC-B27C-EDF5A7E69E5D", "558079AE-6718-468C-9BF6-FC08501A2A42")> Public Class MiviraRoofAntiSag
    Inherits RoofAntiSagType1

    ''' <summary>
    ''' These three values repeat the ComClass attribute identifiers and must stay identical to
    ''' them.
    ''' </summary>
    Public Const ClassId As String = "4E4A2F51-1A8A-4FEA-BD4D-9C893EA25601"
	Public Const InterfaceId As String = "1A2E26F2-52A3-43DC-B27C-EDF5A7E69E5D"
	Public Const EventsId As String = "558079AE-6718-468C-9BF6-FC08501A2A42"

	Public Sub New()

		MyBase.New()


		' Adjust the name of the template table to be specific to this factory

		Me.TemplateTableName = "UK2_TPT_MiviraRoofAntiSag"
		Me.DefaultsTableName = "UK2_DFT_MiviraCRAccessories"

		Me.JointDialogCaption = 83907
		Me.ManufacturerName = "Mivira"
		Me.Version = 1

    End Sub

    Overrides Sub GetExportData(ByVal pExportFiler As AstSTEELAUTOMATIONLib.IRuleExportFiler)

        MyBase.GetExportData(pExportFiler)

    End Sub

    Overrides Function GetFeatureName(ByRef FeatureName As String) As Boolean
        ' Fills the ByRef name and always returns True.
        FeatureName = "HSColdRolledJoints"
        Return True
    End Function

    Overrides Sub InvalidFeature(ByVal reserved As Integer)

    End Sub
End Class
