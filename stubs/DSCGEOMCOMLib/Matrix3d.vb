' Stand-in for the host's geometry library DSCGEOMCOMLib: a 4x4 affine transformation matrix
' (column vectors, p' = M * p). A new matrix is the identity.

Namespace DSCGEOMCOMLib

    ''' <summary>
    ''' An affine transform. The upper-left 3x3 block is the linear part, column 3 the
    ''' translation; the last row is always (0, 0, 0, 1).
    ''' </summary>
    Public Class Matrix3d

        Private ReadOnly m_Values(3, 3) As Double

        Public Sub New()
            For i As Integer = 0 To 3
                m_Values(i, i) = 1
            Next
        End Sub

        ''' <summary>
        ''' The matrix that maps coordinates in the system (Origin, XAxis, YAxis, ZAxis) to world
        ''' coordinates: the axes are the columns and Origin the translation.
        ''' </summary>
        Friend Shared Function FromAxes(ByVal Origin As Point3d, ByVal XAxis As Vector3d, ByVal YAxis As Vector3d, ByVal ZAxis As Vector3d) As Matrix3d
            Dim result As New Matrix3d
            result.SetColumn(0, XAxis.x, XAxis.y, XAxis.z)
            result.SetColumn(1, YAxis.x, YAxis.y, YAxis.z)
            result.SetColumn(2, ZAxis.x, ZAxis.y, ZAxis.z)
            result.SetColumn(3, Origin.x, Origin.y, Origin.z)
            Return result
        End Function

        ''' <summary>Element at Row, Column (both 0 to 3).</summary>
        Friend ReadOnly Property Element(ByVal Row As Integer, ByVal Column As Integer) As Double
            Get
                Return m_Values(Row, Column)
            End Get
        End Property

        ''' <summary>
        ''' Transforms the triple (X, Y, Z) in place: a point when IncludeTranslation is True,
        ''' otherwise a direction (linear part only).
        ''' </summary>
        Friend Sub Apply(ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByVal IncludeTranslation As Boolean)
            Dim w As Double = If(IncludeTranslation, 1.0, 0.0)
            Dim rx As Double = m_Values(0, 0) * X + m_Values(0, 1) * Y + m_Values(0, 2) * Z + m_Values(0, 3) * w
            Dim ry As Double = m_Values(1, 0) * X + m_Values(1, 1) * Y + m_Values(1, 2) * Z + m_Values(1, 3) * w
            Dim rz As Double = m_Values(2, 0) * X + m_Values(2, 1) * Y + m_Values(2, 2) * Z + m_Values(2, 3) * w
            X = rx
            Y = ry
            Z = rz
        End Sub

        ''' <summary>
        ''' Returns the inverse as a new matrix (this one is not changed). The linear part is
        ''' inverted by cofactors, so it need not be orthonormal, but it must not be singular.
        ''' </summary>
        Public Function Inverse() As Matrix3d
            Dim a As Double(,) = m_Values
            Dim c00 As Double = a(1, 1) * a(2, 2) - a(1, 2) * a(2, 1)
            Dim c01 As Double = a(1, 2) * a(2, 0) - a(1, 0) * a(2, 2)
            Dim c02 As Double = a(1, 0) * a(2, 1) - a(1, 1) * a(2, 0)
            Dim det As Double = a(0, 0) * c00 + a(0, 1) * c01 + a(0, 2) * c02
            If det = 0 Then
                Throw New InvalidOperationException("Matrix3d.Inverse: the matrix is singular.")
            End If

            Dim result As New Matrix3d
            Dim r As Double(,) = result.m_Values
            r(0, 0) = c00 / det
            r(1, 0) = c01 / det
            r(2, 0) = c02 / det
            r(0, 1) = (a(0, 2) * a(2, 1) - a(0, 1) * a(2, 2)) / det
            r(1, 1) = (a(0, 0) * a(2, 2) - a(0, 2) * a(2, 0)) / det
            r(2, 1) = (a(0, 1) * a(2, 0) - a(0, 0) * a(2, 1)) / det
            r(0, 2) = (a(0, 1) * a(1, 2) - a(0, 2) * a(1, 1)) / det
            r(1, 2) = (a(0, 2) * a(1, 0) - a(0, 0) * a(1, 2)) / det
            r(2, 2) = (a(0, 0) * a(1, 1) - a(0, 1) * a(1, 0)) / det

            ' The inverse translation is -Linv * t.
            For i As Integer = 0 To 2
                r(i, 3) = -(r(i, 0) * a(0, 3) + r(i, 1) * a(1, 3) + r(i, 2) * a(2, 3))
            Next
            Return result
        End Function

        Private Sub SetColumn(ByVal Column As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z As Double)
            m_Values(0, Column) = X
            m_Values(1, Column) = Y
            m_Values(2, Column) = Z
        End Sub

    End Class

End Namespace
