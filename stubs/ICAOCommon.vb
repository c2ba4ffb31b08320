' Stand-in for ICAOCommon, the CAD host's helper library: a small working replacement written from
' its callers in src/, not the real library. It has only the members that Drill calls.

Namespace ICAOCommon

    ''' <summary>
    ''' Scene helpers.
    ''' </summary>
    Public Class SceneUtils

        ''' <summary>
        ''' Removes the shape from the scene. The shape passed is an instance shape of the host
        ''' stand-in, which is also its element.
        ''' </summary>
        Public Sub DeleteShape(ByVal objShape As Object)
            Dim cIZElement As interop.ICApiIronCAD.IZElement = objShape
            cIZElement.Remove()
        End Sub

    End Class

    ''' <summary>
    ''' A 4x4 matrix of Doubles, identity when new. Same convention as the host: row vectors (a
    ''' point p maps to p x M), translation in row 3. Angles are in radians.
    ''' </summary>
    Public Class ICMatrix4d

        Private m_dblValue(3, 3) As Double

        Public Sub New()
            Dim i As Integer
            For i = 0 To 3
                m_dblValue(i, i) = 1
            Next i
        End Sub

        Public Property Value(ByVal lRow As Integer, ByVal lCol As Integer) As Double
            Get
                Return m_dblValue(lRow, lCol)
            End Get
            Set(ByVal dblValue As Double)
                m_dblValue(lRow, lCol) = dblValue
            End Set
        End Property

        ''' <summary>
        ''' Unit axis and angle of the rotation part, the axis as a new vector.
        ''' </summary>
        Public Sub GetVectorAxisAndAngle(ByRef cAxis As ICVector4d, ByRef dblAngle As Double)
            Dim x As Double, y As Double, z As Double
            GetAxisAndAngle(x, y, z, dblAngle)
            cAxis = New ICVector4d
            cAxis.SetPosition(x, y, z)
        End Sub

        ''' <summary>
        ''' Unit axis (rx, ry, rz) and angle (0 to pi) of the rotation part. Angle 0 gives the axis
        ''' (0, 0, 1); at angle pi the axis comes from the symmetric part and its sign is arbitrary.
        ''' </summary>
        Public Sub GetAxisAndAngle(ByRef rx As Double, ByRef ry As Double, ByRef rz As Double, ByRef dblAngle As Double)
            ' In the row-vector convention M(i,j) - M(j,i) = 2 sin(angle) times the axis component.
            Dim vx As Double = m_dblValue(1, 2) - m_dblValue(2, 1)
            Dim vy As Double = m_dblValue(2, 0) - m_dblValue(0, 2)
            Dim vz As Double = m_dblValue(0, 1) - m_dblValue(1, 0)
            Dim dblSin As Double = Math.Sqrt(vx * vx + vy * vy + vz * vz) / 2
            Dim dblCos As Double = (m_dblValue(0, 0) + m_dblValue(1, 1) + m_dblValue(2, 2) - 1) / 2

            dblAngle = Math.Atan2(dblSin, dblCos)

            If dblSin > 0.000000001 Then
                rx = vx / (2 * dblSin)
                ry = vy / (2 * dblSin)
                rz = vz / (2 * dblSin)
            ElseIf dblCos > 0 Then
                'No rotation
                rx = 0
                ry = 0
                rz = 1
                dblAngle = 0
            Else
                'Half turn: M = -I + 2 u uT, so the largest diagonal gives the best component
                Dim u(2) As Double
                Dim i As Integer = 0, j As Integer
                If m_dblValue(1, 1) > m_dblValue(i, i) Then i = 1
                If m_dblValue(2, 2) > m_dblValue(i, i) Then i = 2
                u(i) = Math.Sqrt((m_dblValue(i, i) + 1) / 2)
                For j = 0 To 2
                    If j <> i Then
                        u(j) = (m_dblValue(i, j) + m_dblValue(j, i)) / (4 * u(i))
                    End If
                Next j
                rx = u(0)
                ry = u(1)
                rz = u(2)
                dblAngle = Math.PI
            End If
        End Sub

        Public Sub GetTranslation(ByRef x As Double, ByRef y As Double, ByRef z As Double)
            x = m_dblValue(3, 0)
            y = m_dblValue(3, 1)
            z = m_dblValue(3, 2)
        End Sub

        ''' <summary>
        ''' Sets the rotation part (rows and columns 0 to 2) to the rotation by dblAngle about cAxis.
        ''' bKeepTranslation True keeps row 3 (translation) as it is; False sets the translation to 0.
        ''' </summary>
        Public Sub SetRotationAboutArbitraryAxis(ByVal cAxis As ICVector4d, ByVal dblAngle As Double, ByVal bKeepTranslation As Boolean)
            Dim dblRot(,) As Double = RotationRows(cAxis, dblAngle)
            Dim i As Integer, j As Integer
            For i = 0 To 2
                For j = 0 To 2
                    m_dblValue(i, j) = dblRot(i, j)
                Next j
            Next i
            If Not bKeepTranslation Then
                m_dblValue(3, 0) = 0
                m_dblValue(3, 1) = 0
                m_dblValue(3, 2) = 0
            End If
        End Sub

        ''' <summary>
        ''' Me = Me x cMtrx.
        ''' </summary>
        Public Sub MultiplySelfByMatrix(ByVal cMtrx As ICMatrix4d)
            Dim dblResult(3, 3) As Double
            Dim i As Integer, j As Integer, k As Integer
            For i = 0 To 3
                For j = 0 To 3
                    For k = 0 To 3
                        dblResult(i, j) = dblResult(i, j) + m_dblValue(i, k) * cMtrx.Value(k, j)
                    Next k
                Next j
            Next i
            m_dblValue = dblResult
        End Sub

        ''' <summary>
        ''' 3x3 rotation by dblAngle about cAxis for row vectors (p x R): the transpose of the
        ''' column-vector Rodrigues matrix. The axis is normalized here.
        ''' </summary>
        Friend Shared Function RotationRows(ByVal cAxis As ICVector4d, ByVal dblAngle As Double) As Double(,)
            Dim x As Double, y As Double, z As Double
            cAxis.GetPosition(x, y, z)
            Dim dblLen As Double = Math.Sqrt(x * x + y * y + z * z)
            x = x / dblLen
            y = y / dblLen
            z = z / dblLen

            Dim c As Double = Math.Cos(dblAngle)
            Dim s As Double = Math.Sin(dblAngle)
            Dim t As Double = 1 - c
            Dim dblRot(2, 2) As Double

            dblRot(0, 0) = c + t * x * x
            dblRot(0, 1) = t * x * y + s * z
            dblRot(0, 2) = t * x * z - s * y
            dblRot(1, 0) = t * x * y - s * z
            dblRot(1, 1) = c + t * y * y
            dblRot(1, 2) = t * y * z + s * x
            dblRot(2, 0) = t * x * z + s * y
            dblRot(2, 1) = t * y * z - s * x
            dblRot(2, 2) = c + t * z * z

            Return dblRot
        End Function

    End Class

    ''' <summary>
    ''' A vector (x, y, z).
    ''' </summary>
    Public Class ICVector4d

        Private m_dblX As Double, m_dblY As Double, m_dblZ As Double

        Public Sub New()
        End Sub

        Public Sub SetPosition(ByVal x As Double, ByVal y As Double, ByVal z As Double)
            m_dblX = x
            m_dblY = y
            m_dblZ = z
        End Sub

        Public Sub GetPosition(ByRef x As Double, ByRef y As Double, ByRef z As Double)
            x = m_dblX
            y = m_dblY
            z = m_dblZ
        End Sub

        ''' <summary>
        ''' Rotates the vector by dblAngle about cAxis; the same as multiplying it by the matrix
        ''' that ICMatrix4d.SetRotationAboutArbitraryAxis makes.
        ''' </summary>
        Public Sub RotateAboutArbitraryAxis(ByVal cAxis As ICVector4d, ByVal dblAngle As Double)
            Dim dblRot(,) As Double = ICMatrix4d.RotationRows(cAxis, dblAngle)
            Dim x As Double = m_dblX, y As Double = m_dblY, z As Double = m_dblZ
            m_dblX = x * dblRot(0, 0) + y * dblRot(1, 0) + z * dblRot(2, 0)
            m_dblY = x * dblRot(0, 1) + y * dblRot(1, 1) + z * dblRot(2, 1)
            m_dblZ = x * dblRot(0, 2) + y * dblRot(1, 2) + z * dblRot(2, 2)
        End Sub

    End Class

    ''' <summary>
    ''' A placement: rotation axis and angle, and position.
    ''' </summary>
    Public Class ICPosition
        Public RotX As Double
        Public RotY As Double
        Public RotZ As Double
        Public RotAngle As Double
        Public PosX As Double
        Public PosY As Double
        Public PosZ As Double
    End Class

End Namespace
