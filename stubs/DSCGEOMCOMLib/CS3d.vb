' Stand-in for the host's geometry library DSCGEOMCOMLib: a coordinate system (origin plus X,
' Y and Z axes), moved and turned in its own axes, and convertible to a local-to-world matrix.

Namespace DSCGEOMCOMLib

    ''' <summary>
    ''' A coordinate system; new = world. Origin and axes are held privately: the getters
    ''' return copies and the setters copy the value in, so changing a returned object never
    ''' changes the system. Axes are stored as given (no re-orthonormalisation).
    ''' </summary>
    Public Class CS3d

        Private ReadOnly m_Origin As New Point3d
        Private ReadOnly m_XAxis As New Vector3d
        Private ReadOnly m_YAxis As New Vector3d
        Private ReadOnly m_ZAxis As New Vector3d

        Public Sub New()
            m_XAxis.Create(1, 0, 0)
            m_YAxis.Create(0, 1, 0)
            m_ZAxis.Create(0, 0, 1)
        End Sub

        Public Property Origin As Point3d
            Get
                Dim result As New Point3d
                result.setFrom(m_Origin)
                Return result
            End Get
            Set(ByVal Value As Point3d)
                m_Origin.setFrom(Value)
            End Set
        End Property

        Public Property XAxis As Vector3d
            Get
                Return CopyOf(m_XAxis)
            End Get
            Set(ByVal Value As Vector3d)
                m_XAxis.setFrom(Value)
            End Set
        End Property

        Public Property YAxis As Vector3d
            Get
                Return CopyOf(m_YAxis)
            End Get
            Set(ByVal Value As Vector3d)
                m_YAxis.setFrom(Value)
            End Set
        End Property

        Public Property ZAxis As Vector3d
            Get
                Return CopyOf(m_ZAxis)
            End Get
            Set(ByVal Value As Vector3d)
                m_ZAxis.setFrom(Value)
            End Set
        End Property

        ''' <summary>
        ''' Get: a new matrix mapping local coordinates to world (columns = axes, translation =
        ''' origin); its Inverse maps world to local. Set: axes and origin are read from the
        ''' columns of the given matrix.
        ''' </summary>
        Public Property Matrix3d As Matrix3d
            Get
                Return DSCGEOMCOMLib.Matrix3d.FromAxes(m_Origin, m_XAxis, m_YAxis, m_ZAxis)
            End Get
            Set(ByVal Value As Matrix3d)
                m_XAxis.Create(Value.Element(0, 0), Value.Element(1, 0), Value.Element(2, 0))
                m_YAxis.Create(Value.Element(0, 1), Value.Element(1, 1), Value.Element(2, 1))
                m_ZAxis.Create(Value.Element(0, 2), Value.Element(1, 2), Value.Element(2, 2))
                m_Origin.x = Value.Element(0, 3)
                m_Origin.y = Value.Element(1, 3)
                m_Origin.z = Value.Element(2, 3)
            End Set
        End Property

        ''' <summary>
        ''' Moves the origin by Offset given in this system's own axes:
        ''' Origin += Offset.x * XAxis + Offset.y * YAxis + Offset.z * ZAxis.
        ''' </summary>
        Public Sub TranslateCS(ByVal Offset As Vector3d)
            Dim worldOffset As New Vector3d
            worldOffset.setFrom(Offset)
            worldOffset.TransformBy(Matrix3d)
            m_Origin.Add(worldOffset)
        End Sub

        ''' <summary>Turns Y and Z by Angle radians about the own X axis (right-hand rule).</summary>
        Public Sub RotateCSAroundX(ByVal Angle As Double)
            RotatePair(m_YAxis, m_ZAxis, Angle)
        End Sub

        ''' <summary>Turns Z and X by Angle radians about the own Y axis (right-hand rule).</summary>
        Public Sub RotateCSAroundY(ByVal Angle As Double)
            RotatePair(m_ZAxis, m_XAxis, Angle)
        End Sub

        ''' <summary>Turns X and Y by Angle radians about the own Z axis (right-hand rule).</summary>
        Public Sub RotateCSAroundZ(ByVal Angle As Double)
            RotatePair(m_XAxis, m_YAxis, Angle)
        End Sub

        ''' <summary>
        ''' Cyclic change of axes, origin fixed: new X = old Y, new Y = old Z, new Z = old X.
        ''' The system stays right-handed and three calls give the original system back.
        ''' </summary>
        ''' <remarks>
        ''' Direction chosen from ApexTieLanriLor.CreateHoles: the tie system there has X along
        ''' the tie (through the purlin web), Y normal to the roof and Z along the purlin. A hole
        ''' pattern lies in its system's XY plane with Z as the hole axis, so one call must bring
        ''' the web plane (old Y, Z) into XY and the tie direction (old X) into Z. The other
        ''' cycle would make the roof normal the hole axis. The two further calls after the holes
        ''' complete the cycle, so the following TranslateCS along Y works in the original axes.
        ''' </remarks>
        Public Sub ChangeCS2XY()
            Dim oldX As Vector3d = CopyOf(m_XAxis)
            m_XAxis.setFrom(m_YAxis)
            m_YAxis.setFrom(m_ZAxis)
            m_ZAxis.setFrom(oldX)
        End Sub

        ''' <summary>A = cos * A + sin * B, B = cos * B - sin * A (A turns towards B).</summary>
        Private Shared Sub RotatePair(ByVal A As Vector3d, ByVal B As Vector3d, ByVal Angle As Double)
            Dim c As Double = Math.Cos(Angle)
            Dim s As Double = Math.Sin(Angle)
            Dim oldA As Vector3d = CopyOf(A)
            A.Create(c * A.x + s * B.x, c * A.y + s * B.y, c * A.z + s * B.z)
            B.Create(c * B.x - s * oldA.x, c * B.y - s * oldA.y, c * B.z - s * oldA.z)
        End Sub

        Private Shared Function CopyOf(ByVal Source As Vector3d) As Vector3d
            Dim result As New Vector3d
            result.setFrom(Source)
            Return result
        End Function

    End Class

    ''' <summary>Creatable coclass of CS3d; behaves exactly like it.</summary>
    Public Class CS3dClass
        Inherits CS3d
    End Class

End Namespace
