' Stand-in for the host's geometry library DSCGEOMCOMLib: an infinite plane stored as a point
' on it and a unit normal.

Namespace DSCGEOMCOMLib

    ''' <summary>
    ''' An infinite plane. Until CreateFromPointAndNormal is called it is the world XY plane.
    ''' </summary>
    Public Class plane

        Private ReadOnly m_Point As New Point3d
        Private ReadOnly m_Normal As New Vector3d

        Public Sub New()
            m_Normal.Create(0, 0, 1)
        End Sub

        ''' <summary>Copies Point and a normalised copy of Normal into the plane.</summary>
        Public Sub CreateFromPointAndNormal(ByVal Point As Point3d, ByVal Normal As Vector3d)
            m_Point.setFrom(Point)
            m_Normal.setFrom(Normal)
            m_Normal.Normalize()
        End Sub

        ''' <summary>A copy of the point the plane was built from.</summary>
        Public ReadOnly Property PointOnPlane As Point3d
            Get
                Dim result As New Point3d
                result.setFrom(m_Point)
                Return result
            End Get
        End Property

        ''' <summary>A copy of the unit normal.</summary>
        Public ReadOnly Property Normal As Vector3d
            Get
                Dim result As New Vector3d
                result.setFrom(m_Normal)
                Return result
            End Get
        End Property

    End Class

    ''' <summary>Creatable coclass of plane; behaves exactly like it.</summary>
    Public Class planeClass
        Inherits plane
    End Class

End Namespace
