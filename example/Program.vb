' The host's part and no more: builds a small scene in the host stand-in (stubs/), creates Drill,
' calls the entry point that the first argument names, pumps window messages until the status
' dialog is gone (as the host's message loop would) and prints what the job produced.
Imports IronCADCOMInterop
Imports SolraVex

Module Program

    Sub Main(ByVal args As String())
        Dim cScene As New ExampleScene
        cScene.App.MainWindow.Show()
        Dim cDrill As New Drill
        Dim cRoot As HostShape = cScene.App.ActivePage.Shape

        ' Any first argument not matched below does nothing to the scene here, and then falls
        ' through to the pumping and hole printing at the end.
        Select Case args(0)
            Case "drill"
                cDrill.StartDrillElaborationToTShape(cRoot)
            Case "drill-assembly"
                cDrill.StartDrillElaborationToTShape(cScene.Cabinet)
            Case "drill-part"
                cDrill.StartDrillElaborationToTShape(cScene.Side)
            Case "apply-drill-holes"
                cDrill.ApplyDrillHoles(cScene.HingePart, {cScene.Side, Nothing, cScene.DoorPanel})
            Case "apply-drills"
                Console.WriteLine("ApplyDrills returned " & cDrill.ApplyDrills(cScene.Side, cScene.HingePart, ""))
            ' Both remove commands first drill the whole page and wait for its dialog, so there
            ' are holes to remove. The list printed before the marker and the one printed at the
            ' end after pumping show what removal took away.
            Case "remove-holes", "remove-holes-of"
                cDrill.StartDrillElaborationToTShape(cRoot)
                PumpUntilDialogGone()
                PrintHoles(cScene)
                Console.WriteLine("-- removing --")
                If args(0) = "remove-holes" Then
                    cDrill.RemoveDrillHoles(cRoot)
                Else
                    cDrill.RemoveDrillHolesCreatedByTShape(cScene.HingePart)
                End If
            Case "dragdrop-drill", "dragdrop-remove"
                ' "licence" puts a licence file where the add-in looks for it; the verifier checks it.
                Dim strLicence As String = Utils.GetAppFolder() & "/JalsarioEng.lic"
                ' The second argument is optional. Without "licence", any existing file is
                ' deleted, so the verifier finds none; File.Delete does not throw when the file is
                ' already absent.
                If args.Length > 1 AndAlso args(1) = "licence" Then
                    IO.File.WriteAllText(strLicence, "licence file of this machine")
                Else
                    IO.File.Delete(strLicence)
                End If
                If args(0) = "dragdrop-drill" Then
                    cDrill.OnDragDropStartDrillElaboration(New HostDragDropHook(cScene.App.ActivePage))
                Else
                    cDrill.OnDragDropRemoveDrillHoles(New HostDragDropHook(cScene.App.ActivePage))
                End If
            Case "units"
                PrintUnits(args, cScene.App.Doc)
                ' Returns early, so only the conversions are printed, with no pumping or hole
                ' listing.
                Return
        End Select

        PumpUntilDialogGone()
        PrintHoles(cScene)
        ' Only "drill", "drill-assembly" and "drill-part" print the count. "dragdrop-drill" starts
        ' with "dragdrop" and does not.
        If args(0).StartsWith("drill") Then Console.WriteLine("NumHoles: " & cDrill.NumHoles)
    End Sub

    Private Sub PrintHoles(ByVal cScene As ExampleScene)
        Dim cHoles As List(Of String) = cScene.AllHoles()
        ' An empty list prints "no holes", and ForEach then writes nothing more.
        If cHoles.Count = 0 Then Console.WriteLine("no holes")
        cHoles.ForEach(AddressOf Console.WriteLine)
    End Sub

    Private Sub PumpUntilDialogGone()
        ' OpenForms is looked up by form Name. If no such dialog was ever opened, the loop does
        ' not run at all. DoEvents lets the job's handlers run on this thread, and the short sleep
        ' keeps the wait from spinning.
        Do While Application.OpenForms("dlgDrillStatus") IsNot Nothing
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ' units <mm|cm|m|in|ft|yd> <g|kg|oz|lb> <deg|rad> <value>
    Private Sub PrintUnits(ByVal args As String(), ByVal cDoc As HostDoc)
        ' Each unit is its 1-based position in the list, so "in" (index 3) gives 4. A word not in
        ' the list gives IndexOf -1, hence 0.
        cDoc.LengthUnit = Array.IndexOf({"mm", "cm", "m", "in", "ft", "yd"}, args(1)) + 1
        cDoc.MassUnit = Array.IndexOf({"g", "kg", "oz", "lb"}, args(2)) + 1
        cDoc.AngleUnit = Array.IndexOf({"deg", "rad"}, args(3)) + 1
        ' InvariantCulture makes "2.5" parse the same under any machine locale.
        Dim dValue As Double = Double.Parse(args(4), Globalization.CultureInfo.InvariantCulture)
        Dim cUnits As New IPROUnits(cDoc)
        Console.WriteLine(dValue & " in = " & cUnits.ConvertUnits(Nothing, dValue, IPROUnits.ICUnit.UNIT_INCHES, IPROUnits.ICUnit.UNIT_PAGEUNITS) & " page units")
        Console.WriteLine(dValue & " rad = " & cUnits.ConvertUnits(Nothing, dValue, IPROUnits.ICUnit.UNIT_RADIANS, IPROUnits.ICUnit.UNIT_PAGEANGLEUNITS) & " page angle units")
        Console.WriteLine(dValue & " kg = " & cUnits.ConvertWeightToSceneUnits(Nothing, dValue) & " " & cUnits.GetCurrentWeightUnit(Nothing))
        Console.WriteLine(dValue & " m² = " & cUnits.ConvertAreaToSceneUnits(Nothing, dValue) & " in the scene's square units")
        Console.WriteLine(dValue & " m³ = " & cUnits.ConvertVolumeToSceneUnits(Nothing, dValue) & " " & cUnits.GetCurrentVolumeUnit(Nothing))
    End Sub

End Module
