''' <summary>
''' Provides a rule base that collects the steel objects a derived rule builds and hands them to the
''' joint. CreateObjects runs the base creation and gives ResultObjects a fresh array from the
''' joint. It then calls the overridable CreateMyObjects so the subclass can add to that array, and
''' finally stores the array on the joint and saves the rule. Query follows the same shape with
''' QueryObjects and MyQuery. The class also carries rule-wide settings that helper code reads and
''' writes through Friend properties, such as the per-row cleat slots and the bolt grip length
''' table.
''' </summary>
Public Class AstRALNELIXRuleBase
    Inherits ASBaseLibrary.ASRuleBase

    Private m_ResultObjects As AstSTEELAUTOMATIONLib.AstObjectsArr

    Private m_QueryObjects As AstSTEELAUTOMATIONLib.AstObjectsArr

    ''' <summary>
    ''' This array is never allocated in this class, so the indexer below fails until a derived
    ''' class dimensions it.
    ''' </summary>
    Protected m_BoltsAdditionalGripLenghts(,) As Double


    Private m_IsTopBraceInversed As Boolean = False
    Private m_ManufacturerName As String
    Private m_IsRoof As Boolean = False
    ''' <summary>
    ''' Both cleat arrays are declared with upper bound 3, so each holds four slots, indices 0 to 3;
    ''' the row indexers throw for any index outside that range.
    ''' </summary>
    Private m_EavesTieCleats(3) As AstSTEELAUTOMATIONLib.StraightBeam
    Private m_RidgeTieCleats(3) As AstSTEELAUTOMATIONLib.StraightBeam
    Friend Property EavesTieCleats(ByVal CurrentRow As Integer) As AstSTEELAUTOMATIONLib.StraightBeam
        Get
            Return m_EavesTieCleats(CurrentRow)
        End Get
        Set(ByVal Value As AstSTEELAUTOMATIONLib.StraightBeam)
            m_EavesTieCleats(CurrentRow) = Value
        End Set
    End Property
    Friend Property RidgeTieCleats(ByVal CurrentRow As Integer) As AstSTEELAUTOMATIONLib.StraightBeam
        Get
            Return m_RidgeTieCleats(CurrentRow)
        End Get
        Set(ByVal Value As AstSTEELAUTOMATIONLib.StraightBeam)
            m_RidgeTieCleats(CurrentRow) = Value
        End Set
    End Property
    Friend Property IsRoof() As Boolean
        Get
            Return m_IsRoof
        End Get
        Set(ByVal Value As Boolean)
            m_IsRoof = Value
        End Set
    End Property
    Friend Property ManufacturerName() As String
        Get
            Return m_ManufacturerName
        End Get
        Set(ByVal Value As String)
            m_ManufacturerName = Value
        End Set
    End Property
    Friend Property IsTopBraceInversed() As Boolean
        Get
            Return m_IsTopBraceInversed
        End Get
        Set(ByVal Value As Boolean)
            m_IsTopBraceInversed = Value
        End Set
    End Property
    Friend Property BoltsAdditionalGripLenghts(ByVal x As Integer, ByVal y As Integer) As Double
        Get
            Return m_BoltsAdditionalGripLenghts(x, y)
        End Get
        Set(ByVal Value As Double)
            m_BoltsAdditionalGripLenghts(x, y) = Value
        End Set
    End Property

    Protected ReadOnly Property QueryObjects() As AstSTEELAUTOMATIONLib.AstObjectsArr
        Get
            Return m_QueryObjects
        End Get
    End Property

    Public ReadOnly Property ResultObjects() As AstSTEELAUTOMATIONLib.AstObjectsArr
        Get
            Return m_ResultObjects

        End Get
    End Property
    Public Overrides Sub CreateObjects()
        Try
            MyBase.CreateObjects()
            ' A new array is taken from the joint on every run, so objects collected in an earlier
            ' run are not added to this one.
            m_ResultObjects = ThisJoint.CreateObjectsArray
            CreateMyObjects()
            ThisJoint.CreatedObjects = m_ResultObjects
            ThisJoint.SaveData(Me) ' Every rule has to call this after changes ! The  ruleItems are saved
            Dialogs.UpdateDisplays() ' If dialogs are used and open the constructivElements should be shown in here

        Catch ex As System.Exception
            ' On failure, whatever the subclass already added is still handed to the joint, so
            ' partial results are kept. The original exception is replaced by CancelRuleException.
            If Not m_ResultObjects Is Nothing AndAlso m_ResultObjects.Count > 0 Then
                ThisJoint.CreatedObjects = m_ResultObjects
            End If
            Throw New ASBaseLibrary.CancelRuleException
        End Try

    End Sub

    Public Overrides Sub Query(ByVal pAstUI As AstSTEELAUTOMATIONLib.AstUI)
        ' The array is replaced before the base query runs, so MyQuery and derived code work with
        ' a fresh array for this pass.
        m_QueryObjects = ThisJoint.CreateObjectsArray
        MyBase.Query(pAstUI)

        MyQuery(pAstUI)

    End Sub

    ''' <summary>
    ''' These are empty hooks. Derived rules override them to add their objects to ResultObjects or
    ''' to receive the AstUI passed to Query.
    ''' </summary>
    Public Overridable Sub CreateMyObjects()
    End Sub
    Public Overridable Sub MyQuery(ByVal pAstUI As AstSTEELAUTOMATIONLib.AstUI)
    End Sub
End Class
