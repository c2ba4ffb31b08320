' Stand-in for the CAD host's (IronCAD) COM interop: the enums and interfaces that SolraVex uses,
' written from its callers. Not the real interop library. The scene that answers them is in
' IronCADHost.vb.

Namespace IronCADCOMInterop

    Public Enum EyeSelectedItemsTypes
        triTreeShape = 1
    End Enum

    Public Enum EyeShapeTypes
        triSolidShape = 1
        triGroupShape = 2
        triCompoundShape = 3
        triEdgeBevelShape = 4
    End Enum

    Public Enum EyeShapeComponentTypes
        triVariable = 1
        triSweep = 2
        triPosition = 3
    End Enum

    Public Enum EyeVariableComponentVariables
        triName = 1
        triNumber = 2
    End Enum

    Public Enum EyeSolidComponentVariables
        triOperationType = 1
    End Enum

    Public Enum EyeShapeOperationTypes
        triAdd = 0
        triSubtract = 1
    End Enum

    ''' <summary>
    ''' triRotationAngle turns a shape about its own Z axis (degrees), triPullOut moves it along its
    ''' own -Y axis (mm): a door's turn and a drawer's pull-out. Both are 0 in the closed place.
    ''' </summary>
    Public Enum EyePositionAndAnchorComponentVariables
        triMirror = 1
        triRotationAngle = 2
        triPullOut = 3
    End Enum

    Public Enum EyeShapeKernelTypes
        triACIS = 1
    End Enum

End Namespace

Namespace interop.ICApiIronCAD

    Public Enum eZElementState
        Z_SUPPRESSED = 1
        Z_NOFACE = 2
    End Enum

    Public Enum eZElementType
        Z_ELEMENT_UNKNOWN = 0
        Z_ELEMENT_ASSEMBLY = 1
        Z_ELEMENT_PART = 2
        Z_ELEMENT_SHEETMETAL_PART = 3
        Z_ELEMENT_FACET_PART = 4
        Z_ELEMENT_PROFILE_PART = 5
        Z_ELEMENT_FEATURE_COMPOUND = 6
        Z_ELEMENT_FEATURE = 7
    End Enum

    Public Enum eZLengthUnit
        Z_MILLERMETER = 1
        Z_CENTIMETER = 2
        Z_METER = 3
        Z_INCH = 4
        Z_FOOT = 5
        Z_YARD = 6
    End Enum

    Public Enum eZMassUnit
        Z_GRAM = 1
        Z_KILOGRAM = 2
        Z_OUNCE = 3
        Z_POUND = 4
    End Enum

    Public Enum eZAngleUnit
        Z_DEGREE = 1
        Z_RADIAN = 2
    End Enum

    Public Interface IZBaseApp
        ReadOnly Property AttributeMgr As IZAttributeMgr
        ReadOnly Property ActiveDoc As IZSceneDoc
    End Interface

    Public Interface IZAttributeSet
    End Interface

    Public Interface IZAttributeMgr
        Function CreateAttributeSet(ByVal strName As String) As IZAttributeSet
        ''' <summary>Nothing when the set is absent.</summary>
        Function GetAttributeSet(ByVal strName As String) As IZAttributeSet
        Sub RemoveAttributeSet(ByVal strName As String)
    End Interface

    Public Interface IZElement
        ReadOnly Property Id As Integer
        Property Name As String
        ReadOnly Property Type As eZElementType
        Function GetStateStatus(ByVal eState As eZElementState) As Boolean
        ''' <summary>Nothing at the scene root.</summary>
        Function GetParent() As IZElement
        Function GetFirstChild() As IZElement
        Function GetNextChild() As IZElement
        ''' <summary>An array of IZElement.</summary>
        Function GetChildren() As Object
        Sub Remove()
        ReadOnly Property AttributeMgr As IZAttributeMgr
        ReadOnly Property OwningDoc As IZSceneDoc
    End Interface

    Public Interface IZSceneElement
        ''' <summary>An array of the linked copies of the element, the element among them.</summary>
        Function GetInternallyLinkedElements() As Object
        Function GetTransformToGlobal() As IZMathMatrix
        Function GetTransformToParent() As IZMathMatrix
        Function GetPositionTransform() As IZMathMatrix
        ''' <summary>The element's global axis-aligned box, in metres.</summary>
        Sub GetBoundingBox(ByRef dXMin As Double, ByRef dYMin As Double, ByRef dZMin As Double, ByRef dXMax As Double, ByRef dYMax As Double, ByRef dZMax As Double)
    End Interface

    Public Interface IZPart
        Sub CheckInterference(ByVal cTarget As IZElement, ByRef bFound As Boolean, ByRef cFound As IZArray)
    End Interface

    Public Interface IZArray
        Sub Count(ByRef lCount As Integer)
        Sub [Get](ByVal lIndex As Integer, ByRef cElement As IZElement)
    End Interface

    ''' <summary>
    ''' 16 values in Data, row vectors (a point p maps to p × M), the translation in Data(12) to
    ''' Data(14) in metres.
    ''' </summary>
    Public Interface IZMathMatrix
        ReadOnly Property Data As Double()
        ''' <summary>Me = Me × cMatrix.</summary>
        Sub MultiplyBy(ByVal cMatrix As IZMathMatrix)
        Sub Invert()
        Sub GetTranslation(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double)
    End Interface

    Public Class ZMathMatrix
        Implements IZMathMatrix

        Private m_dData As Double()

        Public Sub New(ByVal dData As Double())
            m_dData = CType(dData.Clone(), Double())
        End Sub

        Public ReadOnly Property Data As Double() Implements IZMathMatrix.Data
            Get
                Return m_dData
            End Get
        End Property

        Public Sub MultiplyBy(ByVal cMatrix As IZMathMatrix) Implements IZMathMatrix.MultiplyBy
            m_dData = HostMath.Multiply(m_dData, cMatrix.Data)
        End Sub

        Public Sub Invert() Implements IZMathMatrix.Invert
            m_dData = HostMath.Invert(m_dData)
        End Sub

        Public Sub GetTranslation(ByRef dX As Double, ByRef dY As Double, ByRef dZ As Double) Implements IZMathMatrix.GetTranslation
            dX = m_dData(12)
            dY = m_dData(13)
            dZ = m_dData(14)
        End Sub
    End Class

    Public Interface IZDoc
    End Interface

    Public Interface IZSceneDoc
        Inherits IZDoc
        ''' <summary>The scene root: the element of the page's root shape.</summary>
        Function GetFirstChild() As IZElement
    End Interface

    Public Interface IZSceneDocUtility
        Function GetElementById(ByVal lId As Integer) As IZElement
    End Interface

    Public Interface IZSceneDocProperty
        Property LengthUnit As eZLengthUnit
        Property MassUnit As eZMassUnit
        Property AngleUnit As eZAngleUnit
    End Interface

End Namespace
