Imports SolraVex.Utils
Imports IronCADCOMInterop
Imports IronCADCOMInterop.EyeShapeTypes
Imports IronCADCOMInterop.EyeShapeComponentTypes
Imports IronCADCOMInterop.EyeVariableComponentVariables

Partial Public Class Drill



    Private Sub getAndSuppressMultiHoles(ByVal pChildShapes As Object, ByVal cArrayMHoles As ArrayList)
        '**********************************************************************************************************
        '*                      alle "Multiholes" rekursiv sammeln und suppressen
        '**********************************************************************************************************

        On Error Resume Next

        'abbruchbedingungen : kein pChildshapes --> exit
        If pChildShapes Is Nothing Then
            Exit Sub
        End If

        'pchildshapes selbst enthält die child shapes --> siehe objImportInstance.Templateshape.Instanceshapes = das enthält 4 childshapes

        'child shapes durchlaufen - solange man äste hat,
        'CHILDSHAPES('3').instanceshape.name = die jeweils 4 kinder --> deren childshapes checken, solange nicht das Multihole Auto bei CHILDSHAPES('3').INSTANCESHAPE.CHILDSAHPES('i').instanceshape.variables(componentNAME) = MHoleComponent
        Dim i As Integer
        ' COM collections here are 1-based; errors on any child are swallowed by On Error Resume
        ' Next and the loop goes on.
        For i = 1 To pChildShapes.Count
            Debug.Print(pChildShapes.Item(i).InstanceShape.name)

            ' Groups and non-multi-hole compounds are both descended into. Other shape types are
            ' skipped here, because a multi-hole is only recognised on a compound.
            If pChildShapes.Item(i).InstanceShape.Type = triGroupShape Then
                getAndSuppressMultiHoles(pChildShapes.Item(i).ChildShapes, cArrayMHoles)
            Else
                If pChildShapes.Item(i).InstanceShape.Type = triCompoundShape Then   'Parts gibts gar nicht mehr !, auf alle Fälle diese Baugruppen checken
                    ' A check that fails resumes inside its Then block, so Err is read there first.
                    Err.Clear()
                    If isShapeAMultiHole(pChildShapes.Item(i)) Then
                        If Err.Number <> 0 Then Continue For
                        ' A multi-hole is suppressed and collected as a unit, and its children are
                        ' never searched, so holes nested inside it are not visited.
                        pChildShapes.Item(i).InstanceShape.Suppressed = True
                        ' This list receives InstanceShape objects, while getDrillHoles collects
                        ' tree shapes; callers must handle the two lists differently.
                        cArrayMHoles.Add(pChildShapes.Item(i).InstanceShape)
                    Else
                        getAndSuppressMultiHoles(pChildShapes.Item(i).ChildShapes, cArrayMHoles)
                    End If

                End If
            End If


        Next

    End Sub

    Private Function isShapeAMultiHole(ByVal objTreeShape As Object) As Boolean
        Dim isHole As Boolean = False
        Dim objIShape As Object
        objIShape = objTreeShape.instanceshape

        '1. check component MHoleComponent
        'alle Holes sind ja mal MultiHole nach Macropilot, auch wenn per GARDENIA modifiziert; wenns SlotAuto ist, dann gibt es davon eins pro Slot, im Falle HWHole sind es 4 Bohrungen gleichzeitig
        If objIShape.Components(triVariable).Count > 0 Then
            ' Only the first variable component is checked; a matching name on a later component
            ' is ignored.
            Dim objComp As Object = objIShape.Components(triVariable).Item(1)
            If objComp.Variable(triName, 1).Value = "MHoleComponent" Then isHole = True
        End If

        Return isHole

    End Function


    Private Function isSlotAuto(ByVal objIShape As Object) As Boolean
        Dim isHW As Boolean
        Dim objComp As Object
        If objIShape.Components(triVariable).Count > 0 Then
            objComp = objIShape.Components(triVariable).Item(1)
            If objComp.Variable(triName, 0).value = "JalsarioEng" And objComp.Variable(triName, 1).value = "Slot_Auto" Then isHW = True
        End If

        Return isHW
    End Function


    Private Function GetToolSlotAuto(ByVal objIShape As Object) As Integer
        Dim TN As Integer
        Dim objComp As Object
        If objIShape.Components(triVariable).Count > 0 Then
            objComp = objIShape.Components(triVariable).Item(1)
            ' Returns 0 when the shape is not a slot auto or has no variable component, so 0
            ' doubles as "no tool number".
            If objComp.Variable(triName, 0).value = "JalsarioEng" And objComp.Variable(triName, 1).value = "Slot_Auto" Then TN = objComp.Variable(triNumber, 1).value
        End If

        Return TN
    End Function

    Private Sub getDrillHoles(ByVal pChildShapes As Object, ByVal cArrayHoles As ArrayList, ByVal bSuppress As Boolean)
        '**********************************************************************************************************
        '*                      alle Hohlräumw sammeln, die in der SolraVex gesetzt wurden --> Drillhole
        '**********************************************************************************************************


        On Error Resume Next

        'abbruchbedingungen : kein pChildshapes --> exit
        If pChildShapes Is Nothing Then
            Exit Sub
        End If

        'pchildshapes selbst enthält die child shapes --> siehe objImportInstance.Templateshape.Instanceshapes = das enthält 4 childshapes

        'child shapes durchlaufen - solange man Äste hat,
        'CHILDSHAPES('3').instanceshape.name = die jeweils 4 kinder --> deren childshapes checken, solange nicht das Multihole Auto bei CHILDSHAPES('3').INSTANCESHAPE.CHILDSAHPES('i').instanceshape.variables(componentNAME) = MHoleComponent
        Dim i As Integer
        For i = 1 To pChildShapes.Count

            If pChildShapes.Item(i).InstanceShape.Type = triGroupShape Then
                getDrillHoles(pChildShapes.Item(i).ChildShapes, cArrayHoles, bSuppress)
            Else
                If pChildShapes.Item(i).InstanceShape.Type = triCompoundShape Then   'Parts gibts gar nicht mehr !
                    getDrillHoles(pChildShapes.Item(i).ChildShapes, cArrayHoles, bSuppress)
                Else
                    If pChildShapes.Item(i).InstanceShape.Type > 0 Then    'alle Parts sind gemeint !!!

                        Err.Clear()
                        If isShapeAnHoleDrill(pChildShapes.Item(i)) Then
                            If Err.Number <> 0 Then Continue For
                            ' With bSuppress False, the same walk unsuppresses every found drill
                            ' hole, so one routine both hides and shows them.
                            If bSuppress Then
                                pChildShapes.Item(i).InstanceShape.Suppressed = True
                            Else
                                pChildShapes.Item(i).InstanceShape.Suppressed = False
                            End If
                            ' The tree shape is stored, not the instance shape, so callers can
                            ' later walk up its parents with GetHWSystemPath.
                            cArrayHoles.Add(pChildShapes.Item(i))
                        End If


                    End If
                End If
            End If


        Next


    End Sub


    'Every drill hole's tree shape under pChildShapes, through groups and compounds, changing nothing
    Private Sub getAllDrillHoles(ByVal pChildShapes As Object, ByVal cArrayHoles As ArrayList)
        Dim i As Integer
        For i = 1 To pChildShapes.Count
            If pChildShapes.Item(i).InstanceShape.Type = triGroupShape Or pChildShapes.Item(i).InstanceShape.Type = triCompoundShape Then
                getAllDrillHoles(pChildShapes.Item(i).ChildShapes, cArrayHoles)
            ElseIf pChildShapes.Item(i).InstanceShape.Type > 0 Then
                If isShapeAnHoleDrill(pChildShapes.Item(i)) Then cArrayHoles.Add(pChildShapes.Item(i))
            End If
        Next
    End Sub


    'A drilling shape: the counterpart of isShapeAnHoleDrill
    Private Function isShapeADrill(ByVal objTreeShape As Object) As Boolean
        Dim isDrill As Boolean = False
        Dim objIShape As Object
        objIShape = objTreeShape.instanceshape

        Dim _name As String = objIShape.name
        _name = _name.ToUpper
        _name = _name.Replace("#1", "")
        _name = _name.Replace("#2", "")
        _name = _name.Replace("#3", "")

        If _name.StartsWith("HWDRILL") Or _name.StartsWith("HW_DRILL") Then
            If objIShape.Components(triVariable).Count > 0 Then
                Dim objComp As Object
                objComp = objIShape.Components(triVariable).Item(1)
                If objComp.Variable(triName, 1).Value = "HWDrill" Or _
                    objComp.Variable(triName, 1).Value = "PRODrill" Then isDrill = True
            End If
        End If

        Return isDrill

    End Function


    Private Function isShapeAnHoleDrill(ByVal objTreeShape As Object) As Boolean
        Dim isHole As Boolean = False
        Dim objIShape As Object
        objIShape = objTreeShape.instanceshape

        Dim _name As String = objIShape.name
        _name = _name.ToUpper
        ' Part-number suffixes are stripped before the prefix test, e.g. "hole_hwdrill#2" becomes
        ' "HOLE_HWDRILL". Only #1 to #3 are removed.
        _name = _name.Replace("#1", "")     'teilenummer aus v14
        _name = _name.Replace("#2", "")
        _name = _name.Replace("#3", "")

        If (_name.ToUpper.StartsWith("HOLE_HWDRILL") Or _
            _name.ToUpper.StartsWith("HOLE_HW_DRILL") Or _
            _name.Contains("HOLE_HWDRILL")) = True Then

            'abfrage Component enthalten ?
            If objIShape.Components(triVariable).Count > 0 Then
                Dim objComp As Object
                objComp = objIShape.Components(triVariable).Item(1)
                If objComp.Variable(triName, 1).Value = "PRODrillHole" Or _
                    objComp.Variable(triName, 1).Value = "HWDrillHole" Then isHole = True
            End If
        End If

        Return isHole

    End Function


    Private Function IsAssemblyHW(ByVal objIShape As Object) As Boolean
        Dim isHW As Boolean = False
        If objIShape.Components(triVariable).Count > 0 Then
            Dim objComp As Object = objIShape.Components(triVariable).Item(1)
            If objComp.Variable(triName, 1).Value = "Hardware Assembly" Or objComp.Variable(triName, 1).Value = "HWAssembly" Then isHW = True
        End If
        Return isHW
    End Function


    Private Function GetHWSystemPath(ByVal objTHoleShape As Object) As String
        'rekursiv solange eltern suchen, bis das tree shape mit dem HW-Assembly gefunden ist
        'treesysmboö     söhne sind teile, vater ist HWA, grandvater ist hawa, usw

        GetHWSystemPath = objTHoleShape.tsid

        Dim pvTreeShape As Object = objTHoleShape

        Do

            Try
                pvTreeShape = pvTreeShape.parent                'assembly der nächsthöhere container in dem das drillhole sitzt, bei PRO RGW-Assembly
                ' Each ancestor's tsid is put in front, e.g. hole "1234", parent "1", HW assembly
                ' "HA" gives "HA.1.1234". The HW assembly itself is the last part included.
                If Not pvTreeShape Is Nothing Then GetHWSystemPath = pvTreeShape.tsid & "." & GetHWSystemPath
                If IsAssemblyHW(pvTreeShape.instanceshape) Then
                    Exit Function
                End If
            Catch ex As Exception
                ' Above the root, parent is Nothing and reading its instanceshape throws. The walk
                ' then ends with the path up to the root, without any HW assembly.
                Exit Do
            End Try

        Loop Until pvTreeShape Is Nothing

        'nach dem loop enthält GETHWSYTEMPATH dem pfad des drillholes im HWA, also 'HAWELEMENTNUMMMER.1.1234'HolesdrillholeElement

    End Function

End Class
