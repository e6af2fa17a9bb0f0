' Property page that shows and edits the top-fixing settings of a side-rail diagonal brace rule.
' Setting CurrentRule passes the bracket list's table name through the rules DSN helper and then
' calls UpdateDisplay. UpdateDisplay reloads the rule from its joint, copies rule items into the
' edit controls and enables only the fields that the left and right top-fixing types use. It also
' picks the second bitmap from the bracket position type. Each control handler writes its value
' back to the matching rule item, saves the rule through the joint and rebuilds the driven
' construction. All of them share m_IsInitialising, so values loaded into controls are not written
' straight back.
Imports Microsoft.VisualBasic
Imports System
Imports AstSTEELAUTOMATIONLib

Public Class MineliaSideRailDiagonalBraceTopFixingPage
  Inherits ASBaseLibrary.ASPropertyPageBase

#Region "Classes, structures, etc"
#End Region

#Region "Variables and members"

  ''' <summary>
  ''' True while values are being loaded into controls, and every change handler exits early while
  ''' it is set. It starts True, so control events raised before the first rule is displayed are
  ''' ignored.
  ''' </summary>
  Private m_IsInitialising As Boolean = True

#End Region

#Region "Initialisation and set-up"

  Sub New()
    MyBase.New()
    InitializeComponent()

    ' Called only after InitializeComponent has created the page's controls.
    ScaleAxHostControls()

  End Sub

#End Region

#Region " Implementation "

  Public Overrides Property CurrentRule() As ASBaseLibrary.ASRuleBase
    Get
      Return m_CurrentRule
    End Get
    Set(ByVal Rule As ASBaseLibrary.ASRuleBase)
      Try
        m_CurrentRule = Rule
        ' A Nothing rule is stored and the setter stops here, before UpdateDisplay, which
        ' dereferences m_CurrentRule.
        If m_CurrentRule Is Nothing Then
          Exit Property
        End If

        ' Set before the list's table name changes, so any list event raised while the page is
        ' being set up is not written back to the rule.
        m_IsInitialising = True
        Me.BracketEdgeDistanceTypeList.tableName = ASBaseLibrary.GeneralHelpers.AddAstorRulesDSNToTableName(Me.BracketEdgeDistanceTypeList.tableName)

        Me.UpdateDisplay()

        m_IsInitialising = False
      Catch Ex As System.Exception
        Throw

      End Try

    End Set
  End Property

  Public Overrides Sub UpdateDisplay()

    m_IsInitialising = True

    ' Refreshes the rule's items from the joint first, so the values read below are the stored
    ' ones.
    m_CurrentRule.Joint.LoadData(m_CurrentRule)

    ' Property Pages should now load their data
    Me.PlateProjectionEdit.DoubleValue = CType(m_CurrentRule.Item("PlateProjectionDBTF").Value, Double)
    Me.PlateWidthEdit.DoubleValue = CType(m_CurrentRule.Item("PlateWidthDBTF").Value, Double)
    Me.PlateThicknessEdit.DoubleValue = CType(m_CurrentRule.Item("PlateThicknessDBTF").Value, Double)
    Me.WeldThicknessEdit.DoubleValue = CType(m_CurrentRule.Item("UpperWeldSizeDBTFP").Value, Double)
    Me.BracketEdgeDistanceTypeList.stringKey = CType(m_CurrentRule.Item("BracketPositionDBTF").Value, String)
    Me.BracketEdgeDistanceEdit.DoubleValue = CType(m_CurrentRule.Item("BracketPositionDistanceDBTF").Value, Double)

    'Enabling / Disabling and setting values to completely inactive edit fields legacy code
    Me.PlateProjectionEdit.Enabled = False
    ' All fields start disabled, and each Select below only switches on the fields its fixing type
    ' uses, so a field stays off unless at least one side needs it.
    Me.PlateWidthEdit.Enabled = False
    Me.PlateThicknessEdit.Enabled = False
    Me.WeldThicknessEdit.Enabled = False
    Me.BracketEdgeDistanceTypeList.Enabled = False
    Me.BracketEdgeDistanceEdit.Enabled = False

    'top fixing left side
    Select Case m_CurrentRule.Item("TopFixingLeft").Value

      ' Plate fixing uses the four plate and weld fields, and the bracket fields keep whatever
      ' state the other side gives them.
      Case "RigidFixPlate"

        Me.PlateProjectionEdit.Enabled = True
        Me.PlateWidthEdit.Enabled = True
        Me.PlateThicknessEdit.Enabled = True
        Me.WeldThicknessEdit.Enabled = True

      Case "RigidFixCleat"

        Me.BracketEdgeDistanceTypeList.Enabled = True
        ' Only the two user-defined positions need a distance, e.g. key StandardGaugeLine enables
        ' the type list but leaves the distance edit disabled.
        If BracketEdgeDistanceTypeList.stringKey = "UserGaugeLine" OrElse BracketEdgeDistanceTypeList.stringKey = "UserEdge" Then
          Me.BracketEdgeDistanceEdit.Enabled = True
        Else
          Me.BracketEdgeDistanceEdit.Enabled = False
        End If

    End Select

    'top fixing right side
    Select Case m_CurrentRule.Item("TopFixingRight").Value

      ' Same rules as the left side. The distance edit's state depends on the same key both times,
      ' so the two sides never conflict, and a field used by either side ends up enabled.
      Case "RigidFixPlate"

        Me.PlateProjectionEdit.Enabled = True
        Me.PlateWidthEdit.Enabled = True
        Me.PlateThicknessEdit.Enabled = True
        Me.WeldThicknessEdit.Enabled = True

      Case "RigidFixCleat"

        Me.BracketEdgeDistanceTypeList.Enabled = True
        If BracketEdgeDistanceTypeList.stringKey = "UserGaugeLine" OrElse BracketEdgeDistanceTypeList.stringKey = "UserEdge" Then
          Me.BracketEdgeDistanceEdit.Enabled = True
        Else
          Me.BracketEdgeDistanceEdit.Enabled = False
        End If

    End Select

    'the function for the bitmaps changes only when the value from the BracketEdgeDistanceTypeList is changed
    Select Case Me.BracketEdgeDistanceTypeList.stringKey

      ' A key not listed here leaves TopFixingBitmap2 showing its previous image.
      Case "BracketFlush"
        Me.TopFixingBitmap2.Key = 20966

      Case "StandardGaugeLine"
        Me.TopFixingBitmap2.Key = 20967

      Case "UserGaugeLine"
        Me.TopFixingBitmap2.Key = 20969

      Case "UserEdge"
        Me.TopFixingBitmap2.Key = 20968

    End Select

    ' Cleared last, so handlers resume only once every control holds the rule's value.
    m_IsInitialising = False

  End Sub

  Private Sub PlateProjectionEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlateProjectionEdit.ValueChanged

    If m_IsInitialising Then
      Exit Sub
    End If

    ' Each handler compares first, so a change event that reports the value the rule already holds
    ' causes no save or rebuild.
    If Me.PlateProjectionEdit.DoubleValue <> m_CurrentRule.Item("PlateProjectionDBTF").Value Then
      m_CurrentRule.Item("PlateProjectionDBTF").Value = Me.PlateProjectionEdit.DoubleValue
      ' The joint is saved from the rule before the driven construction is rebuilt from it.
      m_CurrentRule.Joint.SaveData(m_CurrentRule)
      m_CurrentRule.Joint.UpdateDrivenConstruction()
    End If

  End Sub

  Private Sub PlateWidthEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlateWidthEdit.ValueChanged

    If m_IsInitialising Then
      Exit Sub
    End If

    If Me.PlateWidthEdit.DoubleValue <> m_CurrentRule.Item("PlateWidthDBTF").Value Then
      m_CurrentRule.Item("PlateWidthDBTF").Value = Me.PlateWidthEdit.DoubleValue
      m_CurrentRule.Joint.SaveData(m_CurrentRule)
      m_CurrentRule.Joint.UpdateDrivenConstruction()
    End If

  End Sub

  Private Sub PlateThicknessEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PlateThicknessEdit.ValueChanged

    If m_IsInitialising Then
      Exit Sub
    End If

    If Me.PlateThicknessEdit.DoubleValue <> m_CurrentRule.Item("PlateThicknessDBTF").Value Then
      m_CurrentRule.Item("PlateThicknessDBTF").Value = Me.PlateThicknessEdit.DoubleValue
      m_CurrentRule.Joint.SaveData(m_CurrentRule)
      m_CurrentRule.Joint.UpdateDrivenConstruction()
    End If

  End Sub

  Private Sub WeldThicknessEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WeldThicknessEdit.ValueChanged

    If m_IsInitialising Then
      Exit Sub
    End If

    If Me.WeldThicknessEdit.DoubleValue <> m_CurrentRule.Item("UpperWeldSizeDBTFP").Value Then
      m_CurrentRule.Item("UpperWeldSizeDBTFP").Value = Me.WeldThicknessEdit.DoubleValue
      m_CurrentRule.Joint.SaveData(m_CurrentRule)
      m_CurrentRule.Joint.UpdateDrivenConstruction()
    End If

  End Sub

  Private Sub BracketEdgeDistanceTypeList_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles BracketEdgeDistanceTypeList.SelChange

    If m_IsInitialising Then
      Exit Sub
    End If

    ' The distance edit's enabled state and the second bitmap depend on this key, so UpdateDisplay
    ' recomputes them after the rebuild.
    If Me.BracketEdgeDistanceTypeList.stringKey <> m_CurrentRule.Item("BracketPositionDBTF").Value Then
      m_CurrentRule.Item("BracketPositionDBTF").Value = Me.BracketEdgeDistanceTypeList.stringKey
      m_CurrentRule.Joint.SaveData(m_CurrentRule)
      m_CurrentRule.Joint.UpdateDrivenConstruction()
      Me.UpdateDisplay()
    End If
  End Sub

  ''' <summary>
  ''' Only reachable by the user when the type key is UserGaugeLine or UserEdge, because
  ''' UpdateDisplay disables this edit otherwise.
  ''' </summary>
  Private Sub BracketEdgeDistanceEdit_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BracketEdgeDistanceEdit.ValueChanged

    If m_IsInitialising Then
      Exit Sub
    End If

    If Me.BracketEdgeDistanceEdit.DoubleValue <> m_CurrentRule.Item("BracketPositionDistanceDBTF").Value Then
      m_CurrentRule.Item("BracketPositionDistanceDBTF").Value = Me.BracketEdgeDistanceEdit.DoubleValue
      m_CurrentRule.Joint.SaveData(m_CurrentRule)
      m_CurrentRule.Joint.UpdateDrivenConstruction()
    End If
  End Sub


#End Region

#Region " IMPLEMENTATION OF ASBaseLibrary.ASPropertyPageBase Abstract class "

  Public Overrides Sub SetControlResourceStrings()

    ' Only the first bitmap is fixed here, and the second is chosen in UpdateDisplay from the
    ' bracket position type.
    Me.TopFixingBitmap1.Key = 20965

  End Sub

#End Region

End Class
