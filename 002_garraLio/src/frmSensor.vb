''' <summary>
''' Builds and runs a sensor setup window whose controls are all created in code: frames for display
''' units, TPS, MAP, barometer, air and coolant temperature, two user temperature inputs and lambda,
''' plus six shared filter selectors. SetupWindow builds every frame once while setupFlag is True,
''' then UpdateValues copies the global engineData into the controls; later calls only refresh.
''' Edits come back through LostFocus and SelectedIndexChanged handlers. These convert the entry to
''' ECU units and store it in engineData only when it differs, then call WriteSetupBlock,
''' WriteLambda or the temperature-table writers. The handlers also refresh dependent fields in this
''' form and in other open forms, while window position and state live in the shared saveWindow slot
''' chosen by windowNumber.
''' </summary>
Public Class frmSensor

    ''' <summary>
    ''' Index of this form's entry in the shared saveWindow array. The constructor sets it to 32,
    ''' the same number frmActivated writes into windowWithFocus, so both globals identify this
    ''' window the same way.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow has built the frames. Most SelectedIndexChanged
    ''' handlers and the lambda LostFocus handler return at once while it is set, so filling and
    ''' selecting combo boxes during construction writes nothing back to engineData.
    ''' </summary>
    Private setupFlag As Boolean

    Public mapFrame As MyFrameBox
    ''' <summary>
    ''' VB array bounds are inclusive, so maplabel(3) and mapText(3) each hold four controls: the
    ''' low and high out-of-range limits at indexes 0 and 1, and the pressures at 0.5 V and 4.5 V at
    ''' indexes 2 and 3.
    ''' </summary>
    Private maplabel(3) As Label
    Private mapCombo As MyComboBox
    Private mapText(3) As MyTextBox

    ''' <summary>
    ''' Six filter selectors, one per sensor, created together by setupFilter and then added to
    ''' their frames: 0 air, 1 coolant, 2 MAP, 3 TPS, 4 barometer, 5 lambda. Each Tag holds that
    ''' index, so one handler can serve all six and pick the matching engineData field.
    ''' </summary>
    Private filterCombo(5) As MyComboBox
    Private filterLabel(5) As Label

    Public unitFrame As MyFrameBox
    ''' <summary>
    ''' unitCombo 0, 1 and 2 pick pressure units, temperature units and lambda display type.
    ''' unitText 0 and 1 hold the primary and secondary stoichiometric ratios, and unitLabel 2 is a
    ''' fixed reference list of common ratios.
    ''' </summary>
    Private unitCombo(2) As MyComboBox
    Private unitLabel(2) As Label
    Private unitText(1) As MyTextBox

    Public tpsFrame As MyFrameBox
    Private tpsCombo As MyComboBox
    ''' <summary>
    ''' tpsLabel has five entries but tpsText only four: labels 0 to 3 pair with the text boxes, and
    ''' label 4 is the live voltage readout filled by UpdateTpsVoltage.
    ''' </summary>
    Private tpsLabel(4) As Label
    Private tpsText(3) As MyTextBox

    Public airFrame As MyFrameBox
    Private airlabel(4) As Label
    Private airCombo As MyComboBox
    ''' <summary>
    ''' airText 0 and 1 are out-of-range limits in display temperature units, and 2, 3 and 4 are
    ''' thermistor resistances at 0, 20 and 80 °C kept in row 0 of engineData.tempSensorResistance.
    ''' The water arrays use the same layout with row 1.
    ''' </summary>
    Private airText(4) As MyTextBox

    Public waterFrame As MyFrameBox
    Private waterlabel(4) As Label
    Private waterCombo As MyComboBox
    Private waterText(4) As MyTextBox

    Public baroFrame As MyFrameBox
    Private barolabel(3) As Label
    ''' <summary>
    ''' baroCombo(0) picks the barometer channel and baroCombo(1) the sensor type, whose list comes
    ''' from mapSensorArray. baroCheck mirrors engineData.barometerLatch, written back as 1 or 0.
    ''' </summary>
    Private baroCombo(1) As MyComboBox
    Private baroText(3) As MyTextBox
    Private baroCheck As CheckBox

    Public user1Frame As MyFrameBox
    ''' <summary>
    ''' The user frames have only three resistance boxes, at 0, 20 and 80 °C, kept in rows 2 and 3
    ''' of tempSensorResistance for user 1 and user 2.
    ''' </summary>
    Private user1label(2) As Label
    Private user1Combo As MyComboBox
    Private user1Text(2) As MyTextBox

    Public user2Frame As MyFrameBox
    Private user2label(2) As Label
    Private user2Combo As MyComboBox
    Private user2Text(2) As MyTextBox

    Private lambdaFrame As MyFrameBox
    Private lambdaSensorCombo As MyComboBox
    Private lambdaChannelCombo As MyComboBox
    Private lambdaLabel(4) As Label
    ''' <summary>
    ''' lambdaText 1 and 2 share one screen row (see setupLambda); updateLambda shows at most one of
    ''' them, chosen by the sensor type.
    ''' </summary>
    Private lambdaText(4) As MyTextBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Setup Sensors"
        windowNumber = 32
        ' Stays True until SetupWindow first builds the controls, so handlers fired while the
        ' combo boxes are filled and selected ignore those events.
        setupFlag = True

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Publishes this form as the focused window through the global windowWithFocus;
        ' frmDeactivate resets it to 0 when focus leaves.
        windowWithFocus = 32
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the window as no longer open; closes for other reasons
        ' keep the open flag set. The window state is saved in every case, so reopening restores
        ' it.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        ' save the Window State (Minimized, Maximized, ..)
        ' If this window open again the windows state will remain the same.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set the close is cancelled and the form is only hidden. The
        ' built controls survive, and the next SetupWindow takes the refresh-only branch instead
        ' of building the frames again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        ' Marks the window open in saveWindow. It then restores geometry and state, builds the
        ' frames on first use, fills them from engineData and shows the form.
        saveWindow(windowNumber).open = True

        ' Restore the Form Location to the last usage
        ' only if this window was not maximized last time
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' The client area is forced to a fixed 790 by 585 each time, the size moveframes lays
            ' the frames out for; this method does not read the saved width and height.
            Me.ClientSize = New Point(790, 585)
        End If

        ' The saved state is applied after position and size, so a window last left maximized
        ' comes back maximized while its normal bounds still come from saveWindow.
        Me.WindowState = saveWindow(windowNumber).windowState
        ' First call only: controls are built under SuspendLayout so the many additions do not
        ' each trigger a layout. setupFlag is cleared before UpdateValues, so the fill-in pass
        ' runs the normal handler paths. Their compare-with-engineData checks keep unchanged
        ' values from being written.
        If setupFlag Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateValues()
            Me.ResumeLayout()
        Else
            ' On later calls the controls already exist, so only their values and visibility are
            ' refreshed from engineData.
            UpdateValues()
        End If

        Me.Visible = True
    End Sub

    Public Sub SaveFormPosition()
        ' save the form location if it is not minimized or maximized
        If Me.WindowState = FormWindowState.Normal Then
            ' Stores the bounds only for the Normal state, so a maximized or minimized size never
            ' overwrites the position SetupWindow restores.
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        ' Save the form location when changed. We can not use the form location outside of the
        ' resize event, because we do not know if it was moved or resized.
        SaveFormPosition()
        ' ResizeEnd also fires at the end of a move, so saving here captures both moves and
        ' resizes. Refresh then repaints the frames.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Build order matters. setupFilter must create the six filter controls before the sensor
    ''' frames add them, and SetupMap must run before SetupBaro because the barometer combos take
    ''' their width from mapFrame. moveframes runs last because it places frames by the heights the
    ''' Setup methods gave them.
    ''' </summary>
    Private Sub SetupFrame()
        SetupUnitsFrame()
        setupFilter()
        SetupMap()
        SetupBaro()
        SetupTps()
        SetupAir()
        SetupWater()
        SetupUser1()
        SetupUser2()
        setupLambda()
        moveframes()
    End Sub

    Private Sub moveframes()
        ' Frames stack from the bottoms of those above. The unit frame is 125 high at y 10, so its
        ' bottom is 135 and the three columns start at y 145. Air is 205 high, so coolant sits at
        ' y 360; MAP and TPS are 180 high, so barometer and lambda sit at y 335.
        unitFrame.Location = New Point(10, 10)
        ' Spans the client width less a 10 pixel margin on each side: 770 pixels for the 790 wide
        ' client area SetupWindow sets.
        unitFrame.Width = Me.ClientSize.Width - 20
        airFrame.Location = New Point(530, unitFrame.Bottom + 10)
        waterFrame.Location = New Point(530, airFrame.Bottom + 10)
        mapFrame.Location = New Point(270, unitFrame.Bottom + 10)
        baroFrame.Location = New Point(270, mapFrame.Bottom + 10)
        tpsFrame.Location = New Point(10, unitFrame.Bottom + 10)
        lambdaFrame.Location = New Point(10, tpsFrame.Bottom + 10)
        ' The user frames are placed over the middle column at fixed positions, but SetupUser1 and
        ' SetupUser2 hide them and this class never sets them visible again.
        user2Frame.Location = New Point(270, 315)
        user1Frame.Location = New Point(270, 175)
    End Sub

    Private Sub setupLambda()
        Dim offset As Single
        Dim top As Integer
        Dim index2 As Integer

        ' The location set here is temporary; moveframes later puts the lambda frame below the TPS
        ' frame.
        lambdaFrame = New MyFrameBox
        Me.Controls.Add(lambdaFrame)
        lambdaFrame.Text = "Lambda Sensor "
        lambdaFrame.Location = New Point(10, 10)
        lambdaFrame.Size = New Point(250, 230)
        lambdaSensorCombo = New MyComboBox
        lambdaFrame.Controls.Add(lambdaSensorCombo)
        lambdaChannelCombo = New MyComboBox
        lambdaFrame.Controls.Add(lambdaChannelCombo)

        lambdaSensorCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        lambdaSensorCombo.Location = New Point(10, 20)
        lambdaSensorCombo.Width = lambdaFrame.Width - 20
        lambdaSensorCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        lambdaSensorCombo.Items.Clear()
        ' Items follow lambdaSensorTypeArray order, so the selected index is the value kept in
        ' engineData.lambdaSensorType. The handler is attached after the first selection, so that
        ' assignment never reaches it.
        For index2 = 0 To UBound(lambdaSensorTypeArray)
            lambdaSensorCombo.Items.Add(lambdaSensorTypeArray(index2).ToString)
        Next
        lambdaSensorCombo.SelectedIndex = engineData.lambdaSensorType
        AddHandler lambdaSensorCombo.SelectedIndexChanged, AddressOf LambdaSensorComboSelectedIndexChanged

        lambdaChannelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        lambdaChannelCombo.Location = New Point(10, 50)
        lambdaChannelCombo.Width = lambdaFrame.Width - 20
        lambdaChannelCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        lambdaChannelCombo.Items.Clear()
        ' Channel items follow lambdaSensorChannelArray order, and the selected index is the value
        ' kept in engineData.lambdaSensorChannel; channel 0 hides every lambda field in
        ' updateLambda.
        For index2 = 0 To UBound(lambdaSensorChannelArray)
            lambdaChannelCombo.Items.Add(lambdaSensorChannelArray(index2).ToString)
        Next
        lambdaChannelCombo.SelectedIndex = engineData.lambdaSensorChannel
        AddHandler lambdaChannelCombo.SelectedIndexChanged, AddressOf LambdaChannelComboSelectedIndexChanged

        offset = 25
        top = 65
        Dim app As Integer = 0
        ' Rows are 25 pixels apart, starting at y 85. After index 1, app becomes -1, so index 2
        ' reuses row 1: 20 + 65 + 25 * (1 + 0) = 110 for index 1 and 20 + 65 + 25 * (2 - 1) = 110
        ' for index 2. Indexes 3 and 4 land at 135 and 160, and updateLambda never shows boxes 1
        ' and 2 together.
        For index As Integer = 0 To 4
            lambdaLabel(index) = New Label
            ' LabelToTextBoxOffset shifts each label relative to its text box; the other frames
            ' compute a centring offset from the control heights instead.
            lambdaLabel(index).Location = New Point(10, 20 + top + offset * (index + app) + LabelToTextBoxOffset)
            lambdaLabel(index).AutoSize = True
            lambdaLabel(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            lambdaFrame.Controls.Add(lambdaLabel(index))

            lambdaText(index) = New MyTextBox
            lambdaText(index).Location = New Point(180, 20 + top + offset * (index + app))
            lambdaText(index).TextAlign = HorizontalAlignment.Center
            ' Tag holds the row index that lambdaTextBoxLostFocus uses to pick the engineData
            ' field and the conversion.
            lambdaText(index).Tag = index
            lambdaText(index).Width = 60
            lambdaFrame.Controls.Add(lambdaText(index))
            AddHandler lambdaText(index).LostFocus, AddressOf lambdaTextBoxLostFocus
            If index = 1 Then
                app = -1
            End If
        Next

        lambdaLabel(0).Text = "Lambda at 0 (V)"
        lambdaLabel(1).Text = "Lambda at 5 (V)"
        lambdaLabel(2).Text = "Voltage at (lambda=1.00)"
        lambdaLabel(3).Text = "Low Out Of Range Limit (V)"
        lambdaLabel(4).Text = "High Out of Range Limit (V)"

        ' The shared lambda filter controls move into this frame. The filter row sits at y 20 + 65
        ' + 100 = 185, one row below the last text box at 160.
        lambdaFrame.Controls.Add(filterLabel(5))
        lambdaFrame.Controls.Add(filterCombo(5))
        filterCombo(5).Width = 90
        filterLabel(5).Location = New Point(10, 20 + top + offset * 4)
        filterCombo(5).Location = New Point(150, 20 + top + offset * 4)

    End Sub

    Private Sub SetupAir()
        Dim offset As Single
        Dim Index As Integer

        airFrame = New MyFrameBox
        Me.Controls.Add(airFrame)
        ' Builds the air temperature frame: a sensor type combo, five label and text box rows, and
        ' filter slot 0 at the bottom. moveframes later sets the frame's location.
        airFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        airFrame.Width = 250
        airFrame.Height = 205
        airFrame.Text = "Air Temperature "
        airCombo = New MyComboBox
        airFrame.Controls.Add(airCombo)
        airCombo.Location = New Point(10, 20)
        airCombo.Width = airFrame.Width - 20
        airCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        airCombo.Items.Clear()
        For Index = 0 To UBound(tempSensorArray)
            airCombo.Items.Add(tempSensorArray(Index).ToString)
        Next
        ' The handler is added after the first selection, so filling the combo does not run
        ' AirComboSelectedIndexChanged.
        airCombo.SelectedIndex = engineData.airTempSensorType
        AddHandler airCombo.SelectedIndexChanged, AddressOf AirComboSelectedIndexChanged

        For Index = 0 To 4
            airlabel(Index) = New Label
            airFrame.Controls.Add(airlabel(Index))
            airlabel(Index).AutoSize = True
            airText(Index) = New MyTextBox
            airFrame.Controls.Add(airText(Index))
            ' Tag carries the row index that AirTextLostFocus maps to a limit or to a resistance
            ' column.
            airText(Index).Tag = Index
            AddHandler airText(Index).LostFocus, AddressOf AirTextLostFocus
        Next

        ' Half the height difference between text box and label. It is added to each label's y so
        ' the label text lines up with the centre of its box.
        offset = (airText(0).Height - airlabel(0).Height) / 2
        For Index = 0 To 4
            ' Text boxes sit at y 50, 75, 100, 125 and 150. The filter label follows at 175 plus
            ' the same centring offset, with its combo at 175.
            airlabel(Index).Location = New Point(10, 50 + offset + Index * 25)
            airText(Index).Location = New Point(180, 50 + Index * 25)
            airText(Index).Width = 60
        Next

        airFrame.Controls.Add(filterLabel(0))
        airFrame.Controls.Add(filterCombo(0))
        filterCombo(0).Width = 90
        filterLabel(0).Location = New Point(10, 50 + offset + 25 * 5)
        filterCombo(0).Location = New Point(150, 175)
    End Sub

    ''' <summary>
    ''' Stores an edited air temperature value. Rows 0 and 1 are limits converted with
    ''' TemperatureToEcuUnits. Rows 2 to 4 are thermistor resistances, which also require the
    ''' temperature lookup table to be rebuilt. Each write happens only when the converted value
    ''' differs from engineData, so leaving a box without editing sends nothing.
    ''' </summary>
    Private Sub AirTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim temperature As Integer
        Dim tempResistance As Single
        Dim response As Boolean
        Dim tempValue As Int16
        Dim temp16 As UInt16

        ' DirectCast expects the sender to be a MyTextBox, which holds for the boxes SetupAir
        ' attaches to this handler.
        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)

        Select Case index
            Case 0
                tempValue = TemperatureToEcuUnits(text.SingleValue)
                ' Comparison is made in ECU units, so a typed value that converts to the stored
                ' value causes no write.
                If tempValue <> engineData.airTempLowerBounds Then
                    engineData.airTempLowerBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 1
                tempValue = TemperatureToEcuUnits(text.SingleValue)
                If tempValue <> engineData.airTempUpperBounds Then
                    engineData.airTempUpperBounds = tempValue
                    WriteSetupBlock()
                End If
            ' Rows 2, 3 and 4 map to resistance columns 0, 1 and 2 of thermistor row 0. The old
            ' value is saved first so a failed table rebuild can be undone: the old resistance is
            ' restored, the setup block is written again and UpdateAir puts the old value back in
            ' the box.
            Case 2, 3, 4
                temperature = index - 2
                temp16 = TempResistanceToEcuUnits(text.SingleValue)
                tempResistance = engineData.tempSensorResistance(0, temperature)
                If temp16 <> engineData.tempSensorResistance(0, temperature) Then
                    engineData.tempSensorResistance(0, temperature) = temp16
                    WriteSetupBlock()
                    ' The table is computed from the resistances of row 0 and is written only when
                    ' ComputeTemperatureArray returns True; otherwise the else branch rolls back.
                    response = ComputeTemperatureArray(engineData.airTempSensorType, 0)
                    If response Then
                        WriteTemperatureArray(0)
                    Else
                        engineData.tempSensorResistance(0, temperature) = tempResistance
                        WriteSetupBlock()
                        UpdateAir()
                    End If
                End If

            Case Else
                ' Only tags 0 to 4 are assigned, so this message appears only if a box with some
                ' other tag is attached to this handler.
                MsgBox("Not Defined")
        End Select

    End Sub

    ''' <summary>
    ''' Same scheme as AirTextLostFocus for the coolant sensor, using the coolant limit fields and
    ''' thermistor row 1. On a failed table rebuild the old resistance is restored, written again,
    ''' and UpdateWater refreshes the box.
    ''' </summary>
    Private Sub WaterTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim temperature As Integer
        Dim tempResistance As Single
        Dim response As Boolean
        Dim tempValue As Int16
        Dim temp16 As UInt16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)

        tempValue = TemperatureToEcuUnits(text.SingleValue)
        Select Case index
            Case 0
                If tempValue <> engineData.waterTempLowerBounds Then
                    engineData.waterTempLowerBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 1
                If tempValue <> engineData.waterTempUpperBounds Then
                    engineData.waterTempUpperBounds = tempValue
                    WriteSetupBlock()
                End If
            ' Rows 2, 3 and 4 map to columns 0, 1 and 2 of thermistor row 1; the resistance is
            ' converted with TempResistanceToEcuUnits before the compare.
            Case 2, 3, 4
                temperature = index - 2
                temp16 = TempResistanceToEcuUnits(text.SingleValue)
                tempResistance = engineData.tempSensorResistance(1, temperature)
                If temp16 <> engineData.tempSensorResistance(1, temperature) Then
                    engineData.tempSensorResistance(1, temperature) = temp16
                    WriteSetupBlock()
                    response = ComputeTemperatureArray(engineData.waterTempSensorType, 1)
                    If response Then
                        WriteTemperatureArray(1)
                    Else
                        engineData.tempSensorResistance(1, temperature) = tempResistance
                        WriteSetupBlock()
                        UpdateWater()
                    End If
                End If

            Case Else
                MsgBox("Not Defined")
        End Select

    End Sub

    ''' <summary>
    ''' Copies the air temperature settings from engineData into the frame and refreshes dependent
    ''' forms. Sensor type 0 hides every row and the filter. Any other type shows them, but the
    ''' resistance rows can be edited only for type 1.
    ''' </summary>
    Private Sub UpdateAir()
        Dim disableFlag As Boolean
        Dim string1 As String
        Dim index As Integer
        Dim text As MyTextBox
        Dim index2 As Integer

        If engineData.airTempSensorType = 0 Then
            disableFlag = False
        Else
            disableFlag = True
        End If
        For index = 0 To 4
            airlabel(index).Visible = disableFlag
            airText(index).Visible = disableFlag
        Next
        filterCombo(0).Visible = disableFlag
        filterLabel(0).Visible = disableFlag
        airCombo.SelectedIndex = engineData.airTempSensorType

        ' systemTempType 0 labels the limits in °F and any other value in °C; the resistance
        ' labels always name both scales.
        If engineData.systemTempType = 0 Then
            string1 = myDegChar & "F"
        Else
            string1 = myDegChar & "C"
        End If
        airlabel(0).Text = "Low Out Of Range Limit (" & string1 & ")"
        airlabel(1).Text = "High Out Of Range Limit (" & string1 & ")"
        airlabel(2).Text = " Resistance at  0" & myDegChar & "C (32" & myDegChar & "F)"
        airlabel(3).Text = " Resistance at 20" & myDegChar & "C (68" & myDegChar & "F)"
        airlabel(4).Text = " Resistance at 80" & myDegChar & "C (176" & myDegChar & "F)"

        If engineData.airTempSensorType = 1 Then
            disableFlag = True
        Else
            disableFlag = False
        End If
        For index = 2 To 4
            airlabel(index).Enabled = disableFlag
            airText(index).Enabled = disableFlag
        Next

        ' Each box gets its range, display format and value converted from ECU units. F0 shows
        ' whole degrees, so a converted 86.6 appears as 87.
        text = airText(0)
        text.myMinValue = -100
        text.myMaxValue = 600
        text.myFormat = "F0"
        text.myValue = EcuUnitsToTemperature(engineData.airTempLowerBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = airText(1)
        text.myMinValue = -100
        text.myMaxValue = 600
        text.myFormat = "F0"
        text.myValue = EcuUnitsToTemperature(engineData.airTempUpperBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        ' Resistance boxes accept 0 to 116000 and show row 0 of tempSensorResistance after
        ' EcuUnitsToTempResistance. Box index2 maps to column index2 - 2, so box 2 shows column 0.
        For index2 = 2 To 4
            text = airText(index2)
            text.myMinValue = 0
            text.myMaxValue = 116000
            text.myFormat = "F0"
            text.myValue = EcuUnitsToTempResistance(engineData.tempSensorResistance(0, index2 - 2))
            text.Text = text.myValue.ToString(text.myFormat)
            text.TextAlign = HorizontalAlignment.Center
            text = Nothing
        Next

        ' Compensation forms 2 and 0 and the setup form are refreshed only when visible, so their
        ' enabled controls follow the new air sensor configuration.
        If frmMain.frmCompArray(2).Visible Then
            frmMain.frmCompArray(2).setupEnables()
            frmMain.frmCompArray(2).updateFrame()
        End If

        If frmMain.frmCompArray(0).Visible Then
            frmMain.frmCompArray(0).setupEnables()
            frmMain.frmCompArray(0).updateFrame()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Builds the coolant frame with the same layout as SetupAir, using filter slot 1. It also
    ''' refreshes compensation forms 3 and 1 and the setup form's enables when they are visible, the
    ''' same calls UpdateWater makes.
    ''' </summary>
    Private Sub SetupWater()
        Dim offset As Single
        Dim Index As Integer

        waterFrame = New MyFrameBox
        Me.Controls.Add(waterFrame)
        waterFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        waterFrame.Width = 250
        waterFrame.Height = 205
        waterFrame.Text = "Coolant Temperature "
        waterCombo = New MyComboBox
        waterFrame.Controls.Add(waterCombo)
        waterCombo.Location = New Point(10, 20)
        waterCombo.Width = waterFrame.Width - 20
        waterCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        waterCombo.Items.Clear()
        For Index = 0 To UBound(tempSensorArray)
            waterCombo.Items.Add(tempSensorArray(Index).ToString)
        Next
        ' The handler is attached after this first selection, so building the frame does not
        ' trigger WaterComboSelectedIndexChanged.
        waterCombo.SelectedIndex = engineData.waterTempSensorType
        AddHandler waterCombo.SelectedIndexChanged, AddressOf WaterComboSelectedIndexChanged

        For Index = 0 To 4
            waterlabel(Index) = New Label
            waterFrame.Controls.Add(waterlabel(Index))
            waterlabel(Index).AutoSize = True
            waterText(Index) = New MyTextBox
            waterFrame.Controls.Add(waterText(Index))
            waterText(Index).Tag = Index
            AddHandler waterText(Index).LostFocus, AddressOf WaterTextLostFocus
        Next

        offset = (waterText(0).Height - waterlabel(0).Height) / 2
        For Index = 0 To 4
            waterlabel(Index).Location = New Point(10, 50 + offset + Index * 25)
            waterText(Index).Location = New Point(180, 50 + Index * 25)
            waterText(Index).Width = 60
        Next

        waterFrame.Controls.Add(filterLabel(1))
        waterFrame.Controls.Add(filterCombo(1))
        filterCombo(1).Width = 90
        ' The filter label sits at 175 plus the centring offset, one row below the last text box
        ' at 150.
        filterLabel(1).Location = New Point(10, 50 + offset + 25 * 5)
        filterCombo(1).Location = New Point(150, 175)

        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).setupEnables()
            frmMain.frmCompArray(3).updateFrame()
        End If

        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).setupEnables()
            frmMain.frmCompArray(1).updateFrame()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Same logic as UpdateAir for the coolant sensor. Type 0 hides the rows and filter, only type
    ''' 1 enables the resistance rows, and values come from the coolant limits and row 1 of
    ''' tempSensorResistance.
    ''' </summary>
    Private Sub UpdateWater()
        Dim disableFlag As Boolean
        Dim string1 As String
        Dim index As Integer
        Dim text As MyTextBox
        Dim index2 As Integer

        If engineData.waterTempSensorType = 0 Then
            disableFlag = False
        Else
            disableFlag = True
        End If
        For index = 0 To 4
            waterlabel(index).Visible = disableFlag
            waterText(index).Visible = disableFlag
        Next
        filterLabel(1).Visible = disableFlag
        filterCombo(1).Visible = disableFlag
        waterCombo.SelectedIndex = engineData.waterTempSensorType

        If engineData.systemTempType = 0 Then
            string1 = myDegChar & "F"
        Else
            string1 = myDegChar & "C"
        End If
        waterlabel(0).Text = "Low Out Of Range Limit (" & string1 & ")"
        waterlabel(1).Text = "High Out Of Range Limit (" & string1 & ")"
        waterlabel(2).Text = " Resistance at  0" & myDegChar & "C (32" & myDegChar & "F)"
        waterlabel(3).Text = " Resistance at 20" & myDegChar & "C (68" & myDegChar & "F)"
        waterlabel(4).Text = " Resistance at 80" & myDegChar & "C (176" & myDegChar & "F)"

        ' Resistance boxes are enabled only for sensor type 1; for other non-zero types they stay
        ' visible but read-only.
        If engineData.waterTempSensorType = 1 Then
            disableFlag = True
        Else
            disableFlag = False
        End If
        For index = 2 To 4
            waterlabel(index).Enabled = disableFlag
            waterText(index).Enabled = disableFlag
        Next

        text = waterText(0)
        text.myMinValue = -100
        text.myMaxValue = 600
        text.myFormat = "F0"
        text.myValue = EcuUnitsToTemperature(engineData.waterTempLowerBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = waterText(1)
        text.myMinValue = -100
        text.myMaxValue = 600
        text.myFormat = "F0"
        text.myValue = EcuUnitsToTemperature(engineData.waterTempUpperBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        For index2 = 2 To 4
            text = waterText(index2)
            text.myMinValue = 0
            text.myMaxValue = 116000
            text.myFormat = "F0"
            text.myValue = EcuUnitsToTempResistance(engineData.tempSensorResistance(1, index2 - 2))
            text.Text = text.myValue.ToString(text.myFormat)
            text.TextAlign = HorizontalAlignment.Center
            text = Nothing
        Next

        ' Compensation forms 3 and 1 and the setup form are refreshed when visible, so their
        ' enables track the coolant sensor.
        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).setupEnables()
            frmMain.frmCompArray(3).updateFrame()
        End If

        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).setupEnables()
            frmMain.frmCompArray(1).updateFrame()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Builds the TPS frame. The type combo is 100 pixels narrower than in the other frames to
    ''' leave room for the live voltage label at its right.
    ''' </summary>
    Private Sub SetupTps()
        Dim offset As Single
        Dim index As Integer

        tpsFrame = New MyFrameBox
        Me.Controls.Add(tpsFrame)
        tpsFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        tpsFrame.Width = 250
        tpsFrame.Height = 180
        tpsFrame.Text = "TPS "
        tpsCombo = New MyComboBox
        tpsFrame.Controls.Add(tpsCombo)
        tpsCombo.Location = New Point(10, 20)
        tpsCombo.Width = tpsFrame.Width - 120
        tpsCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        tpsCombo.Items.Clear()
        For index = 0 To UBound(tpsSensorArray)
            tpsCombo.Items.Add(tpsSensorArray(index).ToString)
        Next
        ' The type index is selected before the handler is attached, so building the frame writes
        ' nothing.
        tpsCombo.SelectedIndex = engineData.tpsSensorType
        AddHandler tpsCombo.SelectedIndexChanged, AddressOf TpsComboSelectedIndexChanged

        For index = 0 To 3
            tpsLabel(index) = New Label
            tpsFrame.Controls.Add(tpsLabel(index))
            tpsLabel(index).AutoSize = True
            tpsText(index) = New MyTextBox
            tpsFrame.Controls.Add(tpsText(index))
            tpsText(index).Tag = index
            AddHandler tpsText(index).LostFocus, AddressOf TpsTextLostFocus
        Next

        ' Label 4 has no text box; it is placed beside the combo and its text comes from
        ' UpdateTpsVoltage.
        tpsLabel(4) = New Label
        tpsFrame.Controls.Add(tpsLabel(4))
        tpsLabel(4).AutoSize = True

        offset = (tpsText(0).Height - tpsLabel(0).Height) / 2
        For index = 0 To 3
            tpsLabel(index).Location = New Point(10, 50 + 25 * index + offset)
            tpsText(index).Location = New Point(180, 50 + 25 * index)
            tpsText(index).Width = 60
        Next

        tpsLabel(0).Text = "  0% Throttle Voltage"
        tpsLabel(1).Text = "100% Throttle Voltage"
        tpsLabel(2).Text = "Low Out Of Range Limit (V)"
        tpsLabel(3).Text = "High Out Of Range Limit (V)"

        tpsLabel(4).Text = "TPS Voltage"
        ' The readout starts 10 pixels right of the narrowed combo, on the combo's row.
        tpsLabel(4).Location = New Point(tpsCombo.Right + 10, 20)

        tpsFrame.Controls.Add(filterLabel(3))
        tpsFrame.Controls.Add(filterCombo(3))
        filterCombo(3).Width = 90
        ' Four text rows at y 50 to 125 put the filter row at y 150, with the label shifted by the
        ' centring offset.
        filterLabel(3).Location = New Point(10, 50 + offset + 100)
        filterCombo(3).Location = New Point(150, 150)

    End Sub

    ''' <summary>
    ''' Public; shows the current realTimeData.tpsVolts with two decimals, so 2.5 volts reads TPS
    ''' Voltage 2.50.
    ''' </summary>
    Public Sub UpdateTpsVoltage()
        tpsLabel(4).Text = "TPS Voltage " & realTimeData.tpsVolts.ToString("F2")
    End Sub

    ''' <summary>
    ''' All four TPS boxes hold voltages, so one conversion serves every row; the second argument 5
    ''' is the same one the lambda voltage rows pass. Tags outside 0 to 3 fall through the Select
    ''' with no effect, and each row writes only on a real change.
    ''' </summary>
    Private Sub TpsTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim tempValue As Int16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)
        tempValue = VoltsToEcuUnits(text.SingleValue, 5)

        Select Case index
            Case 0
                If tempValue <> engineData.tpsSensorMinVolts Then
                    engineData.tpsSensorMinVolts = tempValue
                    WriteSetupBlock()
                End If
            Case 1
                If tempValue <> engineData.tpsSensorMaxVolts Then
                    engineData.tpsSensorMaxVolts = tempValue
                    WriteSetupBlock()
                End If
            Case 2
                If tempValue <> engineData.tpsSensorLowerBounds Then
                    engineData.tpsSensorLowerBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 3
                If tempValue <> engineData.tpsSensorUpperBounds Then
                    engineData.tpsSensorUpperBounds = tempValue
                    WriteSetupBlock()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Type 0 hides every row, the voltage readout and the filter. Every box takes 0 to 5 volts
    ''' shown with two decimals, converted from ECU units by EcuUnitsToVolts.
    ''' </summary>
    Private Sub UpdateTps()
        Dim disableFlag As Boolean
        Dim text As MyTextBox
        Dim index As Integer

        If engineData.tpsSensorType = 0 Then
            disableFlag = False
        Else
            disableFlag = True
        End If
        For index = 0 To 3
            tpsLabel(index).Visible = disableFlag
            tpsText(index).Visible = disableFlag
        Next
        tpsLabel(4).Visible = disableFlag
        filterCombo(3).Visible = disableFlag
        filterLabel(3).Visible = disableFlag
        tpsCombo.SelectedIndex = engineData.tpsSensorType

        text = tpsText(0)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        text.myValue = EcuUnitsToVolts(engineData.tpsSensorMinVolts)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = tpsText(1)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        text.myValue = EcuUnitsToVolts(engineData.tpsSensorMaxVolts)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = tpsText(2)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        text.myValue = EcuUnitsToVolts(engineData.tpsSensorLowerBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = tpsText(3)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        text.myValue = EcuUnitsToVolts(engineData.tpsSensorUpperBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

    End Sub

    ''' <summary>
    ''' Builds the display units frame. Combos 0 and 1 stack on the left, combo 2 sits at the top of
    ''' the middle column, and the two ratio boxes sit to the right of their labels. Handlers are
    ''' attached before UpdateUnits runs, so the first selections reach them while setupFlag is
    ''' still True.
    ''' </summary>
    Private Sub SetupUnitsFrame()
        Dim index As Integer
        Dim index2 As Integer

        unitFrame = New MyFrameBox
        Me.Controls.Add(unitFrame)
        unitFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        unitFrame.Height = 125
        unitFrame.Text = "Display Units "
        For index = 0 To UBound(unitCombo) Step 1
            unitCombo(index) = New MyComboBox
            unitFrame.Controls.Add(unitCombo(index))
            ' Combos 0 and 1 sit at y 20 and 50 on the left; combo 2 goes to x 250 at the top.
            If index < 2 Then
                unitCombo(index).Location = New Point(10, 20 + index * 30)
            Else
                unitCombo(index).Location = New Point(250, 10)
            End If
            unitCombo(index).Width = 200
            unitCombo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter
            unitCombo(index).Items.Clear()
            unitCombo(index).Tag = index
        Next

        For index = 0 To UBound(unitLabel) Step 1
            unitLabel(index) = New Label
            unitFrame.Controls.Add(unitLabel(index))
            With unitLabel(index)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next

        unitLabel(0).Text = "Primary Table Stoichiometric Air-Fuel Ratio"
        unitLabel(1).Text = "Secondary Table Stoichiometric Air-Fuel Ratio"
        ' A fixed reference list placed at x 560; it has no matching control and nothing reads it.
        unitLabel(2).Text = "Common Stoichiometric Air-Fuel Ratios" & vbCrLf & _
            "14.7 - Gasoline" & vbCrLf & _
            "15.5 - LPG" & vbCrLf & _
            "6.4 - Methanol" & vbCrLf & _
            "9.0 - Ethanol" & vbCrLf & _
            "17.2 - CNG" & vbCrLf & _
            "14.6 - Diesel"
        unitLabel(0).Location = New Point(250, 40)
        unitLabel(1).Location = New Point(250, 70)
        unitLabel(2).Location = New Point(560, 10)

        For index = 0 To UBound(unitText)
            unitText(index) = New MyTextBox
            unitFrame.Controls.Add(unitText(index))
            With unitText(index)
                .Width = 60
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 20
                .myMinValue = 0
                ' Both boxes align with the right edge of the longer secondary label so they form
                ' one column; each is lined up vertically with its own label.
                .Location = New Point(unitLabel(1).Right + 10, unitLabel(index).Top + LabelToTextBoxOffset)
                .myFormat = "F2"
                .Tag = index
            End With
            AddHandler unitText(index).LostFocus, AddressOf unitTextLostFocus
        Next
        ' Combo 2 spans from the labels' left edge to the ratio boxes' right edge, matching the
        ' width of the rows below it.
        unitCombo(2).Width = unitText(0).Right - unitLabel(0).Left

        unitCombo(0).Items.Clear()
        For index2 = 0 To UBound(systemPressureTypeArray)
            unitCombo(0).Items.Add(systemPressureTypeArray(index2).ToString)
        Next
        unitCombo(1).Items.Clear()
        For index2 = 0 To UBound(systemTemperatureTypeArray)
            unitCombo(1).Items.Add(systemTemperatureTypeArray(index2).ToString)
        Next
        unitCombo(2).Items.Clear()
        For index2 = 0 To UBound(lambdaDisplayTypeArray)
            unitCombo(2).Items.Add(lambdaDisplayTypeArray(index2).ToString)
        Next
        AddHandler unitCombo(0).SelectedIndexChanged, AddressOf PressureUnitComboSelectedIndexChanged
        AddHandler unitCombo(1).SelectedIndexChanged, AddressOf TemperatureUnitComboSelectedIndexChanged
        AddHandler unitCombo(2).SelectedIndexChanged, AddressOf lambdaUnitComboSelectedIndexChanged
        ' Fills the unit controls now. The pressure handler returns early while setupFlag is set,
        ' but the lambda and temperature handlers still run their cross-form refresh calls.
        UpdateUnits()


    End Sub

    ''' <summary>
    ''' Syncs the unit combos and ratio boxes with engineData. Ratios are kept as hundredths, so a
    ''' stored 1470 becomes 14.7 and shows as 14.70 with the F2 format.
    ''' </summary>
    Private Sub UpdateUnits()

        unitCombo(0).SelectedIndex = engineData.systemPressureType
        unitCombo(1).SelectedIndex = engineData.systemTempType
        unitCombo(2).SelectedIndex = engineData.lambdaDisplayType
        unitText(0).myValue = engineData.lambdaPrimaryStochRatio / 100
        unitText(1).myValue = engineData.lambdaSecondaryStochRatio / 100
        unitText(0).Text = Format(unitText(0).myValue, unitText(0).myFormat)
        unitText(1).Text = Format(unitText(1).myValue, unitText(1).myFormat)

        Dim disableFlag As Boolean
        ' Lambda display type 0 disables the ratio labels and boxes; any other type enables them.
        If engineData.lambdaDisplayType = 0 Then
            disableFlag = False
        Else
            disableFlag = True
        End If
        unitLabel(0).Enabled = disableFlag
        unitLabel(1).Enabled = disableFlag
        unitText(0).Enabled = disableFlag
        unitText(1).Enabled = disableFlag

    End Sub

    ''' <summary>
    ''' Refreshes every frame from engineData. Filter selections come last;
    ''' filterComboSelectedIndexChanged has no setupFlag guard but writes only when a selection
    ''' differs from engineData, so assigning the stored values writes nothing.
    ''' </summary>
    Private Sub UpdateValues()

        UpdateUnits()

        UpdateMap()
        UpdateBaro()
        UpdateTps()
        UpdateAir()
        UpdateWater()
        UpdateUser1()
        UpdateUser2()
        updateLambda()

        ' filters
        filterCombo(0).SelectedIndex = engineData.airTempFilterType
        filterCombo(1).SelectedIndex = engineData.waterTempFilterType
        filterCombo(2).SelectedIndex = engineData.mapFilterType
        filterCombo(3).SelectedIndex = engineData.tpsFilterType
        filterCombo(4).SelectedIndex = engineData.baroFilterType
        filterCombo(5).SelectedIndex = engineData.lambdaFilterType
    End Sub

    ''' <summary>
    ''' Builds the MAP frame with the same pattern as the temperature frames: type combo, four label
    ''' and box rows at y 50 to 125, and filter slot 2 at y 150.
    ''' </summary>
    Private Sub SetupMap()
        Dim offset As Single
        Dim index As Integer

        mapFrame = New MyFrameBox
        Me.Controls.Add(mapFrame)
        mapFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        mapFrame.Width = 250
        mapFrame.Height = 180
        mapFrame.Text = "MAP "
        mapCombo = New MyComboBox
        mapFrame.Controls.Add(mapCombo)
        mapCombo.Location = New Point(10, 20)
        mapCombo.Width = mapFrame.Width - 20
        mapCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        mapCombo.Items.Clear()
        For index = 0 To UBound(mapSensorArray)
            mapCombo.Items.Add(mapSensorArray(index).ToString)
        Next
        ' The handler is attached after this first selection, so building the frame does not run
        ' MapComboSelectedIndexChanged.
        mapCombo.SelectedIndex = engineData.mapSensorType
        AddHandler mapCombo.SelectedIndexChanged, AddressOf MapComboSelectedIndexChanged

        For index = 0 To UBound(mapText)
            maplabel(index) = New Label
            mapFrame.Controls.Add(maplabel(index))
            maplabel(index).AutoSize = True
            mapText(index) = New MyTextBox
            mapFrame.Controls.Add(mapText(index))
            mapText(index).Tag = index
            AddHandler mapText(index).LostFocus, AddressOf MapTextLostFocus
        Next

        offset = (mapText(0).Height - maplabel(0).Height) / 2
        For index = 0 To UBound(mapText)
            maplabel(index).Location = New Point(10, 50 + 25 * index + offset)
            mapText(index).Location = New Point(180, 50 + 25 * index)
            mapText(index).Width = 60
        Next

        mapFrame.Controls.Add(filterLabel(2))
        mapFrame.Controls.Add(filterCombo(2))
        filterCombo(2).Width = 90
        filterLabel(2).Location = New Point(10, 50 + offset + 100)
        filterCombo(2).Location = New Point(150, 150)
    End Sub

    ''' <summary>
    ''' Creates all six filter labels and combos without a parent. The sensor Setup methods each add
    ''' one pair to their own frame, so this must run before them. No selection is made here;
    ''' UpdateValues sets them from engineData.
    ''' </summary>
    Private Sub setupFilter()
        For index = 0 To UBound(filterCombo)
            filterLabel(index) = New Label
            filterLabel(index).Text = "Filter"
            filterLabel(index).AutoSize = True

            filterCombo(index) = New MyComboBox
            filterCombo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter
            filterCombo(index).Tag = index
            ' The handler is attached before any items exist; the first selection arrives from
            ' UpdateValues after setupFlag is cleared.
            AddHandler filterCombo(index).SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged

            filterCombo(index).Items.Clear()
            For index2 = 0 To UBound(filterTypeArray)
                filterCombo(index).Items.Add(filterTypeArray(index2))
            Next

        Next

    End Sub

    ''' <summary>
    ''' One handler serves all six filter combos. The Tag chooses the engineData field, and the
    ''' selected index is stored as a Byte and written only when it differs from the current value.
    ''' </summary>
    Private Sub filterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim comboIndex As Integer
        Dim filterIndex As Byte

        comboIndex = CInt(DirectCast(sender, MyComboBox).Tag)
        ' Read from the filterCombo array by index rather than from the sender; both are the same
        ' control because each Tag equals its array index.
        filterIndex = CByte(filterCombo(comboIndex).SelectedIndex)

        Select Case comboIndex
            Case 0
                If engineData.airTempFilterType <> filterIndex Then
                    engineData.airTempFilterType = filterIndex
                    WriteSetupBlock()
                End If
            Case 1
                If engineData.waterTempFilterType <> filterIndex Then
                    engineData.waterTempFilterType = filterIndex
                    WriteSetupBlock()
                End If
            Case 2
                If engineData.mapFilterType <> filterIndex Then
                    engineData.mapFilterType = filterIndex
                    WriteSetupBlock()
                End If
            Case 3
                If engineData.tpsFilterType <> filterIndex Then
                    engineData.tpsFilterType = filterIndex
                    WriteSetupBlock()
                End If
            Case 4
                If engineData.baroFilterType <> filterIndex Then
                    engineData.baroFilterType = filterIndex
                    WriteSetupBlock()
                End If
            Case 5
                If engineData.lambdaFilterType <> filterIndex Then
                    engineData.lambdaFilterType = filterIndex
                    WriteSetupBlock()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Converts the typed pressure to ECU units and back, then rewrites the box with the
    ''' round-tripped value so it shows what will be stored. Limits 0 and 1 use the box's own format
    ''' and calibration points 2 and 3 use one decimal; with the F1 formats UpdateMap assigns, both
    ''' show one decimal.
    ''' </summary>
    Private Sub MapTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim tempValue As Int16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)

        If index < 2 Then
            tempValue = PressureToEcuUnits(text.SingleValue)
            mapText(index).Text = EcuUnitsToPressure(tempValue).ToString(mapText(index).myFormat)
        Else
            tempValue = PressureToEcuUnits(text.SingleValue)
            mapText(index).Text = EcuUnitsToPressure(tempValue).ToString("F1")
        End If
        ' Each row writes only when the converted value differs from the stored MAP field.
        Select Case index
            Case 0
                If tempValue <> engineData.mapSensorLowerBounds Then
                    engineData.mapSensorLowerBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 1
                If tempValue <> engineData.mapSensorUpperBounds Then
                    engineData.mapSensorUpperBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 2
                If tempValue <> engineData.mapSensorLowerCal Then
                    engineData.mapSensorLowerCal = tempValue
                    WriteSetupBlock()
                End If
            Case 3
                If tempValue <> engineData.mapSensorUpperCal Then
                    engineData.mapSensorUpperCal = tempValue
                    WriteSetupBlock()
                End If
            Case Else
                ' Only tags 0 to 3 are assigned in SetupMap, so this message marks a box attached
                ' with an unexpected tag.
                MsgBox("MapTextLostFocus")
        End Select

    End Sub

    ''' <summary>
    ''' MAP_SENSOR_TYPE_NONE hides all rows and the filter. The 0.5 V and 4.5 V calibration boxes
    ''' can be edited only for MAP_SENSOR_TYPE_USER_DEFINED; other types show the calibration
    ''' read-only.
    ''' </summary>
    Private Sub UpdateMap()
        Dim disableFlag As Boolean
        Dim string1 As String
        Dim index As Integer
        Dim text As MyTextBox
        Dim index2 As Integer

        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            disableFlag = False
        Else
            disableFlag = True
        End If
        For index = 0 To UBound(mapText)
            maplabel(index).Visible = disableFlag
            mapText(index).Visible = disableFlag
        Next
        filterCombo(2).Visible = disableFlag
        filterLabel(2).Visible = disableFlag
        mapCombo.SelectedIndex = engineData.mapSensorType

        ' systemPressureType 0 labels the limits in psi and any other value in kPa; the
        ' calibration labels always say kPa.
        If engineData.systemPressureType = 0 Then
            string1 = "(psi)"
        Else
            string1 = "(kPa)"
        End If
        maplabel(0).Text = "Low Out Of Range Limit " & string1
        maplabel(1).Text = "High Out Of Range Limit " & string1
        maplabel(2).Text = "Pressure (kPa) at 0.5 (V)"
        maplabel(3).Text = "Pressure (kPa) at 4.5 (V)"

        text = mapText(0)
        text.myMinValue = 0
        text.myMaxValue = 600
        text.myFormat = "F1"
        text.myValue = EcuUnitsToPressure(engineData.mapSensorLowerBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = mapText(1)
        text.myMinValue = 0
        text.myMaxValue = 600
        text.myFormat = "F1"
        text.myValue = EcuUnitsToPressure(engineData.mapSensorUpperBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = mapText(2)
        ' Calibration boxes allow -327 to 327, while the limit boxes allow 0 to 600.
        text.myMinValue = -327
        text.myMaxValue = 327
        text.myFormat = "F1"
        text.myValue = EcuUnitsToPressure(engineData.mapSensorLowerCal)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = mapText(3)
        text.myMinValue = -327
        text.myMaxValue = 327
        text.myFormat = "F1"
        text.myValue = EcuUnitsToPressure(engineData.mapSensorUpperCal)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        If engineData.mapSensorType = MAP_SENSOR_TYPE_USER_DEFINED Then
            disableFlag = True
        Else
            disableFlag = False
        End If

        ' Only the boxes are disabled here; unlike UpdateBaro, the calibration labels keep their
        ' enabled state.
        For index2 = 2 To 3
            mapText(index2).Enabled = disableFlag
        Next

        ' The setup form's fuel and ignition enables are refreshed when it is visible, so they
        ' follow the MAP sensor choice.
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Builds the barometer frame. The channel and type handlers are attached before the lists are
    ''' filled and selected, so those first selections reach the handlers, which return at once
    ''' because setupFlag is True.
    ''' </summary>
    Private Sub SetupBaro()
        Dim offset As Single
        Dim index As Integer

        baroFrame = New MyFrameBox
        Me.Controls.Add(baroFrame)
        baroFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        baroFrame.Width = 250
        baroFrame.Height = 230
        baroFrame.Text = "Barometer "

        For index = 0 To UBound(baroCombo)
            baroCombo(index) = New MyComboBox
            baroFrame.Controls.Add(baroCombo(index))
            baroCombo(index).Location = New Point(10, 20 + index * 25)
            ' Width comes from mapFrame, so SetupMap must have run first; both frames are 250
            ' wide, giving 230.
            baroCombo(index).Width = mapFrame.Width - 20
            baroCombo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter
            baroCombo(index).Items.Clear()
        Next

        AddHandler baroCombo(0).SelectedIndexChanged, AddressOf BaroChannelComboSelectedIndexChanged
        AddHandler baroCombo(1).SelectedIndexChanged, AddressOf BaroTypeComboSelectedIndexChanged

        For index = 0 To UBound(baroChannelArray)
            baroCombo(0).Items.Add(baroChannelArray(index).ToString)
        Next
        baroCombo(0).SelectedIndex = engineData.barometerChannel

        For index = 0 To UBound(mapSensorArray)
            baroCombo(1).Items.Add(mapSensorArray(index).ToString)
        Next
        baroCombo(1).SelectedIndex = engineData.barometerType

        For index = 0 To UBound(baroText)
            barolabel(index) = New Label
            baroFrame.Controls.Add(barolabel(index))
            barolabel(index).AutoSize = True
            baroText(index) = New MyTextBox
            baroFrame.Controls.Add(baroText(index))
            baroText(index).Tag = index
            AddHandler baroText(index).LostFocus, AddressOf BaroTextLostFocus
        Next

        offset = (baroText(0).Height - barolabel(0).Height) / 2
        For index = 0 To UBound(baroText)
            ' Text rows start at y 75, below the two combos at 20 and 45, and run to 150; the
            ' latch box sits at 175 and the filter row at 200.
            barolabel(index).Location = New Point(10, 75 + index * 25 + offset)
            baroText(index).Location = New Point(180, 75 + index * 25)
            baroText(index).Width = 60
        Next

        baroCheck = New CheckBox
        baroFrame.Controls.Add(baroCheck)
        baroCheck.Text = "Latch at Startup"
        baroCheck.Location = New Point(10, 175)
        AddHandler baroCheck.CheckedChanged, AddressOf BaroCheckChanged

        baroFrame.Controls.Add(filterLabel(4))
        baroFrame.Controls.Add(filterCombo(4))
        filterCombo(4).Width = 90
        filterLabel(4).Location = New Point(10, 50 + offset + 150)
        filterCombo(4).Location = New Point(150, 200)
    End Sub

    ''' <summary>
    ''' Same round-trip scheme as MapTextLostFocus for the barometer fields. Limit rows take their
    ''' format from the MAP limit box of the same index, and calibration rows use two decimals,
    ''' matching the F2 format UpdateBaro gives them. Each row writes only on a real change.
    ''' </summary>
    Private Sub BaroTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim tempValue As Int16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)
        If index < 2 Then
            tempValue = PressureToEcuUnits(text.SingleValue)
            baroText(index).Text = EcuUnitsToPressure(tempValue).ToString(mapText(index).myFormat)
        Else
            tempValue = PressureToEcuUnits(text.SingleValue)
            baroText(index).Text = EcuUnitsToPressure(tempValue).ToString("F2")
        End If
        Select Case index
            Case 0
                If tempValue <> engineData.barometerLowerBounds Then
                    engineData.barometerLowerBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 1
                If tempValue <> engineData.barometerUpperBounds Then
                    engineData.barometerUpperBounds = tempValue
                    WriteSetupBlock()
                End If
            Case 2
                If tempValue <> engineData.barometerLowerCal Then
                    engineData.barometerLowerCal = tempValue
                    WriteSetupBlock()
                End If
            Case 3
                If tempValue <> engineData.barometerUpperCal Then
                    engineData.barometerUpperCal = tempValue
                    WriteSetupBlock()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Visibility works on two levels. Channel 0 hides the type combo and every field; with a
    ''' channel chosen, the fields show only when the type is non-zero. Calibration rows can be
    ''' edited only for MAP_SENSOR_TYPE_USER_DEFINED, and the latch box shows only when both channel
    ''' and type are non-zero.
    ''' </summary>
    Private Sub UpdateBaro()
        Dim disableFlag As Boolean
        Dim string1 As String
        Dim text As MyTextBox
        Dim index As Integer
        Dim index2 As Integer

        baroCombo(0).SelectedIndex = engineData.barometerChannel
        baroCombo(1).SelectedIndex = engineData.barometerType

        If engineData.barometerChannel = 0 Then
            disableFlag = False
            baroCombo(1).Visible = False
        Else
            baroCombo(1).Visible = True
            If engineData.barometerType = 0 Then
                disableFlag = False
            Else
                disableFlag = True
            End If
        End If
        For index = 0 To UBound(barolabel)
            barolabel(index).Visible = disableFlag
            baroText(index).Visible = disableFlag
        Next
        filterCombo(4).Visible = disableFlag
        filterLabel(4).Visible = disableFlag

        If engineData.barometerType = MAP_SENSOR_TYPE_USER_DEFINED Then
            disableFlag = True
        Else
            disableFlag = False
        End If
        For index2 = 2 To 3
            barolabel(index2).Enabled = disableFlag
            baroText(index2).Enabled = disableFlag
        Next

        ' Or evaluates both sides, which is harmless here because both are plain field reads.
        If engineData.barometerChannel = 0 Or engineData.barometerType = 0 Then
            baroCheck.Visible = False
        Else
            baroCheck.Visible = True
        End If

        If engineData.systemPressureType = 0 Then
            string1 = "(psi)"
        Else
            string1 = "(kPa)"
        End If
        barolabel(0).Text = "Low Out Of Range Limit " & string1
        barolabel(1).Text = "High Out Of Range Limit " & string1
        barolabel(2).Text = "Pressure (kPa) at 0.5 (V)"
        barolabel(3).Text = "Pressure (kPa) at 4.5 (V)"

        text = baroText(0)
        text.myMinValue = 0
        text.myMaxValue = 600
        text.myFormat = "F1"
        text.myValue = EcuUnitsToPressure(engineData.barometerLowerBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = baroText(1)
        text.myMinValue = 0
        text.myMaxValue = 600
        text.myFormat = "F1"
        text.myValue = EcuUnitsToPressure(engineData.barometerUpperBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = baroText(2)
        text.myMinValue = -327
        text.myMaxValue = 327
        text.myFormat = "F2"
        text.myValue = EcuUnitsToPressure(engineData.barometerLowerCal)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = baroText(3)
        text.myMinValue = -327
        text.myMaxValue = 327
        text.myFormat = "F2"
        text.myValue = EcuUnitsToPressure(engineData.barometerUpperCal)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        ' Any non-zero latch value shows as checked; BaroCheckChanged writes back only 1 or 0.
        If engineData.barometerLatch > 0 Then
            baroCheck.Checked = True
        Else
            baroCheck.Checked = False
        End If

        ' frmComp and the setup form are refreshed when visible so their enables follow the
        ' barometer configuration.
        If frmComp.Visible Then frmComp.setupEnables()
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' After a real type change, the disabled-sensor check runs, frmCompMap's enables are refreshed
    ''' if it is open, and pickMapCalValues loads the calibration for the new type into slot 0. This
    ''' happens before WriteSetupBlock, so the written block already holds the matching calibration.
    ''' UpdateMap then runs either way to resync the controls.
    ''' </summary>
    Private Sub MapComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.mapSensorType <> mapCombo.SelectedIndex Then
            engineData.mapSensorType = CByte(mapCombo.SelectedIndex)
            checkForDisabledSensors()
            If frmCompMap.Visible Then frmCompMap.setupEnables()
            pickMapCalValues(engineData.mapSensorType, 0)
            WriteSetupBlock()
        End If
        UpdateMap()

    End Sub

    ''' <summary>
    ''' Stores and writes a changed TPS type, then UpdateTps reapplies visibility and values.
    ''' </summary>
    Private Sub TpsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.tpsSensorType <> tpsCombo.SelectedIndex Then
            engineData.tpsSensorType = CByte(tpsCombo.SelectedIndex)
            WriteSetupBlock()
        End If
        UpdateTps()

    End Sub

    ''' <summary>
    ''' The index is read before the setupFlag check but used only after it. A change relabels the
    ''' setup form through SetupUnits and is written. MAP, barometer and other forms are relabelled
    ''' on every call made outside setup.
    ''' </summary>
    Private Sub PressureUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer = DirectCast(sender, MyComboBox).SelectedIndex

        If setupFlag Then Exit Sub

        If engineData.systemPressureType <> index Then
            engineData.systemPressureType = CByte(index)
            frmSetup.SetupUnits()
            WriteSetupBlock()
        End If
        UpdateMap()
        UpdateBaro()
        updateAllFormsWithPressureUnits()
    End Sub

    ''' <summary>
    ''' Unlike the pressure handler, this one does not return while setupFlag is set. The write is
    ''' skipped, but other forms and the unit frame are still refreshed, which happens during
    ''' SetupUnitsFrame's first UpdateUnits.
    ''' </summary>
    Private Sub lambdaUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer = DirectCast(sender, MyComboBox).SelectedIndex

        If Not setupFlag Then
            If engineData.lambdaDisplayType <> index Then
                engineData.lambdaDisplayType = CByte(index)
                frmSetup.SetupUnits()
                WriteSetupBlock()
            End If
        End If
        updateAllFormsWithLambdaUnits()
        UpdateUnits()
    End Sub

    ''' <summary>
    ''' During setup only the cross-form refresh runs. UpdateAir and UpdateWater are skipped then
    ''' because SetupUnitsFrame runs before SetupAir and SetupWater, so their controls do not yet
    ''' exist.
    ''' </summary>
    Private Sub TemperatureUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer = DirectCast(sender, MyComboBox).SelectedIndex

        If Not setupFlag Then
            If engineData.systemTempType <> index Then
                engineData.systemTempType = CByte(index)
                frmSetup.SetupUnits()
                WriteSetupBlock()
            End If
            UpdateAir()
            UpdateWater()
        End If
        updateAllFormsWithTempUnits()
    End Sub

    ''' <summary>
    ''' Changing the air sensor type runs the disabled-sensor check, loads the resistances for the
    ''' chosen type into thermistor row 0, rebuilds and writes that temperature table, then writes
    ''' the setup block. pickThermistorResistance must come first because ComputeTemperatureArray
    ''' builds the table from row 0's resistances.
    ''' </summary>
    Private Sub AirComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.airTempSensorType <> airCombo.SelectedIndex Then
            engineData.airTempSensorType = CByte(airCombo.SelectedIndex)
            checkForDisabledSensors()
            pickThermistorResistance(engineData.airTempSensorType, 0)
            ComputeTemperatureArray(engineData.airTempSensorType, 0)
            WriteTemperatureArray(0)
            WriteSetupBlock()
        End If
        UpdateAir()

    End Sub

    ''' <summary>
    ''' Same sequence as the air handler for the coolant sensor, using thermistor row 1.
    ''' </summary>
    Private Sub WaterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.waterTempSensorType <> waterCombo.SelectedIndex Then
            engineData.waterTempSensorType = CByte(waterCombo.SelectedIndex)
            checkForDisabledSensors()
            pickThermistorResistance(engineData.waterTempSensorType, 1)
            ComputeTemperatureArray(engineData.waterTempSensorType, 1)
            WriteTemperatureArray(1)
            WriteSetupBlock()
        End If
        UpdateWater()

    End Sub

    ''' <summary>
    ''' Stores and writes a changed barometer channel after the disabled-sensor check; UpdateBaro
    ''' then reapplies the channel-dependent visibility.
    ''' </summary>
    Private Sub BaroChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.barometerChannel <> baroCombo(0).SelectedIndex Then
            engineData.barometerChannel = CByte(baroCombo(0).SelectedIndex)
            checkForDisabledSensors()
            WriteSetupBlock()
        End If

        'udpate both the combo box and the data.
        UpdateBaro()
    End Sub

    ''' <summary>
    ''' A new barometer type loads its calibration through pickMapCalValues into slot 1, the
    ''' barometer's slot (MAP uses 0), before the block is written.
    ''' </summary>
    Private Sub BaroTypeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.barometerType <> baroCombo(1).SelectedIndex Then
            engineData.barometerType = CByte(baroCombo(1).SelectedIndex)
            checkForDisabledSensors()
            pickMapCalValues(engineData.barometerType, 1)
            WriteSetupBlock()
        End If

        'udpate both the combo box and the data.
        UpdateBaro()
    End Sub

    ''' <summary>
    ''' Converts the check state to 1 or 0 and writes only when it differs from barometerLatch.
    ''' </summary>
    Private Sub BaroCheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        Dim newValue As Byte
        If baroCheck.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.barometerLatch Then
            engineData.barometerLatch = newValue
            WriteSetupBlock()
        End If

        'udpate both the combo box and the data.
        UpdateBaro()
    End Sub

    ''' <summary>
    ''' Builds the user 2 frame with three resistance rows and then hides it. UpdateUser2 still sets
    ''' the rows' visibility, but that shows only while the frame itself is visible.
    ''' </summary>
    Private Sub SetupUser2()

        user2Frame = New MyFrameBox
        Me.Controls.Add(user2Frame)
        user2Frame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        user2Frame.Width = 250
        user2Frame.Height = 130
        user2Frame.Text = "User #2 Temperature (Analog #7)"
        user2Combo = New MyComboBox
        user2Frame.Controls.Add(user2Combo)
        user2Combo.Location = New Point(10, 20)
        user2Combo.Width = user2Frame.Width - 20
        user2Combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        user2Combo.Items.Clear()
        For index = 0 To UBound(tempSensorArray)
            user2Combo.Items.Add(tempSensorArray(index).ToString)
        Next
        user2Combo.SelectedIndex = engineData.user2TempSensorType
        AddHandler user2Combo.SelectedIndexChanged, AddressOf User2ComboSelectedIndexChanged

        For index = 0 To 2
            user2label(index) = New Label
            user2Frame.Controls.Add(user2label(index))
            user2label(index).AutoSize = True
            user2Text(index) = New MyTextBox
            user2Frame.Controls.Add(user2Text(index))
            user2Text(index).Tag = index
            AddHandler user2Text(index).LostFocus, AddressOf User2TextLostFocus
        Next

        Dim offset As Single
        offset = (user2Text(0).Height - user2label(0).Height) / 2
        For index = 0 To 2
            user2label(index).Location = New Point(10, 50 + offset + index * 25)
            user2Text(index).Location = New Point(180, 50 + index * 25)
            user2Text(index).Width = 60
        Next

        user2Frame.Visible = False

    End Sub

    ''' <summary>
    ''' Same construction as SetupUser2 for user 1; the frame is likewise hidden once it is built.
    ''' </summary>
    Private Sub SetupUser1()

        user1Frame = New MyFrameBox
        Me.Controls.Add(user1Frame)
        user1Frame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        user1Frame.Width = 250
        user1Frame.Height = 130
        user1Frame.Text = "User #1 Temperature (Analog #5)"
        user1Combo = New MyComboBox
        user1Frame.Controls.Add(user1Combo)
        user1Combo.Location = New Point(10, 20)
        user1Combo.Width = user1Frame.Width - 20
        user1Combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        user1Combo.Items.Clear()
        For index = 0 To UBound(tempSensorArray)
            user1Combo.Items.Add(tempSensorArray(index).ToString)
        Next
        user1Combo.SelectedIndex = engineData.user1TempSensorType
        AddHandler user1Combo.SelectedIndexChanged, AddressOf User1ComboSelectedIndexChanged

        For index = 0 To 2
            user1label(index) = New Label
            user1Frame.Controls.Add(user1label(index))
            user1label(index).AutoSize = True
            user1Text(index) = New MyTextBox
            user1Frame.Controls.Add(user1Text(index))
            user1Text(index).Tag = index
            AddHandler user1Text(index).LostFocus, AddressOf User1TextLostFocus
        Next

        Dim offset As Single
        offset = (user1Text(0).Height - user1label(0).Height) / 2
        For index = 0 To 2
            user1label(index).Location = New Point(10, 50 + offset + index * 25)
            user1Text(index).Location = New Point(180, 50 + index * 25)
            user1Text(index).Width = 60
        Next

        user1Frame.Visible = False

    End Sub

    ''' <summary>
    ''' A type change loads resistances into thermistor row 2, rebuilds and writes table 2, then
    ''' writes the block. Unlike the air and coolant handlers, no disabled-sensor check runs.
    ''' </summary>
    Private Sub User1ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.user1TempSensorType <> user1Combo.SelectedIndex Then
            engineData.user1TempSensorType = CByte(user1Combo.SelectedIndex)
            pickThermistorResistance(engineData.user1TempSensorType, 2)
            ComputeTemperatureArray(engineData.user1TempSensorType, 2)
            WriteTemperatureArray(2)
            WriteSetupBlock()
        End If
        UpdateUser1()

    End Sub

    ''' <summary>
    ''' Same sequence as User1ComboSelectedIndexChanged, using thermistor row 3 for user 2.
    ''' </summary>
    Private Sub User2ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.user2TempSensorType <> user2Combo.SelectedIndex Then
            engineData.user2TempSensorType = CByte(user2Combo.SelectedIndex)
            pickThermistorResistance(engineData.user2TempSensorType, 3)
            ComputeTemperatureArray(engineData.user2TempSensorType, 3)
            WriteTemperatureArray(3)
            WriteSetupBlock()
        End If
        UpdateUser2()

    End Sub

    ''' <summary>
    ''' User resistances are kept as entered ohms with no ECU-unit conversion. Convert.ToUInt16
    ''' rounds to the nearest whole number, with halves going to the even neighbour, so 1000.5
    ''' becomes 1000. Values outside 0 to 65535 throw OverflowException, the same range UpdateUser1
    ''' gives the box.
    ''' </summary>
    Private Sub User1TextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim resistanceIndex As Integer
        Dim text As MyTextBox
        Dim tempResistance As UInt16
        Dim response As Boolean
        Dim temp16 As UInt16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)
        Select Case index
            Case 0, 1, 2
                resistanceIndex = index
                temp16 = System.Convert.ToUInt16(text.SingleValue)
                ' Saved before the change so a failed ComputeTemperatureArray can restore it,
                ' write the block again and refresh the box.
                tempResistance = engineData.tempSensorResistance(2, resistanceIndex)
                If temp16 <> engineData.tempSensorResistance(2, resistanceIndex) Then
                    engineData.tempSensorResistance(2, resistanceIndex) = temp16
                    WriteSetupBlock()
                    response = ComputeTemperatureArray(engineData.user1TempSensorType, 2)
                    If response Then
                        WriteTemperatureArray(2)
                    Else
                        engineData.tempSensorResistance(2, resistanceIndex) = tempResistance
                        WriteSetupBlock()
                        UpdateUser1()
                    End If
                End If

            Case Else
                MsgBox("Not Defined")
        End Select
    End Sub

    ''' <summary>
    ''' Same scheme as User1TextLostFocus for user 2, using thermistor row 3 and table 3.
    ''' </summary>
    Private Sub User2TextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim resistanceIndex As Integer
        Dim text As MyTextBox
        Dim tempResistance As UInt16
        Dim response As Boolean
        Dim temp16 As UInt16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)
        Select Case index
            Case 0, 1, 2
                resistanceIndex = index
                temp16 = System.Convert.ToUInt16(text.SingleValue)
                tempResistance = engineData.tempSensorResistance(3, resistanceIndex)
                If temp16 <> engineData.tempSensorResistance(3, resistanceIndex) Then
                    engineData.tempSensorResistance(3, resistanceIndex) = temp16
                    WriteSetupBlock()
                    response = ComputeTemperatureArray(engineData.user2TempSensorType, 3)
                    If response Then
                        WriteTemperatureArray(3)
                    Else
                        engineData.tempSensorResistance(3, resistanceIndex) = tempResistance
                        WriteSetupBlock()
                        UpdateUser2()
                    End If
                End If

            Case Else
                MsgBox("Not Defined")
        End Select
    End Sub

    ''' <summary>
    ''' Type 0 hides the rows and only type 1 enables them. Values are shown straight from row 2 of
    ''' tempSensorResistance with no ECU-unit conversion, matching User1TextLostFocus, which stores
    ''' the typed number directly.
    ''' </summary>
    Private Sub UpdateUser1()
        Dim disableFlag As Boolean
        Dim index As Integer
        Dim text As MyTextBox

        If engineData.user1TempSensorType = 0 Then
            disableFlag = False
        Else
            disableFlag = True
        End If

        For index = 0 To 2
            user1label(index).Visible = disableFlag
            user1Text(index).Visible = disableFlag
        Next

        user1label(0).Text = " Resistance at  0" & myDegChar & "C (32" & myDegChar & "F)"
        user1label(1).Text = " Resistance at 20" & myDegChar & "C (68" & myDegChar & "F)"
        user1label(2).Text = " Resistance at 80" & myDegChar & "C (176" & myDegChar & "F)"

        user1Combo.SelectedIndex = engineData.user1TempSensorType
        If engineData.user1TempSensorType = 1 Then
            disableFlag = True
        Else
            disableFlag = False
        End If
        For index = 0 To 2
            user1label(index).Enabled = disableFlag
            user1Text(index).Enabled = disableFlag
        Next

        Dim index2 As Integer
        For index2 = 0 To 2
            text = user1Text(index2)
            text.myMinValue = 0
            text.myMaxValue = 65535
            text.myFormat = "F0"
            text.myValue = engineData.tempSensorResistance(2, index2)
            text.Text = text.myValue.ToString(text.myFormat)
            text.TextAlign = HorizontalAlignment.Center
            text = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Same as UpdateUser1 for user 2, reading row 3 of tempSensorResistance.
    ''' </summary>
    Private Sub UpdateUser2()
        Dim disableFlag As Boolean
        Dim index As Integer
        Dim text As MyTextBox

        If engineData.user2TempSensorType = 0 Then
            disableFlag = False
        Else
            disableFlag = True
        End If

        For index = 0 To 2
            user2label(index).Visible = disableFlag
            user2Text(index).Visible = disableFlag
        Next

        user2label(0).Text = " Resistance at  0" & myDegChar & "C (32" & myDegChar & "F)"
        user2label(1).Text = " Resistance at 20" & myDegChar & "C (68" & myDegChar & "F)"
        user2label(2).Text = " Resistance at 80" & myDegChar & "C (176" & myDegChar & "F)"

        user2Combo.SelectedIndex = engineData.user2TempSensorType
        If engineData.user2TempSensorType = 1 Then
            disableFlag = True
        Else
            disableFlag = False
        End If
        For index = 0 To 2
            user2label(index).Enabled = disableFlag
            user2Text(index).Enabled = disableFlag
        Next

        Dim index2 As Integer
        For index2 = 0 To 2
            text = user2Text(index2)
            text.myMinValue = 0
            text.myMaxValue = 65535
            text.myFormat = "F0"
            text.myValue = engineData.tempSensorResistance(3, index2)
            text.Text = text.myValue.ToString(text.myFormat)
            text.TextAlign = HorizontalAlignment.Center
            text = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Here disableFlag is True for sensor type 0. With a channel selected, type 0 shows the 0 V
    ''' and 5 V lambda rows and hides the lambda 1.00 voltage row, and other types do the reverse;
    ''' the range limits and filter always show. Channel 0 hides every field.
    ''' </summary>
    Public Sub updateLambda()
        Dim disableFlag As Boolean
        Dim text As MyTextBox

        If engineData.lambdaSensorType = 0 Then
            disableFlag = True
        Else
            disableFlag = False
        End If
        If engineData.lambdaSensorChannel > 0 Then
            lambdaText(0).Visible = disableFlag
            lambdaLabel(0).Visible = disableFlag
            lambdaText(1).Visible = disableFlag
            lambdaLabel(1).Visible = disableFlag
            lambdaText(2).Visible = Not disableFlag
            lambdaLabel(2).Visible = Not disableFlag
            lambdaLabel(3).Visible = True
            lambdaText(3).Visible = True
            lambdaLabel(4).Visible = True
            lambdaText(4).Visible = True
            filterCombo(5).Visible = True
            filterLabel(5).Visible = True
        Else
            lambdaLabel(0).Visible = False
            lambdaText(0).Visible = False
            lambdaLabel(1).Visible = False
            lambdaText(1).Visible = False
            lambdaLabel(2).Visible = False
            lambdaText(2).Visible = False
            lambdaLabel(3).Visible = False
            lambdaText(3).Visible = False
            lambdaLabel(4).Visible = False
            lambdaText(4).Visible = False
            filterCombo(5).Visible = False
            filterLabel(5).Visible = False
        End If

        text = lambdaText(0)
        text.myMinValue = 0
        text.myMaxValue = 3
        text.myFormat = "F2"
        ' The two calibration points convert with EcuUnitsToLambda passing False, the same flag
        ' lambdaTextBoxLostFocus passes to LambdaToEcuUnits, so display and storage use matching
        ' conversions.
        text.myValue = EcuUnitsToLambda(engineData.lambdaCal_0V, False)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = lambdaText(1)
        text.myMinValue = 0
        text.myMaxValue = 3
        text.myFormat = "F2"
        text.myValue = EcuUnitsToLambda(engineData.lambdaCal_5V, False)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = lambdaText(2)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        ' Rows 2 to 4 are voltages shown with two decimals in the 0 to 5 range, converted like the
        ' TPS boxes.
        text.myValue = EcuUnitsToVolts(engineData.lambdaCal_1_Lambda_Volt)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = lambdaText(3)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        text.myValue = EcuUnitsToVolts(engineData.lambdaLowerBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        text = lambdaText(4)
        text.myMinValue = 0
        text.myMaxValue = 5
        text.myFormat = "F2"
        text.myValue = EcuUnitsToVolts(engineData.lambdaUpperBounds)
        text.Text = text.myValue.ToString(text.myFormat)
        text.TextAlign = HorizontalAlignment.Center
        text = Nothing

        ' The combos are synced last, then frmLambda's values and the setup form's fuel enables
        ' are refreshed when those forms are visible.
        lambdaSensorCombo.SelectedIndex = engineData.lambdaSensorType
        lambdaChannelCombo.SelectedIndex = engineData.lambdaSensorChannel

        If frmLambda.Visible Then frmLambda.updateValues()
        If frmSetup.Visible Then frmSetup.setupFuelEnables()
    End Sub

    ''' <summary>
    ''' Rows 0 and 1 are lambda values converted with LambdaToEcuUnits, and rows 2 to 4 are voltages
    ''' converted with VoltsToEcuUnits. A change is sent with WriteLambda rather than
    ''' WriteSetupBlock. Unlike the other text handlers, this one returns while setupFlag is True.
    ''' </summary>
    Private Sub lambdaTextBoxLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim tempValue As Single
        Dim tempLambda As Short

        If setupFlag Then Exit Sub

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)
        tempValue = System.Convert.ToSingle(lambdaText(index).SingleValue)
        tempLambda = CShort(tempValue)

        ' Each row compares in ECU units and writes only when the stored field actually changes.
        Select Case index
            Case 0
                tempLambda = LambdaToEcuUnits(tempValue, False)
                If tempLambda <> engineData.lambdaCal_0V Then
                    engineData.lambdaCal_0V = tempLambda
                    WriteLambda()
                End If
            Case 1
                tempLambda = LambdaToEcuUnits(tempValue, False)
                If tempLambda <> engineData.lambdaCal_5V Then
                    engineData.lambdaCal_5V = tempLambda
                    WriteLambda()
                End If
            Case 2
                tempLambda = VoltsToEcuUnits(tempValue, 5)
                If tempLambda <> engineData.lambdaCal_1_Lambda_Volt Then
                    engineData.lambdaCal_1_Lambda_Volt = tempLambda
                    WriteLambda()
                End If
            Case 3
                tempLambda = VoltsToEcuUnits(tempValue, 5)
                If tempLambda <> engineData.lambdaLowerBounds Then
                    engineData.lambdaLowerBounds = tempLambda
                    WriteLambda()
                End If
            Case 4
                tempLambda = VoltsToEcuUnits(tempValue, 5)
                If tempLambda <> engineData.lambdaUpperBounds Then
                    engineData.lambdaUpperBounds = tempLambda
                    WriteLambda()
                End If
            Case Else
                MsgBox("frmLambda unknown case: " & index)
        End Select
    End Sub

    ''' <summary>
    ''' A type change writes the block and refreshes the whole form, since the type also decides
    ''' which rows updateLambda shows; frmData is set up again if it is open.
    ''' </summary>
    Private Sub LambdaSensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub

        If engineData.lambdaSensorType <> lambdaSensorCombo.SelectedIndex Then
            engineData.lambdaSensorType = CByte(lambdaSensorCombo.SelectedIndex)
            WriteSetupBlock()
            UpdateValues()
            If frmData.Visible Then frmData.SetupWindow()
        End If
    End Sub

    Private Sub LambdaChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If setupFlag Then Exit Sub

        If engineData.lambdaSensorChannel <> lambdaChannelCombo.SelectedIndex Then
            engineData.lambdaSensorChannel = CByte(lambdaChannelCombo.SelectedIndex)
            ' Selecting channel 0 also sets lambdaEnable to 0 before the write, so both changes go
            ' out in the same setup block.
            If engineData.lambdaSensorChannel = 0 Then
                engineData.lambdaEnable = 0
            End If
            WriteSetupBlock()
            UpdateValues()
            If frmData.Visible Then frmData.SetupWindow()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds and writes all four thermistor tables using fixed type indexes instead of the types
    ''' held in engineData. It neither changes engineData's type fields nor calls WriteSetupBlock.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        pickThermistorResistance(2, 0)
        ComputeTemperatureArray(2, 0)
        WriteTemperatureArray(0)
        pickThermistorResistance(7, 1)
        ComputeTemperatureArray(7, 1)
        WriteTemperatureArray(1)
        pickThermistorResistance(10, 2)
        ComputeTemperatureArray(10, 2)
        WriteTemperatureArray(2)
        pickThermistorResistance(4, 3)
        ComputeTemperatureArray(4, 3)
        WriteTemperatureArray(3)
    End Sub

    ''' <summary>
    ''' Rebuilds all four thermistor tables from the configured types, in row order air, coolant,
    ''' user 1, user 2. A row whose table cannot be computed is not written and its type is reset to
    ''' 0. One message covers all failures, and the result is True only when every row succeeded.
    ''' </summary>
    Public Function updateTemperatureArrays() As Boolean
        Dim bad As Byte
        Dim response As Boolean

        bad = 0
        'thermistor 0 air temp
        pickThermistorResistance(engineData.airTempSensorType, 0)
        response = ComputeTemperatureArray(engineData.airTempSensorType, 0)
        If response Then
            WriteTemperatureArray(0)
        Else
            engineData.airTempSensorType = 0
            bad += 1
        End If
        'thermistor 1 water temp
        pickThermistorResistance(engineData.waterTempSensorType, 1)
        response = ComputeTemperatureArray(engineData.waterTempSensorType, 1)
        If response Then
            WriteTemperatureArray(1)
        Else
            engineData.waterTempSensorType = 0
            bad += 1
        End If

        'thermistor 2 user1 temp
        pickThermistorResistance(engineData.user1TempSensorType, 2)
        response = ComputeTemperatureArray(engineData.user1TempSensorType, 2)
        If response Then
            WriteTemperatureArray(2)
        Else
            engineData.user1TempSensorType = 0
            bad += 1
        End If

        'thermistor 3 user2 temp
        pickThermistorResistance(engineData.user2TempSensorType, 3)
        response = ComputeTemperatureArray(engineData.user2TempSensorType, 3)
        If response Then
            WriteTemperatureArray(3)
        Else
            engineData.user2TempSensorType = 0
            bad += 1
        End If

        ' For example, if only the coolant table fails, bad is 1 and waterTempSensorType becomes
        ' 0. The other three tables are written, one critical message is shown and False is
        ' returned.
        If bad = 0 Then
            response = True
        Else
            response = False
            frmMain.myMsgBox("An Error occured with one or more Temperature Calibration(s). Please check your sensor settings.", myMsgBoxType.Critical)
        End If
        Return response
    End Function

    ''' <summary>
    ''' Ratios are kept as hundredths, so typing 14.7 gives 1470. The box range of 0 to 20 keeps the
    ''' scaled value within Int16, at most 2000, and CShort rounds to the nearest whole number. Tag
    ''' 0 updates the primary ratio and any other tag the secondary. A change is written and other
    ''' forms' lambda displays are refreshed.
    ''' </summary>
    Private Sub unitTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Integer
        Dim text As MyTextBox
        Dim tempValue As Int16

        text = DirectCast(sender, MyTextBox)
        index = CInt(text.Tag)
        tempValue = CShort(text.SingleValue * 100D)
        If index = 0 Then
            If engineData.lambdaPrimaryStochRatio <> tempValue Then
                engineData.lambdaPrimaryStochRatio = CUShort(tempValue)
                WriteSetupBlock()
                updateAllFormsWithLambdaUnits()
            End If
        Else
            If engineData.lambdaSecondaryStochRatio <> tempValue Then
                engineData.lambdaSecondaryStochRatio = CUShort(tempValue)
                WriteSetupBlock()
                updateAllFormsWithLambdaUnits()
            End If
        End If

    End Sub

End Class
