Option Strict Off
Option Explicit On

Imports ICAOCommon
Imports interop.ICApiIronCAD
Imports System.Collections

Partial Public Class Drill



    Private Sub elaborateDrillOnPart(ByVal objTShape As Object)

        m_lCntHoles = 0
        Dim cPartShapes As Object

        'se tshape è soppresso per ch esistono 2 supp diverse, per cui è ancora supp in parametrico ma non è in distinta
        Try
            ' If reading the suppressed state fails, the part is still processed.
            If objTShape.instanceshape.suppressed = True Then
                Exit Sub
            End If
        Catch ex As Exception

        End Try

        cPartShapes = objTShape.ChildShapes
        Application.DoEvents()
        'The multi-holes suppressed for the run: TerminateDrill unsuppresses them
        Dim cMultiHoles As New ArrayList

        getAndSuppressMultiHoles(cPartShapes, cMultiHoles)

        ''elimino eventuali vecchi fori prima di calcolare eventuali parti in interferenza

        SuppressDrillHoles(cPartShapes)

        ' DoEvents lets queued UI messages run, so the interrupt flag is polled right after it and
        ' before any further model change.
        If m_bInterruptRequest Then
            TerminateDrill(cMultiHoles)
            Exit Sub
        End If

        ''Eseguo il comando e aggiorno tutto 
        m_objPage.update()

        'Qui aggiungo la ricerca delle hole_hwdrill
        'Questa collezione deve essere dichiarata a parte porchè operando in MultiThreading può accadere che venga dichiarata automaticamente una soltanto

        Dim cDrilledParts As New ArrayList
        m_cHoleShapes = New ArrayList
        m_cListLinkedID = New List(Of Integer)
        Dim bDrillFailed As Boolean = False
        Try
            If m_cCollTShapeDrill.Count > 0 Then
                m_cLblDrillCount.Text = m_cCollTShapeDrill.Count
                m_cLblDrillCount.Refresh()
                m_clblStatus.Text = My.Resources.SN_APPLYHOLES
                m_clblStatus.Owner.Refresh()
                'riazzera la progress bar
                'Prima di procedere riazzera la progress bar e setta il maximum
                m_cProgressBar.Value = 0
                ' The maximum is twice the number of drilling shapes. For example, 5 drilling
                ' shapes give a maximum of 10.
                m_cProgressBar.Maximum = m_cCollTShapeDrill.Count * 2
                m_cProgressBar.Refresh()
                Dim cTShapeIZelement As IZElement = XFormTShapeToIZElement(objTShape)

                If cTShapeIZelement.GetStateStatus(eZElementState.Z_SUPPRESSED) Then ' è soppresso ike parametrico e non è in distinta
                    TerminateDrill(cMultiHoles)
                    Exit Sub
                End If
                Application.DoEvents()


                If m_bInterruptRequest Then 'aggiunto qui causa problema mainform invisibile e progressbar non visibile
                    TerminateDrill(cMultiHoles)
                    Exit Sub
                End If

                For i = 1 To m_cCollTShapeDrill.Count
                    Application.DoEvents()
                    If m_bInterruptRequest Then 'aggiunto qui causa problema mainform invisibile e progressbar non visibile
                        TerminateDrill(cMultiHoles)
                        Exit Sub
                    End If
                    Dim objTShapeDrill = m_cCollTShapeDrill(i)
                    Dim cPartDrilling As IZPart = XFormTShapeToIZElement(objTShapeDrill)

                    Dim bInterference As Boolean = False

                    Dim collIntereferingIZParts As IZArray = Nothing

                    Dim lCount As Integer = 0
                    Dim iZEDrilling As IZElement = cPartDrilling
                    ' The test is on the shape being drilled, not on the drilling part, so a
                    ' profile part gets no holes from any drilling shape in the list.
                    If cTShapeIZelement.Type = eZElementType.Z_ELEMENT_PROFILE_PART Then
                        Continue For
                    End If

                    Try
                        ' per debug disabilitare il try catch solo per controllare che vada a buon fine la se_details lanciandolo solo dall'ai sebbene 
                        ' If the interference check fails, only this drilling shape is skipped and
                        ' the rest of the list is still processed.
                        cPartDrilling.CheckInterference(cTShapeIZelement, bInterference, collIntereferingIZParts)
                    Catch ex As Exception
                        Continue For
                    End Try

                    If Not collIntereferingIZParts Is Nothing Then

                        ' Count comes back through its argument, and the array is indexed from 0.
                        collIntereferingIZParts.Count(lCount)
                        If lCount > 0 Then
                            For t = 0 To lCount - 1  'dovrebbe essere 0

                                Dim cInterferingElement As IZElement = Nothing
                                collIntereferingIZParts.Get(t, cInterferingElement)
                                'commenta se sotto il parametrico
                                If cInterferingElement.GetStateStatus(eZElementState.Z_SUPPRESSED) Then
                                    Continue For
                                End If
                                Debug.Print(cInterferingElement.Name)
                                If cInterferingElement.Type = eZElementType.Z_ELEMENT_ASSEMBLY Then
                                    ' Questo codice non è il massimo in quanto disaggrega solo un assieme che è figlio diretto
                                    ' di un elmento 
                                    If lCount = 1 Then ' possibile trattamento doppioni
                                        Dim cDrillingAssembly = iZEDrilling.GetParent
                                        Dim collParts = GetAllPartsInAssembly(cInterferingElement, cDrillingAssembly)
                                        Dim collIntereferingIZPartsExpanded As IZArray = Nothing
                                        For n = 0 To collParts.Count - 1
                                            Dim partx As IZElement = collParts.Item(n)
                                            ' Skips the drilling part itself, which can sit in the
                                            ' same assembly, so it is never drilled by its own
                                            ' shape.
                                            If iZEDrilling.Id = partx.Id Then
                                                'skip l'elemento trattato 
                                            Else

                                                Dim interferingIZPartconversion As IZPart
                                                Try
                                                    ' per debug disabilitare il try catch solo per controllare che vada a buon fine la se_details lanciandolo solo dall'ai sebbene 
                                                    interferingIZPartconversion = partx
                                                    ' Each part of the assembly is checked again on its
                                                    ' own, and bInterference is overwritten each time.
                                                    ' Only parts that really touch the drilling part are
                                                    ' drilled.
                                                    interferingIZPartconversion.CheckInterference(iZEDrilling, bInterference, collIntereferingIZPartsExpanded)
                                                Catch ex As Exception
                                                    Continue For
                                                End Try
                                                If bInterference Then

                                                    ' The same list of drilled parts is shared by every
                                                    ' drilling shape in this call.
                                                    ElaborateDrillOnElement(partx, objTShapeDrill, cDrilledParts)
                                                End If



                                            End If
                                        Next
                                    End If

                                Else
                                    ElaborateDrillOnElement(cInterferingElement, objTShapeDrill, cDrilledParts)
                                End If


                            Next
                        End If

                        collIntereferingIZParts = Nothing

                    End If

                Next
            End If

        Catch ex As Exception
            bDrillFailed = True
        End Try

        ' An error in the drilling loop is caught above, so this final status update and
        ' TerminateDrill still run, but the old holes are then kept.
        Dim k As Integer = 0

        ' Because k is checked after it is incremented, the body runs exactly twice, with k at 0
        ' and then 1.
        Do
            ' With 5 drilling shapes the maximum is 10, so the bar is held at 9 while the model
            ' updates.
            m_cProgressBar.Value = m_cProgressBar.Maximum - 1
            m_cProgressBar.Update()
            m_cProgressBar.Refresh()
            m_clblStatus.Text = My.Resources.SN_UPDATING
            m_clblStatus.Owner.Update()
            m_clblStatus.Owner.Refresh()
            Application.DoEvents()
            k += 1
        Loop While k <= 1


        ' Runs only after every drilling shape has been applied. Both interrupt paths return
        ' earlier, so an interrupted run never gets here, and a failed run skips it.
        If Not bDrillFailed Then RemoveOldestDrillHoles(cPartShapes)

        m_clblStatus.Text = My.Resources.SN_UPDATING
        m_clblStatus.Owner.Refresh()

        TerminateDrill(cMultiHoles)

        m_cHoleShapes.Clear()
        cDrilledParts.Clear()
        m_clblStatus.Text = ""
        m_clblStatus.Owner.Refresh()
    End Sub


    Public Sub ApplyDrillHoles(ByVal objTShapeDrilling As Object, ByVal objTShapesToDrill() As Object)


        ' Every later page update uses the page of the drilling shape.
        m_objPage = objTShapeDrilling.instanceshape.page

        ' Nothing entries in the array are skipped.
        For lIndex As Integer = 0 To objTShapesToDrill.Length - 1
            Dim objTShape As Object = objTShapesToDrill(lIndex)
            If Not objTShape Is Nothing Then
                SollaTraApplyHolesToElement(objTShape, objTShapeDrilling)
            End If
        Next
    End Sub

    Public Sub RemoveDrillHolesCreatedByTShape(ByVal objTShape As Object)

        Dim objHoleCollection As New Collection
        ' si chiama la routine passando l'id dell'oggetto e la lista degli shape da eliminare
        getCollectionOfHolesUsingID(objTShape.instanceshape.application.activePage.shape.ChildShapes, objTShape.tsid, objHoleCollection)
        Dim lIndex As Integer
        If objHoleCollection.Count > 0 Then

            Dim objSceneUtils As New SceneUtils
            Try
                ' Every hole is suppressed before any is deleted.
                For lIndex = objHoleCollection.Count To 1 Step -1
                    Dim objIpartFound As Object
                    objIpartFound = objHoleCollection(lIndex)
                    objIpartFound.suppressed = True
                Next

                For lIndex = objHoleCollection.Count To 1 Step -1

                    Try
                        ' A failed delete is ignored so that the remaining holes are still tried.
                        objSceneUtils.DeleteShape(objHoleCollection(lIndex))
                    Catch ex As Exception
                        'se elimina hole_printext rimane bloccato
                    End Try

                Next
            Catch ex As Exception

            End Try
            objHoleCollection.Clear()
            objSceneUtils = Nothing
        End If
        objHoleCollection = Nothing

    End Sub

    Private Sub getCollectionOfHolesUsingID(ByVal pChildShapes As Object, ByVal lID As Long, ByVal objHoleCollection As Collection)

        Dim i As Integer
        Dim pItemShape As Object

        If Not pChildShapes Is Nothing Then
            Dim lComponents As Integer = pChildShapes.Count

            For i = 1 To lComponents
                ' Group and compound shapes are only containers, so the search goes into their
                ' children. Only other shapes with a positive type are tested as holes.
                If pChildShapes.Item(i).InstanceShape.Type = IronCADCOMInterop.EyeShapeTypes.triGroupShape Then
                    getCollectionOfHolesUsingID(pChildShapes.Item(i).ChildShapes, lID, objHoleCollection)
                ElseIf pChildShapes.Item(i).InstanceShape.Type = IronCADCOMInterop.EyeShapeTypes.triCompoundShape Then
                    getCollectionOfHolesUsingID(pChildShapes.Item(i).ChildShapes, lID, objHoleCollection)
                ElseIf pChildShapes.Item(i).InstanceShape.Type > 0 Then

                    ' Only the first variable component of a shape is read.
                    If pChildShapes.Item(i).InstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Count > 0 Then

                        pItemShape = pChildShapes.Item(i).InstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)

                        Dim sName As String = pChildShapes.Item(i).InstanceShape.name
                        ' The "#1" to "#3" markers are removed wherever they appear, and the
                        ' prefix test ignores case. For example, "hole_hwdrill#2" becomes
                        ' "hole_hwdrill" and matches.
                        sName = sName.Replace("#1", "")
                        sName = sName.Replace("#2", "")
                        sName = sName.Replace("#3", "")
                        If sName.ToUpper.StartsWith("HOLE_HWDRILL") Then
                            ' Or is not short-circuiting, so both names are read even when the
                            ' first one already matches.
                            If pItemShape.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "HWDrillHole" Or pItemShape.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 1).Value = "PRODrillHole" Then
                                If pItemShape.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triNumber, 0).Value = lID Then ' NON USA GETOID PERCHè 3 SIGNIFICATIVE

                                    objHoleCollection.Add(pChildShapes.Item(i).InstanceShape)
                                End If
                            End If

                        End If

                    End If
                End If

            Next
        End If
    End Sub

End Class
