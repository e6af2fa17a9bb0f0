' Stand-in for the host's geometry library DSCGEOMCOMLib: a 3-D vector with in-place
' normalise/scale/project/rotate, new-object Add and CrossProduct, and angle and
' direction comparisons.

Namespace DSCGEOMCOMLib

    ''' <summary>
    ''' A free vector in 3-D space. Add and CrossProduct return new vectors; the other
    ''' changing members work in place.
    ''' </summary>
    Public Class Vector3d

        ''' <summary>Largest sine of the angle between two directions still taken as parallel.</summary>
        Private Const AngleTolerance As Double = 0.000001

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

        Public ReadOnly Property Length As Double
            Get
                Return Math.Sqrt(m_X * m_X + m_Y * m_Y + m_Z * m_Z)
            End Get
        End Property

        Public Sub Create(ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            m_X = X
            m_Y = Y
            m_Z = Z
        End Sub

        Public Sub setFrom(ByVal Source As Vector3d)
            Create(Source.x, Source.y, Source.z)
        End Sub

        ''' <summary>Scales this vector to length 1 in place. A zero vector is left unchanged.</summary>
        Public Sub Normalize()
            Dim len As Double = Length
            If len > 0 Then Multiply(1 / len)
        End Sub

        Public Sub Multiply(ByVal Factor As Double)
            m_X *= Factor
            m_Y *= Factor
            m_Z *= Factor
        End Sub

        ''' <summary>Returns the new vector Me + Other; this vector is not changed.</summary>
        Public Function Add(ByVal Other As Vector3d) As Vector3d
            Dim result As New Vector3d
            result.Create(m_X + Other.x, m_Y + Other.y, m_Z + Other.z)
            Return result
        End Function

        ''' <summary>Returns the new vector Me × Other (right-handed).</summary>
        Public Function CrossProduct(ByVal Other As Vector3d) As Vector3d
            Dim result As New Vector3d
            result.Create(m_Y * Other.z - m_Z * Other.y,
                          m_Z * Other.x - m_X * Other.z,
                          m_X * Other.y - m_Y * Other.x)
            Return result
        End Function

        Public Function DotProduct(ByVal Other As Vector3d) As Double
            Return m_X * Other.x + m_Y * Other.y + m_Z * Other.z
        End Function

        ''' <summary>
        ''' True when the two vectors lie on one line, pointing the same or opposite ways
        ''' (sine of the angle at most 1e-6). A zero vector is parallel with nothing.
        ''' </summary>
        Public Function IsParallelWith(ByVal Other As Vector3d) As Boolean
            Dim lengths As Double = Length * Other.Length
            If lengths = 0 Then Return False
            Return CrossProduct(Other).Length <= AngleTolerance * lengths
        End Function

        ''' <summary>True when the two vectors are parallel and point the same way.</summary>
        Public Function IsCodirectionalWith(ByVal Other As Vector3d) As Boolean
            Return IsParallelWith(Other) AndAlso DotProduct(Other) > 0
        End Function

        ''' <summary>Angle between the lines of this vector and Other in radians, 0 to PI / 2. Zero when either vector is zero.</summary>
        Public Function GetAngle(ByVal Other As Vector3d) As Double
            Return Math.Atan2(CrossProduct(Other).Length, Math.Abs(DotProduct(Other)))
        End Function

        ''' <summary>Removes, in place, the component along the normal of Target.</summary>
        Public Sub Project(ByVal Target As plane)
            Dim n As Vector3d = Target.Normal
            Dim along As Double = DotProduct(n)
            m_X -= along * n.x
            m_Y -= along * n.y
            m_Z -= along * n.z
        End Sub

        ''' <summary>Applies only the linear (rotation) part of Transform, in place.</summary>
        Public Sub TransformBy(ByVal Transform As Matrix3d)
            Transform.Apply(m_X, m_Y, m_Z, False)
        End Sub

        ''' <summary>"(x, y, z)" with one decimal, for printing.</summary>
        Public Overrides Function ToString() As String
            Return Point3d.FormatTriple(m_X, m_Y, m_Z)
        End Function

    End Class

    ''' <summary>Creatable coclass of Vector3d; behaves exactly like it.</summary>
    Public Class Vector3dClass
        Inherits Vector3d
    End Class

End Namespace
