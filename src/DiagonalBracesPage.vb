Option Strict Off
Option Explicit On

Imports System.Configuration
Imports ASBaseLibrary.GeneralHelpers

Imports ASBaseLibrary
Imports AstSTEELAUTOMATIONLib

Partial Public Class DiagonalBracesPage
    Inherits ASPropertyPageBase

    ''' <summary>
    ''' This starts True so control events raised before a rule is bound never write to the rule.
    ''' </summary>
    Private m_IsInitialising As Boolean = True
    ''' <summary>
    ''' These are set from the rule's base type in CurrentRule and select the side-rail or purlin
    ''' property names used throughout the page.
    ''' </summary>
    Private P_DIAGONAL_BRACE_LEVELS As String
    Private P_NUMBER_OF_MEMBERS As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Call this to scale appropriately if on a different screen resolution
        ' to the one it was designed for.
        ScaleAxHostControls()

    End Sub

    ''' <summary>
    ''' Setting a rule picks the property names, fills the level list and shows the values. Setting
    ''' Nothing only stores it and leaves the controls untouched.
    ''' </summary>
    Public Overrides Property CurrentRule() As ASRuleBase
        Set(ByVal Value As ASRuleBase)

            Try
                m_CurrentRule = Value

                If m_CurrentRule Is Nothing Then

                    Exit Property

                End If

                ' Append the correct dsn to table name
                ' NOTE: this needs to be done before calling SetResources()
                TopFixingRightList.tableName = AddAstorRulesDSNToTableName(TopFixingRightList.tableName)
                TopFixingLeftList.tableName = AddAstorRulesDSNToTableName(TopFixingLeftList.tableName)

                ' Only the immediate base type is compared, so a rule class two levels below
                ' either type matches neither branch and leaves the property names unset.
                If m_CurrentRule.GetType.BaseType.Name = "SideRailAntiSagType1" Then
                    FirstSetLowerRailLevelLabel.Text = DatabaseUtilities.GetUPSString(83925)
                    P_DIAGONAL_BRACE_LEVELS = "DiagonalBraceRailLevels"
                    P_NUMBER_OF_MEMBERS = "NumberOfRails"
                    DiagonalBraceBitmapCommon.Key = 20964

                ElseIf m_CurrentRule.GetType.BaseType.Name = "RoofAntiSagType1" Then
                    FirstSetLowerRailLevelLabel.Text = DatabaseUtilities.GetUPSString(83937)
                    P_DIAGONAL_BRACE_LEVELS = "DiagonalBracePurlinLevels"
                    P_NUMBER_OF_MEMBERS = "NumberOfPurlins"

                    ' Roof Anti Sag doesn't have a top fixing nor a ddb fixing offset
                    TopFixingLeftList.Visible = False
                    TopFixingRightList.Visible = False
                    DDBFixingOffsetEdit.Visible = False

                    DiagonalBraceBitmapCommon.Key = 20975
                End If

                ' SetResourceStrings must run before UpdateDisplay, because UpdateDisplay ticks
                ' levels by index and drops any level beyond the items already in the list.
                m_IsInitialising = True
                SetResourceStrings()
                UpdateDisplay()
                m_IsInitialising = False

            Catch ex As Exception

                Throw ex

            End Try

        End Set
        Get

            Return m_CurrentRule

        End Get
    End Property

    ''' <summary>
    ''' This reloads the rule from the model and refreshes every control. The flag stays True
    ''' throughout so the control events raised here do not save back.
    ''' </summary>
    Public Overrides Sub UpdateDisplay()

        ' prevent events from firing
        m_IsInitialising = True

        ' load the current rule with data from the steelwork model
        CType(m_CurrentRule.Joint, IJoint).LoadData(m_CurrentRule)

        ' Get the diagonal brace levels
        Dim lvTxt() As String = CStr(m_CurrentRule(P_DIAGONAL_BRACE_LEVELS).Value).Split(",")
        Dim lvnum As Long

        Dim Txt As String

        ' Start by ensuring that all list items are clear
        Dim i As Long
        ' Every item is cleared first because UpdateDisplay can run again on an already filled
        ' list.
        For i = 0 To DiagonalBraceRailLevelsList.Items.Count - 1 Step 1
            DiagonalBraceRailLevelsList.SetItemCheckState(i, CheckState.Unchecked)
        Next i

        ' Set the checkstate of those listitems we want to be ticked
        For Each Txt In lvTxt
            ' Stored levels are 1-based and comma separated, so "1,3" ticks items 0 and 2. Empty
            ' entries are skipped, numbers outside 1 to Items.Count are ignored, and a non-numeric
            ' entry makes CLng throw.
            If Txt <> "" Then
                lvnum = CLng(Txt)
                If lvnum > 0 And lvnum <= DiagonalBraceRailLevelsList.Items.Count Then
                    DiagonalBraceRailLevelsList.SetItemCheckState(lvnum - 1, CheckState.Checked)
                End If
            End If
        Next


        ' set up the first rail level combo to display the text after the
        ' last rail bracing level
        FirstSetLowerRailLevelList.Items.Clear()
        ' The combo only displays the stored level string as its single item, for example "1,3".
        ' The actual editing is done in the checked list.
        FirstSetLowerRailLevelList.Items.Add(m_CurrentRule(P_DIAGONAL_BRACE_LEVELS).Value)
        FirstSetLowerRailLevelList.SelectedIndex = 0

        ' A list type of 1 selects UK_CMB_TopFixing and any other value the _2 table. The table is
        ' set before the stringKey assignments below.
        If m_CurrentRule("TopFixingListTypeLeft").Value = 1 Then
            TopFixingLeftList.tableName = "AstorRules.UK_CMB_TopFixing"
        Else
            TopFixingLeftList.tableName = "AstorRules.UK_CMB_TopFixing_2"
        End If

        If m_CurrentRule("TopFixingListTypeRight").Value = 1 Then
            TopFixingRightList.tableName = "AstorRules.UK_CMB_TopFixing"
        Else
            TopFixingRightList.tableName = "AstorRules.UK_CMB_TopFixing_2"
        End If

        ' Now ensure that the list box shows the correct entry based on current settings
        TopFixingLeftList.stringKey = m_CurrentRule("TopFixingLeft").Value
        TopFixingRightList.stringKey = m_CurrentRule("TopFixingRight").Value

        ' set the setting out values
        SettingOutXLeftEdit.DoubleValue = m_CurrentRule("SettingOutXLeft").Value
        SettingOutYLeftEdit.DoubleValue = m_CurrentRule("SettingOutYLeft").Value
        SettingOutXRightEdit.DoubleValue = m_CurrentRule("SettingOutXRight").Value
        SettingOutYRightEdit.DoubleValue = m_CurrentRule("SettingOutYRight").Value

        ' and ddb fixing offset
        DDBFixingOffsetEdit.DoubleValue = m_CurrentRule("DDBFixingOffset").Value

        ' The fixing type decides which setting out values apply. RailCleat disables both X and Y,
        ' and RigidFixCleat disables only X. An unknown key enables both and leaves the picture
        ' unchanged.
        Select Case TopFixingLeftList.stringKey
            Case "RigidFix" : SettingOutXLeftEdit.Enabled = True : SettingOutYLeftEdit.Enabled = True : DiagonalBraceBitmap1L.Key = 20956
            Case "RailCleat" : SettingOutXLeftEdit.Enabled = False : SettingOutYLeftEdit.Enabled = False : DiagonalBraceBitmap1L.Key = 20958
            Case "RigidFixPlate" : SettingOutXLeftEdit.Enabled = True : SettingOutYLeftEdit.Enabled = True : DiagonalBraceBitmap1L.Key = 20960
            Case "RigidFixCleat" : SettingOutXLeftEdit.Enabled = False : SettingOutYLeftEdit.Enabled = True : DiagonalBraceBitmap1L.Key = 20962
            Case Else : SettingOutXLeftEdit.Enabled = True : SettingOutYLeftEdit.Enabled = True
        End Select
        Select Case TopFixingRightList.stringKey
            Case "RigidFix" : SettingOutXRightEdit.Enabled = True : SettingOutYRightEdit.Enabled = True : DiagonalBraceBitmap1R.Key = 20957
            Case "RailCleat" : SettingOutXRightEdit.Enabled = False : SettingOutYRightEdit.Enabled = False : DiagonalBraceBitmap1R.Key = 20959
            Case "RigidFixPlate" : SettingOutXRightEdit.Enabled = True : SettingOutYRightEdit.Enabled = True : DiagonalBraceBitmap1R.Key = 20961
            Case "RigidFixCleat" : SettingOutXRightEdit.Enabled = False : SettingOutYRightEdit.Enabled = True : DiagonalBraceBitmap1R.Key = 20963
            Case Else : SettingOutXRightEdit.Enabled = True : SettingOutYRightEdit.Enabled = True
        End Select

        ' This must follow the right-hand Select Case, because equal setting outs overrides
        ' whatever enable state the right fixing type gave.
        If m_CurrentRule("TopFixingEqualBothSides").Value = 1 Then
            EqualSettingOutsCheck.Value = True
            SettingOutXRightEdit.Enabled = False
            SettingOutYRightEdit.Enabled = False
        Else
            EqualSettingOutsCheck.Value = False
        End If


        ' The right list is locked only when both sides are equal and both sides draw from the
        ' same table type.
        If m_CurrentRule("TopFixingEqualBothSides").Value = 1 AndAlso m_CurrentRule("TopFixingListTypeLeft").Value = m_CurrentRule("TopFixingListTypeRight").Value Then
            TopFixingRightList.Enabled = False
        Else
            TopFixingRightList.Enabled = True
        End If

        ' The DDB offset is editable only for a side-rail rule with 3 rows and strut type "RS".
        If m_CurrentRule.GetType.BaseType.Name = "SideRailAntiSagType1" AndAlso m_CurrentRule("NumberOfRows").Value = 3 AndAlso m_CurrentRule("StrutType").Value = "RS" Then
            DDBFixingOffsetEdit.Enabled = True
        Else
            DDBFixingOffsetEdit.Enabled = False
        End If

        ' For a cantilever roof only the side away from the restraint position is shown and
        ' editable.
        If m_CurrentRule.GetType.BaseType.Name = "RoofAntiSagType1" AndAlso m_CurrentRule("IsCantilever").Value = 1 Then

            ' remove the "equal setting out either side of purlin" option if it's cantilever
            EqualSettingOutsCheck.Visible = False

            ' Avoid messing with the settings out on the restraint poistion
            If m_CurrentRule("CantileverPurlinRestraintPosition").Value = "Left" Then

                SettingOutXLeftEdit.Visible = False
                SettingOutYLeftEdit.Visible = False
                SettingOutXRightEdit.Visible = True
                SettingOutYRightEdit.Visible = True

                ' Need to enable them because the fixing type or equal setting outs above may
                ' have disabled them.
                SettingOutXRightEdit.Enabled = True
                SettingOutYRightEdit.Enabled = True

                ' line up the remaining visible settings out so they appear as the same item
                SettingOutXRightEdit.Top = SettingOutXLeftEdit.Top
                SettingOutYRightEdit.Top = SettingOutYLeftEdit.Top

            Else

                SettingOutXLeftEdit.Visible = True
                SettingOutYLeftEdit.Visible = True

                ' Need to enable them because the fixing type above may have disabled them.
                SettingOutXLeftEdit.Enabled = True
                SettingOutYLeftEdit.Enabled = True

                SettingOutXRightEdit.Visible = False
                SettingOutYRightEdit.Visible = False

            End If

        End If

        ' set the initialisation flag to false
        m_IsInitialising = False

    End Sub

    Private Sub SetResourceStrings()

        ' Set resources
        Dim i As Short
        Dim lvNumPurlins As Integer


        ' One entry per level from 1 to NumberOfMembers - 1, so 5 rails gives 4 entries.
        ' SetSelected(0) below needs at least one item, so this expects at least two members.
        lvNumPurlins = m_CurrentRule(P_NUMBER_OF_MEMBERS).Value


        DiagonalBraceRailLevelsList.Items.Clear()
        For i = 1 To CShort(lvNumPurlins - 1)
            DiagonalBraceRailLevelsList.Items.Add(DatabaseUtilities.GetUPSString(83905) & " " & CStr(i), CheckState.Unchecked)
        Next


        ' The height is sized for one row per member and capped at the designer height of 182.
        ' With an ItemHeight of 13, 10 purlins gives 130 and 15 gives 195, which is cut to 182.
        DiagonalBraceRailLevelsList.Height = DiagonalBraceRailLevelsList.ItemHeight * lvNumPurlins
        If DiagonalBraceRailLevelsList.Height > 182 Then
            DiagonalBraceRailLevelsList.Height = 182
        End If

        ' The list is laid over the controls beneath the combo, so it must be on top to show as a
        ' dropdown.
        DiagonalBraceRailLevelsList.BringToFront()
        DiagonalBraceRailLevelsList.SetSelected(0, True)

    End Sub

    ''' <summary>
    ''' Every editor handler below follows this pattern. Changes are ignored while the page fills
    ''' itself, and saving is skipped when the value is unchanged, since each save also rebuilds the
    ''' model.
    ''' </summary>
    Private Sub TopFixingLeftList_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopFixingLeftList.SelChange

        If m_IsInitialising = True Then Exit Sub

        If TopFixingLeftList.stringKey = m_CurrentRule("TopFixingLeft").Value Then Exit Sub

        m_CurrentRule("TopFixingLeft").Value = TopFixingLeftList.stringKey

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub

    Private Sub SettingOutXLeftEdit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOutXLeftEdit.ValueChanged

        If m_IsInitialising = True Then Exit Sub

        ' Value is an Object, so under Option Strict Off this is a late-bound comparison with the
        ' Double.
        If m_CurrentRule("SettingOutXLeft").Value = SettingOutXLeftEdit.DoubleValue Then Exit Sub

        m_CurrentRule("SettingOutXLeft").Value = SettingOutXLeftEdit.DoubleValue

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub

    Private Sub SettingOutYLeftEdit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOutYLeftEdit.ValueChanged

        If m_IsInitialising = True Then Exit Sub

        If m_CurrentRule("SettingOutYLeft").Value = SettingOutYLeftEdit.DoubleValue Then Exit Sub

        m_CurrentRule("SettingOutYLeft").Value = SettingOutYLeftEdit.DoubleValue

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub

    Private Sub TopFixingRightList_SelChange(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TopFixingRightList.SelChange

        If m_IsInitialising = True Then Exit Sub

        If TopFixingRightList.stringKey = m_CurrentRule("TopFixingRight").Value Then Exit Sub

        m_CurrentRule("TopFixingRight").Value = TopFixingRightList.stringKey

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub

    Private Sub SettingOutXRightEdit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOutXRightEdit.ValueChanged

        If m_IsInitialising = True Then Exit Sub

        If m_CurrentRule("SettingOutXRight").Value = SettingOutXRightEdit.DoubleValue Then Exit Sub

        m_CurrentRule("SettingOutXRight").Value = SettingOutXRightEdit.DoubleValue

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub

    Private Sub SettingOutYRightEdit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingOutYRightEdit.ValueChanged

        If m_IsInitialising = True Then Exit Sub

        If m_CurrentRule("SettingOutYRight").Value = SettingOutYRightEdit.DoubleValue Then Exit Sub

        m_CurrentRule("SettingOutYRight").Value = SettingOutYRightEdit.DoubleValue

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub

    Private Sub DiagonalBraceRailLevelsList_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles DiagonalBraceRailLevelsList.LostFocus

        ' if the mouse down event is going to happen for this combo box then
        ' the rails list will already be visible and should stay that way
        ' so only hide it if the lost focus event was not caused by a click
        ' on the combo box.
        If FirstSetLowerRailLevelList.Focused Then

            DiagonalBraceRailLevelsList.Visible = True

        Else

            DiagonalBraceRailLevelsList.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' The combo acts as a toggle for the checked list, which stands in for its dropdown.
    ''' </summary>
    Private Sub FirstSetLowerRailLevelList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FirstSetLowerRailLevelList.MouseDown

        'The dropdown is cancelled by this method and the listbox is made visible
        FirstSetLowerRailLevelList.DroppedDown = False
        If DiagonalBraceRailLevelsList.Visible = False Then
            DiagonalBraceRailLevelsList.BringToFront()
            DiagonalBraceRailLevelsList.Visible = True
            DiagonalBraceRailLevelsList.Focus()
            DiagonalBraceRailLevelsList.Show()
            DiagonalBraceRailLevelsList.SetSelected(DiagonalBraceRailLevelsList.SelectedIndex, True)
        Else
            DiagonalBraceRailLevelsList.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Hiding the list is what commits the levels. Ticks only rebuild m_Levels and the combo text,
    ''' and the rule is saved and the model rebuilt once here, only when the string differs from the
    ''' stored one.
    ''' </summary>
    Private Sub DiagonalBraceRailLevelsList_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DiagonalBraceRailLevelsList.VisibleChanged

        If m_IsInitialising = True Then Exit Sub

        If Not DiagonalBraceRailLevelsList.Visible Then

            ' Focus goes back to the combo once the list closes.
            FirstSetLowerRailLevelList.Focus()

            If m_CurrentRule(P_DIAGONAL_BRACE_LEVELS).Value <> m_Levels Then

                m_CurrentRule(P_DIAGONAL_BRACE_LEVELS).Value = m_Levels
                ' Save the new data back to the rule
                CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)
                ' update the model with the new setting
                CType(CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

            End If

        End If

    End Sub
    Private Sub FirstSetLowerRailLevelLabel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FirstSetLowerRailLevelLabel.MouseDown

        DiagonalBraceRailLevelsList.Visible = False

    End Sub
    ''' <summary>
    ''' Clicking the page background hides the list and so commits the levels. MyBase.OnMouseDown is
    ''' not called, so handlers of the page's own MouseDown event are not raised.
    ''' </summary>
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        DiagonalBraceRailLevelsList.Visible = False

    End Sub

    Private Sub FirstSetLowerRailLevelList_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FirstSetLowerRailLevelList.DropDown

        ' The native dropdown is always cancelled, so only the checked list ever opens.
        sender.DroppedDown = False

    End Sub

    Private m_Levels As String
    ''' <summary>
    ''' ItemCheck is raised before the check state changes, so the item being changed is read from
    ''' e.NewValue and every other item from GetItemCheckState. The result lists checked levels as
    ''' 1-based numbers in ascending order with no trailing comma: items 0 and 2 checked gives
    ''' "1,3", and none checked gives an empty string.
    ''' </summary>
    Private Sub DiagonalBraceRailLevelsList_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles DiagonalBraceRailLevelsList.ItemCheck

        Dim i As Integer
        m_Levels = ""
        For i = 0 To DiagonalBraceRailLevelsList.Items.Count - 1 Step 1
            If e.Index = i Then
                If e.NewValue = CheckState.Checked Then
                    m_Levels = m_Levels & (i + 1).ToString & ","
                End If
            Else
                If DiagonalBraceRailLevelsList.GetItemCheckState(i) = CheckState.Checked Then
                    m_Levels = m_Levels & (i + 1).ToString & ","
                End If
            End If
        Next i

        If Not m_Levels.Length = 0 Then

            m_Levels = m_Levels.Substring(0, m_Levels.Length - 1)

        End If

        FirstSetLowerRailLevelList.Items.Clear()
        FirstSetLowerRailLevelList.Items.Add(m_Levels)
        FirstSetLowerRailLevelList.SelectedIndex = 0

    End Sub


    Private Sub DDBFixingOffsetEdit_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DDBFixingOffsetEdit.ValueChanged

        If m_IsInitialising = True Then Exit Sub

        If m_CurrentRule("DDBFixingOffset").Value <> DDBFixingOffsetEdit.DoubleValue Then

            m_CurrentRule("DDBFixingOffset").Value = DDBFixingOffsetEdit.DoubleValue

            ' Save the new data back to the rule
            CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

            ' update the model with the new setting
            CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

        End If

    End Sub

    Private Sub DiagonalBraceBitmapCommon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DiagonalBraceRailLevelsList.Visible = False

    End Sub

    Private Sub DiagonalBraceBitmap1L_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DiagonalBraceRailLevelsList.Visible = False

    End Sub

    Private Sub DiagonalBraceBitmap1R_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        DiagonalBraceRailLevelsList.Visible = False

    End Sub


    ''' <summary>
    ''' This stores 1 for checked and 0 for unchecked, then saves and rebuilds.
    ''' </summary>
    Private Sub EqualSettingOutsCheck_ClickEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles EqualSettingOutsCheck.ClickEvent
        If EqualSettingOutsCheck.Value = True Then
            m_CurrentRule("TopFixingEqualBothSides").Value = 1
        Else
            m_CurrentRule("TopFixingEqualBothSides").Value = 0
        End If

        ' Save the new data back to the rule
        CType(m_CurrentRule.Joint, IJoint).SaveData(m_CurrentRule)

        ' update the model with the new setting
        CType(m_CurrentRule.Joint, IJoint).UpdateDrivenConstruction()

    End Sub
End Class
