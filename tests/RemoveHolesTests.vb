''' <summary>
''' Tests for removing holes after a full run over the page: removing every drill hole under a
''' shape, and removing only the holes made by one drilling part. The last test adds a second
''' drilling part and a multi-hole, and checks that removing by part keeps the other part's hole,
''' while removing everything still leaves the multi-hole's features in place and not suppressed.
''' </summary>
<TestFixture>
Public Class RemoveHolesTests
    Inherits SceneFixture

    <Test>
    Public Sub RemoveDrillHolesRemovesEveryDrillHole()
        Dim cDrill As Drill = RunDrill(m_cScene.App.ActivePage.Shape)

        cDrill.RemoveDrillHoles(m_cScene.App.ActivePage.Shape)

        Assert.IsEmpty(m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub RemoveDrillHolesCreatedByTShapeRemovesThatPartsHoles()
        Dim cDrill As Drill = RunDrill(m_cScene.App.ActivePage.Shape)

        ' Both holes came from the hinge part's drills, so removing that part's holes empties the
        ' list.
        cDrill.RemoveDrillHolesCreatedByTShape(m_cScene.HingePart)

        Assert.IsEmpty(m_cScene.AllHoles())
    End Sub

    <Test>
    Public Sub AnotherDrillingPartsHolesAndMultiHolesStay()
        ' A connector whose drilling shape reaches the bottom, and a multi-hole in the right side.
        Dim cConnector As HostShape = m_cScene.Cabinet.AddGroup("Connector").AddPart("Connector").MoveTo(300, 250, 10)
        ' The drill sits at the connector's origin, so its hole is reported at (300, 250, 10).
        ExampleScene.AddDrill(cConnector, "HWDRILL_C", 0, 0, 0, 8, 8, 12)
        Dim cMultiHole As HostShape = m_cScene.Cabinet.ChildShapes.Item(2).AddCompound("Pockets")
        ' The variable name "MHoleComponent" and the subtracting solid together make this compound
        ' a multi-hole.
        cMultiHole.AddVariableComponent().Variable(EyeVariableComponentVariables.triName, 1).Value = "MHoleComponent"
        cMultiHole.AddSolid("Pocket", 5, 5, 5).Components(EyeShapeComponentTypes.triSweep).Item(1).Variable(EyeSolidComponentVariables.triOperationType).Value = EyeShapeOperationTypes.triSubtract
        Dim cDrill As Drill = RunDrill(m_cScene.App.ActivePage.Shape)

        cDrill.RemoveDrillHolesCreatedByTShape(m_cScene.HingePart)
        Assert.AreEqual({"Bottom: hole_HWDRILL_C at (300, 250, 10)"}, m_cScene.AllHoles())

        cDrill.RemoveDrillHoles(m_cScene.App.ActivePage.Shape)
        Assert.IsEmpty(m_cScene.AllHoles())
        ' Describe adds " (suppressed)" to a suppressed shape, so this checks that both shapes
        ' remain and neither of them is suppressed.
        Assert.AreEqual("Pockets" & vbLf & "Pocket" & vbLf, Describe(cMultiHole))
    End Sub

End Class
