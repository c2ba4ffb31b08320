' Removes drill holes from parts and applies new ones for a piece of hardware. On the removal
' side, an assembly tree is walked recursively, skipping hardware groups. In each compound part,
' subtract sweeps recognized as hole drills are first suppressed and then deleted, filtered by the
' drilling ID read from their variable component. On the apply side, ApplyDrills stores the page
' and the base application object in shared fields and applies holes to the target element. It
' then climbs from the hardware shape to its topmost ancestor with a nonzero TSID and hands that
' assembly's children on for drilling further parts.
Imports IronCADCOMInterop
Imports ICAOCommon


Partial Public Class Drill

#Region "Remove Drills"

    ''' <summary>
    ''' Scans the children from last to first and queues each subtract sweep that isShapeAnHoleDrill
    ''' accepts. A sweep is queued when its ID reads as -1, when no assembly ID is given, or when
    ''' its ID equals the given one. Shapes are only suppressed during the scan, so the indexed
    ''' collection stays unchanged; deletion comes afterwards.
    ''' </summary>
    Private Function RemoveUnusedDrillShapesFromPart(cTShapePart As Object, Optional strIDAssembly As String = "") As Integer
        Dim nChildCount As Integer
        Dim i As Integer
        Dim objSceneUtils As SceneUtils = New SceneUtils
        Dim arlShapesToDelete As System.Collections.ArrayList = New System.Collections.ArrayList
        Dim j As Integer

        nChildCount = cTShapePart.ChildShapes.Count
        Dim strID As String

        'soll parts deleten

        For i = nChildCount To 1 Step -1
            If cTShapePart.ChildShapes.item(i).InstanceShape.Type > 0 Then
                If cTShapePart.ChildShapes.item(i).InstanceShape.Components(eyeShapeComponentTypes.triSweep).Count > 0 Then
                    If cTShapePart.ChildShapes.item(i).InstanceShape.Components(eyeShapeComponentTypes.triSweep).item(1).Variable(eyeSolidComponentVariables.triOperationType).value = eyeShapeOperationTypes.triSubtract Then
                        If isShapeAnHoleDrill(cTShapePart.ChildShapes.item(i)) Then

                            strID = GetIDData(cTShapePart.ChildShapes.item(i).InstanceShape)
                            ' Val parses the leading number, so "-1" gives -1, while an empty ID
                            ' gives 0 and is judged against the assembly ID instead.
                            If Val(strID) = -1 Then
                                cTShapePart.ChildShapes.item(i).InstanceShape.Suppressed = True
                                arlShapesToDelete.Add(cTShapePart.ChildShapes.item(i).InstanceShape)
                            Else
                                If strIDAssembly = "" Then
                                    cTShapePart.ChildShapes.item(i).InstanceShape.Suppressed = True
                                    arlShapesToDelete.Add(cTShapePart.ChildShapes.item(i).InstanceShape)
                                ElseIf strIDAssembly = strID Then
                                    cTShapePart.ChildShapes.item(i).InstanceShape.Suppressed = True
                                    arlShapesToDelete.Add(cTShapePart.ChildShapes.item(i).InstanceShape)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' Rebuilds the part with the queued drills suppressed before any of them is deleted.
        cTShapePart.instanceshape.update

        'delete the subtrations here

        If arlShapesToDelete.Count > 0 Then
            ' An exception from DeleteShape ends the loop, leaving the remaining queued shapes
            ' suppressed but not deleted; the error is discarded.
            Try
                For j = arlShapesToDelete.Count - 1 To 0 Step -1
                    objSceneUtils.DeleteShape(arlShapesToDelete.Item(j))
                Next
            Catch ex As Exception

            End Try
        End If

        cTShapePart.instanceshape.update
        arlShapesToDelete.Clear()
        arlShapesToDelete = Nothing

        objSceneUtils = Nothing

    End Function

    'The drilling ID that a hole carries, as RemoveOldestDrillHoles reads it; "" when it has none
    Private Function GetIDData(ByVal objIShape As Object) As String
        If objIShape.Components(eyeShapeComponentTypes.triVariable).Count = 0 Then Return ""
        ' Concatenating with "" turns a Nothing value into an empty string.
        Return "" & objIShape.Components(eyeShapeComponentTypes.triVariable).Item(1).Variable(eyeVariableComponentVariables.triName, 111).Value
    End Function

    Private Sub RemoveUnusedDrillShapesFromAssembly(pChildShapes As Object, strID As String)
        If Not pChildShapes Is Nothing Then
            Dim nChildCount As Integer
            Dim i As Integer
            Dim charVariable As Object
            Dim blValid As Boolean

            nChildCount = pChildShapes.Count

            For i = 1 To nChildCount
                ' Groups are searched recursively unless their first variable is named "Hardware
                ' Assembly" or "HWAssembly", so those subtrees are left untouched. Compound shapes
                ' are treated as parts and filtered by strID, and other shape types are ignored.
                If pChildShapes.item(i).InstanceShape.Type = eyeShapeTypes.triGroupShape Then
                    blValid = True
                    If pChildShapes.item(i).InstanceShape.Components(eyeShapeComponentTypes.triVariable).Count > 0 Then
                        charVariable = pChildShapes.item(i).InstanceShape.Components(eyeShapeComponentTypes.triVariable).item(1)
                        If charVariable.Variable(eyeVariableComponentVariables.triName, 1).Value = "Hardware Assembly" Or charVariable.Variable(eyeVariableComponentVariables.triName, 1).Value = "HWAssembly" Then blValid = False
                    End If
                    If blValid Then
                        RemoveUnusedDrillShapesFromAssembly(pChildShapes.item(i).ChildShapes, strID)
                    End If
                Else
                    If pChildShapes.item(i).InstanceShape.Type = eyeShapeTypes.triCompoundShape Then
                        RemoveUnusedDrillShapesFromPart(pChildShapes.item(i), strID)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Delegates to deleteDrillHoles for the direct children, then refreshes the page; a failing
    ''' refresh is ignored.
    ''' </summary>
    Public Sub RemoveDrillHoles(objTShape As Object)
        Dim childShapes As Object

        childShapes = objTShape.ChildShapes

        deleteDrillHoles(childShapes)

        Try
            objTShape.instanceshape.Page.update
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Apply Drills"

    Function ApplyDrills(cTShapeToDrill As Object, cHWTShape As Object, strID As String) As Integer
        Dim objCTShapeTopAssembly As Object

        m_objPage = cTShapeToDrill.instanceshape.page
        ' With Resume Next active, a missing ZIronCADApp leaves the field Nothing and the
        ' ZInovateApp fallback is tried. If both fail, the function exits and returns 0.
        On Error Resume Next
        m_cIZBaseApp = m_objPage.application.ZIronCADApp
        If m_cIZBaseApp Is Nothing Then
            m_cIZBaseApp = m_objPage.application.ZInovateApp
        End If

        Err.Clear()
        If m_cIZBaseApp Is Nothing Then Exit Function

        ApplyDrills = SollaTraApplyHolesToElement(cTShapeToDrill, cHWTShape)

        objCTShapeTopAssembly = Nothing
        Err.Clear()
        On Error Resume Next
        ' Under Resume Next, an If whose condition raised an error still runs its body, so each
        ' step checks Err.Number before moving upward. Example: if the hardware's grandparent has
        ' TSID 5, its parent TSID 7, and that one's parent TSID 0, the top assembly is the shape
        ' with TSID 7.
        If Not cHWTShape.Parent.Parent.TSID = 0 Then
            If Err.Number = 0 Then
                objCTShapeTopAssembly = cHWTShape.Parent.Parent
                Do While 1 = 1
                    If Not objCTShapeTopAssembly.Parent.TSID = 0 Then
                        If Err.Number = 0 Then
                            objCTShapeTopAssembly = objCTShapeTopAssembly.Parent
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                    If Not Err.Number = 0 Then Exit Do
                Loop
            End If
        End If
        Err.Clear()
        If Not objCTShapeTopAssembly Is Nothing Then
            ' When no ancestor with a nonzero TSID is found, the other parts are not drilled and
            ' only the result from SollaTraApplyHolesToElement is returned.
            ApplyDrillsToParts(objCTShapeTopAssembly.ChildShapes, cTShapeToDrill, cHWTShape, strID, ApplyDrills)
        End If


    End Function

#End Region

End Class
