Imports System.Runtime.InteropServices
Imports SolraVex.Utils
Imports interop.ICApiIronCAD
Imports ICAOCommon

Imports IronCADCOMInterop ' only used to get constants. Doesn't seem to provide instances of objects

Partial Public Class Drill

#Region "Fields"

#End Region

#Region "Methods"
    'A recursive function to find a tshape inside nested groups
    Private Function findTShapeInScene(ByVal pChildShapes As Object, ByVal lID As Long) As Object

        Dim objTShape As Object, i As Long, lCount As Long
        objTShape = Nothing

        If Not pChildShapes Is Nothing Then
            lCount = pChildShapes.Count
            For i = 1 To lCount
                If pChildShapes.Item(i).TSID = lID Then
                    'Shape is found
                    objTShape = pChildShapes.Item(i)
                    Exit For
                Else
                    If pChildShapes.Item(i).InstanceShape.Type = IronCADCOMInterop.EyeShapeTypes.triGroupShape Then
                        objTShape = findTShapeInScene(pChildShapes.Item(i).ChildShapes, lID)
                    End If
                End If

                If Not objTShape Is Nothing Then
                    Exit For
                End If

            Next i
        End If ' Not pChildShapes Is Nothing
        Return objTShape
    End Function

    Private Function XFormTShapeToIZElement(ByVal objTShape As Object) As interop.ICApiIronCAD.IZElement

        Dim cIZElement As interop.ICApiIronCAD.IZElement = Nothing

        Dim strVersion As String
        Dim cIZSceneDoc As interop.ICApiIronCAD.IZSceneDoc
        Dim lID As Long

        'First become independent of this C6/IC7 distinction
        strVersion = objTShape.instanceshape.application.version
        If Val(strVersion) < 21 Then
            'IC6 version does not have the IZEment property on the TShape.
            'Implement the equivalent here
            Try
                cIZSceneDoc = m_cIZBaseApp.ActiveDoc
                lID = objTShape.tsid
                Dim cIZSceneDocUtility As interop.ICApiIronCAD.IZSceneDocUtility
                cIZSceneDocUtility = cIZSceneDoc
                cIZElement = cIZSceneDocUtility.GetElementById(lID)
            Catch ex As Exception
            End Try
        Else
            cIZElement = objTShape.izelement
        End If

        Return cIZElement

    End Function

    'The tree shape of an element: the inverse of XFormTShapeToIZElement
    Private Function XFormIZElementToTShape(ByVal cIZElement As interop.ICApiIronCAD.IZElement) As Object
        Return findTShapeInScene(m_objPage.shape.ChildShapes, cIZElement.Id)
    End Function

    Private Sub setDrillPosition(ByVal objTreePartToDrill As Object, ByVal objTreeDrillingShape As Object,
            ByRef objPos As ICPosition)


        Dim cICMtrx1 As ICMatrix4d, cICMtrxGlobal As ICMatrix4d, cICMtrx3 As ICMatrix4d
        Dim cICVectAxisGlobal As ICVector4d = Nothing
        Dim cICVectGlobal As ICVector4d
        Dim cICVectAxisAnchor As ICVector4d = Nothing
        Dim dblAngleGlobal, dblAngleAnchor As Double


        'Rotate the new to rotate together with rotation of the part where it is applied.
        'In the coordinate system where the only rotation is.
        '1.Get global rotation axis of the part
        '2.Get vect of th drill from the part 
        '3.Rotate it in the part CS to its initial position: Rot by -Angle about Axis
        '4.Rotate the vector by glob mtrx about Glob Axis

        cICMtrx1 = GetGlobalMtrxOfShape(objTreePartToDrill)
        cICMtrx1.GetVectorAxisAndAngle(cICVectAxisGlobal, dblAngleGlobal)
        Dim x4 As Double, y4 As Double, z4 As Double
        cICMtrx1.GetTranslation(x4, y4, z4)

        ' Note: Keep this translation and rotation 
        cICMtrx3 = GetAnchorMtrx(objTreePartToDrill.InstanceShape)
        cICMtrx3.GetVectorAxisAndAngle(cICVectAxisAnchor, dblAngleAnchor)

        'Apply this translation as well to the drilling shape
        Dim x3 As Double, y3 As Double, z3 As Double
        cICMtrx3.GetTranslation(x3, y3, z3)

        '3.Rotate it in the part CS to its initial position: Rot by -Angle about Axis
        Dim x1 As Double, y1 As Double
        Dim z1 As Double
        cICMtrxGlobal = GetGlobalMtrxOfShape(objTreeDrillingShape)
        cICMtrxGlobal.GetTranslation(x1, y1, z1)
        cICMtrxGlobal.SetRotationAboutArbitraryAxis(cICVectAxisGlobal, -dblAngleGlobal, True)

        'Get drilling shape into the anchor coordinate system
        cICMtrxGlobal.MultiplySelfByMatrix(GetAnchorMtrx(objTreePartToDrill.InstanceShape))

        Dim rx As Double
        Dim ry As Double
        Dim rz As Double
        Dim dblAngle As Double

        cICMtrxGlobal.GetAxisAndAngle(rx, ry, rz, dblAngle)

        objPos.RotX = rx
        objPos.RotY = ry
        objPos.RotZ = rz
        objPos.RotAngle = dblAngle

        cICVectGlobal = New ICVector4d
        cICVectGlobal.SetPosition(x1 - x4, y1 - y4, z1 - z4)
        cICVectGlobal.RotateAboutArbitraryAxis(cICVectAxisGlobal, -dblAngleGlobal)
        'Rotarion required because the axes are not identical.
        cICVectGlobal.RotateAboutArbitraryAxis(cICVectAxisAnchor, dblAngleAnchor)
        cICVectGlobal.GetPosition(x1, y1, z1)

        objPos.PosX = x1 + x3
        objPos.PosY = y1 + y3
        objPos.PosZ = z1 + z3

    End Sub

    Private Function GetGlobalMatrixOfElement(ByVal cIZSceneElm As interop.ICApiIronCAD.IZSceneElement) As ICAOCommon.ICMatrix4d
        'this function gets gobal matrix of the instance shape in IC7 diffenetly as in the same version in IC6
        Dim cIZMOld As interop.ICApiIronCAD.IZMathMatrix
        Dim cICM4d As New ICAOCommon.ICMatrix4d

        cIZMOld = cIZSceneElm.GetTransformToGlobal
        'also adjust for the multiplyier of 0.001
        cICM4d.Value(0, 0) = cIZMOld.Data(0)
        cICM4d.Value(0, 1) = cIZMOld.Data(1)
        cICM4d.Value(0, 2) = cIZMOld.Data(2)
        cICM4d.Value(0, 3) = cIZMOld.Data(3)
        cICM4d.Value(1, 0) = cIZMOld.Data(4)
        cICM4d.Value(1, 1) = cIZMOld.Data(5)
        cICM4d.Value(1, 2) = cIZMOld.Data(6)
        cICM4d.Value(1, 3) = cIZMOld.Data(7)
        cICM4d.Value(2, 0) = cIZMOld.Data(8)
        cICM4d.Value(2, 1) = cIZMOld.Data(9)
        cICM4d.Value(2, 2) = cIZMOld.Data(10)
        cICM4d.Value(2, 3) = cIZMOld.Data(11)
        cICM4d.Value(3, 0) = cIZMOld.Data(12) * 1000
        cICM4d.Value(3, 1) = cIZMOld.Data(13) * 1000
        cICM4d.Value(3, 2) = cIZMOld.Data(14) * 1000
        cICM4d.Value(3, 3) = cIZMOld.Data(15)

        Return cICM4d
    End Function

    Private Function GetGlobalMtrxOfShape(ByVal objTShape As Object) As ICMatrix4d
        Return GetGlobalMatrixOfElement(XFormTShapeToIZElement(objTShape))
    End Function

    'The placement of the shape in its parent
    Private Function GetAnchorMtrx(ByVal objIShape As Object) As ICMatrix4d
        Return GetICMtrxTransformToParent(objIShape)
    End Function

    Private Sub printMatrix(ByVal cMtrx As ICAOCommon.ICMatrix4d, Optional ByVal strName As String = "")

        Debug.Print("**** Matrix of " & strName & " ***")
        Debug.Print(cMtrx.Value(0, 0) & "   " & cMtrx.Value(0, 1) & "   " & cMtrx.Value(0, 2) & "   " & cMtrx.Value(0, 3))
        Debug.Print(cMtrx.Value(1, 0) & "   " & cMtrx.Value(1, 1) & "   " & cMtrx.Value(1, 2) & "   " & cMtrx.Value(1, 3))
        Debug.Print(cMtrx.Value(2, 0) & "   " & cMtrx.Value(2, 1) & "   " & cMtrx.Value(2, 2) & "   " & cMtrx.Value(2, 3))
        Debug.Print(cMtrx.Value(3, 0) & "   " & cMtrx.Value(3, 1) & "   " & cMtrx.Value(3, 2) & "   " & cMtrx.Value(3, 3))
        Debug.Print("")
        Debug.Print("")

    End Sub

    Private Function AreThereHardwareAttributes(ByVal cIZelem As IZElement) As Boolean
        On Error Resume Next

        Dim cIZAttrMgr As IZAttributeMgr
        Dim cIZattrSet As IZAttributeSet
        AreThereHardwareAttributes = False

        If Not cIZelem Is Nothing Then
            cIZAttrMgr = cIZelem.AttributeMgr
            cIZattrSet = cIZAttrMgr.GetAttributeSet("SollaTra")
            If Not cIZattrSet Is Nothing Then
                AreThereHardwareAttributes = True
                Exit Function
            End If
        End If
        On Error GoTo 0

    End Function

    Private Function GetICMtrxTransformToGlobal(ByVal cIZElement As IZElement) As ICMatrix4d
        Dim cICMtrx As New ICMatrix4d
        Dim objDataArray As Object
        Dim cIZSceneElement As IZSceneElement
        Dim cIZM As IZMathMatrix

        cIZSceneElement = cIZElement
        cIZM = cIZSceneElement.GetTransformToGlobal
        objDataArray = cIZM.Data

        cICMtrx.Value(0, 0) = objDataArray(0)
        cICMtrx.Value(0, 1) = objDataArray(1)
        cICMtrx.Value(0, 2) = objDataArray(2)
        cICMtrx.Value(0, 3) = objDataArray(3)
        cICMtrx.Value(1, 0) = objDataArray(4)
        cICMtrx.Value(1, 1) = objDataArray(5)
        cICMtrx.Value(1, 2) = objDataArray(6)
        cICMtrx.Value(1, 3) = objDataArray(7)
        cICMtrx.Value(2, 0) = objDataArray(8)
        cICMtrx.Value(2, 1) = objDataArray(9)
        cICMtrx.Value(2, 2) = objDataArray(10)
        cICMtrx.Value(2, 3) = objDataArray(11)
        cICMtrx.Value(3, 0) = objDataArray(12)
        cICMtrx.Value(3, 1) = objDataArray(13)
        cICMtrx.Value(3, 2) = objDataArray(14)
        cICMtrx.Value(3, 3) = objDataArray(15)

        Return cICMtrx

    End Function

    Private Function GetICMtrxTransformToParent(ByVal cIZElement As IZElement) As ICMatrix4d
        Dim cICMtrx As New ICMatrix4d
        Dim objDataArray As Object
        Dim cIZSceneElement As IZSceneElement
        Dim cIZM As ZMathMatrix

        cIZSceneElement = cIZElement
        cIZM = cIZSceneElement.GetTransformToParent
        objDataArray = cIZM.Data

        cICMtrx.Value(0, 0) = objDataArray(0)
        cICMtrx.Value(0, 1) = objDataArray(1)
        cICMtrx.Value(0, 2) = objDataArray(2)
        cICMtrx.Value(0, 3) = objDataArray(3)
        cICMtrx.Value(1, 0) = objDataArray(4)
        cICMtrx.Value(1, 1) = objDataArray(5)
        cICMtrx.Value(1, 2) = objDataArray(6)
        cICMtrx.Value(1, 3) = objDataArray(7)
        cICMtrx.Value(2, 0) = objDataArray(8)
        cICMtrx.Value(2, 1) = objDataArray(9)
        cICMtrx.Value(2, 2) = objDataArray(10)
        cICMtrx.Value(2, 3) = objDataArray(11)
        cICMtrx.Value(3, 0) = objDataArray(12)
        cICMtrx.Value(3, 1) = objDataArray(13)
        cICMtrx.Value(3, 2) = objDataArray(14)
        cICMtrx.Value(3, 3) = objDataArray(15)

        Return cICMtrx

    End Function

    ''' <summary>
    ''' Puts into the part one hole for each drilling shape under the drilling part, and returns how
    ''' many it put; none when bApply is False. The holes are created suppressed: the callers
    ''' unsuppress m_cHoleShapes.
    ''' </summary>
    Private Function ApplyHolesToElement(ByVal objTPartToDrill As Object, ByVal objTDrillingPart As Object, ByVal bApply As Boolean) As Integer
        If Not bApply Then Return 0
        Dim lCount As Integer = 0

        For Each objTDrill As Object In getArrayOfDrillingTShapes(objTDrillingPart.ChildShapes, New ArrayList)
            'A drill that does not reach the part is passed over only while overlapping is evaluated;
            'otherwise the no-face check removes its hole afterwards
            If EvaluateOverlapping AndAlso Not IsThereInterference(objTDrill, objTPartToDrill) Then
                Continue For
            End If

            Dim objTHole As Object = objTPartToDrill.AddSubtractFeature(objTDrill, GetDrillPositionInPart(objTPartToDrill, objTDrill))
            objTHole.instanceshape.suppressed = True
            objTHole.instanceshape.name = "hole_" & objTDrill.instanceshape.name

            Dim objDrillComp As Object = objTDrill.instanceshape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            Dim objHoleComp As Object = objTHole.instanceshape.Components(EyeShapeComponentTypes.triVariable).Item(1)
            objHoleComp.Variable(EyeVariableComponentVariables.triName, 1).Value = objDrillComp.Variable(EyeVariableComponentVariables.triName, 1).Value & "Hole"
            objHoleComp.Variable(EyeVariableComponentVariables.triNumber, 0).Value = objTDrillingPart.tsid
            objHoleComp.Variable(EyeVariableComponentVariables.triName, 111).Value = m_strIDDrilling

            m_cHoleShapes.Add(objTHole)
            m_lCntHoles += 1
            lCount += 1
        Next

        Return lCount
    End Function

    Private Function SollaTraApplyHolesToElement(ByVal objTPartToDrill As Object, ByVal objTDrillingPart As Object) As Integer
        m_objPage = objTPartToDrill.application.activepage

        'Initialize array to hold shapes that reprent holes
        m_cHoleShapes = New ArrayList
        'generate ID for this transaction
        m_strIDDrilling = System.Guid.NewGuid.ToString

        Dim lReturn As Integer
        lReturn = ApplyHolesToElement(objTPartToDrill, objTDrillingPart, True)

        'Now unsuppress all the hole shapes
        Try
            Dim i As Integer
            Dim cTShape
            For i = 0 To m_cHoleShapes.Count - 1
                cTShape = m_cHoleShapes(i)
                Try
                    cTShape.instanceshape.suppressed = False
                Catch ex As Exception
                End Try
            Next i
        Catch ex As Exception
        End Try

        m_objPage.update()

        Dim i1 As Integer
        For i1 = 0 To m_cHoleShapes.Count - 1
            Dim cTShape1 As Object, cIZElem1 As IZElement
            cTShape1 = m_cHoleShapes(i1)
            Try
                cIZElem1 = XFormTShapeToIZElement(cTShape1)
                If (cIZElem1.GetStateStatus(eZElementState.Z_NOFACE)) Then
                    cIZElem1.Remove()
                    lReturn = lReturn - 1
                End If
            Catch ex As Exception
            End Try
        Next i1
        m_cHoleShapes.Clear()
        m_cHoleShapes = Nothing

        Return lReturn
    End Function

    Private Function AreAllDialogsOpen(ByVal objApp As Object) As Boolean

        'set to true since this implementation of Are all dialogs open causes the application to be stuck in DoDE_NewJoint method
        Return True
    End Function

    Private Sub RemoveOldestDrillHoles(objTShapes As Object)
        Dim aryDrillHoles As New ArrayList
        getAllDrillHoles(objTShapes, aryDrillHoles)

        Dim i As Integer

        For i = aryDrillHoles.Count - 1 To 0 Step -1
            Dim objTSHape As Object
            objTSHape = aryDrillHoles.Item(i)

            Dim objAttributItem As Object
            objAttributItem = objTSHape.InstanceShape.Components(IronCADCOMInterop.EyeShapeComponentTypes.triVariable).Item(1)

            If objAttributItem.Variable(IronCADCOMInterop.EyeVariableComponentVariables.triName, 111).Value <> m_strIDDrilling Then
                Try
                    Dim cIZElemToRemove As IZElement
                    cIZElemToRemove = objTSHape.izelement

                    If Not cIZElemToRemove Is Nothing Then
                        cIZElemToRemove.Remove()
                    End If

                Catch ex As Exception
                    'statistically this element might have been removed.
                    'That's why check for Izelem Nothing failed.
                End Try
            End If
        Next
        aryDrillHoles.Clear()
        aryDrillHoles = Nothing

    End Sub

#End Region
End Class
