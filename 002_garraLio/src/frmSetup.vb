''' <summary>
''' Builds a five-tab settings editor at run time and keeps it in step with the global engineData
''' structure. Each control is made by one of the add helpers. The helper places it on a grid,
''' registers it in a dictionary keyed by an engineData field name, and stores that name in its Tag.
''' The show routines (InitTabs and the setup subs it calls) copy field values into the controls
''' with setupFlag raised, so the change handlers ignore those programmatic updates. User edits
''' reach one of three handlers, which write the field by reflection and call changed. That sends
''' the setup block and refreshes whatever depends on the field.
''' </summary>
Public Class frmSetup

    ''' <summary>
    ''' Index of this window in saveWindow, and the value written to windowWithFocus while it is
    ''' active.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' Raised while code fills or selects controls, so the change handlers skip the events this
    ''' raises. It is a plain flag, not a count, so each show routine lowers it before calling
    ''' another one that raises it again.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim tabs As TabControl
    ''' <summary>
    ''' Five pages, indexed by the page constants below, since UBound is 4.
    ''' </summary>
    Dim pages(4) As TabPage
    Private Const ENGINE_PAGE As Integer = 0
    Private Const FUEL_PAGE As Integer = 1
    Private Const IGNITION_PAGE As Integer = 2
    Private Const REV_LIMIT_PAGE As Integer = 3
    Private Const STAGED_PAGE As Integer = 4

    ''' <summary>
    ''' Every control's Tag is the name of the engineDataType field it edits, so one handler per
    ''' control kind stores the value and sends the setup block that carries all of them.
    ''' </summary>
    Dim combos As New Dictionary(Of String, MyComboBox)
    ''' <summary>
    ''' Text boxes each carry their own range and display format.
    ''' </summary>
    Dim texts As New Dictionary(Of String, MyTextBox)
    Dim checks As New Dictionary(Of String, CheckBox)
    ''' <summary>
    ''' Labels are keyed by the same field as the control beside them, so SetupUnits can retitle the
    ''' boost labels. Check boxes carry their own text and get no label.
    ''' </summary>
    Dim labels As New Dictionary(Of String, Label)

    ''' <summary>
    ''' Rev limit types: 0 off, and what the limit cuts (InitData's default 3 cuts both).
    ''' </summary>
    Dim revLimitTypeArray() As String = {"Off", "Cut Fuel", "Cut Ignition", "Cut Fuel and Ignition"}

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmSetupWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        tabs = New TabControl
        tabs.Location = New Point(5, 5)
        tabs.Size = New Size(510, 320)
        Me.Controls.Add(tabs)
        Dim titles() As String = {"Engine", "Fuel", "Ignition", "Rev Limit", "Staged"}
        ' One page per title, in the same order as the page constants.
        For i As Integer = 0 To UBound(pages)
            pages(i) = New TabPage(titles(i))
            tabs.TabPages.Add(pages(i))
        Next

        ' Arguments are page, row and column (0 left, 1 right), then the caption and the
        ' engineData field. The field must match a public field name of engineDataType exactly,
        ' since getField looks it up by reflection.
        addCombo(ENGINE_PAGE, 0, 0, "Number of Cylinders", "numberOfCylindersType")
        addCombo(ENGINE_PAGE, 1, 0, "Engine Type", "engineType")
        addCombo(ENGINE_PAGE, 2, 0, "Crank Wheel", "triggerWheelType")
        addCombo(ENGINE_PAGE, 3, 0, "Crank Sensor", "triggerSensorType")
        addCombo(ENGINE_PAGE, 4, 0, "Cam Wheel", "syncPulsesType")
        addCombo(ENGINE_PAGE, 5, 0, "Cam Sensor", "syncSensorType")
        ' The range 0..255 is kept on the box, and F0 shows whole numbers.
        addText(ENGINE_PAGE, 6, 0, "Sync Tooth", "syncTooth", 0, 255, "F0")
        addCombo(ENGINE_PAGE, 0, 1, "Tach Pulses", "numberOfTachPulsesType")
        addCombo(ENGINE_PAGE, 1, 1, "Load", "loadType")
        addCombo(ENGINE_PAGE, 2, 1, "Temperature Units", "systemTempType")
        addCombo(ENGINE_PAGE, 3, 1, "Pressure Units", "systemPressureType")

        addCombo(FUEL_PAGE, 0, 0, "Fuel System", "injectionType")
        addCombo(FUEL_PAGE, 1, 0, "Open Time Range", "openTimeRangeType")
        addCheck(FUEL_PAGE, 0, 1, "Enable Fuel", "fuelEnable")
        addCheck(FUEL_PAGE, 1, 1, "Air Temp Compensation", "fuelCompAirEnable")
        addCheck(FUEL_PAGE, 2, 1, "Coolant Temp Compensation", "fuelCompWaterEnable")
        addCheck(FUEL_PAGE, 3, 1, "Battery Compensation", "fuelCompBatteryEnable")
        addCheck(FUEL_PAGE, 4, 1, "Starting Compensation", "fuelCompStartingEnable")
        addCheck(FUEL_PAGE, 5, 1, "Accel Compensation", "fuelCompAccelEnable")
        addCheck(FUEL_PAGE, 6, 1, "Decel Compensation", "fuelCompDecelEnable")
        addCheck(FUEL_PAGE, 7, 1, "Barometer Compensation", "fuelCompBaroEnable")
        addCheck(FUEL_PAGE, 8, 1, "MAP Compensation", "fuelCompMapEnable")

        addCombo(IGNITION_PAGE, 0, 0, "Ignition System", "ignitionType")
        addCheck(IGNITION_PAGE, 1, 0, "External Coil Drivers", "smartCoilEnable")
        addCheck(IGNITION_PAGE, 0, 1, "Enable Ignition", "ignitionEnable")
        addCheck(IGNITION_PAGE, 1, 1, "Air Temp Compensation", "ignitionCompAirEnable")
        addCheck(IGNITION_PAGE, 2, 1, "Coolant Temp Compensation", "ignitionCompWaterEnable")
        addCheck(IGNITION_PAGE, 3, 1, "Starting Compensation", "ignitionCompStartingEnable")
        addCheck(IGNITION_PAGE, 4, 1, "Barometer Compensation", "ignitionCompBaroEnable")
        addCheck(IGNITION_PAGE, 5, 1, "MAP Compensation", "ignitionCompMapEnable")

        addText(REV_LIMIT_PAGE, 0, 0, "Primary Limit (RPM)", "primaryRevLimitRpm", 0, 30000, "F0")
        addCombo(REV_LIMIT_PAGE, 1, 0, "Primary Type", "primaryRevLimitType")
        addText(REV_LIMIT_PAGE, 2, 0, "Primary Deadband (RPM)", "primaryRevLimitDeadband", 0, 5000, "F0")
        addText(REV_LIMIT_PAGE, 3, 0, "Secondary Limit (RPM)", "secondaryRevLimitRpm", 0, 30000, "F0")
        addCombo(REV_LIMIT_PAGE, 4, 0, "Secondary Type", "secondaryRevLimitType")
        addText(REV_LIMIT_PAGE, 5, 0, "Secondary Deadband (RPM)", "secondaryRevLimitDeadband", 0, 5000, "F0")
        ' Boost values show with F1 but are held in engineData times 100 (see scaleOf), so a limit
        ' of 300 here is 30000 stored.
        addText(REV_LIMIT_PAGE, 0, 1, "Boost Limit", "boostRevLimitMap", 0, 300, "F1")
        addCombo(REV_LIMIT_PAGE, 1, 1, "Boost Type", "boostRevLimitType")
        addText(REV_LIMIT_PAGE, 2, 1, "Boost Deadband", "boostRevLimitDeadband", 0, 100, "F1")

        addCheck(STAGED_PAGE, 0, 0, "Enable Staged Injection", "stagedEnable")
        ' These two lists are filled from the fuel table axis labels in setupStaged, not in
        ' InitTabs.
        addCombo(STAGED_PAGE, 1, 0, "Staged Above Load", "stagedLoadIndex")
        addCombo(STAGED_PAGE, 2, 0, "Staged Above RPM", "stagedRpmIndex")

    End Sub

    ''' <summary>
    ''' Rows are 28 pixels apart; column 0 starts at the left edge and column 1 half way across.
    ''' </summary>
    Private Function place(ByVal row As Integer, ByVal col As Integer, ByVal controlOffset As Integer) As Point
        ' Example: row 2, column 1, offset 130 gives (10 + 250 + 130, 15 + 56) = (390, 71).
        Return New Point(10 + col * 250 + controlOffset, 15 + row * 28)
    End Function

    Private Sub addLabel(ByVal page As Integer, ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal field As String)
        Dim l As New Label
        l.Text = text
        l.AutoSize = True
        ' Three pixels lower than its control, so the label text lines up with the text in the
        ' box.
        l.Location = place(row, col, 0) + New Size(0, 3)
        pages(page).Controls.Add(l)
        labels(field) = l
    End Sub

    Private Sub addCombo(ByVal page As Integer, ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal field As String)
        addLabel(page, row, col, text, field)
        Dim c As New MyComboBox
        c.Tag = field
        c.Width = 105
        ' The combo starts 130 pixels into its column and is 105 wide, so it ends at 235, inside
        ' the 250-pixel column.
        c.Location = place(row, col, 130)
        pages(page).Controls.Add(c)
        combos(field) = c
        ' All combos share one handler, which finds its field through Tag.
        AddHandler c.SelectedIndexChanged, AddressOf comboSelectedIndexChanged
    End Sub

    Private Sub addText(ByVal page As Integer, ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal field As String, ByVal min As Single, ByVal max As Single, ByVal format As String)
        addLabel(page, row, col, text, field)
        Dim t As New MyTextBox
        t.Tag = field
        t.Width = 70
        t.TextAlign = HorizontalAlignment.Center
        t.myMinValue = min
        t.myMaxValue = max
        t.myFormat = format
        ' Text boxes start at 150 and are 70 wide, so they end at 220, within the column.
        t.Location = place(row, col, 150)
        pages(page).Controls.Add(t)
        texts(field) = t
        ' The value is written on LostFocus, so it is sent once per edit rather than per
        ' keystroke.
        AddHandler t.LostFocus, AddressOf textLostFocus
    End Sub

    Private Sub addCheck(ByVal page As Integer, ByVal row As Integer, ByVal col As Integer, ByVal text As String, ByVal field As String)
        Dim c As New CheckBox
        c.Text = text
        c.Tag = field
        c.AutoSize = True
        c.Location = place(row, col, 0)
        pages(page).Controls.Add(c)
        checks(field) = c
        AddHandler c.CheckedChanged, AddressOf checkChanged
    End Sub

    ''' <summary>
    ''' Reads or writes one engineData field by name. The structure is boxed, changed and stored
    ''' back, so the arrays it holds stay the same objects.
    ''' </summary>
    Private Function getField(ByVal field As String) As Integer
        ' GetField returns Nothing for an unknown name, so a Tag that is not an engineDataType
        ' field fails here. CInt widens whatever integer type the field has.
        Return CInt(GetType(engineDataType).GetField(field).GetValue(engineData))
    End Function

    Private Sub setField(ByVal field As String, ByVal value As Integer)
        Dim info As Reflection.FieldInfo = GetType(engineDataType).GetField(field)
        ' Held as ValueType, not Object: VB copies a boxed structure passed as Object.
        Dim boxed As ValueType = engineData
        ' ChangeType converts the Integer to the field's declared type, so a value beyond that
        ' type's range (above 255 for a Byte field, say) throws instead of wrapping.
        info.SetValue(boxed, Convert.ChangeType(value, info.FieldType))
        ' Copies the changed box back into the global; without this the write would be lost.
        engineData = DirectCast(boxed, engineDataType)
    End Sub

    ''' <summary>
    ''' Boost values are pressures in hundredths; the others are stored as shown.
    ''' </summary>
    Private Function scaleOf(ByVal field As String) As Single
        ' Only boostRevLimitMap and boostRevLimitDeadband match. boostRevLimitType keeps scale 1
        ' because it is a list index.
        Return IIf(field.StartsWith("boostRevLimit") And field <> "boostRevLimitType", 100, 1)
    End Function

    Private Sub selectCombo(ByVal field As String)
        Dim value As Integer = getField(field)
        With combos(field)
            ' Example: with four list entries, a stored 3 selects the last entry, while a stored 4
            ' has no entry.
            If value < .Items.Count Then
                .SelectedIndex = value
                ' Re-enables a combo that an earlier out-of-range value locked.
                .Enabled = True
            Else
                ' A value past the end of the list is shown empty and locked.
                .SelectedIndex = -1
                .Enabled = False
            End If
        End With
    End Sub

    Private Sub showText(ByVal field As String)
        With texts(field)
            ' VB's / divides as floating point, so a stored 1450 with scale 100 gives 14.5, which
            ' F1 shows as "14.5".
            .myValue = getField(field) / scaleOf(field)
            .Text = .myValue.ToString(.myFormat)
        End With
    End Sub

    Private Sub fillCombo(ByVal field As String, ByVal list As IEnumerable)
        ' Clearing drops the selection, which can raise SelectedIndexChanged. Callers fill lists
        ' only with setupFlag raised, and the handler also ignores index -1.
        combos(field).Items.Clear()
        For Each item As Object In list
            ' Each entry is stored as its text, so an item's position in the source collection is
            ' the value kept in engineData.
            combos(field).Items.Add(item.ToString)
        Next
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' windowWithFocus is shared. This records that this window is in front, and Deactivate
        ' hands it back to the main window's number.
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close by the user marks the window as not open; other closes leave open set.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' While overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls survive for the next SetupWindow.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Saved top and left are applied only in the normal state; the size is not restored here.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState
        ' Refreshes every control from engineData each time the window is shown.
        InitTabs()
    End Sub

    Public Sub SaveFormPosition()
        ' Only a normal-state window saves its bounds, so a maximised or minimised size never
        ' overwrites them.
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
    ''' Refills every list (the list position is the stored value) and shows every tab from
    ''' engineData. Called again when the table axes or the cylinder teeth change.
    ''' </summary>
    Public Sub InitTabs()
        setupFlag = True
        fillCombo("numberOfCylindersType", numberOfCylindersArray)
        fillCombo("engineType", engineTypeArray)
        fillCombo("triggerWheelType", triggerWheelTypeArray)
        fillCombo("triggerSensorType", triggerSensorTypeArray)
        fillCombo("syncPulsesType", syncPulsesArray)
        fillCombo("syncSensorType", syncSensorTypeArray)
        fillCombo("numberOfTachPulsesType", numberOfTachPulsesArray)
        fillCombo("loadType", loadControlArray)
        fillCombo("systemTempType", systemTemperatureTypeArray)
        fillCombo("systemPressureType", systemPressureTypeArray)
        fillCombo("injectionType", injectionTypeArray)
        fillCombo("openTimeRangeType", openTimeRangeArray)
        fillCombo("ignitionType", ignitionTypeArray)
        fillCombo("primaryRevLimitType", revLimitTypeArray)
        fillCombo("secondaryRevLimitType", revLimitTypeArray)
        fillCombo("boostRevLimitType", revLimitTypeArray)
        ' The unit, rev-limit and staged combos are selected by the subs called below, so they are
        ' left out here.
        For Each field As String In New String() {"numberOfCylindersType", "engineType", "triggerWheelType", "triggerSensorType", "syncPulsesType", "syncSensorType", "numberOfTachPulsesType", "loadType", "injectionType", "openTimeRangeType", "ignitionType"}
            selectCombo(field)
        Next
        showText("syncTooth")
        ' smartCoilEnable is the only check box set here; the fuel and ignition boxes are set in
        ' their own subs.
        checks("smartCoilEnable").Checked = (engineData.smartCoilEnable <> 0)
        ' Lowered before the calls below, each of which raises and lowers the flag itself.
        setupFlag = False
        SetupUnits()
        setupFuelEnables()
        setupIgnitionEnables()
        InitRevLimitTab()
        setupStaged()
    End Sub

    ''' <summary>
    ''' Shows the unit settings; safe to call before the window is first opened (the lists are then
    ''' still empty and nothing is selected).
    ''' </summary>
    Public Sub SetupUnits()
        setupFlag = True
        selectCombo("systemTempType")
        selectCombo("systemPressureType")
        ' Any pressure type other than PRESSURE_TYPE_PSI is labelled kPa.
        Dim unit As String = IIf(engineData.systemPressureType = PRESSURE_TYPE_PSI, " (psi)", " (kPa)")
        ' Labels are found by the field of their text box, as addLabel stored them.
        labels("boostRevLimitMap").Text = "Boost Limit" & unit
        labels("boostRevLimitDeadband").Text = "Boost Deadband" & unit
        setupFlag = False
    End Sub

    Public Sub InitRevLimitTab()
        setupFlag = True
        For Each field As String In New String() {"primaryRevLimitRpm", "primaryRevLimitDeadband", "secondaryRevLimitRpm", "secondaryRevLimitDeadband", "boostRevLimitMap", "boostRevLimitDeadband"}
            showText(field)
        Next
        For Each field As String In New String() {"primaryRevLimitType", "secondaryRevLimitType", "boostRevLimitType"}
            selectCombo(field)
        Next
        setupFlag = False
        ' Called after lowering setupFlag, so the boost unit labels match the pressure unit of the
        ' values just shown.
        SetupUnits()
    End Sub

    ''' <summary>
    ''' Shows the fuel enables. A compensation whose sensor is missing is locked, as
    ''' checkForDisabledSensors treats it.
    ''' </summary>
    Public Sub setupFuelEnables()
        setupFlag = True
        checks("fuelEnable").Checked = (engineData.fuelEnable <> 0)
        For Each field As String In New String() {"fuelCompAirEnable", "fuelCompWaterEnable", "fuelCompBatteryEnable", "fuelCompStartingEnable", "fuelCompAccelEnable", "fuelCompDecelEnable", "fuelCompBaroEnable", "fuelCompMapEnable"}
            ' Any nonzero stored value shows as checked.
            checks(field).Checked = (getField(field) <> 0)
        Next
        ' Runs after Checked is set, so a locked box still shows its stored state.
        lockMissingSensors("fuel")
        setupFlag = False
    End Sub

    Public Sub setupIgnitionEnables()
        setupFlag = True
        checks("ignitionEnable").Checked = (engineData.ignitionEnable <> 0)
        For Each field As String In New String() {"ignitionCompAirEnable", "ignitionCompWaterEnable", "ignitionCompStartingEnable", "ignitionCompBaroEnable", "ignitionCompMapEnable"}
            checks(field).Checked = (getField(field) <> 0)
        Next
        lockMissingSensors("ignition")
        setupFlag = False
    End Sub

    Private Sub lockMissingSensors(ByVal prefix As String)
        ' Control names are built from the prefix: "fuel" gives fuelCompAirEnable and "ignition"
        ' gives ignitionCompAirEnable. All four names exist for both prefixes, while battery,
        ' accel and decel are fuel-only and never locked.
        checks(prefix & "CompAirEnable").Enabled = (engineData.airTempSensorType <> 0)
        checks(prefix & "CompWaterEnable").Enabled = (engineData.waterTempSensorType <> 0)
        ' Barometer compensation needs both a sensor type and a channel other than 0.
        checks(prefix & "CompBaroEnable").Enabled = Not (engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0)
        checks(prefix & "CompMapEnable").Enabled = Not (engineData.mapSensorType = MAP_SENSOR_TYPE_NONE)
    End Sub

    ''' <summary>
    ''' The staged points are a load and an rpm of the fuel table, so the lists are its axis labels.
    ''' </summary>
    Public Sub setupStaged()
        setupFlag = True
        ' Refilled each time, since the table axis labels can change.
        fillCombo("stagedLoadIndex", arrayData.loadLabels)
        fillCombo("stagedRpmIndex", arrayData.rpmLabels)
        selectCombo("stagedLoadIndex")
        selectCombo("stagedRpmIndex")
        checks("stagedEnable").Checked = (engineData.stagedEnable <> 0)
        ' A combo already locked by an out-of-range index stays locked; otherwise it follows the
        ' enable box.
        combos("stagedLoadIndex").Enabled = combos("stagedLoadIndex").Enabled And checks("stagedEnable").Checked
        combos("stagedRpmIndex").Enabled = combos("stagedRpmIndex").Enabled And checks("stagedEnable").Checked
        setupFlag = False
    End Sub

    Private Sub comboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim combo As MyComboBox = DirectCast(sender, MyComboBox)
        ' Skips the cleared state (-1) and a selection equal to the stored value, so reselecting
        ' the same entry sends nothing.
        If combo.SelectedIndex < 0 Or combo.SelectedIndex = getField(combo.Tag) Then Exit Sub
        setField(combo.Tag, combo.SelectedIndex)
        changed(combo.Tag)
    End Sub

    Private Sub textLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim box As MyTextBox = DirectCast(sender, MyTextBox)
        ' Rescales to the stored unit, so a boost of 14.5 shown becomes 1450 stored. CInt rounds
        ' to the nearest integer.
        Dim value As Integer = CInt(box.myValue * scaleOf(box.Tag))
        ' An unchanged value sends nothing.
        If value = getField(box.Tag) Then Exit Sub
        setField(box.Tag, value)
        changed(box.Tag)
    End Sub

    Private Sub checkChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim box As CheckBox = DirectCast(sender, CheckBox)
        ' Check boxes store 1 or 0. There is no unchanged-value test, because Checked only raises
        ' the event when the state flips.
        setField(box.Tag, IIf(box.Checked, 1, 0))
        changed(box.Tag)
    End Sub

    ''' <summary>
    ''' Sends the setup block, then brings along what depends on the changed field: the coil and
    ''' injector count and the configuration check for the engine layout, the other windows for the
    ''' units, and the open compensation windows for their enables.
    ''' </summary>
    Private Sub changed(ByVal field As String)
        ' Sent first; setField has already updated engineData, so the block carries the new value.
        WriteSetupBlock()
        Select Case field
            Case "numberOfCylindersType", "engineType", "triggerWheelType", "syncSensorType", "injectionType", "ignitionType", "smartCoilEnable", "stagedEnable"
                computeNumberOfCoilsAndInjectors()
                checkForConfigErrors()
                ' setupStaged also relocks or unlocks the staged lists when stagedEnable flips.
                setupStaged()
            Case "systemTempType"
                updateAllFormsWithTempUnits()
            Case "systemPressureType"
                ' Retitles the boost labels here before the other windows are told.
                SetupUnits()
                updateAllFormsWithPressureUnits()
            Case Else
                ' Matches every fuelComp and ignitionComp enable, but not fuelEnable or
                ' ignitionEnable.
                If field.Contains("Comp") Then
                    For i As Integer = 0 To UBound(frmMain.frmCompArray)
                        ' Only visible compensation windows are refreshed.
                        If frmMain.frmCompArray(i).Visible Then frmMain.frmCompArray(i).setupEnables()
                    Next
                    If frmComp.Visible Then frmComp.setupEnables()
                    If frmCompMap.Visible Then frmCompMap.setupEnables()
                End If
        End Select
    End Sub

End Class
