' Stand-in for the CAD host's automation library AstSTEELAUTOMATIONLib: the drawing the host
' places a joint in, read from a small text file. Lines (# starts a comment; quote a field that
' holds spaces):
'   profile NAME "SECTION CLASS" DEPTH WIDTH FLANGEWIDTH WEBTHICKNESS EPSILON
'   beam ID PROFILE X1 Y1 Z1 X2 Y2 Z2 [ROLL in degrees] [mirror]
'   rule CLASSNAME                 the rule the host creates
'   set NAME VALUE                 a value set by whoever places the joint
'   input ID ...                   the joint's input members, in order
'   pick ID ... | pick none | pick cancel   the answer to the next selection prompt
'   answer CAPTION                 the button pressed on the next message box
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports DSCGEOMCOMLib

Namespace AstSTEELAUTOMATIONLib

    Public Class ModelFile
        Public ReadOnly Property Joint As New Joint
        Public ReadOnly Property UI As New AstUI
        Public Property RuleClass As String = ""
        Public ReadOnly Property Settings As New List(Of KeyValuePair(Of String, Object))
        Public ReadOnly Property Answers As New Queue(Of String)
        Public ReadOnly Property Beams As New Dictionary(Of String, StraightBeam)

        Public Shared Function Load(ByVal Path As String) As ModelFile
            Dim Model As New ModelFile
            For Each Line As String In File.ReadAllLines(Path)
                Dim Fields As List(Of String) = (From M As Match In Regex.Matches(Line.Split("#"c)(0), """[^""]*""|\S+") Select M.Value.Trim(""""c)).ToList()
                If Fields.Count > 0 Then Model.Read(Fields(0).ToLowerInvariant(), Fields.Skip(1).ToList())
            Next
            Return Model
        End Function

        Private Sub Read(ByVal Kind As String, ByVal Fields As List(Of String))
            Select Case Kind
                Case "profile"
                    Joint.Profiles(Fields(0)) = New ProfType With {.SectionName = Fields(0), .Key = Fields(0), .RunName = Fields(0),
                        .SectionClass = Fields(1), .Depth = Number(Fields(2)), .Width = Number(Fields(3)),
                        .FlangeWidth = Number(Fields(4)), .WebThickness = Number(Fields(5)), .Epsilon = Number(Fields(6))}
                Case "beam"
                    Dim Roll As Double = If(Fields.Count > 8, Number(Fields(8)) * Math.PI / 180, 0)
                    Dim Member As StraightBeam = StraightBeam.Place(Joint.Profiles(Fields(1)), Point(Fields, 2), Point(Fields, 5), Roll)
                    Member.Mirrored = Fields.Count > 9 AndAlso Fields(9) = "mirror"
                    Beams(Fields(0)) = Member
                Case "rule"
                    RuleClass = Fields(0)
                Case "set"
                    Settings.Add(New KeyValuePair(Of String, Object)(Fields(0), Value(Fields(1))))
                Case "input"
                    For Each Id As String In Fields
                        Joint.InputObjects.Add(Beams(Id))
                    Next
                Case "pick"
                    If Fields(0) = "cancel" Then
                        UI.AddCancel()
                    Else
                        UI.AddPick((From Id In Fields Where Id <> "none" Select CObj(Beams(Id))).ToArray())
                    End If
                Case "answer"
                    Answers.Enqueue(Fields(0))
                Case Else
                    Throw New InvalidDataException("Unknown model line: " & Kind)
            End Select
        End Sub

        Private Shared Function Number(ByVal Text As String) As Double
            Return Double.Parse(Text, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function Point(ByVal Fields As List(Of String), ByVal First As Integer) As Point3d
            Return New Point3d With {.x = Number(Fields(First)), .y = Number(Fields(First + 1)), .z = Number(Fields(First + 2))}
        End Function

        ''' <summary>A whole number, a number or text, as the text reads.</summary>
        Public Shared Function Value(ByVal Text As String) As Object
            Dim Whole As Integer
            Dim Real As Double
            If Integer.TryParse(Text, NumberStyles.Integer, CultureInfo.InvariantCulture, Whole) Then Return Whole
            If Double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, Real) Then Return Real
            Return Text
        End Function
    End Class
End Namespace
