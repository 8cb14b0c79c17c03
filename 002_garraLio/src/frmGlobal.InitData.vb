' Builds the program's entire default state in one pass. It sizes every shared table, fills the
' fuel, ignition and desired-lambda maps with starting values, lays out the real-time display
' channels, loads the combo-box text lists and sets each engine configuration field to a default.
' The map dimensions rpmPoints and loadPoints are fixed first, and every map-sized array is
' derived from them; raw tables are filled before the conversion helpers turn them into displayed
' values. Each ReDim without Preserve allocates a fresh, zeroed array, so running it again throws
' away earlier data. Near the end it picks the settings directory, rebuilds window, plot and color
' state through their reset helpers, and leaves the hardware id marked offline.
Option Explicit On

Partial Module frmGlobal
#Region "Global Variables"
    ''' <summary>
    ''' Takes no arguments and returns nothing. Its only effect is on shared module state, so
    ''' callers see its result through arrayData, realTimeData, engineData, compFactors and the
    ''' other globals it assigns.
    ''' </summary>
    Sub InitData()
        'init arrayData
        numberOfCoilsAndInjectors = -1
        bootLoadModeFlag = False    'init to normal code
        OverridePaintFlag = False
        overrideDisposeFlag = True
        dataChangedFlag = False
        useHelpFileFlag = False
        myIpPort = 0
        passwordValidFlag = True   'init to TRUE

        ' Standard numeric format strings: "F2" shows two decimals and "F1" one. A fuel cell of
        ' 3.456 displays as "3.46" and an ignition cell of 12.34 as "12.3".
        arrayData.fuel.format = "F2"
        arrayData.ignition.format = "F1"
        arrayData.desiredLambda.format = "F2"

        ' rpmPoints and loadPoints serve as the highest index, not as counts. A VB ReDim of (n, m)
        ' gives indices 0..n and 0..m, so each map has rpmPoints + 1 rows and loadPoints + 1
        ' columns. Every later ReDim and loop over the maps needs these two values set first.
        arrayData.rpmPoints = frmYfzWindowNumber
        arrayData.loadPoints = frmLambdaWindowNumber

        ' The swapped copies have the same shape as the raw tables and get the same values below,
        ' so the two start out identical.
        ReDim arrayData.fuelSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignitionSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambdaSwapped(arrayData.rpmPoints, arrayData.loadPoints)

        ReDim arrayData.lambdaCorrectionArray(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionSwapped(arrayData.rpmPoints, arrayData.loadPoints)

        ReDim arrayData.ignition.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignition.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignition.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints + 1)

        ReDim arrayData.desiredLambda.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambda.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambda.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints)

        ReDim arrayData.fuel.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.fuel.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.fuel.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints)

        ' Undo storage keeps ten layers, indices 0 to 9. Each flag array has one entry per layer,
        ' and the third index of each snapshot array picks which layer of a full rpm-by-load table
        ' is meant.
        ReDim undoFuelArrayFlag(9)
        ReDim undoFuelArray(arrayData.rpmPoints, arrayData.loadPoints, 9)
        ReDim undoIgnitionArrayFlag(9)
        ReDim undoIgnitionArray(arrayData.rpmPoints, arrayData.loadPoints, 9)
        ReDim undoLambdaArrayFlag(9)
        ReDim undoLambdaArray(arrayData.rpmPoints, arrayData.loadPoints, 9)

        'create a 1D array for the RPM labels
        ReDim arrayData.rpmArray(0 To arrayData.rpmPoints)
        ' rpmArray holds the numeric breakpoints and rpmLabels the matching text. Both use the
        ' range 0..rpmPoints, so an index into one is valid in the other.
        ReDim arrayData.rpmLabels(0 To arrayData.rpmPoints)

        'create a 1D array for the load labels
        ReDim arrayData.loadArray(0 To arrayData.loadPoints)
        ' Same pairing for the load axis: numeric breakpoints and their text share the range
        ' 0..loadPoints.
        ReDim arrayData.loadLabels(0 To arrayData.loadPoints)

        'set size of string and display array
        ReDim arrayData.infoStringArray(127)

        'set buffer size for EEPROM data
        ReDim arrayData.passwordArray(15)
        ' ReDim (15) gives sixteen elements, 0 to 15, for each password buffer.
        ReDim arrayData.passwordGuessArray(15)

        'create the display string
        arrayData.infoString = ""
        arrayData.infoString = ConvertToDisplayableString(arrayData.infoString)

        ' rpmMin and rpmMax fix the two ends of the rpm axis; the loop below spreads rpmPoints
        ' equal steps between them.
        arrayData.rpmMax = 7800
        arrayData.rpmMin = 0
        arrayData.rpmFormat = "0"

        For i As Integer = 0 To arrayData.rpmPoints
            ' The VB / operator divides in floating point, so the step can be fractional, and
            ' CUShort rounds each breakpoint to a whole rpm. With rpmPoints = 24 the step is (7800
            ' - 0) / 24 = 325, so index 5 gives 1625 and index 24 gives 7800. rpmPoints must be
            ' above zero, because a zero divisor gives a non-finite value that CUShort cannot
            ' convert.
            arrayData.rpmArray(i) = CUShort(arrayData.rpmMin + ((arrayData.rpmMax - arrayData.rpmMin) / arrayData.rpmPoints) * i)
            ' Format "0" prints the whole number with no decimals, so 1625 becomes "1625".
            arrayData.rpmLabels(i) = arrayData.rpmArray(i).ToString(arrayData.rpmFormat)
        Next

        For j As Integer = 0 To arrayData.loadPoints
            ' Load breakpoints rise in 4 percent steps from 0, each converted by
            ' PercentToEcuUnits. For example, j = 5 gives 20 percent and j = 25 gives 100 percent.
            arrayData.loadArray(j) = PercentToEcuUnits(j * 4)
        Next

        'setup ignition table
        Dim displayValue As Single = 0.0
        ' displayValue carries over from row to row, so each rpm row's offset is the running total
        ' of all increments before it.
        Dim tempValue As Integer
        For i As Integer = 0 To arrayData.rpmPoints
            ' Rows 0, 1 and 2 keep the base of 60. Each row from 3 up to one below
            ' frmIgnitionFactorsWindowNumber adds 3.6, and later rows repeat the last total.
            ' Traced: row 3 gives 63.6, stored as 64 after CUShort rounds; row 4 gives 67.2,
            ' stored as 67; row 5 gives 70.8, stored as 71.
            If i > 2 And i < frmIgnitionFactorsWindowNumber Then
                displayValue += 3.6
            End If
            For j As Integer = 0 To arrayData.loadPoints
                ' Every load column in a row gets the same value, so the starting ignition map
                ' varies only with rpm. The raw value must stay at or below 255, because the
                ' conversion pass below narrows it with CByte.
                arrayData.ignition.raw(i, j) = CUShort(60 + displayValue)
                arrayData.ignitionSwapped(i, j) = CUShort(60 + displayValue)
            Next
        Next

        'setup fuel table
        tempValue = 197
        Dim dummy As Integer
        ' tempValue drops by 6 before each load column is filled, so column j holds 191 - 6 * j.
        ' Column 0 gets 191, column 1 gets 185 and column 10 gets 131. Each rpm row gets the same
        ' value, so the starting fuel map varies only with load. CUShort needs the result to stay
        ' non-negative, which holds up to loadPoints = 31 (197 - 6 * 32 = 5).
        For j As Integer = 0 To arrayData.loadPoints
            tempValue -= 6
            For i As Integer = 0 To arrayData.rpmPoints
                If (i = 0) Then
                    dummy = j
                Else
                    dummy += 1
                End If
                arrayData.fuel.raw(i, j) = CUShort(tempValue)
                arrayData.fuelSwapped(i, j) = CUShort(tempValue)
            Next
        Next

        'convert fuel and ignition
        For i As Integer = 0 To arrayData.rpmPoints
            ' A second pass visits every cell. Fuel and ignition derive their displayed value from
            ' the raw ECU value, while desired lambda goes the other way: it starts from the
            ' displayed value and derives raw. CByte requires each raw value to fit 0 to 255; the
            ' fuel values set above top out at 191.
            For j As Integer = 0 To arrayData.loadPoints
                arrayData.fuel.cal(i, j) = EcuUnitsToFuelTime(CByte(arrayData.fuel.raw(i, j)))
                arrayData.fuel.backgroundColor(i, j) = Color.Aquamarine

                arrayData.ignition.cal(i, j) = EcuUnitsToIgnitionAngle(CByte(arrayData.ignition.raw(i, j)))
                arrayData.ignition.backgroundColor(i, j) = Color.Aquamarine

                ' Desired lambda is 1.0 in every cell. Its raw and swapped copies are computed
                ' from that value, so all three agree.
                arrayData.desiredLambda.cal(i, j) = 1.0F
                arrayData.desiredLambda.raw(i, j) = LambdaByteToEcuUnits(arrayData.desiredLambda.cal(i, j))
                arrayData.desiredLambdaSwapped(i, j) = arrayData.desiredLambda.raw(i, j)

                arrayData.desiredLambda.backgroundColor(i, j) = Color.Aquamarine
            Next
        Next

        ' SetupLoadLabels runs only after loadArray has been filled above, so it works from real
        ' breakpoints rather than zeros.
        SetupLoadLabels()

        'init color parameters for grid
        foreColorLabel = Color.Yellow
        backColorLabel = Color.DodgerBlue

        foreColorData = Color.White
        backColorData = Color.Blue

        foreColorDataError = Color.White
        backColorDataError = Color.Red

        foreColorDataWarning = Color.Black
        backColorDataWarning = Color.Yellow

        foreColorDataInfo = Color.White
        backColorDataInfo = Color.Black

        ONLINE_COLOR = Color.DarkGreen
        OFFLINE_COLOR = Color.DarkGray
        DISABLE_COLOR = Color.LightGray

        'init realTimeData
        ReDim realTimeData.digitalInput(6)

        ' Each real-time channel gets a byte width, unit suffix, caption, display format, starting
        ' raw and calibrated values, and a grid cell. The cells form two rows, 0 and 1, with the
        ' caption in an even column and the value in the column to its right. RPM sits at row 0,
        ' columns 0/1, and Ignition beneath it at row 1, columns 0/1.
        realTimeData.rpm.numBytes = 2
        realTimeData.rpm.unit = ""
        realTimeData.rpm.label = "RPM"
        realTimeData.rpm.format = "0"
        realTimeData.rpm.raw = 0.0F
        realTimeData.rpm.cal = 0.0F
        realTimeData.rpm.cell.rowLabel = 0
        realTimeData.rpm.cell.colLabel = 0
        realTimeData.rpm.cell.rowData = 0
        realTimeData.rpm.cell.colData = 1

        realTimeData.ignition.numBytes = 1
        ' The unit comes from myDegChar, so it shows whatever degree character that variable
        ' holds.
        realTimeData.ignition.unit = CStr(myDegChar)
        realTimeData.ignition.label = "Ignition"
        realTimeData.ignition.format = "0.0"
        realTimeData.ignition.raw = 0.0F
        realTimeData.ignition.cal = 0.0F
        realTimeData.ignition.cell.rowLabel = 1
        realTimeData.ignition.cell.colLabel = 0
        realTimeData.ignition.cell.rowData = 1
        realTimeData.ignition.cell.colData = 1

        realTimeData.fuel.numBytes = 1
        realTimeData.fuel.unit = " ms"
        realTimeData.fuel.label = "Fuel"
        realTimeData.fuel.format = "0.00"
        realTimeData.fuel.raw = 100
        realTimeData.fuel.cal = 0.0F
        realTimeData.fuel.cell.rowLabel = 0
        realTimeData.fuel.cell.colLabel = 2
        realTimeData.fuel.cell.rowData = 0
        realTimeData.fuel.cell.colData = 3

        ' Duty starts with a calibrated value of 80 and format "F1", which renders as "80.0".
        realTimeData.duty.numBytes = 1
        realTimeData.duty.unit = " %"
        realTimeData.duty.label = "Duty"
        realTimeData.duty.format = "F1"
        realTimeData.duty.raw = 100
        realTimeData.duty.cal = 80
        realTimeData.duty.cell.rowLabel = 1
        realTimeData.duty.cell.colLabel = 2
        realTimeData.duty.cell.rowData = 1
        realTimeData.duty.cell.colData = 3

        realTimeData.tps.numBytes = 1
        realTimeData.tps.unit = " %"
        realTimeData.tps.label = "TPS"
        realTimeData.tps.format = "0.0"
        realTimeData.tps.raw = 100
        realTimeData.tps.cal = 100
        realTimeData.tps.cell.rowLabel = 0
        realTimeData.tps.cell.colLabel = 4
        realTimeData.tps.cell.rowData = 0
        realTimeData.tps.cell.colData = 5

        ' Barometer takes row 1 of the columns 8/9 pair, under Battery at row 0.
        realTimeData.barometer.numBytes = 1
        realTimeData.barometer.unit = "psi"
        realTimeData.barometer.label = "Barometer"
        realTimeData.barometer.format = "F1"
        realTimeData.barometer.raw = 100
        realTimeData.barometer.cal = 0.0F
        realTimeData.barometer.cell.rowLabel = 1
        realTimeData.barometer.cell.colLabel = 8
        realTimeData.barometer.cell.rowData = 1
        realTimeData.barometer.cell.colData = 9

        ' MAP takes row 1 of the columns 4/5 pair, under TPS at row 0.
        realTimeData.map.numBytes = 1
        realTimeData.map.unit = " psi"
        realTimeData.map.label = "MAP"
        realTimeData.map.format = "0.0"
        realTimeData.map.raw = 100
        realTimeData.map.cal = 0.0F
        realTimeData.map.cell.rowLabel = 1
        realTimeData.map.cell.colLabel = 4
        realTimeData.map.cell.rowData = 1
        realTimeData.map.cell.colData = 5

        realTimeData.air.numBytes = 2
        ' Air and coolant units are built from myDegChar plus "F". This matches systemTempType 0
        ' set further down, which selects the first entry of systemTemperatureTypeArray.
        realTimeData.air.unit = " " & myDegChar & "F"
        realTimeData.air.label = "Air"
        realTimeData.air.format = "0"
        realTimeData.air.raw = 100
        realTimeData.air.cal = 0.0F
        realTimeData.air.cell.rowLabel = 0
        realTimeData.air.cell.colLabel = 6
        realTimeData.air.cell.rowData = 0
        realTimeData.air.cell.colData = 7

        realTimeData.water.numBytes = 1
        realTimeData.water.unit = " " & myDegChar & "F"
        realTimeData.water.label = "Coolant"
        realTimeData.water.format = "0"
        realTimeData.water.raw = 100
        realTimeData.water.cal = 0.0F
        realTimeData.water.cell.rowLabel = 1
        realTimeData.water.cell.colLabel = 6
        realTimeData.water.cell.rowData = 1
        realTimeData.water.cell.colData = 7

        ' Battery and the lambda entries below set no numBytes, so that field keeps whatever value
        ' the structure already held.
        realTimeData.battery.unit = " V"
        realTimeData.battery.label = "Battery"
        realTimeData.battery.format = "F1"
        realTimeData.battery.raw = 100
        realTimeData.battery.cal = 14.5F
        realTimeData.battery.cell.rowLabel = 0
        realTimeData.battery.cell.colLabel = 8
        realTimeData.battery.cell.rowData = 0
        realTimeData.battery.cell.colData = 9

        ' Lambda takes row 0 of the columns 10/11 pair, above the desired-lambda entry at row 1.
        realTimeData.lambda.unit = " "
        realTimeData.lambda.label = "Lambda"
        realTimeData.lambda.format = "F2"
        realTimeData.lambda.cal = 1.0F
        realTimeData.lambda.cell.rowLabel = 0
        realTimeData.lambda.cell.colLabel = 10
        realTimeData.lambda.cell.rowData = 0
        realTimeData.lambda.cell.colData = 11

        realTimeData.lambdaControlDesiredLambda.unit = " "
        realTimeData.lambdaControlDesiredLambda.label = "Desired"
        realTimeData.lambdaControlDesiredLambda.format = "F2"
        realTimeData.lambdaControlDesiredLambda.cal = 1.0F
        realTimeData.lambdaControlDesiredLambda.cell.rowLabel = 1
        realTimeData.lambdaControlDesiredLambda.cell.colLabel = 10
        realTimeData.lambdaControlDesiredLambda.cell.rowData = 1
        realTimeData.lambdaControlDesiredLambda.cell.colData = 11

        ' The extra entry is given the same cell as the desired-lambda entry: row 1, columns
        ' 10/11.
        realTimeData.extra.unit = ""
        realTimeData.extra.label = ""
        realTimeData.extra.format = "F2"
        realTimeData.extra.cal = 1.0F
        realTimeData.extra.cell.rowLabel = 1
        realTimeData.extra.cell.colLabel = 10
        realTimeData.extra.cell.rowData = 1
        realTimeData.extra.cell.colData = 11

        ReDim realTimeData.userAnalog(7)

        ReDim realTimeData.digitalInputFrequency(3)
        ' UBound ties the loop to the array size just set, so all four entries, 0 to 3, get a
        ' calibrated value of zero.
        For i As Integer = 0 To UBound(realTimeData.digitalInputFrequency)
            realTimeData.digitalInputFrequency(i).cal = 0.0F
        Next i

        ' New Byte(7, 1) {} is an 8-by-2 array and New Byte(7) {} an 8-element array. All of them
        ' are zero-filled when created.
        realTimeData.pwmXindex = New Byte(7, 1) {}
        realTimeData.pwmYindex = New Byte(7, 1) {}
        realTimeData.pwmDuty = New Byte(7) {}
        realTimeData.UIextraD = New UShort(7) {}
        realTimeData.SIextraD = New Short(7) {}

        ' Eight entries each, 0 to 7.
        ReDim compFactors.userFuelComp(7)
        ReDim compFactors.userIgnitionComp(7)
        ReDim compFactors.cylinderCompFuel(7)

        'setup engineData
        ReDim engineData.basicModePassword(15)

        'combo lists, in the order of the type values they show
        loadControlArray = New String() {"MAP", "TPS"}
        ' A list's position is the stored type value. Read that way, numberOfTachPulsesType = 1
        ' set below picks 2 pulses. numberOfCylindersType = 3 picks 4 cylinders, since
        ' numberOfCylindersArray skips 7.
        numberOfTachPulsesArray = New UInt16() {1, 2, 3, 4}
        numberOfCylindersArray = New UInt16() {1, 2, 3, 4, 5, 6, 8}
        mapSensorArray = New String() {"None", "User Defined", "1 ATM", "2 ATM", "3 ATM", "Yamaha 1", "Yamaha 2", "Kawasaki 1"}
        tpsSensorArray = New String() {"None", "External"}
        tempSensorArray = New String() {"None", "User Defined", "GM 1", "GM 2", "GM 3", "Honda 1", "Honda 2", "Yamaha 1", "Yamaha 2", "Kawasaki 1", "Kawasaki 2"}
        triggerSensorTypeArray = New String() {"Two Wire", "Hall"}
        syncSensorTypeArray = New String() {"Not Used", "Two Wire", "Hall", "Opposite"}
        triggerWheelTypeArray = New String() {"2-0", "3-0", "4-0", "8-0", "12-0", "12-1", "18+1", "24-0", "24-1", "24-2", "24+1", "30-2", "32-2", "36-2", "60-0", "Merc", "Subaru", "36-1", "9-0", "21-3"}
        syncPulsesArray = New String() {"1 Pulse", "Honda Y", "Subaru"}
        injectionTypeArray = New String() {"None", "Semi Sequential", "Throttle Body", "Sequential", "Random Sequential"}
        openTimeRangeArray = New String() {"4 ms", "8 ms", "12 ms", "16 ms"}
        ignitionTypeArray = New String() {"None", "Distributor", "Wasted Spark", "Sequential"}
        systemTemperatureTypeArray = New String() {myDegChar & "F", myDegChar & "C"}
        systemPressureTypeArray = New String() {"psi", "kPa"}
        lambdaDisplayTypeArray = New String() {"Lambda", "AFR"}
        digitalInputTypeArray = New String() {"Off", "Cut Fuel", "Cut Ignition", "Cut Engine", "Secondary Rev Limit", "Idle Bump", "Secondary Tables", "Disable Lambda", "Shift Cut", "Traction Control", "Fixed Advance", "Close IAC", "Frequency"}
        digitalOutputTypeArray = New String() {"Off", "Air Temp", "Coolant Temp", "RPM", "MAP", "TPS", "Fuel Pump", "Tach", "Info Light", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8", "User Temp 1", "User Temp 2", "Digital Input #1", "Digital Input #2", "Digital Input #3", "Digital Input #4", "Digital Input #5", "Digital Input #6", "Digital Input #7", "Always On", "Starter", "Coolant Light", "Fuel Light", "Engine Light"}
        filterTypeArray = New String() {"None", "Low", "Medium", "High"}
        analogInputTypeArray = New String() {"Off", "Fuel", "Ignition", "WB Sensor", "NB Sensor"}
        baroChannelArray = New String() {"None", "MAP", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8"}
        lambdaSensorTypeArray = New String() {"Wide Band", "Narrow Band"}
        lambdaSensorChannelArray = New String() {"None", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8"}
        ' The PWM frequencies roughly double from one entry to the next, from 30.5 up to 976.6.
        pwmFrequencyArray = New Single() {30.5F, 61.0F, 122.1F, 244.1F, 488.3F, 976.6F}
        engineTypeArray = New String() {"Even Fire", "Odd Fire"}
        pwmTypeArray = New String() {"RPM", "TPS", "MAP", "Air Temp", "Coolant Temp", "Battery Volts", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8", "User Temp 1", "User Temp 2", "Frequency #1", "Frequency #2", "Frequency #3", "Frequency #4"}
        iacModeTypeArray = New String() {"Auto", "Manual"}
        iacOutputTypeArray = New String() {"Digital Output #1", "Digital Output #2", "Digital Output #3", "Digital Output #4", "Digital Output #5", "Digital Output #6", "Digital Output #7", "Digital Output #8", "Stepper", "Star"}
        iacDirectionTypeArray = New String() {"Normal", "Reverse"}
        userInputTypeArray = New String() {"Modify Fuel", "Modify Ignition"}
        userInputChannelArray = New String() {"None", "TPS", "IAC Position", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8", "User Temp 1", "User Temp 2", "PWM Duty #1", "PWM Duty #2", "PWM Duty #3", "PWM Duty #4", "PWM Duty #5", "PWM Duty #6", "PWM Duty #7", "PWM Duty #8", "Frequency #1", "Frequency #2", "Frequency #3", "Frequency #4"}
        tcFrequencyTypeArray = New String() {"Off", "Frequency #1", "Frequency #2", "Frequency #3", "Frequency #4"}
        tcTypeArray = New String() {"Rate", "Slip"}
        tcDesiredTypeArray = New String() {"RPM", "TPS", "MAP", "Driven Wheel", "Non Driven Wheel", "Analog #1", "Analog #2", "Analog #3", "Analog #4", "Analog #5", "Analog #6", "Analog #7", "Analog #8"}
        cylinderCompFuelTypeArray = New String() {"RPM", "TPS", "MAP"}
        infoLightArray = New String() {"Injector Over Current", "Coil Over Current", "Digital Output Over Current", "Air Temp Out of Range", "Coolant Temp Out of Range", "TPS Out of Range", "MAP Out of Range", "Barometer Out of Range", "Data Acquisition Running"}
        ' Sized to 18 entries, 0 to 17, but given no contents here, so each entry stays Nothing
        ' until something assigns it.
        ReDim dataAcqStartConditionArray(17)
        ethernetTimeOutArray = New String() {"500 ms", "1 sec", "2 sec", "3 sec", "4 sec", "5 sec"}
        modelTypeArray = New String() {"Not Specified", "YFZ450", "KFX450", "LTR450"}

        ' Type 0 for both selects the first list entry, degrees F and psi. This matches the units
        ' given to the real-time channels above.
        engineData.systemTempType = 0
        engineData.systemPressureType = 0
        engineData.loadType = LOAD_TYPE_TPS
        engineData.numberOfTachPulsesType = 1
        engineData.numberOfCylindersType = 3

        engineData.mapSensorType = MAP_SENSOR_TYPE_1_ATM
        ' Both MAP bounds pass through PressureToEcuUnits, so they are held in the same units as
        ' the readings. The span set here runs from 1.0 to 18.0 before conversion.
        engineData.mapSensorLowerBounds = PressureToEcuUnits(1.0F)
        engineData.mapSensorUpperBounds = PressureToEcuUnits(18.0F)

        engineData.minOpenTime = 140
        ' The ignition angle limits run from -20 to 100 degrees, each converted with
        ' AngleToEcuUnits.
        engineData.ignitionAngleMax = AngleToEcuUnits(100.0F)
        engineData.ignitionAngleMin = AngleToEcuUnits(-20.0F)

        engineData.barometerType = 0  'OFF
        engineData.barometerChannel = 0
        engineData.barometerLatch = 0
        engineData.barometerLowerBounds = PressureToEcuUnits(10.0F)
        engineData.barometerUpperBounds = PressureToEcuUnits(16.0F)

        engineData.tpsSensorType = 1  'EXTERNAL
        ' VoltsToEcuUnits takes a voltage and a 5.0 V full scale. The throttle sensor's minimum
        ' and maximum are 0.5 V and 4.44 V, while its bounds cover the whole 0 to 5 V.
        engineData.tpsSensorMinVolts = VoltsToEcuUnits(0.5F, 5.0F)
        engineData.tpsSensorMaxVolts = VoltsToEcuUnits(4.44F, 5.0F)
        engineData.tpsSensorLowerBounds = CShort(VoltsToEcuUnits(0.0F, 5.0F))
        engineData.tpsSensorUpperBounds = CShort(VoltsToEcuUnits(5.0F, 5.0F))

        engineData.airTempSensorType = 2   'NTC
        ' Both temperature channels get bounds of -30 to 250, in the Fahrenheit setting chosen
        ' above.
        engineData.airTempLowerBounds = TemperatureToEcuUnits(-30)
        engineData.airTempUpperBounds = TemperatureToEcuUnits(250)

        engineData.waterTempSensorType = 2   'NTC
        engineData.waterTempLowerBounds = TemperatureToEcuUnits(-30)
        engineData.waterTempUpperBounds = TemperatureToEcuUnits(250)

        engineData.userTempEnable = 0
        engineData.user1TempSensorType = 0
        engineData.user2TempSensorType = 0

        engineData.triggerReferenceAngle = AngleToEcuUnits(0.0F)
        engineData.triggerSensorType = 0
        engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_0
        engineData.triggerPeakType = 0
        engineData.triggerPolarityType = 0

        engineData.syncTooth = 1
        engineData.syncSensorType = 1
        engineData.syncPulsesType = 0
        engineData.syncPeakType = 0
        engineData.syncPolarityType = 0

        ' Peak current is set to four times the hold current. peakAndHoldEnable = 0 leaves the
        ' feature off by default.
        engineData.peakCurrent = CurrentToEcuUnits(4.0F)
        engineData.holdCurrent = CurrentToEcuUnits(1.0F)
        engineData.peakAndHoldEnable = 0

        ReDim engineData.peakAndHoldDelay(7)
        ReDim engineData.peakAndHoldDuty(7)
        ReDim engineData.peakAndHoldFlyback(7)
        ' The loop uses the duty array's bounds, which match the other two arrays (0 to 7). The
        ' duty value 193 out of 256 is about 75.4 percent, in line with the inline note.
        For i As Integer = 0 To UBound(engineData.peakAndHoldDuty)
            engineData.peakAndHoldDelay(i) = 100
            engineData.peakAndHoldDuty(i) = 193  '75%
            engineData.peakAndHoldFlyback(i) = frmPwm4WindowNumber
        Next i

        engineData.engineType = 0
        engineData.modelType = 0  'APEX

        'STAGING
        engineData.stagedEnable = 0
        engineData.stagedLoadIndex = 0
        engineData.stagedRpmIndex = 0

        'OPEN TIME PARAMETERS
        engineData.everyOtherRevOpenTimeEnable = 0
        engineData.everOtherRevOpenTime = TimeToEcuUnits(2.0F)
        engineData.openTimeRangeType = 1  'X256

        engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL
        engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL
        engineData.smartCoilEnable = 0

        ' Five charge times, indices 0 to 4, in descending order from 4.0 down to 1.2 before
        ' conversion by TimeToEcuUnits.
        ReDim engineData.chargeTimeArray(4)

        engineData.chargeTimeArray(0) = TimeToEcuUnits(4.0F)
        engineData.chargeTimeArray(1) = TimeToEcuUnits(3.0F)
        engineData.chargeTimeArray(2) = TimeToEcuUnits(2.0F)
        engineData.chargeTimeArray(3) = TimeToEcuUnits(1.5F)
        engineData.chargeTimeArray(4) = TimeToEcuUnits(1.2F)

        'REV LIMIT
        engineData.primaryRevLimitRpm = 7500
        engineData.primaryRevLimitDeadband = 250
        engineData.secondaryRevLimitRpm = 8000
        engineData.primaryRevLimitType = 3  '3=GUTTED
        engineData.secondaryRevLimitType = 0
        engineData.boostRevLimitType = 0
        ' The boost limit point is 2.0 with a 0.1 deadband, both converted by PressureToEcuUnits.
        engineData.boostRevLimitMap = PressureToEcuUnits(2.0F)
        engineData.boostRevLimitDeadband = PressureToEcuUnits(0.1F)

        'FUEL COMPS
        engineData.fuelEnable = 1
        engineData.fuelCompAirEnable = 0
        engineData.fuelCompWaterEnable = 0
        engineData.fuelCompBatteryEnable = 1
        engineData.fuelCompStartingEnable = 1
        engineData.fuelCompAccelEnable = 0
        engineData.fuelCompDecelEnable = 0

        'IGNITION COMPS
        engineData.ignitionEnable = 1
        engineData.ignitionCompAirEnable = 0
        engineData.ignitionCompWaterEnable = 0
        engineData.ignitionCompStartingEnable = 0

        'realTimeData, userInput, userOutput, tcDrivenWheelSpeed
        ReDim realTimeData.userInput(7)
        ' userOutput gets nine entries (0 to 8), while userInput gets eight.
        ReDim realTimeData.userOutput(8)
        ReDim realTimeData.tcDrivenWheelSpeed(2)

        ReDim realTimeData.tcNonDrivenWheelSpeed(2)

        ' analogCutPoints is a 4-by-2 array. The loop below zeroes both columns of each of its
        ' four rows, along with the matching type and channel.
        ReDim engineData.analogCutType(3)
        ReDim engineData.analogCutChannel(3)
        ReDim engineData.analogCutPoints(3, 1)
        ReDim engineData.analogInputType(7)
        ReDim engineData.analogInputArray(7, 9)
        'init analog cut type
        For i As Integer = 0 To 3
            engineData.analogCutType(i) = 0
            engineData.analogCutChannel(i) = 0
            engineData.analogCutPoints(i, 0) = 0
            engineData.analogCutPoints(i, 1) = 0
        Next

        engineData.digitalInputDirection = 0

        ReDim engineData.digitalOutputType(9)
        ' Using frmSystemColorsWindowNumber - 1 as the upper bound gives exactly
        ' frmSystemColorsWindowNumber entries.
        ReDim engineData.digitalOutputValues(frmSystemColorsWindowNumber - 1)

        ReDim engineData.digitalInputType(6)
        ReDim engineData.digitalInputFixedAdvance(6)
        ReDim engineData.iacRpmBump(6)

        'init digital output type
        For i As Integer = 0 To UBound(engineData.digitalOutputType)
            ' All ten digital outputs start off, and then the last one, found through UBound, is
            ' switched to fuel pump. The order matters: running the clearing loop afterwards would
            ' undo that choice.
            engineData.digitalOutputType(i) = 0  '0=>OFF
        Next
        engineData.digitalOutputType(UBound(engineData.digitalOutputType)) = DIGITAL_OUTPUT_TYPE_FUEL_PUMP

        'init digital values
        For i As Integer = 0 To UBound(engineData.digitalOutputValues)
            engineData.digitalOutputValues(i) = 0
        Next

        'init digital input type
        For i As Integer = 0 To UBound(engineData.digitalInputType)
            engineData.digitalInputType(i) = 0  '0=>OFF
        Next

        'init digital input fixed advance
        For i As Integer = 0 To UBound(engineData.digitalInputFixedAdvance)
            ' AngleToEcuUnits(0.0F) is used rather than a literal 0, so a zero angle is held in
            ' whatever form the converter produces.
            engineData.digitalInputFixedAdvance(i) = AngleToEcuUnits(0.0F)
        Next

        'init iac rpm bump
        For i As Integer = 0 To UBound(engineData.iacRpmBump)
            engineData.iacRpmBump(i) = 100
        Next

        engineData.iacType = IAC_TYPE_STEPPER
        engineData.iacRpmFilterType = 0
        engineData.iacStartTime = TimeToEcuUnits(1.0F)
        engineData.iacUpdateRate = TimeToEcuUnits(0.5F)
        engineData.iacGainP = 1
        engineData.iacPolarity = 0
        engineData.iacRpmStart = 300
        ' There are two idle targets, 1000 and 850 rpm, with a 100 rpm deadband. The valve
        ' position range is 0 to 100, with 75 as the manual position.
        engineData.iacIdleRpm0 = 1000
        engineData.iacIdleRpm1 = 850
        engineData.iacTpsPercent = CShort(PercentToEcuUnits(20.0F))
        engineData.iacRpmDeadBand = 100
        engineData.iacDesiredPositionMin = 0
        engineData.iacDesiredPositionMax = 100
        engineData.iacDesiredPositionStart = frmFuelAngleWindowNumber
        engineData.iacDesiredPositionPark = 10
        engineData.iacManualFlag = 0
        engineData.iacDesiredPositionManual = 75
        engineData.iacEnable = 0

        engineData.mapCompPoints = 16  '+/- 8 table                        'map Sensor
        ' mapCompPoints = 16 is the upper bound, so each of the three arrays has 17 entries. The
        ' loop fills flat defaults: every fuel factor is 100 percent, every ignition offset is
        ' zero, and the pressure axis takes whole steps 0, 1, ..., 16 through PressureToEcuUnits.
        ReDim engineData.mapCompMapArray(engineData.mapCompPoints)
        ReDim engineData.mapCompFuelArray(engineData.mapCompPoints)
        ReDim engineData.mapCompIgnitionArray(engineData.mapCompPoints)
        For i As Integer = 0 To engineData.mapCompPoints
            engineData.mapCompFuelArray(i) = CShort(PercentToEcuUnits(100.0F))
            engineData.mapCompMapArray(i) = PressureToEcuUnits(i)
            engineData.mapCompIgnitionArray(i) = AngleToEcuUnits(0.0F)
        Next i

        engineData.baroFuelCompPoints = 16      'from 0-16psi
        ReDim engineData.baroFuelCompArray(engineData.baroFuelCompPoints)
        For i As Integer = 0 To engineData.baroFuelCompPoints
            ' i * 108.8 / 16 spreads 0 to 108.8 percent over the 17 points in 6.8 percent steps.
            ' For example, i = 0 gives 0, i = 8 gives 54.4 and i = 16 gives 108.8.
            engineData.baroFuelCompArray(i) = PercentToEcuUnits(i * 108.8 / 16.0)
        Next i

        engineData.batteryFuelCompPoints = 16  'from 8 to 16V
        ReDim engineData.batteryFuelCompArray(engineData.batteryFuelCompPoints)
        ' Seventeen hand-set entries fall from 1.66 to 0.52. The last three are equal, so the
        ' curve is flat at its top end.
        engineData.batteryFuelCompArray(0) = TimeToEcuUnits(1.66F)
        engineData.batteryFuelCompArray(1) = TimeToEcuUnits(1.5F)
        engineData.batteryFuelCompArray(2) = TimeToEcuUnits(1.34F)
        engineData.batteryFuelCompArray(3) = TimeToEcuUnits(1.24F)
        engineData.batteryFuelCompArray(4) = TimeToEcuUnits(1.14F)
        engineData.batteryFuelCompArray(5) = TimeToEcuUnits(1.06F)
        engineData.batteryFuelCompArray(6) = TimeToEcuUnits(0.97F)
        engineData.batteryFuelCompArray(7) = TimeToEcuUnits(0.91F)
        engineData.batteryFuelCompArray(8) = TimeToEcuUnits(0.85F)
        engineData.batteryFuelCompArray(9) = TimeToEcuUnits(0.8F)
        engineData.batteryFuelCompArray(10) = TimeToEcuUnits(0.74F)
        engineData.batteryFuelCompArray(11) = TimeToEcuUnits(0.68F)
        engineData.batteryFuelCompArray(12) = TimeToEcuUnits(0.61F)
        engineData.batteryFuelCompArray(13) = TimeToEcuUnits(0.56F)
        engineData.batteryFuelCompArray(14) = TimeToEcuUnits(0.52F)
        engineData.batteryFuelCompArray(15) = TimeToEcuUnits(0.52F)
        engineData.batteryFuelCompArray(16) = TimeToEcuUnits(0.52F)

        engineData.baroIgnCompPoints = 16      'from 0 to 15psi
        ' All 17 ignition entries start at a zero angle.
        ReDim engineData.baroIgnCompArray(engineData.baroIgnCompPoints)
        For i As Integer = 0 To engineData.baroIgnCompPoints
            engineData.baroIgnCompArray(i) = AngleToEcuUnits(0.0F)
        Next i

        ReDim engineData.analogChannelFilter(7)
        ReDim engineData.analogChannelName(7)
        ReDim engineData.analogChannelScale(7)
        ReDim engineData.analogChannelOffset(7)

        ReDim engineData.digitalOutputName(9)
        For i As Integer = 0 To UBound(engineData.digitalOutputName)
            Dim tempString As String
            ' Ten output names are each built as text, passed through pad(..., 8), then turned
            ' into bytes, so nameArray always comes from the string stored in nameString. Output 1
            ' starts as "DO # 1".
            tempString = "DO # " & CStr(i + 1)
            tempString = pad(tempString, 8)
            engineData.digitalOutputName(i).nameString = tempString
            engineData.digitalOutputName(i).nameArray = StringToByteArray(engineData.digitalOutputName(i).nameString)
        Next i

        ReDim engineData.digitalInputName(6)
        For i As Integer = 0 To UBound(engineData.digitalInputName)
            Dim tempString As String
            ' Seven input names, "DI #1" to "DI #7", are built the same way as the output names.
            tempString = "DI #" & CStr(i + 1)
            tempString = pad(tempString, 8)
            engineData.digitalInputName(i).nameString = tempString
            engineData.digitalInputName(i).nameArray = StringToByteArray(engineData.digitalInputName(i).nameString)
        Next i

        ReDim engineData.UIextraS(7)
        ReDim engineData.SIextraS(7)

        For i As Integer = 0 To 7
            Dim nameString As String
            nameString = "Anlg #" & CStr(i + 1)
            nameString = pad(nameString, 8)
            engineData.analogChannelName(i).nameString = nameString
            ' Eight analog channels each get a name, a scale of 1.0 and an offset of 0.0. calArray
            ' is derived from calValue right after calValue is set, so the two agree; any later
            ' change to calValue needs calArray rebuilt the same way.
            engineData.analogChannelScale(i).calValue = 1.0F
            engineData.analogChannelOffset(i).calValue = 0.0F
            engineData.analogChannelScale(i).calArray = SingleToByteArray(engineData.analogChannelScale(i).calValue)
            engineData.analogChannelOffset(i).calArray = SingleToByteArray(engineData.analogChannelOffset(i).calValue)
            engineData.analogChannelName(i).nameArray = StringToByteArray(engineData.analogChannelName(i).nameString)
            engineData.analogChannelFilter(i) = 0
        Next

        engineData.airTempFilterType = 0
        engineData.waterTempFilterType = 0
        engineData.mapFilterType = 0
        engineData.tpsFilterType = 0
        engineData.baroFilterType = 0
        engineData.lambdaFilterType = 0

        engineData.frequencyChannelEnable = 0

        ReDim engineData.frequencyChannelName(3)
        ReDim engineData.frequencyChannelScale(3)
        ReDim engineData.frequencyChannelFilter(3)

        For i As Integer = 0 To 3
            Dim tempString As String
            tempString = "Freq #" & CStr(i + 1)
            tempString = pad(tempString, 8)
            engineData.frequencyChannelName(i).nameString = tempString
            ' The four frequency channels follow the same pattern: a padded name, a scale of 1.0
            ' whose byte form is derived immediately, and no filter.
            engineData.frequencyChannelScale(i).calValue = 1.0F
            engineData.frequencyChannelScale(i).calArray = SingleToByteArray(engineData.frequencyChannelScale(i).calValue)
            engineData.frequencyChannelName(i).nameArray = StringToByteArray(engineData.frequencyChannelName(i).nameString)
            engineData.frequencyChannelFilter(i) = 0
        Next

        ' The starting fuel percentages step down through 300, 250, 150 and 105. The priming pulse
        ' is zero time.
        engineData.startingFuelComp1 = PercentToEcuUnits(300)
        engineData.startingFuelComp2 = PercentToEcuUnits(250)
        engineData.startingFuelComp3 = PercentToEcuUnits(150)
        engineData.startingFuelComp4 = PercentToEcuUnits(105)
        engineData.startingFuelRpm = 400
        engineData.startingFuelRevolutions = 100
        engineData.startingFuelPrimingPulse = TimeToEcuUnits(0)
        engineData.startingIgnitionAngle = AngleToEcuUnits(10)
        engineData.startingIgnitionRpm = 400
        engineData.accelFuelCompTpsRateOfChangeMin = PercentToEcuUnits(20)
        engineData.accelFuelCompInitial = PercentToEcuUnits(170)
        engineData.accelFuelCompCounterMax = 5
        engineData.accelFuelCompTpsPercentMin = PercentToEcuUnits(2)
        engineData.accelFuelCompRpm = 7000
        engineData.decelFuelCompRpm = 2450
        engineData.decelFuelCompMinTpsPercent = PercentToEcuUnits(1)
        engineData.decelFuelCompRpmDelta = 250
        engineData.cylinderCompFuelEnable = 0
        engineData.cylinderCompFuelType = CYLINDER_COMP_FUEL_TYPE_RPM

        ReDim engineData.cylinderCompFuelInputArray(3)
        ReDim engineData.cylinderCompFuelValueArray(3, 7)

        For i As Integer = 0 To UBound(engineData.cylinderCompFuelInputArray)
            ' Four input breakpoints, 0, 1000, 2000 and 3000, go against a 4-by-8 value table.
            ' UBound(..., 2) reads the second dimension's upper bound, 7, so every value cell is
            ' set to 100 percent.
            engineData.cylinderCompFuelInputArray(i) = CShort(1000 * i)
            For j As Integer = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                engineData.cylinderCompFuelValueArray(i, j) = CShort(PercentToEcuUnits(100.0F))
            Next
        Next

        ' Nine entries, 0 to 8, each a zero angle.
        ReDim engineData.cylinderCompIgnitionArray(8)

        For i As Integer = 0 To UBound(engineData.cylinderCompIgnitionArray)
            engineData.cylinderCompIgnitionArray(i) = AngleToEcuUnits(0.0F)
        Next

        'init other engineData variables
        ReDim engineData.runningCounter(7)
        ' extraArray has 652 bytes, 0 to 651. The loop zeroes all of them before one range is
        ' overwritten with spaces further down.
        ReDim engineData.extraArray(651)

        For i As Integer = 0 To UBound(engineData.extraArray)
            engineData.extraArray(i) = 0
        Next

        ' Thirteen entries, 0 to 12, all zeroed.
        ReDim engineData.dataAcqSaveList(12)

        'init the save list
        For i As Integer = 0 To UBound(engineData.dataAcqSaveList)
            engineData.dataAcqSaveList(i) = 0
        Next

        engineData.dataAcqUpdateCountMax = 0
        engineData.dataAcqStartCondition = 0
        engineData.dataAcqStartAndOr = 0

        ' Encoding.Unicode is UTF-16 little-endian, so a space becomes the two bytes 0x20 and
        ' 0x00. The loop steps by two from 510 while i stays at or below 649 (i = 510, 512, ...,
        ' 648), writing a pair at i and i + 1. That covers bytes 510 to 649, or 70 characters, and
        ' leaves bytes 650 and 651 and everything below 510 at zero.
        Dim temp As Byte() = System.Text.Encoding.Unicode.GetBytes(" ")
        For i As Integer = 510 To UBound(engineData.extraArray) - 2 Step 2
            engineData.extraArray(i) = temp(0)
            engineData.extraArray(i + 1) = temp(1)
        Next

        ' Injectors and coils get nine counter slots each (0 to 8), digital outputs eleven,
        ' clipping two and sensor ranges sixteen. Each counter array has a matching total array
        ' that is zeroed in the same loop.
        ReDim engineData.injectorOverCurrentCounter(8)
        ReDim engineData.injectorOverCurrentCounterTotal(8)

        For i As Integer = 0 To UBound(engineData.injectorOverCurrentCounter)
            engineData.injectorOverCurrentCounter(i) = 0
            engineData.injectorOverCurrentCounterTotal(i) = 0
        Next

        ReDim engineData.coilOverCurrentCounter(8)
        ReDim engineData.coilOverCurrentCounterTotal(8)

        For i As Integer = 0 To UBound(engineData.coilOverCurrentCounter)
            engineData.coilOverCurrentCounter(i) = 0
            engineData.coilOverCurrentCounterTotal(i) = 0
        Next

        ReDim engineData.digitalOutputOverCurrentCounter(10)
        ReDim engineData.digitalOutputOverCurrentCounterTotal(10)

        For i As Integer = 0 To UBound(engineData.digitalOutputOverCurrentCounter)
            engineData.digitalOutputOverCurrentCounter(i) = 0
            engineData.digitalOutputOverCurrentCounterTotal(i) = 0
        Next

        ReDim engineData.coilInjectorClippedCounter(1)
        ReDim engineData.coilInjectorClippedCounterTotal(1)

        For i As Integer = 0 To UBound(engineData.coilInjectorClippedCounter)
            engineData.coilInjectorClippedCounter(i) = 0
            engineData.coilInjectorClippedCounterTotal(i) = 0
        Next

        ' One fuel angle per rpm breakpoint, since the bound is rpmPoints, just as for rpmArray.
        ReDim engineData.fuelAngleArray(arrayData.rpmPoints)
        For i As Integer = 0 To UBound(engineData.fuelAngleArray)
            engineData.fuelAngleArray(i) = CShort(EcuUnitsToAngle(0))
        Next

        ReDim engineData.sensorOutOfRangeCounters(15)
        ReDim engineData.sensorOutOfRangeCountersTotal(15)

        For i As Integer = 0 To UBound(engineData.sensorOutOfRangeCounters)
            engineData.sensorOutOfRangeCounters(i) = 0
            engineData.sensorOutOfRangeCountersTotal(i) = 0
        Next

        engineData.lambdaDisplayType = 0
        engineData.lambdaPrimaryStochRatio = 1470
        engineData.lambdaSecondaryStochRatio = 1470
        engineData.lambdaMaxLoad = CShort(PercentToEcuUnits(90.0F))
        engineData.lambdaMinLoad = CShort(PercentToEcuUnits(10.0F))
        ' The rpm window runs from 1000 to 10000 and the load window from 10 to 90 percent.
        engineData.lambdaMinRpm = 1000
        engineData.lambdaMaxRpm = 10000
        engineData.lambdaTransport = 10
        engineData.lambdaResponse = 100
        ' The calibration spans 0.68 lambda at 0 V to 1.36 at 5 V. The same False argument is
        ' passed for both ends and for the deadband, so all three are converted the same way.
        engineData.lambdaCal_0V = LambdaToEcuUnits(0.68F, False)
        engineData.lambdaCal_5V = LambdaToEcuUnits(1.36F, False)
        engineData.lambdaCal_1_Lambda_Volt = VoltsToEcuUnits(0.45F, 5.0F)
        engineData.lambdaMaxStfEvents = 10
        engineData.lambdaMaxStf = CShort(PercentToEcuUnits(25.0F))
        engineData.lambdaMaxLtf = CShort(PercentToEcuUnits(25.0F))
        engineData.lambdaLtfStep = CShort(PercentToEcuUnits(1.0F))
        engineData.lambdaStfStep = CShort(PercentToEcuUnits(1.0F))
        engineData.lambdaDeadband = LambdaToEcuUnits(0.05F, False)
        engineData.lambdaMaxTpsRate = 10
        engineData.lambdaMinTemp = frmFuelAngleWindowNumber
        engineData.lambdaStartupDelay = TimeToEcuUnits(10.0F)
        engineData.lambdaStfDeadband = CShort(PercentToEcuUnits(5))
        engineData.floodClearEnable = 0
        engineData.lambdaRpmDeadband = CShort(PercentToEcuUnits(100))
        engineData.lambdaLoadDeadBand = CShort(PercentToEcuUnits(100))
        ' The lambda input bounds are 0.3 V to 4.7 V on a 5.0 V scale.
        engineData.lambdaLowerBounds = CShort(VoltsToEcuUnits(0.3F, 5.0F))
        engineData.lambdaUpperBounds = CShort(VoltsToEcuUnits(4.7F, 5.0F))

        ReDim engineData.basicModeFuelArray(2)
        ReDim engineData.basicModeIgnitionArray(2)

        ' Basic mode starts disabled, with all three fuel and all three ignition entries at zero.
        engineData.basicModeEnable = 0
        engineData.basicModeRevLimitBump = 0
        engineData.basicModeFuelArray(0) = 0
        engineData.basicModeFuelArray(1) = 0
        engineData.basicModeFuelArray(2) = 0
        engineData.basicModeIgnitionArray(0) = 0
        engineData.basicModeIgnitionArray(1) = 0
        engineData.basicModeIgnitionArray(2) = 0
        engineData.fastInterruptDelayIndex = 0
        engineData.fastInterruptType = 0
        ' Traction control starts enabled in slip mode. Only channel 0 is assigned, and the other
        ' three are off.
        engineData.tcType = TC_TYPE_SLIP
        engineData.tcEnable = 1

        ReDim engineData.tcChannel(3)
        ReDim engineData.tcDistance(1)
        ReDim engineData.tcPulses(1)
        ReDim engineData.tcAverageFactor(1)

        engineData.tcChannel(0) = TC_CHANNEL_1
        engineData.tcChannel(1) = TC_CHANNEL_OFF
        engineData.tcChannel(2) = TC_CHANNEL_OFF
        engineData.tcChannel(3) = TC_CHANNEL_OFF
        ' Both wheels start with 12 pulses and a distance of 262.
        engineData.tcPulses(0) = 12
        engineData.tcPulses(1) = 12
        engineData.tcDistance(0) = 262
        engineData.tcDistance(1) = 262
        engineData.tcAverageFactor(0) = 0
        engineData.tcAverageFactor(1) = 0
        engineData.tcDesiredValue = 10
        engineData.tcMaxIgnitionReduction = frmSystemColorsWindowNumber
        engineData.tcMaxIgnitionCutPercent = frmDataAcquisitionChannelWindowNumber
        engineData.tcGainP = 1
        engineData.tcGainI = 0
        engineData.tcCutGainP = 1
        engineData.tcCutGainI = 0
        engineData.tcMinNonDrivenSpeed = 100
        engineData.tcMinTps = CShort(PercentToEcuUnits(5.0F))

        ReDim engineData.cylinderTooth(7)
        ReDim engineData.cylinderOffsetAngle(7)

        ' All eight cylinders start with zero teeth and offsets. Only the first four teeth are
        ' then set, so cylinders 5 to 8 keep 0.
        For i As Integer = 0 To 7
            engineData.cylinderOffsetAngle(i) = 0
            engineData.cylinderTooth(i) = 0
        Next i

        engineData.cylinderTooth(0) = 15
        engineData.cylinderTooth(1) = frmDataAcquisitionWindowNumber
        engineData.cylinderTooth(2) = 3
        engineData.cylinderTooth(3) = 9

        engineData.smallTableFlag = 0

        'init small tables
        engineData.tempSensorResistance = New UShort(3, 2) {}

        ' Four small compensation tables. Each is a 4-row by 8-column array with a 4-entry load
        ' axis and an 8-entry temperature axis.
        ReDim engineData.comp(3)
        For input As Integer = 0 To UBound(engineData.comp)
            engineData.comp(input).array = New Short(3, 7) {}
            engineData.comp(input).loadArray = New Short(3) {}
            engineData.comp(input).tempArray = New Short(7) {}

            'setup the ECT array (in Fahrenheit)
            For col As Integer = 0 To UBound(engineData.comp(input).tempArray)
                ' Column temperatures start at -40 and rise by frmPwm3WindowNumber per column,
                ' each converted with TemperatureToEcuUnits.
                engineData.comp(input).tempArray(col) = TemperatureToEcuUnits(CInt(-40 + (col * frmPwm3WindowNumber)))
            Next

            For row As Integer = 0 To UBound(engineData.comp(input).loadArray)
                ' Load rows start at 80 percent and fall by frmSystemColorsWindowNumber per row.
                engineData.comp(input).loadArray(row) = CShort(PercentToEcuUnits(CSng(80 - (row * frmSystemColorsWindowNumber))))
            Next

            For row As Integer = 0 To UBound(engineData.comp(input).array, 1)
                For col As Integer = 0 To UBound(engineData.comp(input).array, 2)
                    ' Values depend only on the table and the column, so every row of a table
                    ' repeats the same temperature curve. Table 0 falls from 125 percent at column
                    ' 0 to 77 at column 7, and table 1 from 160 to 100. Every other table is
                    ' filled with a zero angle.
                    Select Case input
                        Case 0
                            Select Case col
                                Case 0
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(125))
                                Case 1
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(116))
                                Case 2
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(108))
                                Case 3
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(100))
                                Case 4
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(93.1F))
                                Case 5
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(86.8F))
                                Case 6
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(81))
                                Case 7
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(77))
                            End Select
                        Case 1
                            Select Case col
                                Case 0
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(160))
                                Case 1
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(150))
                                Case 2
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(140))
                                Case 3
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(130))
                                Case 4
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(120))
                                Case 5
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(110))
                                Case 6
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(100))
                                Case 7
                                    engineData.comp(input).array(row, col) = CShort(PercentToEcuUnits(100))
                            End Select
                        Case Else
                            engineData.comp(input).array(row, col) = AngleToEcuUnits(0.0F)
                    End Select
                Next
            Next
        Next

        ReDim engineData.user(7)
        For userIndex As Integer = 0 To UBound(engineData.user)
            ' channelArray and typeArray each get frmIgnitionFactorsWindowNumber entries.
            ' channelArray is numbered from 1, so entry 0 holds 1 and entry 2 holds 3. Every
            ' typeArray entry holds 100 percent.
            ReDim engineData.user(userIndex).channelArray(frmIgnitionFactorsWindowNumber - 1)
            ReDim engineData.user(userIndex).typeArray(frmIgnitionFactorsWindowNumber - 1)
            engineData.user(userIndex).enable = 0
            engineData.user(userIndex).type = USER_TYPE_MODIFY_FUEL
            engineData.user(userIndex).channel = USER_CHANNEL_NONE
            For chan As Integer = 0 To UBound(engineData.user(userIndex).channelArray)
                engineData.user(userIndex).channelArray(chan) = CShort(chan + 1)
                engineData.user(userIndex).typeArray(chan) = CShort(PercentToEcuUnits(100))
            Next
        Next
        ReDim engineData.tcDesiredArray.xArray(7)
        ReDim engineData.tcDesiredArray.yArray(7)
        ReDim engineData.tcDesiredArray.array(7, 7)
        engineData.tcDesiredArray.enable = 0
        engineData.tcDesiredArray.xType = TC_DESIRED_TYPE_TPS
        engineData.tcDesiredArray.yType = TC_DESIRED_TYPE_RPM
        For row As Integer = 0 To 7
            ' Both axes are built by the same loop: xArray runs downward (1000, 900, ..., 300) and
            ' yArray upward (0, 1000, ..., 7000), with row as the index for both.
            engineData.tcDesiredArray.xArray(row) = CShort(1000 - (row * 100))
            engineData.tcDesiredArray.yArray(row) = CShort(1000 * row)
            For col As Integer = 0 To 7
                engineData.tcDesiredArray.array(row, col) = 0
            Next
        Next

        ReDim engineData.pwm(7)
        For i As Integer = 0 To UBound(engineData.pwm)
            ReDim engineData.pwm(i).xArray(7)
            ReDim engineData.pwm(i).yArray(7)
            ReDim engineData.pwm(i).array(7, 7)
            engineData.pwm(i).enable = 0
            engineData.pwm(i).xType = PWM_TYPE_TPS
            engineData.pwm(i).yType = PWM_TYPE_RPM
            For row As Integer = 0 To 7
                engineData.pwm(i).xArray(row) = CShort(1000 - (row * 100))
                engineData.pwm(i).yArray(row) = CShort(1000 * row)
                For col As Integer = 0 To 7
                    ' The eight PWM tables are built like the traction table, but each cell starts
                    ' at 128, half of 256, in line with the 50 percent note.
                    engineData.pwm(i).array(row, col) = 128  '50%
                Next
            Next
        Next

        engineData.dataAcqStartValue = 0
        engineData.dataAcqStartChannel = 0
        engineData.dataAcqStartAndOr = 0
        engineData.dataAcqStartCondition = 0
        engineData.dataAcqUpdateCountMax = 0
        engineData.dataAcqStartGreaterLess = 0

        ' The directory and the file start and end lists get 129 entries (0 to 128), and the page
        ' buffer gets 256.
        ReDim dataAcquisitionDirectory(128)
        ReDim dataAcquisitionPage(255)
        ReDim dataAcquisitionFileStart(128)
        ReDim dataAcquisitionFileEnd(128)
        ReDim dataAcquisitionAnalogName(7)
        ReDim dataAcquisitionAnalogScale(7)
        ReDim dataAcquisitionAnalogOffset(7)
        ReDim dataAcquisitionFrequencyName(3)
        ReDim dataAcquisitionFrequencyScale(3)
        ReDim dataAcquisitionUserChannel(7)
        ReDim dataAcquisitionUserType(7)
        ' Sized from engineData.dataAcqSaveList so both lists keep the same bounds. This relies on
        ' that array having been allocated earlier in this routine.
        ReDim dataAcquisitionSaveList(UBound(engineData.dataAcqSaveList))
        ReDim temperatureArray(255)
        For i As Integer = 0 To UBound(dataAcquisitionAnalogName)
            ' Each name gets 8 bytes, and each scale and offset gets 4 bytes, the size of a
            ' Single.
            ReDim dataAcquisitionAnalogName(i).nameArray(7)    'up to 8 characters
            ReDim dataAcquisitionAnalogScale(i).calArray(3)
            ReDim dataAcquisitionAnalogOffset(i).calArray(3)
        Next

        For i As Integer = 0 To UBound(dataAcquisitionFrequencyName)
            ReDim dataAcquisitionFrequencyName(i).nameArray(7)     'up to 8 characters
            ReDim dataAcquisitionFrequencyScale(i).calArray(3)
        Next

        ' mapFuelCompInit runs only after the MAP compensation arrays above exist.
        mapFuelCompInit()

        ' The temporary buffer has 9216 entries, eight times the 1152 in each per-signal array.
        ReDim triggerDiagnosticsTmpArray(9215)
        ReDim triggerDiagnosticsArrayCrank(1151)
        ReDim triggerDiagnosticsArrayCam(1151)
        ReDim triggerDiagnosticsArrayInjector(1151)
        ReDim triggerDiagnosticsArrayCoil(1151)
        ReDim triggerDiagnosticsArrayStatus(1151)
        ReDim triggerDiagnosticsArrayTooth(1151)
        ReDim triggerDiagnosticArrayRpm(1151)
        For i As Integer = 0 To UBound(triggerDiagnosticsArrayCrank)
            triggerDiagnosticsArrayCrank(i) = 0
            triggerDiagnosticsArrayCam(i) = 0
            If (i And 128) Then
            Else
            End If
            If (i And 64) Then
            Else
            End If
        Next

        'set the startup and ini directories
        startUpDirectory = My.Application.Info.DirectoryPath
        helpFileExists = FileExists(System.IO.Path.Combine(startUpDirectory, HELP_FILE_NAME_CHM))
        ' GetFolderPath returns an empty string when the application data folder is unavailable;
        ' in that case settings go to the program folder instead. Otherwise a fixed subfolder
        ' ending in a backslash is appended and created if it does not exist.
        iniDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        If (iniDirectory <> "") Then
            iniDirectory &= "\Northwind Tuning\"
            If (My.Computer.FileSystem.DirectoryExists(iniDirectory) = True) Then
                'do nothing
            Else
                System.IO.Directory.CreateDirectory(iniDirectory)
            End If
        Else
            iniDirectory = startUpDirectory
        End If

        'init the window positions
        ReDim saveWindow(NUMBER_OF_WINDOWS)
        ' saveWindow has just been reallocated with NUMBER_OF_WINDOWS + 1 entries, discarding any
        ' earlier positions, before ResetWindowPositions runs.
        ResetWindowPositions()

        ' Builds 256 neutral factors. Adding 0.0 or multiplying by 1.0 leaves a value unchanged,
        ' so 42 stays 42.
        ReDim AddSubFactor(255)
        ReDim MultDivideFactor(255)
        For i As Integer = 0 To UBound(AddSubFactor)
            AddSubFactor(i) = 0.0F
            MultDivideFactor(i) = 1.0F
        Next

        'reset the 3D plot parameters
        frm3DFuelPlot.Visible = False
        ' Each of the three plot arrays gets four entries before ResetRealTimePlot runs.
        ReDim realTimePlotChannel(3)
        ReDim realTimePlotMax(3)
        ReDim realTimePlotMin(3)
        ResetRealTimePlot()

        'reset the editing parameters for the lambda and ignition factors table
        frmFuelFactorsIndex = 0
        frmIgnitionFactorsIndex = 0

        ' The version text joins major, minor and build with dots. Minor and build are passed
        ' through frmEthernet.padZeros with a width of 2.
        versionString = versionMajor & "." & frmEthernet.padZeros(versionMinor, 2) & "." & frmEthernet.padZeros(versionBuild, 2)
        If (True) Then
            mainWindowLabel = "garraLio by Northwind Tuning  (Version: " & versionString & ")"
        Else
            mainWindowLabel = "garraLio by Northwind Tuning  (Version: " & versionString & "." & frmEthernet.padZeros(0, 2) & ")"
        End If
        msgBoxTitle = "garraLio"
        dataWindowLabel = "Engine Data"
        setupWindowLabel = "Setup Engine"

        'init system colors
        ReDim FuelArrayMarkerColor(3)
        ReDim IgnitionArrayMarkerColor(3)
        ReDim DesiredLambdaArrayMarkerColor(3)
        ResetSystemColors()

        'init the hardware id (so that the form defaults to diagnostic mode
        hardwareId = HARDWARE_ID_OFFLINE
    End Sub    'InitData
#End Region    'Global Variables

End Module    'frmGlobal
