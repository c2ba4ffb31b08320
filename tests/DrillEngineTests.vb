Imports interop.ICApiIronCAD

<TestFixture>
Public Class DrillEngineTests
    Inherits SceneFixture

    ''' <summary>
    ''' The expected holes, in the order AllHoles reports them: one hole per panel that a drill of
    ''' the hinge part reaches, named after its drilling shape and placed at the drill's position.
    ''' Most tests compare against this same list, so each way of starting a run has to end in the
    ''' same two holes.
    ''' </summary>
    Private ReadOnly m_strExpected As String() = {"Left side: hole_HWDRILL_1 at (10, 15, 600)", "Door panel: hole_HWDRILL_2 at (25, -12, 595)"}
    <Test>
    Public Sub DrillingThePagePutsOneHoleIntoEachPanelThatADrillReaches()
        ' Starting from the page's top shape covers the whole scene; RunDrill also closes the
        ' status dialog that the run leaves open.
        Dim cDrill As Drill = RunDrill(m_cScene.App.ActivePage.Shape)

        ' The third drilling shape reaches nothing: its holes are removed and not counted.
        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
        ' NumHoles counts only the holes that stayed after the run, so the drill that reaches
        ' nothing adds nothing here.
        Assert.AreEqual(2, cDrill.NumHoles)
    End Sub

    <Test>
    Public Sub DrillingAnAssemblyDrillsItsPanels()
        ' Starting from the cabinet assembly instead of the page must give exactly the same holes.
        RunDrill(m_cScene.Cabinet)

        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub DrillingASinglePartDrillsThatPartOnly()
        RunDrill(m_cScene.Side)

        ' Only the left side gets its hole; the door panel is left alone even though a drill
        ' reaches it.
        Assert.AreEqual({m_strExpected(0)}, m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub EachRunSuppressesTheDrillsAndTheNextReplacesItsHoles()
        RunDrill(m_cScene.App.ActivePage.Shape)
        ' After a run, every child of the hinge part whose name starts with HWDRILL is suppressed.
        Assert.IsTrue(Drills(m_cScene).All(Function(c) c.Suppressed))

        RunDrill(m_cScene.App.ActivePage.Shape)

        ' The second run over the same scene must replace the first run's holes rather than add to
        ' them, so the list still holds just two entries.
        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
        Assert.IsTrue(Drills(m_cScene).All(Function(c) c.Suppressed))
    End Sub

    <Test>
    Public Sub LinkedCopiesGetTheirHoleOnce()
        ' The linked copy shares the left side's hole, so the expected list is unchanged.
        m_cScene.Side.AddLinkedCopy()

        RunDrill(m_cScene.App.ActivePage.Shape)

        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub PartsThatTheRulesLeaveOutGetNoHoles()
        ' Each is reached by the first drilling shape, as the left side is.
        Dim cPlate As HostShape = m_cScene.HingePart.Parent.AddPart("Plate").MoveTo(-10, 10, 5)
        cPlate.AddSolid("Board", 5, 20, 20)
        ' The name "Filler" with a leading or a trailing underscore marks a part that the rules
        ' leave out; the panels after it are a suppressed one and a profile part.
        ExampleScene.AddPanel(m_cScene.Cabinet, "_Filler", 0, 0, 0, 18, 500, 700)
        ExampleScene.AddPanel(m_cScene.Cabinet, "Filler_", 0, 0, 0, 18, 500, 700)
        ExampleScene.AddPanel(m_cScene.Cabinet, "Hidden", 0, 0, 0, 18, 500, 700).Suppressed = True
        m_cScene.Cabinet.AddPart("Profile", eZElementType.Z_ELEMENT_PROFILE_PART).AddSolid("Board", 18, 500, 700)

        RunDrill(m_cScene.App.ActivePage.Shape)

        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
    End Sub

    <TestCase(False)>
    <TestCase(True)>
    Public Sub FeaturesSuppressedForTheRunAreRestored(ByVal bPart As Boolean)
        ' The run suppresses this compound feature of the side while it works; the test checks
        ' that its name and suppressed state, and those of its child, are put back.
        Dim cEdge As HostShape = m_cScene.Side.AddCompound("Edge")
        cEdge.AddSolid("Strip", 2, 500, 700)

        ' bPart picks either the single-part path or the whole-page path, and both must restore
        ' the feature.
        RunDrill(If(bPart, m_cScene.Side, m_cScene.App.ActivePage.Shape))

        Assert.AreEqual("Edge", cEdge.Name)
        Assert.IsFalse(cEdge.Suppressed)
        Assert.IsFalse(cEdge.ChildShapes.Item(1).Suppressed)
        Assert.AreEqual(If(bPart, {m_strExpected(0)}, m_strExpected), m_cScene.AllHoles())
    End Sub

    <TestCase(False)>
    <TestCase(True)>
    Public Sub ARunThatFailsKeepsTheHolesOfTheRunBefore(ByVal bPart As Boolean)
        Dim cShape As HostShape = If(bPart, m_cScene.Side, m_cScene.App.ActivePage.Shape)
        ' This first run leaves the expected holes in place, so the failing run after it has
        ' something to keep.
        RunDrill(cShape)
        ' An assembly without a name makes the drilling loop fail.
        m_cScene.Cabinet.Name = Nothing

        RunDrill(cShape)

        ' The name is put back before the holes are read.
        m_cScene.Cabinet.Name = "Cabinet"
        Assert.AreEqual(If(bPart, {m_strExpected(0)}, m_strExpected), m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub ApplyDrillHolesDrillsTheGivenShapesThatItsDrillsReach()
        ' ChildShapes is 1-based; item 2 is the right side, which no drill reaches.
        Dim cRightSide As HostShape = m_cScene.Cabinet.ChildShapes.Item(2)

        ' The Nothing entry is skipped, and the right side gets no hole because no drill reaches
        ' it.
        Call New Drill().ApplyDrillHoles(m_cScene.HingePart, {m_cScene.Side, Nothing, m_cScene.DoorPanel, cRightSide})

        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub WhileOverlappingIsEvaluatedOnlyDrillsThatMeetThePartAreApplied()
        ' TearDown switches this back off.
        Utils.EvaluateOverlapping = True
        ' A fourth drilling shape passes right through the left side.
        ExampleScene.AddDrill(m_cScene.HingePart, "HWDRILL_4", -25, 20, 0, 30, 5, 5)
        Dim cDrill As New Drill

        cDrill.ApplyDrillHoles(m_cScene.HingePart, {m_cScene.Side, m_cScene.DoorPanel})

        ' Without the check, all four drilling shapes are applied to both panels.
        Assert.AreEqual(3, cDrill.NumHoles)
        Assert.AreEqual({m_strExpected(0), "Left side: hole_HWDRILL_4 at (-7, 20, 590)", m_strExpected(1)}, m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub ApplyDrillsDrillsTheShapeAndTheOtherPartsOfTheTopAssembly()
        ' Reached by the drilling shapes, but in a hardware or a moulding group.
        Dim cPlate As HostShape = m_cScene.HingePart.Parent.AddPart("Plate").MoveTo(-10, 10, 5)
        cPlate.AddSolid("Board", 5, 20, 20)
        Dim cMoulding As HostShape = m_cScene.Cabinet.AddGroup("Moulding")
        ' The variable named "Moulding" is what marks this group as a moulding group.
        cMoulding.AddVariableComponent().Variable(EyeVariableComponentVariables.triName, 1).Value = "Moulding"
        ExampleScene.AddPanel(cMoulding, "Cornice", 20, -15, 600, 30, 10, 10)

        ' The side is the shape to drill and the hinge part supplies the drills; the door panel is
        ' drilled as another part of the same top assembly, so two holes are made, while the plate
        ' and the cornice get none.
        Dim lCount As Integer = New Drill().ApplyDrills(m_cScene.Side, m_cScene.HingePart, "")

        Assert.AreEqual(2, lCount)
        Assert.AreEqual(m_strExpected, m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub TheHostWindowIsReadThroughThePage()
        ' IC_HWND is read through the page that ICPage is set to, and no other setup is done.
        Dim cDrill As New Drill With {.ICPage = m_cScene.App.ActivePage}

        Assert.AreEqual(m_cScene.App.hwnd, cDrill.IC_HWND)
    End Sub

End Class
