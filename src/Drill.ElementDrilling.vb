' Walks a CAD element tree for a drilling run. It collects the part elements below an assembly
' while skipping suppressed branches and the drilling assembly itself. For each part it looks up
' the ancestor chain to pick the flag passed to hole creation. It also tests whether two shapes'
' bounding boxes overlap, and closes the run by restoring suppressed items and removing holes that
' have no faces. Elements and shapes are converted both ways through XFormIZElementToTShape and
' XFormTShapeToIZElement, and the methods share m_objPage, m_cHoleShapes, m_lCntHoles,
' m_cListLinkedID and the status labels.
Imports System.Runtime.InteropServices
Imports SolraVex.ElementGeometryCalculation

Partial Public Class Drill
    'screen stuff

    Private Function IsElementChildOf(cIZElm As interop.ICApiIronCAD.IZElement, cIZElmParent As interop.ICApiIronCAD.IZElement) As Boolean
        ' Climbs from the element's parent, not the element itself, and returns True at the first
        ' ancestor whose Id equals cIZElmParent's. An ancestor with Type 0 ends the climb with
        ' False. Any API exception is swallowed, and every exit without a Return gives the
        ' default, False.
        Dim cParentElm As interop.ICApiIronCAD.IZElement
        cParentElm = cIZElm.GetParent()
        Try
            Do
                If cParentElm.Id = cIZElmParent.Id Then
                    Return True
                Else
                    If cParentElm.Type <> 0 Then
                        cParentElm = cParentElm.GetParent()
                    Else
                        Return False
                    End If
                End If
            Loop Until cIZElm.id <= 0
        Catch ex As System.Exception

        End Try
    End Function
    ''' <summary>
    ''' Collects the parts directly under cIZAssElm, and through GetPartsInAssembly those under each
    ''' nested assembly other than cIZAssDrilling, so the drilling assembly's parts never enter the
    ''' list. A suppressed child is skipped together with its whole subtree. An exception ends the
    ''' scan but still returns the parts found so far, so the list can be partial.
    ''' </summary>
    Private Function GetAllPartsInAssembly(ByVal cIZAssElm As interop.ICApiIronCAD.IZElement, cIZAssDrilling As interop.ICApiIronCAD.IZElement) As List(Of interop.ICApiIronCAD.IZElement)
        Dim cListParts As New List(Of interop.ICApiIronCAD.IZElement)
        Dim cChildList As Object
        Dim iI As Integer
        Dim cChild As interop.ICApiIronCAD.IZElement
        Try
            cChildList = cIZAssElm.GetChildren()
            For iI = 0 To cChildList.length - 1
                cChild = cChildList(iI)
                If cChild.GetStateStatus(interop.ICApiIronCAD.eZElementState.Z_SUPPRESSED) Then
                    Continue For
                End If
                If cChild.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_ASSEMBLY Then
                    'call GetPartsInAssembly only
                    'if child is different from the assembly involved by the drilling
                    If cChild.Id <> cIZAssDrilling.Id Then
                        GetPartsInAssembly(cChild, cIZAssDrilling, cListParts)
                    End If
                Else
                    ' Only regular, sheet-metal and facet parts are kept; any other element type
                    ' is ignored.
                    If cChild.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_PART Or cChild.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_SHEETMETAL_PART Or cChild.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_FACET_PART Then
                        cListParts.Add(cChild)
                    End If
                End If
            Next
        Catch ex As System.Exception
        End Try
        Return cListParts
    End Function
    ''' <summary>
    ''' Recursive helper that appends to cList, the caller's own list, every part reachable from
    ''' cIZElement through unsuppressed assemblies. A Nothing element or a Nothing children list
    ''' adds nothing, and reaching cIZAssDrilling prunes that branch. There is no Try here, so an
    ''' exception deep in the tree rises to GetAllPartsInAssembly, which then stops its scan.
    ''' </summary>
    Private Sub GetPartsInAssembly(ByVal cIZElement As interop.ICApiIronCAD.IZElement, cIZAssDrilling As interop.ICApiIronCAD.IZElement, cList As List(Of interop.ICApiIronCAD.IZElement))
        Dim cChildList As Object
        Dim iI As Integer
        Dim cChild As interop.ICApiIronCAD.IZElement
        If cIZElement IsNot Nothing Then
            If cIZElement.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_ASSEMBLY Then
                'look into the children
                'if element is different from the assembly involved by the drilling
                If cIZElement.Id <> cIZAssDrilling.Id Then
                    cChildList = cIZElement.GetChildren()
                    If Not cChildList Is Nothing Then
                        For iI = 0 To cChildList.length - 1
                            cChild = cChildList(iI)
                            If cChild.GetStateStatus(interop.ICApiIronCAD.eZElementState.Z_SUPPRESSED) Then
                                Continue For
                            End If
                            GetPartsInAssembly(cChild, cIZAssDrilling, cList)
                        Next
                    End If
                End If
            ElseIf cIZElement.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_PART Or cIZElement.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_SHEETMETAL_PART Or cIZElement.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_FACET_PART Then
                cList.Add(cIZElement)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Decides how one part is drilled. Assemblies and elements whose Id is in m_cListLinkedID are
    ''' skipped outright. Otherwise the walk below checks the element and then each ancestor. The
    ''' first one that is an assembly with hardware attributes, has a name starting with an
    ''' underscore or with -_, ends with an underscore, or is suppressed sets IsWellFormed and ends
    ''' the walk. ApplyHolesToElement receives Not IsWellFormed, and the shape is added to
    ''' cDrilledParts only when that call returns more than zero.
    ''' </summary>
    Private Sub ElaborateDrillOnElement(ByVal cElmToDrill As interop.ICApiIronCAD.IZElement, ByVal objDrillingTShape As Object, ByVal cDrilledParts As ArrayList)

        Dim IsWellFormed As Boolean = False           'Control display condition and skip to the next element if wrong
        Dim cParentElm As interop.ICApiIronCAD.IZElement 'Current parent of examined element
        Dim objTargetElm As Object                    'ShapeResult Of part to drill

        If cElmToDrill.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_ASSEMBLY Then
            Exit Sub
        End If

        'avoid drilling linked parts
        If m_cListLinkedID.Contains(cElmToDrill.Id) Then
            Exit Sub
        End If

        ' The walk starts at the element itself, so a part named, say, _bracket matches the name
        ' test before any parent is looked at.
        cParentElm = cElmToDrill

        'Analyze all tree elements from the parts up to the root of tree
        Do

            'Check if parent is a well formed assembly (with hardware and name that delimits it)
            If cParentElm.Type = interop.ICApiIronCAD.eZElementType.Z_ELEMENT_ASSEMBLY Then
                'Verify is a well formed assembly
                If AreThereHardwareAttributes(cParentElm) Then
                    IsWellFormed = True
                    Exit Do
                End If
            End If

            'Check if it is fictional
            If cParentElm.Name.StartsWith("_") Or cParentElm.Name.EndsWith("_") Or cParentElm.Name.StartsWith("-_") Then
                'Exclude the part
                IsWellFormed = True
                Exit Do
            End If

            'check if it's suppressed
            If cParentElm.GetStateStatus(interop.ICApiIronCAD.eZElementState.Z_SUPPRESSED) Then
                'suppressed no drill
                IsWellFormed = True
                Exit Do
            End If

            'Check if we are already at the root
            Try
                ' A GetParent call that throws is treated as having reached the top of the tree. A
                ' Nothing parent ends the loop the same way, and in both cases IsWellFormed stays
                ' False.
                cParentElm = cParentElm.GetParent()
            Catch ex As System.Exception
                Exit Do
            End Try

        Loop Until cParentElm Is Nothing

        ' The owner is repainted so the status text shows before ApplyHolesToElement runs.
        m_clblStatus.Text = My.Resources.SN_SEARCHING
        m_clblStatus.Owner.Refresh()
        objTargetElm = XFormIZElementToTShape(cElmToDrill)
        If ApplyHolesToElement(objTargetElm, objDrillingTShape, Not IsWellFormed) > 0 Then
            cDrilledParts.Add(objTargetElm)
        End If
    End Sub
    ''' <summary>
    ''' Tests whether the axis-aligned bounding boxes of two shapes overlap. Each shape is converted
    ''' to its element, its box is computed, and each coordinate is rounded to three decimals. So a
    ''' box ending at 1.0001 and one starting at 1.0004 both round to 1.0 and count as touching.
    ''' There is no Try, so a failed conversion or box calculation raises to the caller.
    ''' </summary>
    Private Function IsThereInterference(ByVal objTShape1 As Object, ByVal objTShape2 As Object) As Boolean
        Dim cIZElement1 As interop.ICApiIronCAD.IZElement
        Dim cIZElement2 As interop.ICApiIronCAD.IZElement

        Dim bxBounding1 As ElementBoundingBox
        Dim bxBounding2 As ElementBoundingBox
        Dim dXMinTS1 As Double
        Dim dYMinTS1 As Double
        Dim dZMinTS1 As Double
        Dim dXMaxTS1 As Double
        Dim dYMaxTS1 As Double
        Dim dZMaxTS1 As Double

        Dim dXMinTS2 As Double
        Dim dYMinTS2 As Double
        Dim dZMinTS2 As Double
        Dim dXMaxTS2 As Double
        Dim dYMaxTS2 As Double
        Dim dZMaxTS2 As Double

        IsThereInterference = True

        cIZElement1 = XFormTShapeToIZElement(objTShape1)
        cIZElement2 = XFormTShapeToIZElement(objTShape2)
        bxBounding1 = New ElementBoundingBox(cIZElement1)
        bxBounding2 = New ElementBoundingBox(cIZElement2)
        bxBounding1.CalculateBoundingBox(True)
        bxBounding2.CalculateBoundingBox(True)

        ' Min and Max are taken because BoundPoint1 and BoundPoint2 need not be the low and high
        ' corners, which keeps each min not above its max for the comparisons.
        dXMinTS1 = Math.Round(Math.Min(bxBounding1.BoundPoint1.X, bxBounding1.BoundPoint2.X), 3)
        dYMinTS1 = Math.Round(Math.Min(bxBounding1.BoundPoint1.Y, bxBounding1.BoundPoint2.Y), 3)
        dZMinTS1 = Math.Round(Math.Min(bxBounding1.BoundPoint1.Z, bxBounding1.BoundPoint2.Z), 3)
        dXMaxTS1 = Math.Round(Math.Max(bxBounding1.BoundPoint1.X, bxBounding1.BoundPoint2.X), 3)
        dYMaxTS1 = Math.Round(Math.Max(bxBounding1.BoundPoint1.Y, bxBounding1.BoundPoint2.Y), 3)
        dZMaxTS1 = Math.Round(Math.Max(bxBounding1.BoundPoint1.Z, bxBounding1.BoundPoint2.Z), 3)

        dXMinTS2 = Math.Round(Math.Min(bxBounding2.BoundPoint1.X, bxBounding2.BoundPoint2.X), 3)
        dYMinTS2 = Math.Round(Math.Min(bxBounding2.BoundPoint1.Y, bxBounding2.BoundPoint2.Y), 3)
        dZMinTS2 = Math.Round(Math.Min(bxBounding2.BoundPoint1.Z, bxBounding2.BoundPoint2.Z), 3)
        dXMaxTS2 = Math.Round(Math.Max(bxBounding2.BoundPoint1.X, bxBounding2.BoundPoint2.X), 3)
        dYMaxTS2 = Math.Round(Math.Max(bxBounding2.BoundPoint1.Y, bxBounding2.BoundPoint2.Y), 3)
        dZMaxTS2 = Math.Round(Math.Max(bxBounding2.BoundPoint1.Z, bxBounding2.BoundPoint2.Z), 3)

        ' Two boxes count as interfering when their ranges overlap on every axis, whichever box
        ' holds the other's ends on each: box 1 [0,10] x [0,2] and box 2 [2,5] x [-5,5] cross.
        ' Bounds are inclusive, so boxes that only touch still count.
        If dXMinTS1 <= dXMaxTS2 And dXMaxTS1 >= dXMinTS2 Then
            If dYMinTS1 <= dYMaxTS2 And dYMaxTS1 >= dYMinTS2 Then
                If dZMinTS1 <= dZMaxTS2 And dZMaxTS1 >= dZMinTS2 Then
                    IsThereInterference = True
                    Exit Function
                End If
            End If
        End If

        ' Second test: on each axis, an end of box 2 lies inside box 1's range. It runs only when
        ' the first test failed.
        If (dXMinTS2 >= dXMinTS1 And dXMinTS2 <= dXMaxTS1) Or (dXMaxTS2 >= dXMinTS1 And dXMaxTS2 <= dXMaxTS1) Then
            If (dYMinTS2 >= dYMinTS1 And dYMinTS2 <= dYMaxTS1) Or (dYMaxTS2 >= dYMinTS1 And dYMaxTS2 <= dYMaxTS1) Then
                If (dZMinTS2 >= dZMinTS1 And dZMinTS2 <= dZMaxTS1) Or (dZMaxTS2 >= dZMinTS1 And dZMaxTS2 <= dZMaxTS1) Then
                    IsThereInterference = True
                    Exit Function
                End If
            End If
        End If
        ' Reached only when neither test matched on all three axes.
        IsThereInterference = False
    End Function
    ''' <summary>
    ''' Ends a drilling run. Holes in cMultiHoleArray are un-suppressed from last to first. Each is
    ''' wrapped in its own Try, so one failing hole does not stop the rest, while the outer Try
    ''' covers the loop itself. When m_cHoleShapes holds any shapes, the page-wide hole count is
    ''' shown and every collected hole instance is un-suppressed. The page is then updated, and each
    ''' hole whose element reports Z_NOFACE is removed.
    ''' </summary>
    Private Sub TerminateDrill(ByVal cMultiHoleArray As ArrayList)
        Dim iHole As Integer
        Dim objHole As Object

        Dim objShape As Object

        ' Every run ends here, so the features that verifyChildrenFeatures put aside are restored
        ' whether the run finished, was stopped or drilled a single part.
        UnsuppressInvalidElements(m_objPage.shape.ChildShapes)
        If cMultiHoleArray.Count > 0 Then
            Try
                For iHole = cMultiHoleArray.Count - 1 To 0 Step -1

                    Try
                        objHole = cMultiHoleArray(iHole)
                        objHole.suppressed = False
                    Catch ex As System.Exception

                    End Try

                Next iHole
            Catch ex As System.Exception

            End Try

        End If

        If m_cHoleShapes.Count > 0 Then
            objShape = m_objPage.shape
            m_dlgDrillStatus.lblDrillCount.Text = My.Resources.SN_DRILLCREATED
            m_dlgDrillStatus.lblHolesLabel.Visible = True
            Dim cAllDrillHolesAfter As New ArrayList
            ' The count shown here comes from a fresh scan of every drill hole on the page, not
            ' from m_lCntHoles, and the scan list is cleared once it has been counted.
            getAllDrillHoles(m_objPage.shape.childshapes, cAllDrillHolesAfter)
            m_cLblHolesCount.Text = CStr(cAllDrillHolesAfter.Count)
            m_cLblHolesCount.Refresh()
            m_clblStatus.Owner.Refresh()
            cAllDrillHolesAfter.Clear()
            Dim iI As Integer
            Dim objTmpResHole As Object
            For iI = 0 To m_cHoleShapes.Count - 1

                objTmpResHole = m_cHoleShapes(iI)
                Try
                    objTmpResHole.instanceshape.suppressed = False
                Catch ex As Exception

                End Try
            Next iI
            ' The update comes after all hole instances are un-suppressed and before the face
            ' checks, so Z_NOFACE is read on the page as rebuilt with the holes active.
            m_objPage.update()
            Dim iTempCount As Integer
            Dim iJ As Integer
            iTempCount = 0
            For iJ = 0 To m_cHoleShapes.Count - 1
                objShape = m_cHoleShapes(iJ)
                Try
                    Dim cIZelement As interop.ICApiIronCAD.IZElement
                    cIZelement = XFormTShapeToIZElement(objShape)
                    ' Each removal lowers m_lCntHoles by one and rewrites the count label, so the
                    ' label ends showing the count after removals. iTempCount numbers the removals
                    ' in the status text; for example, the third removal shows the removing
                    ' message followed by 3. An error on one hole is swallowed and the loop goes
                    ' on to the next.
                    If cIZelement.GetStateStatus(interop.ICApiIronCAD.eZElementState.Z_NOFACE) Then
                        cIZelement.Remove()
                        m_lCntHoles -= 1
                        iTempCount = iTempCount + 1
                        m_cLblHolesCount.Text = CStr(m_lCntHoles)
                        m_cLblHolesCount.Refresh()
                        m_clblStatus.Text = My.Resources.SN_REMOVINGFLOATINGHOLE & " " & iTempCount
                        m_clblStatus.Owner.Refresh()
                    End If

                Catch ex As System.Exception

                End Try
            Next iJ
        End If
    End Sub

End Class
