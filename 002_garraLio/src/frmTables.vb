''' <summary>
''' Edits the two axis breakpoint arrays shared through arrayData: load (Grid 0) and rpm (Grid 1),
''' shown as one-row grids with one column per breakpoint. Cell edits, the add/multiply and smooth
''' commands, and the two "Auto Fill" frames all write through AdjustLoad or AdjustRpm, which clamp
''' each value and keep the array increasing unless told to skip the check. After that,
''' WriteTableArrays stores the arrays, and the other visible windows are refreshed through
''' updateLables and update3DPlots. The constructor builds the controls with setupFlag still True,
''' so resizing, focus and checkbox events are ignored. SetupWindow must then run to clear
''' setupFlag, size the grids and load their data. The small-table checkbox sets loadIndex and
''' rpmIndex, the last breakpoint the auto-fill uses, and hides the columns past the small-table
''' limits.
''' </summary>
Public Class frmTables
    ''' <summary>
    ''' Index into saveWindow for this form's saved bounds, open flag and window state; it is set to
    ''' 15, the same number the Activated handler reports.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Stays True until SetupWindow; while True, MoveGridFrame skips grid sizing, Resize does
    ''' nothing, GridFocus ignores focus, and checkbox changes are not written back.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' SetupFrame fills only slots 0 (load) and 1 (rpm); each grid's Tag holds its slot number so
    ''' the shared handlers can find it again.
    ''' </summary>
    Private Grid(2) As MyOtherDataGridView
    Private GridLabel(2) As Label
    ''' <summary>
    ''' Inclusive column range of the current selection, set by FindMaxMinSelectedRegion; it keeps
    ''' its previous values when nothing is selected.
    ''' </summary>
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer
    ''' <summary>
    ''' Grid that ModifyGrid and Smooth act on; it stays 0 (load) until a grid receives focus.
    ''' </summary>
    Dim gridWithFocus As Integer
    ''' <summary>
    ''' SetupFrame fills frameBox 0 (rpm) and 1 (load), frameText/frameLabel 0–1 for rpm min/max and
    ''' 2–3 for load min/max.
    ''' </summary>
    Dim frameBox(2) As MyFrameBox
    Dim frameLabel(4) As Label
    Dim frameText(4) As MyTextBox
    Private RpmButton As Button
    Private LoadButton As Button

    Public smallTableCheckBox As CheckBox
    ''' <summary>
    ''' Last breakpoint index the auto-fill buttons spread values over; it is the small-table
    ''' maximum in small mode, otherwise the array's upper bound.
    ''' </summary>
    Dim rpmIndex As Integer
    Dim loadIndex As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Builds every control while setupFlag is still True, so nothing is sized from saved
        ' bounds yet.
        SetupFrame()
        Me.Text = "Table Setup"
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = 15
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Passes this window's number to frmMain.SetupAddMultSmooth; ModifyGrid and Smooth are the
        ' public entry points that act on gridWithFocus.
        windowWithFocus = 15
        frmMain.SetupAddMultSmooth(15)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Clears the focus number again, so the main form no longer sends its commands here.
        windowWithFocus = 0
        frmMain.SetupAddMultSmooth(0)
    End Sub

    ''' <summary>
    ''' Only a user close marks the window closed, so other close reasons leave the saved open flag
    ''' as it was; the window state is saved in every case.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'check if calling event is from menu or keyboard
        If e.CloseReason = CloseReason.UserClosing Then
            'call from menu or form itself
            saveWindow(windowNumber).open = False
        End If
        'set windows state open or closed
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With overrideDisposeFlag set, the close is cancelled and the form only hidden, so the
        ' same instance can be shown again by SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved bounds only in Normal state, then applies the saved window state, sizes
    ''' the grids, fills both grids from arrayData and syncs the small-table settings.
    ''' </summary>
    Public Sub SetupWindow()
        Dim x As Integer
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            ' retrieve size and settings
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        ' set window state
        Me.WindowState = saveWindow(windowNumber).windowState
        ' Must be cleared before MoveGridFrame, which otherwise skips sizing the grids, and before
        ' the checkbox is set below.
        setupFlag = False
        MoveGridFrame()
        For x = 0 To 1
            LoadData(x)
        Next
        ' Setting Checked raises CheckedChanged with setupFlag now False, but the value equals
        ' EngineData.smallTableFlag, so the handler writes nothing.
        If EngineData.smallTableFlag = &H1 Then
            smallTableCheckBox.Checked = True
        Else
            smallTableCheckBox.Checked = False
        End If
        ' Recomputes loadIndex and rpmIndex, hides or shows the columns beyond the small-table
        ' limits and refreshes the rpm min/max boxes.
        setupSmallTable()
        Me.Visible = True
    End Sub

    Public Sub SaveFormPosition()
        ' Minimized or maximized bounds are not stored, so the saved values always describe the
        ' normal window.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmAnalog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize can fire while the constructor builds the form; the grids are laid out only after
        ' SetupWindow.
        If setupFlag = False Then
            MoveGridFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd also fires after a move, so both moves and resizes are saved.
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Grid column counts come from the fuel table, which is indexed (rpm, load) as
    ''' convertLargeTableToSmallTable shows. The load grid takes dimension 2 and the rpm grid
    ''' dimension 1, plus one, so an upper bound of 25 gives 26 columns.
    ''' </summary>
    Private Sub SetupFrame()
        Dim x As Integer
        Dim y As Integer
        Dim gridMyItem As MyOtherDataGridView

        ' set up table tab

        Dim yBoundary As Single = 5
        Dim xBoundary As Single = 5
        Dim xLength As Single = Me.ClientSize.Width - 2 * xBoundary
        Dim yLength As Single = Me.ClientSize.Height - 2 * yBoundary

        'set up grid
        For x = 0 To 1
            Grid(x) = New MyOtherDataGridView
            Me.Controls.Add(Grid(x))
            Grid(x).Visible = True
            ' The Tag is read back by GridFocus, GridCellBeginEdit and GridCellEndEdit to know
            ' which grid raised the event.
            Grid(x).Tag = x ' tag for index in call backs
            Grid(x).RowCount = 1
            Grid(x).MyUnitFlag = 4
            GridLabel(x) = New Label
            ' first grid is for load or pressure...
            If x = 0 Then
                Grid(x).ColumnCount = UBound(arrayData.fuel.raw, 2) + 1
                GridLabel(x).Text = "Load Index"
                GridLabel(x).Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' first set grid to either load or pressure
                If EngineData.loadType = LOAD_TYPE_MAP Then
                    If EngineData.systemPressureType = 0 Then
                        Grid(x).MyTypeFlag = 4 'psig
                    Else
                        Grid(x).MyTypeFlag = 5 'psi
                    End If
                Else
                    Grid(x).MyTypeFlag = 0 ' percent
                End If
            Else
                Grid(x).ColumnCount = UBound(arrayData.fuel.raw, 1) + 1
                GridLabel(x).Text = "RPM Index"
                GridLabel(x).Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Grid(x).MyTypeFlag = 3 ' rpm
            End If
            Me.Controls.Add(GridLabel(x))
        Next
        ' set up events
        For x = 0 To 1
            ' Both grids share the same three handlers and are told apart only by their Tag.
            AddHandler Grid(x).GotFocus, AddressOf GridFocus
            AddHandler Grid(x).CellBeginEdit, AddressOf GridCellBeginEdit
            AddHandler Grid(x).CellEndEdit, AddressOf GridCellEndEdit
        Next

        ' setup grid
        ' loop through x table (0) and y table (1)
        For y = 0 To 1
            gridMyItem = Grid(y)
            'loop through columns
            For x = 0 To gridMyItem.ColumnCount - 1
                With gridMyItem
                    .Columns(x).Name = "X"
                    .Columns(x).SortMode = DataGridViewColumnSortMode.NotSortable
                    .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Columns(x).DefaultCellStyle.Format = ("F1")
                    .Item(x, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, 0).Style.Format = ("F1")
                    .Item(x, 0).Style.BackColor = Color.Aquamarine
                End With
            Next
            With gridMyItem
                ' Clicking a column header selects the whole column; the selection range is what
                ' edits, add/multiply and smooth apply to.
                .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End With

        Next

        ' set up RPM frame
        frameBox(0) = New MyFrameBox
        frameBox(0).Text = "Auto Fill RPM Array "
        frameBox(0).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.Controls.Add(frameBox(0))
        For x = 0 To 1
            frameLabel(x) = New Label
            frameText(x) = New MyTextBox
        Next

        ' Only the min box gets an rpm value here; setupSmallTable later fills both boxes from
        ' rpmArray(0) and rpmArray(rpmIndex).
        frameText(0).myValue = arrayData.rpmArray(0) 'temp
        frameLabel(0).Text = "Min RPM"
        frameLabel(0).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameLabel(1).Text = "Max RPM"
        frameLabel(1).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        For x = 0 To 1
            With frameText(x)
                .myFormat = "F0"
                .myMinValue = 0
                ' The rpm boxes accept 0 to 25000 and show whole numbers (F0).
                .myMaxValue = 25000
                .Text = (frameText(x).myValue.ToString(.myFormat))
                .TextAlign = HorizontalAlignment.Center
                .Width = 60
            End With
            frameBox(0).Controls.Add(frameText(x))
            frameBox(0).Controls.Add(frameLabel(x))
        Next
        RpmButton = New Button
        RpmButton.Text = "Go"
        RpmButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameBox(0).Controls.Add(RpmButton)
        ' The rpm Go button spreads the min to max range evenly over columns 0 to rpmIndex.
        AddHandler RpmButton.Click, AddressOf RpmButtonClick

        frameBox(1) = New MyFrameBox
        frameBox(1).Text = "Auto Fill Load Array "
        frameBox(1).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.Controls.Add(frameBox(1))

        For x = 2 To 3
            frameLabel(x) = New Label
            frameText(x) = New MyTextBox
        Next

        frameLabel(2).Text = "Min Load"
        frameLabel(2).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameLabel(3).Text = "Max Load"
        frameLabel(3).Font = New Font("Arial", fontSize8, FontStyle.Regular)

        LoadButton = New Button
        LoadButton.Text = "Go"
        LoadButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        frameBox(1).Controls.Add(LoadButton)
        AddHandler LoadButton.Click, AddressOf LoadButtonClick

        ' Needs frameText 2 and 3 to exist already; it sets loadIndex and rpmIndex and fills the
        ' load boxes with values, format and limits that depend on the load type.
        setupLoadMaxMin()

        For x = 2 To 3
            frameBox(1).Controls.Add(frameText(x))
            frameBox(1).Controls.Add(frameLabel(x))
        Next


        ' setup checkbox for small tables (13x13)
        smallTableCheckBox = New CheckBox
        Me.Controls.Add(smallTableCheckBox)
        smallTableCheckBox.Text = "Enable Small Tables (13x13)"
        smallTableCheckBox.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        smallTableCheckBox.AutoSize = True
        AddHandler smallTableCheckBox.CheckedChanged, AddressOf smallTableCheckBoxCheckedChanged
        smallTableCheckBox.Visible = True
        ' setupFlag is still True here, so the CheckedChanged handler attached above ignores this
        ' assignment.
        If EngineData.smallTableFlag = 1 Then
            smallTableCheckBox.Checked = True
        Else
            smallTableCheckBox.Checked = False
        End If
        ' The frames are placed under Grid(1).Bottom, which only becomes final after MoveGridFrame
        ' sizes the grids.
        moveForm()
    End Sub

    ''' <summary>
    ''' Fixed pixel layout: two 160x150 frames side by side under the rpm grid, with the checkbox to
    ''' their right. Each label is placed LabelToTextBoxOffset lower than its text box, and each Go
    ''' button sits at (50,100) inside its own frame.
    ''' </summary>
    Private Sub moveForm()
        frameBox(0).Size = New Point(160, 150)
        frameBox(1).Size = New Point(160, 150)

        frameBox(0).Location = New Point(10, Grid(1).Bottom + 10)
        frameBox(1).Location = New Point(frameBox(0).Right + 10, Grid(1).Bottom + 10)
        smallTableCheckBox.Location = New Point(frameBox(1).Right + 10, frameBox(1).Top)


        frameLabel(0).Location = New Point(10, 20 + LabelToTextBoxOffset)
        frameLabel(1).Location = New Point(10, 60 + LabelToTextBoxOffset)
        frameText(0).Location = New Point(90, 20)
        frameText(1).Location = New Point(90, 60)
        frameLabel(2).Location = New Point(10, 20 + LabelToTextBoxOffset)
        frameLabel(3).Location = New Point(10, 60 + LabelToTextBoxOffset)
        frameText(2).Location = New Point(90, 20)
        frameText(3).Location = New Point(90, 60)

        LoadButton.Width = 60
        RpmButton.Width = 60
        LoadButton.Location = New Point(50, 100)
        RpmButton.Location = New Point(50, 100)
    End Sub

    ''' <summary>
    ''' In small mode, load columns above SMALL_TABLE_LOAD_INDEX_MAX and rpm columns above
    ''' SMALL_TABLE_RPM_INDEX_MAX are hidden, while columns up to those limits are always visible.
    ''' Only the rpm boxes are refreshed here; the load boxes are filled by setupLoadMaxMin.
    ''' </summary>
    Private Sub setupSmallTable()
        Dim visibpeFlag As Boolean
        Dim z As Integer
        Dim x As Integer
        If EngineData.smallTableFlag = &H1 Then
            visibpeFlag = False
            loadIndex = SMALL_TABLE_LOAD_INDEX_MAX
            rpmIndex = SMALL_TABLE_RPM_INDEX_MAX
        Else
            visibpeFlag = True
            loadIndex = UBound(arrayData.loadArray)
            rpmIndex = UBound(arrayData.rpmArray)
        End If
        ' loop through x table and y table (columns or rows)
        ' loop through columns
        For x = 0 To Grid(0).ColumnCount - 1
            If x <= SMALL_TABLE_LOAD_INDEX_MAX Then
                Grid(0).Columns(x).Visible = True
            Else
                Grid(0).Columns(x).Visible = visibpeFlag
            End If
        Next
        For z = 0 To Grid(1).ColumnCount - 1
            If z <= SMALL_TABLE_RPM_INDEX_MAX Then
                Grid(1).Columns(z).Visible = True
            Else
                Grid(1).Columns(z).Visible = visibpeFlag
            End If
        Next
        frameText(0).myValue = arrayData.rpmArray(0)
        frameText(0).Text = Format(frameText(0).myValue, "F0")
        frameText(1).myValue = arrayData.rpmArray(rpmIndex)
        frameText(1).Text = Format(frameText(1).myValue, "F0")
    End Sub


    Private Sub smallTableCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim smallTableFlag As Byte
        ' Acts only after setup and only when the checked state differs from the stored flag. It
        ' stores the new flag, writes the setup block, and rebuilds the fuel grid and setup tabs
        ' if they are visible.
        If setupFlag = False Then
            If smallTableCheckBox.Checked = True Then
                smallTableFlag = &H1
            Else
                smallTableFlag = &H0
            End If
            If EngineData.smallTableFlag <> smallTableFlag Then
                EngineData.smallTableFlag = smallTableFlag
                WriteSetupBlock()
                If frmMain.frmFuelGrid.Visible = True Then frmMain.frmFuelGrid.SetupWindow()
                If frmSetup.Visible = True Then frmSetup.InitTabs()
                setupSmallTable()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps every second breakpoint: small index i takes large index 2i, so rpm index 3 takes the
    ''' value from index 6. Walking i upward is safe for the two axis arrays, because 2i is never
    ''' below any index already written. Fuel cells go to column 13 plus the load index, so small
    ''' cell (2,1) takes large cell (4,2) and lands at raw(2,14).
    ''' </summary>
    Private Sub convertLargeTableToSmallTable()
        ' shift load index
        Dim ranger As Object
        Dim loadRanger As Object

        ' may want to change this code... only doing load and rpm indexes now.
        For ranger = 0 To SMALL_TABLE_RPM_INDEX_MAX
            arrayData.rpmArray(ranger) = arrayData.rpmArray(ranger * 2)
        Next
        For loadRanger = 0 To SMALL_TABLE_LOAD_INDEX_MAX
            arrayData.loadArray(loadRanger) = arrayData.loadArray(loadRanger * 2)
        Next
        For ranger = 0 To SMALL_TABLE_RPM_INDEX_MAX
            For loadRanger = 0 To SMALL_TABLE_LOAD_INDEX_MAX
                arrayData.fuel.raw(ranger, 13 + loadRanger) = arrayData.fuel.raw(ranger * 2, loadRanger * 2)
            Next
        Next

        ' Sends the whole fuel table, then reloads both grids and reapplies column visibility.
        WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))

        ' loop cell value into window (table grid)
        LoadData(0)
        LoadData(1)
        setupSmallTable()
    End Sub


    ''' <summary>
    ''' Spreads min to max evenly: for min 500, max 6500 and rpmIndex 12, the step is 500 and
    ''' columns 0 to 12 get 500, 1000 … 6500. The ordering check is skipped because the columns are
    ''' rewritten left to right while their right neighbours still hold old values. Columns above
    ''' rpmIndex are left unchanged.
    ''' </summary>
    Private Sub RpmButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim interval As Single
        Dim index As Integer
        Dim max As Single
        Dim min As Single
        Dim value As Single
        index = rpmIndex
        min = frameText(0).myValue
        max = frameText(1).myValue
        If max > min Then
            interval = (max - min) / index
            For x = 0 To index
                value = min + interval * x
                AdjustRpm(value, x, 1, True)
            Next
            WriteTableArrays()
            update3DPlots()
        Else
            frmMain.myMsgBox("Max must be greater than min!", myMsgBoxType.Ok)
        End If
        ' Runs even when the range was rejected, so the dependent windows are refreshed either
        ' way.
        updateLables()
    End Sub

    ''' <summary>
    ''' Same even spread for load, in display units that AdjustLoad converts to ECU units; for
    ''' example, 0 to 100 percent over loadIndex 20 gives a 5 percent step.
    ''' </summary>
    Private Sub LoadButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim interval As Single
        Dim index As Integer
        Dim max As Single
        Dim min As Single
        Dim value As Single
        index = loadIndex
        min = frameText(2).myValue
        max = frameText(3).myValue
        If max > min Then
            interval = (max - min) / index

            For x = 0 To index
                value = min + interval * x
                AdjustLoad(value, x, 0, True)
            Next
            WriteTableArrays()
            update3DPlots()
        Else
            frmMain.myMsgBox("Max must be greater than min!", myMsgBoxType.Ok)
        End If
        updateLables()
    End Sub

    ''' <summary>
    ''' Clears the selection in the other grid, so the selection range used by edits and commands
    ''' always belongs to the grid that has focus.
    ''' </summary>
    Private Sub GridFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            ' grid.tag = (usually) 0 for load (x) or 1 for rpm (y)
            Dim senderGrid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
            Dim gridIndex As Integer = senderGrid.Tag
            Dim x As Integer
            For x = 0 To 1
                If x <> gridIndex Then
                    Grid(x).ClearSelection()
                End If
            Next
            gridWithFocus = gridIndex
        End If
    End Sub

    ''' <summary>
    ''' Places the load grid at y=40 and the rpm grid at y=141 (40 + 101), each three header heights
    ''' tall, with its label centred above it. Column width s is integer division over ColumnCount+1
    ''' because the row header takes the same width. For a 960-pixel grid with 26 columns,
    ''' (960−25)\27 = 34, which is raised to the 42 minimum.
    ''' </summary>
    Private Sub MoveGridFrame()
        Dim buttonWidth As Single = 160
        Dim buttonHeight As Single = 71
        Dim x As Integer
        Dim y As Integer
        Dim a As Single
        Dim s As Single

        a = (Me.ClientSize.Width - buttonWidth * 4) / 2
        If a < 10 Then
            a = 10
        End If
        Dim Offset As Single = 10
        If setupFlag = False Then
            ' loop through x table and y table (columns or rows)
            ' loop through columns
            For y = 0 To 1
                'resize grid
                Grid(y).Location = New Point(10, 40 + (buttonHeight + 30) * y)
                Grid(y).Width = Me.ClientSize.Width - 40
                ' Grid(0)'s header height is used for both grids, so they are always the same
                ' height.
                Grid(y).Height = (Grid(0).ColumnHeadersHeight * 3)

                'resize grid label
                a = Me.ClientSize.Width / 2 - GridLabel(y).Width / 2
                Offset = Grid(y).Top - GridLabel(y).Height
                GridLabel(y).Location = New Point(a, Offset)

                s = (Grid(y).Width - 25) \ (Grid(y).ColumnCount + 1)
                If s < 42 Then
                    s = 42
                End If
                Grid(y).RowHeadersWidth = s
                For x = 0 To Grid(y).ColumnCount - 1
                    Grid(y).Columns(x).Width = s
                Next
            Next
        End If
        moveForm()
    End Sub

    ''' <summary>
    ''' For the load grid, MyTypeFlag is derived again from the engine settings; if it changed,
    ''' setupLoadMaxMin refills the load boxes in the new unit. Cells are then filled as strings:
    ''' load converted from ECU units to pressure (F2) or percent (F1), rpm as stored (F0).
    ''' </summary>
    Public Sub LoadData(ByVal index As Integer)
        Dim type As Byte
        Dim free_X As Integer
        Dim loadFlag As Boolean
        Dim gridMyItem As MyOtherDataGridView
        If index = 0 Then
            type = Grid(0).MyTypeFlag
            If EngineData.loadType = LOAD_TYPE_MAP Then
                If EngineData.systemPressureType = 0 Then
                    Grid(0).MyTypeFlag = 4 'psis  good
                Else
                    Grid(0).MyTypeFlag = 5 'psigs
                End If
            Else
                Grid(0).MyTypeFlag = 0
            End If
            Grid(0).Refresh()
            loadFlag = ((type <> Grid(0).MyTypeFlag))
            If loadFlag = True Then setupLoadMaxMin()
        End If
        gridMyItem = Grid(index)
        For free_X = 0 To gridMyItem.ColumnCount - 1
            If index = 0 Then
                If EngineData.loadType = LOAD_TYPE_MAP Then
                    gridMyItem.Item(free_X, 0).Value = EcuUnitsToPressure(arrayData.loadArray(free_X)).ToString("F2")
                Else
                    gridMyItem.Item(free_X, 0).Value = EcuUnitsToPercent(arrayData.loadArray(free_X)).ToString("F1")
                End If
            Else
                gridMyItem.Item(free_X, 0).Value = arrayData.rpmArray(free_X).ToString("F0")
            End If
        Next
        gridMyItem = Nothing
    End Sub

    ''' <summary>
    ''' Captures the selected column range before the edit, so the value typed into one cell can be
    ''' applied to every selected column in GridCellEndEdit.
    ''' </summary>
    Private Sub GridCellBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As Integer
        Dim senderGrid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        index = senderGrid.Tag
        FindMaxMinSelectedRegion(index)
    End Sub

    ''' <summary>
    ''' The stored value, converted to display units, is the fallback when the cell text cannot be
    ''' read as a Single. The new value is applied to each column from selectedColMin to
    ''' selectedColMax with the ordering check active.
    ''' </summary>
    Private Sub GridCellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim value As Single
        Dim cellOldValue As Single
        Dim index As Integer
        Dim free_X As Integer
        Dim senderGrid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        index = senderGrid.Tag
        Select Case index
            Case 0
                If EngineData.loadType = LOAD_TYPE_MAP Then
                    cellOldValue = EcuUnitsToPressure(arrayData.loadArray(e.ColumnIndex))
                Else
                    cellOldValue = EcuUnitsToPercent(arrayData.loadArray(e.ColumnIndex))
                End If
            Case 1
                cellOldValue = arrayData.rpmArray(e.ColumnIndex)
        End Select
        With Grid(index)
            Try
                ' Converting the cell's Object value to Single throws for non-numeric text; the
                ' catch keeps the old value instead.
                value = .Item(e.ColumnIndex, e.RowIndex).Value
            Catch
                value = cellOldValue
            End Try
        End With
        Select Case index
            Case 0
                For free_X = selectedColMin To selectedColMax
                    AdjustLoad(value, free_X, index)
                Next
                WriteTableArrays()
                update3DPlots()
                updateLables()
            Case 1
                For free_X = selectedColMin To selectedColMax
                    AdjustRpm(value, free_X, index)
                Next
                WriteTableArrays()
                update3DPlots()
                updateLables()
        End Select
    End Sub

    ''' <summary>
    ''' Refreshes every visible window that shows load or rpm breakpoints, since they all read the
    ''' same arrayData arrays.
    ''' </summary>
    Private Sub updateLables()
        If frmSetup.Visible = True Then frmSetup.setupStaged()
        If frmMain.frmFuelGrid.Visible = True Then frmMain.frmFuelGrid.updateLoadRpmLables()
        If frmMain.frmIgnitionGrid.Visible = True Then frmMain.frmIgnitionGrid.updateLoadRpmLables()
        If frmMain.frmDesiredLambdaGrid.Visible = True Then frmMain.frmDesiredLambdaGrid.updateLoadRpmLables()
        If frmFuelAngle.Visible = True Then frmFuelAngle.setupGrids()
    End Sub

    ''' <summary>
    ''' Only visible plots are redrawn; a hidden plot is rebuilt when it is shown again.
    ''' </summary>
    Private Sub update3DPlots()
        If frm3DFuelPlot.Visible = True Then
            frm3DFuelPlot.DrawSurface()
            frm3DFuelPlot.Refresh()
        End If
        If frm3DIgnitionPlot.Visible = True Then
            frm3DIgnitionPlot.DrawSurface()
            frm3DIgnitionPlot.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The grids have a single row, so only column indices matter; for selected columns 3, 7 and 5
    ''' the result is min 3, max 7. With no selection the previous range is kept.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal index As Integer)
        'find min max of selected region
        Dim chk As Integer
        Dim x As Integer
        Dim value As Integer
        chk = Grid(index).GetCellCount(DataGridViewElementStates.Selected)
        If chk <> 0 Then
            selectedColMax = Grid(index).SelectedCells(0).ColumnIndex
            selectedColMin = Grid(index).SelectedCells(0).ColumnIndex
            If chk >= 2 Then
                For x = 1 To chk - 1
                    value = Grid(index).SelectedCells(x).ColumnIndex
                    If selectedColMax < value Then
                        selectedColMax = value
                    End If
                    If selectedColMin > value Then
                        selectedColMin = value
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the displayed value, so the arithmetic happens in display units: 20 with mult 1.1 and
    ''' add 0 becomes 22. Every column in the range is changed, including unselected ones between
    ''' two selected columns. The ordering check stays active.
    ''' </summary>
    Public Sub ModifyLocalGrid(ByVal index As Integer, ByVal add As Single, ByVal mult As Single)
        Dim col As Integer
        Dim newValue As Single
        FindMaxMinSelectedRegion(index)
        For col = selectedColMin To selectedColMax
            newValue = CSng(Grid(index).Item(col, 0).Value * mult + add)
            Select Case index
                Case 0
                    AdjustLoad(newValue, col, index)
                Case 1
                    AdjustRpm(newValue, col, index)
                Case Else
                    MsgBox("Unknown Gird")
            End Select
        Next
        WriteTableArrays()
        update3DPlots()
    End Sub

    ''' <summary>
    ''' Entry point used together with frmMain.SetupAddMultSmooth; it acts on whichever grid last
    ''' received focus.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        ModifyLocalGrid(gridWithFocus, add, mult)
    End Sub

    ''' <summary>
    ''' Smooths the grid with focus, then refreshes the dependent windows.
    ''' </summary>
    Public Sub Smooth()
        SmoothLocalGrid(gridWithFocus)
        updateLables()
    End Sub

    ''' <summary>
    ''' Interpolates linearly between the values at both ends of the selection: columns 2 to 6
    ''' holding 10 and 30 give a step of 5, so 10, 15, 20, 25, 30. A single-column range does
    ''' nothing. The ordering check is skipped, as in the auto-fill buttons.
    ''' </summary>
    Private Sub SmoothLocalGrid(ByVal index As Integer)
        Dim xRange As Integer
        Dim lower As Single
        Dim upper As Single
        Dim interval As Single
        Dim x As Integer
        Dim value As Single
        FindMaxMinSelectedRegion(index)
        xRange = (selectedColMax - selectedColMin)
        If xRange <> 0 Then
            upper = Grid(index).Item(selectedColMax, 0).Value
            lower = Grid(index).Item(selectedColMin, 0).Value
            interval = (upper - lower) / xRange
            For x = selectedColMin To selectedColMax
                value = lower + interval * (x - selectedColMin)
                Select Case index
                    Case 0
                        AdjustLoad(value, x, index, True)
                    Case 1
                        AdjustRpm(value, x, index, True)
                    Case Else
                        MsgBox("Unknown Grid SmoothLocalGrid (Tables)")
                End Select
            Next
            WriteTableArrays()
            update3DPlots()
        End If
    End Sub

    ''' <summary>
    ''' Clamps to 0 to 30000, then requires the value to lie strictly between its neighbours; the
    ''' first column checks only its right neighbour and the last only its left. With neighbours
    ''' 1000 and 2000, 2500 is rejected with a message. The cell is always rewritten from the array,
    ''' so a rejected edit reverts on screen.
    ''' </summary>
    Private Sub AdjustRpm(ByVal value As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal overRideCheckFlag As Boolean = False)
        Dim newValueGood As Boolean = False
        Dim tempValue As Single = value
        If tempValue > 30000 Then tempValue = 30000
        If tempValue < 0 Then tempValue = 0
        If col = 0 Then
            If tempValue < arrayData.rpmArray(col + 1) Then
                newValueGood = True
            End If
        ElseIf col = UBound(arrayData.rpmArray) Then
            If tempValue > arrayData.rpmArray(col - 1) Then
                newValueGood = True
            End If
        Else
            If tempValue < arrayData.rpmArray(col + 1) And tempValue > arrayData.rpmArray(col - 1) Then
                newValueGood = True
            End If
        End If
        If newValueGood = True Or overRideCheckFlag = True Then
            arrayData.rpmArray(col) = tempValue
        Else
            frmMain.myMsgBox("Values must be increasing", myMsgBoxType.Ok)
        End If
        Grid(index).Item(col, 0).Value = arrayData.rpmArray(col).ToString("F0")
    End Sub

    ''' <summary>
    ''' Clamps in display units (0–400 for loadType 0, 0–100 for loadType 1), converts to ECU units,
    ''' and runs the same neighbour check against loadArray in ECU units. On rejection the cell is
    ''' restored from the stored value, so the grid never keeps a value the array lacks.
    ''' </summary>
    Private Sub AdjustLoad(ByVal value As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal overRideCheckFlag As Boolean = False)
        Dim newValueGood As Boolean = False
        Dim tempEcuUnits As Single
        Dim tempValue As Single = value
        Select Case EngineData.loadType
            Case 0 ' Load = pressure
                If tempValue > 400 Then tempValue = 400
                If tempValue < 0 Then tempValue = 0
                tempEcuUnits = PressureToEcuUnits(tempValue)
            Case 1  'Load = MAP percent
                If tempValue > 100 Then tempValue = 100
                If tempValue < 0 Then tempValue = 0
                tempEcuUnits = PercentToEcuUnits(tempValue)
            Case Else
                MsgBox("Unknown loadType")
        End Select
        If col = 0 Then
            If tempEcuUnits < arrayData.loadArray(col + 1) Then
                newValueGood = True
            End If
        ElseIf col = UBound(arrayData.loadArray) Then
            If tempEcuUnits > arrayData.loadArray(col - 1) Then
                newValueGood = True
            End If
        Else
            If tempEcuUnits < arrayData.loadArray(col + 1) And tempEcuUnits > arrayData.loadArray(col - 1) Then
                newValueGood = True
            End If
        End If

        If newValueGood = True Or overRideCheckFlag = True Then
            Select Case EngineData.loadType
                Case 0 ' Load = pressure
                    arrayData.loadArray(col) = tempEcuUnits
                    Grid(index).Item(col, 0).Value = EcuUnitsToPressure(arrayData.loadArray(col))
                Case 1  'Load = MAP percent
                    arrayData.loadArray(col) = tempEcuUnits
                    Grid(index).Item(col, 0).Value = EcuUnitsToPercent(arrayData.loadArray(col))
            End Select
        Else
            frmMain.myMsgBox("Values must be increasing", myMsgBoxType.Ok)
            If EngineData.loadType = LOAD_TYPE_MAP Then
                Grid(index).Item(col, 0).Value = EcuUnitsToPressure(arrayData.loadArray(col))
            Else
                Grid(index).Item(col, 0).Value = EcuUnitsToPercent(arrayData.loadArray(col))
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu's Smooth runs on gridWithFocus, the grid that last received focus.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Sets loadIndex and rpmIndex the same way as setupSmallTable, then fills the load min/max
    ''' boxes from loadArray(0) and loadArray(loadIndex) in display units. The upper limit is 400
    ''' for MAP load and 100 otherwise, the same values AdjustLoad clamps to.
    ''' </summary>
    Private Sub setupLoadMaxMin()
        Dim x As Integer
        Dim tb As MyTextBox
        If EngineData.smallTableFlag = &H1 Then
            loadIndex = SMALL_TABLE_LOAD_INDEX_MAX
            rpmIndex = SMALL_TABLE_RPM_INDEX_MAX
        Else
            loadIndex = UBound(arrayData.loadArray)
            rpmIndex = UBound(arrayData.rpmArray)
        End If
        If EngineData.loadType = LOAD_TYPE_MAP Then
            frameText(3).myValue = EcuUnitsToPressure(arrayData.loadArray(loadIndex))
            frameText(2).myValue = EcuUnitsToPressure(arrayData.loadArray(0))
        Else
            frameText(3).myValue = EcuUnitsToPercent(arrayData.loadArray(loadIndex))
            frameText(2).myValue = EcuUnitsToPercent(arrayData.loadArray(0))
        End If
        For x = 2 To 3
            tb = frameText(x)
            If EngineData.loadType = LOAD_TYPE_MAP Then
                tb.myFormat = "F1"
                tb.myMaxValue = 400
            Else
                tb.myFormat = "F1"
                tb.myMaxValue = 100
            End If
            tb.myMinValue = 0
            tb.Text = (tb.myValue.ToString(tb.myFormat))
            tb.Width = 60
            tb.TextAlign = HorizontalAlignment.Center
            tb = Nothing
        Next
    End Sub
End Class
