''' <summary>
''' Tests the status dialog that StartDrillElaborationToTShape opens: the counts shown after a run,
''' cancelling a run with the dialog's button, and the warning for an ACIS part. The dialog is
''' looked up among the open forms, and TearDown closes any dialog a test leaves open.
''' </summary>
<TestFixture>
Public Class StatusDialogTests
    Inherits SceneFixture

    <Test>
    Public Sub TheDialogShowsTheCountsThenClosesItself()
        Dim cDrill As New Drill
        cDrill.StartDrillElaborationToTShape(m_cScene.App.ActivePage.Shape)

        Dim cDialog As dlgDrillStatus = StatusDialog()
        ' One drilling element, the hinge part, made the two holes checked below.
        Assert.AreEqual("1", cDialog.lblDrillingElms.Text)
        Assert.AreEqual(Global.SolraVex.My.Resources.SN_DRILLCREATED, cDialog.lblDrillCount.Text)
        Assert.IsTrue(cDialog.lblHolesLabel.Visible)
        Assert.AreEqual("2", cDialog.lblHoles.Text)
        Assert.AreEqual(cDialog.ProgressBar.Maximum, cDialog.ProgressBar.Value)
        ' Once the run has ended, the cancel button reads Close.
        Assert.AreEqual(Global.SolraVex.My.Resources.SN_CLOSE, cDialog.btnCancel.Text)
        Assert.IsFalse(cDrill.PRODrillIsWorking)

        ' The dialog closes itself from the message loop, so the test pumps messages for up to 10
        ' seconds and waits for it to go.
        Dim dtEnd As Date = Now.AddSeconds(10)
        Do While StatusDialog() IsNot Nothing AndAlso Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Assert.IsNull(StatusDialog())
    End Sub

    <Test>
    Public Sub CancelStopsTheRunAndThenClosesTheDialog()
        ' The timer is due before the run starts, so the button is pressed at the run's first look
        ' at the message queue.
        Dim cTimer As New Timer With {.Interval = 1}
        ' The handler stops the timer first so that the click happens only once.
        AddHandler cTimer.Tick, Sub()
                                    cTimer.Stop()
                                    StatusDialog().btnCancel.PerformClick()
                                End Sub
        cTimer.Start()
        ' The sleep makes sure the 1 ms timer is already due when the run first processes
        ' messages.
        Threading.Thread.Sleep(10)
        Dim cDrill As New Drill
        Dim cEdge As HostShape = m_cScene.Side.AddCompound("Edge")
        cEdge.AddSolid("Strip", 2, 500, 700)

        cDrill.StartDrillElaborationToTShape(m_cScene.App.ActivePage.Shape)

        ' The cancelled run leaves no holes, and the edge it suppressed keeps its name.
        Assert.IsEmpty(m_cScene.AllHoles())
        Assert.AreEqual("Edge", cEdge.Name)
        Assert.IsFalse(cDrill.PRODrillIsWorking)
        Dim cDialog As dlgDrillStatus = StatusDialog()
        Assert.AreEqual(Global.SolraVex.My.Resources.SN_CLOSE, cDialog.btnCancel.Text)
        ' After a cancel, a second click closes the dialog.
        cDialog.btnCancel.PerformClick()
        Assert.IsNull(StatusDialog())
    End Sub

    <Test>
    Public Sub AnAcisPartShowsTheWarning()
        ' Setting the side's kernel to ACIS is what makes the warning label appear.
        m_cScene.Side.KernelType = EyeShapeKernelTypes.triACIS

        Call New Drill().StartDrillElaborationToTShape(m_cScene.App.ActivePage.Shape)

        Dim cDialog As dlgDrillStatus = StatusDialog()
        Assert.IsTrue(cDialog.lblAcisPart.Visible)
        Assert.AreEqual(Global.SolraVex.My.Resources.SN_ACISPARTFOUND, cDialog.ErrorProvider.GetError(cDialog.lblAcisPart))
        cDialog.Close()
    End Sub

End Class
