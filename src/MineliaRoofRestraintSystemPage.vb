Option Explicit On

Imports AstSTEELAUTOMATIONLib
Imports ASBaseLibrary

Public Class MineliaRoofRestraintSystemPage

	Inherits ASPropertyPageBase

	''' <summary>
	''' True while controls are filled from the rule. Setting stringKey or DoubleValue can raise
	''' the change events, and the handlers check this flag so that loading never writes back,
	''' saves or rebuilds.
	''' </summary>
	Private m_IsInitialising As Boolean

	' Constructor doesn't do much in Win Forms

	Public Sub New()
		MyBase.New()

		'This call is required by the Win Form Designer.
		InitializeComponent()
		' Runs after InitializeComponent because it needs the ActiveX controls created there.
		ScaleAxHostControls()

	End Sub

	Public Overrides Property CurrentRule() As ASRuleBase

		' Connect this page to the given rule object.
		' Note: 'Set' is called by DialogView before our panel is displayed, but 'Get' is
		' called by DialogMgr just before the dialog is OK'ed (after 'Set')

		Get
			Return m_CurrentRule
		End Get

		Set(ByVal RuleIn As ASRuleBase)

			Try

				' Update the rule we're linked to

				m_CurrentRule = RuleIn
				' With no rule, the controls keep their current contents and the table names
				' are left unqualified.
				If m_CurrentRule Is Nothing Then
					Exit Property
				End If

				' Qualify each combo's table name with the rules DSN before the keys are
				' assigned below.
				RestraintSystemTypeList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(RestraintSystemTypeList.tableName)
				CladdingTypeTypeList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(CladdingTypeTypeList.tableName)
				RestraintStaggerPositionList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(RestraintStaggerPositionList.tableName)
				RoofConditionList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(RoofConditionList.tableName)

				' Update our display

				UpdateThisPageDisplay()
				' Must follow UpdateThisPageDisplay, because the valley check enablement reads
				' RoofConditionList.stringKey, which is set there.
				UpdateDisplay()

			Catch ex As Exception

				' Any failure while linking is shown to the user and not rethrown; the page
				' may then be partly filled.
				MsgBox(ex.Message)

			End Try

		End Set

	End Property

	Private Sub UpdateThisPageDisplay()

		' Update our display. This should set up all variables declared in the parent class

		Me.m_IsInitialising = True

		' Reload the rule from the joint first so every control below shows stored values,
		' including ones just saved by a handler.
		Me.m_CurrentRule.Joint.LoadData(Me.m_CurrentRule)

		Me.RestraintSystemTypeList.stringKey = CStr(Me.m_CurrentRule("RoofSystemType").Value)
		Me.SettingOut1Edit.DoubleValue = CDbl(Me.m_CurrentRule("SettingOut1").Value)
		Me.SettingOut2Edit.DoubleValue = CDbl(Me.m_CurrentRule("SettingOut2").Value)
		Me.SettingOut3Edit.DoubleValue = CDbl(Me.m_CurrentRule("SettingOut3").Value)
		Me.SettingOut3Edit.Enabled = False

		Me.RoofConditionList.stringKey = CStr(m_CurrentRule("RoofCondition").Value)


		'Use int value to set checkbox state
		If Me.m_CurrentRule("ValleyCondition").Value = 1 Then
			ValleyConditionCheck.Value = True
		Else
			ValleyConditionCheck.Value = False
		End If

		Me.CladdingTypeTypeList.stringKey = CStr(Me.m_CurrentRule("CladdingType").Value)

		' Only the UserDefined system type lets the user edit setting out 1 and 2;
		' SettingOut3Edit is read-only in every case.
		If Me.RestraintSystemTypeList.stringKey = "UserDefined" Then
			'This must be a user defined Sag Bar or Base type. We can edit the settings out.
			Me.SettingOut1Edit.Enabled = True
			Me.SettingOut2Edit.Enabled = True
		Else
			Me.SettingOut1Edit.Enabled = False
			Me.SettingOut2Edit.Enabled = False
			Me.SettingOut3Edit.Enabled = False
		End If


		Me.m_IsInitialising = False

	End Sub

	Overrides Sub UpdateDisplay()

		' Update our display
		' This should set up all variables usually declared in the parent class

		Me.m_IsInitialising = True

		Me.RestraintStaggerPositionList.stringKey = CStr(Me.m_CurrentRule("RestraintStaggerPosition").Value)

		'If roof is MonoPitch or Standard, add valley condition property
		If Me.RoofConditionList.stringKey = "Standard" OrElse Me.RoofConditionList.stringKey = "MonoPitch" Then
			Me.ValleyConditionCheck.Enabled = True
		Else
			Me.ValleyConditionCheck.Enabled = False
		End If

		Me.m_IsInitialising = False

	End Sub

	Private Sub RestraintSystemTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestraintSystemTypeList.SelChange

		' Update the rule from the control values. 

		If Not Me.m_IsInitialising AndAlso Me.m_CurrentRule("RoofSystemType").Value <> Me.RestraintSystemTypeList.stringKey Then

			Me.m_CurrentRule("RoofSystemType").Value = Me.RestraintSystemTypeList.stringKey
			Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

			' Refresh before the rebuild so the setting out edits are enabled or disabled for
			' the new type.
			UpdateThisPageDisplay()

			Me.m_CurrentRule.Joint.UpdateDrivenConstruction()

		End If

	End Sub

	Private Sub SettingOut1Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingOut1Edit.ValueChanged

		' Update the rule from the control values. 

		If Not Me.m_IsInitialising AndAlso Me.m_CurrentRule("SettingOut1").Value <> Me.SettingOut1Edit.DoubleValue Then

			Me.m_CurrentRule("SettingOut1").Value = Me.SettingOut1Edit.DoubleValue
			Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

			Me.m_CurrentRule.Joint.UpdateDrivenConstruction()
			
			' Refreshing after the rebuild reloads the rule through LoadData, so the page
			' shows what the joint now holds.
			UpdateThisPageDisplay()
		End If

	End Sub

	Private Sub SettingOut2Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingOut2Edit.ValueChanged

		' Update the rule from the control values. 

		If Not Me.m_IsInitialising AndAlso Me.m_CurrentRule("SettingOut2").Value <> Me.SettingOut2Edit.DoubleValue Then

			Me.m_CurrentRule("SettingOut2").Value = Me.SettingOut2Edit.DoubleValue
			Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

			Me.m_CurrentRule.Joint.UpdateDrivenConstruction()
			
			UpdateThisPageDisplay()
		End If

	End Sub

	Private Sub CladdingTypeTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles CladdingTypeTypeList.SelChange

		' Update the rule from the control values. 

		If Not Me.m_IsInitialising AndAlso Me.m_CurrentRule("CladdingType").Value <> Me.CladdingTypeTypeList.stringKey Then

			Me.m_CurrentRule("CladdingType").Value = Me.CladdingTypeTypeList.stringKey
			Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

			Me.m_CurrentRule.Joint.UpdateDrivenConstruction()
			
			UpdateThisPageDisplay()
		End If

	End Sub

	Private Sub RestraintStaggerPositionList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestraintStaggerPositionList.SelChange

		' Update the rule from the control values. 

		If Not Me.m_IsInitialising AndAlso Me.m_CurrentRule("RestraintStaggerPosition").Value <> Me.RestraintStaggerPositionList.stringKey Then

			Me.m_CurrentRule("RestraintStaggerPosition").Value = Me.RestraintStaggerPositionList.stringKey
			Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

			Me.m_CurrentRule.Joint.UpdateDrivenConstruction()
			
			
		End If

	End Sub

	Private Sub RoofConditionList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles RoofConditionList.SelChange

		' Update the rule from the control values.

		If Not Me.m_IsInitialising AndAlso Me.m_CurrentRule("RoofCondition").Value <> Me.RoofConditionList.stringKey Then

			Me.m_CurrentRule("RoofCondition").Value = Me.RoofConditionList.stringKey

			Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

			Me.m_CurrentRule.Joint.UpdateDrivenConstruction()
			
			' The valley check is enabled for the new condition.
			UpdateDisplay()
		End If

	End Sub

	Private Sub ValleyConditionCheck_ClickEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValleyConditionCheck.ClickEvent

		' Update the rule from the control values.

		' Note that this sets and saves the rule's value to int even though it requires a 
		' boolean value. This is because when saved as a boolean, Webstar requires 1/0 to save
		' as TRUE/FALSE. Therefore we need to work with a 1/0 value.

		If Not Me.m_IsInitialising Then
			' The two guards skip the update when the stored 1/0 already matches the checkbox,
			' so only a real change saves and rebuilds.
			If Not (Me.m_CurrentRule("ValleyCondition").Value = 1 AndAlso ValleyConditionCheck.Value) Then

				If Not (Me.m_CurrentRule("ValleyCondition").Value = 0 AndAlso Not ValleyConditionCheck.Value) Then

					If ValleyConditionCheck.Value Then
						Me.m_CurrentRule("ValleyCondition").Value = 1
					ElseIf Not ValleyConditionCheck.Value Then
						Me.m_CurrentRule("ValleyCondition").Value = 0
					End If

					Me.m_CurrentRule.Joint.SaveData(Me.m_CurrentRule)

					Me.m_CurrentRule.Joint.UpdateDrivenConstruction()

				End If
			End If
		End If

	End Sub

	Public Overrides Sub SetControlResourceStrings()

		' Set the pictures in the picture frames

		Me.RestraintSystemPicture.Key = &H51EB

	End Sub
End Class
