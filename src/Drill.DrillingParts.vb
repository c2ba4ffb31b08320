Imports interop.ICApiIronCAD
Imports IronCADCOMInterop
Imports System.Windows.Forms

Partial Public Class Drill

    Private Sub GetCollectionOfDrillingParts(ByVal pChildShapes As Object, ByVal cTShapeColl As Collection, ByVal bUnsuppress As Boolean)

        If Not pChildShapes Is Nothing Then

            Dim ivChild As Integer
            Dim ivChildMax As Integer

            ivChildMax = pChildShapes.Count
            For ivChild = 1 To ivChildMax

                ' Only this level returns on interrupt; each caller stops at its own next
                ' iteration, so the whole recursion unwinds without finishing any further child.
                If m_bInterruptRequest Then Exit Sub

                m_clblStatus.Text = My.Resources.SN_SEARCHDRILLS
                m_clblStatus.Owner.Refresh()
                ' The bar cycles rather than showing a real fraction: at Maximum it wraps back to
                ' 1 and counts up again.
                If m_cProgressBar.Value < m_cProgressBar.Maximum Then
                    m_cProgressBar.Value += 1
                Else
                    m_cProgressBar.Value = 1
                End If
                m_cProgressBar.Refresh()
                ' Shows the number of distinct parts collected so far, not the number of drills
                ' found.
                m_cLblDrillCount.Text = cTShapeColl.Count
                m_cLblDrillCount.Refresh()

                If pChildShapes.Item(ivChild).InstanceShape.Type = EyeShapeTypes.triGroupShape Then
                    ' A Group of Shapes to Consider
                    If pChildShapes.Item(ivChild).InstanceShape.suppressed = False Then
                        ' Suppressed groups are skipped entirely, so drills inside them are
                        ' neither collected nor unsuppressed.
                        GetCollectionOfDrillingParts(pChildShapes.Item(ivChild).ChildShapes, cTShapeColl, bUnsuppress)
                    End If
                    Continue For
                ElseIf pChildShapes.Item(ivChild).InstanceShape.Type = EyeShapeTypes.triCompoundShape Then

                    'This part of the code tries to find out if we have an ACIS part
                    If pChildShapes.Item(ivChild).InstanceShape.kerneltype = EyeShapeKernelTypes.triACIS Then
                        m_cLblAcisWarning.Visible = True
                        m_cErrProvider.SetError(m_cLblAcisWarning, My.Resources.SN_ACISPARTFOUND)
                    End If

                    'This will check whether the children of this part are suppressed or not
                    Call verifyChildrenFeatures(pChildShapes.Item(ivChild))

                    ' The children check above also runs on suppressed compounds; only the descent
                    ' into them is skipped.
                    If pChildShapes.Item(ivChild).InstanceShape.suppressed = False Then
                        GetCollectionOfDrillingParts(pChildShapes.Item(ivChild).ChildShapes, cTShapeColl, bUnsuppress)
                    End If
                    Continue For
                End If

                ' Shape types of zero or below are ignored.
                If pChildShapes.Item(ivChild).InstanceShape.Type > 0 Then
                    If isShapeADrill(pChildShapes.Item(ivChild)) Then
                        If bUnsuppress Then
                            ' Unsuppression happens even when the drill's part is already in the
                            ' collection.
                            pChildShapes.Item(ivChild).instanceshape.suppressed = False
                        End If
                        ' Parts are keyed by their tsid string, so a part with several drills is
                        ' added only once.
                        If (cTShapeColl.Contains(pChildShapes.Item(ivChild).parent.tsid.ToString) = False) Then
                            cTShapeColl.Add(pChildShapes.Item(ivChild).parent, pChildShapes.Item(ivChild).parent.tsid.ToString)
                        End If
                    End If
                End If

            Next ivChild

        End If

    End Sub
    'Undoes verifyChildrenFeatures: each renamed shape gets its name back and is unsuppressed, with its children
    Private Sub UnsuppressInvalidElements(ByVal pChildShapes As Object)
        For i As Integer = 1 To pChildShapes.Count
            Dim objTShape As Object = pChildShapes.Item(i)
            Dim strName As String = "" & objTShape.instanceshape.name
            If strName.Contains("_SuppressedByIPRODrill_") Then
                objTShape.instanceshape.name = strName.Replace("_SuppressedByIPRODrill_", "")
                For j As Integer = 1 To objTShape.childshapes.count
                    objTShape.childshapes.item(j).instanceshape.suppressed = False
                Next
                objTShape.instanceshape.suppressed = False
            ElseIf objTShape.instanceshape.type = EyeShapeTypes.triGroupShape Or objTShape.instanceshape.type = EyeShapeTypes.triCompoundShape Then
                UnsuppressInvalidElements(objTShape.ChildShapes)
            End If
        Next
    End Sub
    Private Sub verifyChildrenFeatures(ByVal objTPartToDrill As Object)

        Dim bCheck As Boolean = False
        Try
            Dim iCount As Integer = objTPartToDrill.childshapes.count
            ' Walks from the last child down to 1, since the indices are 1-based.
            For i As Integer = iCount To 1 Step -1
                Dim objTChildShape As Object = objTPartToDrill.childshapes.item(i)
                Dim objIZChildShape = XFormTShapeToIZElement(objTChildShape)
                If objTChildShape.instanceshape.type = EyeShapeTypes.triEdgeBevelShape Then
                    'This part of the code checks if we have a edge bevel feature: these features haven't childshapes but they are considered solid
                    'and nedds to be suppressed. Otherwise, the edge of the bevel, after being offsetted, can interefer with the next drill of the sequence
                    If objTChildShape.instanceshape.suppressed = False Then
                        ' The child features (solids) have them name changed, to differentiate it from other drills
                        objTChildShape.instanceshape.name = objTChildShape.instanceshape.name & "_SuppressedByIPRODrill_"
                        ' the child feature is suppressed; TerminateDrill unsuppresses it and gives its name back
                        objTChildShape.instanceshape.suppressed = True
                        bCheck = True
                    End If
                ElseIf Not objIZChildShape Is Nothing AndAlso (objIZChildShape.Type = eZElementType.Z_ELEMENT_UNKNOWN Or objIZChildShape.Type = eZElementType.Z_ELEMENT_FEATURE_COMPOUND) Then
                    If objTChildShape.instanceshape.suppressed = False Then 'Only in the principal part is the problem...
                        ' Multi-hole compounds are kept active; only other compounds are renamed
                        ' and suppressed.
                        If isShapeAMultiHole(objTChildShape) = False Then
                            ' The child features (solids) have them name changed, to differentiate it from other drills
                            objTChildShape.instanceshape.name = objTChildShape.instanceshape.name & "_SuppressedByIPRODrill_"
                            Dim iCHilds As Integer = objTChildShape.childshapes.count
                            For j As Integer = iCHilds To 1 Step -1
                                Try
                                    Dim objTChildOFChildShape As Object = objTChildShape.childshapes.item(j)
                                    'This will suppress the simple solids which are the raw of the compounds
                                    objTChildOFChildShape.instanceshape.suppressed = True
                                Catch ex As Exception
                                End Try
                            Next
                            objTChildShape.instanceshape.suppressed = True
                            bCheck = True
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        ' The page display is redrawn once per part, and only when something was suppressed.
        If bCheck Then m_objPage.updatedisplay()
    End Sub

End Class
