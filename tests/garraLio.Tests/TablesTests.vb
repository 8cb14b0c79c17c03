''' <summary>
''' The fuel, ignition and target lambda tables through frmMain and its windows, against the ECU
''' stand-in: toolbar maths on a selected block, the 3D plot that follows it, CSV export and import,
''' the long term factor window, and a window its menu opens coming up over the others (read from
''' the X server's stacking). Needs a display (Xvfb); a timer answers each message box
''' (Yes, or Direct when it asks how to search for the ECU) and keeps its text.
''' </summary>
<Collection("ecu")>
Public Class TablesTests
    Implements IDisposable

    Private ReadOnly ecu As EcuStandIn
    ''' <summary>
    ''' The one main form the fixture set up; its child windows and the arrayData tables keep their
    ''' state from one test to the next, so each test reads back or fills what it checks.
    ''' </summary>
    Private ReadOnly main As frmMain = garraLio.My.MyProject.Forms.frmMain
    ''' <summary>
    ''' A Windows Forms timer ticks on the UI thread, so it still fires while a modal message box
    ''' runs its own message loop and can answer it from there.
    ''' </summary>
    Private ReadOnly answer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Text of every message box the timer answered, for tests that check which message came up.
    ''' </summary>
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' One temporary file, overwritten by each export and read by the import that follows it.
    ''' </summary>
    Private ReadOnly csv As String = Path.Combine(Path.GetTempPath(), "garraLioTable.csv")

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
        AddHandler answer.Tick, Sub()
                                    ' ToList takes a copy first, because closing a form removes it
                                    ' from OpenForms during the loop.
                                    For Each f In Application.OpenForms.OfType(Of frmMsg)().ToList()
                                        messages.Add(f.myMessageString)
                                        ' A FindEcu box gets Direct and any other type gets Yes,
                                        ' so the direct search runs without a prompt.
                                        f.myMessageAnswer = If(f.myMessageType = myMsgBoxType.FindEcu, myMsgBoxAnswer.Direct, myMsgBoxAnswer.Yes)
                                        f.Close()
                                    Next
                                End Sub
        answer.Start()
        ' Shown once, so grids can take focus and windows have a place in the X stacking.
        If Not main.Visible Then main.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        answer.Stop()
    End Sub

    ''' <summary>
    ''' IntPtr.Zero as the name makes Xlib open the display named by the DISPLAY variable, such as
    ''' the Xvfb server.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
    Private Declare Function XQueryTree Lib "libX11.so.6" (ByVal display As IntPtr, ByVal window As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef count As Integer) As Integer

    ' The X windows from the screen's root down to the given one.
    Private Function Chain(ByVal display As IntPtr, ByVal window As IntPtr) As List(Of IntPtr)
        ' Built from the bottom up: each window goes in at the front, so the root ends first; for
        ' a form inside a frame that sits under the root, this gives root, frame, form.
        Dim result As New List(Of IntPtr)
        Dim root, parent, children As IntPtr, count As Integer
        Do
            result.Insert(0, window)
            XQueryTree(display, window, root, parent, children, count)
            window = parent
        Loop Until window = IntPtr.Zero
        Return result
    End Function

    ' True when a's window stands over b's on the screen: X lists siblings from the bottom up.
    Private Function StandsOver(ByVal a As Form, ByVal b As Form) As Boolean
        ' Lets pending show and activate messages run first, so the stacking read matches what the
        ' program asked for.
        Application.DoEvents()
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        Dim chainA = Chain(display, a.Handle), chainB = Chain(display, b.Handle)
        Dim i As Integer = 0
        ' Both chains begin at the same root, so i is at least 1 when this stops and chainA(i - 1)
        ' is the lowest window both share; neither form may be inside the other, or the loop would
        ' run past the shorter chain.
        While chainA(i) = chainB(i)
            i += 1
        End While
        Dim root, parent, children As IntPtr, count As Integer
        ' Children of the shared window come back in stacking order, lowest first.
        XQueryTree(display, chainA(i - 1), root, parent, children, count)
        Dim stack(count - 1) As IntPtr
        Runtime.InteropServices.Marshal.Copy(children, stack, 0, count)
        XCloseDisplay(display)
        ' A higher index means higher in the stack; with children listed as b's frame, then a's
        ' frame, a gets index 1 against 0 and stands over b.
        Return Array.IndexOf(stack, chainA(i)) > Array.IndexOf(stack, chainB(i))
    End Function

    ''' <summary>
    ''' The form drawn into a BMP byte array, so two drawings compare byte by byte with Assert.Equal
    ''' or NotEqual.
    ''' </summary>
    Private Function Picture(ByVal f As Form) As Byte()
        Using bmp As New Bitmap(f.Width, f.Height), ms As New MemoryStream()
            f.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
            bmp.Save(ms, Imaging.ImageFormat.Bmp)
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub MultiplyOnASelectedBlockChangesThoseCellsInTheEcuAndThe3dPlot()
        Assert.True(ecu.Connect())
        ' Cloned because the table is changed in place by the multiply.
        Dim before = CType(arrayData.fuel.raw.Clone(), UShort(,))
        main.frmFuelGrid.SetupWindow()
        main.Open3dFuelPlot()
        Dim plot = Picture(frm3DFuelPlot)
        Dim grid = main.frmFuelGrid.Grid
        Dim box = main.ToolStripMultDivideText
        grid.Focus()
        Assert.Equal(1, windowWithFocus)
        Assert.Equal(box.Width, box.TextBox.Width)
        box.Focus()
        box.Text = "1.5"
        grid.Focus()
        grid.ClearSelection()
        ' Only two corners are selected; the expected values below cover the whole block from
        ' column 2 to 4 and row 3 to 5, nine cells.
        grid.Item(2, 3).Selected = True
        grid.Item(4, 5).Selected = True
        main.AddMultiply(3)
        Assert.NotEqual(plot, Picture(frm3DFuelPlot))
        Dim after = CType(arrayData.fuel.raw.Clone(), UShort(,))
        For c = 0 To arrayData.rpmPoints
            For r = 0 To arrayData.loadPoints
                Dim expected = before(c, r)
                ' The cell's time is rounded to two decimals, as the grid shows it, before the
                ' factor: a cell at 2.00 becomes FuelTimeToEcuUnits(3.0).
                If c >= 2 And c <= 4 And r >= 3 And r <= 5 Then expected = FuelTimeToEcuUnits(CSng(EcuUnitsToFuelTime(before(c, r)).ToString("F2")) * 1.5F)
                Assert.Equal(expected, after(c, r))
            Next
        Next
        Array.Clear(arrayData.fuel.raw, 0, arrayData.fuel.raw.Length)
        Assert.True(frmEthernet.ReadFuelArray())
        Assert.Equal(after, arrayData.fuel.raw)
    End Sub

    <Fact>
    Public Sub APasteThatStopsAtAFieldThatIsNoNumberWritesTheCellsBeforeItAndUndoesAsOne()
        Assert.True(ecu.Connect())
        Dim before = CType(arrayData.fuel.raw.Clone(), UShort(,))
        main.frmFuelGrid.SetupWindow()
        main.frmFuelGrid.Grid.ClearSelection()
        main.frmFuelGrid.Grid.Item(2, 3).Selected = True
        ' A tab-separated row pasted from (2,3): 2.5 goes to column 2, 3.5 to column 3, and x
        ' stops the paste.
        Clipboard.SetText("2.5" & vbTab & "3.5" & vbTab & "x")
        main.frmFuelGrid.menuItemPaste.PerformClick()
        Array.Clear(arrayData.fuel.raw, 0, arrayData.fuel.raw.Length)
        Assert.True(frmEthernet.ReadFuelArray())
        Assert.Equal(FuelTimeToEcuUnits(2.5F), arrayData.fuel.raw(2, 3))
        Assert.Equal(FuelTimeToEcuUnits(3.5F), arrayData.fuel.raw(3, 3))
        ' A single undo is expected to restore both cells, so the whole table is compared with
        ' before.
        main.frmFuelGrid.menuUndo.PerformClick()
        Array.Clear(arrayData.fuel.raw, 0, arrayData.fuel.raw.Length)
        Assert.True(frmEthernet.ReadFuelArray())
        Assert.Equal(before, arrayData.fuel.raw)
    End Sub

    <Fact>
    Public Sub EnterOnAnEditedCellWritesItAndKeepsTheCell()
        Assert.True(ecu.Connect())
        main.frmIgnitionGrid.SetupWindow()
        Dim grid = main.frmIgnitionGrid.Grid
        grid.Focus()
        grid.ClearSelection()
        grid.CurrentCell = grid.Item(6, 7)
        grid.BeginEdit(True)
        grid.EditingControl.Text = "21.5"
        Press(grid, Keys.Enter)
        ' Enter commits the edit and leaves the current cell where it was.
        Assert.False(grid.IsCurrentCellInEditMode)
        Assert.Same(grid.Item(6, 7), grid.CurrentCell)
        Dim written = arrayData.ignition.raw(6, 7)
        arrayData.ignition.raw(6, 7) = 0
        Assert.True(frmEthernet.ReadIgnitionArray())
        Assert.Equal(written, arrayData.ignition.raw(6, 7))
        Assert.Equal("21.5", grid.Item(6, 7).Value)
    End Sub

    Friend Shared Sub Press(ByVal grid As DataGridView, ByVal key As Keys)
        ' ProcessDialogKey is protected, so reflection calls it to handle the key as the grid
        ' would, with no real keyboard input.
        GetType(DataGridView).GetMethod("ProcessDialogKey", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {key})
    End Sub

    ''' <summary>
    ''' The fuel table's grid (MyDataGridView) and the factor grid (MyOtherDataGridView) of a
    ''' compensation window, both open for editing.
    ''' </summary>
    Private Function EditableGrids(ByVal comp As frmCompA) As DataGridView()
        Assert.True(ecu.Connect())
        main.frmFuelGrid.SetupWindow()
        comp.SetupWindow()
        ' Controls are found by position: the fourth control is the check box that opens the
        ' factor grid for editing, and the first control's first child is that grid.
        CType(comp.Controls(3), CheckBox).Checked = True
        Return {main.frmFuelGrid.Grid, comp.Controls(0).Controls(0)}
    End Function

    <Fact>
    Public Sub AClickOnTheCurrentCellOfASelectedBlockEditsThatCellAlone()
        Dim comp As New frmCompA(1)
        For Each grid In EditableGrids(comp)
            grid.Focus()
            grid.CurrentCell = grid.Item(3, 2)
            grid.Item(2, 1).Selected = True
            Dim blockCell = grid.Item(2, 1).Value, clickedCell = grid.Item(3, 2).Value
            Dim bounds = grid.GetCellDisplayRectangle(3, 2, False)
            ' A left press 5 pixels inside the current cell (3,2) while (2,1) is selected too,
            ' sent straight to OnMouseDown.
            GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New MouseEventArgs(MouseButtons.Left, 1, bounds.X + 5, bounds.Y + 5, 0)})
            grid.EditingControl.Text = "3"
            Press(grid, Keys.Enter)
            Assert.NotEqual(clickedCell, grid.Item(3, 2).Value)
            Assert.Equal(blockCell, grid.Item(2, 1).Value)
        Next
        comp.Dispose()
    End Sub

    <Fact>
    Public Sub EscapeOnAnEditedCellGivesItsValueAndColourBackAndTheGridTakesKeysAgain()
        Dim comp As New frmCompA(1)
        For Each grid In EditableGrids(comp)
            grid.Focus()
            grid.CurrentCell = grid.Item(4, 3)
            ' The colour is saved too, since editing may recolour the cell.
            Dim value = grid.CurrentCell.Value, colour = grid.CurrentCell.Style.BackColor
            grid.BeginEdit(True)
            grid.EditingControl.Text = "2"
            Press(grid, Keys.Escape)
            Assert.False(grid.IsCurrentCellInEditMode)
            Assert.Equal(value, grid.CurrentCell.Value)
            Assert.Equal(colour, grid.CurrentCell.Style.BackColor)
            ' Focus stays on the grid, so its keys work after Escape.
            Assert.True(grid.Focused)
        Next
        comp.Dispose()
    End Sub

    <Fact>
    Public Sub TheStartPlacesTheMainWindowFromItsSlot()
        Assert.Equal(New Rectangle(saveWindow(0).left, saveWindow(0).top, saveWindow(0).width, saveWindow(0).height), main.Bounds)
        Assert.Equal(main.ClientSize.Width, main.ToolStrip3.Right)
    End Sub

    <Fact>
    Public Sub EachTableExportedAndImportedComesBackTheSame()
        ' Offline here, unlike the following test, where the import is expected to reach the ECU.
        frmGlobal.ecuOnline = False
        ' The arrays themselves, filled in place; t 1, 2 and 3 are the table numbers the export
        ' and import take for fuel, ignition and target lambda.
        Dim tables = {arrayData.fuel.raw, arrayData.ignition.raw, arrayData.desiredLambda.raw}
        For t = 1 To 3
            Dim table = tables(t - 1)
            For c = 0 To arrayData.rpmPoints
                For r = 0 To arrayData.loadPoints
                    ' A different pattern for each table, for example fuel at c 1, r 2 gives 20 +
                    ' 13 = 33; fuel stays within 20 to 219, ignition 40 to 119, lambda 70 to 129.
                    table(c, r) = CUShort(Choose(t, 20 + (7 * c + 3 * r) Mod 200, 40 + (c + 2 * r) Mod 80, 70 + (3 * c + r) Mod 60))
                Next
            Next
            Dim saved = CType(table.Clone(), UShort(,))
            main.ExportDataToCsvFile(csv, t)
            Array.Clear(table, 0, table.Length)
            main.ImportDataFromCsvFile(csv, t)
            Assert.Equal(saved, table)
        Next
    End Sub

    <Fact>
    Public Sub AnImportedTargetLambdaTableIsWrittenToTheEcu()
        Assert.True(ecu.Connect())
        For c = 0 To arrayData.rpmPoints
            arrayData.desiredLambda.raw(c, 2) = CUShort(85 + c)
        Next
        Dim saved = CType(arrayData.desiredLambda.raw.Clone(), UShort(,))
        main.ExportDataToCsvFile(csv, 3)
        ' This read overwrites memory with the unit's values, so only the import can bring back
        ' the saved row.
        Assert.True(frmEthernet.ReadDesiredLambdaArray())
        main.ImportDataFromCsvFile(csv, 3)
        Assert.True(frmGlobal.ecuOnline)
        Array.Clear(arrayData.desiredLambda.raw, 0, arrayData.desiredLambda.raw.Length)
        Assert.True(frmEthernet.ReadDesiredLambdaArray())
        Assert.Equal(saved, arrayData.desiredLambda.raw)
    End Sub

    <Fact>
    Public Sub AMalformedCsvGetsTheMessageAndLeavesTheTable()
        frmGlobal.ecuOnline = False
        Dim saved = CType(arrayData.ignition.raw.Clone(), UShort(,))
        File.WriteAllLines(csv, {"Ignition Table (deg)", "TPS Percent", ", , 500, 1000", ", 100.0, 10.0, 12.0"})
        messages.Clear()
        main.ImportDataFromCsvFile(csv, 2)
        Assert.Contains("File Error!", messages)
        Assert.Equal(saved, arrayData.ignition.raw)
        ' a fuel file refused for its rpm order leaves the injector time range the table is read on
        engineData.openTimeRangeType = 0
        main.ExportDataToCsvFile(csv, 1)
        Dim lines = File.ReadAllLines(csv)
        ' The second rpm heading becomes 9999, which is no longer below the rpm after it.
        lines(2) = lines(2).Replace(", " & arrayData.rpmArray(1) & ",", ", 9999,")
        lines(3) = lines(3).Substring(0, lines(3).LastIndexOf(",")) & ", 10.00"
        File.WriteAllLines(csv, lines)
        main.ImportDataFromCsvFile(csv, 1)
        Assert.Contains("Rpm values must be increasing!", messages)
        Assert.Equal(0, CInt(engineData.openTimeRangeType))
    End Sub

    <Fact>
    Public Sub LongTermFactorsAreFoldedIntoTheFuelTableAndReset()
        Assert.True(ecu.Connect())
        Dim fuel = CType(arrayData.fuel.raw.Clone(), UShort(,))
        Dim factors = CType(arrayData.lambdaCorrectionArray.Clone(), Short(,))
        ' At least one factor must be nonzero, or the fold would change nothing.
        Assert.Contains(factors.Cast(Of Short)(), Function(v) v <> 0)
        Dim window = garraLio.My.MyProject.Forms.frmLambdaArray
        window.SetupWindow()
        window.ApplyButton.PerformClick()
        For c = 0 To arrayData.rpmPoints
            For r = 0 To arrayData.loadPoints
                ' A factor of 25 gives (1000 + 50) / 10 / 100 = 1.05, so the fuel time grows by 5
                ' percent.
                Assert.Equal(FuelTimeToEcuUnits(CSng(EcuUnitsToFuelTime(fuel(c, r)) * ((1000.0 + factors(c, r) * 2.0) / 10) / 100)), CByte(arrayData.fuel.raw(c, r)))
                Assert.Equal(0S, arrayData.lambdaCorrectionArray(c, r))
            Next
        Next
        ' A reset factor shows as 100.0 in the window's grid.
        Assert.Equal("100.0", window.Grid.Item(0, 0).Value)
    End Sub

    <Fact>
    Public Sub AWindowOpenedFromItsMenuStandsOverTheOthers()
        Assert.True(ecu.Connect())
        main.MenuFuel.PerformClick()
        ' Opened, closed and opened again, so the check covers a window that comes back after a
        ' close.
        main.menuCFcomp.PerformClick()
        main.frmCompArray(1).Close()
        main.menuCFcomp.PerformClick()
        Assert.True(StandsOver(main.frmCompArray(1), main.frmFuelGrid))
        ' The PWM window opens over the fuel grid; the fuel menu must then bring the fuel grid
        ' back above it.
        main.menuPwm1.PerformClick()
        main.MenuFuel.PerformClick()
        Assert.True(StandsOver(main.frmFuelGrid, main.frmPwmArray(0)))
    End Sub
End Class
