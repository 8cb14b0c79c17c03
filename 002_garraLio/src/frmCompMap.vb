''' <summary>
''' Edits the MAP compensation table: a 17-column grid with three rows (the MAP axis, the fuel
''' compensation and the ignition compensation) and two check boxes that switch each compensation
''' on, all read from and written to engineData. SetupWindow restores the saved placement and calls
''' loadData. loadData fills the cells through showValue and then calls setupEnables, which sets the
''' boxes and colours each row by whether it is in use. A finished cell edit is converted to ECU
''' units, limited, stored, shown again and sent with WriteCompArrays. A box toggle stores both
''' enable flags and sends them with WriteSetupBlock. setupFlag is shared by setupEnables and
''' enableCheckChanged, so setting the boxes from engineData is not written back.
''' </summary>
Public Class frmCompMap

    ''' <summary>
    ''' Index of this form's entry in saveWindow, and the value put in windowWithFocus while the
    ''' form is active.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Raised by setupEnables while it sets Checked from engineData, so enableCheckChanged ignores
    ''' those changes made by code.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Row 0 is the MAP axis (mapCompMapArray), row 1 the fuel compensation in percent
    ''' (mapCompFuelArray) and row 2 the ignition compensation in degrees (mapCompIgnitionArray),
    ''' 17 points each.
    ''' </summary>
    Private Const MAP_ROW As Integer = 0
    Private Const FUEL_ROW As Integer = 1
    Private Const IGNITION_ROW As Integer = 2
    Dim frame As MyFrameBox
    Dim WithEvents grid As MyOtherDataGridView
    ''' <summary>
    ''' One label per grid row, indexed by MAP_ROW, FUEL_ROW and IGNITION_ROW; loadData sets their
    ''' texts so the MAP unit follows the pressure setting.
    ''' </summary>
    Dim rowLabel(2) As Label
    Dim fuelEnable As CheckBox
    Dim ignitionEnable As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmCompMapWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        fuelEnable = New CheckBox
        fuelEnable.Text = "Enable Fuel Compensation"
        fuelEnable.AutoSize = True
        fuelEnable.Location = New Point(10, 10)
        ignitionEnable = New CheckBox
        ignitionEnable.Text = "Enable Ignition Compensation"
        ignitionEnable.AutoSize = True
        ignitionEnable.Location = New Point(220, 10)
        Me.Controls.Add(fuelEnable)
        Me.Controls.Add(ignitionEnable)
        ' Both boxes share one handler, which stores both flags whichever box changed.
        AddHandler fuelEnable.CheckedChanged, AddressOf enableCheckChanged
        AddHandler ignitionEnable.CheckedChanged, AddressOf enableCheckChanged

        frame = New MyFrameBox
        frame.Text = "MAP Compensation"
        frame.Location = New Point(10, 40)
        frame.Size = New Size(780, 120)
        Me.Controls.Add(frame)

        grid = New MyOtherDataGridView
        grid.RowCount = 3
        grid.ColumnCount = 17
        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False
        grid.ScrollBars = ScrollBars.None
        Dim col As Integer, row As Integer
        For col = 0 To 16
            grid.Columns(col).Width = 38
            For row = 0 To 2
                grid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        Next
        ' Scroll bars are off, so the grid is sized to its cells plus 3 px: 17 × 38 + 3 = 649 px
        ' wide and three row heights plus 3 px tall.
        grid.Size = New Size(17 * 38 + 3, 3 * grid.Rows(0).Height + 3)
        grid.Location = New Point(100, 25)
        grid.Visible = True
        frame.Controls.Add(grid)

        For row = 0 To 2
            rowLabel(row) = New Label
            rowLabel(row).AutoSize = True
            ' Labels start 3 px below the grid's top at 25 and step by the grid's row height, so
            ' each label sits beside its row.
            rowLabel(row).Location = New Point(10, 28 + row * grid.Rows(0).Height)
            frame.Controls.Add(rowLabel(row))
        Next

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close by the user clears the open flag; the window state is saved on every close.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance and its controls are reused by the next SetupWindow.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Position is restored only for a normal window; width and height are saved by
        ' SaveFormPosition but not restored here.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState
        Me.BackColor = FuelFormsBackGroundColor
        loadData()
    End Sub

    ''' <summary>
    ''' Shows the three rows in the current pressure unit and the enables.
    ''' </summary>
    Public Sub loadData()
        rowLabel(MAP_ROW).Text = IIf(engineData.systemPressureType = PRESSURE_TYPE_PSI, "MAP (psi)", "MAP (kPa)")
        rowLabel(FUEL_ROW).Text = "Fuel (%)"
        rowLabel(IGNITION_ROW).Text = "Ignition (deg)"
        Dim col As Integer, row As Integer
        ' mapCompPoints is used as the last column index, not as a count: a value of 16 fills all
        ' 17 columns.
        For col = 0 To engineData.mapCompPoints
            For row = 0 To 2
                showValue(row, col)
            Next
        Next
        ' Without this, the grid would show its default selected cell as highlighted after
        ' loading.
        grid.ClearSelection()
        setupEnables()
    End Sub

    ''' <summary>
    ''' Without a MAP sensor both enables are locked off, as checkForDisabledSensors treats them.
    ''' </summary>
    Public Sub setupEnables()
        setupFlag = True
        ' Without a MAP sensor the boxes are greyed out but still show the stored flags.
        Dim mapOk As Boolean = Not (engineData.mapSensorType = MAP_SENSOR_TYPE_NONE)
        fuelEnable.Enabled = mapOk
        ignitionEnable.Enabled = mapOk
        fuelEnable.Checked = (engineData.fuelCompMapEnable <> 0)
        ignitionEnable.Checked = (engineData.ignitionCompMapEnable <> 0)
        setupFlag = False
        Dim col As Integer
        For col = 0 To 16
            ' The MAP axis row stays coloured while either compensation is on, because both use
            ' it; each compensation row is greyed when its own box is off.
            grid.Item(col, MAP_ROW).Style.BackColor = IIf(fuelEnable.Checked Or ignitionEnable.Checked, FuelArrayMarkerColor(0), DISABLE_COLOR)
            grid.Item(col, FUEL_ROW).Style.BackColor = IIf(fuelEnable.Checked, FuelArrayMarkerColor(0), DISABLE_COLOR)
            grid.Item(col, IGNITION_ROW).Style.BackColor = IIf(ignitionEnable.Checked, IgnitionArrayMarkerColor(0), DISABLE_COLOR)
        Next
    End Sub

    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub enableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        engineData.fuelCompMapEnable = IIf(fuelEnable.Checked, 1, 0)
        engineData.ignitionCompMapEnable = IIf(ignitionEnable.Checked, 1, 0)
        WriteSetupBlock()
        ' Recolours the rows; its own setupFlag stops the Checked assignments inside it from
        ' calling this handler again.
        setupEnables()
        ' frmSetup shows the same enables and is refreshed only while it is visible.
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If
    End Sub

    Private Sub showValue(ByVal row As Integer, ByVal col As Integer)
        Select Case row
            Case MAP_ROW
                grid.Item(col, row).Value = EcuUnitsToPressure(engineData.mapCompMapArray(col)).ToString("F1")
            Case FUEL_ROW
                ' A negative stored fuel value is shown as 0, since CUShort of a negative Short
                ' would raise an OverflowException.
                grid.Item(col, row).Value = EcuUnitsToPercent(CUShort(Math.Max(engineData.mapCompFuelArray(col), 0S))).ToString("F1")
            Case Else
                grid.Item(col, row).Value = EcuUnitsToAngle(engineData.mapCompIgnitionArray(col)).ToString("F1")
        End Select
    End Sub

    ''' <summary>
    ''' Stores a typed point. The MAP axis must stay strictly increasing against its stored
    ''' neighbours (0 to 300); fuel is clamped to 0 to 500 % and ignition to -20 to 20 deg. A refused
    ''' axis point shows a message and keeps its value. The arrays are then sent.
    ''' </summary>
    Private Sub grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim col As Integer = e.ColumnIndex
        Dim value As Single
        Try
            ' Text that cannot be converted to Single, such as letters or an empty cell, restores
            ' the stored value and skips both the store and the send.
            value = CSng(grid.Item(col, e.RowIndex).Value)
        Catch
            showValue(e.RowIndex, col)
            Exit Sub
        End Try
        Select Case e.RowIndex
            Case MAP_ROW
                ' The value is clamped to 0–300 in display units and then compared with its
                ' neighbours in ECU units.
                Dim ecuValue As Short = PressureToEcuUnits(Math.Max(0, Math.Min(value, 300)))
                ' Each OrElse skips the neighbour lookup at the ends, so column 0 never reads
                ' index -1 and column mapCompPoints never reads beyond it. With neighbours shown
                ' as 40 and 60, typing 50 is accepted, while typing 40 or 70 is refused because
                ' the axis must be strictly increasing.
                If (col = 0 OrElse ecuValue > engineData.mapCompMapArray(col - 1)) And _
                   (col = engineData.mapCompPoints OrElse ecuValue < engineData.mapCompMapArray(col + 1)) Then
                    engineData.mapCompMapArray(col) = ecuValue
                Else
                    frmMain.myMsgBox("MAP axis must be increasing", myMsgBoxType.Ok)
                End If
            Case FUEL_ROW
                engineData.mapCompFuelArray(col) = CShort(PercentToEcuUnits(Math.Max(0, Math.Min(value, 500))))
            Case Else
                engineData.mapCompIgnitionArray(col) = AngleToEcuUnits(Math.Max(-20, Math.Min(value, 20)))
        End Select
        ' The cell is shown again from the array, so a clamped entry such as 650 in the fuel row
        ' comes back as the stored 500 % value, and a refused axis point goes back to its old
        ' value.
        showValue(e.RowIndex, col)
        ' The arrays are sent after every parsed edit, including a refused axis point that changed
        ' nothing.
        WriteCompArrays()
    End Sub

End Class
