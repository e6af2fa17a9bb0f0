' Stand-in for the rule framework ASBaseLibrary: its helper modules (strings and selection,
' geometry, construction of roles and points, creation of holes and plates).
Imports System.Runtime.InteropServices
Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib
Imports DSCODBCCOMLib

Namespace ASBaseLibrary

    Public Module GeneralHelpers

        ''' <summary>Texts of the AstorRules string table, by id; an unknown id has no text.</summary>
        Public Class DatabaseUtilities
            Public Shared Function GetGUIString(ByVal Id As Integer) As String
                Dim Strings As New OdbcTable
                Strings.SetCurrent(AddAstorRulesDSNToTableName("Strings"))
                Strings.AddSearchCriteria(0, Id)
                If Strings.Search() < 0 Then Return ""
                Return CStr(Strings.GetAt(1))
            End Function

            Public Shared Function GetUPSString(ByVal Id As Integer) As String
                Return GetGUIString(Id)
            End Function
        End Class

        ''' <summary>Qualifies a table name once: a page qualifies its lists for each rule it is given.</summary>
        Public Function AddAstorRulesDSNToTableName(ByVal TableName As String) As String
            If TableName.StartsWith("AstorRules.") Then Return TableName
            Return "AstorRules." & TableName
        End Function

        ''' <summary>
        ''' Asks the user for one object: the first object of the next pick. An empty pick raises
        ''' the input error, a cancelled one the abort error.
        ''' </summary>
        Public Sub SelectSingleObject(ByVal pAstUI As AstUI, ByVal ClassType As eClassType, ByRef Selected As StraightBeam, ByVal PromptId As Integer, ByVal Flag As Boolean)
            Selected = NextPick(pAstUI, PromptId)(0)
        End Sub

        ''' <summary>Asks the user for several objects and adds them to Selected.</summary>
        Public Sub SelectMultipleObjects(ByVal pAstUI As AstUI, ByVal ClassType As eClassType, ByVal Selected As AstObjectsArr, ByVal PromptId As Integer, ByVal Flag As Boolean)
            For Each Picked As Object In NextPick(pAstUI, PromptId)
                Selected.Add(Picked)
            Next
        End Sub

        Private Function NextPick(ByVal pAstUI As AstUI, ByVal PromptId As Integer) As Object()
            Dim Pick() As Object = pAstUI.NextPick()
            If Pick Is Nothing Then Throw New COMException(DatabaseUtilities.GetGUIString(PromptId), ASErrorCodes.InputAbortCode)
            If Pick.Length = 0 Then Throw New COMException(DatabaseUtilities.GetGUIString(PromptId), ASErrorCodes.InputErrorCode)
            Return Pick
        End Function
    End Module

    Public Module GeometryHelpers

        Public Function CrossSectionCentre(ByVal Member As Beam, Optional ByVal AtEnd As eBeamEnd = eBeamEnd.kBeamStart) As Point3d
            Return DirectCast(Member, StraightBeam).CentreAt(AtEnd)
        End Function

        ''' <summary>
        ''' Turns a coordinate system of a mirrored member half round its Z axis, so that its Y
        ''' points to the side the mirrored flanges point to.
        ''' </summary>
        Public Sub SetMirrCS(ByVal Member As StraightBeam, ByRef CS As CS3d)
            If Member.Mirrored Then CS.RotateCSAroundZ(Math.PI)
        End Sub

        ''' <summary>
        ''' Where the line through AxisPoint along AxisDirection meets the body of Body: the hit
        ''' nearest AxisPoint goes to Result. Returns False, leaving Result, when the line misses.
        ''' </summary>
        Public Function IntersectionOfAxisAndBody(ByVal AxisPoint As Point3d, ByVal AxisDirection As Vector3d, ByVal Body As IStraightBeam, ByRef Result As Point3d, Optional ByVal Context As eBodyContext = eBodyContext.kNormalBody, Optional ByVal Flag1 As Boolean = True, Optional ByVal Flag2 As Boolean = False) As Boolean
            Dim Hit As Point3d = DirectCast(Body, StraightBeam).HitBody(AxisPoint, AxisDirection)
            If Hit Is Nothing Then Return False
            Result = Hit
            Return True
        End Function

        Public Function IntersectionOfAxisAndPlane(ByVal AxisPoint As Point3d, ByVal AxisDirection As Vector3d, ByVal TargetPlane As plane) As Point3d
            Dim Normal As Vector3d = TargetPlane.Normal
            Dim T As Double = TargetPlane.PointOnPlane.Subtract(AxisPoint).DotProduct(Normal) / AxisDirection.DotProduct(Normal)
            Dim Along As New Vector3d
            Along.setFrom(AxisDirection)
            Along.Multiply(T)
            Dim Result As New Point3d
            Result.setFrom(AxisPoint)
            Result.Add(Along)
            Return Result
        End Function
    End Module

    Public Module ConstructionHelpers

        Public Function ConstructRole(ByVal Name As String, ByVal ClassType As eClassType, Optional ByVal Flag As Boolean = False) As Role
            Return New Role(Name, ClassType)
        End Function

        Public Function ConstructPoint3d(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Point3d
            Return New Point3d With {.x = X, .y = Y, .z = Z}
        End Function

        Public Function ConstructVector3d(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Vector3d
            Dim Result As New Vector3d
            Result.Create(X, Y, Z)
            Return Result
        End Function

        ''' <summary>The world Z axis.</summary>
        Public ReadOnly Property ZAxis As Vector3d
            Get
                Return ConstructVector3d(0, 0, 1)
            End Get
        End Property
    End Module

    Public Module CreateASObjects

        ''' <summary>
        ''' Nx by Ny square holes of Width by Height in Member, Dx and Dy apart along the X and Y
        ''' axes of HoleCS, centred on its origin as a hole pattern is.
        ''' </summary>
        Public Function CreateRectangularHoles(ByVal Member As StraightBeam, ByVal HoleCS As CS3d, ByVal Width As Double, ByVal Height As Double, ByVal Nx As Integer, ByVal Ny As Integer, ByVal Dx As Double, ByVal Dy As Double) As AstObjectsArr
            Dim Result As New AstObjectsArr
            For Column As Integer = 0 To Nx - 1
                For Row As Integer = 0 To Ny - 1
                    Dim At As New CS3d
                    At.Matrix3d = HoleCS.Matrix3d
                    At.TranslateCS(ConstructVector3d((Column - (Nx - 1) / 2) * Dx, (Row - (Ny - 1) / 2) * Dy, 0))
                    Result.Add(Member.CreateHolePattern(ConstructRole("Hole", eClassType.HoleRole), eHoleType.kRectangular, ePatternArranger.kRectangular, Math.Max(Width, Height), eBeamEnd.kBeamStart, At))
                Next
            Next
            Return Result
        End Function

        Public Function CreateRectangularPlate(ByVal PlateRole As Role, ByVal Width As Double, ByVal Length As Double, ByVal Thickness As Double, ByVal PlateCS As CS3d) As Plate
            Return New Plate(PlateRole, Width, Length, Thickness, PlateCS)
        End Function
    End Module

    ' The framework's filer, selection, database and import helpers: the rules import them but
    ' call none of their members.
    Public Module FilerHelpers
    End Module

    Public Module Selection
    End Module

    Public Module DatabaseHelpers
    End Module

    Public Module RuleImportHelpers
    End Module
End Namespace
