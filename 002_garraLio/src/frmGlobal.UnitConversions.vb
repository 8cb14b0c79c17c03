' Restores default settings held in shared module state and converts engineering values to and
' from the integer units exchanged with the ECU. The reset routines overwrite the configuration
' flags, the real-time plot channels, the window layout and 3D view parameters, and the array
' marker colours. Each "ToEcuUnits" function clamps its input to a fixed range, then scales and
' rounds it so the result fits its integer type. The matching "EcuUnitsTo" function divides by the
' same scale. The fuel-time and lambda conversions also read engineData fields and
' usingSecondaryTablesFlag, so those must be set before values are converted in either direction.
' Option Strict Off lets some of the narrowing assignments below compile without explicit casts.
Option Strict Off
Option Explicit On
Partial Module frmGlobal

    '---------------------------------------------------------------------------
    ' window numbers




    '---------------------------------------------------------------------------

    '---------------------------------------------------------------------------
    Public Sub resetConfig()

        ' Sets both factor-window selectors back to index 0 and turns off all three tracers; no
        ' other configuration value is changed here.
        frmFuelFactorsIndex = 0
        frmIgnitionFactorsIndex = 0

        FuelTracerEnable = False
        IgnitionTracerEnable = False
        DesiredLambdaTracerEnable = False

    End Sub

    '---------------------------------------------------------------------------
    Public Sub ResetRealTimePlot()

        ' Plot slots 0 to 3 each get a channel index plus a vertical min and max; slot 2 is the
        ' only one whose range goes below zero (-1 to 6).
        realTimePlotChannel(0) = 1
        realTimePlotMax(0) = 3000
        realTimePlotMin(0) = 0

        realTimePlotChannel(1) = 2
        realTimePlotMax(1) = 100
        realTimePlotMin(1) = 0

        realTimePlotChannel(2) = 7
        realTimePlotMax(2) = 6
        realTimePlotMin(2) = -1

        realTimePlotChannel(3) = 0
        realTimePlotMax(3) = 5
        realTimePlotMin(3) = 0

    End Sub

    '---------------------------------------------------------------------------
    Public Sub ResetWindowPositions()
        Dim screenTop As Integer, screenLeft As Integer
        Dim screenWidth As Integer, screenHeight As Integer
        Dim track_science_height As Integer

        ' The window-number constants frmSystemColorsWindowNumber and frmPwm3WindowNumber are used
        ' directly as pixel amounts: the first shifts the origin and the second shrinks the
        ' working-area size.
        screenTop = CInt(Screen.PrimaryScreen.Bounds.Top + frmSystemColorsWindowNumber)
        screenLeft = CInt(Screen.PrimaryScreen.Bounds.Left + frmSystemColorsWindowNumber)
        screenWidth = CInt(Screen.PrimaryScreen.WorkingArea.Width - frmPwm3WindowNumber)
        screenHeight = CInt(Screen.PrimaryScreen.WorkingArea.Height - frmPwm3WindowNumber)

        ' The height left after reserving 300 pixels is split between two stacked windows; for
        ' example, screenHeight 1000 gives (1000 - 300) / 2 = 350, and CInt rounds any .5 result
        ' to the nearest even integer.
        track_science_height = CInt((screenHeight - 300) / 2)

        ' Slot 0 takes the whole computed screen rectangle. Slots 3, 1 and 2 then stack in a left
        ' column of width screenWidth - 500, with slot 3 at 0 to 105 and slot 1 from 110. With a
        ' height of 350, slot 2 starts at 110 + 350 + 10 = 470.
        saveWindow(0).top = screenTop
        saveWindow(0).left = screenLeft
        saveWindow(0).width = screenWidth
        saveWindow(0).height = screenHeight
        saveWindow(3).top = 0
        saveWindow(3).left = 0
        saveWindow(3).width = screenWidth - 500
        saveWindow(3).height = 105
        saveWindow(1).top = 110
        saveWindow(1).left = 0
        saveWindow(1).width = screenWidth - 500
        saveWindow(1).height = track_science_height
        saveWindow(2).top = 110 + track_science_height + 10
        saveWindow(2).left = 0
        saveWindow(2).width = screenWidth - 500
        saveWindow(2).height = track_science_height
        ' Slots 16 and 10 stack in the 500-pixel strip left free on the right, both at screenWidth
        ' - 490. Slot 16 spans 0 to 350 and slot 10 starts at 360, leaving a 10-pixel gap.
        saveWindow(16).top = 0
        saveWindow(16).left = screenWidth - 490
        saveWindow(16).width = 440
        saveWindow(16).height = 350
        saveWindow(10).top = 360
        saveWindow(10).left = screenWidth - 490
        saveWindow(10).width = 438
        saveWindow(10).height = 411
        ' From here on, layouts are fixed pixel values that do not depend on screen size. Literal
        ' slot indexes and named constants are mixed, so if a constant equals a literal index used
        ' elsewhere, whichever assignment runs later wins.
        saveWindow(frm3dGraphWindowNumber).top = 0
        saveWindow(frm3dGraphWindowNumber).left = 0
        saveWindow(frm3dGraphWindowNumber).width = 400
        saveWindow(frm3dGraphWindowNumber).height = 400
        saveWindow(frmFuelAngleWindowNumber).top = 100
        saveWindow(frmFuelAngleWindowNumber).left = 10
        saveWindow(frmFuelAngleWindowNumber).width = 800
        saveWindow(frmFuelAngleWindowNumber).height = 150
        saveWindow(frm2dGraphWindowNumber).top = 200
        saveWindow(frm2dGraphWindowNumber).left = 0
        saveWindow(frm2dGraphWindowNumber).width = 800
        saveWindow(frm2dGraphWindowNumber).height = 150
        saveWindow(4).top = 10
        saveWindow(4).left = 10
        saveWindow(4).width = 708
        saveWindow(4).height = 266
        saveWindow(5).top = 0
        saveWindow(5).left = 0
        saveWindow(5).width = 400
        saveWindow(5).height = 400
        saveWindow(6).top = 0
        saveWindow(6).left = 0
        saveWindow(6).width = 400
        saveWindow(6).height = 400
        saveWindow(7).top = 10
        saveWindow(7).left = 10
        saveWindow(7).width = 400
        saveWindow(7).height = 400
        saveWindow(8).top = 10
        saveWindow(8).left = 10
        saveWindow(8).width = 800
        saveWindow(8).height = 367
        saveWindow(9).top = 10
        saveWindow(9).left = 10
        saveWindow(9).width = 800
        saveWindow(9).height = 365
        saveWindow(11).top = 10
        saveWindow(11).left = 10
        saveWindow(11).width = 435
        saveWindow(11).height = 411
        saveWindow(frmCylinderFuelWindowNumber).top = 10
        saveWindow(frmCylinderFuelWindowNumber).left = 10
        saveWindow(frmCylinderFuelWindowNumber).width = 435
        saveWindow(frmCylinderFuelWindowNumber).height = 411
        saveWindow(frmAnalog1WindowNumber).top = 10
        saveWindow(frmAnalog1WindowNumber).left = 10
        saveWindow(frmAnalog1WindowNumber).width = 656
        saveWindow(frmAnalog1WindowNumber).height = 205
        saveWindow(13).top = 10
        saveWindow(13).left = 10
        saveWindow(13).width = 435
        saveWindow(13).height = 411
        saveWindow(14).top = 10
        saveWindow(14).left = 10
        saveWindow(14).width = 435
        saveWindow(14).height = 411
        saveWindow(frmDigitalNamesWindowNumber).top = 10
        saveWindow(frmDigitalNamesWindowNumber).left = 10
        saveWindow(frmDigitalNamesWindowNumber).width = 435
        saveWindow(frmDigitalNamesWindowNumber).height = 411
        saveWindow(frmIgnitionFactorsWindowNumber).top = 20
        saveWindow(frmIgnitionFactorsWindowNumber).left = 20
        saveWindow(frmIgnitionFactorsWindowNumber).width = 600
        saveWindow(frmIgnitionFactorsWindowNumber).height = 350
        saveWindow(frmSystemColorsWindowNumber).top = 10
        saveWindow(frmSystemColorsWindowNumber).left = 10
        saveWindow(frmSystemColorsWindowNumber).width = 300
        saveWindow(frmSystemColorsWindowNumber).height = 500
        saveWindow(frmDataAcquisitionWindowNumber).top = 10
        saveWindow(frmDataAcquisitionWindowNumber).left = 10
        saveWindow(frmDataAcquisitionWindowNumber).width = 300
        saveWindow(frmDataAcquisitionWindowNumber).height = 300
        saveWindow(frmInputDiagnosticsWindowNumber).top = 10
        saveWindow(frmInputDiagnosticsWindowNumber).left = 10
        saveWindow(frmInputDiagnosticsWindowNumber).width = 640
        saveWindow(frmInputDiagnosticsWindowNumber).height = 550
        saveWindow(frmIacWindowNumber).top = 10
        saveWindow(frmIacWindowNumber).left = 10
        saveWindow(frmIacWindowNumber).width = 640
        saveWindow(frmIacWindowNumber).height = 450
        saveWindow(frmYfzWindowNumber).top = 10
        saveWindow(frmYfzWindowNumber).left = 10
        saveWindow(frmYfzWindowNumber).width = 260
        saveWindow(frmYfzWindowNumber).height = 200
        saveWindow(frmLambdaWindowNumber).top = 10
        saveWindow(frmLambdaWindowNumber).left = 10
        saveWindow(frmLambdaWindowNumber).width = 260
        saveWindow(frmLambdaWindowNumber).height = 200
        saveWindow(frmRealTimePlotWindowNumber).top = 10
        saveWindow(frmRealTimePlotWindowNumber).left = 10
        saveWindow(frmRealTimePlotWindowNumber).width = 800
        saveWindow(frmRealTimePlotWindowNumber).height = 600
        saveWindow(frmLambdaArrayWindowNumber).top = 10
        saveWindow(frmLambdaArrayWindowNumber).left = 10
        saveWindow(frmLambdaArrayWindowNumber).width = 260
        saveWindow(frmLambdaArrayWindowNumber).height = 200
        saveWindow(frm3dLambdaDesiredWindowNumber).top = 0
        saveWindow(frm3dLambdaDesiredWindowNumber).left = 0
        saveWindow(frm3dLambdaDesiredWindowNumber).width = 400
        saveWindow(frm3dLambdaDesiredWindowNumber).height = 400
        saveWindow(frm3dLambdaCorrectionWindowNumber).top = 0
        saveWindow(frm3dLambdaCorrectionWindowNumber).left = 0
        saveWindow(frm3dLambdaCorrectionWindowNumber).width = 400
        saveWindow(frm3dLambdaCorrectionWindowNumber).height = 400
        saveWindow(frmDataAcquisitionChannelWindowNumber).top = 10
        saveWindow(frmDataAcquisitionChannelWindowNumber).left = 10
        saveWindow(frmDataAcquisitionChannelWindowNumber).width = 400
        saveWindow(frmDataAcquisitionChannelWindowNumber).height = 400
        saveWindow(frmBrowserHelpFileWindowNumber).top = 20
        saveWindow(frmBrowserHelpFileWindowNumber).left = 20
        saveWindow(frmBrowserHelpFileWindowNumber).width = 600
        saveWindow(frmBrowserHelpFileWindowNumber).height = 600
        saveWindow(frmBrowserWireDiagramWindowNumber).top = 30
        saveWindow(frmBrowserWireDiagramWindowNumber).left = 30
        saveWindow(frmBrowserWireDiagramWindowNumber).width = 600
        saveWindow(frmBrowserWireDiagramWindowNumber).height = 600
        saveWindow(32).top = 100
        saveWindow(32).left = 100
        saveWindow(32).width = 800
        saveWindow(32).height = 425
        saveWindow(frmDataUserWindowNumber).top = 50
        saveWindow(frmDataUserWindowNumber).left = 50
        saveWindow(frmDataUserWindowNumber).width = 1000
        saveWindow(frmDataUserWindowNumber).height = 85
        saveWindow(frmDataAcquisitionSetupWindowNumber).top = 10
        saveWindow(frmDataAcquisitionSetupWindowNumber).left = 10
        saveWindow(frmDataAcquisitionSetupWindowNumber).width = 600
        saveWindow(frmDataAcquisitionSetupWindowNumber).height = 600
        saveWindow(frmPeakAndHoldWindowNumber).top = 100
        saveWindow(frmPeakAndHoldWindowNumber).left = 100
        saveWindow(frmPeakAndHoldWindowNumber).width = 900
        saveWindow(frmPeakAndHoldWindowNumber).height = 400
        saveWindow(frmBasicWindowNumber).top = 100
        saveWindow(frmBasicWindowNumber).left = 100
        saveWindow(frmBasicWindowNumber).width = 600
        saveWindow(frmBasicWindowNumber).height = 600
        saveWindow(frmTractionControlWindowNumber).top = 10
        saveWindow(frmTractionControlWindowNumber).left = 10
        saveWindow(frmTractionControlWindowNumber).width = 600
        saveWindow(frmTractionControlWindowNumber).height = 600
        saveWindow(frmSecondaryTablesWindowNumber).top = 10
        saveWindow(frmSecondaryTablesWindowNumber).left = 10
        saveWindow(frmSecondaryTablesWindowNumber).width = 200
        saveWindow(frmSecondaryTablesWindowNumber).height = 400
        saveWindow(frmExtraWindowNumber).top = 10
        saveWindow(frmExtraWindowNumber).left = 10
        saveWindow(frmExtraWindowNumber).width = 200
        saveWindow(frmExtraWindowNumber).height = 400

        'PWM windows

        Dim i As Integer
        ' Each PWM window is cascaded 10 pixels down and right of the previous one; for example,
        ' the third (i - frmPwm0WindowNumber = 2) lands at 120, 120. This relies on the PWM window
        ' numbers being contiguous and ascending.
        For i = frmPwm0WindowNumber To frmPwm7WindowNumber
            saveWindow(i).top = 100 + (i - frmPwm0WindowNumber) * 10
            saveWindow(i).left = 100 + (i - frmPwm0WindowNumber) * 10
            saveWindow(i).width = 610
            saveWindow(i).height = 395
        Next

        'Computer A/D A0-A3 windows

        For i = frmCompA0WindowNumber To frmCompA3WindowNumber
            ' Same 10-pixel cascade and 610 by 395 size as the PWM windows, counted from
            ' frmCompA0WindowNumber, so A0 to A3 must have consecutive numbers.
            saveWindow(i).top = 100 + (i - frmCompA0WindowNumber) * 10
            saveWindow(i).left = 100 + (i - frmCompA0WindowNumber) * 10
            saveWindow(i).width = 610
            saveWindow(i).height = 395
        Next

        'User windows 0-7

        For i = frmUser0WindowNumber To frmUser7WindowNumber
            ' User windows 0 to 7 cascade the same way from 100, 100 but are larger (900 by 400).
            saveWindow(i).top = 100 + (i - frmUser0WindowNumber) * 10
            saveWindow(i).left = 100 + (i - frmUser0WindowNumber) * 10
            saveWindow(i).width = 900
            saveWindow(i).height = 400
        Next

        saveWindow(frmNotesWindowNumber).top = 100
        saveWindow(frmNotesWindowNumber).left = 10
        saveWindow(frmNotesWindowNumber).width = 400
        saveWindow(frmNotesWindowNumber).height = 100

        saveWindow(frmStatusWindowNumber).top = 10
        saveWindow(frmStatusWindowNumber).left = 10
        saveWindow(frmStatusWindowNumber).width = 615
        saveWindow(frmStatusWindowNumber).height = 520

        saveWindow(frmEthernetSetupWindowNumber).top = 100
        saveWindow(frmEthernetSetupWindowNumber).left = 100
        saveWindow(frmEthernetSetupWindowNumber).width = 300
        saveWindow(frmEthernetSetupWindowNumber).height = 300

        saveWindow(frmCompMapWindowNumber).top = 100
        saveWindow(frmCompMapWindowNumber).left = 100
        saveWindow(frmCompMapWindowNumber).width = 800
        saveWindow(frmCompMapWindowNumber).height = 350

        saveWindow(12).top = 100
        saveWindow(12).left = 100
        saveWindow(12).width = 800
        saveWindow(12).height = 350

        saveWindow(frmTablesWindowNumber).top = 100
        saveWindow(frmTablesWindowNumber).left = 100
        saveWindow(frmTablesWindowNumber).width = 800
        saveWindow(frmTablesWindowNumber).height = 350

        ' Takes exactly the rectangle of slot 1, reusing track_science_height, so both windows
        ' open in the same place.
        saveWindow(frmDesiredLambdaWindowNumber).top = 110
        saveWindow(frmDesiredLambdaWindowNumber).left = 0
        saveWindow(frmDesiredLambdaWindowNumber).width = screenWidth - 500
        saveWindow(frmDesiredLambdaWindowNumber).height = track_science_height

        ' Every slot from 0 up to frmDigitalNamesWindowNumber is marked closed and Normal. Slots
        ' numbered above that constant keep whatever open flag and state they already had.
        For i = 0 To frmDigitalNamesWindowNumber
            saveWindow(i).open = False
            saveWindow(i).windowState = FormWindowState.Normal
        Next

        ' The five screen-relative slots (3, 1, 16, 10 and 2) are reopened after the loop closed
        ' them, so this must come after the loop.
        saveWindow(3).open = True
        saveWindow(1).open = True
        saveWindow(16).open = True
        saveWindow(10).open = True
        saveWindow(2).open = True

        'graph3d initialization

        zoomAxisFuel = 0.7
        ' All five 3D views (fuel, ignition, lambda correction, desired lambda, generic graph) get
        ' the same axis zoom 0.7 and frame zoom 0.6.
        zoomFrameFuel = 0.6

        zoomAxisIgnition = 0.7
        zoomFrameIgnition = 0.6

        zoomAxisLambdaCorrection = 0.7
        zoomFrameLambdaCorrection = 0.6

        zoomAxisLambdaDesired = 0.7
        zoomFrameLambdaDesired = 0.6

        zoomAxisGraph = 0.7
        zoomFrameGraph = 0.6

        ' The same x, y and z rotation triple is given to every 3D view, so all of them open with
        ' identical orientation.
        xRotationAngleFuel = 4.10152
        yRotationAngleFuel = 0.0
        zRotationAngleFuel = -0.34906554

        xRotationAngleIgnition = 4.10152
        yRotationAngleIgnition = 0.0
        zRotationAngleIgnition = -0.34906554

        xRotationAngleLambdaCorrection = 4.10152
        yRotationAngleLambdaCorrection = 0.0
        zRotationAngleLambdaCorrection = -0.34906554

        xRotationAngleLambdaDesired = 4.10152
        yRotationAngleLambdaDesired = 0.0
        zRotationAngleLambdaDesired = -0.34906554

        xRotationAngleGraph = 4.10152
        yRotationAngleGraph = 0.0
        zRotationAngleGraph = -0.34906554

    End Sub

    '---------------------------------------------------------------------------
    Public Sub ResetSystemColors()

        ' Marker colours are indexed 0 to 3, and each index uses the same colour in the fuel,
        ' ignition and desired-lambda arrays.
        FuelArrayMarkerColor(0) = Color.Aquamarine
        IgnitionArrayMarkerColor(0) = Color.Aquamarine
        DesiredLambdaArrayMarkerColor(0) = Color.Aquamarine

        FuelArrayMarkerColor(1) = Color.Yellow
        IgnitionArrayMarkerColor(1) = Color.Yellow
        DesiredLambdaArrayMarkerColor(1) = Color.Yellow

        FuelArrayMarkerColor(2) = Color.Fuchsia
        IgnitionArrayMarkerColor(2) = Color.Fuchsia
        DesiredLambdaArrayMarkerColor(2) = Color.Fuchsia

        FuelArrayMarkerColor(3) = Color.Lime
        IgnitionArrayMarkerColor(3) = Color.Lime
        DesiredLambdaArrayMarkerColor(3) = Color.Lime

        ' All three tracers share one colour, distinct from the four marker colours above.
        FuelTracerColor = Color.Cyan
        IgnitionTracerColor = Color.Cyan
        DesiredLambdaTracerColor = Color.Cyan

        ' SystemColors.Control follows the current Windows control colour rather than a fixed RGB
        ' value.
        FuelFormsBackGroundColor = SystemColors.Control
        IgnitionFormsBackGroundColor = SystemColors.Control

    End Sub

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToFrequency(ByVal ecuUnits As Short) As Single

        'ecuUnits is the integer read from the board, in hertz times 5

        If ecuUnits < 0 Then
            ' Negative readings are reported as 0 Hz; otherwise the value is divided by 5, so 250
            ' gives 50 Hz.
            EcuUnitsToFrequency = 0
        Else
            EcuUnitsToFrequency = CSng(ecuUnits / 5.0#)
        End If

    End Function

    '---------------------------------------------------------------------------
    Public Function frequencyToEcuUnits(ByVal freq As Single) As Short

        Dim tempShort As Short

        ' Clamping to 0 to 6000 Hz keeps freq * 5 at or below 30000, inside Short.
        If freq > 6000 Then
            freq = 6000
        End If

        If freq < 0 Then
            freq = 0
        End If

        ' CShort rounds halves to even; for example, 12.3 Hz gives 61.5, which is stored as 62.
        tempShort = CShort(freq * 5)

        frequencyToEcuUnits = tempShort

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToVolts(ByVal EcuUnits As Short) As Single

        ' One unit is one millivolt, so 2500 gives 2.5 V. There is no clamp, so negative units
        ' give negative volts.
        EcuUnitsToVolts = CSng(EcuUnits / 1000.0#)

    End Function

    '---------------------------------------------------------------------------
    Public Function VoltsToEcuUnits(ByVal volts As Single, Optional ByVal maxValue As Single = 5.0#) As UShort

        ' The input is clamped to 0 to maxValue before scaling to millivolts; with the default 5
        ' V, the top code is 5000. maxValue must not exceed 65.535 for the result to fit UShort.
        If volts < 0 Then
            VoltsToEcuUnits = 0
        ElseIf volts > (maxValue) Then
            VoltsToEcuUnits = CUShort(maxValue * 1000)
        Else
            VoltsToEcuUnits = CUShort(volts * 1000)
        End If

    End Function

    '---------------------------------------------------------------------------
    Public Function IgnitionAngleToEcuUnits(ByVal angle As Single) As Byte

        Dim tempAngle As Single

        tempAngle = angle

        ' Clamping to -20 to 100 degrees, then encoding as angle * 2 + 40, maps -20 to 0 and 100
        ' to 240, giving half-degree steps within a byte.
        If tempAngle < -20 Then
            tempAngle = -20
        End If

        If tempAngle > 100 Then
            tempAngle = CShort(100.0#)
        End If

        ' The Byte conversion rounds halves to even; for example, 10.25 degrees gives 60.5, which
        ' is stored as 60.
        IgnitionAngleToEcuUnits = CType(((tempAngle * 2) + 40), Byte)

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToIgnitionAngle(ByVal angle As Byte) As Single
        ' Inverse of IgnitionAngleToEcuUnits. The subtraction happens in Double, so codes below 40
        ' give negative angles instead of wrapping; for example, 0 gives -20 and 60 gives 10.
        EcuUnitsToIgnitionAngle = CSng((angle - 40.0#) / 2)
    End Function

    '---------------------------------------------------------------------------
    Public Function FuelTimeToEcuUnits(ByVal openTime As Single) As Byte

        'fuel injector open time in milli seconds
        Dim tempOpenTime As Single

        ' Full scale in milliseconds is (openTimeRangeType + 1) * 4. For example, range type 1
        ' gives 8 ms, and the smallest representable time is 8 / 256 = 0.03125 ms.
        tempOpenTime = ((engineData.openTimeRangeType + 1) * 4)

        Dim minValue As Single

        minValue = (tempOpenTime / 256)

        If openTime > tempOpenTime Then
            openTime = tempOpenTime
        End If

        If openTime < minValue Then
            openTime = minValue
        End If

        ' Byte n stands for (n + 1) / 256 of full scale, hence the -1. With 8 ms full scale, 8 ms
        ' gives 255, 4 ms gives 127 and 0.03125 ms gives 0. Clamping to minValue keeps the result
        ' from going negative.
        FuelTimeToEcuUnits = CByte((openTime / CSng(tempOpenTime)) * 256 - 1)

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToFuelTime(ByVal openTime As Byte) As Single

        'fuel injector open time in milli seconds
        Dim tempOpenTime As Single

        tempOpenTime = ((engineData.openTimeRangeType + 1) * 4)

        ' Inverse of FuelTimeToEcuUnits, using the same full scale, so both calls must see the
        ' same openTimeRangeType; for example, 127 with 8 ms full scale gives 128 / 256 * 8 = 4
        ' ms.
        EcuUnitsToFuelTime = CSng(CInt(openTime + 1) / 256 * tempOpenTime)

    End Function

    '---------------------------------------------------------------------------
    Public Function AngleToEcuUnits(ByVal angle As Single) As Short

        ' Clamping to ±3000 keeps the tenths encoding within ±30000, inside Short; for example,
        ' 12.34 gives 123.
        If angle > 3000 Then
            angle = 3000
        End If

        If angle < -3000 Then
            angle = -3000
        End If

        AngleToEcuUnits = CShort(angle * 10)

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToAngle(ByVal angle As Short) As Single
        ' Divides by 10 to undo the tenths scaling, so 123 gives 12.3.
        EcuUnitsToAngle = CSng((angle / 10))
    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToTime(ByVal time As UShort) As Single
        ' One unit is 1/100, so 60000 gives 600.
        EcuUnitsToTime = CSng(time / 100)
    End Function

    '---------------------------------------------------------------------------
    Public Function TimeToEcuUnits(ByVal time As Single) As UShort

        ' The 600 upper limit makes the largest code 60000, below the UShort maximum of 65535;
        ' negative times become 0.
        If time > 600 Then
            time = 600
        End If

        If time < 0 Then
            time = 0
        End If

        TimeToEcuUnits = CUShort(time * 100)

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToCurrent(ByVal current As UShort) As Single
        ' One unit is 1/10, so 60000 gives 6000.
        EcuUnitsToCurrent = CSng(current / 10)
    End Function

    '---------------------------------------------------------------------------
    Public Function CurrentToEcuUnits(ByVal current As Single) As UShort

        ' Clamping to 0 to 6000 keeps current * 10 at or below 60000, inside UShort.
        If current > 6000 Then
            current = 6000
        End If

        If current < 0 Then
            current = 0
        End If

        CurrentToEcuUnits = CUShort(current * 10)
    End Function

    '---------------------------------------------------------------------------
    Public Function PressureToEcuUnits(ByVal pressure As Single) As Short

        Dim tempInt16 As Short

        ' pressure in units of kPa times 100 == units of pascals
        If pressure > 327 Then
            ' The ±327 limit keeps pressure * 100 within ±32700, so the Integer from CInt fits the
            ' Short it is assigned to.
            pressure = 327
        End If

        If pressure < -327 Then
            pressure = -327
        End If

        tempInt16 = CInt(pressure * 100)

        PressureToEcuUnits = tempInt16

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToPressure(ByVal pressure As Short) As Single
        ' Divides by 100, so 10130 gives 101.3 kPa.
        EcuUnitsToPressure = CSng(pressure / 100)
    End Function

    '---------------------------------------------------------------------------
    Public Function PercentToEcuUnits(ByVal percent As Single) As UShort

        'percent in units of percent times 10
        If percent > 6000 Then
            ' 6000 * 10 = 60000 keeps the result inside UShort. Negative values are clamped to 0
            ' below.
            percent = 6000
        End If

        If percent < 0 Then
            percent = 0
        End If

        ' Values are rounded to tenths of a percent; for example, 12.34 gives 123.
        PercentToEcuUnits = CUShort(percent * 10)

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToPercent(ByVal percent As UShort) As Single
        ' Divides by 10, so 123 gives 12.3 percent.
        EcuUnitsToPercent = CSng(percent / 10)
    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToLambda(ByVal lambda As Short, Optional ByVal scaleFlag As Boolean = False) As Single

        ' lambda is scaled to units of 0.001
        EcuUnitsToLambda = CSng(lambda / 1000.0#)

        ' Scaling applies only when scaleFlag is set and lambdaDisplayType is 1. The lambda is
        ' then multiplied by the stoich ratio of the active table set, as stored / 100; for
        ' example, raw 1000 with a stored ratio of 1470 gives 1.0 * 14.7 = 14.7. Otherwise the
        ' plain lambda is returned.
        If scaleFlag = True Then
            If engineData.lambdaDisplayType = 1 Then
                If usingSecondaryTablesFlag Then
                    EcuUnitsToLambda = EcuUnitsToLambda * engineData.lambdaSecondaryStochRatio / 100
                Else
                    EcuUnitsToLambda = EcuUnitsToLambda * engineData.lambdaPrimaryStochRatio / 100
                End If
            End If
        End If

    End Function

    '---------------------------------------------------------------------------
    Public Function LambdaToEcuUnits(ByVal lambda As Single, Optional ByVal scaleFlag As Boolean = False) As Short

        ' lambda is scaled to units of 0.001

        If scaleFlag = True Then
            ' Reverses the display scaling first, using the same table-set choice as
            ' EcuUnitsToLambda, so the clamp below applies to the unscaled lambda; for example,
            ' 14.7 with a stored ratio of 1470 gives 1.0 and then 1000.
            If engineData.lambdaDisplayType = 1 Then
                If usingSecondaryTablesFlag Then
                    lambda = CSng(lambda / (engineData.lambdaSecondaryStochRatio / 100.0#))
                Else
                    lambda = CSng(lambda / (engineData.lambdaPrimaryStochRatio / 100.0#))
                End If
            End If
        End If

        ' Clamping to 0 to 30 keeps lambda * 1000 at or below 30000, inside Short.
        If lambda > 30 Then
            lambda = 30
        End If

        If lambda < 0 Then
            lambda = 0
        End If

        LambdaToEcuUnits = CShort(lambda * 1000)

    End Function


    '---------------------------------------------------------------------------
    Public Function EcuUnitsToLambdaByte(ByVal lambda As Short) As Single

        ' lambda is scaled to units of 0.01
        EcuUnitsToLambdaByte = CSng(lambda / 100.0#)

        ' Unlike EcuUnitsToLambda, this variant has no scaleFlag: it scales whenever
        ' lambdaDisplayType is 1. Units are hundredths, so 100 gives 1.00 before any ratio is
        ' applied.
        If engineData.lambdaDisplayType = 1 Then
            If usingSecondaryTablesFlag Then
                EcuUnitsToLambdaByte = EcuUnitsToLambdaByte * engineData.lambdaSecondaryStochRatio / 100
            Else
                EcuUnitsToLambdaByte = EcuUnitsToLambdaByte * engineData.lambdaPrimaryStochRatio / 100
            End If
        End If

    End Function

    '---------------------------------------------------------------------------
    Public Function LambdaByteToEcuUnits(ByVal lambda As Single) As Short

        ' lambda is scaled to units of 0.01

        If engineData.lambdaDisplayType = 1 Then
            ' The same ratio division as LambdaToEcuUnits, applied unconditionally when
            ' lambdaDisplayType is 1, to mirror EcuUnitsToLambdaByte.
            If usingSecondaryTablesFlag Then
                lambda = CSng(lambda / (engineData.lambdaSecondaryStochRatio / 100.0#))
            Else
                lambda = CSng(lambda / (engineData.lambdaPrimaryStochRatio / 100.0#))
            End If
        End If

        ' Clamping to 0 to 2.5 limits the code to 0 to 250, so it stays within byte range even
        ' though the return type is Short.
        If lambda > 2.5 Then
            lambda = 2.5
        End If

        If lambda < 0 Then
            lambda = 0
        End If

        LambdaByteToEcuUnits = CShort(lambda * 100)

    End Function

    '---------------------------------------------------------------------------
    Public Function PwmToEcuUnits(ByVal pwm As Single) As Byte

        ' The duty cycle is clamped to 0 to 100 percent and stored in half-percent steps (0 to
        ' 200). CByte rounds halves to even; for example, 37.25 gives 74.5, which is stored as 74.
        If pwm > 100 Then
            pwm = 100
        End If

        If pwm < 0 Then
            pwm = 0
        End If

        PwmToEcuUnits = CByte(pwm * 2)

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToPwm(ByVal pwm As Byte) As Single
        ' Halves the byte, so 74 gives 37.0 percent.
        EcuUnitsToPwm = CSng(pwm / 2.0#)
    End Function

    '---------------------------------------------------------------------------
    Public Function TemperatureToEcuUnits(ByVal temp As Single) As Short

        Dim tempInt16 As Short

        'temperature in units of degrees celcius times 10 == units of 1/10 degree C

        If temp > 3200 Then
            temp = 3200
        End If

        If temp < -3200 Then
            temp = -3200
        End If

        ' The ±3200 clamp keeps the tenths value within ±32000, inside Short. CShort rounds halves
        ' to even; for example, 21.55 gives 215.5, which is stored as 216.
        tempInt16 = CShort(temp * 10)

        TemperatureToEcuUnits = tempInt16

    End Function

    '---------------------------------------------------------------------------
    Public Function EcuUnitsToTemperature(ByVal temp As Short) As Single

        ' Divides by 10, so 216 gives 21.6 degrees and negative codes give negative temperatures.
        EcuUnitsToTemperature = CSng(temp / 10)

    End Function

End Module
