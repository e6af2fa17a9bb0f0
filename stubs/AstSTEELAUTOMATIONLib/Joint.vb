' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: the joint, the host object
' a rule belongs to. It holds the input members, creates the parts the rule asks for, keeps the
' rule's values and runs the rule again after an edit, as the host does. The host itself (its
' model database, drawing and solids) is not rebuilt.
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    Public Class Joint
        Implements IJoint

        Private m_Rule As ASBaseLibrary.ASRuleBase
        Private ReadOnly m_Stored As New Filer

        Public Property InputObjects As AstObjectsArr = New AstObjectsArr
        Public Property CreatedObjects As AstObjectsArr = New AstObjectsArr
        Public Property Updateable As Boolean = True
        ''' <summary>The host's profile catalogue, by section name, for the beams a rule creates.</summary>
        Public ReadOnly Property Profiles As New Dictionary(Of String, ProfType)
        ''' <summary>Every message the rule showed through the host, in order.</summary>
        Public ReadOnly Property Messages As New List(Of String)
        ''' <summary>Raised after the host has run the rule again.</summary>
        Public Event Updated As EventHandler

        ''' <summary>The rule placed in this joint; setting it also gives the rule this joint.</summary>
        Public Property Rule As ASBaseLibrary.ASRuleBase
            Get
                Return m_Rule
            End Get
            Set(ByVal Value As ASBaseLibrary.ASRuleBase)
                m_Rule = Value
                m_Rule.Joint = Me
            End Set
        End Property

        Public Function CreateObjectsArray() As AstObjectsArr
            Return New AstObjectsArr
        End Function

        Public Sub DisplayStringMessage(ByVal Message As String, ByVal Flag As Boolean)
            Messages.Add(Message)
        End Sub

        Public Function CreateStraightBeam(ByVal SectionType As String, ByVal SectionName As String, ByVal BeamRole As Role, ByVal StartPoint As Point3d, ByVal EndPoint As Point3d, ByVal BeamCS As CS3d) As StraightBeam
            Dim Profile As ProfType = Nothing
            If Not Profiles.TryGetValue(SectionName, Profile) Then
                Profile = New ProfType With {.SectionClass = SectionType, .SectionName = SectionName, .Key = SectionName, .RunName = SectionName}
            End If
            Return New StraightBeam(Profile, BeamRole, StartPoint, EndPoint, BeamCS.ZAxis, BeamCS.YAxis)
        End Function

        Public Function CreateBoltInfinitMid(ByVal BoltRole As Role, ByVal Grade As String, ByVal BoltType As String, ByVal Dx As Double, ByVal Dy As Double, ByVal Nx As Integer, ByVal Ny As Integer, ByVal Diameter As Double, ByVal BoltCS As CS3d) As Bolt
            Return New Bolt(BoltRole, Grade, BoltType, Dx, Dy, Nx, Ny, Diameter, BoltCS)
        End Function

        Public Function CreateWeld(ByVal WeldRole As Role, ByVal WeldType As eWeldType, ByVal Thickness As Double, ByVal WeldPoint As Point3d, ByVal WeldCS As CS3d) As Weld
            Return New Weld(WeldRole, WeldType, Thickness, WeldPoint, WeldCS)
        End Function

        Public Function CreateSpecialPart(ByVal PartRole As Role, ByVal Scale As Double, ByVal BlockName As String, ByVal PartCS As CS3d) As SpecialPart
            Return New SpecialPart(PartRole, Scale, BlockName, PartCS)
        End Function

        ''' <summary>Stores the rule's persistent values in the joint.</summary>
        Public Sub SaveData(ByVal Rule As Object) Implements IJoint.SaveData
            DirectCast(Rule, ASBaseLibrary.ASRuleBase).WriteValues(m_Stored)
        End Sub

        ''' <summary>Puts the values stored in the joint back into the rule.</summary>
        Public Sub LoadData(ByVal Rule As Object) Implements IJoint.LoadData
            DirectCast(Rule, ASBaseLibrary.ASRuleBase).ReadValues(m_Stored)
        End Sub

        ''' <summary>
        ''' Runs the rule again, as the host does after an edit, unless the joint is not updateable.
        ''' A rule that fails leaves its message with the joint.
        ''' </summary>
        Public Sub UpdateDrivenConstruction() Implements IJoint.UpdateDrivenConstruction
            If Updateable Then
                Try
                    m_Rule.CreateObjects()
                Catch ex As Exception
                    Messages.Add(ex.Message)
                End Try
            End If
            RaiseEvent Updated(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
