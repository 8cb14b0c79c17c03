''' <summary>
''' Shows and edits the engine's starting fuel, starting ignition, acceleration and deceleration
''' compensation settings held in the shared engineData record. SetupWindow restores the window's
''' geometry from its saveWindow slot and then runs SetupFrame with setupFlag raised. SetupFrame
''' lays out the four frames and loads every control from engineData, converting ECU units to the
''' units shown. User edits flow back the other way: LostFocus handlers, the enable checkboxes and
''' the type combo convert the shown value, store it in engineData, and call WriteSetupBlock only
''' when something actually changed. The form also shares windowWithFocus and the SETUP window's
''' enable checkboxes with the rest of the program.
''' </summary>
Public Class frmAccel
    ''' <summary>
    ''' Index of this form's slot in saveWindow and the value published in windowWithFocus; every
    ''' geometry and open-state read or write goes through this slot.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True only while SetupWindow is loading values, so the CheckedChanged and
    ''' SelectedIndexChanged handlers can tell programmatic changes from user changes and skip
    ''' writing them back.
    ''' </summary>
    Private setupFlag As Boolean

    Public Sub New()
        Me.InitializeComponent()

        ' Must be set before SetupWindow or SaveFormPosition run, because both index saveWindow
        ' with it.
        Me.windowNumber = 10

        Me.Text = "Starting/Accel/Decel Compensation"

        ' Each label gets its own Font instance at the shared fontSize8 size, so all text on the
        ' form uses one size.
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label2.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label3.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label4.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label5.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label6.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label7.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label8.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label9.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label10.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label11.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label12.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label13.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label14.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label15.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label16.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label17.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label18.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Publishes this form as the focused window, using the same number as windowNumber;
        ' Deactivate resets the shared value to 0.
        windowWithFocus = 10
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user clears the open flag; closes for any other reason leave
        ' it True.
        If e.CloseReason = CloseReason.UserClosing Then
            ' User clicked on X box
            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close, whatever the reason, so SetupWindow can
        ' restore minimized or maximized later.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance survives and SetupWindow can show it again.
        If overrideDisposeFlag = True Then
            ' Cancel the close operation
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        Dim i As Integer
        ' Marks the window as open in its slot before showing it, the counterpart of the
        ' FormClosing handler clearing it.
        saveWindow(windowNumber).open = True

        ' Saved position is applied only in the normal state; the size is always the fixed 438 by
        ' 411, which leaves room for the right-hand frames ending at x=420 and y=370. The saved
        ' width and height are not read here.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = 438
            Me.Height = 411
        End If

        ' The saved state is stored as an Integer and assigned back to WindowState through an
        ' implicit conversion, after the bounds are set so a normal window opens at the saved
        ' spot.
        i = saveWindow(windowNumber).windowState
        Me.WindowState = i
        Me.Visible = True

        ' Raising the flag around SetupFrame stops the checkbox and combo events that fire while
        ' values load from writing them back to engineData and calling WriteSetupBlock.
        setupFlag = True
        SetupFrame()
        setupFlag = False

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are saved only in the normal state, so a minimized or maximized window never
        ' overwrites the normal-size position kept in the slot.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Called after each user move or resize, so the slot always holds the latest normal
        ' bounds.
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        ' systemTempType 0 selects the Fahrenheit captions and any other value the Celsius ones;
        ' both give four temperature rows, and the asterisked second row is the default that
        ' Label18 explains.
        If engineData.systemTempType = 0 Then
            Label1.Text = "0 " & myDegChar & "F (%)"
            Label2.Text = "* 80 " & myDegChar & "F (%)"
            Label3.Text = "160 " & myDegChar & "F (%)"
            Label4.Text = "240 " & myDegChar & "F (%)"
        Else
            Label1.Text = "-20 " & myDegChar & "C (%)"
            Label2.Text = "* 25 " & myDegChar & "C (%)"
            Label3.Text = "70 " & myDegChar & "C (%)"
            Label4.Text = "115 " & myDegChar & "C (%)"
        End If
        Label18.Text = "* value used if no sensor defined"

        Label5.Text = "Duration (revs)"

        Label6.Text = "Fuel Starting RPM"

        Label7.Text = "Initial Fuel Pulse (ms)"

        Label8.Text = "Timing (deg)"
        ' Sets Label9 and Label10 from the accel type now, before their Width is read for
        ' right-alignment further down.
        adjustLables()

        Label11.Text = "Max Factor (%)"
        Label12.Text = "Duration (sec)"
        Label13.Text = "Max RPM"

        Label14.Text = "min TPS (%)"
        Label15.Text = "max RPM"
        Label16.Text = "RPM Delta"

        Label17.Text = "Ignition Starting RPM"

        accelTypeLabel.Text = "Type"

        ' Set the location & size of frames
        FuelStartFrame.Location = New Point(10, 10)
        FuelStartFrame.Size = New Point(200, 250)

        IgnStartFrame.Location = New Point(10, 270)
        IgnStartFrame.Size = New Point(200, 100)

        AccelFrame.Location = New Point(220, 10)
        AccelFrame.Size = New Point(200, 200)

        DecelFrame.Location = New Point(220, 220)
        DecelFrame.Size = New Point(200, 150)

        ' Frame Enable Checkboxes
        FuelStartEnable.Location = New Point(10, 20)
        IgnStartEnable.Location = New Point(10, 20)
        AccelEnable.Location = New Point(10, 20)
        DecelEnable.Location = New Point(10, 20)

        ' Labels are right-aligned to x=130 by subtracting their own width, and rows are 25 px
        ' apart starting at y=20. For example, a 100 px wide label on row 3 lands at (30, 95).
        Dim labelXoffset As Integer = 130
        Dim labelYoffset As Integer = 20
        Dim labelHeight As Integer = 25

        ' *********************************************************** STARTING FUEL
        ' Labels
        Label1.Location = New Point(labelXoffset - Label1.Width, labelYoffset + labelHeight * 1)
        Label2.Location = New Point(labelXoffset - Label2.Width, labelYoffset + labelHeight * 2)
        Label3.Location = New Point(labelXoffset - Label3.Width, labelYoffset + labelHeight * 3)
        Label4.Location = New Point(labelXoffset - Label4.Width, labelYoffset + labelHeight * 4)
        Label5.Location = New Point(labelXoffset - Label5.Width, labelYoffset + labelHeight * 5)
        Label6.Location = New Point(labelXoffset - Label6.Width, labelYoffset + labelHeight * 6)
        Label7.Location = New Point(labelXoffset - Label7.Width, labelYoffset + labelHeight * 7)
        ' The footnote is left-aligned at x=10 on row 8, below the last fuel field, instead of
        ' being right-aligned like the field labels.
        Label18.Location = New Point(10, labelYoffset + labelHeight * 8)

        ' *********************************************************** STARTING IGNITION
        ' Labels
        Label8.Location = New Point(labelXoffset - Label8.Width, labelYoffset + labelHeight * 1)
        Label17.Location = New Point(labelXoffset - Label17.Width, labelYoffset + labelHeight * 2)

        ' *********************************************************** ACCEL 
        ' type combo
        accelTypeCombo.Width = 50
        ' The type selector takes row 1 of the accel frame, so the accel field labels start on row
        ' 2.
        accelTypeLabel.Location = New Point(labelXoffset - accelTypeLabel.Width, labelYoffset + labelHeight)

        ' Labels
        Label9.Location = New Point(labelXoffset - Label9.Width, labelYoffset + labelHeight * 2)
        Label10.Location = New Point(labelXoffset - Label10.Width, labelYoffset + labelHeight * 3)
        Label11.Location = New Point(labelXoffset - Label11.Width, labelYoffset + labelHeight * 4)
        Label12.Location = New Point(labelXoffset - Label12.Width, labelYoffset + labelHeight * 5)
        Label13.Location = New Point(labelXoffset - Label13.Width, labelYoffset + labelHeight * 6)

        ' *********************************************************** DECEL 
        ' Labels
        Label14.Location = New Point(labelXoffset - Label14.Width, labelYoffset + labelHeight * 1)
        Label15.Location = New Point(labelXoffset - Label15.Width, labelYoffset + labelHeight * 2)
        Label16.Location = New Point(labelXoffset - Label16.Width, labelYoffset + labelHeight * 3)

        ' ************* Text Boxes **********************
        Dim textXoffset As Integer = 135
        Dim textYoffset As Integer = 18

        ' ************** STARTING - FUEL
        MyTextBox1.Location = New Point(textXoffset, textYoffset + labelHeight * 1)
        MyTextBox2.Location = New Point(textXoffset, textYoffset + labelHeight * 2)
        MyTextBox3.Location = New Point(textXoffset, textYoffset + labelHeight * 3)
        MyTextBox4.Location = New Point(textXoffset, textYoffset + labelHeight * 4)
        MyTextBox5.Location = New Point(textXoffset, textYoffset + labelHeight * 5)
        MyTextBox6.Location = New Point(textXoffset, textYoffset + labelHeight * 6)
        MyTextBox7.Location = New Point(textXoffset, textYoffset + labelHeight * 7)

        ' ************** STARTING - IGNITION
        MyTextBox8.Location = New Point(textXoffset, textYoffset + labelHeight * 1)
        MyTextBox17.Location = New Point(textXoffset, textYoffset + labelHeight * 2)

        ' *********************************************************** ACCEL 
        ' type combo
        accelTypeCombo.Location = New Point(textXoffset, textYoffset + labelHeight * 1)

        ' ************** ACCEL
        MyTextBox9.Location = New Point(textXoffset, textYoffset + labelHeight * 2)
        MyTextBox10.Location = New Point(textXoffset, textYoffset + labelHeight * 3)
        MyTextBox11.Location = New Point(textXoffset, textYoffset + labelHeight * 4)
        MyTextBox12.Location = New Point(textXoffset, textYoffset + labelHeight * 5)
        MyTextBox13.Location = New Point(textXoffset, textYoffset + labelHeight * 6)

        ' ************** DECEL
        MyTextBox14.Location = New Point(textXoffset, textYoffset + labelHeight * 1)
        MyTextBox15.Location = New Point(textXoffset, textYoffset + labelHeight * 2)
        MyTextBox16.Location = New Point(textXoffset, textYoffset + labelHeight * 3)

        MyTextBox1.Width = 50
        MyTextBox2.Width = 50
        MyTextBox3.Width = 50
        MyTextBox4.Width = 50
        MyTextBox5.Width = 50
        MyTextBox6.Width = 50
        MyTextBox7.Width = 50
        MyTextBox8.Width = 50
        MyTextBox9.Width = 50
        MyTextBox10.Width = 50
        MyTextBox11.Width = 50
        MyTextBox12.Width = 50
        MyTextBox13.Width = 50
        MyTextBox14.Width = 50
        MyTextBox15.Width = 50
        MyTextBox16.Width = 50
        MyTextBox17.Width = 50

        ' For each box, myMinValue and myMaxValue give the range in displayed units, and myFormat
        ' is the numeric format string used for both myValue and Text ("F1" shows one decimal,
        ' "F0" none). myValue holds the engineData value converted to display units.
        With MyTextBox1
            .myMinValue = 0
            .myMaxValue = 5000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.startingFuelComp1)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With
        With MyTextBox2
            .myMinValue = 0
            .myMaxValue = 5000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.startingFuelComp2)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox3
            .myMinValue = 0
            .myMaxValue = 5000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.startingFuelComp3)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox4
            .myMinValue = 0
            .myMaxValue = 5000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.startingFuelComp4)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox5
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            ' Revolutions and RPM values are shown as stored, with no unit conversion.
            .myValue = engineData.startingFuelRevolutions
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox6
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.startingFuelRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox7
            .myMinValue = 0
            .myMaxValue = 30
            .myFormat = "F1"
            ' The priming pulse is stored in ECU time units and shown in milliseconds through
            ' EcuUnitsToTime; TimeToEcuUnits reverses this in the LostFocus handler.
            .myValue = EcuUnitsToTime(engineData.startingFuelPrimingPulse)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox8
            ' The timing box is the only one allowing negative values, which is why its LostFocus
            ' handler uses a signed Int16.
            .myMinValue = -20
            .myMaxValue = 20
            .myFormat = "F1"
            .myValue = EcuUnitsToAngle(engineData.startingIgnitionAngle)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox17
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.startingIgnitionRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        accelTypeCombo.TabStop = True

        With MyTextBox9
            .myMinValue = 0
            .myMaxValue = 5000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.accelFuelCompTpsRateOfChangeMin)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox10
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            ' Shown through the percent conversion whichever accel type is selected, even though
            ' adjustLables may caption it in psi or kpa.
            .myValue = EcuUnitsToPercent(engineData.accelFuelCompTpsPercentMin)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox11
            .myMinValue = 100
            .myMaxValue = 500
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.accelFuelCompInitial)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox12
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
            ' The counter is stored in tenths of a second and shown in seconds: a stored 25 shows
            ' as 2.5, and the 600 s maximum corresponds to a stored 6000.
            .myValue = engineData.accelFuelCompCounterMax / 10.0
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox13
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.accelFuelCompRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        ' *******************************************8 DECEL
        With MyTextBox14
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.decelFuelCompMinTpsPercent)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox15
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.decelFuelCompRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        With MyTextBox16
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.decelFuelCompRpmDelta
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .TabStop = True
        End With

        ' Loads the four enable checkboxes while setupFlag is still True, so their CheckedChanged
        ' events do not write back.
        setupAccelEnables()

        ' Clearing and refilling the items fires SelectedIndexChanged; setupFlag keeps that from
        ' touching engineData. The item order must match the stored type: index 0 is TPS and 1 is
        ' MAP, as adjustLables also assumes.
        accelTypeCombo.Items.Clear()
        accelTypeCombo.Items.Add("TPS")
        accelTypeCombo.Items.Add("MAP")
        accelTypeCombo.SelectedIndex = CInt(engineData.accelFuelCompType)
    End Sub

    Public Sub setupAccelEnables()
        ' Only a stored 1 checks a box; any other value, not just 0, leaves it unchecked.
        If engineData.fuelCompStartingEnable = 1 Then
            FuelStartEnable.Checked = True
        Else
            FuelStartEnable.Checked = False
        End If

        If engineData.fuelCompAccelEnable = 1 Then
            AccelEnable.Checked = True
        Else
            AccelEnable.Checked = False
        End If

        If engineData.fuelCompDecelEnable = 1 Then
            DecelEnable.Checked = True
        Else
            DecelEnable.Checked = False
        End If

        If engineData.ignitionCompStartingEnable = 1 Then
            IgnStartEnable.Checked = True
        Else
            IgnStartEnable.Checked = False
        End If

    End Sub

    Public Sub adjustLables()
        ' Type 0 gives TPS captions. Any other type gives MAP captions, in psi when
        ' systemPressureType is 0 and in kpa otherwise; only Label9 and Label10 change.
        If engineData.accelFuelCompType = 0 Then
            ' tps type
            Label9.Text = "min TPS rate (%/sec)"
            Label10.Text = "min TPS (%)"
        Else
            ' map type
            If engineData.systemPressureType = 0 Then
                ' english units, psi
                Label9.Text = "min MAP rate (psi/sec)"
                Label10.Text = "min MAP (psi)"
            Else
                ' metric units, kpa
                Label9.Text = "min MAP rate (kpa/sec)"
                Label10.Text = "min MAP (kpa)"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each LostFocus handler converts the box's displayed value back to ECU units. It writes to
    ''' engineData and calls WriteSetupBlock only if the result differs from what is stored, so
    ''' tabbing through unchanged fields sends nothing.
    ''' </summary>
    Private Sub MyTextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox1.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox1.SingleValue)
        If newValue <> engineData.startingFuelComp1 Then
            engineData.startingFuelComp1 = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox2_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox2.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox2.SingleValue)
        If newValue <> engineData.startingFuelComp2 Then
            engineData.startingFuelComp2 = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox3_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox3.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox3.SingleValue)
        If newValue <> engineData.startingFuelComp3 Then
            engineData.startingFuelComp3 = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox4_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox4.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox4.SingleValue)
        If newValue <> engineData.startingFuelComp4 Then
            engineData.startingFuelComp4 = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox5_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox5.LostFocus
        ' CUShort rounds to the nearest whole number, with .5 going to the even neighbour, and
        ' raises an OverflowException outside 0 to 65535. The box ranges of 1000 and 30000 for the
        ' plain RPM and revolution fields stay inside that.
        Dim newValue As UInt16 = CUShort(MyTextBox5.SingleValue)
        If newValue <> engineData.startingFuelRevolutions Then
            engineData.startingFuelRevolutions = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox7_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox7.LostFocus
        Dim newValue As UInt16 = TimeToEcuUnits(MyTextBox7.SingleValue)
        If newValue <> engineData.startingFuelPrimingPulse Then
            engineData.startingFuelPrimingPulse = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox8_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox8.LostFocus
        ' Stored as a signed Int16 so that negative timing within the box's -20 to 20 range
        ' survives the conversion.
        Dim newValue As Int16 = AngleToEcuUnits(MyTextBox8.SingleValue)
        If newValue <> engineData.startingIgnitionAngle Then
            engineData.startingIgnitionAngle = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox9_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox9.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox9.SingleValue)
        If newValue <> engineData.accelFuelCompTpsRateOfChangeMin Then
            engineData.accelFuelCompTpsRateOfChangeMin = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox10_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox10.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox10.SingleValue)
        If newValue <> engineData.accelFuelCompTpsPercentMin Then
            engineData.accelFuelCompTpsPercentMin = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox11_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox11.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox11.SingleValue)
        If newValue <> engineData.accelFuelCompInitial Then
            engineData.accelFuelCompInitial = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox12_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox12.LostFocus
        ' Reverses the display scaling by multiplying by 10 before rounding, for example 2.5 s
        ' gives a stored 25, so a value typed with more than one decimal is rounded to the nearest
        ' tenth of a second.
        Dim newValue As UInt16 = CUShort(MyTextBox12.SingleValue * 10)
        If newValue <> engineData.accelFuelCompCounterMax Then
            engineData.accelFuelCompCounterMax = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox13_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox13.LostFocus
        Dim newValue As UInt16 = CUShort(MyTextBox13.SingleValue)
        If newValue <> engineData.accelFuelCompRpm Then
            engineData.accelFuelCompRpm = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox14_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox14.LostFocus
        Dim newValue As UInt16 = PercentToEcuUnits(MyTextBox14.SingleValue)
        If newValue <> engineData.decelFuelCompMinTpsPercent Then
            engineData.decelFuelCompMinTpsPercent = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox15_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox15.LostFocus
        Dim newValue As UInt16 = CUShort(MyTextBox15.SingleValue)
        If newValue <> engineData.decelFuelCompRpm Then
            engineData.decelFuelCompRpm = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox16_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox16.LostFocus
        Dim newValue As UInt16 = CUShort(MyTextBox16.SingleValue)
        If newValue <> engineData.decelFuelCompRpmDelta Then
            engineData.decelFuelCompRpmDelta = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox17_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox17.LostFocus
        Dim newValue As UInt16 = CUShort(MyTextBox17.SingleValue)
        If newValue <> engineData.startingIgnitionRpm Then
            engineData.startingIgnitionRpm = newValue
            WriteSetupBlock()
        End If
    End Sub

    Private Sub MyTextBox6_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox6.LostFocus
        Dim newValue As UInt16 = CUShort(MyTextBox6.SingleValue)
        If newValue <> engineData.startingFuelRpm Then
            engineData.startingFuelRpm = newValue
            WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all four checkboxes. Every enable flag is rebuilt from all four boxes,
    ''' not just the sender, and a single WriteSetupBlock is sent.
    ''' </summary>
    Private Sub Enable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FuelStartEnable.CheckedChanged, AccelEnable.CheckedChanged, DecelEnable.CheckedChanged, IgnStartEnable.CheckedChanged

        ' Skipped while SetupWindow is loading, because the values being set already match
        ' engineData.
        If setupFlag = False Then
            If FuelStartEnable.Checked = True Then
                engineData.fuelCompStartingEnable = 1
            Else
                engineData.fuelCompStartingEnable = 0
            End If

            If AccelEnable.Checked = True Then
                engineData.fuelCompAccelEnable = 1
            Else
                engineData.fuelCompAccelEnable = 0
            End If

            If DecelEnable.Checked = True Then
                engineData.fuelCompDecelEnable = 1
            Else
                engineData.fuelCompDecelEnable = 0
            End If

            If IgnStartEnable.Checked = True Then
                engineData.ignitionCompStartingEnable = 1
            Else
                engineData.ignitionCompStartingEnable = 0
            End If

            WriteSetupBlock()
        End If

        ' This refresh of the SETUP window runs even during loading, since it sits outside the
        ' setupFlag test, whenever frmSetup is visible.
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()         ' Update fuel compensation enables on SETUP window
            frmSetup.setupIgnitionEnables()     ' Update ignition compensation enables on SETUP window
        End If
    End Sub

    Private Sub accelTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles accelTypeCombo.SelectedIndexChanged
        If setupFlag = False Then
            ' Comparing first means that re-selecting the current type neither writes nor
            ' relabels.
            If engineData.accelFuelCompType <> accelTypeCombo.SelectedIndex Then
                engineData.accelFuelCompType = CByte(accelTypeCombo.SelectedIndex)
                WriteSetupBlock()

                ' Called after engineData.accelFuelCompType is updated, because adjustLables reads
                ' the type from engineData rather than from the combo.
                adjustLables()
            End If
        End If
    End Sub
End Class
