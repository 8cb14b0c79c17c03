''' <summary>
''' Shows and edits the lambda/AFR closed-loop settings held in frmGlobal.engineData. All controls
''' are built in code. SetupWindow calls SetupFrame only while setupFlag is still True, then calls
''' updateValues, which converts each engineData field from ECU units into display units and fills
''' the matching text box, and only then clears setupFlag. After that, leaving a text box or
''' toggling the enable checkbox converts the entry back to ECU units, stores it in engineData if it
''' changed, and calls frmEthernet.WriteLambda. Position, window state and open status live in
''' frmGlobal.saveWindow under this form's slot, 25.
''' </summary>
Public Class frmLambda

    ''' <summary>
    ''' Slot in frmGlobal.saveWindow and the number published in frmGlobal.windowWithFocus. The
    ''' constructor sets it to 25.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until the first SetupWindow finishes. While it is set, the lost-focus
    ''' and checkbox handlers do nothing, so loading values into the controls never writes back to
    ''' engineData or calls WriteLambda.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Text boxes and labels share an index, so entry n of each array belongs to the same setting,
    ''' and the frmGlobal.LAMBDA_* constants choose the entry. Each box's Tag holds that index so
    ''' the shared lost-focus handler can tell which setting was edited.
    ''' </summary>
    Private myText(22) As MyTextBox
    Private myLabel(22) As Label
    Private myCheckBox As CheckBox
    ''' <summary>
    ''' Group boxes: 0 holds the STF event settings, 1 the LTF event settings and 2 the closed-loop
    ''' enable limits.
    ''' </summary>
    Private myFrame(2) As MyFrameBox
    Private LambdaSensorCombo As MyComboBox
    Private LambdaChannelCombo As MyComboBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 25
        setupFlag = True

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Publishes this form's number while it has focus. Deactivate puts 0 back, so other code
        ' can tell whether this window is the active one.
        frmGlobal.windowWithFocus = windowNumber

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        frmGlobal.windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close started by the user marks the window as not open. Other close reasons, such
        ' as a Windows shutdown, leave the open flag as it was, so the window can come back later.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False     ' don't reopen when maincntrl window opens
        End If

        ' save state of window on close
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        ' When the override flag is set, the close is cancelled and the form is only hidden. This
        ' instance then keeps its runtime-built controls and setupFlag stays False, so a later
        ' SetupWindow just shows it and reloads values without rebuilding anything.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        ' Marks the window as open in the saved state before it is shown.
        frmGlobal.saveWindow(windowNumber).open = True

        ' use values from last closure
        If Me.WindowState = FormWindowState.Normal Then
            ' Saved position is applied only when the form is currently Normal. Moving a minimized
            ' or maximized form would not stick.
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' The client size is fixed rather than taken from the saved width and height. 616 wide
            ' leaves room for two 290-wide frames side by side: 10 + 290 + 10 + 290 = 600.
            Me.ClientSize = New Point(616, 382)
        End If

        ' The saved state is applied after the position. A window saved as Normal opens at the
        ' saved place, while Minimized or Maximized takes over from the position.
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        Me.Text = "Lambda/AFR Control"

        ' Controls are created only on the first call. Later calls reuse the same controls and
        ' just reload their values.
        If setupFlag = True Then
            SetupFrame()
        End If
        ' updateValues runs before setupFlag is cleared. Its assignments to Checked and Text
        ' during the first load therefore reach the handlers while they are still ignoring events.
        updateValues()

        setupFlag = False

    End Sub

    ''' <summary>
    ''' Records position and outer size only in Normal state, so a minimized or maximized window
    ''' never overwrites the last normal bounds.
    ''' </summary>
    Public Sub SaveFormPosition()

        ' save normal size/location
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        ' ResizeEnd is raised when the user finishes either a move or a resize, so this keeps the
        ' saved position current after both.
        SaveFormPosition()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Builds every label, text box, frame and the checkbox. It must run before updateValues, which
    ''' indexes all of them and would fail on controls that do not exist yet.
    ''' </summary>
    Private Sub SetupFrame()

        ' set checkboxes
        myCheckBox = New CheckBox
        Me.Controls.Add(myCheckBox)
        ' The handler is attached before any value is loaded, so it also fires when updateValues
        ' first sets Checked. setupFlag makes it ignore that first change.
        AddHandler myCheckBox.CheckedChanged, AddressOf myCheckBox_CheckChanged
        myCheckBox.Text = "Enable Lambda/AFR Control"
        myCheckBox.AutoSize = True

        ' 
        ' add frame boxes, set size and location
        '
        For i = 0 To UBound(myFrame)
            ' Frames are created before the text-box loop below, because that loop adds every text
            ' box to frame 0.
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
            myFrame(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next i

        myCheckBox.Location = New Point(10, 10)

        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label()
            myLabel(i).AutoSize = True
            myLabel(i).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

            myText(i) = New MyTextBox
            myText(i).TextAlign = HorizontalAlignment.Center
            myText(i).Tag = i
            ' Every box starts in frame 0. The layout loops further down add each shown box to its
            ' own frame, and adding a control to another container moves it out of the old one.
            ' The five hidden boxes stay in frame 0.
            myFrame(0).Controls.Add(myText(i))
            ' One handler serves all 23 boxes and tells them apart by Tag, so the Tag must stay
            ' equal to the array index.
            AddHandler myText(i).LostFocus, AddressOf myTextBoxLostFocus
        Next i

        myFrame(0).Text = "STF Event "
        ' Frame 0 sits below the checkbox, frame 1 below frame 0 with the same width, and frame 2
        ' to the right of frame 0 at the same top.
        myFrame(0).Location = New Point(10, myCheckBox.Bottom + 10)
        myFrame(0).Size = New Point(290, 150)

        myFrame(1).Text = "LTF Event "
        myFrame(1).Location = New Point(10, myFrame(0).Bottom + 10)
        myFrame(1).Size = New Point(myFrame(0).Width, 175)

        myFrame(2).Text = "Closed Loop Enables "
        myFrame(2).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        ' Frame 2 is 200 high to fit seven rows. The last row sits at 20 + 6 * 25 = 170.
        myFrame(2).Size = New Point(myFrame(1).Width, 200)

        ' setup the text before loading
        myLabel(0).Text = "Lambda at 0V"
        myLabel(1).Text = "Lambda at 5V"
        myLabel(2).Text = "Voltage at (lambda=1.00)"
        myLabel(3).Text = "Response Time (ms)"
        myLabel(4).Text = "Transport Delay (rev)"
        myLabel(5).Text = "STF Step Size per Event (%)"
        myLabel(6).Text = "Max STF (%)"
        myLabel(11).Text = "Lambda Deadband (lambda)"
        myLabel(7).Text = "STF Deadband (%)"
        myLabel(8).Text = "Max LTF (%)"
        myLabel(9).Text = "STF Events per LTF Event"
        myLabel(10).Text = "LTF Step Size per Event (%)"
        myLabel(14).Text = "RPM Deadband Percent"
        myLabel(15).Text = "Load Deadband Percent"
        myLabel(12).Text = "Max TPS Rate (%/sec)"
        myLabel(13).Text = "Min Coolant Temperature "
        myLabel(16).Text = "Startup Time (sec)"
        myLabel(19).Text = "Min Load (%)"
        myLabel(20).Text = "Max Load (%)"
        myLabel(21).Text = "Min RPM"
        myLabel(22).Text = "Max RPM"
        myLabel(17).Text = "Low Out Of Range Volts"
        myLabel(18).Text = "High Out of Range Volts"

        '
        ' hide unused labels
        '
        Dim noUseLabel() As Byte = {frmGlobal.LAMBDA_ZERO, frmGlobal.LAMBDA_FIVE, frmGlobal.LAMBDA_ONE, _
                                    frmGlobal.LAMBDA_LOW_OOR_VOLTS, frmGlobal.LAMBDA_HIGH_OOR_VOLTS}
        Dim label As Integer
        ' These five settings get a label and a box, but both are made invisible. The labels are
        ' never added to any container, and the boxes stay hidden in frame 0, although
        ' updateValues still fills them.
        For i = 0 To UBound(noUseLabel)
            label = noUseLabel(i)
            myLabel(label).Visible = False
            myText(label).Visible = False
        Next i

        '
        ' Setup text boxes for STF Event Frame
        '
        Dim stfIndex() As Byte = {frmGlobal.LAMBDA_RES_TIME, frmGlobal.LAMBDA_TRANSPORT_DELAY, frmGlobal.LAMBDA_STF_STEP, _
                                  frmGlobal.LAMBDA_MAX_STF, frmGlobal.LAMBDA_DEADBAND}
        ' Each row is placed at y = 20 + i * 25, with the label at x 10 and the box at x 170. For
        ' the five STF rows the last one is at y 120, inside the 150-high frame.
        For i = 0 To UBound(stfIndex)
            label = stfIndex(i)
            myFrame(0).Controls.Add(myLabel(label))
            myFrame(0).Controls.Add(myText(label))

            myLabel(label).Location = New Point(10, 20 + (i * 25))
            myText(label).Location = New Point(170, 20 + (i * 25))

        Next i

        '
        ' Setup text boxes for LTF Event Frame
        '
        Dim ltfIndex() As Byte = {frmGlobal.LAMBDA_STF_DEADBAND, frmGlobal.LAMBDA_MAX_LTF, frmGlobal.LAMBDA_STF_EVENT, _
                                  frmGlobal.LAMBDA_LTF_STEP, frmGlobal.LAMBDA_RPM_DEADBAND, frmGlobal.LAMBDA_LOAD_DEADBAND}
        ' The six LTF rows end at y = 20 + 5 * 25 = 145, inside the 175-high frame.
        For i = 0 To UBound(ltfIndex)
            label = ltfIndex(i)
            myFrame(1).Controls.Add(myLabel(label))
            myFrame(1).Controls.Add(myText(label))

            myLabel(label).Location = New Point(10, 20 + (i * 25))
            myText(label).Location = New Point(170, 20 + (i * 25))

        Next i

        '
        ' Setup text boxes for Enable Frame
        '
        Dim enableIndex() As Byte = {frmGlobal.LAMBDA_MAX_TPS_RATE, frmGlobal.LAMBDA_MIN_CLT, frmGlobal.LAMBDA_STARTUP_DELAY, _
                                  frmGlobal.LAMBDA_MIN_LOAD, frmGlobal.LAMBDA_MAX_LOAD, frmGlobal.LAMBDA_MIN_RPM, frmGlobal.LAMBDA_MAX_RPM}

        ' The order of this array sets the top-to-bottom order of the enable rows, just as the two
        ' arrays above do for their frames.
        For i = 0 To UBound(enableIndex)
            label = enableIndex(i)
            myFrame(2).Controls.Add(myLabel(label))
            myFrame(2).Controls.Add(myText(label))

            myLabel(label).Location = New Point(10, 20 + (i * 25))
            myText(label).Location = New Point(170, 20 + (i * 25))
        Next i

    End Sub

    ''' <summary>
    ''' Reloads every control from engineData and is safe to call repeatedly; the checkbox and combo
    ''' handlers call it after each change. Each box gets its allowed range, display format and
    ''' converted value together. The EcuUnitsTo* helpers used here are mirrored by the *ToEcuUnits
    ''' helpers in myTextBoxLostFocus.
    ''' </summary>
    Public Sub updateValues()

        ' Unit labels follow the current display settings. They have to agree with the conversion
        ' chosen for the same field below and in the lost-focus handler.
        If frmGlobal.engineData.lambdaDisplayType = 0 Then
            myLabel(frmGlobal.LAMBDA_DEADBAND).Text = "Lambda Deadband (lambda)"
        Else
            myLabel(frmGlobal.LAMBDA_DEADBAND).Text = "AFR Deadband (AFR)"
        End If

        If frmGlobal.engineData.systemTempType = 0 Then
            myLabel(frmGlobal.LAMBDA_MIN_CLT).Text = "Min Coolant Temperature (" & frmGlobal.myDegChar & "F)"
        Else
            myLabel(frmGlobal.LAMBDA_MIN_CLT).Text = "Min Coolant Temperature (" & frmGlobal.myDegChar & "C)"
        End If

        ' With TPS load, the limits are labelled in percent; otherwise in psi or kPa, depending on
        ' the pressure setting. The min and max load boxes further down choose the percent or
        ' pressure conversion with the same loadType test.
        If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_TPS Then
            myLabel(frmGlobal.LAMBDA_MIN_LOAD).Text = "Min Load (%)"
            myLabel(frmGlobal.LAMBDA_MAX_LOAD).Text = "Max Load (%)"
        Else
            If frmGlobal.engineData.systemPressureType = 0 Then
                myLabel(frmGlobal.LAMBDA_MIN_LOAD).Text = "Min Load (psi)"
                myLabel(frmGlobal.LAMBDA_MAX_LOAD).Text = "Max Load (psi)"
            Else
                myLabel(frmGlobal.LAMBDA_MIN_LOAD).Text = "Min Load (kPa)"
                myLabel(frmGlobal.LAMBDA_MAX_LOAD).Text = "Max Load (kPa)"
            End If
        End If

        '
        ' enable the lambda control checkbox if a sensor channel is selected
        '

        Dim setActiveFlag As Boolean

        If frmGlobal.engineData.lambdaSensorType = 0 Then
            setActiveFlag = True
        Else
            setActiveFlag = False
        End If

        ' With no sensor channel (0), the checkbox is disabled. A control that was still enabled
        ' is switched off and written out at once, so the stored flag matches the greyed checkbox.
        If frmGlobal.engineData.lambdaSensorChannel = 0 Then
            myCheckBox.Enabled = False
            If frmGlobal.engineData.lambdaEnable > 0 Then
                frmGlobal.engineData.lambdaEnable = 0
                frmEthernet.WriteLambda()
            End If
        Else
            myCheckBox.Enabled = True
        End If

        ' CheckedChanged is raised only when Checked actually changes. The checkbox handler stores
        ' lambdaEnable before calling back here, so this assignment then matches the box and does
        ' not re-enter that handler.
        If frmGlobal.engineData.lambdaEnable = 0 Then
            myCheckBox.Checked = False
        Else
            myCheckBox.Checked = True
        End If

        setActiveFlag = myCheckBox.Enabled

        '
        ' display variables
        '

        With myText(frmGlobal.LAMBDA_TRANSPORT_DELAY)
            .myMinValue = 0
            .myMaxValue = 10000
            ' F0 shows a whole number, F1 one decimal and F2 two decimals. For example, 12.34
            ' formatted with F1 reads 12.3.
            .myFormat = "F0"
            ' Transport delay and response time are shown in their stored units, with no
            ' conversion.
            .myValue = frmGlobal.engineData.lambdaTransport
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_RES_TIME)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.lambdaResponse
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_ZERO)
            .myMinValue = 0
            .myMaxValue = 3
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambdaCal_0V, 0)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_FIVE)
            .myMinValue = 0
            .myMaxValue = 3
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambdaCal_5V, 0)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_ONE)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambdaCal_1_Lambda_Volt)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MAX_STF)
            .myMinValue = 0
            .myMaxValue = 25
            .myFormat = "F1"
            ' The STF and LTF limits are converted from ECU units to percent and allowed 0 to 25.
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaMaxStf)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_STF_DEADBAND)
            .myMinValue = 0
            .myMaxValue = 25
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaStfDeadband)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MAX_LTF)
            .myMinValue = 0
            .myMaxValue = 25
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaMaxLtf)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_STF_EVENT)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            ' The STF event count is shown as stored, as a whole number from 0 to 1000.
            .myValue = frmGlobal.engineData.lambdaMaxStfEvents
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' Both step sizes are limited to 0–5 percent, shown with one decimal. The LTF step is
        ' further forced to an even ECU value when it is edited.
        With myText(frmGlobal.LAMBDA_LTF_STEP)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaLtfStep)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_STF_STEP)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaStfStep)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_DEADBAND)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F2"
            ' The deadband uses a second argument of 1 in the lambda conversion. The lost-focus
            ' handler passes the same 1 to LambdaToEcuUnits, so the value round-trips
            ' consistently.
            .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambdaDeadband, 1)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MAX_TPS_RATE)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            ' The TPS rate limit is shown as stored, without a unit conversion.
            .myValue = frmGlobal.engineData.lambdaMaxTpsRate
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MIN_CLT)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            ' Coolant temperature is converted into whichever unit the label above shows, F or C.
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.lambdaMinTemp)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_RPM_DEADBAND)
            ' Unlike the other percent fields, which start at 0, the RPM and load deadbands are
            ' limited to 25–100 percent.
            .myMinValue = 25
            .myMaxValue = 100
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaRpmDeadband)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_LOAD_DEADBAND)
            .myMinValue = 25
            .myMaxValue = 100
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaLoadDeadBand)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_STARTUP_DELAY)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F0"
            ' The startup delay is converted from ECU time units to seconds and limited to 0–600.
            .myValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.lambdaStartupDelay)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_LOW_OOR_VOLTS)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambdaLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_HIGH_OOR_VOLTS)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambdaUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MIN_LOAD)
            .myMinValue = 0
            .myMaxValue = 400
            .myFormat = "F1"
            ' This branch must match the label choice above and the lost-focus handler. A TPS load
            ' is a percentage and any other load is a pressure, and the range is 0–400 either way.
            If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_TPS Then
                .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaMinLoad)
            Else
                .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.lambdaMinLoad)
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MAX_LOAD)
            .myMinValue = 0
            .myMaxValue = 400
            .myFormat = "F1"
            If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_TPS Then
                .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaMaxLoad)
            Else
                .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.lambdaMaxLoad)
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MIN_RPM)
            .myMinValue = 0
            ' Short.MaxValue is 32767, the largest value that fits the Short the lost-focus
            ' handler stores RPM in.
            .myMaxValue = Short.MaxValue
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.lambdaMinRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(frmGlobal.LAMBDA_MAX_RPM)
            .myMinValue = 0
            .myMaxValue = Short.MaxValue
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.lambdaMaxRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        Dim setVisibleFlag As Boolean

        setVisibleFlag = myCheckBox.Checked

        ' The frames follow the checkbox. With control off, every setting is greyed out and cannot
        ' be edited, but its value is still loaded and shown.
        myFrame(0).Enabled = setVisibleFlag
        myFrame(1).Enabled = setVisibleFlag
        myFrame(2).Enabled = setVisibleFlag
    End Sub

    ''' <summary>
    ''' Runs when any setting box loses focus. It finds the setting from the box's Tag, converts the
    ''' entry to ECU units and, only if that differs from engineData, stores it and calls
    ''' WriteLambda. The ECU therefore gets one write per changed field, each time focus leaves its
    ''' box.
    ''' </summary>
    Private Sub myTextBoxLostFocus(ByVal sender As Object, ByVal e As EventArgs)

        If Not setupFlag Then

            Dim targetTextbox As MyTextBox
            Dim i As Integer
            Dim newValue As Single
            Dim newValueInt As Short

            targetTextbox = CType(sender, MyTextBox)
            i = CInt(targetTextbox.Tag)
            newValue = myText(i).SingleValue
            ' CShort rounds to the nearest whole number, with halves going to even (2.5 gives 2,
            ' 3.5 gives 4). It throws OverflowException outside -32768 to 32767. This runs for
            ' every box, including cases that then replace newValueInt with their own conversion
            ' of newValue.
            newValueInt = CShort(newValue)

            Select Case i

                Case frmGlobal.LAMBDA_TRANSPORT_DELAY

                    ' Comparing with the stored value first means that tabbing through a box
                    ' without changing it sends nothing.
                    If newValueInt <> frmGlobal.engineData.lambdaTransport Then
                        frmGlobal.engineData.lambdaTransport = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_RES_TIME

                    If newValueInt <> frmGlobal.engineData.lambdaResponse Then
                        frmGlobal.engineData.lambdaResponse = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_ZERO

                    newValueInt = CShort(frmGlobal.EcuUnitsToLambda(CShort(newValue), 0))
                    If newValueInt <> frmGlobal.engineData.lambdaCal_0V Then
                        frmGlobal.engineData.lambdaCal_0V = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_FIVE

                    newValueInt = CShort(frmGlobal.EcuUnitsToLambda(CShort(newValue), 0))
                    If newValueInt <> frmGlobal.engineData.lambdaCal_5V Then
                        frmGlobal.engineData.lambdaCal_5V = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_ONE

                    ' The voltage fields convert with VoltsToEcuUnits and a second argument of 5,
                    ' the same call used for both out-of-range limits below.
                    newValueInt = frmGlobal.VoltsToEcuUnits(newValue, 5)
                    If newValueInt <> frmGlobal.engineData.lambdaCal_1_Lambda_Volt Then
                        frmGlobal.engineData.lambdaCal_1_Lambda_Volt = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MAX_STF

                    ' Percent fields go through PercentToEcuUnits, the inverse of the
                    ' EcuUnitsToPercent used to display them.
                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaMaxStf Then
                        frmGlobal.engineData.lambdaMaxStf = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_STF_DEADBAND

                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaStfDeadband Then
                        frmGlobal.engineData.lambdaStfDeadband = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MAX_LTF

                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaMaxLtf Then
                        frmGlobal.engineData.lambdaMaxLtf = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_STF_EVENT

                    ' The event count is stored as the rounded whole number, without a unit
                    ' conversion.
                    If newValueInt <> frmGlobal.engineData.lambdaMaxStfEvents Then
                        frmGlobal.engineData.lambdaMaxStfEvents = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_LTF_STEP

                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    Dim twoNumber As Short
                    ' Integer division followed by doubling forces an even ECU value, truncating
                    ' toward zero. For example, 7 gives 7 \ 2 = 3, then 6; -7 gives -3, then -6.
                    twoNumber = newValueInt \ 2
                    twoNumber *= 2
                    newValueInt = twoNumber
                    If newValueInt <> frmGlobal.engineData.lambdaLtfStep Then
                        frmGlobal.engineData.lambdaLtfStep = newValueInt
                        frmEthernet.WriteLambda()
                    End If
                    ' The box is rewritten from the stored value, so the user sees the rounded
                    ' step even when rounding made it equal to the old value and nothing was
                    ' written.
                    With myText(frmGlobal.LAMBDA_LTF_STEP)
                        .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaLtfStep)
                        .Text = .myValue.ToString(.myFormat)
                    End With

                Case frmGlobal.LAMBDA_STF_STEP

                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaStfStep Then
                        frmGlobal.engineData.lambdaStfStep = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_DEADBAND

                    ' Converts with the same second argument, 1, that updateValues uses to display
                    ' the deadband.
                    newValueInt = frmGlobal.LambdaToEcuUnits(newValue, 1)
                    If newValueInt <> frmGlobal.engineData.lambdaDeadband Then
                        frmGlobal.engineData.lambdaDeadband = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MAX_TPS_RATE

                    ' The TPS rate limit is stored as the rounded whole number, matching how
                    ' updateValues shows it without conversion.
                    If newValueInt <> frmGlobal.engineData.lambdaMaxTpsRate Then
                        frmGlobal.engineData.lambdaMaxTpsRate = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MIN_CLT

                    ' The temperature is converted from the unit currently shown, F or C, back to
                    ' ECU units.
                    newValueInt = frmGlobal.TemperatureToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaMinTemp Then
                        frmGlobal.engineData.lambdaMinTemp = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_RPM_DEADBAND

                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaRpmDeadband Then
                        frmGlobal.engineData.lambdaRpmDeadband = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_LOAD_DEADBAND

                    newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaLoadDeadBand Then
                        frmGlobal.engineData.lambdaLoadDeadBand = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_STARTUP_DELAY

                    ' Seconds are converted back to ECU time units.
                    newValueInt = frmGlobal.TimeToEcuUnits(newValue)
                    If newValueInt <> frmGlobal.engineData.lambdaStartupDelay Then
                        frmGlobal.engineData.lambdaStartupDelay = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_LOW_OOR_VOLTS

                    newValueInt = frmGlobal.VoltsToEcuUnits(newValue, 5)
                    If newValueInt <> frmGlobal.engineData.lambdaLowerBounds Then
                        frmGlobal.engineData.lambdaLowerBounds = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_HIGH_OOR_VOLTS

                    newValueInt = frmGlobal.VoltsToEcuUnits(newValue, 5)
                    If newValueInt <> frmGlobal.engineData.lambdaUpperBounds Then
                        frmGlobal.engineData.lambdaUpperBounds = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MIN_LOAD

                    ' Uses the same TPS-versus-pressure test as updateValues, so a value is
                    ' converted back in the unit it was shown in.
                    If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_TPS Then
                        newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    Else
                        newValueInt = frmGlobal.PressureToEcuUnits(newValue)
                    End If
                    If newValueInt <> frmGlobal.engineData.lambdaMinLoad Then
                        frmGlobal.engineData.lambdaMinLoad = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MAX_LOAD

                    If frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_TPS Then
                        newValueInt = frmGlobal.PercentToEcuUnits(newValue)
                    Else
                        newValueInt = frmGlobal.PressureToEcuUnits(newValue)
                    End If
                    If newValueInt <> frmGlobal.engineData.lambdaMaxLoad Then
                        frmGlobal.engineData.lambdaMaxLoad = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MIN_RPM

                    ' RPM limits are stored as the rounded whole number, with no unit conversion.
                    If newValueInt <> frmGlobal.engineData.lambdaMinRpm Then
                        frmGlobal.engineData.lambdaMinRpm = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case frmGlobal.LAMBDA_MAX_RPM

                    If newValueInt <> frmGlobal.engineData.lambdaMaxRpm Then
                        frmGlobal.engineData.lambdaMaxRpm = newValueInt
                        frmEthernet.WriteLambda()
                    End If

                Case Else
                    ' Reached only when a box's Tag matches none of the LAMBDA_* constants. The
                    ' index is shown rather than being ignored.
                    MsgBox("frmLambda unknown case: " & i)

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Stores the new enable state, writes it out, then reloads the form so the frames become
    ''' enabled or greyed to match.
    ''' </summary>
    Private Sub myCheckBox_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        If Not setupFlag Then
            If myCheckBox.Checked = True Then
                frmGlobal.engineData.lambdaEnable = 1
            Else
                frmGlobal.engineData.lambdaEnable = 0
            End If
            ' lambdaEnable is set before updateValues runs, so its Checked assignment matches the
            ' box and does not raise this event again.
            frmEthernet.WriteLambda()
            updateValues()
            ' The setup window shows its own fuel enables, so it is refreshed when visible to stay
            ' in step with this change.
            If frmSetup.Visible Then
                frmSetup.setupFuelEnables()
            End If
        End If
    End Sub

    Private Sub LambdaSensorComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            If Not frmGlobal.engineData.lambdaSensorType = LambdaSensorCombo.SelectedIndex Then
                frmGlobal.engineData.lambdaSensorType = LambdaSensorCombo.SelectedIndex
                frmEthernet.WriteSetupBlock()
                updateValues()
                If frmData.Visible Then
                    frmData.SetupWindow()
                End If
            End If
        End If

    End Sub

    Private Sub LambdaChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            If Not frmGlobal.engineData.lambdaSensorChannel = LambdaChannelCombo.SelectedIndex Then
                frmGlobal.engineData.lambdaSensorChannel = LambdaChannelCombo.SelectedIndex
                frmEthernet.WriteSetupBlock()
                updateValues()
                If frmData.Visible Then
                    frmData.SetupWindow()
                End If
            End If
        End If

    End Sub

End Class
