' Drives a drilling process inside the CAD host from drag-and-drop hooks or a direct call: one
' hook removes existing drill holes, the other, like StartDrillElaborationToTShape, drills holes
' into assemblies or parts. Both hooks first check a license file. A run then resolves the host
' base application, marks itself with a "DRILL_IS_ACTIVE" attribute set, shows a modeless status
' dialog, and collects all drilling parts of the page into m_cCollTShapeDrill. It then calls
' elaborateDrill or elaborateDrillOnPart, suppresses the drilling elements and removes the marker.
' The status dialog can request a stop through StopElaboration, which the drag-drop run checks
' between selected groups.
Imports IronCADCOMInterop
Imports SolraVex.Utils
Imports System.Runtime.InteropServices

<Guid("9DB89D60-8E8C-434b-80AA-3E4278FE24A3"), ClassInterface(ClassInterfaceType.None), ProgId("SolraVex.Drill")>
Partial Public Class Drill

#Region "Attributes"
    ''' <summary>
    ''' Host base application interface, set by the constructor or resolved from the host
    ''' application object at the start of each run; while Nothing, no attribute set is created and
    ''' the drag-drop drilling run does no work.
    ''' </summary>
    Private m_cIZBaseApp As interop.ICApiIronCAD.IZBaseApp
    ''' <summary>
    ''' Page being processed, taken from the drag-drop hook or the host's active page; IC_HWND reads
    ''' through it, so it must be set before that property is used.
    ''' </summary>
    Private m_objPage As Object
    ''' <summary>
    ''' Set through StopElaboration; the drag-drop run checks it after each selected group it
    ''' drills.
    ''' </summary>
    Private m_bInterruptRequest As Boolean
    Private m_bPRODrillIsWorking As Boolean
    ''' <summary>
    ''' Controls of the current status dialog, re-cached each time a new dialog is created so that
    ''' the completion steps update the dialog of this run.
    ''' </summary>
    Private m_cProgressBar As ProgressBar
    Private m_cLblDrillCount As Label
    Private m_cLblHolesCount As Label
    Private m_clblStatus As ToolStripLabel
    Private m_cLblAcisWarning As Label
    Private m_cErrProvider As ErrorProvider
    Private m_lCntHoles As Long
    Private m_dlgDrillStatus As dlgDrillStatus
    ''' <summary>
    ''' Filled by GetCollectionOfDrillingParts before drilling and cleared afterwards, including on
    ''' interruption, so no parts carry over between runs.
    ''' </summary>
    Private m_cCollTShapeDrill As Collection = New Collection
    Private m_cHoleShapes As ArrayList = New ArrayList
    Private m_objDrillHolesCreated() As Object
    ''' <summary>
    ''' Receives a new GUID at the start of each run that resolves the base application.
    ''' </summary>
    Private m_strIDDrilling As String
    Private m_cListLinkedID As List(Of Integer)
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The late-bound host object is converted to the base application interface by this
    ''' assignment.
    ''' </summary>
    Public Sub New(ByVal objIZApp As Object)
        m_cIZBaseApp = objIZApp
    End Sub
#End Region

#Region "Properties"
    Public Property ICPage() As Object
        Get
            Return m_objPage
        End Get
        Set(ByVal Value As Object)
            m_objPage = Value
        End Set
    End Property

    Public ReadOnly Property PRODrillIsWorking() As Boolean
        Get
            Return m_bPRODrillIsWorking
        End Get
    End Property

    'Drill options
    Public WriteOnly Property StopElaboration() As Boolean
        Set(ByVal Value As Boolean)
            ' Only a true value also clears the working flag; setting false leaves
            ' PRODrillIsWorking unchanged.
            m_bInterruptRequest = Value
            If m_bInterruptRequest Then
                m_bPRODrillIsWorking = False
            End If
        End Set
    End Property

    Public ReadOnly Property NumHoles() As Long
        Get
            Return m_lCntHoles
        End Get
    End Property

    Public ReadOnly Property IC_HWND() As Integer
        Get
            ' Late-bound call through the page to the host application's window handle; it fails
            ' if no page has been set yet.
            Return m_objPage.application.hwnd
        End Get
    End Property

#End Region

#Region "Methods"

    'OnDrop Removes attached drill holes
    Public Sub OnDragDropRemoveDrillHoles(ByVal pDragDropHook As Object)

        'Verify the presence and the validity of the license
        Dim lLicFound As Boolean
        ' The license is accepted only when the file exists in the application folder and the
        ' verifier's return value minus its output result equals the fixed constant; lLicFound
        ' starts False, so a missing file also ends the method.
        If My.Computer.FileSystem.FileExists(Utils.GetAppFolder() & "\JalsarioEng.lic") Then

            Dim lGARDENIALic As New JalsarioMain.JalsarioLic
            Dim lValue As Long = 0
            Dim lResult As Long = 0

            lGARDENIALic.SilentMode = False
            lValue = lGARDENIALic.verifyGARDENIALicense(Utils.GetAppFolder() & "\JalsarioEng.lic", "", lResult)
            If (lValue - lResult) <> 90929500 Then
                lLicFound = False
            Else
                lLicFound = True
            End If
            lGARDENIALic = Nothing

            If Not lLicFound Then
                MessageBox.Show("LicenseFile is not valid !" & vbCrLf & "Please contact the Technical Support", "Jalsario", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            MessageBox.Show("License not found !" & vbCrLf & "Please contact the Technical Support", "Jalsario", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        If Not lLicFound Then
            Exit Sub
        End If

        ' Anything but Yes, including Cancel, ends the method before the model is touched.
        Dim objResp As DialogResult = MessageBox.Show(My.Resources.Resources.SN_DELETINGEXISTINGHOLES, "Jalsario", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

        If objResp <> DialogResult.Yes Then
            Exit Sub
        End If

        Dim objIZApp As Object
        objIZApp = pDragDropHook.application

        ' Errors are suppressed while the interface is tried on the host first as ZIronCADApp and
        ' then as ZInovateApp; if both fail, m_cIZBaseApp stays Nothing.
        On Error Resume Next
        m_cIZBaseApp = objIZApp.ZIronCADApp
        If m_cIZBaseApp Is Nothing Then
            m_cIZBaseApp = objIZApp.ZInovateApp
        End If
        On Error GoTo 0


        'N.B. Call this method only in case of IC 6.x or later
        If Not m_cIZBaseApp Is Nothing Then
            ' The marker attribute set exists only for the duration of the removal and is removed
            ' at the end if still present.
            m_cIZBaseApp.AttributeMgr.CreateAttributeSet("DRILL_IS_ACTIVE")
        End If

        m_objPage = pDragDropHook.page

        'Devo valutare se la selezione è per Assembly o per elementi del Tree specifici
        If m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).Count > 0 Then
            Dim i As Integer
            For i = 1 To m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).count

                'Se trovo un subAssembly allora lancio la elaborazione chiamando la funzione ricorsivamente solo sul sottoassieme selezionato
                If m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).item(i).instanceshape.type = EyeShapeTypes.triGroupShape Then
                    RemoveDrillHoles(m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).item(i))
                End If
            Next
        Else
            If m_objPage.shape.ChildShapes.Count > 0 Then
                RemoveDrillHoles(m_objPage.shape)
            End If
        End If

        If Not m_cIZBaseApp Is Nothing Then
            Dim cIZAttrSet As interop.ICApiIronCAD.IZAttributeSet
            cIZAttrSet = m_cIZBaseApp.AttributeMgr.GetAttributeSet("DRILL_IS_ACTIVE")
            'N.B. Call this method only in case of IC 6.x or later
            If Not cIZAttrSet Is Nothing Then
                m_cIZBaseApp.AttributeMgr.RemoveAttributeSet("DRILL_IS_ACTIVE")
            End If
        End If

    End Sub

    'OnDrop Executes Drill calculation
    Public Sub OnDragDropStartDrillElaboration(ByVal pDragDropHook As Object)

        'Verify the presence and the validity of the license
        Dim lLicFound As Boolean
        If My.Computer.FileSystem.FileExists(Utils.GetAppFolder() & "\JalsarioEng.lic") Then

            Dim lGARDENIALic As New JalsarioMain.JalsarioLic
            Dim lValue As Long = 0
            Dim lResult As Long = 0

            lGARDENIALic.SilentMode = False
            lValue = lGARDENIALic.verifyGARDENIALicense(Utils.GetAppFolder() & "\JalsarioEng.lic", "", lResult)
            If (lValue - lResult) <> 90929500 Then
                lLicFound = False
            Else
                lLicFound = True
            End If
            lGARDENIALic = Nothing

            If Not lLicFound Then
                MessageBox.Show("LicenseFile is not valid !" & vbCrLf & "Please contact the Technical Support", "Jalsario", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Else
            MessageBox.Show("License not found !" & vbCrLf & "Please contact the Technical Support", "Jalsario", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

        If Not lLicFound Then
            Exit Sub
        End If

        Dim objIZApp As Object

        objIZApp = pDragDropHook.application
        ' If AreAllDialogsOpen returns false, the run ends before any flag, page or dialog is
        ' changed.
        If Not AreAllDialogsOpen(objIZApp) Then
            Exit Sub
        End If

        Utils.EvaluateOverlapping = True
        Utils.EvSection = False

        Dim lHWND As Integer
        Dim objHWND As Win32HWNDWrapper

        ' Flags are reset before any work, so a stop request left over from a previous run does
        ' not end this one.
        m_bInterruptRequest = False
        m_bPRODrillIsWorking = True

        m_objPage = pDragDropHook.Page
        ' Drawers and doors in the assembly are closed and the page refreshed before parts are
        ' collected and drilled.
        CloseAllDrawersInTheAssembly(m_objPage.shape)
        CloseAllDoorsInTheAssembly(m_objPage.shape)
        m_objPage.update()

        'Creation of a modeless DrillStatus Dialog
        m_dlgDrillStatus = New dlgDrillStatus
        m_dlgDrillStatus.IPRODrill = Me

        m_cProgressBar = m_dlgDrillStatus.ProgressBar
        m_cLblDrillCount = m_dlgDrillStatus.lblDrillingElms
        m_cLblHolesCount = m_dlgDrillStatus.lblHoles
        m_clblStatus = m_dlgDrillStatus.tsLblStatus
        m_cLblAcisWarning = m_dlgDrillStatus.lblAcisPart
        m_cErrProvider = m_dlgDrillStatus.ErrorProvider

        m_dlgDrillStatus.lblDrillCount.Text = My.Resources.Resources.SN_EVALUATEDRILLS
        m_dlgDrillStatus.lblHolesLabel.Visible = False

        ' The host window handle is wrapped so it can be passed as owner of the modeless status
        ' dialog.
        lHWND = objIZApp.hwnd
        objHWND = New Win32HWNDWrapper(lHWND)
        On Error Resume Next
        m_cIZBaseApp = objIZApp.ZIronCADApp
        If m_cIZBaseApp Is Nothing Then
            m_cIZBaseApp = objIZApp.ZInovateApp
        End If
        On Error GoTo 0

        'N.B. Call this method only in case of IC 6.x or later
        If Not m_cIZBaseApp Is Nothing Then
            m_cIZBaseApp.AttributeMgr.CreateAttributeSet("DRILL_IS_ACTIVE")
            m_strIDDrilling = Guid.NewGuid().ToString()
            ' When the base application is Nothing, or there is no selection and the page has no
            ' children, the dialog is never shown, yet the completion steps below still update its
            ' controls.
            If m_objPage.selectedItems(EyeSelectedItemsTypes.triTreeShape).count > 0 Then
                m_dlgDrillStatus.Show(objHWND)
                'Creates a Collection containing all the drilling parts
                m_cCollTShapeDrill = New Collection
                ' Drilling parts are gathered from every child of the page, not only from the
                ' selection, so parts outside the selected groups can still drill into them.
                GetCollectionOfDrillingParts(m_objPage.shape.ChildShapes, m_cCollTShapeDrill, True)

                'If I find a subAssembly then recall the function
                Dim i As Integer
                For i = 1 To m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).count
                    If m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).item(i).instanceshape.type = EyeShapeTypes.triGroupShape Then
                        elaborateDrill(m_objPage.SelectedItems(EyeSelectedItemsTypes.triTreeShape).item(i))

                        'Verifico la richiesta di Interruzione
                        If m_bInterruptRequest Then
                            m_dlgDrillStatus.Close()
                            m_cCollTShapeDrill.Clear()
                            m_cIZBaseApp.AttributeMgr.RemoveAttributeSet("DRILL_IS_ACTIVE")
                            Exit Sub
                        End If

                    Else
                        ' A selected item that is not a group shape ends the whole run; groups
                        ' drilled earlier in the loop keep their holes.
                        m_bInterruptRequest = True
                        m_bPRODrillIsWorking = False
                        m_dlgDrillStatus.Close()
                        m_cCollTShapeDrill.Clear()
                        m_cIZBaseApp.AttributeMgr.RemoveAttributeSet("DRILL_IS_ACTIVE")
                        Exit Sub
                    End If
                Next

                m_cCollTShapeDrill.Clear()

                'Aggiunto per gestire l'eliminazione automatica degli elementi che compongono il CuttingTool 4.9.0 
                SuppressDrillingElements(m_objPage.shape.ChildShapes)
                m_objPage.update()
            Else
                If m_objPage.shape.ChildShapes.Count > 0 Then
                    m_dlgDrillStatus.Show(objHWND)

                    'Creates a Collection containing all the drilling parts
                    m_cCollTShapeDrill = New Collection
                    GetCollectionOfDrillingParts(m_objPage.shape.ChildShapes, m_cCollTShapeDrill, True)

                    elaborateDrill(m_objPage.shape)
                    m_cCollTShapeDrill.Clear()

                    'Aggiunto per gestire l'eliminazione automatica degli elementi che compongono il CuttingTool 4.9.0 
                    SuppressDrillingElements(m_objPage.shape.ChildShapes)
                    m_objPage.shape.update()
                    m_objPage.update()
                End If
            End If

            ' The marker is removed only if it is still present.
            Dim cIZAttrSet As interop.ICApiIronCAD.IZAttributeSet
            cIZAttrSet = m_cIZBaseApp.AttributeMgr.GetAttributeSet("DRILL_IS_ACTIVE")
            'N.B. Call this method only in case of IC 6.x or later
            If Not cIZAttrSet Is Nothing Then
                m_cIZBaseApp.AttributeMgr.RemoveAttributeSet("DRILL_IS_ACTIVE")
            End If
        End If

        'Se non erano state rilevate interferenze allora avviso l'utente del completamento della elaborazione
        m_cProgressBar.Value = m_cProgressBar.Maximum
        m_cProgressBar.Update()
        m_cProgressBar.Refresh()
        m_clblStatus.Owner.Refresh()
        m_clblStatus.Owner.Update()

        'Modifico la dicitura ed il comando associato al bottone di Annulla
        m_dlgDrillStatus.btnCancel.Text = My.Resources.Resources.SN_CLOSE

        m_bPRODrillIsWorking = False
        m_dlgDrillStatus.TimerAutoClose.Enabled = True
        System.Windows.Forms.Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Drills a single shape without the license check, the AreAllDialogsOpen check or the drawer
    ''' and door closing; it neither resets the stop flag nor sets the working flag.
    ''' </summary>
    Public Sub StartDrillElaborationToTShape(ByVal objTShape As Object)

        'Creation of a modeless DrillStatus Dialog
        m_dlgDrillStatus = New dlgDrillStatus
        m_dlgDrillStatus.IPRODrill = Me

        m_cProgressBar = m_dlgDrillStatus.ProgressBar
        m_cLblDrillCount = m_dlgDrillStatus.lblDrillingElms
        m_cLblHolesCount = m_dlgDrillStatus.lblHoles
        m_clblStatus = m_dlgDrillStatus.tsLblStatus
        m_cLblAcisWarning = m_dlgDrillStatus.lblAcisPart
        m_cErrProvider = m_dlgDrillStatus.ErrorProvider

        Dim objHWND As Win32HWNDWrapper
        Dim objIZApp As Object = objTShape.application
        m_objPage = objIZApp.activepage
        Dim lHWND As Integer = objIZApp.hwnd
        objHWND = New Win32HWNDWrapper(lHWND)

        ' Try blocks without handlers give the same fallback as the drag-drop hooks: ZIronCADApp
        ' first, then ZInovateApp, with failures ignored.
        Try
            m_cIZBaseApp = objIZApp.ZIronCADApp
        Catch ex As Exception

        End Try

        Try
            If m_cIZBaseApp Is Nothing Then
                m_cIZBaseApp = objIZApp.ZInovateApp
            End If
        Catch ex As Exception

        End Try

        ' All work, including showing the dialog and the completion steps, happens only when a
        ' base application was resolved.
        If Not m_cIZBaseApp Is Nothing Then

            m_cIZBaseApp.AttributeMgr.CreateAttributeSet("DRILL_IS_ACTIVE")
            m_strIDDrilling = Guid.NewGuid().ToString()

            m_dlgDrillStatus.Show(objHWND)

            'Creates a Collection containing all the drilling parts
            m_cCollTShapeDrill = New Collection
            GetCollectionOfDrillingParts(m_objPage.shape.ChildShapes, m_cCollTShapeDrill, True)

            ' tsID stays 0 when the shape has no readable tsid; such shapes go to elaborateDrill,
            ' as do shapes with a tsid that are not compound shapes, while compound shapes go to
            ' elaborateDrillOnPart.
            Dim tsID As Integer = 0
            Try
                tsID = objTShape.tsid
            Catch ex As Exception

            End Try
            If tsID = 0 Then
                elaborateDrill(objTShape)
            Else
                If objTShape.instanceshape.type = EyeShapeTypes.triCompoundShape Then
                    elaborateDrillOnPart(objTShape)
                Else
                    elaborateDrill(objTShape)
                End If
            End If

            ' The parts collection is cleared before suppression, as in the drag-drop run.
            m_cCollTShapeDrill.Clear()

            'Aggiunto per gestire l'eliminazione automatica degli elementi che compongono il CuttingTool 4.9.0 
            SuppressDrillingElements(m_objPage.shape.ChildShapes)
            m_objPage.update()

            Dim cIZAttrSet As interop.ICApiIronCAD.IZAttributeSet
            cIZAttrSet = m_cIZBaseApp.AttributeMgr.GetAttributeSet("DRILL_IS_ACTIVE")
            'N.B. Call this method only in case of IC 6.x or later
            If Not cIZAttrSet Is Nothing Then
                m_cIZBaseApp.AttributeMgr.RemoveAttributeSet("DRILL_IS_ACTIVE")
            End If

            'Se non erano state rilevate interferenze allora avviso l'utente del completamento della elaborazione
            'Aggiunto un controllo per far vedere che il motore ha terminato la elaborazione
            m_cProgressBar.Value = m_cProgressBar.Maximum
            m_cProgressBar.Update()
            m_cProgressBar.Refresh()
            m_clblStatus.Owner.Refresh()
            m_clblStatus.Owner.Update()

            'Modifico la dicitura ed il comando associato al bottone di Annulla
            m_dlgDrillStatus.btnCancel.Text = My.Resources.Resources.SN_CLOSE

            m_bPRODrillIsWorking = False
            m_dlgDrillStatus.TimerAutoClose.Enabled = True
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub

#End Region

End Class
