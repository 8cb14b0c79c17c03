''' <summary>
''' Declares the value-type records that the program shares for engine tables, configuration
''' settings, live readings, graph plots and window layouts, plus two enums for a custom message
''' box. None of them holds logic. Nesting ties them together: arrayDataType holds three
''' engineArrayType grids, and engineDataType holds arrays of userType, pwmType, compType and the
''' name and calibration records. Every array field is declared without bounds, so it stays Nothing
''' until code sizes it with ReDim or assigns an array. Assigning one of these structures copies its
''' scalar fields but only the references to its arrays, so both copies then read and write the same
''' array contents.
''' </summary>
Public Structure engineArrayType
    ''' <summary>
    ''' raw and cal are separate arrays with no shared bounds, so code that resizes one has to give
    ''' the other matching bounds before reading cells by the same index; raw can only hold 0 to
    ''' 65535.
    ''' </summary>
    Dim raw(,) As UInt16
    Dim cal(,) As Single
    Dim format As String
    ''' <summary>
    ''' Color is itself a structure, so each element of a freshly sized grid starts as Color.Empty
    ''' rather than Nothing.
    ''' </summary>
    Dim backgroundColor(,) As Drawing.Color
End Structure


''' <summary>
''' Every element is a Short, limited to -32768 through 32767; with default overflow checks, storing
''' 40000 in any of these arrays raises an OverflowException.
''' </summary>
Public Structure compType
    Dim array(,) As Short
    Dim loadArray() As Short
    Dim tempArray() As Short
End Structure

''' <summary>
''' Each Swapped grid has the same element type as the grid it sits beside: UInt16 for fuel,
''' ignition and desired lambda, and Short for lambda correction.
''' </summary>
Public Structure arrayDataType
    Dim fuel As engineArrayType
    Dim ignition As engineArrayType
    Dim desiredLambda As engineArrayType
    Dim lambdaCorrectionArray(,) As Short
    Dim infoStringArray() As Byte
    Dim infoString As String
    Dim passwordArray() As Byte
    Dim passwordGuessArray() As Byte
    ''' <summary>
    ''' As a Byte, the point count ranges from 0 to 255, and nothing here ties it to the lengths of
    ''' rpmLabels or rpmArray, so code that changes one must keep the others in step.
    ''' </summary>
    Dim rpmPoints As Byte
    Dim rpmFormat As String
    Dim rpmLabels() As String
    Dim rpmArray() As UInt16
    ''' <summary>
    ''' rpmMax and rpmMin are Single while rpmArray holds UInt16, so comparing them against array
    ''' entries converts the integers to Single.
    ''' </summary>
    Dim rpmMax As Single
    Dim rpmMin As Single
    ''' <summary>
    ''' loadPoints follows the same 0 to 255 limit as rpmPoints and is equally unlinked to
    ''' loadLabels and loadArray.
    ''' </summary>
    Dim loadPoints As Byte
    Dim loadFormat As String
    Dim loadLabels() As String
    Dim loadArray() As UInt16
    Dim fuelSwapped(,) As UInt16
    Dim ignitionSwapped(,) As UInt16
    Dim desiredLambdaSwapped(,) As UInt16
    Dim lambdaCorrectionSwapped(,) As Short

End Structure

''' <summary>
''' All four indexes are Bytes, so a label or data position above 255 cannot be stored here.
''' </summary>
Public Structure cellType
    Dim rowLabel As Byte
    Dim colLabel As Byte
    Dim rowData As Byte
    Dim colData As Byte
End Structure

''' <summary>
''' Each low and high index pair is a Byte, holding a range of table positions from 0 to 255.
''' </summary>
Public Structure cursorDataType
    Dim rpmIndexLow As Byte
    Dim rpmIndexHigh As Byte
    Dim loadIndexLow As Byte
    Dim loadIndexHigh As Byte
End Structure

''' <summary>
''' Most switches and selectors are Byte rather than Boolean, so any value from 0 to 255 can be
''' stored, and code that reads them must decide how to treat values other than 0 and 1.
''' </summary>
Public Structure engineDataType
    Dim systemTempType As Byte
    Dim systemPressureType As Byte
    Dim loadType As Byte
    Dim numberOfTachPulsesType As Byte
    Dim numberOfCylindersType As Byte
    Dim mapSensorType As Byte
    ''' <summary>
    ''' The map bounds and calibration points are signed Shorts, so they can hold negative values
    ''' down to -32768.
    ''' </summary>
    Dim mapSensorLowerBounds As Short
    Dim mapSensorUpperBounds As Short
    Dim mapSensorLowerCal As Short
    Dim mapSensorUpperCal As Short
    Dim barometerType As Byte
    Dim barometerChannel As Byte
    Dim barometerLatch As Byte
    Dim barometerLowerBounds As Short
    Dim barometerUpperBounds As Short
    Dim barometerUpperCal As Short
    Dim barometerLowerCal As Short
    Dim tpsSensorType As Byte
    Dim tpsSensorLowerBounds As Short
    Dim tpsSensorUpperBounds As Short
    ''' <summary>
    ''' The TPS voltages are unsigned UInt16 while the TPS bounds above are signed Shorts, so mixing
    ''' them in arithmetic widens both operands.
    ''' </summary>
    Dim tpsSensorMaxVolts As UInt16
    Dim tpsSensorMinVolts As UInt16
    Dim airTempSensorType As Byte
    Dim airTempLowerBounds As Short
    Dim airTempUpperBounds As Short
    Dim waterTempSensorType As Byte
    Dim waterTempLowerBounds As Short
    Dim waterTempUpperBounds As Short
    Dim triggerWheelType As Byte
    Dim triggerSensorType As Byte
    Dim triggerPolarityType As Byte
    Dim triggerPeakType As Byte
    Dim syncPulsesType As Byte
    Dim syncSensorType As Byte
    Dim syncTooth As Byte
    Dim syncPolarityType As Byte
    Dim syncPeakType As Byte
    Dim injectionType As Byte
    Dim openTimeRangeType As Byte
    Dim ignitionType As Byte
    Dim smartCoilEnable As Byte
    Dim triggerReferenceAngle As Short
    Dim minOpenTime As UInt16
    Dim peakCurrent As UInt16
    Dim holdCurrent As UInt16
    Dim peakAndHoldEnable As Byte
    Dim peakAndHoldAdaptiveEnable As Byte
    ''' <summary>
    ''' These three peak-and-hold arrays are sized independently, with no count field beside them.
    ''' </summary>
    Dim peakAndHoldDelay() As UInt16
    Dim peakAndHoldDuty() As UInt16
    Dim peakAndHoldFlyback() As UInt16
    Dim stagedEnable As Byte
    Dim stagedLoadIndex As Byte
    Dim stagedRpmIndex As Byte
    Dim everyOtherRevOpenTimeEnable As Byte
    Dim everOtherRevOpenTime As UInt16

    Dim chargeTimeArray() As UInt16
    Dim fuelAngle As Short
    Dim fuelAngleArray() As Short
    Dim primaryRevLimitRpm As UInt16
    Dim primaryRevLimitType As UInt16
    Dim primaryRevLimitDeadband As UInt16
    Dim secondaryRevLimitRpm As UInt16
    Dim secondaryRevLimitType As UInt16
    Dim secondaryRevLimitDeadband As UInt16
    Dim boostRevLimitMap As UInt16
    Dim boostRevLimitType As UInt16
    Dim boostRevLimitDeadband As UInt16


    Dim fuelEnable As Byte
    Dim fuelCompAirEnable As Byte
    Dim fuelCompWaterEnable As Byte
    Dim fuelCompBatteryEnable As Byte
    Dim fuelCompStartingEnable As Byte
    Dim fuelCompAccelEnable As Byte
    Dim fuelCompDecelEnable As Byte
    Dim fuelCompBaroEnable As Byte
    Dim fuelCompMapEnable As Byte

    Dim ignitionEnable As Byte
    Dim ignitionCompAirEnable As Byte
    Dim ignitionCompWaterEnable As Byte
    Dim ignitionCompStartingEnable As Byte
    Dim ignitionCompBaroEnable As Byte
    Dim ignitionCompMapEnable As Byte

    ''' <summary>
    ''' Beside each compensation array sits a Byte point count; nothing here links the count to the
    ''' array length, so the two can disagree.
    ''' </summary>
    Dim baroFuelCompArray() As UInt16
    Dim baroFuelCompPoints As Byte

    Dim baroIgnCompArray() As Short
    Dim baroIgnCompPoints As Byte

    Dim mapCompIgnitionArray() As Short
    Dim mapCompMapArray() As Short
    Dim mapCompFuelArray() As Short
    Dim mapCompPoints As Byte

    Dim batteryFuelCompArray() As UInt16
    Dim batteryFuelCompPoints As Byte

    Dim startingFuelComp1 As UInt16
    Dim startingFuelComp2 As UInt16
    Dim startingFuelComp3 As UInt16
    Dim startingFuelComp4 As UInt16
    Dim startingFuelRevolutions As UInt16
    Dim startingFuelRpm As UInt16
    Dim startingFuelPrimingPulse As UInt16
    Dim startingIgnitionAngle As Short
    Dim startingIgnitionRpm As UInt16

    Dim accelFuelCompType As Byte
    Dim accelFuelCompTpsRateOfChangeMin As UInt16
    Dim accelFuelCompInitial As UInt16
    Dim accelFuelCompCounterMax As UInt16
    Dim accelFuelCompTpsPercentMin As UInt16
    Dim accelFuelCompRpm As UInt16

    Dim decelFuelCompRpm As UInt16
    Dim decelFuelCompMinTpsPercent As UInt16
    Dim decelFuelCompRpmDelta As UInt16

    Dim cylinderCompFuelEnable As Byte
    Dim cylinderCompFuelType As Byte
    Dim cylinderCompIgnitionArray() As Short
    Dim cylinderCompFuelInputArray() As Short
    ''' <summary>
    ''' The fuel values form a two-dimensional Short grid, while the ignition and input
    ''' compensations beside it are one-dimensional.
    ''' </summary>
    Dim cylinderCompFuelValueArray(,) As Short

    Dim digitalOutputType() As Byte
    Dim digitalOutputValues() As Short

    Dim digitalInputType() As Byte
    Dim digitalInputDirection As Byte
    Dim digitalInputFixedAdvance() As Short

    Dim extraArray() As Byte
    Dim dataAcqSaveList() As Byte
    Dim stuckInjectorCounter As UInt16

    ''' <summary>
    ''' Each per-channel counter is a Byte paired with a UInt16 total; with default overflow checks,
    ''' adding 1 to a counter already at 255 raises an OverflowException instead of wrapping to 0.
    ''' </summary>
    Dim injectorOverCurrentCounter() As Byte
    Dim injectorOverCurrentCounterTotal() As UInt16
    Dim coilOverCurrentCounter() As Byte
    Dim coilOverCurrentCounterTotal() As UInt16
    Dim digitalOutputOverCurrentCounter() As Byte
    Dim digitalOutputOverCurrentCounterTotal() As UInt16
    Dim coilInjectorClippedCounter() As Byte
    Dim coilInjectorClippedCounterTotal() As UInt16
    Dim sensorOutOfRangeCounters() As Byte
    Dim sensorOutOfRangeCountersTotal() As UInt16
    Dim powerOnCounter As UInt16
    Dim runningCounter() As Byte

    Dim iacEnable As Byte
    Dim iacPolarity As Byte
    Dim iacRpmFilterType As Byte
    Dim iacStartTime As UInt16
    Dim iacUpdateRate As UInt16

    Dim iacType As Byte
    Dim iacGainP As Short
    Dim iacDesiredPositionStart As Short
    Dim iacDesiredPositionPark As Short
    Dim iacDesiredPositionMin As Short
    Dim iacDesiredPositionMax As Short
    Dim iacIdleRpm0 As Short
    Dim iacIdleRpm1 As Short

    Dim iacRpmStart As Short
    Dim iacTpsPercent As Short

    Dim iacRpmDeadBand As Short
    Dim iacRpmBump() As Short

    Dim iacDesiredPositionManual As Short
    Dim iacManualFlag As Byte

    Dim yfzConfig As Byte

    Dim lambdaDisplayType As Byte
    Dim lambdaPrimaryStochRatio As UInt16
    Dim lambdaSecondaryStochRatio As UInt16
    Dim lambdaMinLoad As Short
    Dim lambdaMaxLoad As Short
    Dim lambdaMinRpm As Short
    Dim lambdaMaxRpm As Short
    Dim lambdaLowerBounds As Short
    Dim lambdaUpperBounds As Short
    Dim lambdaSensorType As Byte
    Dim lambdaSensorChannel As Byte
    Dim lambdaEnable As Byte
    Dim lambdaTransport As UInt16
    Dim lambdaResponse As UInt16
    Dim lambdaCal_0V As UInt16
    Dim lambdaCal_5V As UInt16
    Dim lambdaCal_1_Lambda_Volt As UInt16
    Dim lambdaMaxStfEvents As UInt16
    Dim lambdaMaxStf As Short
    Dim lambdaMaxLtf As Short
    Dim lambdaLtfStep As Short
    Dim lambdaStfStep As Short
    Dim lambdaDeadband As Short
    Dim lambdaMaxTpsRate As Short
    Dim lambdaMinTemp As Short
    Dim lambdaRpmDeadband As Short
    Dim lambdaLoadDeadBand As Short
    Dim lambdaStartupDelay As UInt16
    Dim lambdaStfDeadband As Short
    Dim floodClearEnable As Byte

    Dim dataAcqStartValue As Short
    Dim dataAcqStartChannel As Byte
    Dim dataAcqStartAndOr As Byte
    Dim dataAcqStartCondition As Byte
    Dim dataAcqUpdateCountMax As Byte
    Dim dataAcqStartGreaterLess As Byte

    Dim airTempFilterType As Byte
    Dim waterTempFilterType As Byte
    Dim mapFilterType As Byte
    Dim tpsFilterType As Byte
    Dim baroFilterType As Byte
    Dim lambdaFilterType As Byte

    Dim analogChannelFilter() As Byte
    ''' <summary>
    ''' Names and calibrations are arrays of records, so each element carries both a byte form and a
    ''' text or number form.
    ''' </summary>
    Dim digitalInputName() As analogNameType
    Dim digitalOutputName() As analogNameType

    Dim analogChannelName() As analogNameType
    Dim analogChannelScale() As analogCalType
    Dim analogChannelOffset() As analogCalType

    Dim frequencyChannelFilter() As Byte
    Dim frequencyChannelEnable As Byte
    Dim frequencyChannelName() As analogNameType
    Dim frequencyChannelScale() As analogCalType

    Dim basicModeEnable As Byte
    Dim basicModeRevLimitBump As Byte
    Dim basicModeFuelArray() As Short
    Dim basicModeIgnitionArray() As Short
    Dim basicModeIdleRpmAdder As Short
    Dim basicModePassword() As Byte
    Dim fastInterruptType As Byte
    Dim fastInterruptDelayIndex As Byte
    ''' <summary>
    ''' ReDim on these arrays of structures creates elements whose own array fields are still
    ''' Nothing, so each element's arrays need sizing as well.
    ''' </summary>
    Dim user() As userType
    Dim pwm() As pwmType
    Dim pwmFrequencyIndexA As Byte
    Dim pwmFrequencyIndexB As Byte

    Dim engineType As Byte
    Dim modelType As Byte

    Dim comp() As compType

    Dim UIextraS() As UInt16
    Dim SIextraS() As Short

    Dim userTempEnable As Byte
    Dim user1TempSensorType As Byte
    Dim user2TempSensorType As Byte
    ''' <summary>
    ''' tempSensorResistance is a two-dimensional grid of unsigned values from 0 to 65535.
    ''' </summary>
    Dim tempSensorResistance(,) As UInt16
    Dim analogCutType() As Byte
    Dim analogCutChannel() As Byte
    Dim analogCutPoints(,) As Short
    Dim analogInputType() As Byte
    Dim analogInputArray(,) As Short

    Dim tcType As Byte
    Dim tcEnable As Byte
    Dim tcChannel() As Byte
    Dim tcPulses() As Byte
    Dim tcDistance() As UInt16
    Dim tcAverageFactor() As Byte
    Dim tcDesiredValue As Short
    Dim tcMaxIgnitionReduction As Short
    Dim tcMaxIgnitionCutPercent As Short
    Dim tcGainP As Short
    Dim tcGainI As Short
    Dim tcCutGainP As Short
    Dim tcCutGainI As Short
    Dim tcMinTps As Short
    Dim tcMinNonDrivenSpeed As UInt16
    ''' <summary>
    ''' tcDesiredArray is a single tcType, not an array, yet its xArray, yArray and array fields
    ''' still start as Nothing.
    ''' </summary>
    Dim tcDesiredArray As tcType

    Dim ignitionAngleMax As Short
    Dim ignitionAngleMin As Short

    Dim cylinderTooth() As Byte
    Dim cylinderOffsetAngle() As Byte

    Dim smallTableFlag As Byte
    Dim referenceFrame
    Dim infoLightEnable1 As Byte
    Dim infoLightEnable2 As Byte


End Structure

''' <summary>
''' Groups the live readings, status bytes and derived values into one record, sitting beside
''' engineDataType's settings.
''' </summary>
Public Structure RealTimeDataType
    Dim rpm As RealTimeDataSubType
    Dim tps As RealTimeDataSubType
    Dim tpsVolts As Single
    Dim map As RealTimeDataSubType
    Dim air As RealTimeDataSubType
    Dim water As RealTimeDataSubType
    Dim battery As RealTimeDataSubType
    Dim barometer As RealTimeDataSubType
    Dim fuel As RealTimeDataSubType
    Dim ignition As RealTimeDataSubType
    Dim duty As RealTimeDataSubType
    Dim userAnalog() As UserRealTimeType
    Dim lambda As RealTimeDataSubType
    Dim lambdaControlDesiredLambda As RealTimeDataSubType

    Dim extra As RealTimeDataSubType
    Dim lambdaControlDisable1 As Byte
    Dim lambdaControlDisable2 As Byte

    Dim userOutput() As Boolean
    Dim userInput() As Boolean

    Dim systemStatus1 As Byte
    Dim systemStatus2 As Byte

    Dim p2SystemStatus As Byte
    Dim p2CrankStatus As Byte
    Dim p2InjectorStatus As Byte
    Dim p2CoilStatus As Byte

    Dim p2ConfigStatus1 As Byte
    Dim p2ConfigStatus2 As Byte
    Dim p2ConfigStatus3 As Byte
    ''' <summary>
    ''' Each status byte has an Old copy next to it, so the previous and current values can be
    ''' compared; for example 0x05 Xor 0x04 gives 0x01, isolating the one bit that differs.
    ''' </summary>
    Dim p2ConfigStatus1Old As Byte
    Dim p2ConfigStatus2Old As Byte
    Dim p2ConfigStatus3Old As Byte


    Dim output1Status As Byte
    Dim output2Status As Byte
    Dim inputStatus As Byte

    Dim output1StatusOld As Byte
    Dim output2StatusOld As Byte
    Dim inputStatusOld As Byte

    Dim otherStatus As Byte

    Dim digitalInput() As Byte
    Dim fuelDisable As UInt16
    Dim fuelDisableUserInputs As Byte

    Dim ignitionDisable As UInt16
    Dim ignitionDisableUserInputs As Byte


    ''' <summary>
    ''' digitalInputFrequency uses UserRealTimeType, while the scalar readings that follow use
    ''' RealTimeUserSubType, which also carries a cell position.
    ''' </summary>
    Dim digitalInputFrequency() As UserRealTimeType
    Dim digitalOutputCurrent As RealTimeUserSubType
    Dim systemBusVoltage As RealTimeUserSubType
    Dim systemTemperature As RealTimeUserSubType
    Dim user1Temp As RealTimeUserSubType
    Dim user2Temp As RealTimeUserSubType

    Dim digitalOutputEnable1 As Byte
    Dim digitalOutputEnable2 As Byte
    Dim digitalOutputEnable1Old As Byte
    Dim digitalOutputEnable2Old As Byte

    Dim sensorHighStatus As Byte
    Dim sensorHighStatusLatched As Byte
    Dim sensorLowStatus As Byte
    Dim sensorLowStatusLatched As Byte

    Dim lookupLoad1 As Byte
    Dim lookupLoad2 As Byte
    Dim lookupRpm1 As Byte
    Dim lookupRpm2 As Byte

    Dim lookupLoad1Fuel As Byte
    Dim lookupLoad2Fuel As Byte
    Dim lookupRpm1Fuel As Byte
    Dim lookupRpm2Fuel As Byte

    Dim iacPosition As Single
    Dim iacDesiredRpm As Single
    Dim iacRpm As Single

    Dim crankErrorCount As Byte
    Dim timeCounter As UInt16
    Dim totalCrankErrors As UInt16

    Dim dataAcqPage As UInt16

    Dim primarySoftRevLimitFlag As Byte
    Dim secondarySoftRevLimitFlag As Byte

    Dim basicModeFuelComp As Short
    Dim basicModeIgnitionComp As Short

    Dim UIextraD() As UInt16
    Dim SIextraD() As Short
    Dim fuelAngle As Single


    ''' <summary>
    ''' The PWM indexes are two-dimensional Byte grids, and pwmDuty is one Byte per entry, limited
    ''' to 0 through 255.
    ''' </summary>
    Dim pwmXindex(,) As Byte
    Dim pwmYindex(,) As Byte
    Dim pwmDuty() As Byte

    Dim tcRunning As Byte
    Dim tcDesiredValue As Single

    ''' <summary>
    ''' The wheel speeds are Single arrays sized separately from the Byte-based tcChannel and
    ''' tcPulses settings.
    ''' </summary>
    Dim tcDrivenWheelSpeed() As Single
    Dim tcNonDrivenWheelSpeed() As Single
    Dim tcIgnitionCutPercent As Single
    Dim tcSlipPercent As Single
    Dim tcWheelSpeedRateOfChange As Single

    Dim numberOfInjectors As Byte
    Dim numberOfCoils As Byte

    Dim chargeTime As UInt16
    Dim stagedFlag As Byte
End Structure

''' <summary>
''' cell places the reading in a display grid through cellType's Byte row and column fields, next to
''' its raw and calibrated values.
''' </summary>
Public Structure RealTimeUserSubType
    Dim cell As cellType
    Dim label As String
    Dim raw As Single
    Dim cal As Single
    Dim format As String
End Structure

''' <summary>
''' Has the same label, raw, cal and format fields as RealTimeUserSubType, but no cell position and
''' an extra userValue.
''' </summary>
Public Structure UserRealTimeType
    Dim label As String
    Dim raw As Single
    Dim cal As Single
    Dim format As String
    Dim userValue As Single

End Structure



Public Structure userType
    Dim enable As Byte
    Dim channelArray() As Short
    Dim typeArray() As Short
    Dim channel As Byte
    Dim type As Byte
    Dim channelFormat As String
    Dim typeFormat As String
End Structure

''' <summary>
''' Has the same shape as tcType, except that its grid holds Bytes from 0 to 255 where tcType holds
''' Shorts.
''' </summary>
Public Structure pwmType
    Dim enable As Byte
    Dim xArray() As Short
    Dim yArray() As Short
    Dim xType As Byte
    Dim yType As Byte
    Dim array(,) As Byte
End Structure

Public Structure tcType
    Dim enable As Byte
    Dim xArray() As Short
    Dim yArray() As Short
    Dim xType As Byte
    Dim yType As Byte
    Dim array(,) As Short
End Structure

''' <summary>
''' engineDataType's field named digitalOutputType is a Byte array, not an array of this structure,
''' so the two share a name but not a type.
''' </summary>
Public Structure digitalOutputType
    Dim onValue As Short
    Dim offValue As Short
    Dim type As Byte
    Dim status As Boolean
End Structure


''' <summary>
''' Keeps the name both as bytes and as text; nothing here converts one into the other, so code that
''' edits one form must update the other.
''' </summary>
Public Structure analogNameType
    Dim nameArray() As Byte
    Dim nameString As String
End Structure

''' <summary>
''' Pairs the byte form of a calibration with its Single value, in the same way analogNameType pairs
''' bytes with text.
''' </summary>
Public Structure analogCalType
    Dim calArray() As Byte
    Dim calValue As Single
End Structure

''' <summary>
''' Per-trace limits and window placement are arrays, presumably one entry per plotted series, while
''' the x range, index window and the two cursor positions are single values.
''' </summary>
Public Structure graphType
    Dim frameWidth As Single
    Dim xRaw() As Single
    Dim yRaw(,) As Single

    Dim xData(,) As Single
    Dim yData(,) As Single

    Dim indexMin As Integer
    Dim indexMax As Integer
    Dim indexOffset As Integer

    Dim xMin As Single
    Dim xMax As Single
    Dim yMin() As Single
    Dim yMax() As Single
    Dim yMinAxis() As Single
    Dim yMaxAxis() As Single

    Dim windowLeft() As Integer
    Dim windowTop() As Integer
    Dim windowHeight() As Integer
    Dim windowWidth() As Integer

    Dim cursorAIndex As Integer
    Dim cursorBIndex As Integer

End Structure

''' <summary>
''' Compared with graphType, this has no frameWidth, indexMin, indexOffset or axis arrays, and adds
''' timeCounter and indexEnd.
''' </summary>
Public Structure realTimegraphType
    Dim xRaw() As Single
    Dim yRaw(,) As Single

    Dim xData(,) As Single
    Dim yData(,) As Single

    Dim timeCounter() As Single


    Dim indexEnd As Integer
    Dim indexMax As Integer


    Dim xMin As Single
    Dim xMax As Single
    Dim yMin() As Single
    Dim yMax() As Single

    Dim windowLeft() As Integer
    Dim windowTop() As Integer
    Dim windowHeight() As Integer
    Dim windowWidth() As Integer

    Dim cursorAIndex As Integer
    Dim cursorBIndex As Integer

End Structure


''' <summary>
''' Integers for position and size, a Boolean open flag and windowState as a plain Integer.
''' </summary>
Public Structure windowType
    Dim top As Integer
    Dim left As Integer
    Dim width As Integer
    Dim height As Integer
    Dim open As Boolean
    Dim windowState As Integer

End Structure

''' <summary>
''' Numbering starts at 1, so an unassigned variable of this enum holds 0, which matches none of the
''' members.
''' </summary>
Public Enum myMsgBoxAnswer As Integer
    Yes = 1
    No = 2
    Direct = 3
    Networked = 4
End Enum

''' <summary>
''' As with myMsgBoxAnswer, the default value 0 is not a defined member.
''' </summary>
Public Enum myMsgBoxType As Integer
    YesNo = 1
    Ok = 2
    Critical = 3
    FindEcu = 4
End Enum
