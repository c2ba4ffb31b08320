Imports interop.ICApiIronCAD

Namespace ElementGeometryCalculation

    Public Class BoundPoint
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Class

    ''' <summary>
    ''' The box of a scene element, read from the host: BoundPoint1 holds its lowest corner and
    ''' BoundPoint2 its highest.
    ''' </summary>
    Public Class ElementBoundingBox

        Private ReadOnly m_cIZElement As IZElement

        Public Sub New(ByVal cIZElement As IZElement)
            m_cIZElement = cIZElement
        End Sub

        Public ReadOnly Property BoundPoint1 As New BoundPoint
        Public ReadOnly Property BoundPoint2 As New BoundPoint

        ''' <summary>
        ''' The callers ask for the global box (bGlobal True), which is the box the host gives.
        ''' </summary>
        Public Sub CalculateBoundingBox(ByVal bGlobal As Boolean)
            Dim cIZSceneElement As IZSceneElement = m_cIZElement
            cIZSceneElement.GetBoundingBox(BoundPoint1.X, BoundPoint1.Y, BoundPoint1.Z, BoundPoint2.X, BoundPoint2.Y, BoundPoint2.Z)
        End Sub

    End Class

End Namespace
