''' <summary>
''' Helpers that run the add-in as the host does and read back what it did.
''' </summary>
Friend Module TestScene

    Public Function StatusDialog() As dlgDrillStatus
        Return Application.OpenForms.OfType(Of dlgDrillStatus)().FirstOrDefault()
    End Function

    ''' <summary>Drills the shape through StartDrillElaborationToTShape and closes the status dialog.</summary>
    Public Function RunDrill(ByVal cShape As HostShape) As Drill
        Dim cDrill As New Drill
        cDrill.StartDrillElaborationToTShape(cShape)
        StatusDialog().Close()
        Return cDrill
    End Function

    ''' <summary>The shapes under cShape, each with its suppressed state, one per line.</summary>
    Public Function Describe(ByVal cShape As HostShape) As String
        Dim strText As String = cShape.Name & If(cShape.Suppressed, " (suppressed)", "") & vbLf
        For i As Integer = 1 To cShape.ChildShapes.Count
            strText &= Describe(cShape.ChildShapes.Item(i))
        Next
        Return strText
    End Function

    Public Function Drills(ByVal cScene As ExampleScene) As IEnumerable(Of HostShape)
        Return Enumerable.Range(1, cScene.HingePart.ChildShapes.Count).Select(Function(i) cScene.HingePart.ChildShapes.Item(i)).Where(Function(c) c.Name.StartsWith("HWDRILL"))
    End Function

End Module
