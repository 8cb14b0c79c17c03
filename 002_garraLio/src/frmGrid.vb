''' <summary>
''' Presents one of three engine tables (fuel injector time, ignition advance or target lambda/AFR)
''' as an editable grid; the constructor's type flag fixes which one through arrayIndex and
''' WindowNumber. Each edit path (typing into a cell, ModifyGrid for add and multiply, Smooth and
''' paste) takes an undo snapshot of the raw bytes. It then passes each new value through the
''' table's byte conversion and back, stores both forms in the shared arrayData and shows the
''' converted value in the cell. Finally it sends the changed rectangle through frmEthernet and
''' redraws the matching 3D plot if that plot is open. FindMaxMinSelectedRegion fills the rectangle
''' bounds, which live in fields shared by these routines, so it must run before they read them.
''' updateCursor moves the red four-cell highlight to the live lookup block and recomputes the blue
''' cross and staged-fuel border that Grid_Paint draws, while SetupWindow must run before layout or
''' the enable checkbox take effect, because both wait on gridSetupFlag.
''' </summary>
Public Class frmGrid
#Region "Setup and close procedures"
    ''' <summary>
    ''' False until SetupWindow has filled and sized the grid. GridMove and the enable checkbox
    ''' handler return at once while it is False, so setting Checked during setup does not send a
    ''' setup block to the unit.
    ''' </summary>
    Private gridSetupFlag As Boolean
    ''' <summary>
    ''' The three values arrayIndex can take; each Select Case in the class branches on them.
    ''' </summary>
    Private Const FUEL_ARRAY_INDEX As Integer = 1
    Private Const IGNITION_ARRAY_INDEX As Integer = 2
    Private Const DESIRED_LAMBDA_INDEX As Integer = 3
    ''' <summary>
    ''' Set once in New from type flags 1, 2 and 3; any other flag leaves it 0, and then every
    ''' Select Case below falls to its Case Else debug print.
    ''' </summary>
    Private arrayIndex As Integer ' = 1(fuel) or 2(ignition), 3(desired lambda)
    ''' <summary>
    ''' Slot in saveWindow for the saved position, size and state, and the value Grid_Enter compares
    ''' with windowWithFocus. New picks 1, 2 or 19, the same numbers frmGrid_Activated writes into
    ''' windowWithFocus, so the comparison tells whether this window already holds focus.
    ''' </summary>
    Private WindowNumber As Integer

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it; it is created here rather than
    ''' by the designer, which is why New adds it to Controls.
    ''' </summary>
    Public WithEvents Grid As New MyDataGridView

#End Region

#Region "variables"
    Private editLeaveCellFlag As Boolean
    Private editCellFlag As Boolean
    ''' <summary>
    ''' These four inclusive bounds are written by FindMaxMinSelectedRegion and read by the editing
    ''' routines that call it, so they always describe the last rectangle it computed.
    ''' </summary>
    Private selectedRowMax As Integer   'selected cell with the maximum row value for a data change
    Private selectedRowMin As Integer   'selected cell with the minimum row value for a data change
    Private selectedColMax As Integer   'selected cell with the maximum column value for a data change
    Private selectedColMin As Integer   'selected cell with the minimum column value for a data change

    ''' <summary>
    ''' The lookup block currently painted red. updateCursor compares the live indices against it to
    ''' decide whether to repaint, and uses it to restore the old four cells before overwriting it.
    ''' </summary>
    Private cursorCurrent As New cursorDataType
    ''' <summary>
    ''' Pixel centre of the blue cross, in grid coordinates, drawn with PenB2 by Grid_Paint;
    ''' updateCursorDot sets it to -10 to put the whole cross outside the drawn area.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Private PenB2 As New Pen(Color.Blue, 2)

    ''' <summary>
    ''' Staged-fuel border geometry, computed in updateCursorDot and drawn in Grid_Paint. X(0) and
    ''' X(1) bound the horizontal line at height Y(0); the vertical line runs at X(1) from Y(0) down
    ''' to Y(1). The two Draw flags drop either line when the staged index sits at the table edge.
    ''' </summary>
    Private drawStagedBordersFlag As Boolean
    Private stagedBorderX(0 To 1) As Single
    Private stagedBorderY(0 To 1) As Single
    Private stagedBorderDrawRpmLine As Boolean
    Private stagedBorderDrawLoadLine As Boolean

    Private PenBlack2 As New Pen(Color.Black, 2)
    ''' <summary>
    ''' Makes the next updateCursor repaint the red block even when the lookup indices have not
    ''' moved; set after activation, cell edits and undo, because those recolour or reload cells.
    ''' </summary>
    Private forceCursorUpdateFlag As Boolean
    ''' <summary>
    ''' Marks, indexed (rpm, load), of cells the live lookup block has left while tracing was
    ''' checked. getGridColor shows marked cells in the tracer colour, and TracerButton_Click clears
    ''' them.
    ''' </summary>
    Private tracerArray(0 To 26, 0 To 26) As Boolean
#End Region

#Region "Init Forms"

    ''' <summary>
    ''' Shows or hides grid columns and rows by engineData.smallTableFlag. With flag 0, bUpperlimit
    ''' is True and every column and row stays visible. With any other flag, columns above
    ''' SMALL_TABLE_LOAD_INDEX_MAX are hidden, and rows from the top through
    ''' SMALL_TABLE_RPM_INDEX_MAX are hidden, leaving the leftmost columns and the lower rows.
    ''' </summary>
    Private Sub setupSmallTables()
        Dim bUpperlimit As Boolean = False
        Dim cUpperlimit As Integer
        Dim rUpperLimit As Integer

        If engineData.smallTableFlag = 0 Then
            bUpperlimit = True
            cUpperlimit = UBound(arrayData.loadArray)
            rUpperLimit = UBound(arrayData.rpmArray)
        Else
            cUpperlimit = SMALL_TABLE_LOAD_INDEX_MAX
            rUpperLimit = SMALL_TABLE_RPM_INDEX_MAX
        End If

        For c = 0 To CInt(Me.Grid.ColumnCount - 1)
            If c <= SMALL_TABLE_LOAD_INDEX_MAX Then
                Grid.Columns(c).Visible = True
            Else
                Grid.Columns(c).Visible = bUpperlimit
            End If

        Next c


        For r = 0 To CInt(Me.Grid.RowCount - 1)
            If r <= SMALL_TABLE_RPM_INDEX_MAX Then
                Grid.Rows(r).Visible = bUpperlimit
            Else
                Grid.Rows(r).Visible = True
            End If
        Next r
    End Sub


    ''' <summary>
    ''' Makes this window the target of the main toolbar. It records the window number in
    ''' windowWithFocus and passes the array index to frmMain's marker and add/multiply/smooth
    ''' setup. It then refreshes the enable checkbox, paints the red block at the live indices,
    ''' refreshes the context-menu captions and forces the next updateCursor to redraw.
    ''' </summary>
    Private Sub frmGrid_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                windowWithFocus = 1
                frmMain.SetupMarkers(FUEL_ARRAY_INDEX)
            Case IGNITION_ARRAY_INDEX
                windowWithFocus = 2
                frmMain.SetupMarkers(IGNITION_ARRAY_INDEX)
            Case DESIRED_LAMBDA_INDEX
                windowWithFocus = 19
                frmMain.SetupMarkers(DESIRED_LAMBDA_INDEX)
            Case Else
                Debug.Print("Error 13")
        End Select


        frmMain.SetupAddMultSmooth(arrayIndex)
        editCellFlag = False

        UpdateEnable()

        ' Fuel reads its own lookup indices, while ignition and lambda share the general ones.
        ' updateCursor and FindMaxMinSelectedRegion make the same split, and all three must agree
        ' or the red block and the red-block edits would cover different cells.
        If arrayIndex = FUEL_ARRAY_INDEX Then
            cursorCurrent.loadIndexLow = realTimeData.lookupLoad1Fuel
            cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2Fuel
            cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1Fuel
            cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2Fuel
        Else
            cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
            cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
            cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
            cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2
        End If
        HighlightGrid(cursorCurrent, False)

        setupGridMenuStrip()

        forceCursorUpdateFlag = True
    End Sub

    ' Mono raises no Activated on a click into an MDI child, so the grid's Enter stands in for it.
    ' A click back from the toolbar's factor boxes finds this window active already, and the
    ' factor typed there is kept.
    Private Sub Grid_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.Enter
        If windowWithFocus <> WindowNumber Then frmGrid_Activated(sender, e)
    End Sub

    ''' <summary>
    ''' Copies the two factor boxes from frmMain's toolbar into the menu captions, so each item
    ''' shows the amount it will apply; the space-padded prefixes line up because SetupWindow gives
    ''' these items a fixed-width Courier New font.
    ''' </summary>
    Sub setupGridMenuStrip()
        MenuItemAdd.Text = "Add Selected         " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSubtract.Text = "Subtract Selected    " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemDivide.Text = "Divide Selected      " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemMultiply.Text = "Multiply  Selected   " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartAdd.Text = "Add Red Block        " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartSubtract.Text = "Subtract Red Block   " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartDivide.Text = "Divide Red Block     " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartMultiply.Text = "Multiply Red Block   " & Trim(frmMain.ToolStripMultDivideText.Text)
    End Sub

    ''' <summary>
    ''' Hands the toolbar back: clears the selection, sets windowWithFocus to 0 and passes 0 to
    ''' frmMain. The 0 is also what lets Grid_Enter re-run frmGrid_Activated when the user clicks
    ''' back into the grid.
    ''' </summary>
    Private Sub frmGrid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Grid.ClearSelection()
        windowWithFocus = 0
        frmMain.SetupMarkers(0)
        frmMain.SetupAddMultSmooth(0)
    End Sub

    ''' <summary>
    ''' Only a close by the user clears the saved open flag; other close reasons leave it as it was,
    ''' while the window state is stored in every case. With overrideDisposeFlag set, the close is
    ''' cancelled and the form is only hidden, so this instance, its grid and its fields survive for
    ''' reuse.
    ''' </summary>
    Private Sub frmGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then saveWindow(WindowNumber).open = False

        saveWindow(WindowNumber).windowState = Me.WindowState

        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
#End Region

#Region "Grid modifications from toolstrip buttons"
    ''' <summary>
    ''' Applies value * mult + add to each cell of the rectangle from FindMaxMinSelectedRegion,
    ''' reading the current cell text. For example, add 0.5 and mult 1 on a cell showing 4.20 gives
    ''' 4.70, which AdjustArray then turns into the nearest value the stored byte can hold. Only the
    ''' changed rectangle is then sent to the unit, and the matching 3D plot is redrawn.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        Dim col As Integer, row As Integer, success As Boolean, value As Single

        ' With no selection and no red-block request, there is nothing to change; returning here,
        ' before undoSave, keeps an unchanged copy out of the undo ring.
        If Not FindMaxMinSelectedRegion() Then Return

        undoSave()

        For row = selectedRowMin To selectedRowMax
            For col = selectedColMin To selectedColMax
                ' The cell holds formatted text written by AdjustArray, so the multiply relies on
                ' the implicit string-to-Single conversion, which throws if the text is not
                ' numeric.
                value = Grid.Item(col, row).Value * mult + add
                AdjustArray(value, col, row)
            Next col
        Next row

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                ' Bounds go as rowMin, rowMax, colMin, colMax, the same order used by Smooth and
                ' Grid_CellEndEdit.
                success = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case IGNITION_ARRAY_INDEX
                success = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case DESIRED_LAMBDA_INDEX
                success = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 12")
        End Select

        Update3Dplots()
    End Sub

    ''' <summary>
    ''' Routes a requested value to the table's Adjust function, which stores the raw byte and its
    ''' calibrated value in arrayData, then writes the calibrated value back to the cell in that
    ''' table's format. The cell therefore shows what the unit will hold, not what was requested.
    ''' </summary>
    Public Sub AdjustArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer)
        '** converts value and calibrated array and grid cell value to resonable raw value **
        Dim myvalue As Single = value

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                myvalue = AdjustFuelArray(myvalue, col, row)
                Grid.Item(col, row).Value = myvalue.ToString(arrayData.fuel.format)
            Case IGNITION_ARRAY_INDEX
                myvalue = AdjustIgnitionArray(myvalue, col, row)
                Grid.Item(col, row).Value = myvalue.ToString(arrayData.ignition.format)
            Case DESIRED_LAMBDA_INDEX
                myvalue = AdjustDesiredLambdaArray(myvalue, col, row)
                Grid.Item(col, row).Value = myvalue.ToString(arrayData.desiredLambda.format)
            Case Else
                Debug.Print("Error 11")
        End Select
    End Sub

    ''' <summary>
    ''' Linear interpolation over the rectangle. A single row is ramped between its end cells, and a
    ''' single column likewise. A larger rectangle first ramps its top and bottom rows, then ramps
    ''' each column between those new ends, giving a bilinear fill from the four corners. Example,
    ''' 3x3 with corners 2, 4 on top and 6, 8 at the bottom: the top row becomes 2, 3, 4, the bottom
    ''' row 6, 7, 8 and the middle row 4, 5, 6.
    ''' </summary>
    Public Sub Smooth()
        Dim success As Boolean
        If FindMaxMinSelectedRegion() Then
            undoSave()

            If selectedRowMax = selectedRowMin Then
                SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
            ElseIf selectedColMax = selectedColMin Then
                SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
            Else
                SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ' With only two rows there is no interior row to fill, and both rows were already
                ' ramped above.
                If selectedRowMin + 1 < selectedRowMax Then
                    For col As Integer = selectedColMin To selectedColMax
                        SmoothCol(col, selectedRowMin, selectedRowMax)
                    Next
                End If
            End If

            ' The whole rectangle is sent, corners included, since the corners also pass through
            ' AdjustArray and may have been rounded.
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    success = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    success = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    success = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select

            Update3Dplots()
        End If
    End Sub

    ''' <summary>
    ''' Reads both end cells from the grid, so it uses the displayed, already converted values,
    ''' including ends SmoothRow has just rewritten. The step is (max - min) / rows: ends 10 and 16
    ''' over rows 0 to 3 give a step of 2 and values 10, 12, 14, 16. The end cells are rewritten
    ''' too, each through AdjustArray.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim temp1 As Single, tempMax As Single, tempMin As Single, tempInc As Single, row As Integer, deltaRows As Integer

        deltaRows = rowMax - rowMin
        ' A single-row span has nothing to interpolate, and leaving here avoids dividing by zero.
        If deltaRows = 0 Then Exit Sub

        tempMax = Grid.Item(col, rowMax).Value
        tempMin = Grid.Item(col, rowMin).Value
        tempInc = (tempMax - tempMin) / deltaRows

        For row = rowMin To rowMax
            temp1 = tempMin + tempInc * (row - rowMin)
            AdjustArray(temp1, col, row)
        Next
    End Sub

    ''' <summary>
    ''' The same ramp as SmoothCol, along a row: ends 1.0 and 2.0 over columns 4 to 8 give a step of
    ''' 0.25 and values 1.0, 1.25, 1.5, 1.75, 2.0 before conversion.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim temp1 As Single, tempMax As Single, tempMin As Single, tempInc As Single, col As Integer, deltaCol As Integer

        '#### smooth selected row ####
        deltaCol = colMax - colMin
        If deltaCol = 0 Then Exit Sub

        tempMax = Grid.Item(colMax, row).Value
        tempMin = Grid.Item(colMin, row).Value
        tempInc = (tempMax - tempMin) / deltaCol

        For col = colMin To colMax
            temp1 = tempMin + tempInc * (col - colMin)
            AdjustArray(temp1, col, row)
        Next col

    End Sub

    ''' <summary>
    ''' Converting to the stored byte and back moves the value to the one the byte decodes to, so
    ''' the cell, cal and raw agree. Both arrays are written at (col, row) here, and the returned
    ''' calibrated value is what callers display.
    ''' </summary>
    Private Function AdjustDesiredLambdaArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        '** converts value and calibrated array and grid cell value to resonable raw value **
        Dim myRaw As Byte, myCal As Single
        myRaw = LambdaByteToEcuUnits(value)
        myCal = EcuUnitsToLambdaByte(myRaw)
        arrayData.desiredLambda.raw(col, row) = myRaw
        arrayData.desiredLambda.cal(col, row) = myCal
        AdjustDesiredLambdaArray = myCal
    End Function

    ''' <summary>
    ''' Same round trip for injector time: FuelTimeToEcuUnits gives the byte, EcuUnitsToFuelTime the
    ''' value shown, and both land in arrayData.fuel at (col, row).
    ''' </summary>
    Private Function AdjustFuelArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        '** converts value and calibrated array and grid cell value to resonable raw value **
        Dim myRaw As Byte, myCal As Single
        myRaw = FuelTimeToEcuUnits(value)
        myCal = EcuUnitsToFuelTime(myRaw)
        arrayData.fuel.raw(col, row) = myRaw
        arrayData.fuel.cal(col, row) = myCal
        AdjustFuelArray = myCal
    End Function

    ''' <summary>
    ''' Same round trip for ignition angle, stored in arrayData.ignition at (col, row).
    ''' </summary>
    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        '** converts value and calibrated array and grid cell value to resonable raw value **
        Dim myRaw As Byte, myCal As Single
        myRaw = IgnitionAngleToEcuUnits(value)
        myCal = EcuUnitsToIgnitionAngle(myRaw)
        arrayData.ignition.raw(col, row) = myRaw
        arrayData.ignition.cal(col, row) = myCal
        AdjustIgnitionArray = myCal
    End Function

    ''' <summary>
    ''' Redraws only the 3D window for this table, and only while it is visible. Callers invoke it
    ''' after arrayData has been updated, so DrawSurface works from the new values before Refresh
    ''' repaints.
    ''' </summary>
    Public Sub Update3Dplots()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If frm3DFuelPlot.Visible = True Then 'update 3D plot if open
                    frm3DFuelPlot.DrawSurface()
                    frm3DFuelPlot.Refresh()
                End If
            Case IGNITION_ARRAY_INDEX
                If frm3DIgnitionPlot.Visible = True Then 'update 3D plot if open
                    frm3DIgnitionPlot.DrawSurface()
                    frm3DIgnitionPlot.Refresh()
                End If
            Case DESIRED_LAMBDA_INDEX
                If frm3DLambdaDesired.Visible = True Then 'update 3D plot if open
                    frm3DLambdaDesired.DrawSurface()
                    frm3DLambdaDesired.Refresh()
                End If
            Case Else
                Debug.Print("Error 15")
        End Select

    End Sub

#End Region

#Region "Init Form load"
    '########## New form or setup form to draw grids  ##############
    Public Sub New(ByVal typeFlag As Byte)
        Call Me.SetStyle(CType(0, ControlStyles), True)
        Call Me.UpdateStyles()

        Me.InitializeComponent()
        gridSetupFlag = False
        ' The type flag fixes the table, the saveWindow slot and the checkbox caption for the
        ' form's lifetime; nothing else in the class changes arrayIndex or WindowNumber.
        Select Case typeFlag
            Case 1
                arrayIndex = FUEL_ARRAY_INDEX
                WindowNumber = 1
                Me.DisableCheckBox.Text = "Enable Fuel"
            Case 2
                arrayIndex = IGNITION_ARRAY_INDEX
                WindowNumber = 2
                Me.DisableCheckBox.Text = "Enable Ignition"
            Case 3
                arrayIndex = DESIRED_LAMBDA_INDEX
                WindowNumber = 19
                Me.DisableCheckBox.Text = "Enable Closed Loop Lambda Control"
            Case Else
                Debug.Print("----- Unknown Grid -----")
        End Select

        ' Text-only clipboard copies hold just the cell values, tab-separated within a row and one
        ' line per row, which is the layout pasteFromClipboardToDataGridView splits on.
        Me.Controls.Add(Me.Grid)
        Me.Grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
    End Sub

    ''' <summary>
    ''' Restores saved geometry and state, sets fonts and shortcuts, builds one column per rpm point
    ''' and one row per load point, fills the cells, then enables layout. Bounds are applied only
    ''' while the window is Normal and before the saved WindowState is set, so a window saved
    ''' maximised keeps the saved bounds for when it is restored.
    ''' </summary>
    Public Sub SetupWindow()
        ' Cleared first so that the resize and checkbox events raised while controls change below
        ' do nothing until the grid is complete.
        gridSetupFlag = False
        Me.Visible = False
        saveWindow(WindowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then

            Me.Top = saveWindow(WindowNumber).top
            Me.Left = saveWindow(WindowNumber).left
            Me.Width = saveWindow(WindowNumber).width
            Me.Height = saveWindow(WindowNumber).height

        End If

        Me.WindowState = saveWindow(WindowNumber).windowState

        PictureBox1.Height = 77
        PictureBox1.Width = 77

        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        DisableCheckBox.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        TracerButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        TracerCheckBox.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        MenuItemAdd.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSubtract.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemMultiply.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemDivide.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmooth.Font = New Font("Courier New", fontSize8, FontStyle.Regular)

        MenuItemSmartAdd.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartSubtract.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartMultiply.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        MenuItemSmartDivide.Font = New Font("Courier New", fontSize8, FontStyle.Regular)

        menuItemCopy.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuItemPaste.Font = New Font("Courier New", fontSize8, FontStyle.Regular)
        menuUndo.Font = New Font("Courier New", fontSize8, FontStyle.Regular)

        MenuItemAdd.ShortcutKeys = Keys.Control Or Keys.Add  '  ToString = "Control +"
        MenuItemSubtract.ShortcutKeys = Keys.Control Or Keys.Subtract
        MenuItemMultiply.ShortcutKeys = Keys.Control Or Keys.Multiply
        MenuItemDivide.ShortcutKeys = Keys.Control Or Keys.Divide
        ' Ctrl with the numeric-keypad keys acts on the selection; Alt with the same keys acts on
        ' the red lookup block.
        MenuItemSmartAdd.ShortcutKeys = Keys.Alt Or Keys.Add
        MenuItemSmartSubtract.ShortcutKeys = Keys.Alt Or Keys.Subtract
        MenuItemSmartMultiply.ShortcutKeys = Keys.Alt Or Keys.Multiply
        MenuItemSmartDivide.ShortcutKeys = Keys.Alt Or Keys.Divide
        MenuItemSmooth.ShortcutKeys = Keys.Control Or Keys.H

        menuUndo.ShortcutKeys = Keys.Control Or Keys.Z

        ' These hidden items share the Click handlers of the visible add, subtract, multiply and
        ' divide items (see the Handles clauses), and carry the main-keyboard = , -, 8 and / keys
        ' as shortcuts.
        ToolStripMenuItem1.Visible = False
        ToolStripMenuItem2.Visible = False
        ToolStripMenuItem3.Visible = False
        ToolStripMenuItem4.Visible = False
        ToolStripMenuItem5.Visible = False
        ToolStripMenuItem6.Visible = False
        ToolStripMenuItem7.Visible = False
        ToolStripMenuItem8.Visible = False

        ToolStripMenuItem1.ShortcutKeys = Keys.Control Or Keys.Oemplus
        ToolStripMenuItem2.ShortcutKeys = Keys.Control Or Keys.OemMinus
        ToolStripMenuItem3.ShortcutKeys = Keys.Control Or Keys.D8
        ToolStripMenuItem4.ShortcutKeys = Keys.Control Or Keys.OemQuestion

        ToolStripMenuItem5.ShortcutKeys = Keys.Alt Or Keys.Oemplus
        ToolStripMenuItem6.ShortcutKeys = Keys.Alt Or Keys.OemMinus
        ToolStripMenuItem7.ShortcutKeys = Keys.Alt Or Keys.D8
        ToolStripMenuItem8.ShortcutKeys = Keys.Alt Or Keys.OemQuestion

        menuItemCopy.ShortcutKeys = Keys.Control Or Keys.C
        menuItemPaste.ShortcutKeys = Keys.Control Or Keys.V

        SetupLoadLabels()

        Grid.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Dim c As Integer

        With Grid
            ' rpmPoints is the last rpm index (updateLoadRpmLables fills labels 0 through
            ' rpmPoints), hence the +1 to get a column count.
            .ColumnCount = arrayData.rpmPoints + 1
            .RowCount = arrayData.loadPoints + 1

            For c = 0 To .ColumnCount - 1
                .Columns(c).Name = arrayData.rpmLabels(c)
                .Columns(c).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(c).DefaultCellStyle.Format = "F2"
            Next c

            ' A header click selects a whole column, while single cells and ranges can still be
            ' selected in the body.
            Grid.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect

            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' LoadData fills the cells and hides small-table rows and columns before GridMove
            ' sizes what is left.
            LoadData()

            PictureBox1.Visible = True

            Call UpdateEnable()
            ' GridMove returns early until this flag is True, so it is called right after setting
            ' it to lay out the finished grid.
            gridSetupFlag = True
            GridMove()
            .Visible = True
            Me.Visible = True
        End With
    End Sub

    ''' <summary>
    ''' Sets the caption, background and tracer checkbox for the table, then rebuilds every cal
    ''' value from its raw byte and writes it into the cell with the stored background colour. Since
    ''' cal is derived from raw here, undo only has to restore raw before calling it. The red block
    ''' and tracer colours are replaced by the base colours, which is why undo forces a cursor
    ''' repaint afterwards.
    ''' </summary>
    Public Sub LoadData()
        Dim c As Integer, r As Integer

        With Grid
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Me.BackColor = FuelFormsBackGroundColor
                    TracerCheckBox.Checked = FuelTracerEnable
                    If usingSecondaryTablesFlag = True Then
                        Me.Text = "Secondary - Fuel Table - Injector Open Time (ms)"
                    Else
                        Me.Text = "Primary - Fuel Table - Injector Open Time (ms)"
                    End If
                Case IGNITION_ARRAY_INDEX
                    TracerCheckBox.Checked = IgnitionTracerEnable
                    Me.BackColor = IgnitionFormsBackGroundColor
                    If usingSecondaryTablesFlag = True Then
                        Me.Text = "Secondary - Ignition Table - Degrees Before Top Dead Center"
                    Else
                        Me.Text = "Primary - Ignition Table - Degrees Before Top Dead Center"
                    End If
                Case DESIRED_LAMBDA_INDEX
                    TracerCheckBox.Checked = DesiredLambdaTracerEnable
                    Me.BackColor = FuelFormsBackGroundColor
                    If usingSecondaryTablesFlag = True Then
                        If engineData.lambdaDisplayType = 0 Then
                            Me.Text = "Secondary - Target Lambda Table"
                        Else
                            Me.Text = "Secondary - Target AFR Table"
                        End If
                    Else
                        If engineData.lambdaDisplayType = 0 Then
                            Me.Text = "Primary -Target Lambda Table"
                        Else
                            Me.Text = "Primary -Target AFR Table"
                        End If
                    End If
                Case Else
                    Debug.Print("Error 16")
            End Select

            ' Column-outer, row-inner; the arrays are indexed (col, row), matching
            ' Grid.Item(column, row).
            For c = 0 To CInt(Me.Grid.ColumnCount - 1)
                For r = 0 To CInt(Me.Grid.RowCount - 1)

                    Select Case arrayIndex
                        Case FUEL_ARRAY_INDEX
                            arrayData.fuel.cal(c, r) = EcuUnitsToFuelTime(arrayData.fuel.raw(c, r))
                            .Item(c, r).Value = arrayData.fuel.cal(c, r).ToString(arrayData.fuel.format)
                            .Item(c, r).Style.BackColor = arrayData.fuel.backgroundColor(c, r)
                        Case IGNITION_ARRAY_INDEX
                            arrayData.ignition.cal(c, r) = EcuUnitsToIgnitionAngle(arrayData.ignition.raw(c, r))
                            .Item(c, r).Value = arrayData.ignition.cal(c, r).ToString(arrayData.ignition.format)
                            .Item(c, r).Style.BackColor = arrayData.ignition.backgroundColor(c, r)
                        Case DESIRED_LAMBDA_INDEX
                            arrayData.desiredLambda.cal(c, r) = EcuUnitsToLambdaByte(arrayData.desiredLambda.raw(c, r))
                            .Item(c, r).Value = arrayData.desiredLambda.cal(c, r).ToString(arrayData.desiredLambda.format)
                            .Item(c, r).Style.BackColor = arrayData.desiredLambda.backgroundColor(c, r)
                        Case Else
                            Debug.Print("Error 17")
                    End Select

                    .Item(c, r).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(c, r).Style.Format = "F2"

                Next r
            Next c
        End With
        ' Runs last, so rows and columns follow smallTableFlag on every reload.
        setupSmallTables()
    End Sub

    ''' <summary>
    ''' Mirrors the table's enable byte into the checkbox: 0 unchecked, any other value checked.
    ''' Setting Checked can raise CheckedChanged, which sends the value to the unit unless
    ''' gridSetupFlag is False.
    ''' </summary>
    Public Sub UpdateEnable()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If engineData.fuelEnable = 0 Then
                    Me.DisableCheckBox.Checked = False
                Else
                    Me.DisableCheckBox.Checked = True
                End If

            Case IGNITION_ARRAY_INDEX
                If engineData.ignitionEnable = 0 Then
                    Me.DisableCheckBox.Checked = False
                Else
                    Me.DisableCheckBox.Checked = True
                End If

            Case DESIRED_LAMBDA_INDEX
                If engineData.lambdaEnable = 0 Then
                    Me.DisableCheckBox.Checked = False
                Else
                    Me.DisableCheckBox.Checked = True
                End If
            Case Else
                Debug.Print("Error 18")
        End Select
    End Sub

#End Region

#Region "Resize and Move"

    Private Sub frmGrid_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        GridMove()
    End Sub

    ''' <summary>
    ''' The rotated axis label is hidden while the user drags the border. At the end it is shown
    ''' again and the final bounds are stored, so intermediate sizes are never saved.
    ''' </summary>
    Private Sub frmGrid_ResizeBegin(sender As System.Object, e As System.EventArgs) Handles Me.ResizeBegin
        PictureBox1.Visible = False
    End Sub

    Private Sub frmGrid_ResizeEnd(sender As System.Object, e As System.EventArgs) Handles Me.ResizeEnd
        PictureBox1.Visible = True
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Lays out the top row of controls, the grid below it and the rotated load label centred
    ''' vertically on the grid's left. Column width is (grid width - 25) \ (columns + 1), where the
    ''' +1 gives the row header an equal share, with a floor of 42 px. Example: a grid 700 px wide
    ''' with 17 columns gives 675 \ 18 = 37, raised to 42.
    ''' </summary>
    Private Sub GridMove()
        Dim columnWidth As Integer, col As Integer
        If gridSetupFlag = False Then Exit Sub
        DisableCheckBox.Location = New Point(20, 2)

        TracerCheckBox.Location = New Point(DisableCheckBox.Right + 10, 2)
        TracerButton.Location = New Point(TracerCheckBox.Right + 10, 0)
        TracerButton.Height = DisableCheckBox.Height + 4
        TracerButton.AutoSize = False

        PictureBox1.Location = New Point(0, 20)

        If Grid.ColumnCount <> 0 Then
            Grid.Location = New Point(20, DisableCheckBox.Top + DisableCheckBox.Height + 3)
            Grid.Width = Me.ClientRectangle.Width - 22
            Grid.Height = Me.ClientRectangle.Height - 22
            Label1.Location = New Point(Me.Width / 2, 2)
            Label1.Text = "RPM"
            Label1.TextAlign = ContentAlignment.TopCenter
            PictureBox1.Location = New Point(3, Grid.Top + (Grid.Height / 2) - (PictureBox1.Height / 2))
            columnWidth = (Grid.Width - 25) \ (Grid.ColumnCount + 1)
            If columnWidth < 42 Then columnWidth = 42
            Grid.RowHeadersWidth = columnWidth
            For col = 0 To CInt(Grid.ColumnCount - 1)
                Grid.Columns(col).Width = columnWidth
            Next col
        End If
    End Sub

    ''' <summary>
    ''' Draws the load-axis name vertically. The box takes the text's height as its width and the
    ''' text's width as its height. The drawing origin is moved down by the text width and rotated
    ''' by -90 degrees, so the text reads bottom to top from the box's lower-left corner. The
    ''' caption depends on load type and pressure unit: MAP in psi or kPa, or TPS.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim LoadTypeString As String, sz As SizeF

        If engineData.loadType = 0 Then
            If engineData.systemPressureType = 0 Then
                LoadTypeString = "MAP (psi)"
            Else
                LoadTypeString = "MAP (kPa)"
            End If
        Else
            LoadTypeString = "TPS (%)"
        End If

        sz = e.Graphics.MeasureString(LoadTypeString, Label1.Font)
        PictureBox1.Width = sz.Height
        PictureBox1.Height = sz.Width

        e.Graphics.TranslateTransform(0, sz.Width)
        e.Graphics.RotateTransform(-90)
        Using textBrush As New SolidBrush(ForeColor)
            e.Graphics.DrawString(LoadTypeString, Label1.Font, textBrush, 0, 0)
        End Using

    End Sub

#End Region

#Region "HighLight tracing"
    ''' <summary>
    ''' With backGroundFlag False, paints the block's four cells red. With True, restores them
    ''' through getGridColor, first marking them in tracerArray when tracing is checked, so cells
    ''' are recorded as the cursor leaves them. Cells are addressed as (rpm index, load index),
    ''' which is (column, row). When the low and high indices are equal, the same cell is simply set
    ''' twice.
    ''' </summary>
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backGroundFlag As Boolean)
        Dim myColor As Color
        Me.SuspendLayout()

        If backGroundFlag Then
            If TracerCheckBox.Checked Then
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexHigh) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexHigh) = True
            End If

            myColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexLow)
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = myColor
            myColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexLow)
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = myColor
            myColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexHigh)
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = myColor
            myColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexHigh)
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = myColor
        Else
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = Color.Red
        End If
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' A tracer mark takes priority over the stored cell colour; an unknown table index yields
    ''' Aquamarine in both branches.
    ''' </summary>
    Public Function getGridColor(ByVal rpmIndex As Integer, ByVal loadIndex As Integer) As Color
        If tracerArray(rpmIndex, loadIndex) Then
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    getGridColor = FuelTracerColor
                Case IGNITION_ARRAY_INDEX
                    getGridColor = IgnitionTracerColor
                Case DESIRED_LAMBDA_INDEX
                    getGridColor = DesiredLambdaTracerColor
                Case Else
                    getGridColor = Color.Aquamarine
            End Select
        Else
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    getGridColor = arrayData.fuel.backgroundColor(rpmIndex, loadIndex)
                Case IGNITION_ARRAY_INDEX
                    getGridColor = arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                Case DESIRED_LAMBDA_INDEX
                    getGridColor = arrayData.desiredLambda.backgroundColor(rpmIndex, loadIndex)
                Case Else
                    getGridColor = Color.Aquamarine
            End Select
        End If
    End Function

    ''' <summary>
    ''' Takes the live lookup indices (the fuel-specific ones for the fuel table) and compares them
    ''' with cursorCurrent. When any index differs, or the force flag is set, it restores the old
    ''' four cells, stores the new indices and paints the new block red; restoring must come first,
    ''' while cursorCurrent still holds the old block. The cross and staged border are recomputed on
    ''' every call, because the position within a block moves with rpm and load even when the block
    ''' stays the same.
    ''' </summary>
    Public Sub updateCursor()
        Dim load1 As Byte, load2 As Byte, rpm1 As Byte, rpm2 As Byte
        Dim newLookup As Boolean

        If arrayIndex = FUEL_ARRAY_INDEX Then
            load1 = realTimeData.lookupLoad1Fuel
            load2 = realTimeData.lookupLoad2Fuel
            rpm1 = realTimeData.lookupRpm1Fuel
            rpm2 = realTimeData.lookupRpm2Fuel
        Else
            load1 = realTimeData.lookupLoad1
            load2 = realTimeData.lookupLoad2
            rpm1 = realTimeData.lookupRpm1
            rpm2 = realTimeData.lookupRpm2
        End If

        If cursorCurrent.loadIndexHigh = load2 And cursorCurrent.loadIndexLow = load1 _
          And cursorCurrent.rpmIndexHigh = rpm2 And cursorCurrent.rpmIndexLow = rpm1 Then
            newLookup = False
        Else
            newLookup = True
        End If

        If forceCursorUpdateFlag = True Then
            forceCursorUpdateFlag = False
            newLookup = True
        End If

        If newLookup = True Then
            HighlightGrid(cursorCurrent, True)

            cursorCurrent.loadIndexLow = load1
            cursorCurrent.loadIndexHigh = load2
            cursorCurrent.rpmIndexLow = rpm1
            cursorCurrent.rpmIndexHigh = rpm2

            HighlightGrid(cursorCurrent, False)

        End If

        updateCursorDot()

    End Sub

    ''' <summary>
    ''' Stores bounds only in Normal state, so the bounds of a maximised or minimised window never
    ''' replace the saved restore geometry.
    ''' </summary>
    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(WindowNumber).top = Me.Top
            saveWindow(WindowNumber).left = Me.Left
            saveWindow(WindowNumber).width = Me.Width
            saveWindow(WindowNumber).height = Me.Height
        End If
    End Sub

#End Region

#Region "Grid modifications (edit cell directly)"

    '###### change cell values on grid #######
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
        ' The edited cell turns white while in edit. The selection rectangle is captured now,
        ' because CellEndEdit fills that rectangle with the typed value, and the bounds must
        ' reflect what was selected when editing began.
        Grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        Call FindMaxMinSelectedRegion()
    End Sub

    ''' <summary>
    ''' Fills the rectangle captured at CellBeginEdit with the single typed value, converted cell by
    ''' cell through the table's Adjust function, then sends the rectangle to the unit. Example:
    ''' with 3x2 cells selected, typing 5 into one sets all six to 5 after conversion. undoSave sees
    ''' the pre-edit table, because only the cell text has changed so far and the raw arrays have
    ''' not.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim col As Integer, row As Integer, success As Boolean, value As Single, myColor As Color, adjustedValue As Single
        undoSave()

        ' Replaces the white edit colour with the cell's base or tracer colour.
        myColor = getGridColor(e.ColumnIndex, e.RowIndex)

        Grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                Try
                    value = Grid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    value = arrayData.fuel.cal(e.ColumnIndex, e.RowIndex)
                End Try

                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        adjustedValue = AdjustFuelArray(value, col, row)
                        Grid.Item(col, row).Value = adjustedValue.ToString(arrayData.fuel.format)
                    Next col
                Next row

                success = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)

            Case IGNITION_ARRAY_INDEX
                Try
                    value = Grid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    value = arrayData.ignition.cal(e.ColumnIndex, e.RowIndex)
                End Try

                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        adjustedValue = AdjustIgnitionArray(value, col, row)
                        Grid.Item(col, row).Value = adjustedValue.ToString(arrayData.ignition.format)
                    Next col
                Next row

                success = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)

            Case DESIRED_LAMBDA_INDEX
                Try
                    value = Grid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    value = arrayData.desiredLambda.cal(e.ColumnIndex, e.RowIndex)
                End Try

                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        adjustedValue = AdjustDesiredLambdaArray(value, col, row)
                        Grid.Item(col, row).Value = adjustedValue.ToString(arrayData.desiredLambda.format)
                    Next col
                Next row

                success = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)

            Case Else
                Debug.Print("Error 20")
        End Select
        Update3Dplots()
        ' The edited cell got its base colour back above, so the next updateCursor must repaint
        ' the red block even if the indices have not moved.
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Computes the bounding box of the selected cells, so a scattered selection covers everything
    ''' between its extremes. Example: cells (column 2, row 1) and (column 5, row 4) give rows 1 to
    ''' 4 and columns 2 to 5, sixteen cells. It returns False only when there is no red-block
    ''' request and nothing is selected, and in that case the bounds keep their previous values.
    ''' </summary>
    Private Function FindMaxMinSelectedRegion() As Boolean
        Dim row As Integer, col As Integer, cellCount As Integer

        ' This flag is set by the Smart menu handlers. The next call returns the live lookup block
        ' (the red cells) instead of the selection, then clears the flag so it applies once. The
        ' fuel window uses the fuel-specific lookup indices, as updateCursor does.
        If smartAddFlag Then
            If arrayIndex = FUEL_ARRAY_INDEX Then
                selectedRowMin = realTimeData.lookupLoad1Fuel
                selectedRowMax = realTimeData.lookupLoad2Fuel
                selectedColMin = realTimeData.lookupRpm1Fuel
                selectedColMax = realTimeData.lookupRpm2Fuel
            Else
                selectedRowMin = realTimeData.lookupLoad1
                selectedRowMax = realTimeData.lookupLoad2
                selectedColMin = realTimeData.lookupRpm1
                selectedColMax = realTimeData.lookupRpm2
            End If
            smartAddFlag = False
            FindMaxMinSelectedRegion = True
            Exit Function

        End If
        cellCount = Grid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount = 0 Then FindMaxMinSelectedRegion = False : Exit Function

        ' The first selected cell seeds all four bounds, and the loop widens them with the rest.
        selectedRowMax = Grid.SelectedCells.Item(0).RowIndex
        selectedRowMin = Grid.SelectedCells.Item(0).RowIndex
        selectedColMax = Grid.SelectedCells.Item(0).ColumnIndex
        selectedColMin = Grid.SelectedCells.Item(0).ColumnIndex
        FindMaxMinSelectedRegion = True


        If cellCount < 2 Then Exit Function

        For i As Integer = 1 To CInt(cellCount - 1)
            row = Grid.SelectedCells.Item(i).RowIndex
            col = Grid.SelectedCells.Item(i).ColumnIndex

            If selectedRowMax < row Then selectedRowMax = row
            If selectedRowMin > row Then selectedRowMin = row
            If selectedColMax < col Then selectedColMax = col
            If selectedColMin > col Then selectedColMin = col
        Next

    End Function

#End Region

#Region "Init check boxes and right click menues"

    ''' <summary>
    ''' Sets the stored background colour of each cell in the rectangle and shows it, then sends a
    ''' fixed range through frmEthernet.WriteExtraArray. The fuel, ignition and lambda tables use
    ''' adjoining ranges that do not overlap.
    ''' </summary>
    Public Sub updateMarker(ByVal myColor As Color)

        If FindMaxMinSelectedRegion() = False Then Exit Sub

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        arrayData.fuel.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = arrayData.fuel.backgroundColor(col, row)
                    Next
                Next
                frmEthernet.WriteExtraArray(0, 168)

            Case IGNITION_ARRAY_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        arrayData.ignition.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = arrayData.ignition.backgroundColor(col, row)
                    Next
                Next

                frmEthernet.WriteExtraArray(169, 337)
            Case DESIRED_LAMBDA_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        arrayData.desiredLambda.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = arrayData.desiredLambda.backgroundColor(col, row)
                    Next
                Next
                frmEthernet.WriteExtraArray(338, 506)
            Case Else
                Debug.Print("Error 21")
        End Select

    End Sub

    ''' <summary>
    ''' Writes 1 or 0 into the table's enable byte and sends it: fuel and ignition go in the setup
    ''' block, lambda through WriteLambda. It then refreshes the setup or lambda form if that form
    ''' is open, so it shows the same state. It does nothing during SetupWindow, when UpdateEnable
    ''' sets Checked from values already held.
    ''' </summary>
    Private Sub DisableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisableCheckBox.CheckedChanged
        Dim enableFlag As Byte
        If gridSetupFlag = False Then Exit Sub
        If DisableCheckBox.Checked Then
            enableFlag = 1
        Else
            enableFlag = 0
        End If

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                engineData.fuelEnable = enableFlag
                frmEthernet.WriteSetupBlock()
                If frmSetup.Visible Then frmSetup.setupFuelEnables()

            Case IGNITION_ARRAY_INDEX
                engineData.ignitionEnable = enableFlag
                frmEthernet.WriteSetupBlock()
                If frmSetup.Visible Then frmSetup.setupIgnitionEnables()
            Case DESIRED_LAMBDA_INDEX
                engineData.lambdaEnable = enableFlag
                frmEthernet.WriteLambda()
                If frmLambda.Visible Then frmLambda.updateValues()
            Case Else
                Debug.Print("Error 22")
        End Select


    End Sub

    ''' <summary>
    ''' Forwards to frmMain.AddMultiply with 1 for add; subtract, multiply and divide below pass 2,
    ''' 3 and 4.
    ''' </summary>
    Private Sub MenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click, ToolStripMenuItem1.Click
        frmMain.AddMultiply(1)
    End Sub

    Private Sub MenuItemSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSubtract.Click, ToolStripMenuItem2.Click
        frmMain.AddMultiply(2)
    End Sub

    Private Sub MenuItemMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemMultiply.Click, ToolStripMenuItem3.Click
        frmMain.AddMultiply(3)
    End Sub

    Private Sub MenuItemDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDivide.Click, ToolStripMenuItem4.Click
        frmMain.AddMultiply(4)
    End Sub

    Private Sub MenuItemSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmooth.Click
        frmMain.Smooth()
    End Sub

    ''' <summary>
    ''' Setting smartAddFlag first makes the next FindMaxMinSelectedRegion return the live lookup
    ''' block instead of the selection; that call clears the flag, so it applies to one operation
    ''' only.
    ''' </summary>
    Private Sub MenuItemSmartAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartAdd.Click, ToolStripMenuItem5.Click
        smartAddFlag = True
        frmMain.AddMultiply(1)
    End Sub

    Private Sub MenuItemSmartSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartSubtract.Click, ToolStripMenuItem6.Click
        smartAddFlag = True
        frmMain.AddMultiply(2)
    End Sub

    Private Sub MenuItemSmartMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartMultiply.Click, ToolStripMenuItem7.Click
        smartAddFlag = True
        frmMain.AddMultiply(3)
    End Sub

    Private Sub MenuItemSmartDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartDivide.Click, ToolStripMenuItem8.Click
        smartAddFlag = True
        frmMain.AddMultiply(4)
    End Sub

#End Region

#Region "pink Dot update procedures"
    ''' <summary>
    ''' Places the blue cross at the interpolated operating point. It starts from the centre of
    ''' column rpmIndexLow and of the row after loadIndexLow, then shifts right by the rpm fraction
    ''' between breakpoints and up by the load fraction. Example: rpm 2500 between breakpoints 2000
    ''' and 3000 with 40-px columns moves the cross 20 px, half a cell. Finally it computes the
    ''' staged border for the fuel table and refreshes the form.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim width As Single, height As Single, myCursor As New cursorDataType, Rectangle1 As Rectangle, arrayHeight As Single, loadHeight As Single
        Dim cursor1 As Single, cursor2 As Single, stagedLoadIndex As Integer, stagedRpmIndex As Integer

        ' The cross uses the general lookup indices for every table, including fuel.
        myCursor.loadIndexLow = realTimeData.lookupLoad1
        myCursor.loadIndexHigh = realTimeData.lookupLoad2
        myCursor.rpmIndexLow = realTimeData.lookupRpm1
        myCursor.rpmIndexHigh = realTimeData.lookupRpm2

        ' Column 2 and row 2 give the cell size used for all offsets; GridMove gives all columns
        ' the same width.
        width = Me.Grid.Columns(2).Width
        height = Me.Grid.Rows(2).Height

        ' find location of left,top corner of cell.  Move cursor dot to last row or col if at last cell
        cursorDotX = Me.Grid.RowHeadersWidth + width * (myCursor.rpmIndexLow + 1)
        cursorDotY = Me.Grid.ColumnHeadersHeight + height * (myCursor.loadIndexLow + 1)

        ' The reference cell is the next one diagonally when it exists, otherwise the low cell's
        ' own column or row at the right or bottom edge. The offsets (-3/2 or -1/2 width, -1/2 or
        ' +1/2 height) always land X on the centre of column rpmIndexLow and Y on the centre of
        ' the row after loadIndexLow.
        If myCursor.rpmIndexLow + 1 < Me.Grid.ColumnCount And myCursor.loadIndexLow + 1 < Me.Grid.RowCount Then
            Rectangle1 = Me.Grid.GetCellDisplayRectangle(myCursor.rpmIndexLow + 1, myCursor.loadIndexLow + 1, True)
            cursorDotX = Rectangle1.Left + Rectangle1.Width - 3 * width / 2
            cursorDotY = Rectangle1.Top + Rectangle1.Height - height / 2
        ElseIf myCursor.rpmIndexLow + 1 >= Me.Grid.ColumnCount And myCursor.loadIndexLow + 1 < Me.Grid.RowCount Then
            Rectangle1 = Me.Grid.GetCellDisplayRectangle(myCursor.rpmIndexLow, myCursor.loadIndexLow + 1, True)
            cursorDotX = Rectangle1.Left + Rectangle1.Width - 1 * width / 2
            cursorDotY = Rectangle1.Top + Rectangle1.Height - height / 2
        ElseIf myCursor.rpmIndexLow + 1 < Me.Grid.ColumnCount And myCursor.loadIndexLow + 1 >= Me.Grid.RowCount Then
            Rectangle1 = Me.Grid.GetCellDisplayRectangle(myCursor.rpmIndexLow + 1, myCursor.loadIndexLow, True)
            cursorDotX = Rectangle1.Left + Rectangle1.Width - 3 * width / 2
            cursorDotY = Rectangle1.Top + Rectangle1.Height + height / 2
        Else
            Rectangle1 = Me.Grid.GetCellDisplayRectangle(myCursor.rpmIndexLow, myCursor.loadIndexLow, True)
            cursorDotX = Rectangle1.Left + Rectangle1.Width - 1 * width / 2
            cursorDotY = Rectangle1.Top + Rectangle1.Height + height / 2
        End If

        cursor1 = realTimeData.rpm.cal
        cursor2 = arrayData.rpmArray(myCursor.rpmIndexLow)
        arrayHeight = arrayData.rpmArray(myCursor.rpmIndexHigh)

        ' Equal breakpoints give no rpm offset and avoid dividing by zero.
        If cursor2 = arrayHeight Then
            loadHeight = 0
        Else
            loadHeight = (cursor1 - cursor2) / (arrayHeight - cursor2) * width
            ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not on screen;
            ' the X check further down then hides the cross anyway.
            If Rectangle1.X = 0 Then loadHeight = (-cursorDotX) + 5
        End If
        cursorDotX = cursorDotX + loadHeight
        ' find location of left,top corner of cell.  Move cursor dot to last row or col if at last cell
        If engineData.loadType = 0 Then
            ' Live load is scaled by 100 for MAP or 10 for TPS before being compared with
            ' loadArray breakpoints.
            cursor1 = realTimeData.map.cal * 100
        Else
            cursor1 = realTimeData.tps.cal * 10
        End If

        ' Rows run in reverse order of loadArray: row r holds loadArray(UBound - r), so with an
        ' upper bound of 16, row 3 reads loadArray(13).
        cursor2 = arrayData.loadArray(UBound(arrayData.loadArray) - myCursor.loadIndexLow) 'laodhigh
        arrayHeight = arrayData.loadArray(UBound(arrayData.loadArray) - myCursor.loadIndexHigh) ' loadlow

        ' Equal load breakpoints move the cross a full row up, onto the centre of row
        ' loadIndexLow.
        If arrayHeight = cursor2 Then
            loadHeight = -height
        Else
            ' Example: breakpoint 60 at the low row and 40 at the high row, with load 55: -(55 -
            ' 40) / (60 - 40) = -0.75, so the cross rises three quarters of a row toward the low
            ' row.
            loadHeight = -(cursor1 - arrayHeight) / (cursor2 - arrayHeight) * height
        End If

        cursorDotY = cursorDotY + loadHeight
        ' A reference rectangle near the origin, including the empty one for an off-screen cell,
        ' puts the cross at -10, and its 5-px arms then end outside the drawn area.
        If Rectangle1.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = Me.cursorDotX
        End If

        If Rectangle1.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = Me.cursorDotY
        End If

        ' The staged border is an L shape: a horizontal line under the staged load row, running to
        ' the right edge of the staged rpm column, then a vertical line from there to the bottom
        ' of the table. At the last rpm column the vertical line is dropped and the corner moves
        ' one cell right. At or past the last load index, the reference row becomes 0 and the
        ' horizontal line is dropped.
        If engineData.stagedEnable > 0 And arrayIndex = FUEL_ARRAY_INDEX Then
            ' find which cell to draw selected cell with thick black lines

            If engineData.stagedRpmIndex >= UBound(arrayData.rpmArray) Then
                stagedRpmIndex = engineData.stagedRpmIndex
                stagedBorderDrawRpmLine = False
            Else
                stagedBorderDrawRpmLine = True
                stagedRpmIndex = engineData.stagedRpmIndex + 1
            End If

            If engineData.stagedLoadIndex >= UBound(arrayData.loadArray) Then
                stagedLoadIndex = 0
                stagedBorderDrawLoadLine = False
            Else
                stagedBorderDrawLoadLine = True
                stagedLoadIndex = engineData.stagedLoadIndex
            End If

            Rectangle1 = Grid.GetCellDisplayRectangle(stagedRpmIndex, stagedLoadIndex, True)

            ' An empty rectangle means the reference cell is scrolled out of view, so nothing is
            ' drawn.
            If Rectangle1.Height = 0 Or Rectangle1.Width = 0 Then
                drawStagedBordersFlag = False
            Else
                drawStagedBordersFlag = True
                stagedBorderX(0) = Me.Grid.Left - width
                stagedBorderY(0) = Rectangle1.Y + height
                stagedBorderX(1) = Rectangle1.X

                If stagedBorderDrawRpmLine = False Then stagedBorderX(1) = stagedBorderX(1) + width

                If stagedBorderDrawLoadLine = False Then stagedBorderY(0) = stagedBorderY(0) - height

                Rectangle1 = Grid.GetCellDisplayRectangle(stagedRpmIndex, UBound(arrayData.loadArray), True)

                ' When the last row is out of view, the vertical line runs to the grid's bottom
                ' edge instead.
                If Rectangle1.Height = 0 Or Rectangle1.Width = 0 Then
                    stagedBorderY(1) = Me.Grid.Bottom
                Else
                    stagedBorderY(1) = Rectangle1.Y + height
                End If

            End If

        End If


        ' Refresh repaints the form and its child controls, which raises Grid_Paint with the new
        ' cross and border positions.
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Paints over the grid's cells after the grid has drawn them, using only positions computed in
    ''' updateCursorDot. The 10-px blue cross appears only while ecuOnline is set. The staging
    ''' setting is checked again here, so turning staging off hides the lines at once; for tables
    ''' other than fuel, drawStagedBordersFlag is never set, so they draw none.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Grid.Paint

        If ecuOnline Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If

        If engineData.stagedEnable > 0 Then
            If drawStagedBordersFlag Then
                If stagedBorderDrawLoadLine Then
                    e.Graphics.DrawLine(PenBlack2, stagedBorderX(0), stagedBorderY(0), stagedBorderX(1), stagedBorderY(0))
                End If
                If stagedBorderDrawRpmLine Then
                    e.Graphics.DrawLine(PenBlack2, stagedBorderX(1), stagedBorderY(0), stagedBorderX(1), stagedBorderY(1))
                End If

            End If


        End If

    End Sub
#End Region

    Private Sub Grid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.SelectionChanged
    End Sub

    ''' <summary>
    ''' Rebuilds the rpm labels from rpmArray with rpmFormat, renames each column to its label, then
    ''' refreshes the load labels and repaints. The label loop runs to rpmPoints and the column loop
    ''' to ColumnCount - 1; the two match once SetupWindow has sized the grid.
    ''' </summary>
    Public Sub updateLoadRpmLables()
        For c = 0 To arrayData.rpmPoints
            arrayData.rpmLabels(c) = arrayData.rpmArray(c).ToString(arrayData.rpmFormat)
        Next

        For c = 0 To CInt(Me.Grid.ColumnCount - 1)
            Me.Grid.Columns(c).Name = arrayData.rpmLabels(c)
        Next

        SetupLoadLabels()
        Me.Refresh()


    End Sub

    ''' <summary>
    ''' Stores the checkbox in the table's shared setting, which LoadData reads back. Unchecking
    ''' stops new marks but keeps the existing ones until TracerButton_Click clears them.
    ''' </summary>
    Private Sub TracerCheckBox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles TracerCheckBox.CheckedChanged
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                FuelTracerEnable = TracerCheckBox.Checked
            Case IGNITION_ARRAY_INDEX
                IgnitionTracerEnable = TracerCheckBox.Checked
            Case DESIRED_LAMBDA_INDEX
                DesiredLambdaTracerEnable = TracerCheckBox.Checked
        End Select
    End Sub

    ''' <summary>
    ''' Clears each tracer mark and restores that cell's base colour, then repaints the current
    ''' lookup block red, since the loop may have recoloured those cells. The first tracerArray
    ''' index is the rpm column, so Grid.Item(row, col) here addresses (column, row). Marks are only
    ''' ever set at grid cells, so the fixed 27x27 bounds never reach a missing cell.
    ''' </summary>
    Private Sub TracerButton_Click(sender As Object, e As System.EventArgs) Handles TracerButton.Click
        Dim myColor As Color

        For row = 0 To UBound(tracerArray, 1)
            For col = 0 To UBound(tracerArray, 2)
                If tracerArray(row, col) = True Then
                    tracerArray(row, col) = False
                    myColor = getGridColor(row, col)
                    Grid.Item(row, col).Style.BackColor = myColor
                End If
            Next col
        Next row
        HighlightGrid(cursorCurrent, False)

    End Sub

    '****  copy and paste  ***
#Region "Cut & Paste"
    ''' <summary>
    ''' The copied text has no headers, so a copy from one grid can be pasted into another at any
    ''' selected cell.
    ''' </summary>
    Private Sub menuItemCut_Click(sender As System.Object, e As System.EventArgs) Handles menuItemCopy.Click
        Try
            If (Grid.GetCellCount(DataGridViewElementStates.Selected) > 0) Then
                ' Add the selection to the clipboard.
                Clipboard.SetDataObject(Grid.GetClipboardContent())
            End If
        Catch ex As Exception
            frmMain.myMsgBox("Copy error!" & vbCrLf & ex.Message, myMsgBoxType.Ok)
        End Try


    End Sub

    Private Sub menuItemPaste_Click(sender As System.Object, e As System.EventArgs) Handles menuItemPaste.Click
        Try
            pasteFromClipboardToDataGridView(Grid)
        Catch ex As Exception
            frmMain.myMsgBox("Paste errpr!" & vbCrLf & ex.Message, myMsgBoxType.Ok)
        End Try

    End Sub
    ''' <summary>
    ''' Pastes a block of text lines and tab-separated fields, starting at the top-left corner of
    ''' the current selection. Fields past the right edge and lines past the bottom are dropped, not
    ''' wrapped. Example: the text 1, tab, 2, new line, 3, tab, 4, pasted at column 5 row 2, fills
    ''' (5,2)=1, (6,2)=2, (5,3)=3 and (6,3)=4. Both CR and LF split lines and empty entries are
    ''' removed, so a CRLF pair is one break and blank lines vanish.
    ''' </summary>
    Public Sub pasteFromClipboardToDataGridView(dgv As MyDataGridView)
        ' Get the text of the Clipboard.
        Dim rows() As Char = New Char() {ControlChars.Cr, ControlChars.Lf}
        Dim columns() As Char = New Char() {ControlChars.Tab}

        Dim myClipboard As IDataObject
        myClipboard = Clipboard.GetDataObject()
        Dim myData As String
        myData = CStr(myClipboard.GetData(DataFormats.Text))
        Dim myGrids() As String = myData.Split(rows, StringSplitOptions.RemoveEmptyEntries)
        Dim myColumns() As String


        FindMaxMinSelectedRegion()

        Dim rowIndex As Integer = selectedRowMin
        Dim colIndex As Integer = selectedColMin
        ' Clearing the selection first means the loop selects exactly the pasted cells, and
        ' ModifyGrid then takes their bounding box as its rectangle.
        dgv.ClearSelection()

        Try
            For rowIteration = 0 To myGrids.Length - 1
                ' Split row on tab characters
                myColumns = myGrids(rowIteration).Split(columns)

                For colIteration = 0 To myColumns.Length - 1
                    If Not dgv.ColumnCount - 1 < colIndex + colIteration Then
                        If rowIndex + rowIteration < dgv.RowCount Then
                            ' The text converts to Single. A non-numeric field throws; the cells
                            ' before it are still stored and sent by ModifyGrid below.
                            dgv.Rows(rowIndex + rowIteration).Cells(colIndex + colIteration).Value = CSng(myColumns(colIteration))
                            dgv.Rows(rowIndex + rowIteration).Cells(colIndex + colIteration).Selected = True
                        End If
                    End If
                Next

            Next
        Finally
            ' This is an identity operation (x * 1 + 0). The pasted values are only in the grid
            ' cells, so the call takes an undo snapshot, stores them, sends the rectangle to the
            ' unit and refreshes the 3D plot.
            ModifyGrid(0, 1)
        End Try

    End Sub
#End Region

#Region "Undo"
    ''' <summary>
    ''' Copies the whole raw table into the slot at the counter, flags that slot valid and advances
    ''' the counter, wrapping to 0 past the last slot, so once the ring is full the oldest copy is
    ''' overwritten. Example: with slots 0 to 9 and the counter at 9, a save writes slot 9 and the
    ''' counter becomes 0. Fuel, ignition and lambda keep separate rings.
    ''' </summary>
    Private Sub undoSave()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                undoFuelArrayFlag(undoFuelArrayCounter) = True
                For row = 0 To UBound(arrayData.fuel.raw, 1)
                    For col = 0 To UBound(arrayData.fuel.raw, 2)
                        undoFuelArray(row, col, undoFuelArrayCounter) = arrayData.fuel.raw(row, col)
                    Next
                Next

                undoFuelArrayCounter = undoFuelArrayCounter + 1
                If undoFuelArrayCounter > UBound(undoFuelArrayFlag) Then undoFuelArrayCounter = 0

            Case IGNITION_ARRAY_INDEX
                undoIgnitionArrayFlag(undoIgnitionArrayCounter) = True
                For row = 0 To UBound(arrayData.ignition.raw, 1)
                    For col = 0 To UBound(arrayData.ignition.raw, 2)
                        undoIgnitionArray(row, col, undoIgnitionArrayCounter) = arrayData.ignition.raw(row, col)
                    Next
                Next
                undoIgnitionArrayCounter = undoIgnitionArrayCounter + 1
                If undoIgnitionArrayCounter > UBound(undoIgnitionArrayFlag) Then undoIgnitionArrayCounter = 0


            Case DESIRED_LAMBDA_INDEX
                undoLambdaArrayFlag(undoLambdaArrayCounter) = True
                For row = 0 To UBound(arrayData.desiredLambda.raw, 1)
                    For col = 0 To UBound(arrayData.desiredLambda.raw, 2)
                        undoLambdaArray(row, col, undoLambdaArrayCounter) = arrayData.desiredLambda.raw(row, col)
                    Next
                Next
                undoLambdaArrayCounter = undoLambdaArrayCounter + 1
                If undoLambdaArrayCounter > UBound(undoLambdaArrayFlag) Then undoLambdaArrayCounter = 0


        End Select
    End Sub

    ''' <summary>
    ''' Steps the counter back one slot, wrapping from 0 to the last slot, and restores that copy if
    ''' it is flagged, clearing the flag so each copy is used once. The counter then points at the
    ''' restored slot, so a new edit overwrites it. Example: saves in slots 3 and 4 leave the
    ''' counter at 5; undo restores slot 4, a second undo restores slot 3. The counter moves back
    ''' even when the slot is unflagged.
    ''' </summary>
    Private Sub undo()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If undoFuelArrayCounter = 0 Then
                    undoFuelArrayCounter = UBound(undoFuelArrayFlag)
                Else
                    undoFuelArrayCounter = undoFuelArrayCounter - 1
                End If
                If undoFuelArrayFlag(undoFuelArrayCounter) = True Then
                    undoFuelArrayFlag(undoFuelArrayCounter) = False
                    For row = 0 To UBound(arrayData.fuel.raw, 1)
                        For col = 0 To UBound(arrayData.fuel.raw, 2)
                            arrayData.fuel.raw(row, col) = undoFuelArray(row, col, undoFuelArrayCounter)
                        Next
                    Next
                    ' The whole table is sent because any cell may differ. LoadData then rebuilds
                    ' cal and the cells from the restored raw bytes, and the force flag repaints
                    ' the red block that LoadData overwrote.
                    frmEthernet.WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))
                    LoadData()
                    Update3Dplots()
                    forceCursorUpdateFlag = True
                End If


            Case IGNITION_ARRAY_INDEX
                If undoIgnitionArrayCounter = 0 Then
                    undoIgnitionArrayCounter = UBound(undoIgnitionArrayFlag)
                Else
                    undoIgnitionArrayCounter = undoIgnitionArrayCounter - 1
                End If
                If undoIgnitionArrayFlag(undoIgnitionArrayCounter) = True Then
                    undoIgnitionArrayFlag(undoIgnitionArrayCounter) = False
                    For row = 0 To UBound(arrayData.ignition.raw, 1)
                        For col = 0 To UBound(arrayData.ignition.raw, 2)
                            arrayData.ignition.raw(row, col) = undoIgnitionArray(row, col, undoIgnitionArrayCounter)
                        Next
                    Next
                    frmEthernet.WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), 0, UBound(arrayData.ignition.raw, 1))
                    LoadData()
                    Update3Dplots()
                    forceCursorUpdateFlag = True
                End If


            Case DESIRED_LAMBDA_INDEX
                If undoLambdaArrayCounter = 0 Then
                    undoLambdaArrayCounter = UBound(undoLambdaArrayFlag)
                Else
                    undoLambdaArrayCounter = undoLambdaArrayCounter - 1
                End If
                If undoLambdaArrayFlag(undoLambdaArrayCounter) = True Then
                    undoLambdaArrayFlag(undoLambdaArrayCounter) = False
                    For row = 0 To UBound(arrayData.desiredLambda.raw, 1)
                        For col = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            arrayData.desiredLambda.raw(row, col) = undoLambdaArray(row, col, undoLambdaArrayCounter)
                        Next
                    Next
                    frmEthernet.WriteDesiredLambdaArray(0, UBound(arrayData.desiredLambda.raw, 2), 0, UBound(arrayData.desiredLambda.raw, 1))
                    LoadData()
                    Update3Dplots()
                    forceCursorUpdateFlag = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+Z, set in SetupWindow.
    ''' </summary>
    Private Sub menuUndo_Click(sender As System.Object, e As System.EventArgs) Handles menuUndo.Click
        undo()
    End Sub
#End Region

End Class
