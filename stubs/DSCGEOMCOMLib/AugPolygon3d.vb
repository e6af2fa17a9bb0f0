' Stand-in for the host's geometry library DSCGEOMCOMLib: a polygon given as an ordered list of
' 3-D vertices (closing back to the first), used as a notch contour.

Imports System.Collections.Generic

Namespace DSCGEOMCOMLib

    ''' <summary>An ordered list of vertices; each stored vertex is a copy of the one appended.</summary>
    Public Class AugPolygon3d

        Private ReadOnly m_Vertices As New List(Of Point3d)

        Public Sub AppendVertex(ByVal Vertex As Point3d)
            Dim copy As New Point3d
            copy.setFrom(Vertex)
            m_Vertices.Add(copy)
        End Sub

        ''' <summary>Applies the full affine Transform to every vertex (also called as transformBy).</summary>
        Public Sub TransformBy(ByVal Transform As Matrix3d)
            For Each vertex As Point3d In m_Vertices
                vertex.TransformBy(Transform)
            Next
        End Sub

        ''' <summary>Copies of the vertices, in order.</summary>
        Public ReadOnly Property Vertices As Point3d()
            Get
                Dim result(m_Vertices.Count - 1) As Point3d
                For i As Integer = 0 To m_Vertices.Count - 1
                    result(i) = New Point3d
                    result(i).setFrom(m_Vertices(i))
                Next
                Return result
            End Get
        End Property

    End Class

End Namespace
