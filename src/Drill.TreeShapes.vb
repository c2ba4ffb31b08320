' Works on the tree shapes of a scene through late-bound calls, walking Parent, ChildShapes
' (indexed from 1), tsid and InstanceShape. It locates a drilling shape in the coordinate system
' of the part it drills, switches suppression of shapes around a drill, and closes door and drawer
' groups. It also reads a drill type from a shape name and tests ancestry and mirroring. Drilling
' shapes and holes are then collected, suppressed or deleted, after which compound children are
' marked dirty. Many members swallow every exception, so a failure partway through keeps earlier
' changes and gives the caller no signal.
Partial Public Class Drill
#Region "TShape"
    ' ==========================================================================================================================
    ' New drill code (25/02/15)
    ' ==========================================================================================================================
    Private Function GetDrillPositionInPart(ByVal objTreePartToDrill As Object, ByVal objTreeDrillingShape As Object) As interop.ICApiIronCAD.IZMathMatrix

        ' Both tree shapes are converted to API elements first, and the drilling shape's parent
        ' must also be a scene element, or the CType below throws.
        Dim pPartToDrill As interop.ICApiIronCAD.IZElement = XFormTShapeToIZElement(objTreePartToDrill)
        Dim pDrillingShape As interop.ICApiIronCAD.IZElement = XFormTShapeToIZElement(objTreeDrillingShape)

        Dim pParentOfDrillingShape As interop.ICApiIronCAD.IZElement = pDrillingShape.GetParent
        Dim pOwnerOfDrillingShape As interop.ICApiIronCAD.IZSceneElement = CType(pParentOfDrillingShape, interop.ICApiIronCAD.IZSceneElement)
        Dim pTransformToGlobal As interop.ICApiIronCAD.IZMathMatrix = pOwnerOfDrillingShape.GetTransformToGlobal

        Dim pSceneElementDrillingShape As interop.ICApiIronCAD.IZSceneElement = CType(pDrillingShape, interop.ICApiIronCAD.IZSceneElement)
        Dim mxPosition As interop.ICApiIronCAD.IZMathMatrix = pSceneElementDrillingShape.GetPositionTransform

        ' The drilling shape's own position transform is combined with its owner's transform to
        ' global, giving the drill's placement in global space.
        mxPosition.MultiplyBy(pTransformToGlobal)

        'Matrix elements already in global space, now bring them into the base coordinate system of the shape containing pBCS.
        'Find all of the group shapes between the shape containing pBCS and the shape that contains the eDrill feature.

        Dim x As Double, y As Double, z As Double

        mxPosition.GetTranslation(x, y, z)

        ' arrParents holds the part itself at index 0, followed by each ancestor up to the root,
        ' with one Array.Resize per level. The walk stops when GetParent returns Nothing or
        ' throws.
        Dim arrParents(0) As interop.ICApiIronCAD.IZElement

        Dim ez As interop.ICApiIronCAD.IZElement = pPartToDrill
        arrParents(0) = ez
        Do
            Try
                ez = ez.GetParent
            Catch ex As Exception
                ez = Nothing
            End Try

            If Not ez Is Nothing Then
                Array.Resize(arrParents, arrParents.Length + 1)
                arrParents(arrParents.Length - 1) = ez
            End If
        Loop Until ez Is Nothing

        'Once we reach the shape with the drilling feature we need to set the correct
        'position and alignment matrices for the profile.
        For i As Integer = arrParents.Length - 1 To 0 Step -1
            ' The chain is undone from the root (last index) down to the part itself. For a part
            ' two levels deep, the global matrix is multiplied by the inverted to-parent transform
            ' of the root, then the middle group, then the part, leaving the drill's placement in
            ' the part's own coordinate system.
            Dim ez1 As interop.ICApiIronCAD.IZElement = arrParents(i)
            Dim pSceneElement As interop.ICApiIronCAD.IZSceneElement = CType(ez1, interop.ICApiIronCAD.IZSceneElement)

            '----------------------------------------------------
            'Compute the position transforms
            '----------------------------------------------------

            Dim mxTran As interop.ICApiIronCAD.ZMathMatrix = pSceneElement.GetTransformToParent

            ' Inverting turns the element-to-parent transform into parent-to-element, which is the
            ' direction needed to move from global space inward.
            mxTran.Invert()

            mxPosition.MultiplyBy(mxTran)
        Next

        Return mxPosition
    End Function
    ''' <summary>
    ''' With bState True every sibling of objTIShape is suppressed and objTIShape itself is kept
    ''' visible. With False all of them are unsuppressed. Any late-bound failure is ignored.
    ''' </summary>
    Private Sub SetHWDrillVisibility(ByVal objTIShape As Object, ByVal bState As Boolean)
        Try
            Dim objTParent As Object = objTIShape.parent
            For i As Integer = 1 To objTParent.childshapes.count
                ' Siblings are told apart by tsid rather than by object identity.
                If objTParent.childshapes.item(i).tsid <> objTIShape.tsid Then
                    objTParent.childshapes.item(i).instanceshape.suppressed = bState
                Else
                    objTParent.childshapes.item(i).instanceshape.suppressed = False
                End If
            Next

            'need to update instanceshape
            objTParent.instanceshape.update()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unsuppresses only the direct children of the part, not deeper descendants.
    ''' </summary>
    Private Sub ResetHWPartVisibility(ByVal objTPart As Object)
        Try
            For i As Integer = 1 To objTPart.childshapes.count
                objTPart.childshapes.item(i).instanceshape.suppressed = False
            Next

            'need to update instanceshape
            objTPart.instanceshape.update()
        Catch ex As Exception

        End Try
    End Sub
    ' A door or a drawer is a group whose first variable component's (triName, 1) is "Door" or
    ' "Drawer". Closing puts its turn or its pull-out, held in its position component, back to 0.
    Private Sub CloseAllDoorsInTheAssembly(ByVal objTShape As Object)
        CloseMovingGroups(objTShape, "Door", IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triRotationAngle)
    End Sub
    Private Sub CloseAllDrawersInTheAssembly(ByVal objTShape As Object)
        CloseMovingGroups(objTShape, "Drawer", IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triPullOut)
    End Sub
    ''' <summary>
    ''' Walks the tree depth first, recursing only into group shapes, so doors in nested sub-groups
    ''' are reached but children of other shape types are not. lVariable picks which position
    ''' variable is reset: the rotation angle for doors or the pull-out for drawers.
    ''' </summary>
    Private Sub CloseMovingGroups(ByVal objTShape As Object, ByVal strKind As String, ByVal lVariable As Integer)
        For i As Integer = 1 To objTShape.ChildShapes.Count
            Dim objTChild As Object = objTShape.ChildShapes.Item(i)
            If objTChild.instanceshape.type = IronCADCOMInterop.EyeShapeTypes.triGroupShape Then
                If objTChild.instanceshape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then
                    ' Only the first variable component is checked, with an ordinary string
                    ' comparison, so "door" in lower case does not match.
                    If objTChild.instanceshape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1).Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = strKind Then
                        objTChild.instanceshape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1).Variable(lVariable).Value = 0
                    End If
                End If
                ' Recursion also runs after a matching group is closed, so a door inside a door is
                ' closed too. A group with no variable components is still searched.
                CloseMovingGroups(objTChild, strKind, lVariable)
            End If
        Next
    End Sub
    ''' <summary>
    ''' The drill type is the number after the first "#" in the instance shape name, or 0 when there
    ''' is no "#". Val reads leading digits only, so "Hole#12a" gives 12 and "Hole#" gives 0.
    ''' </summary>
    Private Function getDrillType(ByVal objTDrillShape As Object) As Integer
        Dim iDrillType As Integer = 0

        Dim strTemp As String = objTDrillShape.instanceshape.name
        If strTemp.Contains("#") Then
            Dim i As Integer = strTemp.IndexOf("#")
            iDrillType = Val(strTemp.Substring(i + 1))
        End If

        Return iDrillType
    End Function
    ''' <summary>
    ''' Climbs from the drill's parent to the root, comparing each tsid with iIDParent. The drill's
    ''' own tsid is never tested. Running past the root ends on Nothing or on a swallowed error, and
    ''' both cases return False.
    ''' </summary>
    Private Function IsShapeInTheSameAssembly(ByVal objTDrillShape As Object, ByVal iIDParent As Integer) As Boolean
        Dim bSame As Boolean = False
        Try
            Dim objTParent As Object = objTDrillShape.parent
            Do
                If iIDParent = objTParent.tsid Then
                    bSame = True
                    Exit Do
                End If
                objTParent = objTParent.parent
            Loop While Not objTParent Is Nothing

        Catch ex As Exception

        End Try

        Return bSame

    End Function
    ''' <summary>
    ''' The mirror values of the shape and every ancestor are combined with Xor, so two mirrored
    ''' levels cancel out: a mirrored shape under one mirrored group gives 1 Xor 1 = 0.
    ''' </summary>
    Private Function isTShapeMirrored(ByVal objTreeShape As Object) As Long
        Dim iTemp As Integer = 0
        Dim curObject As Object
        Dim lngTemp As Long
        Dim lngParent As Long

        ' This first call runs before On Error Resume Next, so a shape without a position
        ' component raises here rather than being skipped.
        lngTemp = isShapeMirrored(objTreeShape.InstanceShape)

        iTemp = iTemp Xor lngTemp

        curObject = objTreeShape

        On Error Resume Next
        Do
            ' Reset on each pass so that a failed tsid read under On Error Resume Next leaves 0
            ' and ends the walk, and an error at one ancestor does not skip the later ones.
            lngParent = 0
            Err.Clear()

            curObject = curObject.Parent
            lngParent = curObject.tsid

            ' A tsid of 0, or one left at 0 because reading the parent failed, ends the walk.
            If lngParent Then
                If Err.Number = 0 Then
                    lngTemp = isShapeMirrored(curObject.InstanceShape)
                    iTemp = iTemp Xor lngTemp
                End If
            Else
                Exit Do
            End If

        Loop While lngParent Or Err.Number


        On Error GoTo 0

        isTShapeMirrored = iTemp
    End Function
    ''' <summary>
    ''' Reads the mirror variable of the shape's first position component and has no error handling
    ''' of its own.
    ''' </summary>
    Private Function isShapeMirrored(ByVal ctShape As Object) As Long
        Dim pTComp As Object
        pTComp = ctShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triPosition).Item(1)
        isShapeMirrored = pTComp.Variable(IronCADCOMInterop.EyePositionAndAnchorComponentVariables.triMirror).Value

    End Function
    ''' <summary>
    ''' cArrayTShapes is filled in place and also returned. Group and compound shapes are descended
    ''' into but never added themselves. Shapes whose Type is 0 or less are skipped together with
    ''' their children.
    ''' </summary>
    Private Function getArrayOfDrillingTShapes(ByVal pChildShapes As Object, ByVal cArrayTShapes As ArrayList) As Object
        If pChildShapes Is Nothing Then Return cArrayTShapes

        Dim i As Integer
        For i = 1 To pChildShapes.Count
            If pChildShapes.Item(i).InstanceShape.Type > 0 Then

                If pChildShapes.Item(i).InstanceShape.Type = IronCADCOMInterop.EyeShapeTypes.triGroupShape Or pChildShapes.Item(i).InstanceShape.Type = IronCADCOMInterop.EyeShapeTypes.triCompoundShape Then
                    getArrayOfDrillingTShapes(pChildShapes.Item(i).childshapes, cArrayTShapes)
                Else
                    If isShapeADrill(pChildShapes.Item(i)) Then
                        cArrayTShapes.Add(pChildShapes.Item(i))
                    End If
                End If
            End If

        Next
        Return cArrayTShapes

    End Function
    Private Sub SuppressDrillHoles(ByVal pChildShapes As Object)

        Dim i As Integer
        Dim arrSuppressedDrillHoles As New ArrayList
        ' The list filled by getDrillHoles with True is discarded at once, so only the call's
        ' effects on the tree are used here.
        getDrillHoles(pChildShapes, arrSuppressedDrillHoles, True)
        arrSuppressedDrillHoles.Clear()


        For i = 1 To pChildShapes.Count
            ' Only direct compound children are marked dirty, not compounds nested deeper.
            If pChildShapes.Item(i).InstanceShape.type = IronCADCOMInterop.EyeShapeTypes.triCompoundShape Then
                pChildShapes.Item(i).InstanceShape.MarkDirty()
            End If

        Next

    End Sub
    'Suppresses every drilling shape under pChildShapes once the holes are made
    Private Sub SuppressDrillingElements(ByVal pChildShapes As Object)
        ' A fresh list is passed so that no earlier contents are suppressed along with the drills.
        For Each objTDrill As Object In getArrayOfDrillingTShapes(pChildShapes, New ArrayList)
            objTDrill.instanceshape.suppressed = True
        Next
    End Sub
    ''' <summary>
    ''' The steps run in order. First getAndSuppressMultiHoles collects shapes, then the holes found
    ''' by getDrillHoles are deleted last to first. Direct compound children are marked dirty, and
    ''' finally each shape collected in the first step has suppressed set back to False.
    ''' </summary>
    Private Sub deleteDrillHoles(ByVal pChildShapes As Object)

        Dim objSceneUtils As New ICAOCommon.SceneUtils
        Dim i As Integer
        Dim arrSuppressedMultiHoles As New ArrayList
        getAndSuppressMultiHoles(pChildShapes, arrSuppressedMultiHoles)
        Dim arrDrillHoles As New ArrayList

        getDrillHoles(pChildShapes, arrDrillHoles, True)

        If arrDrillHoles.Count > 0 Then
            Try
                For i = arrDrillHoles.Count - 1 To 0 Step -1
                    Try
                        Dim oDrillShape As Object = arrDrillHoles.Item(i)
                        ' Each deletion has its own Try, so one failing shape does not stop the
                        ' rest.
                        objSceneUtils.DeleteShape(oDrillShape.instanceshape)
                    Catch ex As Exception

                    End Try
                Next
            Catch ex2 As Exception

            End Try

            arrDrillHoles.Clear()

        End If

        For i = 1 To pChildShapes.Count
            If pChildShapes.Item(i).InstanceShape.type = IronCADCOMInterop.EyeShapeTypes.triCompoundShape Then
                pChildShapes.Item(i).InstanceShape.MarkDirty()
            End If

        Next

        If arrSuppressedMultiHoles.Count > 0 Then
            Try
                For i = arrSuppressedMultiHoles.Count - 1 To 0 Step -1
                    Try
                        Dim oDrillShape As Object = arrSuppressedMultiHoles.Item(i)
                        ' Runs only after the deletions and the MarkDirty pass above.
                        oDrillShape.suppressed = False
                    Catch ex As Exception

                    End Try
                Next
            Catch ex2 As Exception

            End Try

            arrSuppressedMultiHoles.Clear()

        End If

    End Sub
#End Region

End Class
