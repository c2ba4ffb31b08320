' Converts lengths and angles between unit codes, and scales kilogram, square-meter and
' cubic-meter figures into the mass or length unit a scene document is set to, with matching unit
' labels. Every public method takes a scene document that may be Nothing; in that case it falls
' back to the document kept by a constructor or the SceneDoc setter. An instance built with the
' parameterless constructor therefore needs SceneDoc set before Nothing is passed. Unit settings
' are read by casting the document to IZSceneDocProperty. ConvertUnits hands off to
' CalcConvertUnits, which reads the scene's scales, multiplies the value into SI units, then
' divides it into the target unit.
Imports ICApiIronCAD = interop.ICApiIronCAD

Public Class IPROUnits

    ''' <summary>
    ''' Unit codes for ConvertUnits. Codes 1-6 are fixed lengths and 9-10 are fixed angles. Codes 7
    ''' and 8 follow the scene's own length and angle settings, and 11-12 use a scale of 1.
    ''' UNIT_SYSTEM_AREA_UNITS matches no case in CalcConvertUnits, so it returns 0.
    ''' </summary>
    Public Enum ICUnit
        UNIT_MILLIMETERS = 1
        UNIT_CENTIMETERS = 2
        UNIT_METERS = 3
        UNIT_INCHES = 4
        UNIT_FEET = 5
        UNIT_YARDS = 6
        UNIT_PAGEUNITS = 7
        UNIT_PAGEANGLEUNITS = 8
        UNIT_DEGREES = 9
        UNIT_RADIANS = 10
        UNIT_SYSTEM_LENGTH_UNITS = 11
        UNIT_SYSTEM_ANGLE_UNITS = 12
        UNIT_SYSTEM_AREA_UNITS = 13
    End Enum


    ''' <summary>
    ''' Each factor is how many SI base units (meters or radians) one unit holds. Multiplying
    ''' converts into SI and dividing converts back out, e.g. 2 ft * 0.3048 = 0.6096 m, and 0.6096 /
    ''' 0.0254 = 24 in. The two cubic factors are not read anywhere in this class.
    ''' </summary>
    Public Const SCALE_MM As Double = 0.001
    Public Const SCALE_CM As Double = 0.01
    Public Const SCALE_M As Int16 = 1
    Public Const SCALE_IN As Double = 0.025400000000000002
    Public Const SCALE_FT As Double = 0.3048
    Public Const SCALE_YD As Double = 0.9144
    Public Const SCALE_MM3 As Double = 0.000000001
    Public Const SCALE_INC3 As Double = 0.00016387064
    Public Const SCALE_DEG As Double = 0.017453292519943295
    Public Const SCALE_RAD As Int16 = 1
    Public Const SCALE_SYS_LENGTH As Int16 = 1
    Public Const SCALE_SYS_ANGLE As Int16 = 1

    ''' <summary>
    ''' Fallback document, used whenever a method receives Nothing. It stays Nothing after the
    ''' parameterless constructor until SceneDoc is assigned.
    ''' </summary>
    Private m_cIZSceneDoc As ICApiIronCAD.IZSceneDoc

    ''' <summary>
    ''' Conversions follow the units of the document that owns the given element.
    ''' </summary>
    Public Sub New(ByVal cIZElm As ICApiIronCAD.IZElement)
        m_cIZSceneDoc = cIZElm.OwningDoc
    End Sub

    Public Sub New(ByVal cIZDoc As ICApiIronCAD.IZSceneDoc)
        m_cIZSceneDoc = cIZDoc
    End Sub

    ''' <summary>
    ''' The IZDoc is stored in an IZSceneDoc field, so the object passed in must also be a scene
    ''' document for the assignment to succeed.
    ''' </summary>
    Public Sub New(ByVal cIZDoc As ICApiIronCAD.IZDoc)
        m_cIZSceneDoc = cIZDoc
    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The property is untyped, so the value is converted to IZSceneDoc when stored. This lets an
    ''' instance made without a document be bound to one later.
    ''' </summary>
    Public WriteOnly Property SceneDoc()
        Set(ByVal value)
            Me.m_cIZSceneDoc = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the passed document or the stored one, then delegates. For example, 1 inch to page
    ''' units in a millimeter scene gives 1 * 0.0254 = 0.0254 m, and 0.0254 / 0.001 = 25.4.
    ''' </summary>
    Public Function ConvertUnits(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double, ByVal lngFromUnits As ICUnit, ByVal lngToUnits As ICUnit) As Double

        Dim cZDoc As ICApiIronCAD.IZSceneDoc

        If cIZDocScene Is Nothing Then
            cZDoc = m_cIZSceneDoc
        Else
            cZDoc = cIZDocScene
        End If

        ConvertUnits = CalcConvertUnits(cZDoc, dblValue, lngFromUnits, lngToUnits)
    End Function

    ''' <summary>
    ''' The input is taken as kilograms, since the kilogram case passes it through unchanged. For
    ''' example, 2 kg in a pound scene gives 2 * 2.2046 = 4.4092. A mass unit outside these four
    ''' cases leaves the result 0.
    ''' </summary>
    Public Function ConvertWeightToSceneUnits(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double) As Double

        Dim cZDoc As ICApiIronCAD.IZSceneDoc

        If cIZDocScene Is Nothing Then
            cZDoc = m_cIZSceneDoc
        Else
            cZDoc = cIZDocScene
        End If
        Dim cIZSceneProperty As ICApiIronCAD.IZSceneDocProperty
        cIZSceneProperty = CType(cZDoc, ICApiIronCAD.IZSceneDocProperty)

        Select Case cIZSceneProperty.MassUnit
            Case ICApiIronCAD.eZMassUnit.Z_GRAM
                ConvertWeightToSceneUnits = dblValue * 1000
            Case ICApiIronCAD.eZMassUnit.Z_KILOGRAM
                ConvertWeightToSceneUnits = dblValue
            Case ICApiIronCAD.eZMassUnit.Z_OUNCE
                ConvertWeightToSceneUnits = dblValue * 35.2740
            Case ICApiIronCAD.eZMassUnit.Z_POUND
                ConvertWeightToSceneUnits = dblValue * 2.2046
        End Select

    End Function

    ''' <summary>
    ''' The input is taken as square meters, and each factor is the square of the length ratio, e.g.
    ''' centimeters use 100² = 10000. For example, 0.5 m² in an inch scene gives 775.00155. An
    ''' unmatched length unit returns 0.
    ''' </summary>
    Public Function ConvertAreaToSceneUnits(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double) As Double

        Dim cZDoc As ICApiIronCAD.IZSceneDoc

        If cIZDocScene Is Nothing Then
            cZDoc = m_cIZSceneDoc
        Else
            cZDoc = cIZDocScene
        End If
        Dim cIZSceneProperty As ICApiIronCAD.IZSceneDocProperty
        cIZSceneProperty = CType(cZDoc, ICApiIronCAD.IZSceneDocProperty)

        Select Case cIZSceneProperty.LengthUnit
            Case ICApiIronCAD.eZLengthUnit.Z_CENTIMETER
                ConvertAreaToSceneUnits = dblValue * 10000
            Case ICApiIronCAD.eZLengthUnit.Z_FOOT
                ConvertAreaToSceneUnits = dblValue * 10.7639
            Case ICApiIronCAD.eZLengthUnit.Z_INCH
                ConvertAreaToSceneUnits = dblValue * 1550.0031
            Case ICApiIronCAD.eZLengthUnit.Z_METER
                ConvertAreaToSceneUnits = dblValue
            Case ICApiIronCAD.eZLengthUnit.Z_MILLERMETER
                ConvertAreaToSceneUnits = dblValue * 1000000
            Case ICApiIronCAD.eZLengthUnit.Z_YARD
                ConvertAreaToSceneUnits = dblValue * 1.19599
        End Select

    End Function

    ''' <summary>
    ''' The input is taken as cubic meters, and each factor is the cube of the length ratio, e.g.
    ''' millimeters use 1000³. For example, 0.002 m³ in a centimeter scene gives 2000. An unmatched
    ''' length unit returns 0.
    ''' </summary>
    Public Function ConvertVolumeToSceneUnits(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double) As Double

        Dim cZDoc As ICApiIronCAD.IZSceneDoc

        If cIZDocScene Is Nothing Then
            cZDoc = m_cIZSceneDoc
        Else
            cZDoc = cIZDocScene
        End If
        Dim cIZSceneProperty As ICApiIronCAD.IZSceneDocProperty
        cIZSceneProperty = CType(cZDoc, ICApiIronCAD.IZSceneDocProperty)

        Select Case cIZSceneProperty.LengthUnit
            Case ICApiIronCAD.eZLengthUnit.Z_CENTIMETER
                ConvertVolumeToSceneUnits = dblValue * 1000000
            Case ICApiIronCAD.eZLengthUnit.Z_FOOT
                ConvertVolumeToSceneUnits = dblValue * 35.3150
            Case ICApiIronCAD.eZLengthUnit.Z_INCH
                ConvertVolumeToSceneUnits = dblValue * 61024
            Case ICApiIronCAD.eZLengthUnit.Z_METER
                ConvertVolumeToSceneUnits = dblValue
            Case ICApiIronCAD.eZLengthUnit.Z_MILLERMETER
                ConvertVolumeToSceneUnits = dblValue * 1000000000
            Case ICApiIronCAD.eZLengthUnit.Z_YARD
                ConvertVolumeToSceneUnits = dblValue * 1.3080
        End Select

    End Function

    ''' <summary>
    ''' Returns the label for the unit ConvertVolumeToSceneUnits produces for the same document. It
    ''' stays an empty string when the length unit has no case.
    ''' </summary>
    Public Function GetCurrentVolumeUnit(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc) As String
        Dim cZDoc As ICApiIronCAD.IZSceneDoc
        Dim strUnit As String = ""

        If cIZDocScene Is Nothing Then
            cZDoc = m_cIZSceneDoc
        Else
            cZDoc = cIZDocScene
        End If
        Dim cIZSceneProperty As ICApiIronCAD.IZSceneDocProperty
        cIZSceneProperty = CType(cZDoc, ICApiIronCAD.IZSceneDocProperty)
        Select Case cIZSceneProperty.LengthUnit
            Case ICApiIronCAD.eZLengthUnit.Z_CENTIMETER
                strUnit = "cm³"
            Case ICApiIronCAD.eZLengthUnit.Z_FOOT
                strUnit = "ft³"
            Case ICApiIronCAD.eZLengthUnit.Z_INCH
                strUnit = "inc³"
            Case ICApiIronCAD.eZLengthUnit.Z_METER
                strUnit = "m³"
            Case ICApiIronCAD.eZLengthUnit.Z_MILLERMETER
                strUnit = "mm³"
            Case ICApiIronCAD.eZLengthUnit.Z_YARD
                strUnit = "yd³"
        End Select
        Return strUnit
    End Function

    ''' <summary>
    ''' Returns the label for the unit ConvertWeightToSceneUnits produces. It is empty when the mass
    ''' unit matches none of the four cases.
    ''' </summary>
    Public Function GetCurrentWeightUnit(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc) As String
        Dim cZDoc As ICApiIronCAD.IZSceneDoc
        Dim strUnit As String = ""

        If cIZDocScene Is Nothing Then
            cZDoc = m_cIZSceneDoc
        Else
            cZDoc = cIZDocScene
        End If
        Dim cIZSceneProperty As ICApiIronCAD.IZSceneDocProperty
        cIZSceneProperty = CType(cZDoc, ICApiIronCAD.IZSceneDocProperty)

        Select Case cIZSceneProperty.MassUnit
            Case ICApiIronCAD.eZMassUnit.Z_GRAM
                strUnit = "g"
            Case ICApiIronCAD.eZMassUnit.Z_KILOGRAM
                strUnit = "kg"
            Case ICApiIronCAD.eZMassUnit.Z_OUNCE
                strUnit = "oz"
            Case ICApiIronCAD.eZMassUnit.Z_POUND
                strUnit = "lb"
        End Select
        Return strUnit
    End Function


    ''' <summary>
    ''' Unit codes arrive as plain integers. Lengths and angles go through separate temporaries, so
    ''' a length code paired with an angle code divides a temporary still at 0, and the result is 0.
    ''' </summary>
    Private Function CalcConvertUnits(ByVal cIZDocScene As ICApiIronCAD.IZSceneDoc, ByVal dblValue As Double, ByVal lngFromUnits As Integer, ByVal lngToUnits As Integer) As Double

        Dim dblTempValueLin As Double = 0
        Dim dblTempValueAng As Double = 0
        Dim dblSceneLinScale As Double
        Dim dblSceneAngScale As Double
        Dim cIZSceneProperty As ICApiIronCAD.IZSceneDocProperty
        cIZSceneProperty = CType(cIZDocScene, ICApiIronCAD.IZSceneDocProperty)

        ' The scene scale is only used by the page-unit cases, but it is read on every call. The
        ' document must therefore be usable even when both codes are fixed units.
        Select Case cIZSceneProperty.LengthUnit
            Case ICApiIronCAD.eZLengthUnit.Z_CENTIMETER
                dblSceneLinScale = IPROUnits.SCALE_CM
            Case ICApiIronCAD.eZLengthUnit.Z_FOOT
                dblSceneLinScale = IPROUnits.SCALE_FT
            Case ICApiIronCAD.eZLengthUnit.Z_INCH
                dblSceneLinScale = IPROUnits.SCALE_IN
            Case ICApiIronCAD.eZLengthUnit.Z_METER
                dblSceneLinScale = IPROUnits.SCALE_M
            Case ICApiIronCAD.eZLengthUnit.Z_MILLERMETER
                dblSceneLinScale = IPROUnits.SCALE_MM
            Case ICApiIronCAD.eZLengthUnit.Z_YARD
                dblSceneLinScale = IPROUnits.SCALE_YD
        End Select

        ' If the angle unit is neither degrees nor radians, the scale is left at 0.
        Select Case cIZSceneProperty.AngleUnit
            Case ICApiIronCAD.eZAngleUnit.Z_DEGREE
                dblSceneAngScale = IPROUnits.SCALE_DEG
            Case ICApiIronCAD.eZAngleUnit.Z_RADIAN
                dblSceneAngScale = IPROUnits.SCALE_RAD
        End Select

        'convert from given units to SI units
        Select Case lngFromUnits
            Case ICUnit.UNIT_MILLIMETERS
                dblTempValueLin = dblValue * SCALE_MM
            Case ICUnit.UNIT_CENTIMETERS
                dblTempValueLin = dblValue * IPROUnits.SCALE_CM
            Case ICUnit.UNIT_METERS
                dblTempValueLin = dblValue * IPROUnits.SCALE_M
            Case ICUnit.UNIT_INCHES
                dblTempValueLin = dblValue * IPROUnits.SCALE_IN
            Case ICUnit.UNIT_FEET
                dblTempValueLin = dblValue * IPROUnits.SCALE_FT
            Case ICUnit.UNIT_YARDS
                dblTempValueLin = dblValue * IPROUnits.SCALE_YD
            Case ICUnit.UNIT_PAGEUNITS
                ' Page units multiply by the scene's own scale; e.g. in a foot scene, 10 page
                ' units become 3.048 m.
                dblTempValueLin = dblValue * dblSceneLinScale
            Case ICUnit.UNIT_SYSTEM_LENGTH_UNITS
                dblTempValueLin = dblValue * IPROUnits.SCALE_SYS_LENGTH
            Case ICUnit.UNIT_PAGEANGLEUNITS
                ' Angle codes convert to radians; e.g. 180 degrees * SCALE_DEG gives π.
                dblTempValueAng = dblValue * dblSceneAngScale
            Case ICUnit.UNIT_DEGREES
                dblTempValueAng = dblValue * IPROUnits.SCALE_DEG
            Case ICUnit.UNIT_RADIANS
                dblTempValueAng = dblValue * IPROUnits.SCALE_RAD
            Case ICUnit.UNIT_SYSTEM_ANGLE_UNITS
                dblTempValueAng = dblValue * IPROUnits.SCALE_SYS_ANGLE

        End Select

        ' Divides the SI temporary by the target scale; e.g. π radians / SCALE_DEG gives 180
        ' degrees. A target code with no case leaves the result 0.
        Select Case lngToUnits
            Case ICUnit.UNIT_MILLIMETERS
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_MM
            Case ICUnit.UNIT_CENTIMETERS
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_CM
            Case ICUnit.UNIT_METERS
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_M
            Case ICUnit.UNIT_INCHES
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_IN
            Case ICUnit.UNIT_FEET
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_FT
            Case ICUnit.UNIT_YARDS
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_YD
            Case ICUnit.UNIT_PAGEUNITS
                CalcConvertUnits = dblTempValueLin / dblSceneLinScale
            Case ICUnit.UNIT_SYSTEM_LENGTH_UNITS
                CalcConvertUnits = dblTempValueLin / IPROUnits.SCALE_SYS_LENGTH
            Case ICUnit.UNIT_PAGEANGLEUNITS
                ' Page angle units divide by the scene scale read above, which mirrors how
                ' UNIT_PAGEANGLEUNITS was multiplied in on the way into SI.
                CalcConvertUnits = dblTempValueAng / dblSceneAngScale
            Case ICUnit.UNIT_DEGREES
                CalcConvertUnits = dblTempValueAng / IPROUnits.SCALE_DEG
            Case ICUnit.UNIT_RADIANS
                CalcConvertUnits = dblTempValueAng / IPROUnits.SCALE_RAD
            Case ICUnit.UNIT_SYSTEM_ANGLE_UNITS
                CalcConvertUnits = dblTempValueAng / IPROUnits.SCALE_SYS_ANGLE
        End Select

    End Function

End Class
