' Loads a saved tune file from a BinaryReader into the shared arrayData and engineData structures,
' reading fields strictly in the order and width they appear in the stream. The load and RPM axes
' are always read and replace the current axes. Then the fuel, ignition and desired lambda tables
' follow in that order; the index argument picks which of them to keep, and the others are read
' only to advance the stream. Only a full load (index 0) goes on to the long engine configuration
' block and checks the two-byte trailer. Any exception during the read is reported to the user and
' turns into a False result.
Option Explicit On
Imports System.IO
Imports System.IO.Ports


Partial Public Class frmMain
    Inherits Form

#Region " Read "
    ''' <summary>
    ''' Returns True unless an exception is caught or, for a full load, the trailer bytes do not
    ''' match. The index argument selects the part to load: 0 loads everything, 1 only the fuel
    ''' table, 2 only the ignition table, 3 only the desired lambda table. The versionFlag argument
    ''' is not read in this method.
    ''' </summary>
    Private Function ReadData_V_2(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        Dim returnFlag As Boolean
        Dim i As Integer, i16 As UInt16
        Dim sync As Byte, sync2 As Byte
        Dim rpmIndexType As Boolean
        ' The temporary axes are sized from the current in-memory axes, so the file is expected to
        ' hold exactly as many axis entries as the arrays already have. They stay temporary so the
        ' file's axes can be compared with the current ones before they overwrite them.
        Dim tempRpmArray(UBound(arrayData.rpmArray)) As Object
        Dim tempLoadArray(UBound(arrayData.loadArray)) As Object
        Dim diffFlag As myMsgBoxAnswer
        Dim i16Temp As Int16
        ' Stays True unless the Catch block runs or the full-load trailer check fails at the end.
        returnFlag = True
        Try
            ' Starts True, and a mismatch in any single load or RPM entry clears it. It records
            ' only whether the axes changed and does not decide what is loaded.
            rpmIndexType = True
            ' The stream opens with two single-byte type codes and then the axes, load before RPM.
            engineData.loadType = bReader.ReadByte
            engineData.openTimeRangeType = bReader.ReadByte
            For i = 0 To UBound(arrayData.loadArray)
                ' BinaryReader reads each UInt16 as two little-endian bytes, so each axis entry
                ' takes two bytes of the file.
                tempLoadArray(i) = bReader.ReadUInt16()
                If tempLoadArray(i) <> arrayData.loadArray(i) Then rpmIndexType = False
            Next 'load array
            For i = 0 To UBound(arrayData.rpmArray)
                tempRpmArray(i) = bReader.ReadUInt16()
                If tempRpmArray(i) <> arrayData.rpmArray(i) Then rpmIndexType = False
            Next 'rpm array
            ' The warning appears only for a single-table load, because a full load replaces every
            ' table that depends on the axes.
            If index = 3 Or index = 1 Or index = 2 Then
                If rpmIndexType = False Then diffFlag = myMsgBox("Load or RPM Indices were" & Chr(13) & Chr(10) & "different from current." & _
                         "Other tables maybe affected!", myMsgBoxType.Critical)
            End If
            ' The answer from the warning is not checked, so the file's axes replace the current
            ' ones in every case, including when they match.
            For i = 0 To UBound(arrayData.rpmArray)
                arrayData.rpmArray(i) = tempRpmArray(i)
            Next 'rpm array
            For i = 0 To UBound(arrayData.loadArray)
                arrayData.loadArray(i) = tempLoadArray(i)
            Next 'load array
            ' Skips 26 bytes (0 To 25) that sit between the axes and the marker byte.
            For i = 0 To 25
                sync = bReader.ReadByte()
            Next
            ' The marker byte must equal 170. A mismatch only shows a message; reading goes on and
            ' the return value is not affected.
            sync = bReader.ReadByte()
            If sync <> 170 Then MsgBox("File Error")
            ' Each table is stored row by row, with the row running over RPM points and the column
            ' over load points. Both bounds are inclusive, so with rpmPoints = 15 and loadPoints =
            ' 15 a table holds 16 × 16 = 256 UInt16 values, or 512 bytes.
            If index = 0 Or index = 1 Then
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        arrayData.fuel.raw(row, col) = bReader.ReadUInt16()
                    Next ' load array
                Next ' rpm array
            Else
                ' The unwanted table is still read, value by value, so the stream position stays
                ' aligned for the tables that follow.
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        i16 = bReader.ReadUInt16()
                    Next
                Next
            End If
            ' The ignition table always follows the fuel table in the stream, whichever one is
            ' being kept.
            If index = 0 Or index = 2 Then
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        arrayData.ignition.raw(row, col) = bReader.ReadUInt16()
                    Next ' load array
                Next ' rpm array
            Else
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        i16 = bReader.ReadUInt16()
                    Next
                Next
            End If
            ' The desired lambda table is the last of the three tables; after it the single-table
            ' loads stop reading.
            If index = 0 Or index = 3 Then
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        arrayData.desiredLambda.raw(row, col) = bReader.ReadUInt16()
                    Next ' load array
                Next ' rpm array
            Else
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        i16 = bReader.ReadUInt16()
                    Next
                Next
            End If
            ' Only a full load reads the configuration block. Every field below depends on the
            ' exact order and width of the ones before it, so inserting, removing or changing the
            ' read type of any one field shifts everything after it.
            If index = 0 Then
                engineData.systemTempType = bReader.ReadByte
                engineData.systemPressureType = bReader.ReadByte
                engineData.numberOfTachPulsesType = bReader.ReadByte
                engineData.numberOfCylindersType = bReader.ReadByte
                engineData.mapSensorType = bReader.ReadByte
                engineData.tpsSensorType = bReader.ReadByte
                engineData.airTempSensorType = bReader.ReadByte
                engineData.waterTempSensorType = bReader.ReadByte
                engineData.triggerWheelType = bReader.ReadByte
                engineData.triggerSensorType = bReader.ReadByte
                engineData.syncPulsesType = bReader.ReadByte
                engineData.syncSensorType = bReader.ReadByte
                engineData.injectionType = bReader.ReadByte
                engineData.ignitionType = bReader.ReadByte
                ' A single byte between the type codes and the 16-bit settings is read and
                ' discarded.
                sync = bReader.ReadByte
                engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                engineData.tpsSensorMinVolts = bReader.ReadUInt16
                ' Angle fields are read as signed Int16, while most of the neighbouring fields are
                ' unsigned. Both widths are two bytes, but swapping them changes how negative
                ' values come back.
                engineData.triggerReferenceAngle = bReader.ReadInt16
                engineData.minOpenTime = bReader.ReadUInt16
                engineData.peakCurrent = bReader.ReadUInt16
                engineData.holdCurrent = bReader.ReadUInt16
                engineData.fuelAngle = bReader.ReadInt16
                engineData.primaryRevLimitRpm = bReader.ReadUInt16
                engineData.primaryRevLimitType = bReader.ReadUInt16
                engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                engineData.secondaryRevLimitType = bReader.ReadUInt16
                engineData.fuelEnable = bReader.ReadByte
                engineData.fuelCompAirEnable = bReader.ReadByte
                engineData.fuelCompWaterEnable = bReader.ReadByte
                engineData.fuelCompBatteryEnable = bReader.ReadByte
                engineData.fuelCompStartingEnable = bReader.ReadByte
                engineData.fuelCompAccelEnable = bReader.ReadByte
                engineData.fuelCompDecelEnable = bReader.ReadByte
                engineData.ignitionEnable = bReader.ReadByte
                engineData.ignitionCompAirEnable = bReader.ReadByte
                engineData.ignitionCompWaterEnable = bReader.ReadByte
                engineData.ignitionCompStartingEnable = bReader.ReadByte
                engineData.startingFuelComp1 = bReader.ReadUInt16
                engineData.startingFuelComp2 = bReader.ReadUInt16
                engineData.startingFuelComp3 = bReader.ReadUInt16
                engineData.startingFuelComp4 = bReader.ReadUInt16
                engineData.startingFuelRevolutions = bReader.ReadUInt16
                engineData.startingFuelRpm = bReader.ReadUInt16
                engineData.startingFuelPrimingPulse = bReader.ReadUInt16
                engineData.startingIgnitionAngle = bReader.ReadInt16
                engineData.startingIgnitionRpm = bReader.ReadUInt16
                engineData.accelFuelCompTpsRateOfChangeMin = bReader.ReadUInt16
                engineData.accelFuelCompInitial = bReader.ReadUInt16
                engineData.accelFuelCompCounterMax = bReader.ReadUInt16
                engineData.accelFuelCompTpsPercentMin = bReader.ReadUInt16
                engineData.accelFuelCompRpm = bReader.ReadUInt16
                engineData.decelFuelCompRpm = bReader.ReadUInt16
                engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                engineData.decelFuelCompRpmDelta = bReader.ReadUInt16
                ' These loop bounds come from the current in-memory array lengths. If one of those
                ' arrays is resized, the number of bytes consumed here changes and every later
                ' field moves.
                For i = 0 To UBound(engineData.chargeTimeArray)
                    engineData.chargeTimeArray(i) = bReader.ReadUInt16
                Next 'i
                For i = 0 To UBound(engineData.batteryFuelCompArray)
                    engineData.batteryFuelCompArray(i) = bReader.ReadUInt16
                Next 'i
                ' The cylinder ignition compensation block appears twice in the stream. The first
                ' copy is read as UInt16 and discarded, and only the second copy, read as signed,
                ' is stored.
                For i = 0 To UBound(engineData.cylinderCompIgnitionArray)
                    i16 = bReader.ReadUInt16
                Next 'i
                For i = 0 To UBound(engineData.cylinderCompIgnitionArray)
                    engineData.cylinderCompIgnitionArray(i) = bReader.ReadInt16
                Next 'i
                ' Skips eight reserved bytes that come before the digital output types.
                For i = 0 To 7
                    sync = bReader.ReadByte
                Next
                For i = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(i) = bReader.ReadByte
                Next 'i
                For i = 0 To UBound(engineData.digitalOutputValues)
                    engineData.digitalOutputValues(i) = bReader.ReadInt16
                Next 'i
                For i = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(i) = bReader.ReadByte
                Next 'i
                For i = 0 To UBound(engineData.extraArray)
                    engineData.extraArray(i) = bReader.ReadByte
                Next 'i
                ' Reads 8 × 17 = 136 Int16 values (272 bytes) and discards them, to step over a
                ' block that is not kept.
                For i = 0 To 7
                    For j = 0 To 16
                        i16Temp = bReader.ReadInt16
                    Next
                Next
                engineData.iacEnable = bReader.ReadByte
                engineData.iacPolarity = bReader.ReadByte
                engineData.iacType = bReader.ReadByte
                engineData.iacGainP = bReader.ReadInt16
                ' An Int16 between iacGainP and iacDesiredPositionStart is read and dropped;
                ' another one is dropped after iacRpmDeadBand below.
                i16Temp = bReader.ReadInt16
                engineData.iacDesiredPositionStart = bReader.ReadInt16
                engineData.iacDesiredPositionPark = bReader.ReadInt16
                engineData.iacDesiredPositionMin = bReader.ReadInt16
                engineData.iacDesiredPositionMax = bReader.ReadInt16
                engineData.iacIdleRpm0 = bReader.ReadInt16
                engineData.iacIdleRpm1 = bReader.ReadInt16
                engineData.iacRpmStart = bReader.ReadInt16
                engineData.iacTpsPercent = bReader.ReadInt16
                engineData.iacRpmDeadBand = bReader.ReadInt16
                i16Temp = bReader.ReadInt16
                engineData.everOtherRevOpenTime = bReader.ReadUInt16
                engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                engineData.peakAndHoldEnable = bReader.ReadByte
                ' Only entries 0 to 3 of the save list are stored at this point; entries 4 to 8
                ' come much later in the stream, after the PWM tables.
                engineData.dataAcqSaveList(0) = bReader.ReadByte
                engineData.dataAcqSaveList(1) = bReader.ReadByte
                engineData.dataAcqSaveList(2) = bReader.ReadByte
                engineData.dataAcqSaveList(3) = bReader.ReadByte
                engineData.iacDesiredPositionManual = bReader.ReadInt16
                engineData.iacManualFlag = bReader.ReadByte
                engineData.yfzConfig = bReader.ReadByte
                engineData.barometerType = bReader.ReadByte
                engineData.barometerChannel = bReader.ReadByte
                engineData.barometerLatch = bReader.ReadByte
                engineData.fuelCompBaroEnable = bReader.ReadByte
                engineData.ignitionCompBaroEnable = bReader.ReadByte
                ' lambdaEnable is read here and read again after the sync settings below; that
                ' later read sets the value that remains.
                engineData.lambdaEnable = bReader.ReadByte
                For i = 0 To UBound(engineData.baroFuelCompArray)
                    engineData.baroFuelCompArray(i) = bReader.ReadUInt16
                Next 'i
                For i = 0 To UBound(engineData.baroIgnCompArray)
                    engineData.baroIgnCompArray(i) = bReader.ReadInt16
                Next 'i
                ' The three swapped tables use the same row-by-row RPM-by-load layout as the main
                ' tables. Only a full load reads them, because a single-table load stops before
                ' this block.
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        arrayData.fuelSwapped(row, col) = bReader.ReadUInt16()
                    Next
                Next
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        arrayData.ignitionSwapped(row, col) = bReader.ReadUInt16()
                    Next
                Next
                For row = 0 To arrayData.rpmPoints
                    For col = 0 To arrayData.loadPoints
                        arrayData.desiredLambdaSwapped(row, col) = bReader.ReadUInt16()
                    Next
                Next
                engineData.triggerPolarityType = bReader.ReadByte
                engineData.triggerPeakType = bReader.ReadByte
                engineData.syncPolarityType = bReader.ReadByte
                engineData.syncPeakType = bReader.ReadByte
                engineData.lambdaSensorType = bReader.ReadByte
                engineData.lambdaSensorChannel = bReader.ReadByte
                engineData.lambdaEnable = bReader.ReadByte
                engineData.lambdaTransport = bReader.ReadUInt16()
                engineData.lambdaResponse = bReader.ReadUInt16()
                engineData.lambdaCal_0V = bReader.ReadUInt16()
                engineData.lambdaCal_5V = bReader.ReadUInt16()
                engineData.lambdaCal_1_Lambda_Volt = bReader.ReadUInt16()
                engineData.lambdaMaxStfEvents = bReader.ReadUInt16()
                engineData.lambdaMaxStf = bReader.ReadInt16
                engineData.lambdaMaxLtf = bReader.ReadInt16
                engineData.lambdaLtfStep = bReader.ReadInt16
                engineData.lambdaStfStep = bReader.ReadInt16
                engineData.lambdaDeadband = bReader.ReadInt16
                engineData.lambdaMaxTpsRate = bReader.ReadInt16
                engineData.lambdaMinTemp = bReader.ReadInt16
                engineData.floodClearEnable = bReader.ReadByte()
                engineData.lambdaRpmDeadband = bReader.ReadInt16()
                engineData.lambdaLoadDeadBand = bReader.ReadInt16()
                engineData.lambdaStartupDelay = bReader.ReadUInt16()
                engineData.lambdaStfDeadband = bReader.ReadInt16()
                engineData.primaryRevLimitDeadband = bReader.ReadUInt16()
                engineData.secondaryRevLimitDeadband = bReader.ReadUInt16()
                engineData.dataAcqStartChannel = bReader.ReadByte()
                engineData.dataAcqStartAndOr = bReader.ReadByte()
                engineData.dataAcqStartCondition = bReader.ReadByte()
                engineData.dataAcqUpdateCountMax = bReader.ReadByte()
                ' Each of the 8 analog channels takes 16 bytes. First come 8 name bytes, turned
                ' into nameString once all of them are read. Then come 4 pairs of bytes, with
                ' scale byte j read before offset byte j, so the scale and offset bytes alternate
                ' in the file.
                For i = 0 To 7
                    For j = 0 To 7
                        engineData.analogChannelName(i).nameArray(j) = bReader.ReadByte()
                    Next j
                    engineData.analogChannelName(i).nameString = ByteArrayToString(engineData.analogChannelName(i).nameArray)
                    For j = 0 To 3
                        engineData.analogChannelScale(i).calArray(j) = bReader.ReadByte
                        engineData.analogChannelOffset(i).calArray(j) = bReader.ReadByte
                    Next j
                Next
                engineData.frequencyChannelEnable = bReader.ReadByte()
                ' The single enable byte is followed by 4 frequency channels of 12 bytes each: 8
                ' name bytes and then 4 scale bytes, with no offset bytes.
                For i = 0 To 3
                    For j = 0 To 7
                        engineData.frequencyChannelName(i).nameArray(j) = bReader.ReadByte()
                    Next j
                    engineData.frequencyChannelName(i).nameString = ByteArrayToString(engineData.frequencyChannelName(i).nameArray)
                    For j = 0 To 3
                        engineData.frequencyChannelScale(i).calArray(j) = bReader.ReadByte
                    Next j
                Next
                engineData.tpsSensorLowerBounds = bReader.ReadInt16()
                engineData.tpsSensorUpperBounds = bReader.ReadInt16()
                engineData.airTempLowerBounds = bReader.ReadInt16()
                engineData.airTempUpperBounds = bReader.ReadInt16()
                engineData.waterTempLowerBounds = bReader.ReadInt16()
                engineData.waterTempUpperBounds = bReader.ReadInt16()
                engineData.mapSensorLowerBounds = bReader.ReadInt16()
                engineData.mapSensorUpperBounds = bReader.ReadInt16()
                engineData.barometerLowerBounds = bReader.ReadInt16()
                engineData.barometerUpperBounds = bReader.ReadInt16()
                engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte()
                ' The 8 peak-and-hold entries are interleaved: for each entry the delay, duty and
                ' flyback values are read in turn, so the file holds 24 UInt16 values in that
                ' order.
                For i = 0 To 7
                    engineData.peakAndHoldDelay(i) = bReader.ReadUInt16()
                    engineData.peakAndHoldDuty(i) = bReader.ReadUInt16()
                    engineData.peakAndHoldFlyback(i) = bReader.ReadUInt16()
                Next
                engineData.basicModeEnable = bReader.ReadByte()
                engineData.basicModeRevLimitBump = bReader.ReadByte()
                ' The basic-mode fuel and ignition values alternate, one pair per step, over 3
                ' steps.
                For i = 0 To 2
                    engineData.basicModeFuelArray(i) = bReader.ReadInt16()
                    engineData.basicModeIgnitionArray(i) = bReader.ReadInt16()
                Next
                engineData.stagedEnable = bReader.ReadByte()
                engineData.stagedLoadIndex = bReader.ReadByte()
                engineData.stagedRpmIndex = bReader.ReadByte()
                engineData.boostRevLimitType = bReader.ReadUInt16()
                engineData.boostRevLimitMap = bReader.ReadUInt16()
                engineData.boostRevLimitDeadband = bReader.ReadUInt16()
                engineData.fastInterruptType = bReader.ReadByte()
                engineData.fastInterruptDelayIndex = bReader.ReadByte()
                engineData.pwmFrequencyIndexA = bReader.ReadByte()
                engineData.pwmFrequencyIndexB = bReader.ReadByte()
                ' The index parameter is reused here as the PWM loop counter. Its value as a load
                ' selector is not needed again, because everything after this point belongs to the
                ' full load.
                For index = 0 To UBound(engineData.pwm)
                    engineData.pwm(index).enable = bReader.ReadByte
                    engineData.pwm(index).xType = bReader.ReadByte
                    engineData.pwm(index).yType = bReader.ReadByte
                    ' Each x entry is followed straight away by the y entry with the same
                    ' subscript, so yArray must be at least as long as xArray. The byte grid after
                    ' it is read row by row using the array's own bounds.
                    For i = 0 To UBound(engineData.pwm(index).xArray)
                        engineData.pwm(index).xArray(i) = bReader.ReadInt16
                        engineData.pwm(index).yArray(i) = bReader.ReadInt16
                    Next 'i
                    For row = 0 To UBound(engineData.pwm(index).array, 1)
                        For col = 0 To UBound(engineData.pwm(index).array, 2)
                            engineData.pwm(index).array(row, col) = bReader.ReadByte()
                        Next
                    Next
                Next
                ' These are the remaining save list entries, 4 to 8, which go with the four read
                ' earlier.
                engineData.dataAcqSaveList(4) = bReader.ReadByte()
                engineData.dataAcqSaveList(5) = bReader.ReadByte()
                engineData.dataAcqSaveList(6) = bReader.ReadByte()
                engineData.dataAcqSaveList(7) = bReader.ReadByte()
                engineData.dataAcqSaveList(8) = bReader.ReadByte()
                engineData.engineType = bReader.ReadByte()
                engineData.modelType = bReader.ReadByte()
                ' Each compensation record holds its load axis, then its temperature axis, then
                ' its grid read row by row, all as Int16. The sizes come from the in-memory
                ' arrays.
                For i = 0 To UBound(engineData.comp)
                    For col = 0 To UBound(engineData.comp(i).loadArray)
                        engineData.comp(i).loadArray(col) = bReader.ReadInt16
                    Next
                    For col = 0 To UBound(engineData.comp(i).tempArray)
                        engineData.comp(i).tempArray(col) = bReader.ReadInt16
                    Next
                    For row = 0 To UBound(engineData.comp(i).array, 1)
                        For col = 0 To UBound(engineData.comp(i).array, 2)
                            engineData.comp(i).array(row, col) = bReader.ReadInt16()
                        Next
                    Next
                Next

                For i = 0 To UBound(engineData.fuelAngleArray)
                    engineData.fuelAngleArray(i) = bReader.ReadInt16
                Next

                For i = 0 To UBound(engineData.UIextraS)
                    engineData.UIextraS(i) = bReader.ReadUInt16
                Next 'i

                For i = 0 To UBound(engineData.SIextraS)
                    engineData.SIextraS(i) = bReader.ReadInt16
                Next 'i
                engineData.user1TempSensorType = bReader.ReadByte
                engineData.user2TempSensorType = bReader.ReadByte
                ' The temperature sensor resistances form a 4 × 3 block read row by row: three
                ' UInt16 values for each of four sensors.
                For i = 0 To 3
                    For j = 0 To 2
                        engineData.tempSensorResistance(i, j) = bReader.ReadUInt16
                    Next
                Next
                ' Each of the 4 analog cut entries is stored as channel byte, type byte, then two
                ' Int16 cut points, for 6 bytes per entry.
                For i = 0 To 3
                    engineData.analogCutChannel(i) = bReader.ReadByte
                    engineData.analogCutType(i) = bReader.ReadByte
                    For j = 0 To 1
                        engineData.analogCutPoints(i, j) = bReader.ReadInt16
                    Next
                Next
                engineData.userTempEnable = bReader.ReadByte
                engineData.mapSensorUpperCal = bReader.ReadInt16
                engineData.mapSensorLowerCal = bReader.ReadInt16
                engineData.barometerUpperCal = bReader.ReadInt16
                engineData.barometerLowerCal = bReader.ReadInt16
                engineData.ignitionAngleMax = bReader.ReadInt16
                engineData.ignitionAngleMin = bReader.ReadInt16
                engineData.dataAcqStartValue = bReader.ReadInt16
                engineData.dataAcqStartGreaterLess = bReader.ReadByte
                engineData.tcType = bReader.ReadByte
                engineData.tcEnable = bReader.ReadByte
                ' The traction control channels take four single bytes, followed by pulses and
                ' average factors for two inputs only.
                engineData.tcChannel(0) = bReader.ReadByte
                engineData.tcChannel(1) = bReader.ReadByte
                engineData.tcChannel(2) = bReader.ReadByte
                engineData.tcChannel(3) = bReader.ReadByte
                engineData.tcPulses(0) = bReader.ReadByte
                engineData.tcPulses(1) = bReader.ReadByte
                engineData.tcDistance(0) = bReader.ReadUInt16
                engineData.tcDistance(1) = bReader.ReadUInt16
                engineData.tcAverageFactor(0) = bReader.ReadByte
                engineData.tcAverageFactor(1) = bReader.ReadByte
                engineData.tcDesiredValue = bReader.ReadInt16
                engineData.tcMaxIgnitionReduction = bReader.ReadInt16
                engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
                engineData.tcGainP = bReader.ReadInt16
                engineData.tcGainI = bReader.ReadInt16
                engineData.tcCutGainP = bReader.ReadInt16
                engineData.tcCutGainI = bReader.ReadInt16
                engineData.smallTableFlag = bReader.ReadByte()
                ' Eight tooth bytes are followed by eight offset-angle bytes. Both are single
                ' bytes, so an offset angle here cannot go beyond 0 to 255.
                engineData.cylinderTooth(0) = bReader.ReadByte()
                engineData.cylinderTooth(1) = bReader.ReadByte()
                engineData.cylinderTooth(2) = bReader.ReadByte()
                engineData.cylinderTooth(3) = bReader.ReadByte()
                engineData.cylinderTooth(4) = bReader.ReadByte()
                engineData.cylinderTooth(5) = bReader.ReadByte()
                engineData.cylinderTooth(6) = bReader.ReadByte()
                engineData.cylinderTooth(7) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(0) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(1) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(2) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(3) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(4) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(5) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(6) = bReader.ReadByte()
                engineData.cylinderOffsetAngle(7) = bReader.ReadByte()
                ' In the stream the upper lambda bound comes before the lower one, which is the
                ' reverse of the order used for the sensor bounds above.
                engineData.lambdaUpperBounds = bReader.ReadInt16
                engineData.lambdaLowerBounds = bReader.ReadInt16
                engineData.syncTooth = bReader.ReadByte()
                engineData.airTempFilterType = bReader.ReadByte()
                engineData.waterTempFilterType = bReader.ReadByte()
                engineData.mapFilterType = bReader.ReadByte()
                engineData.tpsFilterType = bReader.ReadByte()
                engineData.baroFilterType = bReader.ReadByte()
                engineData.lambdaFilterType = bReader.ReadByte()
                ' One filter byte per analog channel follows the filter bytes for the fixed
                ' sensors, 8 in total.
                engineData.analogChannelFilter(0) = bReader.ReadByte()
                engineData.analogChannelFilter(1) = bReader.ReadByte()
                engineData.analogChannelFilter(2) = bReader.ReadByte()
                engineData.analogChannelFilter(3) = bReader.ReadByte()
                engineData.analogChannelFilter(4) = bReader.ReadByte()
                engineData.analogChannelFilter(5) = bReader.ReadByte()
                engineData.analogChannelFilter(6) = bReader.ReadByte()
                engineData.analogChannelFilter(7) = bReader.ReadByte()
                ' Skips 126 reserved bytes (0 To 125) that lie between the last setting and the
                ' trailer.
                For i = 0 To 125
                    sync = bReader.ReadByte
                Next
                sync = bReader.ReadByte
                sync2 = bReader.ReadByte
                ' A full load counts as successful only if the two trailing bytes are 85 and then
                ' 170, in that order. A mismatch makes the method return False, with no message
                ' shown.
                If sync = 85 And sync2 = 170 Then returnFlag = True Else returnFlag = False
                ' This is called only after extraArray and the rest of the block have been read,
                ' and it runs whether or not the trailer matched.
                frmEthernet.decodeExtraArray()
            End If
        Catch
            Dim message As String
            message = "An error has occured while reading your file." & Chr(13) & Chr(10) & "Please resave the file and try to load it again."
            ' Unlike the marker check, this path both tells the user and makes the method return
            ' False.
            myMsgBox(message, myMsgBoxType.Critical)
            returnFlag = False
        End Try
        Return returnFlag
    End Function

#End Region


End Class
