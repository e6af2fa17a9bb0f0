' Shows a strut system rule's settings on a property page and writes user edits back to it.
' Assigning CurrentRule qualifies the two lists' table names and calls UpdateThisFormDisplay,
' which reloads the rule from its joint and copies the strut type, four setting-out values and
' cladding type into the controls. Each change handler copies the new value into the rule only
' when it differs, saves through the joint and rebuilds driven construction; all but the cladding
' handler then redisplay. m_IsInitialising is raised while the code fills controls so those writes
' are not taken as user edits.
Option Strict Off
Option Explicit On 

Imports ASBaseLibrary
Imports AstSTEELAUTOMATIONLib
Imports System.Windows.Forms
Imports DSCODBCCOMLib

Public Class StrutSystemPage
    Inherits ASPropertyPageBase

    ''' <summary>
    ''' True while the page itself writes rule values into the controls; every change handler
    ''' returns early while it is set, so those writes are not sent back to the rule.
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
            ' Assigning Nothing stores it and leaves the controls as they were; any other rule
            ' fills every control before the page is used.
            Try
                m_CurrentRule = Value
                If m_CurrentRule Is Nothing Then
                    Exit Property
                End If

                m_IsInitialising = True

                'Add DataServer name to Astor Rule Tables
                CladdingRestraintList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(CladdingRestraintList.tableName)
                StrutSystemTypeList.tableName = GeneralHelpers.AddAstorRulesDSNToTableName(StrutSystemTypeList.tableName)

                UpdateThisFormDisplay()

                m_IsInitialising = False
            Catch exc As Exception
                Throw
            End Try
        End Set
    End Property

    Private Sub UpdateThisFormDisplay()
        Dim newParams As CreateParams = CreateParams
        Dim nextForm As Form = CType(Parent, Form)
        m_IsInitialising = True

        ' Reloads the rule from the joint so the controls show the joint's current data.
        CurrentRule.Joint.LoadData(CurrentRule)

        'Extract the values from the joint and present them on the form
        StrutSystemTypeList.stringKey = CStr(CurrentRule("StrutSystemType").Value)
        SettingOut1Edit.DoubleValue = CurrentRule("SettingOut1").Value
        SettingOut2Edit.DoubleValue = CurrentRule("SettingOut2").Value
        SettingOut3Edit.DoubleValue = CurrentRule("SettingOut3").Value
        SettingOut4Edit.DoubleValue = CurrentRule("SettingOut4").Value
        ' Settings 3 and 4 start disabled and only the UserDefined type enables 1, 2 and 3, so 4
        ' is never editable here and any other type leaves 1, 2 and 3 read-only.
        SettingOut3Edit.Enabled = False
        SettingOut4Edit.Enabled = False

        CladdingRestraintList.stringKey = CStr(CurrentRule("CladdingType").Value)
        If (StrutSystemTypeList.stringKey = "UserDefined") Then
            SettingOut1Edit.Enabled = True
            SettingOut2Edit.Enabled = True
            SettingOut3Edit.Enabled = True
        Else
            SettingOut1Edit.Enabled = False
            SettingOut2Edit.Enabled = False
        End If

        m_IsInitialising = False
    End Sub

    Private Sub StrutSystemTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles StrutSystemTypeList.SelChange
        ' Redisplays after saving because which setting-out boxes are enabled depends on the strut
        ' system type.
        If Not m_IsInitialising AndAlso StrutSystemTypeList.stringKey <> CurrentRule("StrutSystemType").Value Then
            CurrentRule("StrutSystemType").Value = StrutSystemTypeList.stringKey
            CurrentRule.Joint.SaveData(CurrentRule)
            CurrentRule.Joint.UpdateDrivenConstruction()
            UpdateThisFormDisplay()
        End If
    End Sub

    Private Sub SettingOut1Edit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOut1Edit.ValueChanged
        Try
            If m_IsInitialising Then Exit Sub

            ' Rejects the edit when settings 1, 2 and 3 would all be zero; the rule is still
            ' unchanged, so the catch block's redisplay restores the stored value. With 2 and 3 at
            ' 0, typing 0 into 1 shows the message and puts the old value back.
            If SettingOut1Edit.DoubleValue = 0 AndAlso SettingOut2Edit.DoubleValue = 0 AndAlso SettingOut3Edit.DoubleValue = 0 Then
                Throw New Exception(GeneralHelpers.DatabaseUtilities.GetGUIString(83555))
            End If

            'If spacing the same then skip it!
            If SettingOut1Edit.DoubleValue = CurrentRule("SettingOut1").Value Then
                Return

            Else
                ' The value goes into the rule, is saved to the joint and the construction is
                ' rebuilt before the controls are refreshed from the reloaded data.
                CurrentRule("SettingOut1").Value = SettingOut1Edit.DoubleValue
                CurrentRule.Joint.SaveData(CurrentRule)

                CurrentRule.Joint.UpdateDrivenConstruction()

                UpdateThisFormDisplay()

                Me.InvalidInputIndicator.SetError(sender, "")
            End If
        Catch exc As Exception

            ' Any failure, including the all-zero check, is shown as an information box; the
            ' redisplay runs with m_IsInitialising set, so restoring the value is not saved again.
            MsgBox(exc.Message, MsgBoxStyle.Information)
            UpdateThisFormDisplay()
            sender.Focus()
        End Try
    End Sub

    Private Sub SettingOut2Edit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOut2Edit.ValueChanged
        Try
            If m_IsInitialising Then Exit Sub

            If SettingOut1Edit.DoubleValue = 0 AndAlso SettingOut2Edit.DoubleValue = 0 AndAlso SettingOut3Edit.DoubleValue = 0 Then
                Throw New Exception(GeneralHelpers.DatabaseUtilities.GetGUIString(83555))
            End If

            'If spacing the same then skip it!
            If SettingOut2Edit.DoubleValue = CurrentRule("SettingOut2").Value Then
                Return

            Else
                CurrentRule("SettingOut2").Value = SettingOut2Edit.DoubleValue
                CurrentRule.Joint.SaveData(CurrentRule)

                CurrentRule.Joint.UpdateDrivenConstruction()

                UpdateThisFormDisplay()

                Me.InvalidInputIndicator.SetError(sender, "")
            End If
        Catch exc As Exception

            MsgBox(exc.Message, MsgBoxStyle.Information)
            UpdateThisFormDisplay()
            sender.Focus()
        End Try
    End Sub

    Private Sub SettingOut3Edit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOut3Edit.ValueChanged
        Try
            If m_IsInitialising Then Exit Sub

            If SettingOut1Edit.DoubleValue = 0 AndAlso SettingOut2Edit.DoubleValue = 0 AndAlso SettingOut3Edit.DoubleValue = 0 Then
                ' Focus moves here before the message appears; the catch block focuses the sender
                ' again afterwards.
                SettingOut3Edit.Focus()
                Throw New Exception(GeneralHelpers.DatabaseUtilities.GetGUIString(83555))
            End If

            'If spacing the same then skip it!
            If SettingOut3Edit.DoubleValue = CurrentRule("SettingOut3").Value Then
                Return

            Else
                CurrentRule("SettingOut3").Value = SettingOut3Edit.DoubleValue
                CurrentRule.Joint.SaveData(CurrentRule)

                CurrentRule.Joint.UpdateDrivenConstruction()

                UpdateThisFormDisplay()

                Me.InvalidInputIndicator.SetError(sender, "")
            End If
        Catch exc As Exception

            MsgBox(exc.Message, MsgBoxStyle.Information)
            UpdateThisFormDisplay()
            sender.Focus()
        End Try
    End Sub

    Private Sub CladdingRestraintList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles CladdingRestraintList.SelChange
        ' No redisplay follows, since the cladding choice does not change which controls are
        ' enabled.
        If Not m_IsInitialising AndAlso CladdingRestraintList.stringKey <> CurrentRule("CladdingType").Value Then
            CurrentRule("CladdingType").Value = CladdingRestraintList.stringKey
            CurrentRule.Joint.SaveData(CurrentRule)
            CurrentRule.Joint.UpdateDrivenConstruction()
        End If
    End Sub

    Public Overrides Sub SetControlResourceStrings()
        StrutSystemPicture.Key = eGUIStringID.kCladdingRestraintPicture

    End Sub
End Class
