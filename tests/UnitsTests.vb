Imports interop.ICApiIronCAD

''' <summary>
''' The worked examples in IPROUnits' comments, against the host stand-in's scene document.
''' </summary>
<TestFixture>
Public Class UnitsTests

    ''' <summary>
    ''' A new application for each test, whose main window TearDown disposes.
    ''' </summary>
    Private m_cApp As HostApplication

    <SetUp>
    Public Sub NewDocument()
        m_cApp = New HostApplication
    End Sub

    <TearDown>
    Public Sub CloseDocument()
        m_cApp.MainWindow.Dispose()
    End Sub

    <Test>
    Public Sub ConvertUnitsConvertsLengthsAndAnglesToPageUnits()
        m_cApp.Doc.LengthUnit = eZLengthUnit.Z_MILLERMETER
        m_cApp.Doc.AngleUnit = eZAngleUnit.Z_DEGREE
        Dim cUnits As New IPROUnits(CType(m_cApp.ActivePage.Shape, IZElement))

        ' 2 inches × 25.4 = 50.8 mm; the element comes from the constructor, so the first argument
        ' is Nothing.
        Assert.AreEqual(50.8, cUnits.ConvertUnits(Nothing, 2, IPROUnits.ICUnit.UNIT_INCHES, IPROUnits.ICUnit.UNIT_PAGEUNITS), 0.000001)
        ' 1.5708 rad × 180 / π ≈ 90.0002 degrees, hence the tolerance of 0.001.
        Assert.AreEqual(90, cUnits.ConvertUnits(Nothing, 1.5708, IPROUnits.ICUnit.UNIT_RADIANS, IPROUnits.ICUnit.UNIT_PAGEANGLEUNITS), 0.001)
    End Sub

    <Test>
    Public Sub ConvertAreaToSceneUnits()
        m_cApp.Doc.LengthUnit = eZLengthUnit.Z_CENTIMETER

        ' The expected value is 0.5 m² in cm²: 0.5 × 100² = 5000.
        Assert.AreEqual(5000, New IPROUnits().ConvertAreaToSceneUnits(m_cApp.Doc, 0.5), 0.000001)
    End Sub

    <Test>
    Public Sub ConvertVolumeToSceneUnits()
        m_cApp.Doc.LengthUnit = eZLengthUnit.Z_MILLERMETER

        ' 0.002 m³ × 1000³ = 2,000,000 mm³.
        Assert.AreEqual(2000000, New IPROUnits(m_cApp.Doc).ConvertVolumeToSceneUnits(Nothing, 0.002), 0.000001)
    End Sub

    <Test>
    Public Sub ConvertWeightToSceneUnits()
        m_cApp.Doc.MassUnit = eZMassUnit.Z_POUND

        ' 2 × 2.2046 = 4.4092 pounds; here the document is supplied through SceneDoc rather than
        ' the constructor.
        Assert.AreEqual(4.4092, New IPROUnits With {.SceneDoc = m_cApp.Doc}.ConvertWeightToSceneUnits(Nothing, 2), 0.000001)
    End Sub

    <Test>
    Public Sub GetCurrentVolumeUnit()
        m_cApp.Doc.LengthUnit = eZLengthUnit.Z_MILLERMETER

        ' With millimetre lengths, the volume unit text is mm³.
        Assert.AreEqual("mm³", New IPROUnits(m_cApp.Doc).GetCurrentVolumeUnit(Nothing))
    End Sub

    <Test>
    Public Sub GetCurrentWeightUnit()
        m_cApp.Doc.MassUnit = eZMassUnit.Z_POUND

        Assert.AreEqual("lb", New IPROUnits(m_cApp.Doc).GetCurrentWeightUnit(Nothing))
    End Sub

End Class
