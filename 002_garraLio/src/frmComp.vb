Public Class frmComp

    Dim windowNumber As Integer
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Grid 0 is the battery fuel compensation (ms added, 8 to 16 V), grid 1 the barometer fuel
    ''' compensation (percent) and grid 2 the barometer ignition compensation (degrees), each one
    ''' row of 17 points.
    ''' </summary>
    Private Const BATTERY_FUEL As Integer = 0
    Private Const BARO_FUEL As Integer = 1
    Private Const BARO_IGNITION As Integer = 2
    Dim frame(2) As MyFrameBox
    Dim grid(2) As MyOtherDataGridView
    Dim compEnable(2) As CheckBox
    Dim gridWithFocus As Integer
    Dim myColor As Color

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmCompWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        Dim titles() As String = {"Battery Voltage Compensation - Fuel (ms)", "Barometer Compensation - Fuel (%)", "Barometer Compensation - Ignition (deg)"}
        Dim i As Integer
        For i = 0 To 2
            frame(i) = New MyFrameBox
            frame(i).Text = titles(i)
            frame(i).Location = New Point(10, 10 + i * 95)
            frame(i).Size = New Size(780, 88)
            Me.Controls.Add(frame(i))

            compEnable(i) = New CheckBox
            compEnable(i).Text = "Enable"
            compEnable(i).Tag = i
            compEnable(i).Location = New Point(10, 20)
            frame(i).Controls.Add(compEnable(i))
            AddHandler compEnable(i).CheckedChanged, AddressOf compEnableCheckChanged

            grid(i) = New MyOtherDataGridView
            grid(i).Tag = i
            grid(i).RowCount = 1
            grid(i).ColumnCount = 17
            grid(i).MyTypeFlag = CByte(Choose(i + 1, 2, 0, 1))
            grid(i).RowHeadersWidth = 45
            grid(i).ScrollBars = ScrollBars.None
            Dim col As Integer
            For col = 0 To 16
                grid(i).Columns(col).Width = 38
                grid(i).Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                grid(i).Item(col, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
            grid(i).Size = New Size(45 + 17 * 38 + 3, grid(i).ColumnHeadersHeight + grid(i).Rows(0).Height + 3)
            grid(i).Location = New Point(100, 20)
            grid(i).Visible = True
            frame(i).Controls.Add(grid(i))
            AddHandler grid(i).GotFocus, AddressOf gridGotFocus
            AddHandler grid(i).CellEndEdit, AddressOf gridCellEndEdit
        Next i

    End Sub

    ''' <summary>
    ''' frmMain's add/multiply and smooth tools act on the window whose number is in
    ''' windowWithFocus.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState
        Me.BackColor = FuelFormsBackGroundColor
        myColor = FuelArrayMarkerColor(0)

        ' Battery points run 8 to 16 V in 0.5 V steps; barometer points one per psi, or 6.5 kPa.
        grid(BATTERY_FUEL).MyUnitFlag = 2
        grid(BARO_FUEL).MyUnitFlag = IIf(engineData.systemPressureType = PRESSURE_TYPE_PSI, 5, 6)
        grid(BARO_IGNITION).MyUnitFlag = grid(BARO_FUEL).MyUnitFlag
        Dim i As Integer, col As Integer
        For i = 0 To 2
            For col = 0 To 16
                showValue(i, col)
            Next
            grid(i).ClearSelection()
            grid(i).Refresh()
        Next i
        setupEnables()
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

    ''' <summary>
    ''' Sets the boxes from the enables. Barometer compensation is locked off without a barometer
    ''' (no type or no channel), as checkForDisabledSensors treats it. A disabled table is greyed.
    ''' </summary>
    Public Sub setupEnables()
        setupFlag = True
        Dim baroOk As Boolean = Not (engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0)
        compEnable(BARO_FUEL).Enabled = baroOk
        compEnable(BARO_IGNITION).Enabled = baroOk
        compEnable(BATTERY_FUEL).Checked = (engineData.fuelCompBatteryEnable <> 0)
        compEnable(BARO_FUEL).Checked = (engineData.fuelCompBaroEnable <> 0)
        compEnable(BARO_IGNITION).Checked = (engineData.ignitionCompBaroEnable <> 0)
        setupFlag = False
        Dim i As Integer, col As Integer
        For i = 0 To 2
            grid(i).Enabled = compEnable(i).Checked
            For col = 0 To 16
                grid(i).Item(col, 0).Style.BackColor = IIf(compEnable(i).Checked, myColor, DISABLE_COLOR)
            Next
        Next
    End Sub

    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim value As Byte = IIf(DirectCast(sender, CheckBox).Checked, 1, 0)
        Select Case CInt(DirectCast(sender, CheckBox).Tag)
            Case BATTERY_FUEL
                engineData.fuelCompBatteryEnable = value
            Case BARO_FUEL
                engineData.fuelCompBaroEnable = value
            Case BARO_IGNITION
                engineData.ignitionCompBaroEnable = value
        End Select
        WriteSetupBlock()
        setupEnables()
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If
    End Sub

    ''' <summary>
    ''' A point in display units: ms for the battery table, percent and degrees for the barometer.
    ''' </summary>
    Private Function getValue(ByVal index As Integer, ByVal col As Integer) As Single
        Select Case index
            Case BATTERY_FUEL
                Return EcuUnitsToTime(engineData.batteryFuelCompArray(col))
            Case BARO_FUEL
                Return EcuUnitsToPercent(engineData.baroFuelCompArray(col))
            Case Else
                Return EcuUnitsToAngle(engineData.baroIgnCompArray(col))
        End Select
    End Function

    ''' <summary>
    ''' Clamps (battery 0 to 20 ms, barometer fuel 0 to 500 %, ignition -20 to 20 deg), stores the
    ''' point and shows the stored value.
    ''' </summary>
    Private Sub setValue(ByVal index As Integer, ByVal col As Integer, ByVal value As Single)
        Select Case index
            Case BATTERY_FUEL
                engineData.batteryFuelCompArray(col) = TimeToEcuUnits(Math.Max(0, Math.Min(value, 20)))
            Case BARO_FUEL
                engineData.baroFuelCompArray(col) = PercentToEcuUnits(Math.Max(0, Math.Min(value, 500)))
            Case Else
                engineData.baroIgnCompArray(col) = AngleToEcuUnits(Math.Max(-20, Math.Min(value, 20)))
        End Select
        showValue(index, col)
    End Sub

    Private Sub showValue(ByVal index As Integer, ByVal col As Integer)
        grid(index).Item(col, 0).Value = getValue(index, col).ToString(IIf(index = BATTERY_FUEL, "F2", "F1"))
    End Sub

    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        gridWithFocus = CInt(DirectCast(sender, MyOtherDataGridView).Tag)
        Dim i As Integer
        For i = 0 To 2
            If i <> gridWithFocus Then grid(i).ClearSelection()
        Next
    End Sub

    ''' <summary>
    ''' The typed value goes to every selected point of the edited table, then the tables are sent.
    ''' Text that is not a number puts the stored value back.
    ''' </summary>
    Private Sub gridCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim index As Integer = CInt(DirectCast(sender, MyOtherDataGridView).Tag)
        Dim value As Single
        Try
            value = CSng(grid(index).Item(e.ColumnIndex, 0).Value)
        Catch
            value = getValue(index, e.ColumnIndex)
        End Try
        setValue(index, e.ColumnIndex, value)
        For Each cell As DataGridViewCell In grid(index).SelectedCells
            setValue(index, cell.ColumnIndex, value)
        Next
        WriteCompArrays()
    End Sub

    ''' <summary>
    ''' frmMain's add/multiply: every selected point of the table with focus becomes
    ''' value * multValue + addValue.
    ''' </summary>
    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multValue As Single)
        If grid(gridWithFocus).SelectedCells.Count = 0 Then Exit Sub
        For Each cell As DataGridViewCell In grid(gridWithFocus).SelectedCells
            setValue(gridWithFocus, cell.ColumnIndex, getValue(gridWithFocus, cell.ColumnIndex) * multValue + addValue)
        Next
        WriteCompArrays()
    End Sub

    ''' <summary>
    ''' Fills the points between the first and last selected column of the table with focus on a
    ''' straight line between their values.
    ''' </summary>
    Public Sub Smooth()
        Dim colMin As Integer = 16, colMax As Integer = 0
        For Each cell As DataGridViewCell In grid(gridWithFocus).SelectedCells
            colMin = Math.Min(colMin, cell.ColumnIndex)
            colMax = Math.Max(colMax, cell.ColumnIndex)
        Next
        If colMax <= colMin Then Exit Sub
        Dim lower As Single = getValue(gridWithFocus, colMin)
        Dim interval As Single = (getValue(gridWithFocus, colMax) - lower) / (colMax - colMin)
        Dim col As Integer
        For col = colMin To colMax
            setValue(gridWithFocus, col, lower + interval * (col - colMin))
        Next
        WriteCompArrays()
    End Sub

End Class
