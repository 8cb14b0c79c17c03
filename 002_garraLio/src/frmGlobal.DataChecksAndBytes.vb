' Range-checks the settings held in engineData and repairs them, and converts between ECU values
' and bytes, volts, strings and labels. CheckForBadData resets each out-of-range selector to a
' default and collects a message for each repair. If anything was repaired, it shows the list and
' resends the data to the ECU. It then rebuilds the load and RPM axis labels from arrayData.
' mapFuelCompInit and createLoadControlDefaults fill tables with default breakpoints. The byte
' helpers split 16-bit values and pack singles and strings for transfer.
Imports System.IO

Partial Module frmGlobal

    ''' <summary>
    ''' Each selector is an index into a lookup array, so it is valid only between that array's
    ''' LBound and UBound. A bad value becomes 0 and its name is added to ErrCounter, one line per
    ''' repair. All checks run before the single resend at the end, so the ECU receives every
    ''' correction in one pass.
    ''' </summary>
    Public Sub CheckForBadData()
        Dim ErrCounter As String = ""
        Dim i, j, k, l, m, n, o, p, q As Integer

        If engineData.triggerWheelType > UBound(triggerWheelTypeArray) Or engineData.triggerWheelType < LBound(triggerWheelTypeArray) Then
            engineData.triggerWheelType = 0
            ErrCounter = ErrCounter & "Trigger Wheel" & vbCrLf
        End If

        If engineData.triggerSensorType > UBound(triggerSensorTypeArray) Or engineData.triggerSensorType < LBound(triggerSensorTypeArray) Then
            engineData.triggerSensorType = 0
            ErrCounter = ErrCounter & "Trigger Sensor" & vbCrLf
        End If

        If engineData.syncSensorType > UBound(syncSensorTypeArray) Or engineData.syncSensorType < LBound(syncSensorTypeArray) Then
            engineData.syncSensorType = 0
            ErrCounter = ErrCounter & "Sync Sensor" & vbCrLf
        End If

        If engineData.syncPulsesType > UBound(syncPulsesArray) Or engineData.syncPulsesType < LBound(syncPulsesArray) Then
            engineData.syncPulsesType = 0
            ErrCounter = ErrCounter & "Sync Pulses" & vbCrLf
        End If

        If engineData.systemPressureType > UBound(systemPressureTypeArray) Or engineData.systemPressureType < LBound(systemPressureTypeArray) Then
            engineData.systemPressureType = 0
            ErrCounter = ErrCounter & "Pressure Units" & vbCrLf
        End If

        If engineData.injectionType > UBound(injectionTypeArray) Or engineData.injectionType < LBound(injectionTypeArray) Then
            engineData.injectionType = 0
            ErrCounter = ErrCounter & "Injection Type" & vbCrLf
        End If

        If engineData.ignitionType > UBound(ignitionTypeArray) Or engineData.ignitionType < LBound(ignitionTypeArray) Then
            engineData.ignitionType = 0
            ErrCounter = ErrCounter & "Ignition Type" & vbCrLf
        End If

        If engineData.tpsSensorType > UBound(tpsSensorArray) Or engineData.tpsSensorType < LBound(tpsSensorArray) Then
            engineData.tpsSensorType = 0
            ErrCounter = ErrCounter & "TPS Type" & vbCrLf
        End If

        If engineData.mapSensorType > UBound(mapSensorArray) Or engineData.mapSensorType < LBound(mapSensorArray) Then
            engineData.mapSensorType = 0
            ErrCounter = ErrCounter & "MAP Type" & vbCrLf
        End If

        ' The barometer type shares its bounds with the MAP sensor list because it picks from the
        ' same sensor types.
        If engineData.barometerType > UBound(mapSensorArray) Or engineData.barometerType < LBound(mapSensorArray) Then
            engineData.barometerType = 0
            ErrCounter = ErrCounter & "Barometer Type" & vbCrLf
        End If

        If engineData.barometerChannel > UBound(baroChannelArray) Or engineData.barometerChannel < LBound(baroChannelArray) Then
            engineData.barometerChannel = 0
            ErrCounter = ErrCounter & "Barometer Channel" & vbCrLf
        End If

        If engineData.airTempSensorType > UBound(tempSensorArray) Or engineData.airTempSensorType < LBound(tempSensorArray) Then
            engineData.airTempSensorType = 0
            ErrCounter = ErrCounter & "Air Temp Type" & vbCrLf
        End If

        If engineData.waterTempSensorType > UBound(tempSensorArray) Or engineData.waterTempSensorType < LBound(tempSensorArray) Then
            engineData.waterTempSensorType = 0
            ErrCounter = ErrCounter & "Coolant Temp Type" & vbCrLf
        End If

        If engineData.openTimeRangeType > UBound(openTimeRangeArray) Or engineData.openTimeRangeType < LBound(openTimeRangeArray) Then
            engineData.openTimeRangeType = 0
            ErrCounter = ErrCounter & "Open Time Range" & vbCrLf
        End If

        ' Raises a value below 100 to 100; the message reports this floor as 1ms.
        If engineData.minOpenTime < 100 Then
            engineData.minOpenTime = 100
            ErrCounter = ErrCounter & "Min Open Time Set to 1ms" & vbCrLf
        End If

        If engineData.numberOfCylindersType > UBound(numberOfCylindersArray) Or engineData.numberOfCylindersType < LBound(numberOfCylindersArray) Then
            engineData.numberOfCylindersType = 0
            ErrCounter = ErrCounter & "Number of Cylinders" & vbCrLf
        End If

        If engineData.numberOfTachPulsesType > UBound(numberOfTachPulsesArray) Or engineData.numberOfTachPulsesType < LBound(numberOfTachPulsesArray) Then
            engineData.numberOfTachPulsesType = 0
            ErrCounter = ErrCounter & "Number of Tach Pulses" & vbCrLf
        End If

        If engineData.loadType > UBound(loadControlArray) Or engineData.loadType < LBound(loadControlArray) Then
            engineData.loadType = 0
            ErrCounter = ErrCounter & "Load Control" & vbCrLf
        End If

        If engineData.systemTempType > UBound(systemTemperatureTypeArray) Or engineData.systemTempType < LBound(systemTemperatureTypeArray) Then
            engineData.systemTempType = 0
            ErrCounter = ErrCounter & "System Temperature Type" & vbCrLf
        End If

        If engineData.systemPressureType > UBound(systemPressureTypeArray) Or engineData.systemPressureType < LBound(systemPressureTypeArray) Then
            engineData.systemPressureType = 0
            ErrCounter = ErrCounter & "System Pressure Type" & vbCrLf
        End If

        If engineData.lambdaSensorType > UBound(lambdaSensorTypeArray) Or engineData.lambdaSensorType < LBound(lambdaSensorTypeArray) Then
            engineData.lambdaSensorType = 0
            ErrCounter = ErrCounter & "Lambda Sensor Type" & vbCrLf
        End If

        If engineData.lambdaSensorChannel > UBound(lambdaSensorChannelArray) Or engineData.lambdaSensorChannel < LBound(lambdaSensorChannelArray) Then
            engineData.lambdaSensorChannel = 0
            ErrCounter = ErrCounter & "Lambda Sensor Channel" & vbCrLf
        End If

        ' Types above the list's bound are reset only when below 200, so codes of 200 and higher
        ' pass through unchanged.
        For i = 0 To UBound(engineData.digitalInputType)
            If engineData.digitalInputType(i) > UBound(digitalInputTypeArray) Then
                If engineData.digitalInputType(i) < 200 Then
                    engineData.digitalInputType(i) = 0
                    ErrCounter = ErrCounter & "Digital Input #" & CStr(i + 1) & vbCrLf
                End If
            End If
        Next

        For i = 0 To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(i) > UBound(digitalOutputTypeArray) Then
                If engineData.digitalOutputType(i) < 200 Then
                    engineData.digitalOutputType(i) = 0
                    ErrCounter = ErrCounter & "Digital Output #" & CStr(i + 1) & vbCrLf
                End If
            End If
        Next

        If engineData.dataAcqUpdateCountMax > 4 Then
            engineData.dataAcqUpdateCountMax = 0
            ErrCounter = ErrCounter & "Data Acquisition Update Frequency" & vbCrLf
        End If

        If engineData.dataAcqStartChannel > 7 Then
            engineData.dataAcqStartChannel = 0
            ErrCounter = ErrCounter & "Data Acquisition Start Channel" & vbCrLf
        End If

        If engineData.dataAcqStartAndOr > 1 Then
            engineData.dataAcqStartAndOr = 0
            ErrCounter = ErrCounter & "Data Acquisition Start Logical" & vbCrLf
        End If

        If engineData.dataAcqStartCondition > UBound(dataAcqStartConditionArray) Then
            engineData.dataAcqStartCondition = 0
            ErrCounter = ErrCounter & "Data Acquisition Start Condition" & vbCrLf
        End If

        ' Only the upper limit of 6000 is tested for the angles here and below; an angle over it
        ' is reset to 0.
        If engineData.triggerReferenceAngle > 6000 Then
            engineData.triggerReferenceAngle = 0
            ErrCounter = ErrCounter & "Trigger Reference Angle Overflow" & vbCrLf
        End If

        If engineData.fuelAngle > 6000 Then
            engineData.fuelAngle = 0
            ErrCounter = ErrCounter & "Fuel Angle Overflow" & vbCrLf
        End If

        For i = 0 To UBound(engineData.baroIgnCompArray)
            If engineData.baroIgnCompArray(i) > 6000 Then
                engineData.baroIgnCompArray(i) = 0
                ErrCounter = ErrCounter & "Ignition Comp Baro Overflow" & vbCrLf
            End If
        Next

        If engineData.startingIgnitionAngle > 6000 Then
            engineData.startingIgnitionAngle = 0
            ErrCounter = ErrCounter & "Ignition Starting Angle OverFlow" & vbCrLf
        End If

        For i = 0 To UBound(engineData.digitalOutputValues)
            If engineData.digitalOutputValues(i) > MAX_RPM Then
                engineData.digitalOutputValues(i) = 0
                ErrCounter = ErrCounter & "Digital Output Overflow" & vbCrLf
            End If
        Next

        If engineData.accelFuelCompType > 2 Or engineData.accelFuelCompType < 0 Then
            engineData.accelFuelCompType = 0
            ErrCounter = ErrCounter & "Accel Type" & vbCrLf
        End If

        ' The staged indices may be one past the last breakpoint, so UBound + 1 is still accepted.
        If engineData.stagedLoadIndex > UBound(arrayData.loadArray) + 1 Then
            engineData.stagedLoadIndex = 0
            ErrCounter = ErrCounter & "Staged Load Index" & vbCrLf
        End If

        If engineData.stagedRpmIndex > UBound(arrayData.rpmArray) + 1 Then
            engineData.stagedRpmIndex = 0
            ErrCounter = ErrCounter & "Staged RPM Index" & vbCrLf
        End If

        If engineData.fastInterruptType > 2 Then
            engineData.fastInterruptType = 0
            ErrCounter = ErrCounter & "Shift Cut Type" & vbCrLf
        End If

        If engineData.fastInterruptDelayIndex > 15 Then
            engineData.fastInterruptDelayIndex = 0
            ErrCounter = ErrCounter & "Shift Cut Time" & vbCrLf
        End If

        If engineData.pwmFrequencyIndexA > UBound(pwmFrequencyArray) Then
            engineData.pwmFrequencyIndexA = 0
            ErrCounter = ErrCounter & "PWM Frequency CH 1,2,5,6" & vbCrLf
        End If

        If engineData.pwmFrequencyIndexB > UBound(pwmFrequencyArray) Then
            engineData.pwmFrequencyIndexB = 0
            ErrCounter = ErrCounter & "PWM Frequency CH 3,4,7,8" & vbCrLf
        End If

        If engineData.engineType > UBound(engineTypeArray) Then
            engineData.engineType = 0
            ErrCounter = ErrCounter & "Engine Type" & vbCrLf
        End If

        If engineData.modelType > UBound(modelTypeArray) Then
            engineData.modelType = 0
            ErrCounter = ErrCounter & "Model Type" & vbCrLf
        End If

        If engineData.tcType > UBound(tcTypeArray) Then
            engineData.tcType = 0
            ErrCounter = ErrCounter & "Traction Control Type" & vbCrLf
        End If

        For i = 0 To UBound(engineData.tcChannel)
            If engineData.tcChannel(i) > UBound(tcFrequencyTypeArray) Then
                engineData.tcChannel(i) = 0
                ErrCounter = ErrCounter & "Traction Control Channel " & CStr(i + 1) & vbCrLf
            End If
        Next

        For i = 0 To UBound(engineData.analogChannelFilter)
            If engineData.analogChannelFilter(i) > UBound(filterTypeArray) Then
                engineData.analogChannelFilter(i) = 0
                ErrCounter = ErrCounter & "Analog Filter " & CStr(i + 1) & vbCrLf
            End If
        Next

        For i = 0 To UBound(engineData.frequencyChannelFilter)
            If engineData.frequencyChannelFilter(i) > UBound(filterTypeArray) Then
                engineData.frequencyChannelFilter(i) = 0
                ErrCounter = ErrCounter & "Frequency Filter " & CStr(i + 1) & vbCrLf
            End If
        Next

        For i = 0 To UBound(engineData.user)
            ' User inputs reset to named defaults rather than 0: no channel, and the modify-fuel
            ' type.
            If engineData.user(i).channel > UBound(userInputChannelArray) Then
                engineData.user(i).channel = USER_CHANNEL_NONE
                ErrCounter = ErrCounter & "User Input Channel " & CStr(i + 1) & vbCrLf
            End If
            If engineData.user(i).type > UBound(userInputTypeArray) Then
                engineData.user(i).type = USER_TYPE_MODIFY_FUEL
                ErrCounter = ErrCounter & "User Input Type " & CStr(i + 1) & vbCrLf
            End If
        Next

        If engineData.cylinderCompFuelType > UBound(cylinderCompFuelTypeArray) Then
            engineData.cylinderCompFuelType = CYLINDER_COMP_FUEL_TYPE_RPM
            ErrCounter = ErrCounter & "Cylinder Comp Fuel Type " & vbCrLf
        End If

        ' Equal max and min leave no usable ignition range, so both are set to 100 and -20 degrees
        ' in ECU units. Only a blank entry is added, but that still makes ErrCounter non-empty, so
        ' the message and resend follow.
        If engineData.ignitionAngleMax = engineData.ignitionAngleMin Then
            engineData.ignitionAngleMax = AngleToEcuUnits(100)
            engineData.ignitionAngleMin = AngleToEcuUnits(-20)
            ErrCounter = ErrCounter & " " & vbCrLf
        End If

        If engineData.iacType > UBound(iacOutputTypeArray) Then
            engineData.iacType = IAC_TYPE_STEPPER
            ErrCounter = ErrCounter & "IAC Type " & vbCrLf
        End If

        ' Barometric fuel compensation cannot work without a barometer type or channel, so it is
        ' switched off. This is reported only if it was actually on.
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            If engineData.fuelCompBaroEnable <> 0 Then
                engineData.fuelCompBaroEnable = 0
                ErrCounter = ErrCounter & "Barometer Compensation Turned Off" & vbCrLf
            End If
        End If

        ' Equal first and second breakpoints mean the MAP compensation table holds no usable axis,
        ' so it is rebuilt. This adds nothing to ErrCounter and does not cause a resend by itself.
        If engineData.mapCompMapArray(0) = engineData.mapCompMapArray(1) Then
            Call mapFuelCompInit()
        End If

        If ErrCounter <> "" Then
            ErrCounter = "Data Errors Found and fixed!" & vbCrLf & ErrCounter
            MsgBox(ErrCounter, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, msgBoxTitle)
            ' The send happens only when something was repaired.
            Call frmMain.SendDataToECU(0)
        End If

        ' Labels are rebuilt on every call, after loadType may have been reset, so the axis text
        ' matches the corrected load mode.
        Call SetupLoadLabels()
        Call setupRpmLables()
    End Sub

    ''' <summary>
    ''' Fills the MAP compensation axis, the fuel values and zero ignition trim for every
    ''' breakpoint. When systemPressureType is 1, point 0 gets map 1000 and fuel 100, and point 2
    ''' gets 3000 and 300. Otherwise map steps by 87.5 from 200, and fuel is map divided by 1.45037.
    ''' Point 0 gives 200 and 138; point 4 gives 550 and 379.
    ''' </summary>
    Public Sub mapFuelCompInit()
        Dim pointer As Integer

        If engineData.systemPressureType = 1 Then
            For pointer = 0 To UBound(engineData.mapCompMapArray)
                engineData.mapCompMapArray(pointer) = CShort((pointer + 1) * 1000)
                engineData.mapCompFuelArray(pointer) = CShort((pointer + 1) * 100)
                engineData.mapCompIgnitionArray(pointer) = 0
            Next
        Else
            For pointer = 0 To UBound(engineData.mapCompMapArray)
                ' CShort rounds half-way values to even, so 287.5 at point 1 is stored as 288.
                engineData.mapCompMapArray(pointer) = CShort(200 + pointer * 87.5)
                engineData.mapCompFuelArray(pointer) = CShort(engineData.mapCompMapArray(pointer) / 1.45037)
                engineData.mapCompIgnitionArray(pointer) = 0
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reinterprets a signed 16-bit value as unsigned before taking its low byte. For example, -1
    ''' becomes 65535. The sum is done in Integer because 65536 is an Integer literal, so it cannot
    ''' overflow Short.
    ''' </summary>
    Public Function LowbyteSI(ByVal data As Short) As Byte
        Dim x As UShort
        If data < 0 Then
            x = CUShort(data + 65536) 'vbin indicator for negitive numbers
        Else
            x = CUShort(data)
        End If
        LowbyteSI = LowByteUI(x)
    End Function

    ''' <summary>
    ''' Same signed-to-unsigned step as LowbyteSI, then takes the high byte through HighByteUI.
    ''' </summary>
    Public Function HighByteSI(ByVal data As Short) As Byte
        Dim x As UShort
        If data < 0 Then
            x = CUShort(data + 65536) 'vbin indicator for negitive numbers
        Else
            x = CUShort(data)
        End If
        HighByteSI = HighByteUI(x)
    End Function

    Public Function LowByteUI(ByVal data As UShort) As Byte
        ' The result is the value masked with the named constant. CByte throws OverflowException
        ' if that result exceeds 255.
        LowByteUI = CByte(data And HARDWARE_ID_OFFLINE)
    End Function

    Public Function HighByteUI(ByVal data As UShort) As Byte
        ' Integer division by the named constant; CByte throws if the quotient exceeds 255.
        HighByteUI = CByte(data \ REV_LIMIT_BOOST_BIT)
    End Function

    ''' <summary>
    ''' Treats the input as a 10-bit reading on a 5 V scale: 512 gives 2.5 V and 1023 about 4.995 V.
    ''' </summary>
    Public Function BitsToVolts(ByVal data As UShort) As Single
        BitsToVolts = CSng((data / 1024) * 5)
    End Function

    Public Sub setupRpmLables()
        Dim i As Integer

        ' The loop runs to rpmPoints inclusive, so rpmLabels and rpmArray need rpmPoints + 1
        ' entries.
        For i = 0 To arrayData.rpmPoints
            arrayData.rpmLabels(i) = arrayData.rpmArray(i).ToString(arrayData.rpmFormat)
        Next
    End Sub

    ''' <summary>
    ''' Fills loadLabels in reverse: loadArray(0) goes into the last label slot and the highest
    ''' breakpoint into slot 0. Values are read as pressure when loadType is 0 and as percent
    ''' otherwise. Both branches print labels with "F1"; loadFormat only records the format for
    ''' other code.
    ''' </summary>
    Public Sub SetupLoadLabels()
        Dim pointer As Integer

        If engineData.loadType = 0 Then
            arrayData.loadFormat = "F2"
            For pointer = 0 To arrayData.loadPoints
                arrayData.loadLabels(arrayData.loadPoints - pointer) = EcuUnitsToPressure(CShort(arrayData.loadArray(pointer))).ToString("F1")
            Next
        Else
            arrayData.loadFormat = "F1"
            For pointer = 0 To arrayData.loadPoints
                arrayData.loadLabels(arrayData.loadPoints - pointer) = EcuUnitsToPercent(arrayData.loadArray(pointer)).ToString("F1")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds evenly spaced load breakpoints for the current load mode and sensor, then refreshes
    ''' the labels and any open table windows. Pressure mode with systemPressureType 0 steps from
    ''' 2.5: by 1.0 for a 2-ATM sensor, giving 5.5 at point 3; by 1.5 for 3-ATM; by 0.5 for any
    ''' other sensor. Other pressure settings step from 10 by 7.6, 11.4 or 3.8. Percent mode uses
    ''' pointer * 4, so point 25 is 100 percent.
    ''' </summary>
    Public Sub createLoadControlDefaults()
        Dim pointer As Integer
        Dim base As Single = 0 'initalize form main load defaults
        Dim scalar As Single = 1
        Dim i As Integer
        Dim j As Integer

        If engineData.loadType = 0 Then
            If engineData.systemPressureType = 0 Then
                Select Case engineData.mapSensorType
                    Case MAP_SENSOR_TYPE_2_ATM
                        base = 2.5
                        scalar = 1.0
                    Case MAP_SENSOR_TYPE_3_ATM
                        base = 2.5
                        scalar = 1.5
                    Case Else
                        base = 2.5
                        scalar = 0.5
                End Select

                For pointer = 0 To arrayData.loadPoints
                    arrayData.loadArray(pointer) = CUShort(PressureToEcuUnits(base + scalar * pointer))
                Next
            Else
                Select Case engineData.mapSensorType
                    Case MAP_SENSOR_TYPE_2_ATM
                        base = 10
                        scalar = 7.6
                    Case MAP_SENSOR_TYPE_3_ATM
                        base = 10
                        scalar = 11.4
                    Case Else
                        base = 10
                        scalar = 3.8
                End Select

                For pointer = 0 To arrayData.loadPoints
                    arrayData.loadArray(pointer) = CUShort(PressureToEcuUnits(base + scalar * pointer))
                Next
            End If
        Else
            For pointer = 0 To arrayData.loadPoints
                arrayData.loadArray(pointer) = PercentToEcuUnits(pointer * 4)
            Next
        End If

        Call SetupLoadLabels()
        ' Only visible grids are rebuilt so that they show the new axis; hidden ones are left
        ' alone.
        If frmMain.frmFuelGrid.Visible Then frmMain.frmFuelGrid.SetupWindow()
        If frmMain.frmIgnitionGrid.Visible Then frmMain.frmIgnitionGrid.SetupWindow()
        If frmMain.frmDesiredLambdaGrid.Visible Then frmMain.frmDesiredLambdaGrid.SetupWindow()
    End Sub

    ''' <summary>
    ''' Returns a two-digit uppercase hex string, padding values below 16 with a zero: 10 gives "0A"
    ''' and 200 gives "C8".
    ''' </summary>
    Public Function hex1(ByVal x As Byte) As String

        If x < 16 Then
            hex1 = "0" & CStr(Hex(x))
        Else
            hex1 = CStr(Hex(x))
        End If
    End Function

    ''' <summary>
    ''' BinaryWriter writes the single as its 4 IEEE-754 bytes in little-endian order. ToArray is
    ''' taken inside the Using blocks, before the streams are disposed.
    ''' </summary>
    Public Function SingleToByteArray(ByVal data As Single) As Byte()
        Using ms As New MemoryStream()
            Using iw As New BinaryWriter(ms)
                iw.Write(data)
                Return ms.ToArray()
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Reads the first 4 bytes as a single; it throws EndOfStreamException if fewer than 4 bytes
    ''' are given.
    ''' </summary>
    Public Function ByteArrayToSingle(ByVal data As Byte()) As Single

        Using ms As New MemoryStream(data)
            Using ib As New BinaryReader(ms)
                Return ib.ReadSingle
            End Using
        End Using

    End Function

    ''' <summary>
    ''' Characters outside ASCII take more than one byte in UTF-8, so the array can be longer than
    ''' the string. Any byte equal to the constant compared below is replaced with a space. An empty
    ''' string gives an empty array, and the loop is skipped because UBound is -1.
    ''' </summary>
    Public Function StringToByteArray(ByVal tmpStr As String) As Byte()

        Dim encoding As New System.Text.UTF8Encoding()
        Dim dataArray As Byte()
        Dim i As Integer

        dataArray = encoding.GetBytes(tmpStr)

        For i = 0 To UBound(dataArray)
            If dataArray(i) = frmPwm7WindowNumber Then
                dataArray(i) = Asc(" ")
            End If
        Next

        Return dataArray
    End Function

    ''' <summary>
    ''' Each byte becomes one character through Chr, which maps values 128 to 255 through the
    ''' current code page. An empty array returns "". Text from StringToByteArray comes back
    ''' unchanged only when it is plain ASCII.
    ''' </summary>
    Public Function ByteArrayToString(ByVal dataArray() As Byte) As String
        Dim tmpStr As String

        tmpStr = ""

        For i As Integer = 0 To UBound(dataArray)
            tmpStr = tmpStr & Chr(dataArray(i))
        Next

        Return tmpStr
    End Function

    ''' <summary>
    ''' Pads on the right with spaces: ("AB", 5) gives "AB   ". Longer strings are returned
    ''' untruncated.
    ''' </summary>
    Public Function padEnd(ByVal tmpStr As String, ByVal length As Integer) As String
        padEnd = tmpStr
        If Len(padEnd) < length Then
            padEnd = tmpStr & Space(length - Len(padEnd))
        End If
    End Function

    ''' <summary>
    ''' Pads on the left: ("AB", 5) gives "   AB", and longer strings are returned untruncated.
    ''' </summary>
    Public Function pad(ByVal tmpStr As String, ByVal length As Integer) As String
        pad = tmpStr
        If Len(pad) < length Then
            pad = Space(length - Len(pad)) & tmpStr
        End If
    End Function

    ''' <summary>
    ''' Picks the preset lower and upper calibration for a sensor type. The values go to the MAP
    ''' sensor when channelIndex is 0 and to the barometer otherwise. Both parameters are Object, so
    ''' the comparisons are resolved at run time.
    ''' </summary>
    Public Sub pickMapCalValues(ByVal sensorType As Object, ByVal channelIndex As Object)
        Dim lowerCal As Short
        Dim upperCal As Short

        Select Case sensorType
            Case MAP_SENSOR_TYPE_NONE
                upperCal = 0
                lowerCal = 0

            Case MAP_SENSOR_TYPE_USER_DEFINED
                'user defined calibration is kept as it is

            Case MAP_SENSOR_TYPE_1_ATM
                lowerCal = 1977
                upperCal = 9531

            Case MAP_SENSOR_TYPE_2_ATM
                lowerCal = 2800
                upperCal = 18800

            Case MAP_SENSOR_TYPE_3_ATM
                lowerCal = 3255
                upperCal = 28412

            Case MAP_SENSOR_TYPE_KAWASAKI_1
                lowerCal = 1189
                upperCal = 11409

            Case MAP_SENSOR_TYPE_YAMAHA_1
                lowerCal = -98
                upperCal = 12937

            Case MAP_SENSOR_TYPE_YAHAHA_2
                lowerCal = 1247
                upperCal = 11129

            ' An unknown type only shows a message; the writes below still run and store 0 for
            ' both calibrations.
            Case Else
                MsgBox("unknown Map Type")
        End Select

        ' User-defined sensors skip the writes so that their existing calibration is kept.
        If sensorType <> MAP_SENSOR_TYPE_USER_DEFINED Then
            If channelIndex = 0 Then
                engineData.mapSensorLowerCal = lowerCal
                engineData.mapSensorUpperCal = upperCal
            Else
                engineData.barometerLowerCal = lowerCal
                engineData.barometerUpperCal = upperCal
            End If
        End If
    End Sub

End Module
