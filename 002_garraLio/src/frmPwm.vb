''' <summary>
''' Shows and edits the 8 by 8 PWM duty table of one of eight digital outputs, chosen by the index
''' given to the constructor, along with its two breakpoint arrays and their input types. Controls
''' are built once, by the first SetupWindow call, and setupFlag keeps the event handlers from
''' writing to engineData until then. UpdateText copies engineData into the grids, and updateValues
''' shows the live duty and locates the live operating point. xArray runs down the side, one row per
''' breakpoint, and yArray runs across the bottom, one column per breakpoint, so table cell
''' grid(col, row) pairs yArray(col) with xArray(row). Edits, smoothing and auto fill all store into
''' engineData.pwm(myIndex) through adjustPwmArray or adjustPwmXYArray, then call WritePwm(myIndex).
''' </summary>
Public Class frmPwm

    ''' <summary>
    ''' Index into frmGlobal.saveWindow and the value placed in windowWithFocus; updateForm sets it
    ''' to 37 plus the output index.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow first builds the controls; while it is set, the
    ''' enable and type-combo handlers leave engineData alone, so filling controls during setup
    ''' writes nothing back.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Output index 0 to 7, used for the title, the window number and every engineData.pwm,
    ''' digitalOutputType and realTimeData.pwmDuty access.
    ''' </summary>
    Private myIndex As Integer

    'Drawing stuff
    Private frame(2) As MyFrameBox
    ''' <summary>
    ''' 8 by 8 duty table; column c belongs to yArray(c) and row r to xArray(r), matching
    ''' engineData.pwm(myIndex).array(c, r).
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    ''' <summary>
    ''' One column of eight rows showing xArray, placed in the frame titled "y Axis"; xArray is kept
    ''' decreasing from row 0 downwards.
    ''' </summary>
    Private WithEvents xGrid As MyOtherDataGridView
    ''' <summary>
    ''' One row of eight columns showing yArray, placed in the frame titled "x Axis"; yArray is kept
    ''' increasing from column 0 rightwards.
    ''' </summary>
    Private WithEvents yGrid As MyOtherDataGridView
    ''' <summary>
    ''' Index 0 selects xType and index 1 selects yType; items come straight from pwmTypeArray, so a
    ''' type code is also the combo's SelectedIndex.
    ''' </summary>
    Private typeCombo(1) As MyComboBox
    Private pwmEnable As CheckBox
    Private pwmLabel As Label
    ''' <summary>
    ''' Bounding box of the last selection, shared by all three grids: the main grid sets rows and
    ''' columns, xGrid sets only rows and yGrid only columns, and an empty selection keeps the old
    ''' values.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' Grid that last got focus, one of the constants below; Smooth acts on this grid, and
    ''' activating the form resets it to NO_GRID.
    ''' </summary>
    Private gridWithFocus As Byte
    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const X_GRID As Integer = 2
    Private Const Y_GRID As Integer = 3

    ''' <summary>
    ''' Column (Y) and row (X) indices of the four cells around the live operating point, found by
    ''' pwmLookup and painted by HighlightGrid.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte
    ''' <summary>
    ''' Live inputs for the two axes, already in ECU units from pwmPickValue so they compare
    ''' directly with stored breakpoints.
    ''' </summary>
    Private xValue As Single
    Private yValue As Single
    ''' <summary>
    ''' Position of the live-point cross in main grid client coordinates; -10 places it outside the
    ''' grid when its cell isn't displayed.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Private PenB2 As New Pen(Color.Blue, 2)

    ''' <summary>
    ''' Auto Fill group: afText(0) is Max and afText(1) is Min; afButton(0) fills xArray and
    ''' afButton(1) fills yArray.
    ''' </summary>
    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    ''' <summary>
    ''' typeFlag becomes the output index and updateForm sets windowNumber and the title here, but
    ''' the grids, combos and check box are only created by the first SetupWindow call, so any
    ''' method that touches them needs that call first.
    ''' </summary>
    Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        myIndex = typeFlag
        ' The font is set before any control is built: set later, under SuspendLayout, Mono
        ' scales the built grids to it when the layout resumes.
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        updateForm()

        setupFlag = True

        Me.DoubleBuffered = True

    End Sub

    ''' <summary>
    ''' Sets windowNumber (37 to 44 for outputs 0 to 7) and builds the title from the trimmed output
    ''' name in engineData; SetupWindow calls it again at its end so a renamed output shows. An
    ''' index outside 0 to 7 leaves windowNumber unchanged.
    ''' </summary>
    Public Sub updateForm()

        Select Case myIndex

            Case 0
                windowNumber = 37
                Me.Text = "Digital Output #1 (" & Trim(frmGlobal.engineData.digitalOutputName(0).nameString) & ") - PWM Table "

            Case 1
                windowNumber = 38
                Me.Text = "Digital Output #2 (" & Trim(frmGlobal.engineData.digitalOutputName(1).nameString) & ") - PWM Table "

            Case 2
                windowNumber = 39
                Me.Text = "Digital Output #3 (" & Trim(frmGlobal.engineData.digitalOutputName(2).nameString) & ") - PWM Table "

            Case 3
                windowNumber = 40
                Me.Text = "Digital Output #4 (" & Trim(frmGlobal.engineData.digitalOutputName(3).nameString) & ") - PWM Table "

            Case 4
                windowNumber = 41
                Me.Text = "Digital Output #5 (" & Trim(frmGlobal.engineData.digitalOutputName(4).nameString) & ") - PWM Table "

            Case 5
                windowNumber = 42
                Me.Text = "Digital Output #6 (" & Trim(frmGlobal.engineData.digitalOutputName(5).nameString) & ") - PWM Table "

            Case 6
                windowNumber = 43
                Me.Text = "Digital Output #7 (" & Trim(frmGlobal.engineData.digitalOutputName(6).nameString) & ") - PWM Table "

            Case 7
                windowNumber = 44
                Me.Text = "Digital Output #8 (" & Trim(frmGlobal.engineData.digitalOutputName(7).nameString) & ") - PWM Table "

            Case Else
                Debug.Print("----- Unknown PWM grid -----")
                Me.Text = "Unknow PWM Grid"

        End Select

    End Sub

    ''' <summary>
    ''' Publishes this window's number as windowWithFocus and clears gridWithFocus, so Smooth needs
    ''' a grid to be clicked again; the 3D surface is redrawn only after windowWithFocus has been
    ''' updated.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Select Case myIndex

            Case 0
                frmGlobal.windowWithFocus = 37

            Case 1
                frmGlobal.windowWithFocus = 38

            Case 2
                frmGlobal.windowWithFocus = 39

            Case 3
                frmGlobal.windowWithFocus = 40

            Case 4
                frmGlobal.windowWithFocus = 41

            Case 5
                frmGlobal.windowWithFocus = 42

            Case 6
                frmGlobal.windowWithFocus = 43

            Case 7
                frmGlobal.windowWithFocus = 44

            Case Else
                MsgBox("unknown Case")
        End Select

        gridWithFocus = NO_GRID

        If frmGlobal.frm3dGraph.Visible Then frmGlobal.frm3dGraph.reDrawSurface()

    End Sub

    ''' <summary>
    ''' Sets windowWithFocus back to 0 whenever this form loses activation.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        frmGlobal.windowWithFocus = 0

    End Sub

    ''' <summary>
    ''' Only a user close marks the window as not open in saveWindow, while the window state is
    ''' saved for every close reason. With overrideDisposeFlag set, the close is cancelled and the
    ''' form only hidden, so this instance and its built controls are reused by the next
    ''' SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'Be carefull with closing, you want to hide the window unless the program is actually terminating. Use this when the Event is CLOSING
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = WindowState

        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Marks the window open and restores its saved position in Normal state with a fixed 665 by
    ''' 360 client area. It then either builds the controls once under suspended layout or refreshes
    ''' the existing ones. setupFlag is cleared before UpdateText, so any Enable handler that
    ''' UpdateText triggers finds no change against engineData and only refreshes frmMain's PWM
    ''' checks.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(665, 360)
        End If

        WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        If setupFlag Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateText()
            Me.ResumeLayout()
        Else
            ' On later calls the grids already exist, so only values, combo selections and cell
            ' colours are refreshed.
            UpdateText()
            setupEnables()
        End If

        Me.Visible = True

        updateForm()

    End Sub

    ''' <summary>
    ''' Saves bounds only in Normal state, so a minimized or maximized form never overwrites the
    ''' position SetupWindow restores.
    ''' </summary>
    Public Sub SaveFormPosition()

        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Puts each combo on its stored type and colours every cell of all three grids Aquamarine when
    ''' the output is enabled, else DISABLE_COLOR; the end-edit handlers and HighlightGrid use the
    ''' same Aquamarine as the enabled colour.
    ''' </summary>
    Private Sub setupEnables()

        typeCombo(0).SelectedIndex = frmGlobal.engineData.pwm(myIndex).xType
        typeCombo(1).SelectedIndex = frmGlobal.engineData.pwm(myIndex).yType

        Dim cellColor As Color

        If frmGlobal.engineData.pwm(myIndex).enable > 0 Then
            cellColor = Color.Aquamarine
        Else
            cellColor = DISABLE_COLOR
        End If

        For cols = 0 To grid.ColumnCount - 1
            For rows = 0 To grid.RowCount - 1
                grid(cols, rows).Style.BackColor = cellColor
            Next
        Next

        For cols = 0 To xGrid.ColumnCount - 1
            For rows = 0 To xGrid.RowCount - 1
                xGrid(cols, rows).Style.BackColor = cellColor
            Next
        Next

        For cols = 0 To yGrid.ColumnCount - 1
            For rows = 0 To yGrid.RowCount - 1
                yGrid(cols, rows).Style.BackColor = cellColor
            Next
        Next

    End Sub

    ''' <summary>
    ''' Builds every control once: frame(1) on the left holds xGrid and the first combo, frame(0) to
    ''' its right holds the table, check box and live label, frame(2) under frame(0) holds yGrid and
    ''' the second combo, and the Auto Fill frame sits under frame(1). Each frame is placed from the
    ''' one before it, so changing a grid's cell size moves the frames that follow.
    ''' </summary>
    Private Sub SetupFrame()

        frame(0) = New MyFrameBox
        Me.Controls.Add(frame(0))
        frame(0).Text = "PWM Duty Cycle (%)"

        frame(1) = New MyFrameBox
        Me.Controls.Add(frame(1))
        frame(1).Text = "y Axis"

        frame(2) = New MyFrameBox
        Me.Controls.Add(frame(2))
        frame(2).Text = "x Axis"

        'GRID SETUP
        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)

        grid.RowCount = 8
        grid.ColumnCount = 8
        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False
        grid.Visible = True

        Dim gridHeight, gridWidth As Single

        gridHeight = grid.Rows(0).Height
        gridWidth = 50

        ' Eight 50-pixel columns and eight rows of the default row height, each plus 8 pixels of
        ' border.
        grid.Size = New Point(gridWidth * 8 + 8, gridHeight * 8 + 8)

        For cols = 0 To grid.ColumnCount - 1
            grid.Columns(cols).Width = gridWidth
            For rows = 0 To grid.RowCount - 1
                grid(cols, rows).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                grid(cols, rows).Style.Format = "F0"
            Next
        Next

        xGrid = New MyOtherDataGridView
        frame(1).Controls.Add(xGrid)
        xGrid.RowCount = 8
        xGrid.ColumnCount = 1
        xGrid.RowHeadersVisible = False
        xGrid.ColumnHeadersVisible = False
        xGrid.Visible = True
        xGrid.ScrollBars = ScrollBars.None

        gridHeight = xGrid.Rows(0).Height
        gridWidth = 105

        xGrid.Size = New Point(gridWidth + 5, gridHeight * 8 + 8)

        For cols = 0 To xGrid.ColumnCount - 1
            xGrid.Columns(cols).Width = gridWidth
            For rows = 0 To xGrid.RowCount - 1
                xGrid(cols, rows).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                xGrid(cols, rows).Style.Format = "F0"
            Next
        Next

        yGrid = New MyOtherDataGridView
        frame(2).Controls.Add(yGrid)
        yGrid.RowCount = 1
        yGrid.ColumnCount = 8
        yGrid.RowHeadersVisible = False
        yGrid.ColumnHeadersVisible = False
        yGrid.Visible = True
        yGrid.ScrollBars = ScrollBars.None

        gridHeight = xGrid.Rows(0).Height
        gridWidth = 50

        yGrid.Size = New Point(gridWidth * 8 + 8, gridHeight + 8)

        For cols = 0 To yGrid.ColumnCount - 1
            yGrid.Columns(cols).Width = gridWidth
            For rows = 0 To yGrid.RowCount - 1
                yGrid(cols, rows).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                yGrid(cols, rows).Style.Format = "F0"
            Next
        Next

        grid.Location = New Point(10, 45)
        xGrid.Location = New Point(10, 45)
        yGrid.Location = New Point(10, 20)

        ' Stretches xGrid to frame(1)'s width at this point less 20 pixels, and its single column
        ' to that less 10.
        xGrid.Width = frame(1).Width - 20
        xGrid.Columns(0).Width = xGrid.Width - 10

        frame(1).Location = New Point(10, 10)
        ' frame(0) wraps the table with 25 extra pixels of width and 10 below; frame(1) takes the
        ' same height so the two sit level.
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(200, frame(0).Height)

        frame(0).Location = New Point(frame(1).Right + 10, 10)

        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)

        frame(2).Size = New Point(frame(0).Width, gridHeight + 70)

        ' Combos
        For cobo = 0 To 1

            typeCombo(cobo) = New MyComboBox
            typeCombo(cobo).Items.Clear()
            typeCombo(cobo).MyFormatFlag = TextFormatFlags.HorizontalCenter
            typeCombo(cobo).Tag = cobo

            ' Items are added in pwmTypeArray order, so item n must be type code n for the
            ' SelectedIndex-to-type mapping to hold.
            For index = 0 To UBound(pwmTypeArray)
                typeCombo(cobo).Items.Add(pwmTypeArray(index))
            Next

        Next

        typeCombo(0).Width = frame(1).Width - 20
        typeCombo(1).Width = typeCombo(0).Width

        ' Attached before setupEnables sets SelectedIndex; setupFlag is still set then, so the
        ' handler ignores those changes.
        AddHandler typeCombo(0).SelectedIndexChanged, AddressOf Me.typeComboSelectedIndexChanged
        AddHandler typeCombo(1).SelectedIndexChanged, AddressOf Me.typeComboSelectedIndexChanged

        frame(1).Controls.Add(typeCombo(0))
        typeCombo(0).Location = New Point(10, 20)

        frame(2).Controls.Add(typeCombo(1))
        typeCombo(1).Location = New Point(frame(2).Width / 2 - typeCombo(1).Width / 2, yGrid.Top + yGrid.Height + 10)

        pwmEnable = New CheckBox
        frame(0).Controls.Add(pwmEnable)
        pwmEnable.Text = "Enable"
        pwmEnable.Location = New Point(10, 15)

        AddHandler pwmEnable.CheckedChanged, AddressOf pwmEnableCheckChanged

        pwmLabel = New Label
        frame(0).Controls.Add(pwmLabel)
        pwmLabel.AutoSize = True
        pwmLabel.Text = "Current Value "
        pwmLabel.Location = New Point(pwmEnable.Right + 10, 15)

        ' Focus handlers record which grid is active and clear the other grids' selections.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler xGrid.GotFocus, AddressOf xgridGotFocus
        AddHandler yGrid.GotFocus, AddressOf ygridGotFocus

        setupEnables()

        ' Drops the current-cell selection left by building, so all three grids start with nothing
        ' selected.
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()

        'Auto Fill Frame
        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"
        afFrame.Location = New Point(frame(1).Left, frame(1).Bottom + 10)

        afFrame.Size = New Point(frame(1).Width, frame(2).Height)

        For index = 0 To 1

            afButton(index) = New Button
            afFrame.Controls.Add(afButton(index))
            afButton(index).AutoSize = True
            afButton(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afButton(index).Tag = index
            AddHandler afButton(index).Click, AddressOf Me.afbuttonClick

            afText(index) = New MyTextBox
            afFrame.Controls.Add(afText(index))
            afText(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afText(index).TextAlign = HorizontalAlignment.Center
            ' Typed auto fill limits are held to plus or minus 30000; adjustPwmXYArray then clamps
            ' each value to its axis type's range.
            afText(index).myMaxValue = 30000
            afText(index).myMinValue = -30000

            afLabel(index) = New Label
            afFrame.Controls.Add(afLabel(index))
            afLabel(index).AutoSize = True
            afLabel(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)

        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"

        afButton(0).Text = "y Axis"
        afButton(1).Text = "x Axis"

        afButton(0).Width = 40
        afButton(1).Width = 40

        afText(0).Width = 65
        afText(1).Width = 65

        ' Default range that auto fill spreads over the eight breakpoints.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)

        afButton(0).Location = New Point(10, 60)
        afButton(1).Location = New Point(afButton(0).Right + 10, 60)

        'Adjust text box location up by offset to align in grouping
        afText(0).Location = New Point(60, (15 - LabelToTextBoxOffset))
        afText(1).Location = New Point(60, (40 - LabelToTextBoxOffset))

    End Sub

    ''' <summary>
    ''' With the output enabled, shows the live duty from realTimeData.pwmDuty in percent and moves
    ''' the lookup highlight and cross; with it disabled, blanks the label and leaves the cell
    ''' highlights as they are.
    ''' </summary>
    Public Sub updateValues()

        If frmGlobal.engineData.pwm(myIndex).enable > 0 Then
            pwmLabel.Text = "Current Value " & EcuUnitsToPwm(realTimeData.pwmDuty(myIndex)).ToString("F1")
            pwmLookup()
        Else
            pwmLabel.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Copies engineData.pwm(myIndex) into all three grids as formatted strings, syncs the Enable
    ''' box, then refreshes the live display; Smooth and the type and auto fill handlers call it
    ''' after changing engineData so the grids show what was stored.
    ''' </summary>
    Private Sub UpdateText()

        For cols = 0 To grid.ColumnCount - 1
            For rows = 0 To grid.RowCount - 1
                grid(cols, rows).Value = (EcuUnitsToPwm(engineData.pwm(myIndex).array(cols, rows)).ToString("F1"))
            Next
        Next

        For rows = 0 To xGrid.RowCount - 1
            xGrid(0, rows).Value = decodeEcuData(engineData.pwm(myIndex).xArray(rows), engineData.pwm(myIndex).xType)
        Next

        For cols = 0 To yGrid.ColumnCount - 1
            yGrid(cols, 0).Value = decodeEcuData(engineData.pwm(myIndex).yArray(cols), engineData.pwm(myIndex).yType)
        Next

        If frmGlobal.engineData.pwm(myIndex).enable > 0 Then
            pwmEnable.Checked = True
        Else
            pwmEnable.Checked = False
        End If

        updateValues()

    End Sub

    ''' <summary>
    ''' Formats a stored breakpoint by axis type: RPM is shown as stored, battery is stored in
    ''' hundredths of a volt (1250 shows as 12.50), and the other types go through the unit
    ''' converters. Unknown types show TBD.
    ''' </summary>
    Private Function decodeEcuData(ByVal data As Short, ByVal dataType As Byte) As String

        Dim displayString As String

        displayString = ""

        Select Case dataType
            Case PWM_TYPE_RPM
                displayString = data.ToString("F0")
            Case PWM_TYPE_BATTERY_VOLT
                displayString = (data / 100.0).ToString("F2")
            Case PWM_TYPE_TPS
                displayString = EcuUnitsToPercent(data).ToString("F1")
            Case PWM_TYPE_MAP
                displayString = EcuUnitsToPressure(data).ToString("F1")
            Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                displayString = EcuUnitsToTemperature(data).ToString("F0")
            Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                displayString = EcuUnitsToVolts(data).ToString("F2")
            Case PWM_TYPE_ANALOG_8
                displayString = EcuUnitsToVolts(data).ToString("F2")
            Case PWM_TYPE_FREQ_1 To PWM_TYPE_FREQ_4
                displayString = EcuUnitsToFrequency(data).ToString("F1")
            Case Else
                displayString = "TBD"
        End Select

        Return displayString

    End Function

    ''' <summary>
    ''' This returns a stored breakpoint in display units for its type, without rounding.
    ''' </summary>
    Private Function ecuDataToDisplayValue(ByVal data As Short, ByVal dataType As Byte) As Single

        ' Same conversions as decodeEcuData but numeric, with RPM and unlisted types returning the
        ' stored number itself; the axis end-edit handlers use it to fall back to the old
        ' breakpoint when an entry can't be read as a number.
        Select Case dataType
            Case PWM_TYPE_BATTERY_VOLT
                Return data / 100.0
            Case PWM_TYPE_TPS
                Return EcuUnitsToPercent(data)
            Case PWM_TYPE_MAP
                Return EcuUnitsToPressure(data)
            Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                Return EcuUnitsToTemperature(data)
            Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_8
                Return EcuUnitsToVolts(data)
            Case PWM_TYPE_FREQ_1 To PWM_TYPE_FREQ_4
                Return EcuUnitsToFrequency(data)
            Case Else
                Return data
        End Select

    End Function

    ''' <summary>
    ''' After setup, a real change of the Enable box stores the new flag and switches the output's
    ''' digitalOutputType to table PWM on enable, or to off on disable. It then rewrites the digital
    ''' output arrays, refreshes frmDigitalOutput if shown, writes the PWM table and recolours the
    ''' grids. frmMain's PWM checks are refreshed on every call, even during setup.
    ''' </summary>
    Private Sub pwmEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim newEnable As Byte

        If setupFlag = False Then

            If pwmEnable.Checked Then
                newEnable = 1
            Else
                newEnable = 0
            End If

            ' Comparing first means a Checked value that UpdateText sets to match engineData
            ' writes nothing.
            If engineData.pwm(myIndex).enable <> newEnable Then
                'If PWM is disable while the digital output is set to slave PWM mode
                'change digital output to off

                engineData.pwm(myIndex).enable = newEnable

                If newEnable = 1 Then
                    If engineData.digitalOutputType(myIndex) <> DIGITAL_OUTPUT_TYPE_TABLE_PWM Then
                        engineData.digitalOutputType(myIndex) = DIGITAL_OUTPUT_TYPE_TABLE_PWM
                        WriteDigitalArrays()
                        If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
                    End If
                Else
                    If engineData.digitalOutputType(myIndex) <> DIGITAL_OUTPUT_TYPE_OFF Then
                        engineData.digitalOutputType(myIndex) = DIGITAL_OUTPUT_TYPE_OFF
                        WriteDigitalArrays()
                        If frmDigitalOutput.Visible Then
                            frmDigitalOutput.reBuildCombo(myIndex)
                            frmDigitalOutput.UpdateForm()
                        End If
                    End If
                End If

                WritePwm(myIndex)
                setupEnables()
            End If

        End If

        frmMain.setupPwmChecks()

    End Sub

    ''' <summary>
    ''' Both combos share this handler, so each is compared to its stored type. Only an axis whose
    ''' type really changed is reset to default breakpoints, redisplayed and written; its old
    ''' breakpoints are replaced, not converted.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then

            If engineData.pwm(myIndex).xType <> typeCombo(0).SelectedIndex Then

                engineData.pwm(myIndex).xType = typeCombo(0).SelectedIndex
                setupDefaultAxis(engineData.pwm(myIndex).xType, 0)
                UpdateText()
                WritePwm(myIndex)

            End If

            If engineData.pwm(myIndex).yType <> typeCombo(1).SelectedIndex Then

                engineData.pwm(myIndex).yType = typeCombo(1).SelectedIndex
                setupDefaultAxis(engineData.pwm(myIndex).yType, 1)
                UpdateText()
                WritePwm(myIndex)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds eight evenly spread breakpoints for a type in increasing order, then stores them
    ''' reversed into xArray (myAxis 0, decreasing) or unchanged into yArray (myAxis 1). For
    ''' example, RPM gives 0, 1000 ... 7000, so xArray becomes 7000 down to 0. Temperature gives
    ''' -40, -10 ... 170, and battery gives 800 to 1500, shown as 8.00 to 15.00 V. Unlisted types,
    ''' including the frequency inputs, get 0, 10 ... 70 as stored.
    ''' </summary>
    Private Sub setupDefaultAxis(ByVal myType As Byte, ByVal myAxis As Byte)

        ' Nine slots are declared, but only indices 0 to arrayMax (7) are filled or read.
        Dim tempIntArray(8) As Short
        Dim arrayMax As Byte

        arrayMax = 7

        For cols = 0 To arrayMax

            Select Case myType
                Case PWM_TYPE_RPM
                    tempIntArray(cols) = 1000 * cols
                Case PWM_TYPE_TPS
                    ' TPS steps are 100/7, about 14.29 percent, so the eighth point lands on 100.
                    tempIntArray(cols) = PercentToEcuUnits(100 / arrayMax * cols)
                Case PWM_TYPE_MAP

                    If engineData.systemPressureType = 0 Then
                        ' ABSOLUTE PRESSURE array
                        tempIntArray(cols) = PressureToEcuUnits(14.7 / arrayMax * cols)
                    Else
                        ' GAUGE PRESSURE array
                        tempIntArray(cols) = PressureToEcuUnits(101 / arrayMax * cols)
                    End If

                Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                    tempIntArray(cols) = TemperatureToEcuUnits(-40 + cols * 30)
                Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                    tempIntArray(cols) = VoltsToEcuUnits(cols / arrayMax * 5, 5)
                Case PWM_TYPE_ANALOG_8
                    ' Analog 8 uses a 22 V range and the others 5 V, the same as in
                    ' adjustPwmXYArray and pwmPickValue.
                    tempIntArray(cols) = VoltsToEcuUnits(cols / arrayMax * 22, 22)
                Case PWM_TYPE_BATTERY_VOLT
                    tempIntArray(cols) = (800 + 100 * cols)
                Case Else
                    tempIntArray(cols) = (cols * 10)
            End Select

        Next cols

        For rows = 0 To arrayMax

            If myAxis = 0 Then
                engineData.pwm(myIndex).xArray(rows) = tempIntArray(arrayMax - rows)
            Else
                engineData.pwm(myIndex).yArray(rows) = tempIntArray(rows)
            End If

        Next rows


    End Sub

    ''' <summary>
    ''' Leaves a visible selection only in the grid that Smooth will now act on.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        xGrid.ClearSelection()
        yGrid.ClearSelection()
        gridWithFocus = MAIN_GRID

    End Sub

    Private Sub xgridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        grid.ClearSelection()
        yGrid.ClearSelection()
        gridWithFocus = X_GRID

    End Sub

    Private Sub ygridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        xGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = Y_GRID

    End Sub

    ''' <summary>
    ''' Whitens the cell being edited and records the selection box now, because Grid_CellEndEdit
    ''' writes the typed value into every cell of that box.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()

    End Sub

    ''' <summary>
    ''' Restores the cell colour, reads the typed duty, writes it into every cell of the box found
    ''' at begin edit and sends the table. The box is the bounding rectangle, so selecting cells
    ''' (1,1) and (3,3) also fills (2,2) and every other cell between them.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit

        Dim rows, cols As Integer
        Dim cellColor As Color
        Dim pwm As Single

        If engineData.pwm(myIndex).enable > 0 Then
            cellColor = Color.Aquamarine
        Else
            cellColor = DISABLE_COLOR
        End If

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = cellColor

        ' A non-numeric entry makes the implicit conversion throw; the catch uses the cell's
        ' stored duty, so the cell is simply rewritten with its old value.
        Try
            pwm = grid(e.ColumnIndex, e.RowIndex).Value
        Catch
            pwm = EcuUnitsToPwm(engineData.pwm(myIndex).array(e.ColumnIndex, e.RowIndex))
        End Try

        For rows = selectedRowMin To selectedRowMax
            For cols = selectedColMin To selectedColMax
                adjustPwmArray(pwm, cols, rows)
            Next
        Next

        WritePwm(myIndex)

    End Sub

    ''' <summary>
    ''' Converts a duty in percent to the stored byte, stores it and displays that byte converted
    ''' back, so the cell shows the duty as it was actually stored after rounding.
    ''' </summary>
    Private Function adjustPwmArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Byte

        Dim myByte As Byte

        myByte = PwmToEcuUnits(value)

        engineData.pwm(myIndex).array(col, row) = myByte
        grid(col, row).Value = EcuUnitsToPwm(myByte).ToString("F1")

        Return myByte

    End Function

    ''' <summary>
    ''' Scans the main grid's selected cells for the smallest and largest row and column. For
    ''' example, cells (col 2, row 5) and (col 4, row 1) give rows 1 to 5 and columns 2 to 4.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()

        Dim count, rows, cols As Integer

        count = grid.GetCellCount(DataGridViewElementStates.Selected)

        If count <> 0 Then

            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex

            If count >= 2 Then

                For index As Integer = 1 To count - 1

                    rows = grid.SelectedCells(index).RowIndex
                    cols = grid.SelectedCells(index).ColumnIndex

                    If selectedRowMax < rows Then selectedRowMax = rows
                    If selectedRowMin > rows Then selectedRowMin = rows

                    If selectedColMax < cols Then selectedColMax = cols
                    If selectedColMin > cols Then selectedColMin = cols

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Row-only version for xGrid; it leaves the column bounds as they were.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()

        ' This is 1D selection routine

        Dim count, rows As Integer

        count = xGrid.GetCellCount(DataGridViewElementStates.Selected)

        If count <> 0 Then

            selectedRowMax = xGrid.SelectedCells(0).RowIndex
            selectedRowMin = xGrid.SelectedCells(0).RowIndex

            If count >= 2 Then

                For index As Integer = 1 To count - 1

                    rows = xGrid.SelectedCells(index).RowIndex

                    If selectedRowMax < rows Then selectedRowMax = rows
                    If selectedRowMin > rows Then selectedRowMin = rows

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Column-only version for yGrid; it leaves the row bounds as they were.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()

        ' This is 1D selection routine

        Dim count, cols As Integer

        count = yGrid.GetCellCount(DataGridViewElementStates.Selected)

        If count <> 0 Then

            selectedColMax = yGrid.SelectedCells(0).ColumnIndex
            selectedColMin = yGrid.SelectedCells(0).ColumnIndex

            If count >= 2 Then

                For index As Integer = 1 To count - 1

                    cols = yGrid.SelectedCells(index).ColumnIndex

                    If selectedColMax < cols Then selectedColMax = cols
                    If selectedColMin > cols Then selectedColMin = cols

                Next

            End If

        End If

    End Sub

    ''' <summary>
    ''' Linearly fills the selection in the grid that last had focus from its end values, then
    ''' writes the table and redisplays it. In the main grid, a one-row or one-column selection is
    ''' interpolated along its length. A larger box first interpolates its top and bottom rows
    ''' between the corner cells, then each column between those rows. For example, rows 2 to 5 and
    ''' columns 1 to 4 keep the four corners and fill everything else bilinearly.
    ''' </summary>
    Public Sub Smooth()

        Dim flag As Boolean

        Select Case gridWithFocus

            Case NO_GRID

                MsgBox("No grid")

            Case MAIN_GRID

                FindMaxMinSelectedRegion()

                ' A single cell has equal bounds both ways, and SmoothRow returns at once for a
                ' zero span.
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    ' All top and bottom rows
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                    ' With exactly two rows, the row passes have already set every cell, so
                    ' columns are filled only when rows lie between them.
                    If (selectedRowMin + 1) < selectedRowMax Then
                        ' Fill in the columns
                        For col = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If

                flag = WritePwm(myIndex)
                UpdateText()

            Case X_GRID

                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)
                flag = WritePwm(myIndex)
                UpdateText()

            Case Y_GRID

                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)
                flag = WritePwm(myIndex)
                UpdateText()

            Case Else

                MsgBox("Unknown ")

        End Select  'cases

    End Sub

    ''' <summary>
    ''' Reads a column run's end cells from the grid, so it works in displayed percent, and writes
    ''' evenly spaced values through adjustPwmArray. For example, rows 0 to 3 holding 10 and 40 give
    ''' a slope of 10 and values 10, 20, 30, 40.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)

        Dim slope, temp, max, min As Single

        temp = rowMax - rowMin

        If temp = 0 Then Exit Sub

        max = grid(col, rowMax).Value
        min = grid(col, rowMin).Value

        slope = (max - min) / temp

        For rows = rowMin To rowMax
            temp = min + slope * (rows - rowMin)
            adjustPwmArray(temp, col, rows)
        Next

    End Sub

    ''' <summary>
    ''' Same as SmoothCol, along one row of the main grid.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)

        Dim slope, temp, max, min As Single

        temp = colMax - colMin

        If temp = 0 Then Exit Sub

        max = grid(colMax, row).Value
        min = grid(colMin, row).Value

        slope = (max - min) / temp

        For cols = colMin To colMax
            temp = min + slope * (cols - colMin)
            adjustPwmArray(temp, cols, row)
        Next

    End Sub

    ''' <summary>
    ''' Interpolates xArray rows from the displayed end values. It passes overRideCheck because each
    ''' point is compared with a lower neighbour that still holds its old value, which could fail
    ''' the decreasing check.
    ''' </summary>
    Private Sub SmoothX(ByVal rowMin As Integer, ByVal rowMax As Integer)

        Dim slope, temp, max, min As Single

        temp = rowMax - rowMin

        If temp = 0 Then Exit Sub

        max = xGrid(0, rowMax).Value
        min = xGrid(0, rowMin).Value

        slope = (max - min) / temp

        For rows = rowMin To rowMax
            temp = min + slope * (rows - rowMin)
            adjustPwmXYArray(temp, rows, True, True)
        Next

    End Sub

    ''' <summary>
    ''' Same as SmoothX for yArray columns; overRideCheck skips the increasing check against
    ''' neighbours not yet rewritten.
    ''' </summary>
    Private Sub SmoothY(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim slope, temp, max, min As Single

        temp = colMax - colMin

        If temp = 0 Then Exit Sub

        max = yGrid(colMax, 0).Value
        min = yGrid(colMin, 0).Value

        slope = (max - min) / temp

        For cols = colMin To colMax
            temp = min + slope * (cols - colMin)
            adjustPwmXYArray(temp, cols, False, True)
        Next

    End Sub

    ''' <summary>
    ''' Menu entry for Smooth; a grid must have had focus since the form was last activated.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Records the selected rows, which xGrid_CellEndEdit then applies the typed value to.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles xGrid.CellBeginEdit

        xGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionX()

    End Sub

    ''' <summary>
    ''' Reads the typed breakpoint in display units, falling back to the stored one when it won't
    ''' convert, and tries it on each selected row without overRideCheck. Each row keeps the value
    ''' only if it lies strictly between that row's neighbours; a rejected row shows a message and
    ''' keeps its old value. Every row in the range is then redisplayed from engineData.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles xGrid.CellEndEdit

        Dim flag As Boolean
        Dim rows As Integer
        Dim me_xType As Byte
        Dim pwm As Single
        Dim cellColor As Color

        If engineData.pwm(myIndex).enable > 0 Then
            cellColor = Color.Aquamarine
        Else
            cellColor = DISABLE_COLOR
        End If

        xGrid(0, e.RowIndex).Style.BackColor = cellColor

        Try
            pwm = xGrid(0, e.RowIndex).Value
        Catch
            pwm = ecuDataToDisplayValue(engineData.pwm(myIndex).xArray(e.RowIndex), engineData.pwm(myIndex).xType)
        End Try

        me_xType = engineData.pwm(myIndex).xType

        For rows = selectedRowMin To selectedRowMax
            adjustPwmXYArray(pwm, rows, True)
            xGrid(0, rows).Value = decodeEcuData(engineData.pwm(myIndex).xArray(rows), me_xType)
        Next

        flag = WritePwm(myIndex)

    End Sub

    ''' <summary>
    ''' Records the selected columns for yGrid_CellEndEdit.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles yGrid.CellBeginEdit

        yGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionY()

    End Sub

    ''' <summary>
    ''' Column counterpart of xGrid_CellEndEdit for yArray, which must stay strictly increasing.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles yGrid.CellEndEdit

        Dim cols As Integer
        Dim me_yType As Byte
        Dim pwm As Single
        Dim cellColor As Color

        If engineData.pwm(myIndex).enable > 0 Then
            cellColor = Color.Aquamarine
        Else
            cellColor = DISABLE_COLOR
        End If

        yGrid(e.ColumnIndex, 0).Style.BackColor = cellColor

        Try
            pwm = yGrid(e.ColumnIndex, 0).Value
        Catch
            pwm = ecuDataToDisplayValue(engineData.pwm(myIndex).yArray(e.ColumnIndex), engineData.pwm(myIndex).yType)
        End Try

        me_yType = engineData.pwm(myIndex).yType

        For cols = selectedColMin To selectedColMax
            adjustPwmXYArray(pwm, cols, False)
            yGrid(cols, 0).Value = decodeEcuData(engineData.pwm(myIndex).yArray(cols), me_yType)
        Next

        Dim flag As Boolean

        flag = WritePwm(myIndex)

    End Sub

    ''' <summary>
    ''' Clamps a display value to its type's range, converts it to ECU units and stores it at index
    ''' in xArray (flag True) or yArray (flag False). Unless overRideCheck is set, xArray must stay
    ''' strictly decreasing and yArray strictly increasing against the current neighbours; a value
    ''' that fails is not stored, and a message is shown.
    ''' </summary>
    Private Sub adjustPwmXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal overRideCheck As Boolean = False)

        Dim xyType, maxIndex As Byte
        Dim tempInt As Short
        Dim validFlag As Boolean

        If flag Then
            xyType = engineData.pwm(myIndex).xType
        Else
            xyType = engineData.pwm(myIndex).yType
        End If

        ' Ranges: TPS 0-100 %, RPM 0-30000, battery 0-24 V stored times 100 (12.5 V becomes 1250),
        ' analog 0-5 V or 0-22 V for input 8, temperature -40 to 300, MAP 0-200, frequency 0-6000.
        Select Case xyType

            Case PWM_TYPE_TPS
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                tempInt = PercentToEcuUnits(value)
            Case PWM_TYPE_RPM
                If value > 30000 Then value = 30000
                If value < 0 Then value = 0
                tempInt = value
            Case PWM_TYPE_BATTERY_VOLT
                If value > 24 Then value = 24
                If value < 0 Then value = 0
                tempInt = value * 100
            Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                If value > 5 Then value = 5
                If value < 0 Then value = 0
                tempInt = VoltsToEcuUnits(value, 5)
            Case PWM_TYPE_ANALOG_8
                If value > 22 Then value = 22
                If value < 0 Then value = 0
                tempInt = VoltsToEcuUnits(value, 22)
            Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                If value < -40 Then value = -40
                If value > 300 Then value = 300
                tempInt = TemperatureToEcuUnits(value)
            Case PWM_TYPE_MAP
                If value < 0 Then value = 0
                If value > 200 Then value = 200
                tempInt = PressureToEcuUnits(value)
            Case PWM_TYPE_FREQ_1 To PWM_TYPE_FREQ_4
                If value < 0 Then value = 0
                If value > 6000 Then value = 6000
                tempInt = frequencyToEcuUnits(value)
                Debug.Print("adjustPwmxy tmpInt " & tempInt)
            ' An unknown type still reaches the order check below, with 0 as its value.
            Case Else
                tempInt = 0
                MsgBox("AdjustPwmXY: Undefined Case " & xyType)
        End Select

        validFlag = False
        ' Both arrays are checked against xArray's upper bound, so the two are expected to be the
        ' same length.
        maxIndex = UBound(engineData.pwm(myIndex).xArray)

        If flag Then
            ' End points are compared with their one neighbour only. For example, with xArray 7000
            ' down to 0 in steps of 1000, index 3 accepts values below 5000 and above 3000.
            If index = 0 Then
                If tempInt > engineData.pwm(myIndex).xArray(1) Then validFlag = True
            ElseIf index = maxIndex Then
                If tempInt < engineData.pwm(myIndex).xArray(maxIndex - 1) Then validFlag = True
            Else
                If tempInt < engineData.pwm(myIndex).xArray(index - 1) And tempInt > engineData.pwm(myIndex).xArray(index + 1) Then validFlag = True
            End If
            If validFlag Or overRideCheck Then
                engineData.pwm(myIndex).xArray(index) = tempInt
            Else
                frmMain.myMsgBox("Y axis must be decreasing", myMsgBoxType.Ok)
            End If
        Else
            If index = 0 Then
                If tempInt < engineData.pwm(myIndex).yArray(1) Then validFlag = True
            ElseIf index = maxIndex Then
                If tempInt > engineData.pwm(myIndex).yArray(maxIndex - 1) Then validFlag = True
            Else
                If tempInt > engineData.pwm(myIndex).yArray(index - 1) And tempInt < engineData.pwm(myIndex).yArray(index + 1) Then validFlag = True
            End If
            If validFlag Or overRideCheck Then
                engineData.pwm(myIndex).yArray(index) = tempInt
            Else
                frmMain.myMsgBox("X axis must be increasing", myMsgBoxType.Ok)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Paints the four cells at the current lookup corners, Aquamarine for True (undoing the last
    ''' highlight) or red for False, with Y indices as columns and X indices as rows, then
    ''' recomputes the cross position. When indices are capped, several calls can hit the same cell.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)

        Dim cellColor As Color

        Me.SuspendLayout()

        If backGroundFlag Then
            cellColor = Color.Aquamarine
        Else
            cellColor = Color.Red
        End If

        grid(lookupY1, lookupX1).Style.BackColor = cellColor
        grid(lookupY1, lookupX2).Style.BackColor = cellColor
        grid(lookupY2, lookupX1).Style.BackColor = cellColor
        grid(lookupY2, lookupX2).Style.BackColor = cellColor

        updateCursorDot()

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Finds the breakpoints that bracket the live inputs and highlights them. For the increasing
    ''' yArray, Y1 is the last index whose breakpoint is below yValue; for the decreasing xArray, X1
    ''' is the last index whose breakpoint is above xValue. Each second index is one more than the
    ''' first, capped at yArray's upper bound. For example, yArray 0, 1000 ... 7000 and 2500 rpm
    ''' give Y1 2 and Y2 3, and a value at or below the first breakpoint leaves both at 0.
    ''' </summary>
    Private Sub pwmLookup()

        Dim yMax As Byte

        ' Must run before the indices are reset, since it repaints the cells of the previous
        ' lookup.
        HighlightGrid(True)

        yMax = UBound(engineData.pwm(myIndex).yArray)

        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        xValue = pwmPickValue(engineData.pwm(myIndex).xType)
        yValue = pwmPickValue(engineData.pwm(myIndex).yType)

        For index = 0 To yMax

            If yValue > engineData.pwm(myIndex).yArray(index) Then
                lookupY1 = index
                lookupY2 = index + 1
            End If

            If xValue < engineData.pwm(myIndex).xArray(index) Then
                lookupX1 = index
                lookupX2 = index + 1
            End If

        Next

        If lookupY2 > yMax Then lookupY2 = yMax
        If lookupX2 > yMax Then lookupX2 = yMax

        HighlightGrid(False)

    End Sub

    ''' <summary>
    ''' Returns the live reading for a type in the same ECU units as stored breakpoints, using the
    ''' conversion adjustPwmXYArray uses for that type: battery times 100, RPM as read, analog 8 on
    ''' the 22 V range. Unknown types give 0.
    ''' </summary>
    Private Function pwmPickValue(ByVal channelType As Byte) As Single

        Select Case channelType

            Case PWM_TYPE_RPM
                Return realTimeData.rpm.cal
            Case PWM_TYPE_BATTERY_VOLT
                Return (realTimeData.battery.cal * 100)
            Case PWM_TYPE_TPS
                Return PercentToEcuUnits(realTimeData.tps.cal)
            Case PWM_TYPE_MAP
                Return PressureToEcuUnits(realTimeData.map.cal)
            Case PWM_TYPE_AIR_TEMP
                Return TemperatureToEcuUnits(realTimeData.air.cal)
            Case PWM_TYPE_WATER_TEMP
                Return TemperatureToEcuUnits(realTimeData.water.cal)

            Case PWM_TYPE_ANALOG_1
                Return VoltsToEcuUnits(realTimeData.userAnalog(0).cal, 5)
            Case PWM_TYPE_ANALOG_2
                Return VoltsToEcuUnits(realTimeData.userAnalog(1).cal, 5)
            Case PWM_TYPE_ANALOG_3
                Return VoltsToEcuUnits(realTimeData.userAnalog(2).cal, 5)
            Case PWM_TYPE_ANALOG_4
                Return VoltsToEcuUnits(realTimeData.userAnalog(3).cal, 5)
            Case PWM_TYPE_ANALOG_5
                Return VoltsToEcuUnits(realTimeData.userAnalog(4).cal, 5)
            Case PWM_TYPE_ANALOG_6
                Return VoltsToEcuUnits(realTimeData.userAnalog(5).cal, 5)
            Case PWM_TYPE_ANALOG_7
                Return VoltsToEcuUnits(realTimeData.userAnalog(6).cal, 5)
            Case PWM_TYPE_ANALOG_8
                Return VoltsToEcuUnits(realTimeData.userAnalog(7).cal, 22)

            Case PWM_TYPE_USER_1_TEMP
                Return TemperatureToEcuUnits(realTimeData.user1Temp.cal)
            Case PWM_TYPE_USER_2_TEMP
                Return TemperatureToEcuUnits(realTimeData.user2Temp.cal)

            Case PWM_TYPE_FREQ_1
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(0).cal)
            Case PWM_TYPE_FREQ_2
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(1).cal)
            Case PWM_TYPE_FREQ_3
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(2).cal)
            Case PWM_TYPE_FREQ_4
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(3).cal)

            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Places the cross inside the four highlighted cells by linear interpolation. Horizontally it
    ''' starts at the centre of column lookupY1 and moves right by the fraction yValue has travelled
    ''' from yArray(lookupY1) to yArray(lookupY2), times a column width. Vertically it starts at the
    ''' centre of row lookupX2 and moves up by the fraction xValue has travelled from
    ''' xArray(lookupX2) to xArray(lookupX1), times a row height.
    ''' </summary>
    Private Sub updateCursorDot()

        Dim cellRect As Rectangle
        Dim y1, x1, gridWidth, gridHeight As Single
        Dim tempX, tempY As Single
        Dim cursorOffset, deltaY, span As Single
        Dim y, y2 As Single
        Dim x, x2 As Single

        ' y1 and x1 first hold the cell one step past the lower corner, and later hold breakpoint
        ' values.
        y1 = lookupY1 + 1
        x1 = lookupX1 + 1

        gridWidth = grid.Columns(2).Width
        gridHeight = grid.Rows(2).Height

        tempX = grid.RowHeadersWidth + (gridWidth * y1)
        tempY = grid.ColumnHeadersHeight + (gridHeight * x1)

        ' When lookupY1 or lookupX1 is 7, the next cell doesn't exist, so the last cell is
        ' measured and the half-cell offsets are changed to aim at the same centre. For example,
        ' lookupX1 7 measures row 7 and adds half a row; since X1 and X2 are then equal, the
        ' full-row offset below brings the cross back to row 7's centre.
        If y1 < grid.RowCount And x1 < grid.ColumnCount Then
            cellRect = grid.GetCellDisplayRectangle(y1, x1, True)
            tempX = cellRect.Left + cellRect.Width - 3 * gridWidth / 2
            tempY = cellRect.Top + cellRect.Height - gridHeight / 2
        ElseIf y1 >= grid.ColumnCount And x1 < grid.RowCount Then
            cellRect = grid.GetCellDisplayRectangle(y1 - 1, x1, True)
            tempX = cellRect.Left + cellRect.Width - gridWidth / 2
            tempY = cellRect.Top + cellRect.Height - gridHeight / 2
        ElseIf y1 < grid.ColumnCount And x1 >= grid.RowCount Then
            cellRect = grid.GetCellDisplayRectangle(y1, x1 - 1, True)
            tempX = cellRect.Left + cellRect.Width - 3 * gridWidth / 2
            tempY = cellRect.Top + cellRect.Height + gridHeight / 2
        Else
            cellRect = grid.GetCellDisplayRectangle(y1 - 1, x1 - 1, True)
            tempX = cellRect.Left + cellRect.Width - gridWidth / 2
            tempY = cellRect.Top + cellRect.Height + gridHeight / 2
        End If

        y = yValue
        y1 = engineData.pwm(myIndex).yArray(lookupY1)
        y2 = engineData.pwm(myIndex).yArray(lookupY2)

        If y1 = y2 Then
            cursorOffset = 0
        Else
            deltaY = y - y1
            span = y2 - y1
            cursorOffset = (deltaY / span) * gridWidth
            ' GetCellDisplayRectangle returns an empty rectangle for a cell that isn't displayed;
            ' this sets tempX to 5 in that case, and the test below then parks the cross off the
            ' grid.
            If cellRect.X = 0 Then cursorOffset = -tempX + 5
        End If

        tempX = tempX + cursorOffset

        x = xValue
        x1 = engineData.pwm(myIndex).xArray(lookupX1)
        x2 = engineData.pwm(myIndex).xArray(lookupX2)

        ' x2 is less than x1
        If x2 = x1 Then
            ' Equal breakpoints occur only when both indices sit at an end; moving up one row goes
            ' from the row past the corner back to the corner row's centre.
            cursorOffset = -gridHeight
        Else
            deltaY = x - x2
            span = x1 - x2
            cursorOffset = -(deltaY / span) * gridHeight
        End If
        tempY = tempY + cursorOffset

        ' Every measured cell has a column and row index of 1 or more, so an X or Y below 2 means
        ' the rectangle was empty, and the cross goes to -10, outside the grid.
        If cellRect.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = tempX
        End If

        If cellRect.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = tempY
        End If

    End Sub

    ''' <summary>
    ''' Draws the live-point cross as two 10-pixel diagonals with the 2-pixel blue pen, only while
    ''' ecuOnline is set and the output is enabled, at the position from the last updateCursorDot.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint

        If ecuOnline Then
            If engineData.pwm(myIndex).enable > 0 Then
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Spreads eight breakpoints evenly between Max and Min: afButton(0) fills xArray decreasing
    ''' and afButton(1) fills yArray increasing, both with overRideCheck because neighbours not yet
    ''' rewritten still hold old values. For example, Max 100 and Min 0 step by 100/7, about 14.29,
    ''' giving xArray 100 down to 0 and yArray 0 up to 100, each clamped by type. If Max is not
    ''' above Min, a message is shown and nothing changes.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim flag As Single
        ' The Tag set in SetupFrame tells which button was clicked.
        Dim index As Integer = CType(CType(sender, Button).Tag, Integer)
        Dim loopCounter, totalSteps As Integer
        Dim minV As Single
        Dim maxV As Single

        minV = afText(1).SingleValue
        maxV = afText(0).SingleValue

        If minV < maxV Then
            If index = 0 Then
                totalSteps = 7
                flag = (maxV - minV) / totalSteps
                For loopCounter = 0 To totalSteps
                    minV = maxV - flag * loopCounter
                    adjustPwmXYArray(minV, loopCounter, True, True)
                Next
            Else
                totalSteps = 7
                ' The step is negative here, so subtracting it from Min climbs towards Max.
                flag = (minV - maxV) / totalSteps
                For loopCounter = 0 To totalSteps
                    maxV = minV - flag * loopCounter
                    adjustPwmXYArray(maxV, loopCounter, False, True)
                Next
            End If
            ' Redisplays from engineData, so the grids show any clamping applied to the filled
            ' values.
            UpdateText()
            WritePwm(myIndex)
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub

End Class
