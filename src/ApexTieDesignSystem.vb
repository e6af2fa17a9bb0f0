Option Strict Off
Option Explicit On

Imports ASBaseLibrary

''' <summary>
''' The apex tie page: where the ties go (mid span, third span or user set-outs) and on which side
''' of the purlin holes they sit. When the ties were picked from an existing design system, only
''' the placement can change.
''' </summary>
Public Class ApexTieDesignSystem
    Inherits ASPropertyPageBase

    ''' <summary>
    ''' True while the form copies rule values into its controls, so the handlers ignore those
    ''' writes instead of saving them back as user edits.
    ''' </summary>
    Dim m_IsInitialising As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ScaleAxHostControls()
    End Sub

    Public Overrides Property CurrentRule() As ASRuleBase
        Get
            Return m_CurrentRule
        End Get
        Set(ByVal Value As ASRuleBase)
            m_CurrentRule = Value
            If m_CurrentRule Is Nothing Then
                Exit Property
            End If

            m_IsInitialising = True

            'Add DataServer name to Astor Rule Tables
            ApexSystemTypeList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(ApexSystemTypeList.tableName)
            ApexTiePlacementList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(ApexTiePlacementList.tableName)

            UpdateDisplay()
        End Set
    End Property

    ''' <summary>
    ''' Refreshes the controls from the joint's stored data. SettingOut3 is the length left over and
    ''' is never editable; SettingOut1 and SettingOut2 only for "UserDefined" ties of the rule's own
    ''' design.
    ''' </summary>
    Public Overrides Sub UpdateDisplay()
        m_IsInitialising = True

        CurrentRule.Joint.LoadData(CurrentRule)

        Dim DesignSystemExist As Boolean = CurrentRule(ApexTieLanriLor.JS_DESIGN_SYSTEM_EXIST).Value = eDesignSystemExist.kDSExist
        ApexSystemTypeList.stringKey = CStr(CurrentRule(ApexTieLanriLor.J1_TIE_POSITIONS).Value)
        SettingOut1Edit.DoubleValue = CurrentRule(ApexTieLanriLor.J1_TIE_SETOUT_1_USER_DEFINED).Value
        SettingOut2Edit.DoubleValue = CurrentRule(ApexTieLanriLor.J1_TIE_SETOUT_2_USER_DEFINED).Value
        SettingOut3Edit.DoubleValue = CurrentRule(ApexTieLanriLor.J1_TIE_SETOUT_3_USER_DEFINED).Value
        ApexTiePlacementList.stringKey = CStr(CurrentRule(ApexTieLanriLor.J1_TIE_PLACEMENT).Value)

        ApexSystemTypeList.Enabled = Not DesignSystemExist
        SettingOut1Edit.Enabled = Not DesignSystemExist AndAlso ApexSystemTypeList.stringKey = "UserDefined"
        SettingOut2Edit.Enabled = SettingOut1Edit.Enabled
        SettingOut3Edit.Enabled = False
        ApexTiePicture.Key = If(DesignSystemExist, 20447, 20448)

        m_IsInitialising = False
    End Sub

    ''' <summary>
    ''' Writes an edited value unless the page is loading or the value is unchanged, saves it in
    ''' the joint, runs the joint again and redisplays.
    ''' </summary>
    Private Sub Store(ByVal Name As String, ByVal Value As Object)
        If m_IsInitialising OrElse Value = CurrentRule(Name).Value Then Return
        Try
            CurrentRule(Name).Value = Value
            CurrentRule.Joint.SaveData(CurrentRule)
            CurrentRule.Joint.UpdateDrivenConstruction()
        Catch exc As Exception
            MsgBox(exc.Message, MsgBoxStyle.Information)
        End Try
        UpdateDisplay()
    End Sub

    Private Sub ApexSystemTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApexSystemTypeList.SelChange
        Store(ApexTieLanriLor.J1_TIE_POSITIONS, ApexSystemTypeList.stringKey)
    End Sub

    Private Sub SettingOut1Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingOut1Edit.ValueChanged
        Store(ApexTieLanriLor.J1_TIE_SETOUT_1_USER_DEFINED, SettingOut1Edit.DoubleValue)
    End Sub

    Private Sub SettingOut2Edit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SettingOut2Edit.ValueChanged
        Store(ApexTieLanriLor.J1_TIE_SETOUT_2_USER_DEFINED, SettingOut2Edit.DoubleValue)
    End Sub

    Private Sub ApexTiePlacementList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ApexTiePlacementList.SelChange
        Store(ApexTieLanriLor.J1_TIE_PLACEMENT, ApexTiePlacementList.stringKey)
    End Sub
End Class
