' Stand-in for the CAD host (IronCAD): a plain in-memory scene that answers the calls SolraVex
' makes on the host's objects, late-bound and through the interop interfaces. Not a CAD system:
' every solid is a box in its own frame, and overlaps are tested on global axis-aligned boxes.
Imports interop.ICApiIronCAD

Namespace IronCADCOMInterop

    ''' <summary>The host application, with a real main window whose handle is hwnd.</summary>
    Public Class HostApplication
        Implements IZBaseApp

        Private ReadOnly m_cMainWindow As New Form With {.Text = "IronCAD (stand-in)"}
        Private ReadOnly m_cAttributeMgr As New HostAttributeMgr
        Friend m_lLastId As Integer

        Public Sub New()
            Doc = New HostDoc(Me)
            ActivePage = New HostPage(Me)
        End Sub

        Public ReadOnly Property Version As String = "21"
        Public ReadOnly Property ActivePage As HostPage
        Public ReadOnly Property Doc As HostDoc

        Public ReadOnly Property MainWindow As Form
            Get
                Return m_cMainWindow
            End Get
        End Property

        Public ReadOnly Property hwnd As Integer
            Get
                Return m_cMainWindow.Handle.ToInt32()
            End Get
        End Property

        Public ReadOnly Property ZIronCADApp As IZBaseApp
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property AttributeMgr As IZAttributeMgr Implements IZBaseApp.AttributeMgr
            Get
                Return m_cAttributeMgr
            End Get
        End Property

        Public ReadOnly Property ActiveDoc As IZSceneDoc Implements IZBaseApp.ActiveDoc
            Get
                Return Doc
            End Get
        End Property
    End Class

    ''' <summary>What the host hands to a command dropped on a page.</summary>
    Public Class HostDragDropHook
        Public Sub New(ByVal cPage As HostPage)
            Page = cPage
            Application = cPage.Application
        End Sub

        Public ReadOnly Property Application As HostApplication
        Public ReadOnly Property Page As HostPage
    End Class

    Public Class HostPage
        Public Sub New(ByVal cApp As HostApplication)
            Application = cApp
            Shape = New HostShape(Me, 0, "Scene", EyeShapeTypes.triGroupShape, eZElementType.Z_ELEMENT_UNKNOWN)
        End Sub

        Public ReadOnly Property Application As HostApplication
        ''' <summary>The root tree shape, TSID 0.</summary>
        Public ReadOnly Property Shape As HostShape

        ' Placements and boxes are worked out when they are read, so there is nothing to refresh.
        Public Sub Update()
        End Sub

        Public Sub UpdateDisplay()
        End Sub
    End Class

    Public Class HostDoc
        Implements IZSceneDoc, IZSceneDocProperty

        Private ReadOnly m_cApp As HostApplication

        Public Sub New(ByVal cApp As HostApplication)
            m_cApp = cApp
        End Sub

        Public Property LengthUnit As eZLengthUnit = eZLengthUnit.Z_MILLERMETER Implements IZSceneDocProperty.LengthUnit
        Public Property MassUnit As eZMassUnit = eZMassUnit.Z_KILOGRAM Implements IZSceneDocProperty.MassUnit
        Public Property AngleUnit As eZAngleUnit = eZAngleUnit.Z_DEGREE Implements IZSceneDocProperty.AngleUnit

        Public Function GetFirstChild() As IZElement Implements IZSceneDoc.GetFirstChild
            Return m_cApp.ActivePage.Shape
        End Function
    End Class

    ''' <summary>
    ''' One scene object serves as tree shape, instance shape and element. A solid has a box from
    ''' its origin to Size (mm) in its own frame; its placement in its parent comes from its
    ''' position component.
    ''' </summary>
    Public Class HostShape
        Implements IZElement, IZSceneElement, IZPart

        Private m_cParent As HostShape
        Private ReadOnly m_cChildren As New List(Of HostShape)
        Private ReadOnly m_cComponents As New List(Of HostComponent)
        Private m_eElementType As eZElementType
        Private m_dSize As Double()
        Private m_cAttributeMgr As HostAttributeMgr
        Private m_cLinks As List(Of HostShape)
        Private m_iChildCursor As Integer

        Friend Sub New(ByVal cPage As HostPage, ByVal lTSID As Integer, ByVal strName As String, ByVal eType As EyeShapeTypes, ByVal eElementType As eZElementType)
            Page = cPage
            TSID = lTSID
            Name = strName
            Type = eType
            m_eElementType = eElementType
            m_cComponents.Add(New HostComponent(EyeShapeComponentTypes.triPosition))
        End Sub

#Region "Scene building"
        Private Function AddChild(ByVal strName As String, ByVal eType As EyeShapeTypes, ByVal eElementType As eZElementType) As HostShape
            Page.Application.m_lLastId += 1
            Dim cShape As New HostShape(Page, Page.Application.m_lLastId, strName, eType, eElementType)
            cShape.m_cParent = Me
            m_cChildren.Add(cShape)
            Return cShape
        End Function

        Public Function AddGroup(ByVal strName As String) As HostShape
            Return AddChild(strName, EyeShapeTypes.triGroupShape, eZElementType.Z_ELEMENT_ASSEMBLY)
        End Function

        Public Function AddPart(ByVal strName As String, Optional ByVal eElementType As eZElementType = eZElementType.Z_ELEMENT_PART) As HostShape
            Return AddChild(strName, EyeShapeTypes.triCompoundShape, eElementType)
        End Function

        ''' <summary>A compound feature inside a part.</summary>
        Public Function AddCompound(ByVal strName As String) As HostShape
            Return AddChild(strName, EyeShapeTypes.triCompoundShape, eZElementType.Z_ELEMENT_FEATURE_COMPOUND)
        End Function

        ''' <summary>A box from (0,0,0) to (dX,dY,dZ) mm in its own frame, added to its part.</summary>
        Public Function AddSolid(ByVal strName As String, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double) As HostShape
            Dim cSolid As HostShape = AddChild(strName, EyeShapeTypes.triSolidShape, eZElementType.Z_ELEMENT_FEATURE)
            cSolid.m_dSize = {dX, dY, dZ}
            Dim cSweep As New HostComponent(EyeShapeComponentTypes.triSweep)
            cSweep.Variable(EyeSolidComponentVariables.triOperationType).Value = EyeShapeOperationTypes.triAdd
            cSolid.m_cComponents.Add(cSweep)
            Return cSolid
        End Function

        Public Function AddVariableComponent() As HostComponent
            Dim cComponent As New HostComponent(EyeShapeComponentTypes.triVariable)
            m_cComponents.Add(cComponent)
            Return cComponent
        End Function

        ''' <summary>Places the shape at (dX,dY,dZ) mm in its parent, turned dAngle degrees about Z.</summary>
        Public Function MoveTo(ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, Optional ByVal dAngle As Double = 0) As HostShape
            Dim dCos As Double = Math.Cos(dAngle * Math.PI / 180), dSin As Double = Math.Sin(dAngle * Math.PI / 180)
            PositionComponent.Matrix = {dCos, dSin, 0, 0, -dSin, dCos, 0, 0, 0, 0, 1, 0, dX, dY, dZ, 1}
            Return Me
        End Function

        ''' <summary>A linked copy of the shape in the same parent, with copies of its children.</summary>
        Public Function AddLinkedCopy() As HostShape
            If m_cLinks Is Nothing Then m_cLinks = New List(Of HostShape) From {Me}
            Dim cCopy As HostShape = CopyTo(m_cParent)
            cCopy.m_cLinks = m_cLinks
            m_cLinks.Add(cCopy)
            Return cCopy
        End Function

        Private Function CopyTo(ByVal cParent As HostShape) As HostShape
            Dim cCopy As HostShape = cParent.AddChild(Name, Type, m_eElementType)
            cCopy.Suppressed = Suppressed
            cCopy.KernelType = KernelType
            cCopy.m_dSize = m_dSize
            cCopy.m_cComponents.Clear()
            For Each cComponent As HostComponent In m_cComponents
                cCopy.m_cComponents.Add(cComponent.Copy())
            Next
            For Each cChild As HostShape In m_cChildren
                cChild.CopyTo(cCopy)
            Next
            Return cCopy
        End Function

        ''' <summary>
        ''' The call that adds a feature to a part: a copy of the tool shape's geometry and
        ''' components, turned into a subtract feature of this part and placed at cPlacement (its
        ''' placement in this part).
        ''' </summary>
        Public Function AddSubtractFeature(ByVal cTool As HostShape, ByVal cPlacement As IZMathMatrix) As HostShape
            Dim cFeature As HostShape = cTool.CopyTo(Me)
            cFeature.Components(EyeShapeComponentTypes.triSweep).Item(1).Variable(EyeSolidComponentVariables.triOperationType).Value = EyeShapeOperationTypes.triSubtract
            Dim cPosition As HostComponent = cFeature.PositionComponent
            cPosition.Matrix = CType(cPlacement.Data.Clone(), Double())
            For i As Integer = 12 To 14
                cPosition.Matrix(i) *= 1000
            Next
            cPosition.Variable(EyePositionAndAnchorComponentVariables.triRotationAngle).Value = 0
            cPosition.Variable(EyePositionAndAnchorComponentVariables.triPullOut).Value = 0
            Return cFeature
        End Function

#End Region

#Region "Tree shape and instance shape"
        Public ReadOnly Property Page As HostPage
        Public ReadOnly Property TSID As Integer
        Public Property Name As String Implements IZElement.Name
        Public Property Type As EyeShapeTypes
        Public Property Suppressed As Boolean
        Public Property KernelType As Integer

        Public ReadOnly Property Application As HostApplication
            Get
                Return Page.Application
            End Get
        End Property

        Public ReadOnly Property Parent As HostShape
            Get
                Return m_cParent
            End Get
        End Property

        Public ReadOnly Property ChildShapes As HostItems(Of HostShape)
            Get
                Return New HostItems(Of HostShape)(m_cChildren)
            End Get
        End Property

        Public ReadOnly Property InstanceShape As HostShape
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property IZElement As IZElement
            Get
                Return Me
            End Get
        End Property

        Public Function Components(ByVal eType As EyeShapeComponentTypes) As HostItems(Of HostComponent)
            Return New HostItems(Of HostComponent)(m_cComponents.FindAll(Function(c) c.ComponentType = eType))
        End Function

        Private ReadOnly Property PositionComponent As HostComponent
            Get
                Return m_cComponents.Find(Function(c) c.ComponentType = EyeShapeComponentTypes.triPosition)
            End Get
        End Property

        Public Sub MarkDirty()
        End Sub

        Public Sub Update()
        End Sub
#End Region

#Region "Element"
        Public ReadOnly Property Id As Integer Implements IZElement.Id
            Get
                Return TSID
            End Get
        End Property

        Private ReadOnly Property ElementType As eZElementType Implements IZElement.Type
            Get
                Return m_eElementType
            End Get
        End Property

        Public Function GetStateStatus(ByVal eState As eZElementState) As Boolean Implements IZElement.GetStateStatus
            If eState = eZElementState.Z_SUPPRESSED Then Return Suppressed
            ' A subtract feature has no face when its box meets no solid of its part.
            If Not IsSubtract Then Return False
            Dim cPart As HostShape = m_cParent
            Do While cPart.m_eElementType = eZElementType.Z_ELEMENT_FEATURE_COMPOUND
                cPart = cPart.m_cParent
            Loop
            Return Not HostMath.AnyOverlap(New List(Of Double()) From {GlobalBox()}, cPart.BodyBoxes(Nothing))
        End Function

        Public Function GetParent() As IZElement Implements IZElement.GetParent
            Return m_cParent
        End Function

        Public Function GetFirstChild() As IZElement Implements IZElement.GetFirstChild
            m_iChildCursor = 0
            Return GetNextChild()
        End Function

        Public Function GetNextChild() As IZElement Implements IZElement.GetNextChild
            If m_iChildCursor >= m_cChildren.Count Then Return Nothing
            m_iChildCursor += 1
            Return m_cChildren(m_iChildCursor - 1)
        End Function

        Public Function GetChildren() As Object Implements IZElement.GetChildren
            Return m_cChildren.ToArray()
        End Function

        Public Sub Remove() Implements IZElement.Remove
            m_cParent.m_cChildren.Remove(Me)
            If m_cLinks IsNot Nothing Then m_cLinks.Remove(Me)
        End Sub

        Public ReadOnly Property AttributeMgr As IZAttributeMgr Implements IZElement.AttributeMgr
            Get
                If m_cAttributeMgr Is Nothing Then m_cAttributeMgr = New HostAttributeMgr
                Return m_cAttributeMgr
            End Get
        End Property

        Public ReadOnly Property OwningDoc As IZSceneDoc Implements IZElement.OwningDoc
            Get
                Return Page.Application.Doc
            End Get
        End Property

        Public Function GetInternallyLinkedElements() As Object Implements IZSceneElement.GetInternallyLinkedElements
            If m_cLinks Is Nothing Then Return New HostShape() {Me}
            Return m_cLinks.ToArray()
        End Function

        Public Function GetTransformToGlobal() As IZMathMatrix Implements IZSceneElement.GetTransformToGlobal
            Return New ZMathMatrix(HostMath.ToMetres(GlobalMatrix()))
        End Function

        Public Function GetTransformToParent() As IZMathMatrix Implements IZSceneElement.GetTransformToParent
            Return New ZMathMatrix(HostMath.ToMetres(LocalMatrix()))
        End Function

        Public Function GetPositionTransform() As IZMathMatrix Implements IZSceneElement.GetPositionTransform
            Return GetTransformToParent()
        End Function

        Public Sub GetBoundingBox(ByRef dXMin As Double, ByRef dYMin As Double, ByRef dZMin As Double, ByRef dXMax As Double, ByRef dYMax As Double, ByRef dZMax As Double) Implements IZSceneElement.GetBoundingBox
            Dim cBoxes As List(Of Double()) = If(m_dSize Is Nothing, BodyBoxes(Nothing), New List(Of Double()) From {GlobalBox()})
            Dim dBox As Double() = {0, 0, 0, 0, 0, 0}
            For i As Integer = 0 To cBoxes.Count - 1
                For k As Integer = 0 To 2
                    dBox(k) = If(i = 0, cBoxes(i)(k), Math.Min(dBox(k), cBoxes(i)(k)))
                    dBox(k + 3) = If(i = 0, cBoxes(i)(k + 3), Math.Max(dBox(k + 3), cBoxes(i)(k + 3)))
                Next
            Next
            For k As Integer = 0 To 5
                dBox(k) /= 1000
            Next
            dXMin = dBox(0) : dYMin = dBox(1) : dZMin = dBox(2)
            dXMax = dBox(3) : dYMax = dBox(4) : dZMax = dBox(5)
        End Sub

        ''' <summary>
        ''' Reports the target (the assembly itself for an assembly) when a solid of this part
        ''' overlaps, with some volume, a solid of the target or of one of its parts; this part is
        ''' left out of the target, so a part never interferes with itself.
        ''' </summary>
        Public Sub CheckInterference(ByVal cTarget As IZElement, ByRef bFound As Boolean, ByRef cFound As IZArray) Implements IZPart.CheckInterference
            Dim cTargetShape As HostShape = cTarget
            bFound = cTargetShape IsNot Me AndAlso HostMath.AnyOverlap(BodyBoxes(Nothing), cTargetShape.BodyBoxes(Me))
            cFound = New HostArray(If(bFound, New IZElement() {cTarget}, New IZElement() {}))
        End Sub
#End Region

#Region "Geometry"
        Private ReadOnly Property IsSubtract As Boolean
            Get
                Dim cSweeps As HostItems(Of HostComponent) = Components(EyeShapeComponentTypes.triSweep)
                Return cSweeps.Count > 0 AndAlso cSweeps.Item(1).Variable(EyeSolidComponentVariables.triOperationType).Value = EyeShapeOperationTypes.triSubtract
            End Get
        End Property

        Private Function LocalMatrix() As Double()
            Dim cPosition As HostComponent = PositionComponent
            Dim dAngle As Double = Val(cPosition.Variable(EyePositionAndAnchorComponentVariables.triRotationAngle).Value) * Math.PI / 180
            Dim dPull As Double = Val(cPosition.Variable(EyePositionAndAnchorComponentVariables.triPullOut).Value)
            Dim dMotion As Double() = {Math.Cos(dAngle), Math.Sin(dAngle), 0, 0, -Math.Sin(dAngle), Math.Cos(dAngle), 0, 0, 0, 0, 1, 0, 0, -dPull, 0, 1}
            Return HostMath.Multiply(dMotion, cPosition.Matrix)
        End Function

        Private Function GlobalMatrix() As Double()
            If m_cParent Is Nothing Then Return LocalMatrix()
            Return HostMath.Multiply(LocalMatrix(), m_cParent.GlobalMatrix())
        End Function

        ''' <summary>The global axis-aligned box of this solid: XMin, YMin, ZMin, XMax, YMax, ZMax in mm.</summary>
        Private Function GlobalBox() As Double()
            Dim dMatrix As Double() = GlobalMatrix()
            Dim dBox As Double() = {Double.MaxValue, Double.MaxValue, Double.MaxValue, Double.MinValue, Double.MinValue, Double.MinValue}
            For iCorner As Integer = 0 To 7
                Dim dLocal As Double() = {If((iCorner And 1) = 0, 0, m_dSize(0)), If((iCorner And 2) = 0, 0, m_dSize(1)), If((iCorner And 4) = 0, 0, m_dSize(2))}
                For k As Integer = 0 To 2
                    Dim dValue As Double = dLocal(0) * dMatrix(k) + dLocal(1) * dMatrix(4 + k) + dLocal(2) * dMatrix(8 + k) + dMatrix(12 + k)
                    dBox(k) = Math.Min(dBox(k), dValue)
                    dBox(k + 3) = Math.Max(dBox(k + 3), dValue)
                Next
            Next
            Return dBox
        End Function

        ''' <summary>The boxes of the unsuppressed solids under this shape, subtract features and cLeftOut left out.</summary>
        Private Function BodyBoxes(ByVal cLeftOut As HostShape) As List(Of Double())
            Dim cBoxes As New List(Of Double())
            For Each cChild As HostShape In m_cChildren
                If cChild.Suppressed OrElse cChild Is cLeftOut Then Continue For
                If cChild.m_dSize IsNot Nothing AndAlso Not cChild.IsSubtract Then cBoxes.Add(cChild.GlobalBox())
                cBoxes.AddRange(cChild.BodyBoxes(cLeftOut))
            Next
            Return cBoxes
        End Function
#End Region

    End Class

    ''' <summary>Child shapes or components, counted and indexed from 1.</summary>
    Public Class HostItems(Of T)
        Private ReadOnly m_cItems As List(Of T)

        Friend Sub New(ByVal cItems As List(Of T))
            m_cItems = cItems
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return m_cItems.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal lIndex As Integer) As T
            Get
                Return m_cItems(lIndex - 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A shape's component: variables by id and index (names and numbers of a variable
    ''' component, the operation of a sweep, the mirror, turn and pull-out of a position), and for
    ''' a position component the shape's placement matrix (row vectors, mm).
    ''' </summary>
    Public Class HostComponent
        Private ReadOnly m_cVariables As New Dictionary(Of String, HostVariable)

        Friend Sub New(ByVal eType As EyeShapeComponentTypes)
            ComponentType = eType
        End Sub

        Friend ReadOnly Property ComponentType As EyeShapeComponentTypes
        Friend Property Matrix As Double() = {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}

        Public Function Variable(ByVal lId As Integer, Optional ByVal lIndex As Integer = 0) As HostVariable
            Dim strKey As String = lId & "," & lIndex
            If Not m_cVariables.ContainsKey(strKey) Then m_cVariables.Add(strKey, New HostVariable)
            Return m_cVariables(strKey)
        End Function

        Friend Function Copy() As HostComponent
            Dim cCopy As New HostComponent(ComponentType) With {.Matrix = CType(Matrix.Clone(), Double())}
            For Each cPair As KeyValuePair(Of String, HostVariable) In m_cVariables
                cCopy.m_cVariables.Add(cPair.Key, New HostVariable With {.Value = cPair.Value.Value})
            Next
            Return cCopy
        End Function
    End Class

    Public Class HostVariable
        Public Property Value As Object
    End Class

    Friend Class HostArray
        Implements IZArray

        Private ReadOnly m_cElements As IZElement()

        Public Sub New(ByVal cElements As IZElement())
            m_cElements = cElements
        End Sub

        Public Sub Count(ByRef lCount As Integer) Implements IZArray.Count
            lCount = m_cElements.Length
        End Sub

        Public Sub [Get](ByVal lIndex As Integer, ByRef cElement As IZElement) Implements IZArray.Get
            cElement = m_cElements(lIndex)
        End Sub
    End Class

    Friend Class HostAttributeMgr
        Implements IZAttributeMgr

        Private ReadOnly m_cSets As New Dictionary(Of String, IZAttributeSet)

        Public Function CreateAttributeSet(ByVal strName As String) As IZAttributeSet Implements IZAttributeMgr.CreateAttributeSet
            If Not m_cSets.ContainsKey(strName) Then m_cSets.Add(strName, New HostAttributeSet)
            Return m_cSets(strName)
        End Function

        Public Function GetAttributeSet(ByVal strName As String) As IZAttributeSet Implements IZAttributeMgr.GetAttributeSet
            Return If(m_cSets.ContainsKey(strName), m_cSets(strName), Nothing)
        End Function

        Public Sub RemoveAttributeSet(ByVal strName As String) Implements IZAttributeMgr.RemoveAttributeSet
            m_cSets.Remove(strName)
        End Sub

        Private Class HostAttributeSet
            Implements IZAttributeSet
        End Class
    End Class

End Namespace

Namespace interop.ICApiIronCAD

    ''' <summary>4×4 matrices as 16 values, row vectors.</summary>
    Friend Module HostMath

        Public Function Multiply(ByVal dA As Double(), ByVal dB As Double()) As Double()
            Dim dResult(15) As Double
            For r As Integer = 0 To 3
                For c As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        dResult(r * 4 + c) += dA(r * 4 + k) * dB(k * 4 + c)
                    Next
                Next
            Next
            Return dResult
        End Function

        ''' <summary>The inverse of a placement: the 3×3 part inverted, the translation moved back.</summary>
        Public Function Invert(ByVal dM As Double()) As Double()
            Dim dResult(15) As Double
            Dim dDet As Double = dM(0) * (dM(5) * dM(10) - dM(6) * dM(9)) - dM(1) * (dM(4) * dM(10) - dM(6) * dM(8)) + dM(2) * (dM(4) * dM(9) - dM(5) * dM(8))
            For r As Integer = 0 To 2
                For c As Integer = 0 To 2
                    ' Cofactor of (c, r), with the rows and columns after c and r taken cyclically.
                    Dim r1 As Integer = (c + 1) Mod 3, r2 As Integer = (c + 2) Mod 3, c1 As Integer = (r + 1) Mod 3, c2 As Integer = (r + 2) Mod 3
                    dResult(r * 4 + c) = (dM(r1 * 4 + c1) * dM(r2 * 4 + c2) - dM(r1 * 4 + c2) * dM(r2 * 4 + c1)) / dDet
                Next
            Next
            For c As Integer = 0 To 2
                dResult(12 + c) = -(dM(12) * dResult(c) + dM(13) * dResult(4 + c) + dM(14) * dResult(8 + c))
            Next
            dResult(15) = 1
            Return dResult
        End Function

        Public Function ToMetres(ByVal dM As Double()) As Double()
            Dim dResult As Double() = CType(dM.Clone(), Double())
            For i As Integer = 12 To 14
                dResult(i) /= 1000
            Next
            Return dResult
        End Function

        ''' <summary>True when a box of one list overlaps a box of the other with some volume.</summary>
        Public Function AnyOverlap(ByVal cBoxes1 As List(Of Double()), ByVal cBoxes2 As List(Of Double())) As Boolean
            Const EPS As Double = 0.000001
            For Each dA As Double() In cBoxes1
                For Each dB As Double() In cBoxes2
                    If dA(0) < dB(3) - EPS AndAlso dB(0) < dA(3) - EPS AndAlso dA(1) < dB(4) - EPS AndAlso dB(1) < dA(4) - EPS AndAlso dA(2) < dB(5) - EPS AndAlso dB(2) < dA(5) - EPS Then Return True
                Next
            Next
            Return False
        End Function

    End Module

End Namespace
