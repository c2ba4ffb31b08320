Imports System.Reflection

''' <summary>
''' The drag-and-drop entry points stop at the licence check, whose verifier refuses every file.
''' </summary>
<TestFixture>
Public Class DragDropTests
    Inherits SceneFixture

    ''' <summary>
    ''' Only the True cases write this file; the teardown deletes it so every case starts without
    ''' one.
    ''' </summary>
    Private ReadOnly m_strLicence As String = Utils.GetAppFolder() & "/JalsarioEng.lic"

    <TearDown>
    Public Sub RemoveLicenceFile()
        IO.File.Delete(m_strLicence)
    End Sub

    <TestCase(False, "License not found !")>
    <TestCase(True, "LicenseFile is not valid !")>
    Public Sub DrillingStopsAtTheLicenceCheck(ByVal bLicenceFile As Boolean, ByVal strMessage As String)
        AssertStopsAtTheLicenceCheck(bLicenceFile, strMessage, Sub(cHook) Call New Drill().OnDragDropStartDrillElaboration(cHook))
    End Sub

    <TestCase(False, "License not found !")>
    <TestCase(True, "LicenseFile is not valid !")>
    Public Sub RemovingHolesStopsAtTheLicenceCheck(ByVal bLicenceFile As Boolean, ByVal strMessage As String)
        ' Drills the root shape first so there are holes to remove; they are in the snapshot, so
        ' the check is that they survive the refused drop.
        RunDrill(m_cScene.App.ActivePage.Shape)
        AssertStopsAtTheLicenceCheck(bLicenceFile, strMessage, Sub(cHook) Call New Drill().OnDragDropRemoveDrillHoles(cHook))
    End Sub

    Private Sub AssertStopsAtTheLicenceCheck(ByVal bLicenceFile As Boolean, ByVal strMessage As String, ByVal cDrop As Action(Of HostDragDropHook))
        If bLicenceFile Then IO.File.WriteAllText(m_strLicence, "licence file of this machine")
        ' Snapshot taken before the drop, compared at the end to show the refusal changed nothing.
        Dim strScene As String = Describe(m_cScene.App.ActivePage.Shape)
        Dim strShown As String = Nothing

        ' Closes the message box as the user would, and reads its caption and text.
        Dim cTimer As New Timer With {.Interval = 50}
        ' The message box is modal and blocks the drop call, so this timer on the same message
        ' loop polls every 50 ms for the box by its type name.
        AddHandler cTimer.Tick, Sub()
                                    Dim cBox As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
                                    If cBox Is Nothing Then Return
                                    ' Stopped before closing, so a later tick cannot overwrite
                                    ' strShown.
                                    cTimer.Stop()
                                    ' The text is read by reflection from the box's private
                                    ' msgbox_text field.
                                    strShown = cBox.Text & ": " & cBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(cBox)
                                    cBox.Close()
                                End Sub
        cTimer.Start()

        cDrop(New HostDragDropHook(m_cScene.App.ActivePage))

        ' Stops the timer when no box appeared, so it cannot fire later.
        cTimer.Stop()
        Assert.AreEqual("Jalsario: " & strMessage & vbCrLf & "Please contact the Technical Support", strShown)
        ' No status dialog may be open, showing the drop ended before any work began.
        Assert.IsNull(StatusDialog())
        Assert.AreEqual(strScene, Describe(m_cScene.App.ActivePage.Shape))
    End Sub

End Class
