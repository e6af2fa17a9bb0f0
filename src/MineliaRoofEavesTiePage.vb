''' <summary>
''' Property page for the eaves tie position and type on the current rule. Assigning CurrentRule
''' passes both list table names through the DSN helper and then loads the lists through
''' UpdateDisplay, which also picks the picture from the tie type. The change handlers ignore events
''' while m_IsInitialising is set and write only values that differ from the rule. After writing,
''' they save through the joint and rebuild driven construction.
''' </summary>
Public Class MineliaRoofEavesTiePage
    Inherits ASBaseLibrary.ASPropertyPageBase

    ''' <summary>
    ''' UpdateDisplay sets this flag while it fills the lists, so the SelChange handlers ignore the
    ''' events that filling raises.
    ''' </summary>
    Private m_IsInitialising As Boolean = False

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

                If m_CurrentRule Is Nothing Then Exit Property

                EavesTiePositionList.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(EavesTiePositionList.tableName)
                EavesTieTypeList.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(EavesTieTypeList.tableName)

                UpdateDisplay()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End Set
    End Property

    Public Overrides Sub UpdateDisplay()
        m_IsInitialising = True
        m_CurrentRule.Joint.LoadData(m_CurrentRule)
        EavesTiePositionList.stringKey = m_CurrentRule("EavesTiePosition").Value
        EavesTieTypeList.stringKey = m_CurrentRule("EavesTieType").Value

        ' A type key that matches none of the three cases leaves the picture on its previous key.
        Select Case EavesTieTypeList.stringKey
            Case "EavesTieFB"
                EavesTiePicture.Key = 20973
            Case "EavesTieRB"
                EavesTiePicture.Key = 20972
            Case "EavesTieRBOnly"
                EavesTiePicture.Key = 20974
        End Select

        m_IsInitialising = False
    End Sub

    Private Sub EavesTiePositionList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles EavesTiePositionList.SelChange
        ' Skips selection changes raised while UpdateDisplay is filling the lists.
        If m_IsInitialising Then Exit Sub

        If m_CurrentRule("EavesTiePosition").Value <> EavesTiePositionList.stringKey Then

            m_CurrentRule("EavesTiePosition").Value = EavesTiePositionList.stringKey
            ' The stagger position is kept opposite the tie: Left gives Right, and any other key,
            ' such as Right, gives Left.
            If EavesTiePositionList.stringKey = "Left" Then
                m_CurrentRule("RestraintStaggerPosition").Value = "Right"
            Else
                m_CurrentRule("RestraintStaggerPosition").Value = "Left"
            End If

            ' SaveData follows both rule edits, so the joint holds the new position and stagger
            ' before construction is rebuilt.
            m_CurrentRule.Joint.SaveData(m_CurrentRule)
            m_CurrentRule.Joint.UpdateDrivenConstruction()
        End If
    End Sub

    Private Sub EavesTieTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles EavesTieTypeList.SelChange
        If m_IsInitialising Then Exit Sub

        If m_CurrentRule("EavesTieType").Value <> EavesTieTypeList.stringKey Then

            m_CurrentRule("EavesTieType").Value = EavesTieTypeList.stringKey

            m_CurrentRule.Joint.SaveData(m_CurrentRule)
            m_CurrentRule.Joint.UpdateDrivenConstruction()
            ' Redisplaying reloads from the joint and updates the picture for the newly chosen tie
            ' type.
            UpdateDisplay()
        End If
    End Sub

End Class
