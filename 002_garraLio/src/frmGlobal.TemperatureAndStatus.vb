' Builds the thermistor calibration for a temperature channel and derives engine layout and status
' text from the shared engineData and realTimeData structures. pickThermistorResistance writes
' three calibration resistances for a channel; ComputeTemperatureArray must run after it, because
' it reads those values back, fits a Steinhart-Hart curve through them using the 3 x 3 determinant
' and inverse routines, and fills the shared 256-entry temperatureArray.
' computeNumberOfCoilsAndInjectors sets the reference frame and output count, then clears unused
' cylinderTooth entries and pushes the setup block if anything changed. The two status functions
' turn realTimeData bit flags into multi-line display text.
Imports System.IO


Partial Module frmGlobal


#Region "global variable declarations"



#End Region


#Region "temperature compensation"

    ''' <summary>
    ''' Stores three calibration resistances for channelIndex in engineData.tempSensorResistance, in
    ''' ECU units. ComputeTemperatureArray treats entry 0 as the resistance at 0 °C, entry 1 at 20
    ''' °C and entry 2 at 80 °C. Several types share the same triple; types 7, 8 and 9 are
    ''' identical.
    ''' </summary>
    Public Sub pickThermistorResistance(ByVal sensorType As Byte, ByVal channelIndex As Byte)
        Select Case sensorType
            Case 0
                engineData.tempSensorResistance(channelIndex, 0) = 9256
                engineData.tempSensorResistance(channelIndex, 1) = 3457
                engineData.tempSensorResistance(channelIndex, 2) = 329
            ' Type 1 has no statements and Select Case does not fall through, so the channel keeps
            ' whatever resistances it already held.
            Case 1
            Case 2
                engineData.tempSensorResistance(channelIndex, 0) = 9256

                engineData.tempSensorResistance(channelIndex, 1) = 3457

                engineData.tempSensorResistance(channelIndex, 2) = 329

            Case 3
                engineData.tempSensorResistance(channelIndex, 0) = 9516

                engineData.tempSensorResistance(channelIndex, 1) = 3555

                engineData.tempSensorResistance(channelIndex, 2) = 338


            Case 4
                engineData.tempSensorResistance(channelIndex, 0) = 9750

                engineData.tempSensorResistance(channelIndex, 1) = 3747
                engineData.tempSensorResistance(channelIndex, 2) = 377


            Case 5
                engineData.tempSensorResistance(channelIndex, 0) = 6310

                engineData.tempSensorResistance(channelIndex, 1) = 2469
                engineData.tempSensorResistance(channelIndex, 2) = 254

            Case 6
                engineData.tempSensorResistance(channelIndex, 0) = 6200

                engineData.tempSensorResistance(channelIndex, 1) = 2500

                engineData.tempSensorResistance(channelIndex, 2) = 270

            Case 7
                engineData.tempSensorResistance(channelIndex, 0) = 5896

                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323

            Case 8
                engineData.tempSensorResistance(channelIndex, 0) = 5896

                engineData.tempSensorResistance(channelIndex, 1) = 2500

                engineData.tempSensorResistance(channelIndex, 2) = 323

            Case 9
                engineData.tempSensorResistance(channelIndex, 0) = 5896

                engineData.tempSensorResistance(channelIndex, 1) = 2500

                engineData.tempSensorResistance(channelIndex, 2) = 323


            Case 10

                engineData.tempSensorResistance(channelIndex, 0) = 6552

                engineData.tempSensorResistance(channelIndex, 1) = 2587

                engineData.tempSensorResistance(channelIndex, 2) = 281


            ' An unknown sensor type only shows a message; the channel's existing resistances stay
            ' in place.
            Case Else

                MsgBox("error: pickThermistorArray")

        End Select
    End Sub


    ''' <summary>
    ''' Decodes the ECU's 16-bit resistance encoding: one unit per ohm up to 15000, two ohms per
    ''' unit above that. For example, 16000 decodes to 15000 + 1000 * 2 = 17000 ohms, and the
    ''' largest value, 65535, decodes to 116070 ohms. The guard keeps the unsigned subtraction from
    ''' going below zero.
    ''' </summary>
    Public Function EcuUnitsToTempResistance(ByVal data As UInt16) As Single

        If (data > 15000) Then

            EcuUnitsToTempResistance = 15000 + (data - 15000) * 2

        Else
            EcuUnitsToTempResistance = data
        End If

    End Function

    ''' <summary>
    ''' Inverse of EcuUnitsToTempResistance: 17000 ohms encodes to 15000 + 2000 / 2 = 16000. The
    ''' Single result is rounded into UInt16, so above 15000 odd ohm values lose their last ohm, and
    ''' inputs above 116070 or below zero do not fit the type.
    ''' </summary>
    Public Function TempResistanceToEcuUnits(ByVal value As Single) As UInt16

        If (value > 15000) Then
            ' high resolution up to 15000, but not linear past 15000
            TempResistanceToEcuUnits = 15000 + (value - 15000) / 2

        Else
            TempResistanceToEcuUnits = value
        End If

    End Function

    ''' <summary>
    ''' Returns True and fills the shared temperatureArray, indexed by the 8-bit ADC count 0 to 255,
    ''' with temperatures in tenths of the °F-style scale computed below. The calibration
    ''' resistances must already be set for channelIndex by pickThermistorResistance.
    ''' </summary>
    Public Function ComputeTemperatureArray(ByVal sensorType As Byte, ByVal channelIndex As Byte) As Boolean
        Dim adcArray(255) As Single
        Dim i As Integer

        Dim temperatureArray_F(2) As Single

        Dim adcVoltage As Single
        Dim thermistorReference_Ohms As Single

        Dim thermistorArray_I_X_Y(2, 2) As Single
        Dim thermistorArray_X_Y(2, 2) As Single
        Dim i_Thermistor(2) As Single
        Dim abcThermistor(2) As Single

        Dim kelvinOffset As Single = 273.15

        Dim adcVoltageEquivalent_Ohms As Single

        ComputeTemperatureArray = True
        Try

            ' The three decoded calibration resistances in ohms, at 0, 20 and 80 °C in that order.
            temperatureArray_F(0) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 0))
            temperatureArray_F(1) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 1))
            temperatureArray_F(2) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 2))

            ' Sensor type 0 skips the curve fit and gets the flat table in the Else branch.
            If sensorType <> 0 Then

                i_Thermistor(0) = 1 / (0 + kelvinOffset) ' 0 degrees C, 32*F
                i_Thermistor(1) = 1 / (20 + kelvinOffset) ' 20 degrees C
                i_Thermistor(2) = 1 / (80 + kelvinOffset) ' 80 degrees C

                ' Each matrix row is [1, ln R, (ln R)^3] for one calibration point. Multiplying it
                ' by [A, B, C] must give 1/T in kelvin at that point.
                thermistorArray_I_X_Y(0, 0) = 1
                thermistorArray_I_X_Y(1, 0) = 1
                thermistorArray_I_X_Y(2, 0) = 1

                thermistorArray_I_X_Y(0, 1) = Math.Log(temperatureArray_F(0))
                thermistorArray_I_X_Y(1, 1) = Math.Log(temperatureArray_F(1))
                thermistorArray_I_X_Y(2, 1) = Math.Log(temperatureArray_F(2))

                thermistorArray_I_X_Y(0, 2) = (Math.Log(temperatureArray_F(0))) ^ 3
                thermistorArray_I_X_Y(1, 2) = (Math.Log(temperatureArray_F(1))) ^ 3
                thermistorArray_I_X_Y(2, 2) = (Math.Log(temperatureArray_F(2))) ^ 3

                ' computeInverse leaves thermistorArray_X_Y at all zeros when the determinant is
                ' zero, for example when two calibration resistances are equal.
                computeInverse(thermistorArray_I_X_Y, thermistorArray_X_Y)

                ' [A, B, C] = inverse * [1/T0, 1/T1, 1/T2]. Each coefficient is one row of the
                ' inverse multiplied by the vector of inverse absolute temperatures.
                abcThermistor(0) = (i_Thermistor(0) * thermistorArray_X_Y(0, 0)) + (i_Thermistor(1) * thermistorArray_X_Y(0, 1)) + (i_Thermistor(2) * thermistorArray_X_Y(0, 2))
                abcThermistor(1) = (i_Thermistor(0) * thermistorArray_X_Y(1, 0)) + (i_Thermistor(1) * thermistorArray_X_Y(1, 1)) + (i_Thermistor(2) * thermistorArray_X_Y(1, 2))
                abcThermistor(2) = (i_Thermistor(0) * thermistorArray_X_Y(2, 0)) + (i_Thermistor(1) * thermistorArray_X_Y(2, 1)) + (i_Thermistor(2) * thermistorArray_X_Y(2, 2))


                adcVoltage = 5 ' volts
                ' The table assumes the thermistor sits below a pull-up of this value on a 5 V
                ' supply. Sensors whose 20 °C resistance is at least 15000 ohms use the 20 kΩ
                ' pull-up, and all others use 2100 Ω.
                If (temperatureArray_F(1) >= 15000) Then
                    thermistorReference_Ohms = 20000 ' ohms


                    ' if we don't do this the curve maps to a high temp at 5V (high resolution)
                Else
                    thermistorReference_Ohms = 2100 ' ohms

                End If

                ' Counts 0 and 255 are skipped because 0 V would give ln(0) and 5 V would divide
                ' by zero; lines after the loop fill those two ends.
                For i = 1 To 254

                    adcArray(i) = (i * adcVoltage) / 255  ' volts

                    If (adcVoltage - adcArray(i) <> 0) Then
                        ' Voltage-divider solution for the thermistor resistance. At count 128, V
                        ' = 128 * 5 / 255 ≈ 2.510 V, so with the 2100 Ω pull-up R ≈ 2.510 * 2100 /
                        ' 2.490 ≈ 2117 Ω.
                        adcVoltageEquivalent_Ohms = (adcArray(i) * thermistorReference_Ohms) / (adcVoltage - adcArray(i))
                    Else
                        adcVoltageEquivalent_Ohms = 0
                    End If

                    ' Steinhart-Hart: T(K) = 1 / (A + B ln R + C (ln R)^3), then converted to °C
                    ' by subtracting 273.15.
                    temperatureArray(i) = 1 / (abcThermistor(0) + abcThermistor(1) * (Math.Log(adcVoltageEquivalent_Ohms)) + abcThermistor(2) * (Math.Log(adcVoltageEquivalent_Ohms)) ^ 3) - kelvinOffset
                    ' Converts to °F with a 32.2 offset and multiplies by 10. For example, 20 °C
                    ' becomes (36 + 32.2) * 10 = 682.
                    temperatureArray(i) = ((temperatureArray(i) * 9 / 5) + 32.2) * 10

                Next i

                ' The two end counts copy their neighbours so the table has no gaps.
                temperatureArray(0) = temperatureArray(1)
                temperatureArray(255) = temperatureArray(254)

            Else
                ' Every ADC count maps to the same value of 680 in the table's tenths scale.
                For i = 0 To 255
                    temperatureArray(i) = 680
                Next


            End If

        Catch
            ' Any exception inside the Try, such as a channelIndex outside tempSensorResistance,
            ' returns False and shows an error box. temperatureArray may already be partly
            ' overwritten at that point.
            ComputeTemperatureArray = False
            frmMain.myMsgBox("An error occured while calibrating your temperature sensor. Please checnk you values and try again!", myMsgBoxType.Critical)
        End Try
    End Function
#End Region


#Region "math Routines"
    ' compute determinate of 3 x 3 matrix
    Public Function computeDeterminate(ByVal x(,) As Single) As Single

        ' Cofactor expansion down the first column. Any array that is not 3 x 3 skips the
        ' assignment and returns the default of 0.
        If UBound(x, 1) = 2 And UBound(x, 2) = 2 Then
            computeDeterminate = x(0, 0) * (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) - x(1, 0) * (x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2)) + x(2, 0) * (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2))
        End If

    End Function

    ' only works with 3 x 3 for temp comp
    Public Sub computeInverse(ByVal x(,) As Single, ByRef y(,) As Single)

        ' Computes the inverse as the adjugate divided by the determinant. The caller must pass y
        ' already dimensioned (2, 2), because entries are written into it directly.
        Dim det As Single

        det = computeDeterminate(x)

        ' With a zero determinant y is left untouched, and the caller is not told.
        If det <> 0 Then
            y(0, 0) = (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) / det
            y(0, 1) = -(x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2)) / det
            y(0, 2) = (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2)) / det
            y(1, 0) = -(x(2, 2) * x(1, 0) - x(2, 0) * x(1, 2)) / det
            y(1, 1) = (x(2, 2) * x(0, 0) - x(2, 0) * x(0, 2)) / det
            y(1, 2) = -(x(1, 2) * x(0, 0) - x(1, 0) * x(0, 2)) / det
            y(2, 0) = (x(2, 1) * x(1, 0) - x(2, 0) * x(1, 1)) / det
            y(2, 1) = -(x(2, 1) * x(0, 0) - x(2, 0) * x(0, 1)) / det
            y(2, 2) = (x(1, 1) * x(0, 0) - x(1, 0) * x(0, 1)) / det

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Relies on FileInfo.Exists, which is False for directories and for paths that cannot be
    ''' accessed. An empty or malformed path makes the FileInfo constructor throw.
    ''' </summary>
    Public Function FileExists(ByVal FileFullPath As String) As Boolean
        Dim TFile As New FileInfo(FileFullPath)
        FileExists = TFile.Exists

    End Function

    ''' <summary>
    ''' Replaces every character that is not a letter, digit, punctuation, symbol or whitespace with
    ''' a space, keeping the same length. The result is then padded with spaces to at least 64
    ''' characters; longer input is not truncated.
    ''' </summary>
    Public Function ConvertToDisplayableString(ByVal inStr As String) As String
        Dim Result As String = ""
        Dim [cChar] As Char = Nothing
        ' Len of Nothing is 0, so a null input skips the loop and returns 64 spaces.
        For x = 0 To ((Len(inStr)) - 1)
            [cChar] = Mid(inStr, x + 1, 1)
            If Char.IsLetterOrDigit([cChar]) Or Char.IsPunctuation([cChar]) Or Char.IsSymbol([cChar]) Or Char.IsWhiteSpace([cChar]) Then
                Result = Result & [cChar]
            Else
                Result = Result & " "
            End If
        Next

        ' Pad with All Spaces to make 64 Characters
        If Len(Result) < 64 Then Result = Result & Space(64 - Len(Result))
        ' Mid takes a one-character string, which is implicitly converted to the single Char.
        Return Result
    End Function


    ''' <summary>
    ''' Derives engineData.referenceFrame and the shared numberOfCoilsAndInjectors from sync sensor,
    ''' injection, engine and cylinder types. It then zeroes cylinderTooth entries beyond the output
    ''' count and sends the setup to the ECU only when something changed.
    ''' </summary>
    Public Sub computeNumberOfCoilsAndInjectors()

        Dim iTemp As Integer
        Dim referenceFrame As Byte = 0
        Dim haveSetup As Boolean

        If engineData.syncSensorType = 0 Then
            referenceFrame = 1        'Revolution
        Else
            referenceFrame = 2        'Cycle
        End If

        ' Random-sequential injection forces the cycle frame whatever the sync sensor type.
        If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then referenceFrame = 2

        Select Case referenceFrame
            Case 0
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
            Case 1
                engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION
            Case 2
                engineData.referenceFrame = REFERENCE_FRAME_CYCLE
            Case Else
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
        End Select


        ' Reset first so a cylinder type not matched below leaves the count at 0.
        numberOfCoilsAndInjectors = 0
        If engineData.engineType = 0 Then

            ' For engineType 0 in the revolution frame, outputs pair up: 4, 6 and 8 cylinders give
            ' half their count. Both 1 and 2 cylinders give 1, while 3 and 5 cylinders give 0.
            If referenceFrame = 1 Then                    '4 Stroke

                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then numberOfCoilsAndInjectors = 1        'Single fires every rev
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsAndInjectors = 1        '2cyl might be wasted spark or single cyl rev
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsAndInjectors = 0
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsAndInjectors = 2        '4cylWasted Spark
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsAndInjectors = 0  '5cyl cant be wasted spark
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsAndInjectors = 3        '6cyl wasted Spark
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsAndInjectors = 4        '8cyl wasted Spark
            End If

            If referenceFrame = 2 Then                    '4 Stroke
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    numberOfCoilsAndInjectors = 1        'One cylinder Only
                    ' A single cylinder in the cycle frame needs two outputs for semi-sequential
                    ' injection or wasted spark.
                    If engineData.injectionType = FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL Or engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then numberOfCoilsAndInjectors = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsAndInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsAndInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsAndInjectors = 4
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsAndInjectors = 5
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsAndInjectors = 6
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsAndInjectors = 8
            End If
        Else
            ' For any other engineType, the count equals the cylinder count in both frames.
            If referenceFrame = 1 Then                    '2 Stroke
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then numberOfCoilsAndInjectors = 1        'Singles fires every rev
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsAndInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsAndInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsAndInjectors = 4
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsAndInjectors = 5
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsAndInjectors = 6
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsAndInjectors = 8
            End If
            If referenceFrame = 2 Then                    '2 Stroke
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then numberOfCoilsAndInjectors = 1        'Singles fires every Cycle
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then numberOfCoilsAndInjectors = 2
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then numberOfCoilsAndInjectors = 3
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then numberOfCoilsAndInjectors = 4
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then numberOfCoilsAndInjectors = 5
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then numberOfCoilsAndInjectors = 6
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then numberOfCoilsAndInjectors = 8
            End If
        End If
        ' Only reports, in debug output, a frame that is neither cycle nor revolution; nothing is
        ' changed.
        Select Case engineData.referenceFrame
            Case REFERENCE_FRAME_CYCLE
            Case REFERENCE_FRAME_REVOLUTION
            Case Else
                Debug.Print("Error Frame")
        End Select

        haveSetup = False
        ' Clears tooth assignments for outputs that no longer exist. A count of 4 clears indices 4
        ' to 7, and a count of 0 clears all eight.
        For iTemp = numberOfCoilsAndInjectors To 7
            If engineData.cylinderTooth(iTemp) <> 0 Then
                engineData.cylinderTooth(iTemp) = 0
                haveSetup = True
            End If
        Next

        ' Writes the setup block only if an entry was actually cleared. The setup tabs are rebuilt
        ' only while that form is shown, so it reflects the zeroed teeth.
        If haveSetup Then
            frmEthernet.WriteSetupBlock()
            If frmSetup.Visible Then frmSetup.InitTabs()
        End If

    End Sub


    ''' <summary>
    ''' Builds the fuel status text. Bit 32 of systemStatus1 takes priority over everything, then a
    ''' zero fuelDisable gives an OK or mode line, and otherwise each set cut bit adds a line.
    ''' </summary>
    Public Function computeFuelStatusString() As String

        Dim S As String = ""

        If (realTimeData.systemStatus1 And 32) <> 0 Then
            S = "Fuel: Min Open Time"
        ElseIf realTimeData.fuelDisable = 0 Then
            S = "Fuel Status: OK"
            If (realTimeData.stagedFlag > 0) Then
                S = "Fuel: Staged"
            End If
            ' Checked after the staged flag, so "Every Other Rev" replaces "Staged" when both
            ' apply.
            If (realTimeData.systemStatus2 And 1) <> 0 Then
                S = "Fuel: Every Other Rev"
            End If
        Else
            ' Reasons appear in this fixed order, each on a new line. For example, fuelDisable =
            ' &H3 gives the header, then "Primary Rev Limit" and "Secondary Rev Limit", each with
            ' a trailing space. Bits above &H2000 leave only the header.
            S = "Fuel Cut because:"
            If (realTimeData.fuelDisable And &H20) <> 0 Then S = S & vbCrLf & "Min Open Time"
            If (realTimeData.fuelDisable And &H1) <> 0 Then S = S & vbCrLf & "Primary Rev Limit "
            If (realTimeData.fuelDisable And &H2) <> 0 Then S = S & vbCrLf & "Secondary Rev Limit "
            If (realTimeData.fuelDisable And &H4) <> 0 Then S = S & vbCrLf & "Digital Input"
            If (realTimeData.fuelDisable And &H8) <> 0 Then S = S & vbCrLf & "Decel"
            If (realTimeData.fuelDisable And &H10) <> 0 Then S = S & vbCrLf & "Fuel Disabled"
            If (realTimeData.fuelDisable And &H40) <> 0 Then S = S & vbCrLf & "Stop Engine"
            If (realTimeData.fuelDisable And &H80) <> 0 Then S = S & vbCrLf & "Flood Clear"
            If (realTimeData.fuelDisable And &H100) <> 0 Then S = S & vbCrLf & "Boost Rev Limit"
            If (realTimeData.fuelDisable And &H200) <> 0 Then S = S & vbCrLf & "Analog #1 Cut"
            If (realTimeData.fuelDisable And &H400) <> 0 Then S = S & vbCrLf & "Analog #2 Cut"
            If (realTimeData.fuelDisable And &H800) <> 0 Then S = S & vbCrLf & "Analog #3 Cut"
            If (realTimeData.fuelDisable And &H1000) <> 0 Then S = S & vbCrLf & "Analog #4 Cut"
            If (realTimeData.fuelDisable And &H2000) <> 0 Then S = S & vbCrLf & "Model Specific Cut"

        End If
        Return S
    End Function

    ''' <summary>
    ''' Builds the ignition status text. Ignition counts as enabled only when both ignitionDisable
    ''' and p2CoilStatus are zero, and then soft rev limit flags take priority over the clipping
    ''' messages.
    ''' </summary>
    Public Function computeIgnitionStatusString() As String

        Dim s As String = ""

        If realTimeData.ignitionDisable = 0 And realTimeData.p2CoilStatus = 0 Then       ' ignition isn't disabled
            If realTimeData.primarySoftRevLimitFlag > 0 Or realTimeData.secondarySoftRevLimitFlag > 0 Then
                s = "Ignition Advance 0 because:"
                If realTimeData.primarySoftRevLimitFlag > 0 Then
                    s = s & vbCrLf & "Primary Soft Rev Limit"
                End If
                If realTimeData.secondarySoftRevLimitFlag > 0 Then
                    s = s & vbCrLf & "Secondary Soft Rev Limit"
                End If
            Else        'NOt soft rev limit
                s = "Ignition Status: OK"
                ' Later checks overwrite earlier ones, so "Less Than Min" wins over "Greater Than
                ' Max", which wins over the charge-time message.
                If (realTimeData.p2SystemStatus And 32) = 32 Then s = "Ignition Charge Time: Clipped"
                If (realTimeData.systemStatus1 And 64) <> 0 Then s = "Ignition Angle Clipped: Greater Than Max"
                If (realTimeData.systemStatus1 And 128) <> 0 Then s = "Ignition Angle Clipped: Less Than Min"
            End If
        Else
            s = "Ignition Cut because:"
            ' Coil overcurrent comes from p2CoilStatus, not ignitionDisable. Bits &H8, &H20 and
            ' &H80 of ignitionDisable add no line here.
            If (realTimeData.p2CoilStatus > 0) Then s = s & vbCrLf & "OverCurrent"
            If (realTimeData.ignitionDisable And &H1) <> 0 Then s = s & vbCrLf & "Primary Rev Limit"
            If (realTimeData.ignitionDisable And &H2) <> 0 Then s = s & vbCrLf & "Secondary Rev Limit"
            If (realTimeData.ignitionDisable And &H4) <> 0 Then s = s & vbCrLf & "Digital Input"
            If (realTimeData.ignitionDisable And &H10) <> 0 Then s = s & vbCrLf & "Ignition Disabled"
            If (realTimeData.ignitionDisable And &H40) <> 0 Then s = s & vbCrLf & "Stop Engine"
            If (realTimeData.ignitionDisable And &H100) <> 0 Then s = s & vbCrLf & "Boost Rev Limit"
            If (realTimeData.ignitionDisable And &H200) <> 0 Then s = s & vbCrLf & "Analog #1 Cut"
            If (realTimeData.ignitionDisable And &H400) <> 0 Then s = s & vbCrLf & "Analog #2 Cut"
            If (realTimeData.ignitionDisable And &H800) <> 0 Then s = s & vbCrLf & "Analog #3 Cut"
            If (realTimeData.ignitionDisable And &H1000) <> 0 Then s = s & vbCrLf & "Analog #4 Cut"
            If (realTimeData.ignitionDisable And &H2000) <> 0 Then s = s & vbCrLf & "Model Specific Cut"
        End If
        Return s
    End Function

End Module
