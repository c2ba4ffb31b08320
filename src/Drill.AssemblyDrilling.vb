' Finds and applies drill holes inside an IronCAD assembly. elaborateDrill is the entry point: it
' suppresses existing multi-holes and drill holes, rebuilds m_cListLinkedID through
' GetListOfLinkedParts, then tests each drilling shape in m_cCollTShapeDrill for interference
' against each child shape and passes every hit to ElaborateDrillOnElement, expanding interfering
' assemblies into their parts. Afterwards it unsuppresses invalid elements, removes the oldest
' holes unless an exception stopped the loop, and calls TerminateDrill with the collected
' multi-holes; interrupted runs call TerminateDrill directly. m_bInterruptRequest is polled after
' DoEvents calls so the form can stop a run. ApplyDrillsToParts is a separate recursive path that
' applies holes through SollaTraApplyHolesToElement.
Imports interop.ICApiIronCAD
Imports IronCADCOMInterop

Partial Public Class Drill

    '  Declaration of variables 


#Region "Application Drill On Element"

#Region "ApplyDrill Legacy"

    ''' <summary>
    ''' Walks the shape tree depth-first and adds to iCnt the number returned by
    ''' SollaTraApplyHolesToElement for each compound shape reached; iCnt is ByRef, so the total
    ''' accumulates across the recursive calls. strID is only passed down unchanged.
    ''' </summary>
    Private Sub ApplyDrillsToParts(ByVal pChildShapes As Object, ByVal cTShapeToDrill As Object, ByVal cHWTShape As Object, ByVal strID As String, ByRef iCnt As Integer)
        Dim lTSID As Long
        Dim i As Integer

        ' With no shape to drill, lTSID stays 0, so only children whose TSID is 0 are skipped as
        ' the drilling shape itself.
        lTSID = 0
        If Not cTShapeToDrill Is Nothing Then
            lTSID = cTShapeToDrill.TSID
        End If

        If pChildShapes Is Nothing = False Then
            For i = 1 To pChildShapes.Count
                ' Groups are descended into, compound shapes are drilled, and any other shape type
                ' is ignored.
                If pChildShapes.Item(i).InstanceShape.Type = eyeShapeTypes.triGroupShape Then

                    Dim cVarComponent As Object
                    Dim bGrupRif As Boolean = True
                    ' A group is descended unless its first variable component's first name
                    ' variable reads one of the three hardware or moulding names; groups without
                    ' variable components are always descended.
                    If pChildShapes.Item(i).InstanceShape.Components(eyeShapeComponentTypes.triVariable).Count > 0 Then

                        cVarComponent = pChildShapes.Item(i).InstanceShape.Components(eyeShapeComponentTypes.triVariable).Item(1)
                        If cVarComponent.Variable(eyeVariableComponentVariables.triName, 1).Value = "Hardware Assembly" Or cVarComponent.Variable(eyeVariableComponentVariables.triName, 1).Value = "HWAssembly" Or cVarComponent.Variable(eyeVariableComponentVariables.triName, 1).Value = "Moulding" Then
                            bGrupRif = False
                        End If

                    End If

                    If bGrupRif = True Then
                        ApplyDrillsToParts(pChildShapes.Item(i).ChildShapes, cTShapeToDrill, cHWTShape, strID, iCnt)
                    End If

                Else
                    If pChildShapes.Item(i).InstanceShape.Type = eyeShapeTypes.triCompoundShape Then

                        ' The drilling shape itself is never drilled.
                        If pChildShapes.Item(i).TSID <> lTSID Then
                            iCnt = iCnt + SollaTraApplyHolesToElement(pChildShapes.Item(i), cHWTShape)
                        End If

                    End If
                End If
            Next
        End If

    End Sub

#End Region

#Region "ApplyDrill Optimized"

    'Sub optimized for drill calculation on a single Element

    Private Function GetListOfLinkedParts(ByVal cIZElement As IZElement, ByVal cList As Generic.List(Of Integer))
        ' Collects into cList the Ids of internally linked copies other than the kept one, for
        ' every unsuppressed part and sub-assembly under cIZElement, recursing through
        ' sub-assemblies. The list is only appended to, so the caller owns its reset.
        Dim cChild As IZElement

        ' Only children of an assembly or unknown-type element are inspected; passing a part
        ' directly adds nothing.
        If cIZElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY _
            Or cIZElement.Type = eZElementType.Z_ELEMENT_UNKNOWN Then

            'if it is an assembly child elements are cycled
            cChild = cIZElement.GetFirstChild
            Do While cChild Is Nothing = False

                If cChild.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
                    'SubAssemblies

                    If cChild.GetStateStatus(eZElementState.Z_SUPPRESSED) = False Then
                        Dim cIZSceneELement As IZSceneElement = CType(cChild, IZSceneElement)
                        Dim objGetLinked = cIZSceneELement.GetInternallyLinkedElements

                        ' A single linked element means there are no copies, so nothing is added.
                        If objGetLinked.length > 1 Then
                            ' iPosFirst marks the copy that is kept: the first whose element and
                            ' ancestors are all unsuppressed. If every copy is suppressed it stays
                            ' 0 and the first copy is kept. Example: copies [A suppressed, B, C]
                            ' give iPosFirst 1 and add C, then A.
                            Dim iPosFirst As Integer = 0
                            For i As Integer = 0 To objGetLinked.length - 1
                                Dim cLinkedElement As IZElement = objGetLinked(i)

                                If IsElementOrParentSuppressed(cLinkedElement) = False Then
                                    iPosFirst = i
                                    Exit For
                                End If
                            Next i

                            For i As Integer = objGetLinked.length - 1 To 0 Step -1

                                If i = iPosFirst Then
                                    Continue For
                                End If

                                Dim ele As IZElement = objGetLinked(i)
                                ' An element whose Id cannot be read is left out without error; no
                                ' duplicate check is made, so an Id reached from several places
                                ' may appear more than once.
                                Try
                                    Dim IDSub As Integer = ele.Id

                                    cList.Add(IDSub)

                                Catch ex As Exception

                                End Try
                            Next i

                        End If

                        ' Recursion happens only for unsuppressed sub-assemblies, after their own
                        ' link group has been handled.
                        GetListOfLinkedParts(cChild, cList)
                    End If

                ElseIf cChild.Type = eZElementType.Z_ELEMENT_PART _
                   Or cChild.Type = eZElementType.Z_ELEMENT_SHEETMETAL_PART _
                   Or cChild.Type = eZElementType.Z_ELEMENT_FACET_PART Then
                    'internal links are checked

                    If cChild.GetStateStatus(eZElementState.Z_SUPPRESSED) = False Then
                        Dim cIZSceneELement As IZSceneElement = CType(cChild, IZSceneElement)
                        Dim objGetLinked As Object = cIZSceneELement.GetInternallyLinkedElements

                        ' Same keep-first-unsuppressed rule as for sub-assemblies, but parts are
                        ' not recursed into.
                        If objGetLinked.length > 1 Then
                            Dim iPosFirst As Integer = 0
                            For i As Integer = 0 To objGetLinked.length - 1
                                Dim cLinkedElement As IZElement = objGetLinked(i)

                                If IsElementOrParentSuppressed(cLinkedElement) = False Then
                                    iPosFirst = i
                                    Exit For
                                End If
                            Next i


                            For i As Integer = objGetLinked.length - 1 To 0 Step -1

                                If i = iPosFirst Then
                                    Continue For
                                End If

                                Dim ele As IZElement = objGetLinked(i)
                                Try
                                    Dim IDSub As Integer = ele.Id

                                    cList.Add(IDSub)

                                Catch ex As Exception

                                End Try
                            Next i

                        End If
                    End If

                End If
                ' Children are advanced through the parent's GetNextChild, pairing with
                ' GetFirstChild above.
                cChild = cIZElement.GetNextChild
            Loop

        End If

    End Function

    ''' <summary>
    ''' Returns True when the element or any ancestor up to and including a Type 0 element is
    ''' suppressed.
    ''' </summary>
    Private Function IsElementOrParentSuppressed(ByVal cIZElm As IZElement) As Boolean

        If cIZElm.GetStateStatus(eZElementState.Z_SUPPRESSED) Then
            Return True
        End If

        Dim cParent As IZElement
        cParent = cIZElm.GetParent

        ' Any exception while climbing, such as a parent that cannot be queried, ends the walk and
        ' the result is False.
        Try
            Do While 1

                If cParent.GetStateStatus(eZElementState.Z_SUPPRESSED) Then
                    Return True
                End If

                'end of tree 
                If cParent.Type = 0 Then
                    ' The Type 0 parent ends the climb after its own suppression state has been
                    ' tested.
                    Exit Do
                Else
                    cParent = cParent.GetParent
                End If

                ' This tests the starting element's Id, not the parent's, so for an element with
                ' Id 0 or less only its first parent is examined.
                If cIZElm.Id <= 0 Then
                    Exit Do
                End If

            Loop
        Catch ex As Exception

        End Try

        Return False
    End Function


    ''' <summary>
    ''' Elements to drill come from interference checks against the children of objTShape, and the
    ''' drilling shapes come from m_cCollTShapeDrill, which must be filled before the call.
    ''' </summary>
    Public Sub elaborateDrill(ByVal objTShape As Object)

        ' The hole counter is reset on each run.
        m_lCntHoles = 0
        Dim pChildShapes As Object

        ' If the suppression state cannot be read, the run goes on.
        Try
            If objTShape.instanceshape.suppressed = True Then
                Exit Sub
            End If
        Catch ex As Exception

        End Try

        pChildShapes = objTShape.ChildShapes

        ' Processes pending UI messages so a stop request can set m_bInterruptRequest, which is
        ' tested after the suppress steps.
        System.Windows.Forms.Application.DoEvents()

        Dim cMultiHoles As ArrayList
        cMultiHoles = New ArrayList

        ' cMultiHoles is filled here and handed to TerminateDrill on every exit path, including
        ' user interrupts.
        getAndSuppressMultiHoles(pChildShapes, cMultiHoles)
        SuppressDrillHoles((pChildShapes))


        If m_bInterruptRequest = True Then
            TerminateDrill(cMultiHoles)
            Exit Sub
        End If

        m_objPage.update()

        '   Hardware Elements To Drill

        Dim lTSID As Integer = 0
        ' tsid stays 0 when it cannot be read; 0 selects the active document's first child as the
        ' root for linked-part collection.
        Try
            lTSID = objTShape.tsid

        Catch ex As Exception

        End Try

        'iZElement that are affected by drill of objTShape element
        Dim elmInterferenceElement As IZElement

        If lTSID = 0 Then
            Dim cIZScDoc As IZSceneDoc = m_cIZBaseApp.ActiveDoc
            elmInterferenceElement = cIZScDoc.GetFirstChild
        Else
            elmInterferenceElement = objTShape.izelement
        End If

        'List of All linked part and the part to work on

        m_cListLinkedID = New Generic.List(Of Integer)
        ' m_cListLinkedID is rebuilt from scratch on each run.
        GetListOfLinkedParts(elmInterferenceElement, m_cListLinkedID)

        Dim cDrilledParts As New ArrayList
        m_cHoleShapes = New ArrayList

        ' An exception anywhere in the drilling loop abandons the remaining shapes. The
        ' unsuppress and TerminateDrill steps below still run; the old holes are then kept.
        Dim bDrillFailed As Boolean = False
        Try
            'Set up progress bar
            If m_cCollTShapeDrill.Count > 0 Then
                m_cLblDrillCount.Text = CStr(m_cCollTShapeDrill.Count)
                m_cLblDrillCount.Refresh()

                m_clblStatus.Text = My.Resources.SN_APPLYHOLES
                m_clblStatus.Owner.Refresh()

                m_cProgressBar.Value = 0
                ' Two progress steps per drilling shape, e.g. 3 drilling shapes give a maximum of
                ' 6; the value is not advanced in this method.
                m_cProgressBar.Maximum = (m_cCollTShapeDrill.Count * 2)
                m_cProgressBar.Refresh()

                ' Each drilling shape (1-based collection) is tested against each child shape, so
                ' the work is drills times children interference checks.
                For iCntPart As Integer = 1 To m_cCollTShapeDrill.Count
                    Dim iCntChild As Integer = pChildShapes.count

                    For j As Integer = 1 To iCntChild

                        ' Shapes with instance type 0 are skipped before conversion to an
                        ' IZElement.
                        If pChildShapes.Item(j).instanceshape.type = 0 Then
                            Continue For
                        End If

                        Dim iZElmCur As IZElement = XFormTShapeToIZElement(pChildShapes.Item(j))
                        If iZElmCur.GetStateStatus(eZElementState.Z_SUPPRESSED) = True Then
                            Continue For
                        End If

                        System.Windows.Forms.Application.DoEvents()

                        ' An interrupt leaves straight away through TerminateDrill, skipping the
                        ' unsuppress and old-hole removal done after the loop.
                        If m_bInterruptRequest = True Then
                            TerminateDrill(cMultiHoles)
                            Exit Sub
                        End If

                        System.Windows.Forms.Application.DoEvents()


                        If m_bInterruptRequest = True Then
                            TerminateDrill(cMultiHoles)
                            Exit Sub
                        End If


                        ' get drilling part
                        Dim cDrillTSPart As Object = m_cCollTShapeDrill(iCntPart)
                        Dim cDrillIZPart As IZPart = cDrillTSPart.izelement

                        Dim bInterference As Boolean = False
                        Dim findedElement As IZArray = Nothing
                        Dim countInterference As Integer = 0

                        Dim izDrillElement As IZElement = cDrillIZPart

                        ' Profile parts are skipped before the interference call.
                        If iZElmCur.Type = eZElementType.Z_ELEMENT_PROFILE_PART Then
                            Continue For
                        End If

                        Try
                            ' bInterference is not read afterwards; only the elements returned in
                            ' findedElement decide what gets drilled.
                            cDrillIZPart.CheckInterference(iZElmCur, bInterference, findedElement)

                        Catch ex As Exception
                            'Only Profile is generating an error in this loop

                            Continue For

                        End Try

                        'findedElement is used to find all elment link connected to elment

                        Dim myDictionary As Dictionary(Of Integer, IZElement)

                        If findedElement Is Nothing = False Then
                            findedElement.Count(countInterference)

                            If countInterference > 0 Then
                                ' The same element may be reported more than once, so hits are
                                ' keyed by Id, e.g. [P1, P2, P1] gives two entries.
                                myDictionary = New Dictionary(Of Integer, IZElement)

                                For i As Integer = 0 To countInterference - 1
                                    Dim izelmInterfenceCur As IZElement = Nothing
                                    findedElement.Get(i, izelmInterfenceCur)

                                    If myDictionary.ContainsKey(izelmInterfenceCur.Id) = False Then
                                        myDictionary.Add(izelmInterfenceCur.Id, izelmInterfenceCur)
                                    End If

                                Next i

                                For Each izelmInterfenceCurItem As System.Collections.Generic.KeyValuePair(Of Integer, IZElement) In myDictionary
                                    Dim izelmInterfenceCur As IZElement = izelmInterfenceCurItem.Value

                                    If izelmInterfenceCur.GetStateStatus(eZElementState.Z_SUPPRESSED) Then
                                        Continue For
                                    End If

                                    Debug.Print(izelmInterfenceCur.Name)

                                    ' An interfering assembly is not drilled whole: each part from
                                    ' GetAllPartsInAssembly, given the drilling part's parent
                                    ' assembly, gets its own interference check against the
                                    ' drilling part.
                                    If izelmInterfenceCur.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
                                        'If is an assembly check all part in it.

                                        Dim cDrillingAssembly As IZElement = izDrillElement.GetParent
                                        Dim partInAssembly As Generic.List(Of IZElement) = GetAllPartsInAssembly(izelmInterfenceCur, cDrillingAssembly)

                                        Dim findedElementInSubAssembly As IZArray = Nothing

                                        For ipArt As Integer = 0 To partInAssembly.Count - 1
                                            Dim izPart As IZElement = partInAssembly(ipArt)

                                            ' Parts already in the direct hit list are skipped
                                            ' here because the outer loop handles them, and the
                                            ' drilling part itself is never drilled.
                                            If myDictionary.ContainsKey(izPart.Id) Then
                                                Continue For
                                            End If

                                            If izDrillElement.Id = izPart.Id Then
                                                Continue For
                                            End If

                                            'Check the part inside the assembly

                                            Dim bInterferencePart As Boolean = False

                                            Try
                                                Dim izCheckPart As IZPart = CType(izPart, IZPart)
                                                izCheckPart.CheckInterference(izDrillElement, bInterferencePart, findedElementInSubAssembly)

                                            Catch ex As Exception
                                                'Only Profile is generating an error in this loop
                                                Continue For
                                            End Try


                                            If bInterferencePart = True Then
                                                Debug.Print("PartToDrill : " & izPart.Name & "   DrillingElm: " & cDrillTSPart.instanceshape.name)

                                                ' cDrilledParts is shared by every drill and child
                                                ' in this run and is cleared at the end.
                                                ElaborateDrillOnElement(izPart, cDrillTSPart, cDrilledParts)
                                            End If

                                        Next ipArt


                                    Else
                                        'If not is a subassembly.
                                        ElaborateDrillOnElement(izelmInterfenceCur, cDrillTSPart, cDrilledParts)
                                    End If


                                Next izelmInterfenceCurItem
                            End If

                            findedElement = Nothing
                        End If

                    Next j

                Next iCntPart

            Else
                'no drills to apply
            End If


        Catch ex As Exception
            bDrillFailed = True
        End Try


        ' Two refresh passes with DoEvents so the updating status is shown before the cleanup
        ' calls below run.
        For i As Integer = 0 To 1
            m_cProgressBar.Update()
            m_cProgressBar.Refresh()
            m_clblStatus.Text = My.Resources.SN_UPDATING
            m_clblStatus.Owner.Update()
            m_clblStatus.Owner.Refresh()
            System.Windows.Forms.Application.DoEvents()
        Next

        ' Unsuppression covers the whole page's child shapes, not only pChildShapes.
        UnsuppressInvalidElements(m_objPage.shape.ChildShapes)
        If Not bDrillFailed Then RemoveOldestDrillHoles(pChildShapes)


        m_clblStatus.Text = My.Resources.SN_UPDATING
        m_clblStatus.Owner.Refresh()

        ' TerminateDrill receives the multi-holes suppressed at the start; the hole shapes and
        ' drilled parts lists are cleared only after it.
        TerminateDrill(cMultiHoles)

        m_cHoleShapes.Clear()

        cDrilledParts.Clear()
        m_clblStatus.Text = ""
        m_clblStatus.Owner.Refresh()

    End Sub

#End Region

#End Region

End Class
