Imports IronCADCOMInterop

''' <summary>
''' The example's scene in the host stand-in, which the tests build on too.
''' </summary>
Public Class ExampleScene

    Public ReadOnly App As New HostApplication
    Public ReadOnly Cabinet, Side, DoorPanel, HingePart As HostShape

    ' A cabinet of panels with a door and a hinge, whose drilling shapes reach into the left side
    ' and the door panel; its third drilling shape reaches nothing.
    Public Sub New()
        Cabinet = App.ActivePage.Shape.AddGroup("Cabinet")
        Side = AddPanel(Cabinet, "Left side", 0, 0, 0, 18, 500, 700)
        AddPanel(Cabinet, "Right side", 582, 0, 0, 18, 500, 700)
        AddPanel(Cabinet, "Bottom", 18, 0, 0, 564, 500, 18)
        Dim cDoor As HostShape = Cabinet.AddGroup("Door").MoveTo(0, -20, 0)
        cDoor.AddVariableComponent().Variable(EyeVariableComponentVariables.triName, 1).Value = "Door"
        DoorPanel = AddPanel(cDoor, "Door panel", 0, 0, 0, 600, 20, 700)

        Dim cHinge As HostShape = Cabinet.AddGroup("Hinge").MoveTo(18, 0, 590)
        cHinge.AddVariableComponent().Variable(EyeVariableComponentVariables.triName, 1).Value = "HWAssembly"
        cHinge.AttributeMgr.CreateAttributeSet("SollaTra")
        HingePart = cHinge.AddPart("Hinge")
        HingePart.AddSolid("Body", 30, 30, 10).MoveTo(0, 5, 10)
        AddDrill(HingePart, "HWDRILL_1", -8, 15, 10, 10, 10, 10)
        AddDrill(HingePart, "HWDRILL_2", 7, -12, 5, 20, 15, 20)
        AddDrill(HingePart, "HWDRILL_3", 42, 20, 10, 8, 8, 8)
    End Sub

    Public Shared Function AddPanel(ByVal cParent As HostShape, ByVal strName As String, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dSizeX As Double, ByVal dSizeY As Double, ByVal dSizeZ As Double) As HostShape
        Dim cPanel As HostShape = cParent.AddPart(strName).MoveTo(dX, dY, dZ)
        cPanel.AddSolid("Board", dSizeX, dSizeY, dSizeZ)
        Return cPanel
    End Function

    Public Shared Sub AddDrill(ByVal cPart As HostShape, ByVal strName As String, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal dSizeX As Double, ByVal dSizeY As Double, ByVal dSizeZ As Double)
        cPart.AddSolid(strName, dSizeX, dSizeY, dSizeZ).MoveTo(dX, dY, dZ).AddVariableComponent().Variable(EyeVariableComponentVariables.triName, 1).Value = "HWDrill"
    End Sub

    ''' <summary>Every hole in the scene as "part: hole at (x, y, z)", with its global place in mm.</summary>
    Public Function AllHoles() As List(Of String)
        Dim cHoles As New List(Of String)
        CollectHoles(App.ActivePage.Shape, cHoles)
        Return cHoles
    End Function

    Private Shared Sub CollectHoles(ByVal cShape As HostShape, ByVal cHoles As List(Of String))
        For i As Integer = 1 To cShape.ChildShapes.Count
            Dim cChild As HostShape = cShape.ChildShapes.Item(i)
            If cChild.Name.StartsWith("hole_") Then
                Dim dX, dY, dZ As Double
                cChild.GetTransformToGlobal().GetTranslation(dX, dY, dZ)
                cHoles.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "{0}: {1} at ({2:0.###}, {3:0.###}, {4:0.###})", cShape.Name, cChild.Name, dX * 1000, dY * 1000, dZ * 1000))
            End If
            CollectHoles(cChild, cHoles)
        Next
    End Sub

End Class
