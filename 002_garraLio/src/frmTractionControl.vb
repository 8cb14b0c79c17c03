''' <summary>
''' Shows and edits the traction control settings held in engineData, shows live readings from
''' realTimeData, and sends each accepted change with frmEthernet.WriteTractionControl. SetupWindow
''' builds the controls once, through SetupFrame and setupDesiredTab, and then loads them with
''' updateValues. setupFlag stays True until that first pass ends, so the control handlers do not
''' write while values are pushed in. Handlers convert display values to stored units and write only
''' on a real change. updateOutputs refreshes the live values and calls tcLookup, which brackets the
''' operating point in the 8x8 set point table, colours those cells and places the cross that
''' Grid_Paint draws.
''' </summary>
Public Class frmTractionControl

    ''' <summary>
    ''' Index of this form's slot in frmGlobal.saveWindow, where its open flag, window state and
    ''' bounds are kept.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until the end of the first SetupWindow call. The combo, check box and
    ''' text box handlers test it before writing, so control changes made while the form is built
    ''' and loaded are not taken as user edits.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' Two frames: index 0 holds the driven wheel controls and index 1 the non-driven ones. The
    ''' same index picks the matching entries of the per-axle text box arrays and of the engineData
    ''' per-axle arrays.
    ''' </summary>
    Private wheelFrame(1) As MyFrameBox
    ''' <summary>
    ''' Four wheel channel selectors. 0 and 1 sit in the driven frame and 2 and 3 in the non-driven
    ''' frame. Each one's Tag is its own index into engineData.tcChannel.
    ''' </summary>
    Private frequencyChannelCombo(3) As MyComboBox
    Private frequencyChannelLabel(3) As Label

    ''' <summary>
    ''' Per-axle entry boxes indexed like wheelFrame. Each box's Tag holds that index, so one
    ''' LostFocus handler per kind serves both axles.
    ''' </summary>
    Private wheelPulsesText(1) As MyTextBox
    Private wheelPulsesLabel(1) As Label
    Private wheelDistanceText(1) As MyTextBox
    Private wheelDistanceLabel(1) As Label
    Private wheelFactorLabel(1) As Label
    Private wheelFactorText(1) As MyTextBox

    Private enableCheckBox As CheckBox

    Private configFrame As MyFrameBox
    ''' <summary>
    ''' Eight setup boxes whose Tag, 0 to 7, picks the engineData field and the scaling used in
    ''' configTextBoxLostFocus.
    ''' </summary>
    Private configTextBox(7) As MyTextBox
    Private configLabel(7) As Label

    Private outputFrame As MyFrameBox
    ''' <summary>
    ''' output_S_Label holds the captions and output_D_Label the matching live values, paired by
    ''' index. moveWindow puts each pair on one row and updateOutputs fills the D labels.
    ''' </summary>
    Private output_S_Label(9) As Label
    Private output_D_Label(9) As Label

    Private typeComboBox As MyComboBox

    Private runningLabel As Label
    Private infoLabel As Label

    ''' <summary>
    ''' Declared WithEvents, so when SetupFrame assigns a new TabControl the Click and DrawItem
    ''' handlers move to that new instance.
    ''' </summary>
    Private WithEvents tcTab As New TabControl
    Private setupTab As TabPage
    Private desiredTab As TabPage

    ''' <summary>
    ''' frame(0) holds the main set point grid, frame(1) the one-column xGrid with its type combo,
    ''' and frame(2) the one-row yGrid with its type combo.
    ''' </summary>
    Private frame(2) As MyFrameBox

    ''' <summary>
    ''' grid is indexed (column, row). Its column follows yArray and its row follows xArray, as
    ''' HighlightGrid shows. xGrid lists xArray down one column and yGrid lists yArray across one
    ''' row.
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents xGrid As MyOtherDataGridView
    Private WithEvents yGrid As MyOtherDataGridView

    ''' <summary>
    ''' typeCombo(0) picks the xArray data type and typeCombo(1) the yArray type. Both share
    ''' typeComboSelectedIndexChanged.
    ''' </summary>
    Private typeCombo(1) As MyComboBox

    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    ' Dim variables used to format array grid and perform lookups.
    Private gridWithFocus As Byte
    ''' <summary>
    ''' Values for gridWithFocus, which the grid GotFocus handlers set and frmActivated resets;
    ''' Smooth branches on it to choose which grid to work on.
    ''' </summary>
    Const NO_GRID As Integer = 0
    Const MAIN_GRID As Integer = 1
    Const X_GRID As Integer = 2
    Const Y_GRID As Integer = 3

    ''' <summary>
    ''' Selection bounds filled by the FindMaxMinSelectedRegion routines and shared by all three
    ''' grids. The X variant sets only the row bounds and the Y variant only the column bounds, so
    ''' the other pair keeps whatever was there before.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Indices of the two xArray entries (X1, X2) and the two yArray entries (Y1, Y2) that bracket
    ''' the operating point, set by tcLookup. The X pair picks grid rows and the Y pair picks grid
    ''' columns.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte

    ''' <summary>
    ''' Operating point on each axis, from tcPickValue, in the same stored units as xArray and
    ''' yArray.
    ''' </summary>
    Private xValue As Single
    Private yValue As Single

    ''' <summary>
    ''' Cross position in grid pixel coordinates, set by updateCursorDot; -10 parks it outside the
    ''' visible cells.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single

    Private PenB2 As New Pen(Color.Blue, 2)

    Public Sub New()

        InitializeComponent()

        ' Slot number for frmGlobal.saveWindow; frmActivated posts the same number to
        ' frmGlobal.windowWithFocus.
        windowNumber = 53
        setupFlag = True
        Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)

    End Sub

    ''' <summary>
    ''' Marks this form as focused and clears gridWithFocus, so Smooth reports no grid until a
    ''' grid's GotFocus handler sets it again.
    ''' </summary>
    Private Sub frmActivated(sender As Object, e As EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 53
        gridWithFocus = NO_GRID

    End Sub

    ''' <summary>
    ''' Clears the shared focus marker, so a zero there means no window claims focus.
    ''' </summary>
    Private Sub frmDeactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close by the user marks the slot as not open, while the window state is stored on any
    ''' close. While frmGlobal.overrideDisposeFlag is set, the close is cancelled and the form is
    ''' only hidden, so this instance and its controls remain for the next SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then frmGlobal.saveWindow(windowNumber).open = False
        frmGlobal.saveWindow(windowNumber).windowState = WindowState
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the form and loads it from engineData. The controls are built only while setupFlag is
    ''' still True, which is the first call. Clearing the flag at the end means later calls just
    ''' reload values and later control changes count as edits.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        ' The saved position and the fixed 990x420 client size apply only in the normal state. The
        ' saved window state is applied afterwards.
        If WindowState = FormWindowState.Normal Then
            Top = frmGlobal.saveWindow(windowNumber).top
            Left = frmGlobal.saveWindow(windowNumber).left
            ClientSize = New Point(990, 420)
        End If
        WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Visible = True
        Text = "Traction Control"

        If setupFlag Then SetupFrame()
        updateValues()

        setupFlag = False

    End Sub

    ''' <summary>
    ''' Stores bounds only in the normal state, so the saved numbers describe the restored window
    ''' and not a maximized or minimized one.
    ''' </summary>
    Public Sub SaveFormPosition()
        ' Used to save the form size and location.
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' Saves the bounds after each user move or resize, then repaints.
    ''' </summary>
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Builds the controls once: the top-level check box, status and info labels, type combo and
    ''' output frame, the Setup tab with its wheel and config frames, and the Set Point tab through
    ''' setupDesiredTab. It relies on setupFlag being True, because assigning SelectedIndex and
    ''' values here can raise the handlers. setupDesiredTab must run before the closing calls:
    ''' setupEnables uses the grids and type combos it creates, and updateOutputs reaches the grid
    ''' through tcLookup.
    ''' </summary>
    Private Sub SetupFrame()

        ' The tabs are owner drawn at a fixed 100x20 size, so tcTab_DrawItem paints each tab's
        ' text.
        tcTab = New TabControl
        Controls.Add(tcTab)
        With tcTab
            .Appearance = TabAppearance.Normal
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

        setupTab = New TabPage
        tcTab.Controls.Add(setupTab)
        setupTab.Text = "Setup"

        desiredTab = New TabPage
        tcTab.Controls.Add(desiredTab)
        desiredTab.Text = "Set Point"

        ' create and add enable checkbox

        enableCheckBox = New CheckBox
        Controls.Add(enableCheckBox)
        ' setup the checkbox
        enableCheckBox.AutoSize = True
        enableCheckBox.Text = "Enable"
        ' The handler stores tcEnable only after setup, but it re-applies the enable states on any
        ' change.
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckedChanged

        runningLabel = New Label
        Controls.Add(runningLabel)
        runningLabel.AutoSize = True

        infoLabel = New Label
        Controls.Add(infoLabel)
        infoLabel.AutoSize = True
        infoLabel.Text = "Configure Arm Switch in Tuning/Digital Inputs"

        typeComboBox = New MyComboBox
        Controls.Add(typeComboBox)
        typeComboBox.MyFormatFlag = TextFormatFlags.HorizontalCenter
        typeComboBox.Items.Clear()
        ' The types are added in array order, so an item's index is the value stored in
        ' engineData.tcType; updateValues and the handler both rely on this.
        For j = 0 To UBound(frmGlobal.tcTypeArray)
            typeComboBox.Items.Add(frmGlobal.tcTypeArray(j))
        Next
        AddHandler typeComboBox.SelectedIndexChanged, AddressOf typeComboBoxSelectedIndexChanged

        ' create and add frames and controls that support wheel speed setup

        For j = 0 To UBound(wheelFrame)
            wheelFrame(j) = New MyFrameBox
            setupTab.Controls.Add(wheelFrame(j))
        Next
        wheelFrame(0).Text = "Driven Wheel(s) "
        wheelFrame(1).Text = "Non-Driver Wheel(s) "

        ' create and add frequency channel combos

        For channelNumber = 0 To UBound(frequencyChannelCombo)
            frequencyChannelCombo(channelNumber) = New MyComboBox
            With frequencyChannelCombo(channelNumber)
                .Items.Clear()
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                For j = 0 To UBound(frmGlobal.tcFrequencyTypeArray)
                    .Items.Add(frmGlobal.tcFrequencyTypeArray(j).ToString)
                Next
                .SelectedIndex = 0
            End With
            frequencyChannelLabel(channelNumber) = New Label
            frequencyChannelLabel(channelNumber).AutoSize = True
            ' Tag carries the channel index back to the shared handler, which uses it to find both
            ' the combo and the tcChannel entry.
            frequencyChannelCombo(channelNumber).Tag = channelNumber
            AddHandler frequencyChannelCombo(channelNumber).SelectedIndexChanged, AddressOf frequencyChannelComboSelectedIndexChanged
        Next
        wheelFrame(0).Controls.Add(frequencyChannelCombo(0))
        wheelFrame(0).Controls.Add(frequencyChannelCombo(1))
        wheelFrame(1).Controls.Add(frequencyChannelCombo(2))
        wheelFrame(1).Controls.Add(frequencyChannelCombo(3))
        wheelFrame(0).Controls.Add(frequencyChannelLabel(0))
        wheelFrame(0).Controls.Add(frequencyChannelLabel(1))
        wheelFrame(1).Controls.Add(frequencyChannelLabel(2))
        wheelFrame(1).Controls.Add(frequencyChannelLabel(3))

        frequencyChannelLabel(0).Text = "Wheel #1"
        frequencyChannelLabel(1).Text = "Wheel #2"
        frequencyChannelLabel(2).Text = "Wheel #1"
        frequencyChannelLabel(3).Text = "Wheel #2"

        ' For each axle the labels and boxes are made together and added to that axle's frame.
        ' Each box's Tag is the axle number that its LostFocus handler uses to pick the engineData
        ' entry.
        For axle = 0 To UBound(wheelPulsesText)
            wheelPulsesLabel(axle) = New Label
            wheelPulsesLabel(axle).AutoSize = True
            wheelPulsesLabel(axle).Text = "Pulses per Tire Rev"
            wheelDistanceLabel(axle) = New Label
            wheelDistanceLabel(axle).AutoSize = True
            wheelDistanceLabel(axle).Text = "Distance per Tire Rev (in)"
            wheelFactorLabel(axle) = New Label
            wheelFactorLabel(axle).AutoSize = True
            ' Chr(13) & Chr(10) splits the caption into three lines, and AutoSize grows the label
            ' to fit.
            wheelFactorLabel(axle).Text = "Weighting Factor" & Chr(13) & Chr(10) & "0 - only largest" & Chr(13) & Chr(10) & "100 - only smallest"

            wheelPulsesText(axle) = New MyTextBox
            wheelDistanceText(axle) = New MyTextBox
            wheelFactorText(axle) = New MyTextBox

            wheelPulsesText(axle).Width = 50
            wheelDistanceText(axle).Width = 50
            wheelFactorText(axle).Width = 50

            wheelPulsesText(axle).Tag = axle
            wheelDistanceText(axle).Tag = axle
            wheelFactorText(axle).Tag = axle

            AddHandler wheelPulsesText(axle).LostFocus, AddressOf wheelPulsesTextLostFocus
            AddHandler wheelDistanceText(axle).LostFocus, AddressOf wheelDistanceTextLostFocus
            AddHandler wheelFactorText(axle).LostFocus, AddressOf wheelFactorTextLostFocus

            wheelFrame(axle).Controls.Add(wheelPulsesLabel(axle))
            wheelFrame(axle).Controls.Add(wheelPulsesText(axle))
            wheelFrame(axle).Controls.Add(wheelDistanceLabel(axle))
            wheelFrame(axle).Controls.Add(wheelDistanceText(axle))

            wheelFrame(axle).Controls.Add(wheelFactorLabel(axle))
            wheelFrame(axle).Controls.Add(wheelFactorText(axle))

        Next

        ' create and add frames and controls that support set point setup

        configFrame = New MyFrameBox
        setupTab.Controls.Add(configFrame)
        configFrame.Text = "Setup "
        ' Config boxes take Tag j so configTextBoxLostFocus knows which setting was edited. Their
        ' limits and starting values are set further down.
        For j = 0 To UBound(configTextBox)
            configTextBox(j) = New MyTextBox
            configFrame.Controls.Add(configTextBox(j))
            configTextBox(j).Width = 75
            configTextBox(j).Tag = j
            configLabel(j) = New Label
            configFrame.Controls.Add(configLabel(j))
            configLabel(j).AutoSize = True
            AddHandler configTextBox(j).LostFocus, AddressOf configTextBoxLostFocus
        Next

        ' create and add frames and controls that support output displays

        outputFrame = New MyFrameBox
        Controls.Add(outputFrame)
        outputFrame.Text = "Data "
        ' Caption and value labels are created in pairs with the same index. They get their text
        ' in setupLabels and updateOutputs and their positions in moveWindow.
        For j = 0 To UBound(output_S_Label)
            output_S_Label(j) = New Label
            outputFrame.Controls.Add(output_S_Label(j))
            output_S_Label(j).AutoSize = True
            output_D_Label(j) = New Label
            outputFrame.Controls.Add(output_D_Label(j))
            output_D_Label(j).AutoSize = True
        Next

        ' Limits, format and starting value for the pulses boxes. Pulses are shown as stored, with
        ' no decimals, and the 1 to 255 limits match the Byte that wheelPulsesTextLostFocus
        ' stores.
        For j = 0 To UBound(wheelPulsesText)
            With wheelPulsesText(j)
                .myMinValue = 1
                .myMaxValue = 255
                .myFormat = "F0"
                .myValue = engineData.tcPulses(j)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

        ' Distance is stored in tenths of an inch, so it is divided by 10 for display: a stored
        ' 805 shows as 80.5 with format F1.
        For j = 0 To UBound(wheelDistanceText)
            With wheelDistanceText(j)
                .myMinValue = 1
                .myMaxValue = 30000
                .myFormat = "F1"
                .myValue = engineData.tcDistance(j) / 10
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

        For j = 0 To UBound(wheelFactorText)
            With wheelFactorText(j)
                .myMaxValue = 255
                .myMinValue = 0
                .myFormat = "F0"
                .myValue = engineData.tcAverageFactor(j)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

        ' Max ignition reduction is stored in tenths of a degree, so a stored 150 shows as 15.
        With configTextBox(0)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcMaxIgnitionReduction / 10
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(1)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcGainP
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(2)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcGainI
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(3)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcMaxIgnitionCutPercent
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(4)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcCutGainP
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(5)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcCutGainI
            .TextAlign = HorizontalAlignment.Center
        End With

        ' Minimum TPS is stored in ECU units and shown as a percent through EcuUnitsToPercent. The
        ' handler converts it back with PercentToEcuUnits.
        With configTextBox(6)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.tcMinTps)
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(7)
            .myMaxValue = 3000
            .myMinValue = 0
            .myFormat = "F1"
            .myValue = engineData.tcMinNonDrivenSpeed / 10
            .TextAlign = HorizontalAlignment.Center
        End With

        ' setupDesiredTab runs first because the calls that follow use the grids and axis combos
        ' it creates.
        setupDesiredTab()

        setupLabels()
        moveWindow()
        updateOutputs()
        setupEnables()

    End Sub

    ''' <summary>
    ''' Sets the captions. Output rows 6 and 7 and config box 7 depend on tcType. Rate mode shows
    ''' rate of change and hides the minimum non-driven speed, slip mode shows percent slip and
    ''' shows that box, and any other type is treated like rate. Runs again from
    ''' typeComboBoxSelectedIndexChanged when the type changes.
    ''' </summary>
    Public Sub setupLabels()

        Select Case engineData.tcType
            Case TC_TYPE_RATE
                output_S_Label(6).Text = "Desired Rate of Change (ft/sec/sec)"
                output_S_Label(7).Text = "Measured Rate of Change (ft/sec/sec):"
                configLabel(7).Visible = False
                configTextBox(7).Visible = False
            Case TC_TYPE_SLIP
                output_S_Label(6).Text = "Desired Percent Slip (%)"
                output_S_Label(7).Text = "Measured Percent Slip (%):"
                configLabel(7).Visible = True
                configTextBox(7).Visible = True
            Case Else
                output_S_Label(6).Text = "Desired Rate of Change (ft/sec/sec)"
                output_S_Label(7).Text = "Measured Rate of Change (ft/sec/sec):"
                configLabel(7).Visible = False
                configTextBox(7).Visible = False
        End Select

        configLabel(0).Text = "Max Ignition Compensation (deg)"
        configLabel(1).Text = "Gain P - Ignition Compensation"
        configLabel(2).Text = "Gain I - Ignition Compensation"
        configLabel(3).Text = "Max Ignition Cut Percent (%)"
        configLabel(4).Text = "Gain P - Ignition Cut"
        configLabel(5).Text = "Gain I - Ignition Cut"
        configLabel(6).Text = "Min TPS (%)"
        configLabel(7).Text = "Min Non Driven Wheel Speed (ft/sec)"

        output_S_Label(0).Text = "Driven Wheel #1 Speed (ft/sec) :"
        output_S_Label(1).Text = "Driven Wheel #2 Speed (ft/sec) :"
        output_S_Label(2).Text = "Driven Wheel Speed    (ft/sec) :"
        output_S_Label(3).Text = "Non Driven Wheel #1 Speed (ft/sec) :"
        output_S_Label(4).Text = "Non Driven Wheel #2 Speed (ft/sec) :"
        output_S_Label(5).Text = "Non Driven Wheel Speed    (ft/sec) :"

        output_S_Label(8).Text = "Ignition Compensation (deg):"
        output_S_Label(9).Text = "Ignition Cut Percent (%):"

    End Sub

    ''' <summary>
    ''' Refreshes the live value labels from realTimeData and compFactors. The desired value and
    ''' ignition compensation arrive in tenths, so a tcDesiredValue of 125 reads 12.5.
    ''' </summary>
    Public Sub updateOutputs()

        output_D_Label(0).Text = realTimeData.tcDrivenWheelSpeed(0).ToString("F1")
        output_D_Label(1).Text = realTimeData.tcDrivenWheelSpeed(1).ToString("F1")
        output_D_Label(2).Text = realTimeData.tcDrivenWheelSpeed(2).ToString("F1")
        output_D_Label(3).Text = realTimeData.tcNonDrivenWheelSpeed(0).ToString("F1")
        output_D_Label(4).Text = realTimeData.tcNonDrivenWheelSpeed(1).ToString("F1")
        output_D_Label(5).Text = realTimeData.tcNonDrivenWheelSpeed(2).ToString("F1")

        output_D_Label(6).Text = (realTimeData.tcDesiredValue / 10).ToString("F1")
        ' Row 7 is blanked first and filled only for rate or slip mode, so another type leaves it
        ' empty.
        output_D_Label(7).Text = ""

        output_D_Label(8).Text = (compFactors.tcIgnitionComp / 10).ToString("F1")
        output_D_Label(9).Text = (realTimeData.tcIgnitionCutPercent).ToString("F1")

        Select Case engineData.tcType
            Case TC_TYPE_RATE
                output_D_Label(7).Text = realTimeData.tcWheelSpeedRateOfChange.ToString("F1")
            Case TC_TYPE_SLIP
                output_D_Label(7).Text = realTimeData.tcSlipPercent.ToString("F1")
        End Select

        ' Any tcRunning above zero counts as armed.
        If realTimeData.tcRunning > 0 Then

            runningLabel.Text = "  Status: Armed  "
            runningLabel.BackColor = Color.LimeGreen
            runningLabel.ForeColor = Color.Black

        Else

            runningLabel.Text = "  Status: NOT Armed  "
            runningLabel.BackColor = Color.Red
            runningLabel.ForeColor = Color.White

        End If
        ' Moves the highlighted cells and the cross to the new operating point after each refresh.
        tcLookup()

    End Sub

    ''' <summary>
    ''' Places the controls at fixed pixel positions. Positions taken from another control's Right
    ''' or Bottom need that control placed first, so statement order matters: for example,
    ''' runningLabel follows enableCheckBox.Right.
    ''' </summary>
    Public Sub moveWindow()

        enableCheckBox.Location = New Point(10, 10)
        runningLabel.Location = New Point(enableCheckBox.Right + 10, 5)
        infoLabel.Location = New Point(runningLabel.Left, runningLabel.Bottom + 5)

        typeComboBox.Location = New Point(10, infoLabel.Bottom + 10)
        typeComboBox.Width = 280

        wheelFrame(0).Location = New Point(10, 10)
        wheelFrame(0).Size = New Point(610, 80)

        wheelFrame(1).Location = New Point(10, wheelFrame(0).Bottom + 10)
        wheelFrame(1).Size = New Point(610, 80)

        ' Channels 0-1 and 2-3 use the same two rows inside their own frames: channel 2 takes
        ' channel 0's y (20) and channel 3 takes channel 1's y (45). LabelToTextBoxOffset shifts
        ' each label relative to its combo.
        For channelNumber = 0 To UBound(frequencyChannelCombo)
            If channelNumber < 2 Then
                frequencyChannelLabel(channelNumber).Location = New Point(10, 20 + 25 * channelNumber + LabelToTextBoxOffset)
                frequencyChannelCombo(channelNumber).Location = New Point(75, 20 + 25 * channelNumber)
            Else
                frequencyChannelLabel(channelNumber).Location = New Point(10, 20 + 25 * (channelNumber - 2) + LabelToTextBoxOffset)
                frequencyChannelCombo(channelNumber).Location = New Point(75, 20 + 25 * (channelNumber - 2))
            End If
            frequencyChannelCombo(channelNumber).Width = 100
        Next

        ' The same coordinates apply in both wheel frames, because each axle's controls live in
        ' their own frame.
        For axle = 0 To UBound(wheelPulsesText)
            wheelPulsesLabel(axle).Location = New Point(200, 20 + LabelToTextBoxOffset)
            wheelDistanceLabel(axle).Location = New Point(200, 45 + LabelToTextBoxOffset)
            wheelDistanceText(axle).Location = New Point(wheelDistanceLabel(axle).Right + 10, 45)
            wheelPulsesText(axle).Location = New Point(wheelDistanceLabel(axle).Right + 10, 20)
            wheelFactorLabel(axle).Location = New Point(420, 20)
            wheelFactorText(axle).Location = New Point(520, 30)
        Next

        configFrame.Location = New Point(10, wheelFrame(1).Bottom + 10)
        configFrame.Size = New Point(wheelFrame(0).Width, 175)

        ' The first six config rows form a left column at 25-pixel spacing. Indexes 6 and 7 start
        ' a right column at the top, so index 6 sits beside index 0.
        For j = 0 To UBound(configLabel)
            If j < 6 Then
                configLabel(j).Location = New Point(10, 20 + 25 * j + LabelToTextBoxOffset)
                configTextBox(j).Location = New Point(200, 20 + 25 * j)
            Else
                configLabel(j).Location = New Point(310, 20 + 25 * (j - 6) + LabelToTextBoxOffset)
                configTextBox(j).Location = New Point(500, 20 + 25 * (j - 6))
            End If
        Next

        outputFrame.Location = New Point(10, typeComboBox.Bottom + 10)
        outputFrame.Size = New Point(typeComboBox.Width, 330)

        ' i is the display row and skips positions 3 and 7 to leave gaps. Labels 0-2 take rows
        ' 0-2, labels 3-5 take rows 4-6, and labels 6-9 take rows 8-11.
        Dim i As Integer = 0
        For j = 0 To UBound(output_S_Label)
            If i = 3 Or i = 7 Then
                i = i + 1
            End If
            output_S_Label(j).Location = New Point(10, 20 + 25 * i + LabelToTextBoxOffset)
            output_D_Label(j).Location = New Point(220, 20 + 25 * i + LabelToTextBoxOffset)
            i = i + 1
        Next
        ' The tab control sits to the right of the output frame and is 70 pixels wider than the
        ' wheel frames it contains.
        tcTab.Location = New Point(outputFrame.Right + 10, 10)
        tcTab.Size = New Point(wheelFrame(0).Width + 70, 400)

    End Sub

    ''' <summary>
    ''' Copies the stored settings from engineData into the controls in display units, then fills
    ''' the three grids. Each handler writes only when the control value differs from engineData, so
    ''' reloading here sends nothing back. SmoothRow and SmoothCol read grid cells, so callers
    ''' reload through this after changing the arrays.
    ''' </summary>
    Private Sub updateValues()

        typeComboBox.SelectedIndex = engineData.tcType

        If engineData.tcEnable = 0 Then
            enableCheckBox.Checked = False
        Else
            enableCheckBox.Checked = True
        End If

        frequencyChannelCombo(0).SelectedIndex = engineData.tcChannel(0)
        frequencyChannelCombo(1).SelectedIndex = engineData.tcChannel(1)
        frequencyChannelCombo(2).SelectedIndex = engineData.tcChannel(2)
        frequencyChannelCombo(3).SelectedIndex = engineData.tcChannel(3)

        wheelDistanceText(0).Text = Format(engineData.tcDistance(0) / 10, wheelDistanceText(0).myFormat)
        wheelDistanceText(1).Text = Format(engineData.tcDistance(1) / 10, wheelDistanceText(1).myFormat)

        wheelPulsesText(0).Text = engineData.tcPulses(0).ToString("F0")
        wheelPulsesText(1).Text = engineData.tcPulses(1).ToString("F0")

        wheelFactorText(0).Text = engineData.tcAverageFactor(0).ToString("F0")
        wheelFactorText(1).Text = engineData.tcAverageFactor(1).ToString("F0")

        configTextBox(0).Text = Format(engineData.tcMaxIgnitionReduction / 10, configTextBox(0).myFormat)
        configTextBox(1).Text = Format(engineData.tcGainP, configTextBox(1).myFormat)
        configTextBox(2).Text = Format(engineData.tcGainI, configTextBox(2).myFormat)
        configTextBox(3).Text = Format(engineData.tcMaxIgnitionCutPercent, configTextBox(3).myFormat)
        configTextBox(4).Text = Format(engineData.tcCutGainP, configTextBox(4).myFormat)
        configTextBox(5).Text = Format(engineData.tcCutGainI, configTextBox(5).myFormat)
        configTextBox(6).Text = Format(EcuUnitsToPercent(engineData.tcMinTps), configTextBox(6).myFormat)
        configTextBox(7).Text = Format(engineData.tcMinNonDrivenSpeed / 10, configTextBox(7).myFormat)

        typeComboBox.SelectedIndex = engineData.tcType

        ' Set Points

        For n = 0 To grid.ColumnCount - 1
            For j = 0 To grid.RowCount - 1
                grid.Item(n, j).Value = (engineData.tcDesiredArray.array(n, j) / 10).ToString("F1")
            Next
        Next

        ' Each axis cell shows its stored breakpoint converted by decodeEcuData for that axis
        ' type.
        For j = 0 To xGrid.RowCount - 1
            xGrid.Item(0, j).Value = decodeEcuData(engineData.tcDesiredArray.xArray(j), engineData.tcDesiredArray.xType)
        Next

        For j = 0 To yGrid.ColumnCount - 1
            yGrid.Item(j, 0).Value = decodeEcuData(engineData.tcDesiredArray.yArray(j), engineData.tcDesiredArray.yType)
        Next

    End Sub

    ''' <summary>
    ''' Applies enable states from tcType and tcEnable. Rate mode disables the non-driven wheel
    ''' frame, while slip and any other type leave it enabled. The output frame is enabled only
    ''' while tcEnable is above zero. Also syncs the check box and, through setupGridEnables, the
    ''' axis combos and grid colours.
    ''' </summary>
    Public Sub setupEnables()

        Dim wheel1Enable As Boolean
        Dim wheel2Enable As Boolean
        Dim tcEnable As Boolean

        wheel1Enable = True
        wheel2Enable = True

        Select Case engineData.tcType
            Case TC_TYPE_RATE
                wheel1Enable = True
                wheel2Enable = False
            Case TC_TYPE_SLIP
                wheel1Enable = True
                wheel2Enable = True
        End Select

        If engineData.tcEnable > 0 Then
            tcEnable = True
            ' If Checked changes here, the handler finds tcEnable already equal and writes
            ' nothing. Its own setupEnables call then sets Checked to the same value, which raises
            ' no further event.
            enableCheckBox.Checked = True
        Else
            tcEnable = False
            enableCheckBox.Checked = False
        End If

        outputFrame.Enabled = tcEnable

        enableCheckBox.Enabled = wheel1Enable
        wheelFrame(0).Enabled = wheel1Enable
        wheelFrame(1).Enabled = wheel2Enable
        configFrame.Enabled = wheel1Enable
        outputFrame.Enabled = tcEnable And wheel1Enable
        setupGridEnables()

    End Sub
    ''' <summary>
    ''' Writes the channel chosen in one of the four combos. Tag gives the index into tcChannel, and
    ''' the write happens only when the selection differs from what is stored.
    ''' </summary>
    Private Sub frequencyChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim channelNumber As Integer = CInt(CType(sender, MyComboBox).Tag)
        Dim myValue As Byte = frequencyChannelCombo(channelNumber).SelectedIndex
        If Not setupFlag Then
            If engineData.tcChannel(channelNumber) <> myValue Then
                engineData.tcChannel(channelNumber) = myValue
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' On a real type change, the captions and enable states are rebuilt before the new settings
    ''' are sent.
    ''' </summary>
    Private Sub typeComboBoxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            If engineData.tcType <> typeComboBox.SelectedIndex Then
                engineData.tcType = typeComboBox.SelectedIndex
                setupLabels()
                setupEnables()
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores 1 or 0 for the box and writes only on change. setupEnables, and
    ''' frmSetup.setupIgnitionEnables when that form is visible, run on every change, including
    ''' during setup, so dependent enable states follow the box.
    ''' </summary>
    Private Sub enableCheckBoxCheckedChanged(sender As Object, e As EventArgs)
        If Not setupFlag Then
            Dim myValue As Byte
            If enableCheckBox.Checked Then
                myValue = 1
            Else
                myValue = 0
            End If
            If engineData.tcEnable <> myValue Then
                engineData.tcEnable = myValue
                frmEthernet.WriteTractionControl()
            End If
        End If 'If Not setupFlag Then
        setupEnables()
        If frmSetup.Visible Then frmSetup.setupIgnitionEnables()

    End Sub

    ''' <summary>
    ''' Distance is entered in inches with one decimal and stored in tenths as a UInt16, so 80.5
    ''' becomes 805.
    ''' </summary>
    Private Sub wheelDistanceTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim axleNumber As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim myValue As UInt16

        myValue = wheelDistanceText(axleNumber).myValue * 10
        If Not setupFlag Then
            If engineData.tcDistance(axleNumber) <> myValue Then
                engineData.tcDistance(axleNumber) = myValue
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The weighting factor is stored exactly as entered, as a Byte.
    ''' </summary>
    Private Sub wheelFactorTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim axleNumber As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim myValue As Byte
        myValue = wheelFactorText(axleNumber).myValue

        If Not setupFlag Then
            If engineData.tcAverageFactor(axleNumber) <> myValue Then
                engineData.tcAverageFactor(axleNumber) = myValue
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pulses per revolution are stored exactly as entered, as a Byte.
    ''' </summary>
    Private Sub wheelPulsesTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim axleNumber As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim myValue As Byte

        myValue = wheelPulsesText(axleNumber).myValue
        If Not setupFlag Then
            If engineData.tcPulses(axleNumber) <> myValue Then
                engineData.tcPulses(axleNumber) = myValue
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts the edited value to stored units by its Tag index and writes only when it differs.
    ''' Indexes 0 and 7 are multiplied by 10, index 6 goes through PercentToEcuUnits, and the rest
    ''' are stored as entered. updateValues then reformats every box from engineData, so each box
    ''' shows the value as it was stored.
    ''' </summary>
    Private Sub configTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim myValue As Single
        Dim myShortValue As Short

        If Not setupFlag Then
            Select Case myIndex
                Case 0 ' Max Ignition Compensation (Deg)
                    ' Assigning the Single to a Short rounds it, so 12.34 degrees stores 123, and
                    ' the box then shows 12.
                    myShortValue = configTextBox(myIndex).myValue * 10
                    If engineData.tcMaxIgnitionReduction <> myShortValue Then
                        engineData.tcMaxIgnitionReduction = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 1 ' Set Point Gain P
                    myShortValue = configTextBox(myIndex).myValue
                    If engineData.tcGainP <> myShortValue Then
                        engineData.tcGainP = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 2 ' Set Point Gain I
                    myShortValue = configTextBox(myIndex).myValue
                    If engineData.tcGainI <> myShortValue Then
                        engineData.tcGainI = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 3 ' Max Ignition Cut Percent (%)
                    myShortValue = configTextBox(myIndex).myValue
                    If engineData.tcMaxIgnitionCutPercent <> myShortValue Then
                        engineData.tcMaxIgnitionCutPercent = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 4 ' Max Ignition Cut Gain P
                    myShortValue = configTextBox(myIndex).myValue
                    If engineData.tcCutGainP <> myShortValue Then
                        engineData.tcCutGainP = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 5 ' Max Ignition Cut Gain I
                    myShortValue = configTextBox(myIndex).myValue
                    If engineData.tcCutGainI <> myShortValue Then
                        engineData.tcCutGainI = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 6 'Min TPS (%)
                    myValue = configTextBox(myIndex).myValue
                    ' The percent becomes ECU units before it is compared, so the check is made
                    ' against the stored form.
                    myShortValue = PercentToEcuUnits(myValue)
                    If engineData.tcMinTps <> myShortValue Then
                        engineData.tcMinTps = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case 7 'Min Non Driven Wheel Speed (ft/sec)
                    myValue = configTextBox(myIndex).myValue
                    myShortValue = myValue * 10
                    If engineData.tcMinNonDrivenSpeed <> myShortValue Then
                        engineData.tcMinNonDrivenSpeed = myShortValue
                        frmEthernet.WriteTractionControl()
                    End If
                Case Else
                    MsgBox("configTextBox")
            End Select
            ' The reload runs after any index, even when nothing changed, which puts a box that
            ' held unconverted text back to the stored value.
            updateValues()
        End If

    End Sub

    ' Support routines related to set points

    Private Sub tcTab_Click(sender As Object, e As EventArgs) Handles tcTab.Click
        ' Changing tabs clears the selection in all three grids, so an old selection does not
        ' carry into Smooth or a block edit.
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()
    End Sub
    ''' <summary>
    ''' Owner-draw handler needed by OwnerDrawFixed. It centres each tab's title, in bold for the
    ''' selected tab, and disposes the font and format it creates on each call.
    ''' </summary>
    Private Sub tcTab_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles tcTab.DrawItem
        Dim tabFormat As New StringFormat()
        Dim tabCtl As TabControl = sender
        tabFormat.Alignment = StringAlignment.Center
        tabFormat.LineAlignment = StringAlignment.Center
        Dim tabName As String = tabCtl.TabPages(e.Index).Text
        Dim tabFont As Font
        Dim tabBounds As New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
        If e.State = DrawItemState.Selected Then
            tabFont = New Font(tabCtl.Font, FontStyle.Bold)
        Else
            tabFont = New Font(tabCtl.Font, FontStyle.Regular)
        End If
        e.Graphics.DrawString(tabName, tabFont, Brushes.Black, tabBounds, tabFormat)
        tabFont.Dispose()
        tabFormat.Dispose()

    End Sub

    ''' <summary>
    ''' Builds the Set Point tab: the 8x8 grid, the one-column xGrid and one-row yGrid with their
    ''' type combos, and the afFrame controls, then loads and colours them. Layout is suspended
    ''' while controls are added and sized. Sizes come from the default row height and fixed column
    ''' widths, so each grid shows all eight cells.
    ''' </summary>
    Private Sub setupDesiredTab()

        SuspendLayout()

        ' set up the desired frames

        frame(0) = New MyFrameBox
        desiredTab.Controls.Add(frame(0))
        ' The frame caption follows tcType at build time; another type leaves it without text.
        If engineData.tcType = TC_TYPE_RATE Then
            frame(0).Text = "Desired Rate of Change (ft/sec/sec)"
        ElseIf engineData.tcType = TC_TYPE_SLIP Then
            frame(0).Text = "Desired Percent Slip (%)"
        End If

        frame(1) = New MyFrameBox
        desiredTab.Controls.Add(frame(1))
        frame(1).Text = "y Axis"

        frame(2) = New MyFrameBox
        desiredTab.Controls.Add(frame(2))
        frame(2).Text = "x Axis"

        ' create the main desired grid

        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)

        grid.RowCount = 8
        grid.ColumnCount = 8

        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False

        grid.ClearSelection()
        ' Size example: 50-pixel columns make the grid 50*8+8 = 408 pixels wide, and its height is
        ' eight default rows plus 8.
        Dim g1 As Single = grid.Rows(0).Height
        Dim g2 As Single = 50

        grid.Size = New Point(g2 * 8 + 8, g1 * 8 + 8)

        For col = 0 To grid.ColumnCount - 1
            grid.Columns(col).Width = g2
            For row = 0 To grid.RowCount - 1
                grid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                grid.Item(col, row).Style.Format = "F0"
            Next
        Next

        ' create the x grid

        xGrid = New MyOtherDataGridView
        frame(1).Controls.Add(xGrid)

        xGrid.RowCount = 8
        xGrid.ColumnCount = 1

        xGrid.RowHeadersVisible = False
        xGrid.ColumnHeadersVisible = False
        xGrid.ScrollBars = ScrollBars.None

        xGrid.ClearSelection()
        g1 = xGrid.Rows(0).Height
        g2 = 105

        ' Starting size only; its width is recomputed once frame(1) has its size.
        xGrid.Size = New Point(g2 + 5, g1 * 8 + 8)

        For col = 0 To xGrid.ColumnCount - 1
            xGrid.Columns(col).Width = g2
            For row = 0 To xGrid.RowCount - 1
                xGrid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                xGrid.Item(col, row).Style.Format = "F0"
            Next
        Next

        ' create the y grid

        yGrid = New MyOtherDataGridView
        frame(2).Controls.Add(yGrid)

        yGrid.RowCount = 1
        yGrid.ColumnCount = 8

        yGrid.RowHeadersVisible = False
        yGrid.ColumnHeadersVisible = False
        yGrid.ScrollBars = ScrollBars.None

        yGrid.ClearSelection()
        g1 = xGrid.Rows(0).Height
        g2 = 50

        yGrid.Size = New Point(g2 * 8 + 8, g1 + 8)

        For col = 0 To yGrid.ColumnCount - 1
            yGrid.Columns(col).Width = g2
            For row = 0 To yGrid.RowCount - 1
                yGrid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                yGrid.Item(col, row).Style.Format = "F0"
            Next
        Next

        ' set the location of the grids within the frames.

        grid.Location = New Point(10, 45)
        xGrid.Location = New Point(10, 45)
        yGrid.Location = New Point(10, 20)

        ' Frames are placed left to right. frame(1) goes first, frame(0) goes to its right using
        ' frame(1).Right, and frame(2) goes under frame(0). Each Location depends on sizes set
        ' just before it.
        frame(1).Location = New Point(10, 10)
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(200, frame(0).Height)
        frame(0).Location = New Point(frame(1).Right + 10, 10)

        ' xGrid fills frame(1) less a 10-pixel margin on each side, and its one column fills the
        ' grid less 5 pixels.
        xGrid.Width = frame(1).Width - 20
        xGrid.Columns(0).Width = xGrid.Width - 5

        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, g1 + 70)

        ' create two combo boxes to set the desired x and y scales.

        Dim i As Integer
        ' Both axis combos list tcDesiredTypeArray in order, so SelectedIndex equals the stored
        ' xType or yType.
        For i = 0 To 1
            typeCombo(i) = New MyComboBox
            typeCombo(i).Items.Clear()
            typeCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            typeCombo(i).Tag = i
            For j = 0 To UBound(tcDesiredTypeArray)
                typeCombo(i).Items.Add(tcDesiredTypeArray(j))
            Next
        Next

        typeCombo(0).Width = frame(1).Width - 20
        typeCombo(1).Width = typeCombo(0).Width

        ' Handlers are attached before setupGridEnables sets SelectedIndex. Both that call and the
        ' reload happen while setupFlag is True, so nothing is written.
        AddHandler typeCombo(0).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        AddHandler typeCombo(1).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        frame(1).Controls.Add(typeCombo(0))
        typeCombo(0).Location = New Point(10, 20)
        frame(2).Controls.Add(typeCombo(1))
        typeCombo(1).Location = New Point(frame(2).Width / 2 - typeCombo(1).Width / 2, yGrid.Top + yGrid.Height + 10)

        ' set up event handlers for grids

        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler xGrid.GotFocus, AddressOf xgridGotFocus
        AddHandler yGrid.GotFocus, AddressOf ygridGotFocus

        'set up auto fill frame

        afFrame = New MyFrameBox
        desiredTab.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        afFrame.Location = New Point(frame(1).Left, frame(1).Bottom + 10)
        afFrame.Size = New Point(frame(1).Width, frame(2).Height)

        ' Index 0 is the box captioned Max (100.0 at start) and index 1 the box captioned Min
        ' (0.0). Button tag 0 fills xArray and tag 1 fills yArray in afbuttonClick.
        For j = 0 To 1
            ' create auto fill Button
            afButton(j) = New Button
            afFrame.Controls.Add(afButton(j))
            afButton(j).AutoSize = True
            afButton(j).Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            afButton(j).Tag = j
            AddHandler afButton(j).Click, AddressOf afbuttonClick
            ' create auto fill min max textbox
            afText(j) = New MyTextBox
            afFrame.Controls.Add(afText(j))
            afText(j).Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            afText(j).TextAlign = HorizontalAlignment.Center
            afText(j).myMaxValue = 30000
            afText(j).myMinValue = -30000
            ' create auto fill labels
            afLabel(j) = New Label
            afFrame.Controls.Add(afLabel(j))
            afLabel(j).AutoSize = True
            afLabel(j).Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"

        afButton(0).Text = "y Axis"
        afButton(1).Text = "x Axis"

        afButton(0).Width = 40
        afButton(1).Width = 40

        afText(0).Width = 65
        afText(1).Width = 65

        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)

        afButton(0).Location = New Point(10, 60)
        afButton(1).Location = New Point(afButton(0).Right + 10, 60)

        afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)

        ' The grids now exist, so they can be loaded and coloured. Selections made while loading
        ' are then cleared so no cell starts selected.
        updateValues()
        setupGridEnables()

        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()

        yGrid.Visible = True
        xGrid.Visible = True
        grid.Visible = True

        ResumeLayout()

    End Sub

    ''' <summary>
    ''' Turns a stored breakpoint into display text by type: RPM as stored, wheel speeds in tenths
    ''' (125 gives 12.5), TPS as a percent, MAP as pressure, and analog inputs as volts with two
    ''' decimals. Any other type shows TBD.
    ''' </summary>
    Private Function decodeEcuData(data As Short, dataType As Byte) As String

        Dim s As String = ""
        Select Case dataType
            Case TC_DESIRED_TYPE_RPM
                s = data.ToString("F0")
            Case TC_DESIRED_TYPE_DRIVEN_WHEEL
                s = (data / 10).ToString("F1")
            Case TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                s = (data / 10).ToString("F1")
            Case TC_DESIRED_TYPE_TPS
                Dim f As Single = EcuUnitsToPercent(data)
                s = f.ToString("F1")
            Case TC_DESIRED_TYPE_MAP
                Dim f As Single = EcuUnitsToPressure(data)
                s = f.ToString("F1")
            Case TC_DESIRED_TYPE_ANALOG_1 To TC_DESIRED_TYPE_ANALOG_7
                Dim f As Single = EcuUnitsToVolts(data)
                s = f.ToString("F2")
            Case TC_DESIRED_TYPE_ANALOG_8
                Dim f As Single = EcuUnitsToVolts(data)
                s = f.ToString("F2")
            Case Else
                s = "TBD"
        End Select
        Return s

    End Function

    ' support routines for grids

    Private Sub setupGridEnables()

        ' Syncs the axis combos with the stored types, and the shared handler sees no difference.
        ' Then paints every cell of the three grids aquamarine while tcEnable is set, or
        ' DISABLE_COLOR when it is not.
        typeCombo(0).SelectedIndex = engineData.tcDesiredArray.xType
        typeCombo(1).SelectedIndex = engineData.tcDesiredArray.yType

        Dim gridDataColor As Color
        If engineData.tcEnable > 0 Then
            gridDataColor = Color.Aquamarine
        Else
            gridDataColor = DISABLE_COLOR
        End If

        For row = 0 To grid.ColumnCount - 1
            For col = 0 To grid.RowCount - 1
                grid.Item(row, col).Style.BackColor = gridDataColor
            Next
        Next

        For row = 0 To xGrid.ColumnCount - 1
            For col = 0 To xGrid.RowCount - 1
                xGrid.Item(row, col).Style.BackColor = gridDataColor
            Next
        Next

        For row = 0 To yGrid.ColumnCount - 1
            For col = 0 To yGrid.RowCount - 1
                yGrid.Item(row, col).Style.BackColor = gridDataColor
            Next
        Next

    End Sub

    ''' <summary>
    ''' When one grid gets focus, the other two lose their selection, so Smooth and the bound
    ''' finders see only this grid's cells. gridWithFocus records the grid.
    ''' </summary>
    Private Sub gridGotFocus(sender As Object, e As EventArgs)
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
    End Sub

    Private Sub xgridGotFocus(sender As Object, e As EventArgs)
        grid.ClearSelection()
        yGrid.ClearSelection()
        gridWithFocus = X_GRID
    End Sub

    Private Sub ygridGotFocus(sender As Object, e As EventArgs)
        xGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = Y_GRID
    End Sub

    ''' <summary>
    ''' Fills one axis with eight evenly spaced defaults for a type. The x axis (myAxis 0) gets them
    ''' in reverse so it decreases, and the y axis gets them in order so it increases, matching the
    ''' order adjusttcXYArray checks. For RPM the values are 0, 1000, ..., 7000, so xArray becomes
    ''' 7000 down to 0.
    ''' </summary>
    Private Sub setupDefaultAxis(myType As Byte, myAxis As Byte)

        Dim n As Byte = 7
        ' Declared with upper bound 8, but only indexes 0 to 7 are filled and read.
        Dim defaultValues(n + 1) As Short
        For i = 0 To n
            Select Case myType
                Case TC_DESIRED_TYPE_RPM
                    defaultValues(i) = 1000 * i
                Case TC_DESIRED_TYPE_DRIVEN_WHEEL
                    defaultValues(i) = i * 10
                Case TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                    defaultValues(i) = i * 10
                Case TC_DESIRED_TYPE_TPS
                    ' TPS spreads 0 to 100 percent in seven steps of about 14.3 percent each.
                    defaultValues(i) = PercentToEcuUnits(100 / n * i)
                Case TC_DESIRED_TYPE_MAP
                    ' The top of the MAP range depends on engineData.systemPressureType.
                    If engineData.systemPressureType = 0 Then
                        defaultValues(i) = PressureToEcuUnits(14.7 / n * i)
                    Else
                        defaultValues(i) = PressureToEcuUnits(101 / n * i)
                    End If
                Case TC_DESIRED_TYPE_ANALOG_1 To TC_DESIRED_TYPE_ANALOG_7
                    ' Analog defaults span 0 to 5 volts (0 to 22 for analog 8), and the same range
                    ' goes to VoltsToEcuUnits.
                    defaultValues(i) = VoltsToEcuUnits((i / n) * 5, 5)
                Case TC_DESIRED_TYPE_ANALOG_8
                    defaultValues(i) = VoltsToEcuUnits((i / n) * 22, 22)
                Case Else
                    defaultValues(i) = i * 10
            End Select
        Next

        ' Index j of xArray takes entry n - j, which reverses the list; yArray takes it straight.
        For j = 0 To n
            If myAxis = 0 Then
                engineData.tcDesiredArray.xArray(j) = defaultValues(n - j)
            Else
                engineData.tcDesiredArray.yArray(j) = defaultValues(j)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Shared by both axis combos. Each combo is compared with its stored type, and a change resets
    ''' that axis to defaults, discarding its old breakpoints, then reloads the grids and writes.
    ''' Assignments in setupGridEnables match the stored types, so they cause no reset.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            If engineData.tcDesiredArray.xType <> typeCombo(0).SelectedIndex Then
                engineData.tcDesiredArray.xType = typeCombo(0).SelectedIndex
                setupDefaultAxis(engineData.tcDesiredArray.xType, 0)
                updateValues()
                frmEthernet.WriteTractionControl()
            End If
            If engineData.tcDesiredArray.yType <> typeCombo(1).SelectedIndex Then
                engineData.tcDesiredArray.yType = typeCombo(1).SelectedIndex
                setupDefaultAxis(engineData.tcDesiredArray.yType, 1)
                updateValues()
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns the cell being edited white and records the selected block, which Grid_CellEndEdit
    ''' then fills.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()
    End Sub

    ''' <summary>
    ''' Restores the cell colour, then writes the entered value into every cell of the block
    ''' recorded at begin edit, so typing into one cell of a selected block sets the whole block.
    ''' Each cell is redisplayed from the value adjustTcArray stored, and then the tables are sent.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit

        Dim gridDataColor As Color

        If engineData.tcEnable > 0 Then
            gridDataColor = Color.Aquamarine
        Else
            gridDataColor = DISABLE_COLOR
        End If
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = gridDataColor

        Dim myData As Single
        Try
            ' If the cell text cannot be read as a Single, the cell's stored value, tenths divided
            ' by 10, is used instead.
            myData = grid(e.ColumnIndex, e.RowIndex).Value
        Catch
            myData = engineData.tcDesiredArray.array(e.ColumnIndex, e.RowIndex) / 10
        End Try

        Dim v As Single
        For j = selectedRowMin To selectedRowMax
            For i = selectedColMin To selectedColMax
                v = adjustTcArray(myData, i, j)
                grid(i, j).Value = (v / 10).ToString("F1")
            Next
        Next

        Dim success As Boolean = frmEthernet.WriteTractionControl

    End Sub

    ''' <summary>
    ''' Clamps a display value to 0..3000 and stores it in tenths as a Short, returning the stored
    ''' number. The top value becomes 30000, which fits a Short. Example: 12.34 stores 123, and the
    ''' grid then shows 12.3.
    ''' </summary>
    Private Function adjustTcArray(value As Single, col As Integer, row As Integer) As Short
        If value > 3000 Then value = 3000
        If value < 0 Then value = 0
        Dim v As Short = value * 10
        engineData.tcDesiredArray.array(col, row) = v
        Return v
    End Function

    ''' <summary>
    ''' Bounding rectangle of the main grid's selected cells. Cells (1,2) and (3,5) give rows 2..5
    ''' and columns 1..3, and any gaps inside the rectangle are included. With nothing selected the
    ''' bounds keep their previous values.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim r, c, n As Integer
        n = grid.GetCellCount(DataGridViewElementStates.Selected)
        If n = 0 Then Exit Sub
        selectedRowMax = grid.SelectedCells.Item(0).RowIndex
        selectedRowMin = grid.SelectedCells.Item(0).RowIndex
        selectedColMax = grid.SelectedCells.Item(0).ColumnIndex
        selectedColMin = grid.SelectedCells.Item(0).ColumnIndex

        ' A single selected cell gives equal minimum and maximum bounds.
        If n < 2 Then Exit Sub

        For j = 1 To n - 1
            r = grid.SelectedCells.Item(j).RowIndex
            c = grid.SelectedCells.Item(j).ColumnIndex
            If selectedRowMax < r Then selectedRowMax = r
            If selectedRowMin > r Then selectedRowMin = r
            If selectedColMax < c Then selectedColMax = c
            If selectedColMin > c Then selectedColMin = c
        Next

    End Sub

    ''' <summary>
    ''' Row bounds of the xGrid selection only; the column bounds are left untouched.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim r, n As Integer
        n = xGrid.GetCellCount(DataGridViewElementStates.Selected)
        If n = 0 Then Exit Sub
        selectedRowMax = xGrid.SelectedCells.Item(0).RowIndex
        selectedRowMin = xGrid.SelectedCells.Item(0).RowIndex
        If n < 2 Then Exit Sub
        For j = 1 To n - 1
            r = xGrid.SelectedCells.Item(j).RowIndex
            If selectedRowMax < r Then selectedRowMax = r
            If selectedRowMin > r Then selectedRowMin = r
        Next
    End Sub

    Private Sub menuSmooth_Click(sender As Object, e As EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Interpolates linearly between the end values of the selected range in the focused grid,
    ''' sends the tables and reloads the grids. For a main-grid block, the top and bottom rows are
    ''' smoothed first, then each column is filled between them.
    ''' </summary>
    Public Sub Smooth()

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
                Exit Sub

            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                ' A single-row selection from column 0 to 4 with end values 10 and 50 becomes 10,
                ' 20, 30, 40, 50. A single cell is left as it is.
                If (selectedRowMax = selectedRowMin) Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf (selectedColMax = selectedColMin) Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    ' SmoothCol reads grid cells, not the array, so the grid must first show the
                    ' rows just smoothed.
                    updateValues()
                    ' With only two rows selected, both are already smoothed as rows, so the
                    ' column pass runs only when a row lies between them.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For i = selectedColMin To selectedColMax
                            SmoothCol(i, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If
                Dim result As Boolean = frmEthernet.WriteTractionControl
                updateValues()

            Case X_GRID
                FindMaxMinSelectedRegionX()
                ' Axis smoothing stores through adjusttcXYArray with the order check overridden.
                SmoothX(selectedRowMin, selectedRowMax)
                Dim result As Boolean = frmEthernet.WriteTractionControl
                updateValues()

            Case Y_GRID
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)
                Dim result As Boolean = frmEthernet.WriteTractionControl
                updateValues()

            Case Else
                MsgBox("Unknown ")

        End Select

    End Sub

    ''' <summary>
    ''' Column interpolation. It reads the end cells as displayed values and writes interpolated
    ''' ones through adjustTcArray, which clamps them and stores tenths. The grid is not refreshed
    ''' here, so callers reload with updateValues. Example: rows 0 and 3 holding 0 and 30 give 0,
    ''' 10, 20, 30.
    ''' </summary>
    Private Sub SmoothCol(col As Integer, rowMin As Integer, rowMax As Integer)

        Dim dRow As Integer = rowMax - rowMin
        Dim value, delta, begin As Single

        If dRow = 0 Then Exit Sub

        value = grid(col, rowMax).Value
        begin = grid(col, rowMin).Value
        delta = (value - begin) / dRow
        For j = rowMin To rowMax
            value = begin + delta * (j - rowMin)
            adjustTcArray(value, col, j)
        Next

    End Sub

    ''' <summary>
    ''' Same as SmoothCol but along one row, from colMin to colMax, and it also returns at once for
    ''' a single cell.
    ''' </summary>
    Private Sub SmoothRow(row As Integer, colMin As Integer, colMax As Integer)
        Dim dCol As Integer = colMax - colMin
        If dCol = 0 Then Exit Sub
        Dim value, delta, begin As Single
        value = grid(colMax, row).Value
        begin = grid(colMin, row).Value
        delta = (value - begin) / dCol
        For i = colMin To colMax
            value = begin + delta * (i - colMin)
            adjustTcArray(value, i, row)
        Next
    End Sub

    ''' <summary>
    ''' Interpolates xArray between the selected end rows of xGrid, reading display values. The
    ''' order check is overridden, so each point is stored even while the next one still holds its
    ''' old value.
    ''' </summary>
    Private Sub SmoothX(rowMin As Integer, rowMax As Integer)

        Dim dRow As Integer = rowMax - rowMin
        Dim value, delta, begin As Single

        If dRow = 0 Then Exit Sub

        value = xGrid(0, rowMax).Value
        begin = xGrid(0, rowMin).Value
        delta = (value - begin) / dRow
        For j = rowMin To rowMax
            value = begin + delta * (j - rowMin)
            adjusttcXYArray(value, j, True, True)
        Next
    End Sub

    ''' <summary>
    ''' Interpolates yArray between the selected end columns of yGrid in the same way, also with the
    ''' order check overridden.
    ''' </summary>
    Private Sub SmoothY(colMin As Integer, colMax As Integer)
        Dim dCol As Integer = colMax - colMin
        If dCol = 0 Then Exit Sub
        Dim value, delta, begin As Single
        value = yGrid(colMax, 0).Value
        begin = yGrid(colMin, 0).Value
        delta = (value - begin) / dCol
        For i = colMin To colMax
            value = begin + delta * (i - colMin)
            adjusttcXYArray(value, i, False, True)
        Next
    End Sub

    ''' <summary>
    ''' Converts a display value for one axis to stored units by that axis's type, clamping it
    ''' first. The value is stored at index when the order rule holds or overRideCheck is set. flag
    ''' True means xArray, which must strictly decrease, and flag False means yArray, which must
    ''' strictly increase. A rejected value leaves the array as it was and shows a message.
    ''' </summary>
    Private Sub adjusttcXYArray(value As Single, index As Integer, flag As Boolean, Optional overRideCheck As Boolean = False)

        Dim dataType As Byte
        If flag Then
            dataType = engineData.tcDesiredArray.xType
        Else
            dataType = engineData.tcDesiredArray.yType
        End If

        Dim newValue As Short
        Select Case dataType
            Case TC_DESIRED_TYPE_TPS 'Percent
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                newValue = PercentToEcuUnits(value)
            Case TC_DESIRED_TYPE_RPM
                If value > 30000 Then value = 30000
                If value < 0 Then value = 0
                newValue = value
            Case TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                If value > 3000 Then value = 3000
                If value < 0 Then value = 0
                newValue = value * 10
            Case TC_DESIRED_TYPE_DRIVEN_WHEEL
                If value > 3000 Then value = 3000
                If value < 0 Then value = 0
                newValue = value * 10
            Case TC_DESIRED_TYPE_ANALOG_1 To TC_DESIRED_TYPE_ANALOG_7 'Analog 1 To 7
                If value > 5 Then value = 5
                If value < 0 Then value = 0
                newValue = VoltsToEcuUnits(value, 5)
            Case TC_DESIRED_TYPE_ANALOG_8 'Analog 8
                If value > 22 Then value = 22
                If value < 0 Then value = 0
                newValue = VoltsToEcuUnits(value, 22)
            Case TC_DESIRED_TYPE_MAP
                If value < 0 Then value = 0
                If value > 200 Then value = 200
                newValue = PressureToEcuUnits(value)
            Case Else
                newValue = 0
                MsgBox("AdjustPwmXY: Undefined Case " & dataType)
        End Select

        Dim adjustOK As Boolean = False
        ' Both arrays use this upper bound, and an end entry is checked only against its single
        ' neighbour.
        Dim n As Byte = UBound(engineData.tcDesiredArray.xArray)

        If flag Then
            ' With xArray 7000, 6000, 5000, 4000, 3000, ..., setting index 3 to 4500 passes
            ' because it is below 5000 and above 3000, while 5500 is rejected.
            If index = 0 Then
                If newValue > engineData.tcDesiredArray.xArray(1) Then adjustOK = True
            ElseIf index = n Then
                If newValue < engineData.tcDesiredArray.xArray(n - 1) Then adjustOK = True
            Else
                If newValue < engineData.tcDesiredArray.xArray(index - 1) And newValue > engineData.tcDesiredArray.xArray(index + 1) Then
                    adjustOK = True
                End If
            End If
            If adjustOK Or overRideCheck Then
                engineData.tcDesiredArray.xArray(index) = newValue
            Else
                frmMain.myMsgBox("Y axis must be decreasing", myMsgBoxType.Ok)
            End If
        Else
            ' when increase ft/sec need rpm to increase too.
            ' if throttle is increased need rpm increased also.
            ' when increase mph need rpm increase.
            If index = 0 Then
                ' Mirror of the x check: each yArray value must be above its left neighbour and
                ' below its right one.
                If newValue < engineData.tcDesiredArray.yArray(1) Then adjustOK = True
            ElseIf index = n Then
                If newValue > engineData.tcDesiredArray.yArray(n - 1) Then adjustOK = True
            Else
                If newValue > engineData.tcDesiredArray.yArray(index - 1) And newValue < engineData.tcDesiredArray.yArray(index + 1) Then
                    adjustOK = True
                End If
            End If
            If adjustOK Or overRideCheck Then
                engineData.tcDesiredArray.yArray(index) = newValue
            Else
                frmMain.myMsgBox("X axis must be increasing", myMsgBoxType.Ok)
            End If
        End If 'If flag Then

    End Sub

    ''' <summary>
    ''' Column bounds of the yGrid selection only; the row bounds are left untouched.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim c, n As Integer
        n = yGrid.GetCellCount(DataGridViewElementStates.Selected)
        If n = 0 Then Exit Sub
        selectedColMax = yGrid.SelectedCells.Item(0).ColumnIndex
        selectedColMin = yGrid.SelectedCells.Item(0).ColumnIndex
        If n < 2 Then Exit Sub
        For j = 1 To n - 1
            c = yGrid.SelectedCells.Item(j).ColumnIndex
            If selectedColMax < c Then selectedColMax = c
            If selectedColMin > c Then selectedColMin = c
        Next
    End Sub

    ''' <summary>
    ''' Paints the four bracketing cells, with columns from the Y pair and rows from the X pair.
    ''' Aquamarine restores them and red marks the operating point; the cross position is updated
    ''' too. Does nothing while tcEnable is 0, when setupGridEnables has painted the grid
    ''' DISABLE_COLOR.
    ''' </summary>
    Private Sub HighlightGrid(backGroundFlag As Boolean)

        If engineData.tcEnable = 0 Then Exit Sub

        SuspendLayout()

        Dim backgroundColor As Color
        If backGroundFlag Then
            backgroundColor = Color.Aquamarine
        Else
            backgroundColor = Color.Red
        End If

        grid.Item(lookupY1, lookupX1).Style.BackColor = backgroundColor
        grid.Item(lookupY1, lookupX2).Style.BackColor = backgroundColor
        grid.Item(lookupY2, lookupX1).Style.BackColor = backgroundColor
        grid.Item(lookupY2, lookupX2).Style.BackColor = backgroundColor

        updateCursorDot()
        ResumeLayout()

    End Sub

    ''' <summary>
    ''' Finds the breakpoints around the live operating point. The old cells are restored first
    ''' because the lookup indices are about to change. On each axis, the pair is the last position
    ''' whose breakpoint the value passes plus the next one, clamped to the last index.
    ''' </summary>
    Private Sub tcLookup()

        ' restore background ground color for last selected option to Cyan.
        HighlightGrid(True)

        ' array is symetrical so one bound will work
        Dim n As Byte = UBound(engineData.tcDesiredArray.yArray)
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        xValue = tcPickValue(engineData.tcDesiredArray.xType)
        yValue = tcPickValue(engineData.tcDesiredArray.yType)

        ' With yArray 0..7000 and yValue 2500, j = 0, 1 and 2 pass, so Y1 = 2 and Y2 = 3. With
        ' xArray 7000..0 and xValue 2500, j = 0 to 4 pass, so X1 = 4 and X2 = 5. A value at or
        ' below yArray(0) leaves both Y indices at 0.
        For j = 0 To n
            If yValue > engineData.tcDesiredArray.yArray(j) Then
                lookupY1 = j
                lookupY2 = j + 1
            End If
            If xValue < engineData.tcDesiredArray.xArray(j) Then
                lookupX1 = j
                lookupX2 = j + 1
            End If
        Next
        ' A value past the last breakpoint ends with indices 7 and 8, and the clamp makes both 7.
        If lookupY2 > n Then lookupY2 = n
        If lookupX2 > n Then lookupX2 = n

        ' set background ground color to current operating point to Red.
        HighlightGrid(False)

    End Sub

    ''' <summary>
    ''' Finds where to draw the cross. It starts at the centre of column lookupY1 and row lookupX1 +
    ''' 1, taking the last cell when that step runs off the grid. It then shifts by how far the live
    ''' value lies between the two bracketing breakpoints.
    ''' </summary>
    Private Sub updateCursorDot()

        Dim col As Byte = lookupY1 + 1
        Dim row As Byte = lookupX1 + 1

        Dim colWidth As Single = grid.Columns(2).Width
        Dim rowHeight As Single = grid.Rows(2).Height

        Dim X1, Y1 As Single
        Dim q As Rectangle

        X1 = grid.RowHeadersWidth + colWidth * col
        Y1 = grid.ColumnHeadersHeight + rowHeight * row
        If (col < grid.RowCount And row < grid.ColumnCount) Then
            q = grid.GetCellDisplayRectangle(col, row, True)
            X1 = q.Left + q.Width - 3 * colWidth / 2
            Y1 = q.Top + q.Height - rowHeight / 2
        ElseIf col >= grid.ColumnCount And row < grid.RowCount Then
            q = grid.GetCellDisplayRectangle(col - 1, row, True)
            X1 = q.Left + q.Width - 1 * colWidth / 2
            Y1 = q.Top + q.Height - rowHeight / 2
        ElseIf col < grid.ColumnCount And row >= grid.RowCount Then
            q = grid.GetCellDisplayRectangle(col, row - 1, True)
            X1 = q.Left + q.Width - 3 * colWidth / 2
            Y1 = q.Top + q.Height + rowHeight / 2
        Else
            q = grid.GetCellDisplayRectangle(col - 1, row - 1, True)
            X1 = q.Left + q.Width - 1 * colWidth / 2
            Y1 = q.Top + q.Height + rowHeight / 2
        End If

        ' update the x value

        Dim P0, P1, P2, dY, value As Single
        value = yValue
        P1 = engineData.tcDesiredArray.yArray(lookupY1)
        P2 = engineData.tcDesiredArray.yArray(lookupY2)
        If (P1 = P2) Then
            dY = 0
        Else
            ' Breakpoints 2000 and 3000 with yValue 2500 and 50-pixel columns give 25 pixels,
            ' halfway from column 2's centre toward column 3's.
            dY = (value - P1) / (P2 - P1) * colWidth
            ' A cell that is not displayed has an empty rectangle with X 0; the q.X check below
            ' then parks the cross out of view.
            If q.X = 0 Then dY = -X1 + 5
        End If
        X1 = X1 + dY

        ' update the y value

        value = xValue
        P0 = engineData.tcDesiredArray.xArray(lookupX1)
        P2 = engineData.tcDesiredArray.xArray(lookupX2)
        If (P2 = P0) Then
            dY = -rowHeight
        Else
            ' xArray decreases down the rows, so the cross moves up by the fraction (value -
            ' P2)/(P0 - P2) of a row. value = P2 stays on row lookupX1 + 1, and value = P0 moves
            ' up a full row to lookupX1.
            dY = -(value - P2) / (P0 - P2) * rowHeight
        End If
        Y1 = Y1 + dY
        ' A rectangle that starts within two pixels of the origin is treated as not shown, and the
        ' cross moves to -10.
        If q.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = X1
        End If

        If q.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = Y1
        End If

    End Sub

    ''' <summary>
    ''' Draws a 10-pixel blue cross centred on the computed position, but only while ecuOnline is
    ''' set and tcEnable is above zero.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint

        ' This routine paints a blue X on the main grid to show the operating point
        If ecuOnline AndAlso engineData.tcEnable > 0 Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If

    End Sub

    ''' <summary>
    ''' Returns the live reading for an axis type in the same stored units as the axis arrays, so
    ''' tcLookup compares like with like. RPM is used as read, TPS and MAP are converted to ECU
    ''' units, and analog inputs use a 5 volt range, or 22 for analog 8. Any other type gives 0.
    ''' </summary>
    Private Function tcPickValue(channelType As Byte) As Single
        Dim v As Single
        Select Case channelType
            Case TC_DESIRED_TYPE_RPM
                v = realTimeData.rpm.cal
            Case TC_DESIRED_TYPE_TPS
                v = PercentToEcuUnits(realTimeData.tps.cal)
            Case TC_DESIRED_TYPE_MAP
                v = PressureToEcuUnits(realTimeData.map.cal)
            Case TC_DESIRED_TYPE_ANALOG_1
                v = VoltsToEcuUnits(realTimeData.userAnalog(0).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_2
                v = VoltsToEcuUnits(realTimeData.userAnalog(1).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_3
                v = VoltsToEcuUnits(realTimeData.userAnalog(2).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_4
                v = VoltsToEcuUnits(realTimeData.userAnalog(3).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_5
                v = VoltsToEcuUnits(realTimeData.userAnalog(4).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_6
                v = VoltsToEcuUnits(realTimeData.userAnalog(5).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_7
                v = VoltsToEcuUnits(realTimeData.userAnalog(6).cal, 5)
            Case TC_DESIRED_TYPE_ANALOG_8
                v = VoltsToEcuUnits(realTimeData.userAnalog(7).cal, 22)
            Case TC_DESIRED_TYPE_DRIVEN_WHEEL
                ' Wheel speeds are multiplied by 10 to match the tenths stored on the axis, so
                ' 12.5 ft/sec becomes 125.
                v = realTimeData.tcDrivenWheelSpeed(2) * 10
            Case TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                v = realTimeData.tcNonDrivenWheelSpeed(2) * 10
            Case Else
                v = 0
        End Select
        Return v
    End Function

    ''' <summary>
    ''' Fills a whole axis in seven equal steps between the two afFrame boxes, with the order check
    ''' overridden. Tag 0 fills xArray from the Max box down to the Min box, and tag 1 fills yArray
    ''' from Min up to Max, so each axis gets the order adjusttcXYArray expects. Example: Max 100
    ''' and Min 0 give xArray 100, 85.7, ..., 0.
    ''' </summary>
    Private Sub afbuttonClick(sender As Object, e As EventArgs)
        Dim n As Integer = CType(CType(sender, System.Windows.Forms.Button).Tag, Integer)
        Dim max As Single = Convert.ToSingle(afText(1).SingleValue)
        Dim min As Single = Convert.ToSingle(afText(0).SingleValue)
        ' Here max holds the box captioned Min and min the box captioned Max, so the fill runs
        ' only when the Min box is below the Max box.
        If (max < min) Then
            Debug.Print("Min = " & max)
            Debug.Print("Max = " & min)
            Dim value, delta, begin As Single
            Const dN As Integer = 7
            If n = 0 Then
                value = max
                begin = min
                delta = (value - begin) / dN
                For j = 0 To dN
                    value = begin + delta * j
                    adjusttcXYArray(value, j, True, True)
                Next
            Else
                value = min
                begin = max
                delta = (value - begin) / dN
                For j = 0 To dN
                    value = begin + delta * j
                    adjusttcXYArray(value, j, False, True)
                Next
            End If
            updateValues()
            frmEthernet.WriteTractionControl()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

End Class
