''' <summary>
''' Edits one user compensation table: a 17-column input-parameter axis in the channel grid and a
''' matching row of fuel-percent or ignition-degree compensation values in the type grid, both held
''' in engineData.user(myIndex). The constructor builds every control through SetupFrame and lays
''' them out with MoveGridFrame. SetupWindow must then be called to restore the saved geometry, fill
''' the combos and grids from engineData, and clear setupFlag so the event handlers start acting.
''' User edits pass from a grid cell, combo or button through the adjust and default routines, which
''' clamp and convert display values into ECU units in engineData, then go out through
''' frmEthernet.WriteUserArrays and back into the grids through loadData; selectedColMin and
''' selectedColMax are shared by both grids and carry the selected column span from the start of an
''' edit or smooth to the code that applies it.
''' </summary>
Public Class frmUser
    ''' <summary>
    ''' Upper end of the selected column span, shared by both grids; FindMaxMinSelectedRegion* or
    ''' setButtonClick must set it before CellEndEdit or a smooth reads it.
    ''' </summary>
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' Holds one of the grid constants below; stays 0 (NO_GRID) until a grid gets focus, and in
    ''' that state Smooth only shows a message.
    ''' </summary>
    Private gridWithFocus As Byte
    Const NO_GRID As Integer = 0
    Const CHANNEL_GRID As Integer = 1
    Const TYPE_GRID As Integer = 2
    '
    Private myIndex As Integer
    ''' <summary>
    ''' Index into saveWindow for this form's saved geometry and open state, set from myIndex in the
    ''' constructor.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow runs; while set, the checkbox, combo and resize
    ''' handlers skip their work, so filling controls during construction writes nothing to
    ''' engineData or the ECU.
    ''' </summary>
    Private setupFlag As Boolean = True
    '
    Private enableCheckBox As CheckBox
    ''' <summary>
    ''' Index 0 holds the channel grid and combo, index 1 the type grid and combo.
    ''' </summary>
    Private frame(2) As MyFrameBox
    Private typeCombo As MyComboBox
    Private channelCombo As MyComboBox
    ''' <summary>
    ''' Declared WithEvents so the CellBeginEdit and CellEndEdit handlers below attach; GotFocus
    ''' handlers are added in SetupFrame.
    ''' </summary>
    Private WithEvents typeGrid As MyOtherDataGridView
    Private WithEvents channelGrid As MyOtherDataGridView
    Private setFrame As MyFrameBox
    Private setButton As Button
    ''' <summary>
    ''' Index 0 is the Min row and index 1 the Max row of the Auto Fill box.
    ''' </summary>
    Private setLabel(1) As Label
    Private setText(1) As MyTextBox
    ''' <summary>
    ''' typeFlag is the zero-based user table number; it selects engineData.user(typeFlag) and,
    ''' through windowNumber, the saveWindow slot.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myIndex = typeFlag
        ' The title shows the one-based number, so typeFlag 0 gives "User #1".
        Me.Text = "User #" & CStr(myIndex + 1) & " - Modify Fuel/Ignition"
        ' Maps index 0 to 7 onto window number 60 to 67 (60 plus the index); any other index
        ' leaves windowNumber at 0.
        Select Case myIndex
            Case 0
                windowNumber = 60
            Case 1
                windowNumber = 61
            Case 2
                windowNumber = 62
            Case 3
                windowNumber = 63
            Case 4
                windowNumber = 64
            Case 5
                windowNumber = 65
            Case 6
                windowNumber = 66
            Case 7
                windowNumber = 67
        End Select
        'SetupFrame calls morveGridFrame which uses the form width to set the frame width
        SetupFrame()
    End Sub

    ''' <summary>
    ''' On activation publishes the same 60 to 67 number in the shared windowWithFocus and redraws
    ''' the main form's graph.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case myIndex
            Case 0
                windowWithFocus = 60
            Case 1
                windowWithFocus = 61
            Case 2
                windowWithFocus = 62
            Case 3
                windowWithFocus = 63
            Case 4
                windowWithFocus = 64
            Case 5
                windowWithFocus = 65
            Case 6
                windowWithFocus = 66
            Case 7
                windowWithFocus = 67
        End Select
        frmMain.draw2Dgraph()
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Clearing to 0 means windowWithFocus holds this form's number only while it is the active
        ' window.
        windowWithFocus = 0
    End Sub
    'This routine is called when the close or the X are clicked
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user-initiated close marks the window as not open; for any other close reason
        ' saveWindow.open keeps its value.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If
        ' Window state is saved for every close reason so SetupWindow can restore a minimized or
        ' maximized state.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set the close is cancelled and the form only hidden, so this
        ' instance and its controls survive and SetupWindow can show it again.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
        'If we are quit then this form will automatically close too
    End Sub
    ''' <summary>
    ''' Shows the form after construction: restores geometry, leaves setup mode, fills the controls
    ''' from engineData and re-lays out the grids for the restored size.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Bounds are applied while still Normal and the saved WindowState afterwards, so restoring
        ' from maximized returns to the saved bounds.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        ' Cleared before setupEnables so the combo and checkbox handlers run; they write nothing
        ' here because the values they receive come from engineData and already match it.
        setupFlag = False
        setupEnables()
        loadData()
        Me.Visible = True
        ' Clears any selection the grids made when they became visible.
        channelGrid.ClearSelection()
        typeGrid.ClearSelection()
        'In case the location of the window has changed update the grid
        MoveGridFrame()
    End Sub
    ''' <summary>
    ''' Refreshes both grids from engineData in display units, sets the compensation frame title by
    ''' type and seeds the Auto Fill boxes; it is the common redraw after any data change.
    ''' </summary>
    Private Sub loadData()
        Dim channelTitle As String
        Dim typeTitle As String
        'Update the window
        channelTitle = engineData.user(myIndex).channelFormat
        typeTitle = engineData.user(myIndex).typeFormat

        ' Column index doubles as array index, so channelArray and typeArray are read one entry
        ' per column; each grid has a single row, so the inner loop runs once per column.
        For columns As Integer = 0 To channelGrid.ColumnCount - 1
            For rows As Integer = 0 To channelGrid.RowCount - 1
                ' decodeEcuDataChannel and decodeEcuDataType pick the unit conversion from the
                ' current channel and type, so changing either changes how the same stored numbers
                ' display.
                channelGrid(columns, rows).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(columns))
                typeGrid(columns, rows).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(columns))
            Next
        Next

        If (engineData.user(myIndex).type = USER_TYPE_MODIFY_FUEL) Then
            frame(1).Text = "Compensation - Fuel (%)  "
        Else
            frame(1).Text = "Compensation - Ignition (deg) (Positive Degrees Advance Timing)  "
        End If
        ' Auto Fill boxes start with the current first and last axis values, for example 0.00 and
        ' 5.00 for an analog channel left at its defaults.
        setText(0).Text = CStr(channelGrid(0, 0).Value)
        setText(1).Text = CStr(channelGrid(channelGrid.ColumnCount - 1, 0).Value)
    End Sub
    ''' <summary>
    ''' Stores bounds only when Normal, so minimized or maximized sizes never overwrite the restore
    ''' bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frmUser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Skipped during construction, when SetupFrame runs the layout itself.
        If setupFlag <> True Then
            MoveGridFrame()
        End If
    End Sub
    'Right Click Save Position when mouse released, not called when minimized
    Private Sub frmUser_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Runs at the end of a move or drag-resize, so saved bounds follow the window without
        ' saving on every Resize event.
        SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Lays out every control from the client width: frames and grids stretch to fit, combos are
    ''' centred, and the Auto Fill box is sized from its button. Each frame's height comes from the
    ''' bottom of its last child and the next frame is placed below it, so the order of steps
    ''' matters.
    ''' </summary>
    Private Sub MoveGridFrame()
        Dim frameRightBorder As Single
        Dim halfWidth As Single
        Dim rowTop As Single
        'Position the first checkbox
        enableCheckBox.Location = New Point(10, 10)
        '
        frame(0).Width = Me.ClientSize.Width - 20

        frame(1).Width = Me.ClientSize.Width - 20
        'Move the first selection box
        frame(0).Location = New Point(10, enableCheckBox.Bottom + 10)

        'Move the channel Grid Location
        channelGrid.Location = New Point(10, 25)
        ' The grid is 22 pixels narrower than its frame to leave margins inside the group box;
        ' with a client width of 700 the frame is 680 and the grid 658.
        channelGrid.Width = frame(0).Width - 22
        ' One row tall, since there are no headers or scroll bars.
        channelGrid.Height = channelGrid.Rows(0).Height
        ' Equal column widths: 658 / 17 is about 38.7, which CInt rounds to 39, so the columns can
        ' total slightly more or less than the grid width.
        halfWidth = CSng(channelGrid.Width / channelGrid.ColumnCount)
        For columns As Integer = 0 To channelGrid.ColumnCount - 1
            channelGrid.Columns(columns).Width = CInt(halfWidth)
            For rows As Integer = 0 To channelGrid.RowCount - 1
                channelGrid(columns, rows).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        Next

        'Move the channel combo box
        halfWidth = CSng(frame(0).Width / 2 - channelCombo.Width / 2)
        ' Centred in the frame: 680 / 2 - 250 / 2 = 215 for the 250-pixel combo.
        channelCombo.Location = New Point(CInt(halfWidth), channelGrid.Bottom + 10)
        ' Frame height follows the combo so frame(1) can be placed 10 pixels below it.
        frame(0).Height = channelCombo.Bottom + 10

        'Move the second selection box
        frame(1).Location = New Point(frame(0).Left, frame(0).Bottom + 10)

        'Move the type Grid Location
        typeGrid.Location = New Point(10, 25)
        ' Uses frame(0).Width because both frames are given the same width above.
        typeGrid.Width = frame(0).Width - 22
        typeGrid.Height = typeGrid.Rows(0).Height
        halfWidth = CSng(typeGrid.Width / typeGrid.ColumnCount)
        For columns As Integer = 0 To typeGrid.ColumnCount - 1
            typeGrid.Columns(columns).Width = CInt(halfWidth)
            For rows As Integer = 0 To typeGrid.RowCount - 1
                typeGrid(columns, rows).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        Next

        'Move the type combo box
        halfWidth = CSng(frame(0).Width / 2 - typeCombo.Width / 2)
        typeCombo.Location = New Point(CInt(halfWidth), typeGrid.Bottom + 10)
        frame(1).Height = typeCombo.Bottom + 10

        'Move the setup selection box
        setFrame.Location = New Point(10, frame(1).Bottom + 10)
        ' LabelToTextBoxOffset lowers each label so its text lines up with the text box beside it.
        setLabel(0).Location = New Point(10, 20 + LabelToTextBoxOffset)
        ' The Max row starts 10 pixels below the Min label.
        rowTop = CSng(setLabel(0).Bottom + 10)
        setLabel(1).Location = New Point(10, rowTop + LabelToTextBoxOffset)

        ' The text box column is measured from the Min label's right edge only.
        frameRightBorder = CSng(setLabel(0).Right + 10)
        setText(0).Location = New Point(CInt(frameRightBorder), 20)
        setText(1).Location = New Point(CInt(frameRightBorder), CInt(rowTop))

        'Set the textbox's width to the button size
        setText(0).Width = setButton.Width
        setText(1).Width = setButton.Width

        ' A fixed 75-pixel margin is added to the button width for the box.
        setFrame.Width = setButton.Width + 75

        ' Button centred in the box under the Max text box; the box's height then follows the
        ' button.
        setButton.Location = New Point(CInt(setFrame.Width / 2 - setButton.Width / 2), setText(1).Bottom + 10)
        setFrame.Height = setButton.Bottom + 10

    End Sub
    ''' <summary>
    ''' Creates every control once, from the constructor, wires their handlers and calls
    ''' MoveGridFrame; the controls hold no table data until SetupWindow calls loadData.
    ''' </summary>
    Private Sub SetupFrame()
        Dim index As Integer
        Dim newChannelGrid As MyOtherDataGridView
        Dim newTypeGrid As MyOtherDataGridView
        '
        'Create the first selection box
        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        enableCheckBox.Text = "Enable"
        ' This handler does nothing until setupFlag is cleared.
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckChanged
        'Create the rest of the frames
        For index = 0 To 1
            frame(index) = New MyFrameBox
            Me.Controls.Add(frame(index))
        Next
        frame(0).Text = "Input Parameter "
        frame(1).Text = "Compensation Type "
        'Create the form which will contain the selections
        ' Notice frame(index) is wroapped around typeCombo which is wrapped around frameTypeArea
        channelCombo = New MyComboBox
        channelCombo.Width = 250
        channelCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        channelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' One item per userInputChannelArray entry, so an item's index is the channel number
        ' stored in engineData.user().channel; the unit suffixes are chosen once, here at
        ' construction.
        For index = 0 To UBound(userInputChannelArray)
            channelCombo.Items.Add(userInputChannelArray(index).ToString & pickUnits(CByte(index)))
        Next
        frame(0).Controls.Add(channelCombo)
        typeCombo = New MyComboBox
        typeCombo.Width = 250
        typeCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        typeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' Item index equals the type value stored in engineData.user().type.
        For index = 0 To UBound(userInputTypeArray)
            typeCombo.Items.Add(userInputTypeArray(index).ToString)
        Next
        frame(1).Controls.Add(typeCombo)
        channelGrid = New MyOtherDataGridView
        'Setup Frame
        frame(0).Controls.Add(channelGrid)
        newChannelGrid = channelGrid
        ' One row of 17 cells with no headers or scroll bars; loadData reads one array entry per
        ' column, so 17 columns means 17 entries.
        With newChannelGrid
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With
        newChannelGrid = Nothing

        typeGrid = New MyOtherDataGridView
        frame(1).Controls.Add(typeGrid)
        newTypeGrid = typeGrid
        With newTypeGrid
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With
        newTypeGrid = Nothing

        'Grid Events
        AddHandler typeGrid.GotFocus, AddressOf typeGridGotFocus
        ' Each GotFocus records which grid Smooth acts on and clears the other grid's selection.
        AddHandler channelGrid.GotFocus, AddressOf channelGridGotFocus

        'Combo Events
        AddHandler channelCombo.SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        AddHandler typeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        'Create the Setup Frame
        setFrame = New MyFrameBox
        Me.Controls.Add(setFrame)
        setFrame.Text = "Auto Fill "
        'Create the Setup Form
        setButton = New Button
        setFrame.Controls.Add(setButton)
        setButton.AutoSize = True
        setButton.Text = "Input Parameter"
        For index = 0 To 1
            setText(index) = New MyTextBox
            setFrame.Controls.Add(setText(index))
            setText(index).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            setText(index).Width = 50
            setText(index).TextAlign = HorizontalAlignment.Center
            ' Auto Fill entries are bounded to -30000 through 30000 by MyTextBox.
            setText(index).myMaxValue = 30000.0!
            setText(index).myMinValue = -30000.0!
            setLabel(index) = New Label
            setFrame.Controls.Add(setLabel(index))
            setLabel(index).AutoSize = True
            setLabel(index).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Next
        setLabel(0).Text = "Min"
        setLabel(1).Text = "Max"
        AddHandler setButton.Click, AddressOf setButtonClick
        MoveGridFrame()
    End Sub
    ''' <summary>
    ''' Auto Fill writes Min into the first and Max into the last channel cell, fills the columns
    ''' between by linear interpolation, sends the table to the ECU and reloads. For example Min 0
    ''' and Max 16 give 0, 1, 2 up to 16 across the 17 columns, before clamping and conversion.
    ''' </summary>
    Private Sub setButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim min As Single
        Dim max As Single
        min = setText(0).SingleValue
        max = setText(1).SingleValue
        ' Equal or reversed values are refused with a message and nothing changes.
        If min < max Then
            selectedColMin = 0
            selectedColMax = channelGrid.ColumnCount - 1
            ' The text goes into the grid first because SmoothChannel reads its end points from
            ' the cells, not from engineData.
            channelGrid(selectedColMin, 0).Value = setText(0).Text
            channelGrid(selectedColMax, 0).Value = setText(1).Text
            ' SmoothChannel stores with the override flag, so the ordering check is skipped while
            ' the whole axis is rewritten.
            SmoothChannel(selectedColMin, selectedColMax)
            frmEthernet.WriteUserArrays(CByte(myIndex))
            ' The reload shows the values after clamping and ECU-unit conversion, which can differ
            ' from the typed text.
            loadData()
        Else
            frmMain.myMsgBox("min must be less than max!", myMsgBoxType.Ok)
        End If
    End Sub
    ''' <summary>
    ''' Syncs the checkbox and both combos with engineData and colours every cell of both grids by
    ''' the enable state.
    ''' </summary>
    Public Sub setupEnables()
        Dim cellColor As Color
        Dim col As Integer
        Dim row As Integer
        If (engineData.user(myIndex).enable > 0) Then
            enableCheckBox.Checked = True
        Else
            enableCheckBox.Checked = False
        End If
        ' Setting SelectedIndex fires the combo handlers; they act only when the index differs
        ' from engineData, which it does not here.
        typeCombo.SelectedIndex = engineData.user(myIndex).type
        channelCombo.SelectedIndex = engineData.user(myIndex).channel
        If (engineData.user(myIndex).enable > 0) Then
            cellColor = Color.Aquamarine
            channelGrid.ClearSelection()
            typeGrid.ClearSelection()
        Else
            cellColor = DISABLE_COLOR
        End If
        For col = 0 To channelGrid.ColumnCount - 1
            For row = 0 To channelGrid.RowCount - 1
                channelGrid(col, row).Style.BackColor = cellColor
                typeGrid(col, row).Style.BackColor = cellColor
            Next
        Next
    End Sub
    ''' <summary>
    ''' Turns the table on or off in engineData and the ECU; enabling is refused while the channel
    ''' is USER_CHANNEL_NONE.
    ''' </summary>
    Private Sub enableCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim enableFlag As Byte
        If setupFlag <> True Then
            If (engineData.user(myIndex).channel = USER_CHANNEL_NONE) And enableCheckBox.Checked = True Then
                ' Unchecking re-enters this handler; the channel test then fails, the flag
                ' computes 0, and nothing is written when enable is already 0.
                enableCheckBox.Checked = False
                frmMain.myMsgBox("Please select a channel before you enable it!", myMsgBoxType.Ok)
            Else
                If enableCheckBox.Checked = True Then
                    enableFlag = 1
                Else
                    enableFlag = 0
                End If

                ' Only a real change is stored and sent, which also keeps the re-entry above from
                ' writing.
                If (engineData.user(myIndex).enable <> enableFlag) Then
                    engineData.user(myIndex).enable = enableFlag
                    setupEnables()    'sets the background
                    frmEthernet.WriteUserArrays(CByte(myIndex))
                    ' The setup screen's fuel and ignition enable displays are refreshed only
                    ' while it is visible.
                    If (frmSetup.Visible = True) Then
                        'will change the setup screen
                        frmSetup.setupFuelEnables()
                        frmSetup.setupIgnitionEnables()
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub channelGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        typeGrid.ClearSelection()
        gridWithFocus = CHANNEL_GRID
    End Sub
    Private Sub typeGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        channelGrid.ClearSelection()
        gridWithFocus = TYPE_GRID
    End Sub
    ''' <summary>
    ''' Switching between fuel and ignition resets every compensation value to the new type's
    ''' neutral default, sends the table and refreshes dependent forms and menus.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag <> True Then
            If (engineData.user(myIndex).type <> typeCombo.SelectedIndex) Then
                engineData.user(myIndex).type = CByte(typeCombo.SelectedIndex)
                setupTypeDefaults()
                frmEthernet.WriteUserArrays(CByte(myIndex))
                If (frmSetup.Visible = True) Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()
                If (frmDataAcquisitionChannel.Visible = True) Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
        End If
        ' Selections are cleared and the graph redrawn even during setup or when nothing changed.
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()
        frmMain.draw2Dgraph()
    End Sub
    ''' <summary>
    ''' A new input channel rebuilds the axis with that channel's default spread through
    ''' setupChannelDefaults before the table is sent.
    ''' </summary>
    Private Sub channelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag <> True Then
            If (engineData.user(myIndex).channel <> channelCombo.SelectedIndex) Then
                engineData.user(myIndex).channel = CByte(channelCombo.SelectedIndex)
                setupChannelDefaults()
                frmEthernet.WriteUserArrays(CByte(myIndex))
                If (frmSetup.Visible = True) Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()
                If (frmDataAcquisitionChannel.Visible = True) Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
        End If
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()
        frmMain.draw2Dgraph()
    End Sub
    ''' <summary>
    ''' Fills every typeArray entry with one neutral value: 100 percent for fuel, 0 degrees for
    ''' ignition, 0 for any other type.
    ''' </summary>
    Private Sub setupTypeDefaults()
        Dim typeData As Short
        Dim index As Integer
        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                typeData = CShort(PercentToEcuUnits(100))
            Case USER_TYPE_MODIFY_IGNITION
                typeData = AngleToEcuUnits(0)
            Case Else
                Debug.Print("Defaults: Invalid Type")
                typeData = 0
        End Select
        For index = 0 To UBound(engineData.user(myIndex).typeArray)
            engineData.user(myIndex).typeArray(index) = typeData
        Next
        'Update the grid
        loadData()
    End Sub
    ''' <summary>
    ''' Unit suffix for a channel's combo text; temperature units follow engineData.systemTempType
    ''' (0 gives Fahrenheit) and IAC units follow engineData.iacType, and channels outside the
    ''' listed ranges get no suffix.
    ''' </summary>
    Private Function pickUnits(ByVal channel As Byte) As String
        pickUnits = ""
        Select Case channel
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                pickUnits = " (volts)"
            Case USER_CHANNEL_IAC_POSITION
                If (engineData.iacType = IAC_TYPE_STEPPER) Then
                    pickUnits = " (steps)"
                Else    'IAC_TYPE_PWM
                    pickUnits = " (PWM Duty Cycle %)"
                End If
            Case USER_CHANNEL_TPS
                pickUnits = " (%)"
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                If (engineData.systemTempType = 0) Then
                    pickUnits = " (" & myDegChar & "F)"
                Else
                    pickUnits = " (" & myDegChar & "C)"
                End If
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                pickUnits = " (%)"
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                pickUnits = " (Hz)"
            Case Else
                pickUnits = ""
        End Select
    End Function
    ''' <summary>
    ''' Rebuilds the axis for the current channel so it rises evenly with the index, then recolours
    ''' the cells and refreshes the grids.
    ''' </summary>
    Private Sub setupChannelDefaults()
        Dim channelData As Short
        Dim index As Integer
        For index = 0 To UBound(engineData.user(myIndex).typeArray)
            Select Case engineData.user(myIndex).channel
                Case USER_CHANNEL_NONE
                    ' With no channel the axis is just 0, 1, 2 and so on, and the table is forced
                    ' disabled.
                    channelData = CShort(index)
                    engineData.user(myIndex).enable = 0
                Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                    ' 0 to 5 volts in sixteenths: index 8 gives (8 / 16) * 5 = 2.5 V and index 16
                    ' gives 5 V.
                    channelData = CShort(VoltsToEcuUnits((index / 16) * 5, 5))
                Case USER_CHANNEL_IAC_POSITION
                    ' Steps of 15: index 16 gives 240, under the 255 limit in adjustChannelArray.
                    channelData = CShort(index * 15)
                Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                    ' 100 Hz steps: index 16 gives 1600 Hz.
                    channelData = frequencyToEcuUnits(index * 100)
                Case USER_CHANNEL_TPS
                    ' 6 percent steps: index 16 gives 96 percent; PWM below uses the same spacing.
                    channelData = CShort(PercentToEcuUnits(index * 6))
                Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                    channelData = PwmToEcuUnits(index * 6)
                Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                    ' 10-degree steps from 0: index 16 gives 160.
                    channelData = TemperatureToEcuUnits(index * 10)
                Case Else
                    Debug.Print("SetDefaults: Invalid Type")
                    channelData = 0
            End Select
            engineData.user(myIndex).channelArray(index) = channelData
        Next
        'Update the grid
        setupEnables()
        ' setupEnables runs first because choosing no channel clears enable, so the cell colours
        ' must change.
        loadData()
    End Sub

    ''' <summary>
    ''' Besides whitening the cell, captures the selected column span before the edit ends;
    ''' CellEndEdit applies the typed value to that whole span.
    ''' </summary>
    Private Sub typeGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles typeGrid.CellBeginEdit
        'Put the background white (like the text box)
        typeGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionType()
    End Sub
    ''' <summary>
    ''' Applies the typed value to every column from selectedColMin to selectedColMax, then sends
    ''' the table to the ECU.
    ''' </summary>
    Private Sub typeGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles typeGrid.CellEndEdit
        Dim value As Single
        Dim index As Integer
        'Put the background back
        If (engineData.user(myIndex).enable > 0) Then
            ' Only the edited cell is recoloured, as it is the only one turned white.
            typeGrid(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        Else
            typeGrid(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If
        'Get the value entered (display value)
        Try
            ' Text that does not convert falls back to the stored value, so a bad entry writes the
            ' edited cell's previous value across the span.
            value = CSng(typeGrid(e.ColumnIndex, 0).Value)
            'Notice that we can get either an invalid cast or format exception
        Catch
            value = CSng(decodeEcuDataType(engineData.user(myIndex).typeArray(e.ColumnIndex)))
        End Try
        ' For example columns 3 to 7 selected and 110 typed set columns 3 through 7 to 110
        ' percent.
        For index = selectedColMin To selectedColMax
            adjustTypeArray(value, index)
            ' The grid shows the clamped, converted value read back from typeArray, so 650 typed
            ' for fuel shows as 500.0.
            typeGrid(index, 0).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(index))
        Next
        frmEthernet.WriteUserArrays(CByte(myIndex))
    End Sub
    'Accepts an Ecu's data (what gets stored in the Ecu's EEPROM) and converts the data to the proper Engineering units string
    Public Function decodeEcuDataType(ByVal data As Short) As String
        ' Converts with the table's current type: fuel through EcuUnitsToPercent after conversion
        ' to UShort, ignition through EcuUnitsToAngle, both to one decimal; any other type shows
        ' the raw number.
        Dim myData As Single
        decodeEcuDataType = ""
        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                myData = EcuUnitsToPercent(CUShort(data))
                decodeEcuDataType = myData.ToString("F1")
            Case USER_TYPE_MODIFY_IGNITION
                myData = EcuUnitsToAngle(data)
                decodeEcuDataType = myData.ToString("F1")
            Case Else
                Debug.Print("Invalid Type")
                decodeEcuDataType = data.ToString("F0")
        End Select
    End Function
    'This routine sets both the display and data variables (this should be the only way the data variables get changed
    Private Sub adjustTypeArray(ByVal value As Single, ByVal index As Integer)
        ' Clamps a display value to the type's range (fuel 0 to 500 percent, ignition -20 to 20
        ' degrees), converts it to ECU units and stores it in typeArray; an unknown type stores
        ' nothing. The graph is redrawn on every call, so a range update redraws once per column.
        Dim changeSelect As Boolean
        Dim data As Short 'This is what gets stored
        '
        changeSelect = True
        'Now check for out of bound values
        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                If value > 500 Then
                    value = 500
                End If
                If value < 0 Then
                    value = 0
                End If
                data = CShort(PercentToEcuUnits(value))
            Case USER_TYPE_MODIFY_IGNITION
                If value < -20 Then
                    value = -20
                End If
                If value > 20 Then
                    value = 20
                End If
                data = AngleToEcuUnits(value)
            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                changeSelect = False
        End Select
        If changeSelect = True Then
            engineData.user(myIndex).typeArray(index) = data
        End If
        frmMain.draw2Dgraph()
    End Sub
    ''' <summary>
    ''' Finds the smallest and largest column among the selected cells, for example selected columns
    ''' 5, 3 and 7 give min 3 and max 7. With nothing selected both fields keep whatever they held
    ''' before.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionType()
        Dim maxIncrement As Integer
        Dim cellCount As Integer
        Dim col As Integer
        cellCount = typeGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            'Find the Max and Min
            selectedColMax = typeGrid.SelectedCells(0).ColumnIndex
            selectedColMin = typeGrid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For maxIncrement = 1 To (cellCount - 1)
                    col = typeGrid.SelectedCells(maxIncrement).ColumnIndex
                    If selectedColMax < col Then
                        selectedColMax = col
                    End If
                    If selectedColMin > col Then
                        selectedColMin = col
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same search as FindMaxMinSelectedRegionType, over the channel grid's selected cells.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionChannel()
        Dim maxIncrement As Integer
        Dim cellCount As Integer
        Dim col As Integer
        cellCount = channelGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            'Find the Max and Min
            selectedColMax = channelGrid.SelectedCells(0).ColumnIndex
            selectedColMin = channelGrid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For maxIncrement = 1 To (cellCount - 1)
                    col = channelGrid.SelectedCells(maxIncrement).ColumnIndex
                    If selectedColMax < col Then
                        selectedColMax = col
                    End If
                    If selectedColMin > col Then
                        selectedColMin = col
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub channelGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles channelGrid.CellBeginEdit
        'Put the background white (like the text box)
        channelGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionChannel()
    End Sub
    ''' <summary>
    ''' Channel version of typeGrid_CellEndEdit; each column is stored with the ordering check
    ''' active, so a value that does not fit between its neighbours is refused with a message.
    ''' </summary>
    Private Sub channelGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles channelGrid.CellEndEdit
        Dim value As Single
        Dim index As Integer
        'Put the background back
        If (engineData.user(myIndex).enable > 0) Then
            channelGrid(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        Else
            channelGrid(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If
        'Get the value entered (display value)
        Try
            value = CSng(channelGrid(e.ColumnIndex, 0).Value)
            'Notice that we can get either an invalid cast or format exception
        Catch
            value = CSng(decodeEcuDataChannel(engineData.user(myIndex).channelArray(e.ColumnIndex)))
        End Try
        For index = selectedColMin To selectedColMax
            adjustChannelArray(value, index, False)
            channelGrid(index, 0).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(index))
        Next
        frmEthernet.WriteUserArrays(CByte(myIndex))
    End Sub
    'Accepts an Ecu's data (what gets stored in the Ecu's EEPROM) and converts the data to the proper Engineering units string
    Public Function decodeEcuDataChannel(ByVal data As Short) As String
        ' Formats a stored value in the current channel's units: volts to two decimals, frequency,
        ' TPS and PWM to one, IAC counts, temperature and raw values to none.
        Dim myData As Single
        decodeEcuDataChannel = ""
        Select Case engineData.user(myIndex).channel
            Case USER_CHANNEL_NONE
                decodeEcuDataChannel = data.ToString("F0")
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                myData = EcuUnitsToVolts(data)
                decodeEcuDataChannel = myData.ToString("F2")
            Case USER_CHANNEL_IAC_POSITION
                decodeEcuDataChannel = data.ToString("F0")
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                myData = EcuUnitsToFrequency(data)
                decodeEcuDataChannel = myData.ToString("F1")
            Case USER_CHANNEL_TPS
                myData = EcuUnitsToPercent(CUShort(data))
                decodeEcuDataChannel = myData.ToString("F1")
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                myData = EcuUnitsToPwm(CByte(data))
                decodeEcuDataChannel = myData.ToString("F1")
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                myData = EcuUnitsToTemperature(data)
                decodeEcuDataChannel = myData.ToString("F0")
            Case Else
                Debug.Print("Invalid Channel")
                decodeEcuDataChannel = data.ToString("F0")
        End Select
    End Function
    'This routine sets both the display and data variables (this should be the only way the data variables get changed)
    'OverRideCheck forces changes even though it may affect other data (don't check to validate all points)
    Private Sub adjustChannelArray(ByVal value As Single, ByVal index As Integer, Optional ByVal overRideCheck As Boolean = False)
        ' Clamps to the channel's range and converts to ECU units, then stores only if the result
        ' fits the increasing axis against its neighbours, unless overRideCheck is set.
        Dim changeSelect As Boolean
        Dim data As Short 'This is what gets stored
        Dim showError As Boolean    'This tells if we want to generate a message (there will be times where we change multiple rows at one time)
        '
        changeSelect = True
        'Now check for out of bound values
        Select Case engineData.user(myIndex).channel
            Case USER_CHANNEL_NONE
                data = 0
            ' Analog 1 to 7 use a 5 V scale; analog 8 below uses 22 V.
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_7
                If value > 5 Then
                    value = 5
                End If
                If value < 0 Then
                    value = 0
                End If
                data = CShort(VoltsToEcuUnits(value, 5))
            Case USER_CHANNEL_ANALOG_8
                If value > 22 Then
                    value = 22
                End If
                If value < 0 Then
                    value = 0
                End If
                data = CShort(VoltsToEcuUnits(value, 22))
            Case USER_CHANNEL_IAC_POSITION
                If value > 255 Then
                    value = 255
                End If
                If value < 0 Then
                    value = 0
                End If
                ' IAC position is stored directly as a count from 0 to 255.
                data = CShort(value)
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                If value > 6000 Then
                    value = 6000
                End If
                If value < 0 Then
                    value = 0
                End If
                data = frequencyToEcuUnits(value)
            Case USER_CHANNEL_TPS
                If value > 100 Then
                    value = 100
                End If
                If value < 0 Then
                    value = 0
                End If
                data = CShort(PercentToEcuUnits(value))
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                If value > 100 Then
                    value = 100
                End If
                If value < 0 Then
                    value = 0
                End If
                data = PwmToEcuUnits(value)
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                If value > 300 Then
                    value = 300
                End If
                If value < -40 Then
                    value = -40
                End If
                data = TemperatureToEcuUnits(value)
            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                changeSelect = False
                data = 0
        End Select
        '**********************************************
        'Find Maximum Index
        showError = False
        ' Last index of channelArray, used to choose the end-point checks below.
        Dim maxIndex As Byte = CByte(UBound(engineData.user(myIndex).channelArray))
        ' The first entry must be below the second, the last above the one before it, and any
        ' other strictly between its neighbours; with neighbours 100 and 200, 150 is stored while
        ' 250 or 100 is refused.
        If index = 0 Then
            If data < engineData.user(myIndex).channelArray(1) Then
                showError = True
            End If
        ElseIf index = maxIndex Then
            If data > engineData.user(myIndex).channelArray(maxIndex - 1) Then
                showError = True
            End If
        Else
            If data > engineData.user(myIndex).channelArray(index - 1) And data < engineData.user(myIndex).channelArray(index + 1) Then
                showError = True
            End If
        End If

        ' showError True here means the value passed the ordering check.
        If showError = True Or overRideCheck = True Then
            'this should be in order
            engineData.user(myIndex).channelArray(index) = data
        Else
            frmMain.myMsgBox("Type axis must be increasing", myMsgBoxType.Ok)
        End If
        ' The graph is redrawn whether or not the value was stored.
        frmMain.draw2Dgraph()
    End Sub
    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    ''' <summary>
    ''' Smooths the selected span of whichever grid last had focus, then sends the table to the ECU
    ''' and reloads both grids.
    ''' </summary>
    Public Sub Smooth()
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case TYPE_GRID
                FindMaxMinSelectedRegionType()
                SmoothType(selectedColMin, selectedColMax)
                frmEthernet.WriteUserArrays(CByte(myIndex))
                loadData()
            Case CHANNEL_GRID
                FindMaxMinSelectedRegionChannel()
                SmoothChannel(selectedColMin, selectedColMax)
                frmEthernet.WriteUserArrays(CByte(myIndex))
                loadData()
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub
    ''' <summary>
    ''' Straight-line fill between the display values in the end columns; for columns 2 to 6 holding
    ''' 100 and 120 the slope is 5 and the values become 100, 105, 110, 115 and 120. A span of a
    ''' single column returns without changes.
    ''' </summary>
    Private Sub SmoothType(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim tempMin As Single
        Dim tempMax As Single
        Dim slope As Single
        Dim temp As Single
        Dim col As Integer
        Dim row As Integer

        row = 0
        col = colMax - colMin
        If col = 0 Then Return
        tempMax = CSng(typeGrid(colMax, row).Value)
        tempMin = CSng(typeGrid(colMin, row).Value)

        slope = (tempMax - tempMin) / col

        For col = colMin To colMax
            temp = (tempMin + slope * (col - colMin))
            adjustTypeArray(temp, col)
        Next
    End Sub
    ''' <summary>
    ''' Same interpolation on the channel axis, with the ordering check overridden so each value is
    ''' stored while its right-hand neighbour still holds its old value.
    ''' </summary>
    Private Sub SmoothChannel(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim tempMin As Single
        Dim tempMax As Single
        Dim slope As Single
        Dim temp As Single
        Dim col As Integer
        Dim row As Integer

        row = 0
        col = colMax - colMin
        If col = 0 Then Return
        tempMax = CSng(channelGrid(colMax, row).Value)
        tempMin = CSng(channelGrid(colMin, row).Value)

        slope = (tempMax - tempMin) / col

        For col = colMin To colMax
            temp = (tempMin + slope * (col - colMin))
            adjustChannelArray(temp, col, True)
        Next
    End Sub
End Class
