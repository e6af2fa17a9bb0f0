''' <summary>
''' Property page that shows and edits three cantilever purlin restraint settings on the current
''' rule: position, offset and system type. Assigning CurrentRule loads the rule's joint data into
''' the controls through UpdateDisplay. Each change handler writes its control's value back to the
''' rule only when it differs, then saves through the joint, rebuilds driven construction and
''' redisplays. The position list can be edited only when the rule flags both left and right stubs.
''' CurrentRule must be set before any handler runs, because every handler indexes m_CurrentRule
''' directly.
''' </summary>
Public Class MineliaRoofCantileverSystemPage
    Inherits ASBaseLibrary.ASPropertyPageBase

    ''' <summary>
    ''' Set True while the rule is loaded into the controls and False afterwards; it starts True
    ''' until a rule has been assigned.
    ''' </summary>
    Private m_IsInitialising As Boolean = True

    Private m_Levels As String

    Public Sub New()
        MyBase.New()

        'This call is required by the Control Designer.
        InitializeComponent()
        ScaleAxHostControls()


    End Sub

    Public Overrides Property CurrentRule() As ASBaseLibrary.ASRuleBase
        Get
            Return m_CurrentRule
        End Get
        Set(ByVal Value As ASBaseLibrary.ASRuleBase)
            Try
                m_CurrentRule = Value

                ' A null rule leaves the controls untouched, though the stored rule is still
                ' replaced by the null.
                If m_CurrentRule Is Nothing Then Exit Property

                m_IsInitialising = True

                InitialiseControls()

                ' Both table names pass through the DSN helper before UpdateDisplay sets the list
                ' keys from the rule.
                CantileverTypeList.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(CantileverTypeList.tableName)
                CantileverRestraintSystemTypeList.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(CantileverRestraintSystemTypeList.tableName)

                UpdateDisplay()
                m_IsInitialising = False
            Catch ex As Exception
                ' Any failure during loading is shown in a message box, and the exception is not
                ' rethrown to the caller.
                MsgBox(ex.Message)
            End Try
        End Set
    End Property

    Private Sub InitialiseControls()
        CantileverSystemPicture.Key = 20976
    End Sub

    Public Overrides Sub UpdateDisplay()
        m_IsInitialising = True
        ' The joint reloads the rule's values first, so the controls show what the joint currently
        ' holds.
        m_CurrentRule.Joint.LoadData(m_CurrentRule)
        CantileverTypeList.stringKey = m_CurrentRule("CantileverPurlinRestraintPosition").Value
        CantileverRestraintOffsetEdit.DoubleValue = m_CurrentRule("CantileverPurlinRestraintOffset").Value
        CantileverRestraintSystemTypeList.stringKey = m_CurrentRule("CantileverPurlinRestraintType").Value

        ' Both stub flags must equal 1 to enable the list; for example, left 1 and right 0
        ' disables it.
        If m_CurrentRule("IsCantileverLeftStub").Value = 1 AndAlso m_CurrentRule("IsCantileverRightStub").Value = 1 Then
            CantileverTypeList.Enabled = True
        Else
            CantileverTypeList.Enabled = False
        End If

        m_IsInitialising = False
    End Sub

    Private Sub CantileverTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles CantileverTypeList.SelChange
        ' Only a real change is saved, so reselecting the current key causes no save or rebuild.
        If m_CurrentRule("CantileverPurlinRestraintPosition").Value <> CantileverTypeList.stringKey Then

            m_CurrentRule("CantileverPurlinRestraintPosition").Value = CantileverTypeList.stringKey

            ' The save must come before UpdateDisplay, which reloads from the joint and would
            ' otherwise show the previous value.
            m_CurrentRule.Joint.SaveData(m_CurrentRule)
            m_CurrentRule.Joint.UpdateDrivenConstruction()

            UpdateDisplay()
        End If
    End Sub

    Private Sub CantileverRestraintOffsetEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CantileverRestraintOffsetEdit.ValueChanged
        ' The offset is compared as a double, so an unchanged value skips the save and rebuild.
        If m_CurrentRule("CantileverPurlinRestraintOffset").Value <> CantileverRestraintOffsetEdit.DoubleValue Then

            m_CurrentRule("CantileverPurlinRestraintOffset").Value = CantileverRestraintOffsetEdit.DoubleValue

            m_CurrentRule.Joint.SaveData(m_CurrentRule)
            m_CurrentRule.Joint.UpdateDrivenConstruction()

            UpdateDisplay()
        End If
    End Sub

    Private Sub CantileverRestraintSystemTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles CantileverRestraintSystemTypeList.SelChange
        If m_CurrentRule("CantileverPurlinRestraintType").Value <> CantileverRestraintSystemTypeList.stringKey Then

            m_CurrentRule("CantileverPurlinRestraintType").Value = CantileverRestraintSystemTypeList.stringKey

            m_CurrentRule.Joint.SaveData(m_CurrentRule)
            m_CurrentRule.Joint.UpdateDrivenConstruction()

            UpdateDisplay()
        End If
    End Sub

End Class
