' Stand-in for the host's geometry library DSCGEOMCOMLib: a 3-D point (x, y, z) in world
' coordinates, with in-place offset, affine transform and orthogonal projection onto a plane.

Imports System.Globalization

Namespace DSCGEOMCOMLib

    ''' <summary>
    ''' A point in 3-D space. Every change is made in place; Subtract is the only member that
    ''' hands out a new object.
    ''' </summary>
    Public Class Point3d

        Private m_X As Double
        Private m_Y As Double
        Private m_Z As Double

        Public Property x As Double
            Get
                Return m_X
            End Get
            Set(ByVal Value As Double)
                m_X = Value
            End Set
        End Property

        Public Property y As Double
            Get
                Return m_Y
            End Get
            Set(ByVal Value As Double)
                m_Y = Value
            End Set
        End Property

        Public Property z As Double
            Get
                Return m_Z
            End Get
            Set(ByVal Value As Double)
                m_Z = Value
            End Set
        End Property

        ''' <summary>Copies the coordinates of Source into this point.</summary>
        Public Sub setFrom(ByVal Source As Point3d)
            m_X = Source.x
            m_Y = Source.y
            m_Z = Source.z
        End Sub

        ''' <summary>Moves this point by Offset (in place).</summary>
        Public Sub Add(ByVal Offset As Vector3d)
            m_X += Offset.x
            m_Y += Offset.y
            m_Z += Offset.z
        End Sub

        ''' <summary>Returns the new vector Me - Other, i.e. from Other to this point.</summary>
        Public Function Subtract(ByVal Other As Point3d) As Vector3d
            Dim result As New Vector3d
            result.Create(m_X - Other.x, m_Y - Other.y, m_Z - Other.z)
            Return result
        End Function

        ''' <summary>Applies the full affine Transform (rotation and translation) in place.</summary>
        Public Sub TransformBy(ByVal Transform As Matrix3d)
            Transform.Apply(m_X, m_Y, m_Z, True)
        End Sub

        ''' <summary>Replaces this point by its orthogonal projection onto Target.</summary>
        Public Sub orthoProject(ByVal Target As plane)
            Dim n As Vector3d = Target.Normal
            Dim distance As Double = Subtract(Target.PointOnPlane).DotProduct(n)
            m_X -= distance * n.x
            m_Y -= distance * n.y
            m_Z -= distance * n.z
        End Sub

        Public Function DistanceTo(ByVal Other As Point3d) As Double
            Return Subtract(Other).Length
        End Function

        ''' <summary>"(x, y, z)" with one decimal, for printing.</summary>
        Public Overrides Function ToString() As String
            Return FormatTriple(m_X, m_Y, m_Z)
        End Function

        ''' <summary>Shared by Point3d and Vector3d; avoids printing "-0.0".</summary>
        Friend Shared Function FormatTriple(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As String
            Return String.Format(CultureInfo.InvariantCulture, "({0:F1}, {1:F1}, {2:F1})",
                                 CleanZero(X), CleanZero(Y), CleanZero(Z))
        End Function

        Private Shared Function CleanZero(ByVal Value As Double) As Double
            If Math.Round(Value, 1) = 0 Then Return 0
            Return Value
        End Function

    End Class

    ''' <summary>Creatable coclass of Point3d; behaves exactly like it.</summary>
    Public Class Point3dClass
        Inherits Point3d
    End Class

End Namespace
