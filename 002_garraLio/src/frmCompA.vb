''' <summary>
''' Shows and edits one of four temperature-compensation tables held in engineData.comp(myIndex).
''' Each table has a 4x8 grid of factors, a 4-row load axis on its left and an 8-column temperature
''' axis below it, plus a checkbox that switches the table on or off. The constructor picks the
''' table and window slot, and SetupWindow must then be called: its first call builds the controls,
''' and later calls only refresh captions and values. Cell edits and the Smooth command convert
''' display units to ECU units, clamp them, store them in engineData and send the table with
''' WriteCompA. The three grids share one selected-region box and a gridWithFocus marker, which the
''' focus and begin-edit handlers set and the end-edit and smooth steps read.
''' </summary>
Public Class frmCompA
    ''' <summary>
    ''' Slot in saveWindow where this form's open flag, position and window state are kept.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True until the controls are built. While True, SetupWindow builds instead of refreshing, and
    ''' compEnableCheckChanged ignores checkbox changes.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Table number from the constructor, also used to index engineData.comp. 0 and 1 are fuel
    ''' tables shown in percent; 2 and 3 are ignition tables shown in degrees.
    ''' </summary>
    Private myIndex As Integer
    ''' <summary>
    ''' Three group boxes: index 0 holds the factor grid, 1 the load axis and 2 the temperature
    ''' axis.
    ''' </summary>
    Private frame(2) As MyFrameBox

    ''' <summary>
    ''' Factor grid. Cell (col, row) shows comp.array(row, col), so rows follow the load axis and
    ''' columns follow the temperature axis.
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents loadGrid As MyOtherDataGridView
    Private WithEvents tempGrid As MyOtherDataGridView

    Private compEnable As CheckBox

    ''' <summary>
    ''' Bounding box of the last selection measured by one of the FindMaxMinSelectedRegion methods.
    ''' All three grids share it, so an edit or smooth uses whatever box was last measured.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Which grid last took focus, as one of the constants below. Smooth reads it to choose what to
    ''' smooth, and frmActivated resets it to NO_GRID.
    ''' </summary>
    Private gridWithFocus As Byte
    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const LOAD_GRID As Integer = 2
    Private Const TEMP_GRID As Integer = 3

    ''' <summary>
    ''' Number formats for the grids, set by updateFrame and used whenever a stored value is written
    ''' back to a cell as text.
    ''' </summary>
    Private tempFormat As String

    Private loadFormat As String
    Private gridFormat As String

    ''' <summary>
    ''' These select which axis adjustCompXYArray validates and stores: the temperature axis or the
    ''' load axis.
    ''' </summary>
    Private Const TEMP_FLAG As Boolean = True
    Private Const LOAD_FLAG As Boolean = False

    ''' <summary>
    ''' Cell colour for an enabled table, set by setupColors from the fuel or ignition palette.
    ''' </summary>
    Private myColor As Color

    ''' <summary>
    ''' Records the table index and applies the font, then maps the index to its saveWindow slot and
    ''' caption. Setting setupFlag to True makes the first SetupWindow call build the controls.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myIndex = typeFlag
        ' The font is set before any control is built: set later, under SuspendLayout, Mono
        ' scales the built grids to it when the layout resumes.
        Me.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Select Case typeFlag
            Case 0
                windowNumber = frmCompA0WindowNumber
                Me.Text = "Air Temp Compensation - Fuel"
            Case 1
                windowNumber = frmCompA1WindowNumber
                Me.Text = "Coolant Temp Compensation - Fuel"
            Case 2
                windowNumber = frmCompA2WindowNumber
                Me.Text = "Air Temp Compensation - Ignition"
            Case 3
                windowNumber = frmCompA3WindowNumber
                Me.Text = "Coolant Temp Compensation - Ignition"
            Case Else
                Me.Text = "Unknow Comp Grid"
        End Select
        setupFlag = True
    End Sub


    ''' <summary>
    ''' Picks the marker colour and form background for the table family. Indices 0 and 1 use the
    ''' fuel palette, 2 and 3 the ignition palette, and any other index gets fixed defaults. It only
    ''' sets fields; the cells are repainted by SetupFrame, resetColor or enableGrid.
    ''' </summary>
    Public Sub setupColors()
        Select Case myIndex
            Case 0
                myColor = FuelArrayMarkerColor(0)
                Me.BackColor = FuelFormsBackGroundColor
            Case 1
                myColor = FuelArrayMarkerColor(0)
                Me.BackColor = FuelFormsBackGroundColor
            Case 2
                myColor = IgnitionArrayMarkerColor(0)
                Me.BackColor = IgnitionFormsBackGroundColor
            Case 3
                myColor = IgnitionArrayMarkerColor(0)
                Me.BackColor = IgnitionFormsBackGroundColor
            Case Else
                myColor = Color.Aquamarine
                Me.BackColor = System.Drawing.SystemColors.Control
        End Select
    End Sub

    ''' <summary>
    ''' While this form is active, publishes its window number in the shared windowWithFocus. It
    ''' also clears gridWithFocus, so Smooth reports no grid until one of the grids takes focus
    ''' again.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case myIndex
            Case 0
                windowWithFocus = frmCompA0WindowNumber
            Case 1
                windowWithFocus = frmCompA1WindowNumber
            Case 2
                windowWithFocus = frmCompA2WindowNumber
            Case 3
                windowWithFocus = frmCompA3WindowNumber
            Case Else
                MsgBox("unknown Case", , )
        End Select
        gridWithFocus = NO_GRID
    End Sub

    ''' <summary>
    ''' Hands the shared focus marker back to the main window whenever this form loses activation.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    ''' <summary>
    ''' Only a close by the user marks the window as closed; a close for any other reason keeps open
    ''' = True in saveWindow. The window state is saved in every case.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden. This
        ' instance and its built grids survive, and a later SetupWindow takes the refresh path.
        If overrideDisposeFlag = True Then

            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the form and marks it open. In Normal state it restores the saved position with a
    ''' fixed 600 by 220 client area, then it restores the saved window state. Finally it either
    ''' builds the controls once or refreshes captions and values.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(600, 220)

        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True
        ' Colours must be set before SetupFrame, because SetupFrame paints each new cell with
        ' myColor.
        setupColors()
        If setupFlag = True Then
            ' Layout is suspended while the frames and grids are added, so everything is laid out
            ' once on ResumeLayout.
            Me.SuspendLayout()
            SetupFrame()
            ' setupFlag is cleared before UpdateText, so a CheckedChanged raised when setupEnables
            ' syncs the checkbox does reach compEnableCheckChanged. Because the checkbox was set
            ' from engineData, that call finds no change and writes nothing.
            setupFlag = False
            UpdateText()
            Me.ResumeLayout()

        Else
            updateFrame()
            UpdateText()
        End If
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Reapplies setupColors and paints every cell of the three grids with myColor, whatever the
    ''' checkbox state.
    ''' </summary>
    Public Sub resetColor()
        setupColors()
        For colX As Integer = 0 To grid.ColumnCount - 1
            For rowX As Integer = 0 To grid.RowCount - 1
                grid.Item(colX, rowX).Style.BackColor = myColor
            Next
        Next
        For colX As Integer = 0 To loadGrid.ColumnCount - 1
            For rowX As Integer = 0 To loadGrid.RowCount - 1
                loadGrid.Item(colX, rowX).Style.BackColor = myColor
            Next
        Next
        For colX As Integer = 0 To tempGrid.ColumnCount - 1
            For rowX As Integer = 0 To tempGrid.RowCount - 1
                tempGrid.Item(colX, rowX).Style.BackColor = myColor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Stores position and outer size only in Normal state, so a maximised or minimised form does
    ''' not overwrite the restorable bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height

        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Me.SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Builds the three frames, the grids and the Enable checkbox, sizing everything from the
    ''' grids' default row height. It then hooks the focus handlers, clears selections and ends with
    ''' updateFrame for captions and formats. Cell values are filled later by UpdateText.
    ''' </summary>
    Private Sub SetupFrame()

        '*****************************************
        ' setup the base frame that will hold the other items
        '*****************************************

        frame(0) = New MyFrameBox
        Me.Controls.Add(frame(0))
        frame(1) = New MyFrameBox
        Me.Controls.Add(frame(1))
        frame(2) = New MyFrameBox
        Me.Controls.Add(frame(2))
        '*****************************************
        ' setup table for trim
        '*****************************************
        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)
        ' 4 rows by 8 columns: rows match the four load-axis points and columns the eight
        ' temperature-axis points.
        grid.RowCount = 4
        grid.ColumnCount = 8
        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False


        grid.Visible = True
        Dim height As Single = grid.Rows(0).Height
        Dim width As Single = 50
        ' Eight columns of 50 plus 8 for borders gives 8*50+8 = 408 pixels wide. The height is
        ' four default rows plus 8.
        grid.Size = New Point(width * 8 + 8, height * 4 + 8)
        For colX As Integer = 0 To grid.ColumnCount - 1
            grid.Columns(colX).Width = width

            For rowX As Integer = 0 To grid.RowCount - 1
                grid.Item(colX, rowX).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                grid.Item(colX, rowX).Style.Format = "F0"
                grid.Item(colX, rowX).Style.BackColor = myColor
            Next
        Next

        '*****************************************
        ' setup table for x load axis
        '*****************************************
        loadGrid = New MyOtherDataGridView
        frame(1).Controls.Add(loadGrid)
        ' One column of four rows, one per row of the factor grid.
        loadGrid.RowCount = 4
        loadGrid.ColumnCount = 1
        loadGrid.RowHeadersVisible = False
        loadGrid.ColumnHeadersVisible = False


        loadGrid.Visible = True
        ' Scroll bars are off because the control is sized to show every row.
        loadGrid.ScrollBars = ScrollBars.None

        height = loadGrid.Rows(0).Height
        width = 105
        ' A 105-wide column plus 5 for the border; frame(1) is later given a fixed width of 130 to
        ' hold it.
        loadGrid.Size = New Point(width + 5, height * 4 + 8)
        For colX As Integer = 0 To loadGrid.ColumnCount - 1
            loadGrid.Columns(colX).Width = width

            For rowX As Integer = 0 To loadGrid.RowCount - 1
                loadGrid.Item(colX, rowX).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                loadGrid.Item(colX, rowX).Style.Format = "F0"
                loadGrid.Item(colX, rowX).Style.BackColor = myColor
            Next
        Next

        '*****************************************
        ' setup table for Y temp axis
        '*****************************************
        tempGrid = New MyOtherDataGridView
        frame(2).Controls.Add(tempGrid)
        ' One row of eight columns, matching the eight factor-grid columns in width so they line
        ' up underneath.
        tempGrid.RowCount = 1
        tempGrid.ColumnCount = 8
        tempGrid.RowHeadersVisible = False
        tempGrid.ColumnHeadersVisible = False


        tempGrid.Visible = True
        tempGrid.ScrollBars = ScrollBars.None
        height = loadGrid.Rows(0).Height
        width = 50
        tempGrid.Size = New Point(width * 8 + 8, height + 8)
        For colX As Integer = 0 To tempGrid.ColumnCount - 1
            tempGrid.Columns(colX).Width = width

            For rowX As Integer = 0 To tempGrid.RowCount - 1
                tempGrid.Item(colX, rowX).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                tempGrid.Item(colX, rowX).Style.Format = "F0"
                tempGrid.Item(colX, rowX).Style.BackColor = myColor
            Next
        Next

        '*********************************
        ' location of components
        '*********************************
        grid.Location = New Point(10, 20)
        loadGrid.Location = New Point(10, 20)
        tempGrid.Location = New Point(10, 20)

        '*******************************
        ' Display
        '*********************************
        frame(1).Location = New Point(10, 10)
        ' The load frame is on the left and the factor frame starts 160 pixels in, sized to its
        ' grid plus margins. The load frame takes the factor frame's height, so the load rows sit
        ' beside the factor rows.
        frame(0).Location = New Point(160, 10)
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(130, frame(0).Height)

        ' The temperature frame sits 10 pixels below the factor frame with the same left edge and
        ' width, so its columns fall under the factor columns.
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, height + 40)

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        compEnable.Text = "Enable"
        ' The checkbox shares the temperature frame's top, in the space under the load frame.
        compEnable.Location = New Point(10, frame(2).Top)

        '*************************************
        ' setup the on/off enable
        '*************************************
        AddHandler compEnable.CheckedChanged, AddressOf compEnableCheckChanged


        ' The focus handlers record which grid is active and clear the other two grids'
        ' selections.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler loadGrid.GotFocus, AddressOf loadGridGotFocus
        AddHandler tempGrid.GotFocus, AddressOf tempGridGotFocus


        ' No cell starts selected, so the region finders see an empty selection until the user
        ' picks cells.
        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        grid.ClearSelection()
        updateFrame()
    End Sub

    ''' <summary>
    ''' Sets frame captions from the table family, the load type and the unit settings. It also sets
    ''' the text formats used when values are written back; every branch sets F1.
    ''' </summary>
    Public Sub updateFrame()
        Debug.Print("updateFrame")
        '*****************************************
        ' set up the grid values and range depending on its function
        '*****************************************
        If myIndex = 0 Or myIndex = 1 Then
            frame(0).Text = "Compensation Factor - Percent "
            gridFormat = "F1"

        Else
            frame(0).Text = "Compensation Factor - Degrees (Positive Degrees Advance Timing)  "
            gridFormat = "F1"
        End If
        '*****************************************
        ' set up the x axis ( LOAD )
        '*****************************************
        If engineData.loadType = LOAD_TYPE_TPS Then
            frame(1).Text = "Load - TPS (%) "
            loadFormat = "F1"
        Else
            ' For MAP load the caption unit follows systemPressureType: 0 shows psi, and any other
            ' value shows kPa.
            If engineData.systemPressureType = 0 Then
                frame(1).Text = "Load - MAP (psi) "
                loadFormat = "F1"
            Else
                frame(1).Text = "Load - MAP (kpa) "
                loadFormat = "F1"
            End If

        End If
        '*****************************************
        ' set up the y axis  (TEMPERATURE)
        '*****************************************
        If engineData.systemTempType = 0 Then
            ' systemTempType 0 labels the axis Fahrenheit, and any other value Celsius.
            frame(2).Text = "Temperature (" & myDegChar & "F) "
        Else
            frame(2).Text = "Temperature (" & myDegChar & "C) "
        End If
        tempFormat = ("F1")
    End Sub

    ''' <summary>
    ''' Fills all three grids from engineData.comp(myIndex), converting ECU units to display units
    ''' and writing formatted strings. It then syncs the checkbox and grid enable state through
    ''' setupEnables. The table array is indexed (row, col), while grid cells are addressed (col,
    ''' row).
    ''' </summary>
    Public Sub UpdateText()
        For colX As Integer = 0 To grid.ColumnCount - 1
            For rowX As Integer = 0 To grid.RowCount - 1
                Dim value As Single
                If (myIndex = 0 Or myIndex = 1) Then
                    ' Fuel tables convert as percent and ignition tables as angle, the same choice
                    ' adjustCompArray makes when storing.
                    value = EcuUnitsToPercent(engineData.comp(myIndex).array(rowX, colX))
                    grid.Item(colX, rowX).Value = value.ToString(gridFormat)
                Else
                    value = EcuUnitsToAngle(engineData.comp(myIndex).array(rowX, colX))
                    grid.Item(colX, rowX).Value = value.ToString(gridFormat)
                End If
            Next
        Next

        For rowX As Integer = 0 To loadGrid.RowCount - 1
            Dim value As Single
            ' Load values convert as pressure only for MAP load and as percent otherwise, matching
            ' the clamping in adjustCompXYArray.
            If engineData.loadType = LOAD_TYPE_MAP Then

                value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(rowX))
                loadGrid.Item(0, rowX).Value = value.ToString(loadFormat)
            Else
                value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(rowX))
                loadGrid.Item(0, rowX).Value = value.ToString(loadFormat)
            End If

        Next

        For colX As Integer = 0 To tempGrid.ColumnCount - 1
            Dim value As Single
            ' tempArray is indexed by column, so entry colX sits above factor-grid column colX.
            value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(colX))
            tempGrid.Item(colX, 0).Value = value.ToString(tempFormat)
        Next
        setupEnables()
    End Sub

    ''' <summary>
    ''' Indices 0 and 2 depend on the air temperature sensor, and 1 and 3 on the water temperature
    ''' sensor. A sensor type of 0 forces that table's enable in engineData to 0 and disables the
    ''' checkbox, so the table cannot be switched on here without its sensor. The checkbox then
    ''' mirrors the stored enable, and enableGrid applies it to the grids.
    ''' </summary>
    Public Sub setupEnables()

        Select Case myIndex
            Case 0
                If engineData.airTempSensorType = 0 Then
                    engineData.fuelCompAirEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.fuelCompAirEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
            Case 2
                If engineData.airTempSensorType = 0 Then
                    engineData.ignitionCompAirEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.ignitionCompAirEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
            Case 1
                If engineData.waterTempSensorType = 0 Then
                    engineData.fuelCompWaterEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.fuelCompWaterEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
            Case 3
                If engineData.waterTempSensorType = 0 Then
                    engineData.ignitionCompWaterEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.ignitionCompWaterEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
        End Select
        enableGrid()
    End Sub

    ''' <summary>
    ''' Runs only after setup. It turns the checkbox into 0 or 1; only when that differs from the
    ''' stored enable does it store the new value and send the table with WriteCompA. A visible
    ''' frmSetup is refreshed either way so its enable controls agree, then the grids are enabled or
    ''' greyed.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim value As Byte
            If compEnable.Checked Then
                value = 1
            Else
                value = 0
            End If

            Select Case myIndex
                Case 0
                    If engineData.fuelCompAirEnable <> value Then
                        engineData.fuelCompAirEnable = value
                        WriteCompA(myIndex)
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupFuelEnables()
                    End If

                Case 2
                    If engineData.ignitionCompAirEnable <> value Then
                        engineData.ignitionCompAirEnable = value
                        WriteCompA(myIndex)
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupIgnitionEnables()
                    End If
                Case 1
                    If engineData.fuelCompWaterEnable <> value Then
                        engineData.fuelCompWaterEnable = value
                        WriteCompA(myIndex)
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupFuelEnables()
                    End If
                Case 3
                    If engineData.ignitionCompWaterEnable <> value Then
                        engineData.ignitionCompWaterEnable = value
                        WriteCompA(myIndex)
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupIgnitionEnables()
                    End If
                Case Else
                    MsgBox("bad enable")
            End Select
            enableGrid()
        End If
    End Sub

    ''' <summary>
    ''' Marking the focused grid and clearing the other two selections leaves one active selection,
    ''' which Smooth then acts on.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
    End Sub

    Private Sub loadGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        grid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = LOAD_GRID
    End Sub

    Private Sub tempGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        loadGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = TEMP_GRID
    End Sub


    ''' <summary>
    ''' The cell turns white while edited. The selection's bounding box is measured now, before the
    ''' edit, because the end-edit handler applies the new value to that whole box.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()
    End Sub

    ''' <summary>
    ''' Restores the cell colour, reads the typed value and writes it to every cell of the measured
    ''' box through adjustCompArray, then sends the table once. Example: selected cells at (row 0,
    ''' col 1) and (row 2, col 3) give rows 0 to 2 by columns 1 to 3, nine cells, even if the cells
    ''' between were not selected.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit

        grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor
        ' a weird bug triggers after end edit for some reason so if not numeric just drop out
        Dim value As Single
        ' If the cell content cannot be converted to Single, the Catch uses that cell's stored
        ' table value instead, so the box is filled with it.
        Try
            value = grid.Item(e.ColumnIndex, e.RowIndex).Value
        Catch
            If myIndex = 0 Or myIndex = 1 Then
                value = EcuUnitsToPercent(engineData.comp(myIndex).array(e.RowIndex, e.ColumnIndex))
            Else
                value = EcuUnitsToAngle(engineData.comp(myIndex).array(e.RowIndex, e.ColumnIndex))
            End If
        End Try
        For rowX As Integer = selectedRowMin To selectedRowMax
            For colX As Integer = selectedColMin To selectedColMax
                Dim test As Single = adjustCompArray(value, colX, rowX)
            Next
        Next
        WriteCompA(myIndex)
    End Sub

    ''' <summary>
    ''' Clamps a display value to 0..500 for fuel tables or -20..20 for ignition, converts it to ECU
    ''' units and stores it at array(row, col). It then rewrites the cell from the stored units, so
    ''' the grid shows what the table holds. Example: typing 650 in a fuel table is clamped to 500
    ''' before conversion, and -30 in an ignition table becomes -20. The stored units are returned.
    ''' </summary>
    Private Function adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Short
        Dim returnValue As Short
        If myIndex = 0 Or myIndex = 1 Then
            If value > 500 Then value = 500
            If value < 0 Then value = 0
            returnValue = PercentToEcuUnits(value)
        Else
            If value > 20 Then value = 20
            If value < -20 Then value = -20
            returnValue = AngleToEcuUnits(value)
        End If
        engineData.comp(myIndex).array(row, col) = returnValue
        ' convert back to the new arrary for display if user input is out of bounds of data type (not 0 to 500)
        If myIndex = 0 Or myIndex = 1 Then
            grid.Item(col, row).Value = EcuUnitsToPercent(returnValue).ToString(gridFormat)
        Else
            grid.Item(col, row).Value = EcuUnitsToAngle(returnValue).ToString(gridFormat)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Finds the bounding box of the factor grid's selected cells. It starts from the first
    ''' selected cell and widens the row and column limits with each further one. With nothing
    ''' selected, the four fields keep their previous values.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim numOfItems As Integer = grid.GetCellCount(DataGridViewElementStates.Selected)

        If numOfItems <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex

            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex
            If numOfItems >= 2 Then
                For i As Integer = 1 To numOfItems - 1
                    Dim row As Integer = grid.SelectedCells(i).RowIndex
                    Dim col As Integer = grid.SelectedCells(i).ColumnIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as above for the load grid, rows only; the column fields keep whatever they held.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim numOfItems As Integer = loadGrid.GetCellCount(DataGridViewElementStates.Selected)

        If numOfItems <> 0 Then
            selectedRowMax = loadGrid.SelectedCells(0).RowIndex
            selectedRowMin = loadGrid.SelectedCells(0).RowIndex


            If numOfItems >= 2 Then
                For i As Integer = 1 To numOfItems - 1
                    Dim row As Integer = loadGrid.SelectedCells(i).RowIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as above for the temperature grid, columns only; the row fields keep whatever they
    ''' held.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim numOfItems As Integer = tempGrid.GetCellCount(DataGridViewElementStates.Selected)

        If numOfItems <> 0 Then
            selectedColMax = tempGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tempGrid.SelectedCells(0).ColumnIndex
            If numOfItems >= 2 Then
                For i As Integer = 1 To numOfItems - 1
                    Dim col As Integer = tempGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' Linearly fills the selected region of the focused grid between its end values, then sends
    ''' the table. The values go through the same clamp and validation paths as typed entries.
    ''' </summary>
    Public Sub Smooth()
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                ' A one-row box smooths along the row (a single cell gives divider 0 and changes
                ' nothing), and a one-column box along the column. A larger box smooths its top
                ' and bottom rows first, then each column between them, so inner cells come from
                ' the already-smoothed edge rows. Example: rows 0 to 3 and columns 2 to 5 smooth
                ' rows 0 and 3, then each of columns 2 to 5 from row 0 to row 3.
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    ' With only two rows, the two row passes already cover every cell, so the
                    ' column passes run only when at least one inner row exists.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For colX As Integer = selectedColMin To selectedColMax
                            SmoothCol(colX, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If
                WriteCompA(myIndex)
            Case LOAD_GRID
                ' The load axis uses only the row limits of the box and the temperature axis only
                ' the column limits.
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                WriteCompA(myIndex)
            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                WriteCompA(myIndex)
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Reads the two end cells from the displayed grid values and steps evenly between them. Every
    ''' row from rowMin to rowMax, ends included, is written through adjustCompArray. Example: 10 at
    ''' row 0 and 40 at row 3 give increment 30/3 = 10, producing 10, 20, 30 and 40.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim divider As Integer
        divider = rowMax - rowMin
        If divider = 0 Then Exit Sub
        Dim maxVal As Single
        Dim minVal As Single
        maxVal = grid.Item(col, rowMax).Value
        minVal = grid.Item(col, rowMin).Value
        Dim increment As Single = (maxVal - minVal) / divider
        For rowX As Integer = rowMin To rowMax
            Dim value As Single = minVal + increment * (rowX - rowMin)
            Call adjustCompArray(value, col, rowX)
        Next
    End Sub

    ''' <summary>
    ''' Row counterpart of SmoothCol, stepping across columns colMin to colMax of one row.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim divider As Integer
        divider = colMax - colMin
        If divider = 0 Then Exit Sub
        Dim maxVal As Single
        Dim minVal As Single
        maxVal = grid.Item(colMax, row).Value
        minVal = grid.Item(colMin, row).Value
        Dim increment As Single = (maxVal - minVal) / divider
        For colX As Integer = colMin To colMax
            Dim value As Single = minVal + increment * (colX - colMin)
            Call adjustCompArray(value, colX, row)
        Next
    End Sub

    ''' <summary>
    ''' Interpolates the load axis between the values shown at rowMin and rowMax. Each point goes
    ''' through adjustCompXYArray in order and is checked against its neighbours as they stand at
    ''' that moment. A point that breaks the decreasing rule shows a message and keeps its old
    ''' value.
    ''' </summary>
    Private Sub SmoothLoad(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim divider As Integer
        divider = rowMax - rowMin
        If divider = 0 Then Exit Sub
        Dim maxVal As Single
        Dim minVal As Single
        maxVal = loadGrid.Item(0, rowMax).Value
        minVal = loadGrid.Item(0, rowMin).Value
        Dim increment As Single = (maxVal - minVal) / divider
        For rowX As Integer = rowMin To rowMax
            Dim value As Single = minVal + increment * (rowX - rowMin)
            Call adjustCompXYArray(value, rowX, LOAD_FLAG)
        Next
    End Sub

    ''' <summary>
    ''' Same as above for the temperature axis, checked against the increasing rule.
    ''' </summary>
    Private Sub SmoothTemp(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim divider As Integer
        divider = colMax - colMin
        If divider = 0 Then Exit Sub

        Dim maxVal As Single
        Dim minVal As Single
        maxVal = tempGrid.Item(colMax, 0).Value
        minVal = tempGrid.Item(colMin, 0).Value
        Dim increment As Single = (maxVal - minVal) / divider
        For colX As Integer = colMin To colMax
            Dim value As Single = minVal + increment * (colX - colMin)
            Call adjustCompXYArray(value, colX, TEMP_FLAG)
        Next
    End Sub


    '**************************************************
    ' Smoothing menu functions
    '**************************************************
    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        ' The menu item smooths whichever grid last had focus, as recorded in gridWithFocus.
        Smooth()
    End Sub

    ''' <summary>
    ''' Measures the load rows selected before the edit, as for the factor grid.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles loadGrid.CellBeginEdit
        loadGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionX()
    End Sub

    ''' <summary>
    ''' Writes the typed load value to each selected row through adjustCompXYArray, falling back to
    ''' the stored value when the cell content does not convert. Each row is validated on its own,
    ''' so a message can appear for each rejected row. The table is sent once at the end.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles loadGrid.CellEndEdit
        loadGrid.Item(0, e.RowIndex).Style.BackColor = myColor

        '*************************
        ' b/c CPU panel can overwrite display while editing, must do this to ensure validity
        '***********************
        Dim value As Single
        Try
            value = loadGrid.Item(0, e.RowIndex).Value
        Catch
            If engineData.loadType = LOAD_TYPE_MAP Then
                value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(e.RowIndex))
            Else
                value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(e.RowIndex))
            End If
        End Try
        For rowX As Integer = selectedRowMin To selectedRowMax
            Call Me.adjustCompXYArray(value, rowX, LOAD_FLAG)
        Next
        WriteCompA(myIndex)
    End Sub

    ''' <summary>
    ''' Measures the temperature columns selected before the edit.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tempGrid.CellBeginEdit
        tempGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionY()
    End Sub

    ''' <summary>
    ''' Column counterpart of xGrid_CellEndEdit: the typed or fallback value is applied to each
    ''' selected column, each checked against the increasing rule, then the table is sent.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tempGrid.CellEndEdit
        tempGrid.Item(e.ColumnIndex, 0).Style.BackColor = myColor

        '*************************
        ' b/c CPU panel can overwrite display while editing, must do this to ensure validity
        '***********************
        Dim value As Single
        Try
            value = tempGrid.Item(e.ColumnIndex, 0).Value
        Catch
            value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(e.ColumnIndex))
        End Try
        For colX As Integer = selectedColMin To selectedColMax
            Call adjustCompXYArray(value, colX, TEMP_FLAG)
        Next
        WriteCompA(myIndex)
    End Sub

    ''' <summary>
    ''' Clamps a display value to the axis range (temperature -40..300, MAP 0..400, TPS 0..200) and
    ''' converts it to ECU units. It stores the value only if the axis stays strictly monotonic in
    ''' ECU units: the load axis must fall with index and the temperature axis must rise. The cell
    ''' is rewritten from the stored value either way, so a rejected entry reverts on screen.
    ''' </summary>
    Private Sub adjustCompXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean)
        Dim lastIndex As Byte
        Dim validFlag As Boolean
        Dim ecuValue As Short
        Dim compIndex As Integer
        If flag = TEMP_FLAG Then
            If value < -40 Then value = -40
            If value > 300 Then value = 300
            ecuValue = TemperatureToEcuUnits(value)
        Else
            If engineData.loadType = LOAD_TYPE_MAP Then
                If value < 0 Then value = 0
                If value > 400 Then value = 400
                ecuValue = PressureToEcuUnits(value)
            Else
                If value < 0 Then value = 0
                If value > 200 Then value = 200
                ecuValue = PercentToEcuUnits(value)
            End If
        End If

        validFlag = False
        compIndex = myIndex
        If flag = LOAD_FLAG Then
            '*****************************************
            ' load axis must be decreasing
            '*****************************************
            lastIndex = UBound(engineData.comp(compIndex).loadArray, 1)
            If index = 0 Then
                If ecuValue > engineData.comp(compIndex).loadArray(1) Then validFlag = True
            ElseIf index = lastIndex Then
                If ecuValue < engineData.comp(compIndex).loadArray(lastIndex - 1) Then validFlag = True
            Else
                If ecuValue < engineData.comp(compIndex).loadArray(index - 1) And ecuValue > engineData.comp(compIndex).loadArray(index + 1) Then validFlag = True
            End If
            If validFlag Then
                engineData.comp(compIndex).loadArray(index) = ecuValue
                If engineData.loadType = LOAD_TYPE_MAP Then
                    loadGrid.Item(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                Else
                    loadGrid.Item(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                End If
            Else
                frmMain.myMsgBox("load axis must be decreasing", myMsgBoxType.Ok)
                If engineData.loadType = LOAD_TYPE_MAP Then
                    loadGrid.Item(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                Else
                    loadGrid.Item(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                End If
            End If
        Else
            '*****************************************
            ' temp axis must be increasing
            '*****************************************
            lastIndex = UBound(engineData.comp(compIndex).tempArray, 1)
            If index = 0 Then
                If ecuValue < engineData.comp(compIndex).tempArray(1) Then validFlag = True
            ElseIf index = lastIndex Then
                If ecuValue > engineData.comp(compIndex).tempArray(lastIndex - 1) Then validFlag = True
            Else
                If ecuValue > engineData.comp(compIndex).tempArray(index - 1) And ecuValue < engineData.comp(compIndex).tempArray(index + 1) Then validFlag = True
            End If
            If validFlag Then
                engineData.comp(compIndex).tempArray(index) = ecuValue
                tempGrid.Item(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
            Else
                frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok)
                tempGrid.Item(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies the checkbox to all three grids. Checked enables them with myColor; unchecked
    ''' disables them with DISABLE_COLOR, so a switched-off table's cells cannot be edited.
    ''' </summary>
    Private Sub enableGrid()
        Dim colorX As Color
        Dim flagX As Boolean
        If compEnable.Checked Then
            colorX = myColor
            flagX = True
        Else
            colorX = DISABLE_COLOR
            flagX = False
        End If
        With grid
            .Enabled = flagX
            For colX As Integer = 0 To .ColumnCount - 1
                For rowX As Integer = 0 To .RowCount - 1
                    .Item(colX, rowX).Style.BackColor = colorX
                Next
            Next
        End With
        With loadGrid
            .Enabled = flagX
            For colX As Integer = 0 To .ColumnCount - 1
                For rowX As Integer = 0 To .RowCount - 1
                    .Item(colX, rowX).Style.BackColor = colorX
                Next
            Next
        End With
        With tempGrid
            .Enabled = flagX
            For colX As Integer = 0 To .ColumnCount - 1
                For rowX As Integer = 0 To .RowCount - 1
                    .Item(colX, rowX).Style.BackColor = colorX
                Next
            Next
        End With
    End Sub

End Class
