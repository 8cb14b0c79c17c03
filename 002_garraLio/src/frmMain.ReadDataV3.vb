' Restores tuning state held in frmGlobal from a binary settings stream, reading every field in a
' fixed order from a BinaryReader that the caller has already positioned. The file's load and RPM
' axes always replace the current axes. The index argument then picks which of the fuel, ignition
' and desired-lambda tables are kept: 0 keeps all three, and 1, 2 or 3 keeps one. Tables that are
' not kept are still read and thrown away, so the stream position stays aligned. Only index 0 goes
' on to load the full engine configuration, an optional block gated by versionFlag, and a two-byte
' trailer that decides the result. Each value is written straight into shared frmGlobal state as
' it is read, so a failure partway through leaves the earlier fields already changed.
Imports System.IO
Imports System.IO.Ports
Partial Public Class frmMain
   Inherits System.Windows.Forms.Form

#Region "Functions"

#Region "ReadData"

   ''' <summary>
   ''' Returns True unless an exception is caught, or unless, for index 0, the two closing bytes are
   ''' not &amp;H55 then &amp;HAA. For index 1, 2 or 3 no trailer is read, so the result is True
   ''' whenever nothing throws. A versionFlag above zero adds the named digital I/O and lambda
   ''' display block before the trailer.
   ''' </summary>
   Private Function ReadData_V_3(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
       ' singleByte receives padding bytes and the &HAA marker. doubleByte receives only the
       ' second trailer byte.
       Dim singleByte, doubleByte As Byte
       ' Cleared as soon as any axis value read from the file differs from the value currently
       ' held at the same position.
       Dim allMatch As Boolean
       ' Receives a signed value that is read only to move the stream past it.
       Dim tempInt16 As Int16
       ' Receives each table cell that is read but not kept, so a partial load still consumes the
       ' full table from the stream.
       Dim tempUInt16 As UInt16
       ' Buffers the file's RPM axis so it can be compared against the live axis before the live
       ' axis is overwritten.
       Dim tempObJArray() As Object
       Dim tempLoadObjArray() As Object
       ' Both buffers are sized from the current global axis bounds, so the number of axis values
       ' read equals the current array lengths, and the file must use the same counts.
       ReDim tempObJArray(UBound(frmGlobal.arrayData.rpmArray))
       ReDim tempLoadObjArray(UBound(frmGlobal.arrayData.loadArray))
       ' Starts as True and is changed only by the Catch block or by the trailer check in the
       ' index 0 path.
       ReadData_V_3 = True

       Try


           allMatch = True
           '------------------------------------
           frmGlobal.engineData.loadType = bReader.ReadByte
           frmGlobal.engineData.openTimeRangeType = bReader.ReadByte
           '--------------------------------
           For i As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
               ' BinaryReader reads each UInt16 as two bytes in little-endian order. The global
               ' load axis is only compared here and is not yet changed.
               tempLoadObjArray(i) = bReader.ReadUInt16
               If tempLoadObjArray(i) <> frmGlobal.arrayData.loadArray(i) Then allMatch = False
           Next
           '-----------------------
           For i As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
               ' The RPM axis follows the complete load axis in the file, even though the
               ' copy-back further down writes RPM first.
               tempObJArray(i) = bReader.ReadUInt16
               If tempObJArray(i) <> frmGlobal.arrayData.rpmArray(i) Then allMatch = False
           Next
           '----------------------
           If (index = 3 Or index = 1 Or index = 2) Then
               ' The warning is limited to partial loads. With index 0 all three tables are
               ' replaced along with the axes, so no warning is shown.
               If allMatch = False Then
                   Dim msgAnswer As myMsgBoxAnswer
                   ' The dialog only informs the user. Reading continues whatever the answer is.
                   msgAnswer = myMsgBox("Load or RPM Indices were" & vbNewLine & _
                   "different from current.Other tables maybe affected!", myMsgBoxType.Critical)

               End If
           End If

           '--------------------------------
           For i As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
               ' The axes are overwritten whether or not they matched. After a partial load, the
               ' tables that were not loaded keep their old cells but are now paired with the
               ' file's axes.
               frmGlobal.arrayData.rpmArray(i) = tempObJArray(i)
           Next
           '----------------------
           For i As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
               frmGlobal.arrayData.loadArray(i) = tempLoadObjArray(i)
           Next
           '--------------------------------------------
           For i As Integer = 0 To 25
               ' Skips 26 bytes (i from 0 to 25) that this reader does not interpret.
               singleByte = bReader.ReadByte
           Next
           '-----------------------
           singleByte = bReader.ReadByte
           ' A wrong marker only shows a message. Reading continues from the same position and the
           ' return value is not changed by it.
           If singleByte <> &HAA Then
               MsgBox("File Error")
           End If
           ' Each table is stored row by row, with one row per RPM point and the load points
           ' inside it. Both loop bounds are inclusive, so a table holds (rpmPoints + 1) ×
           ' (loadPoints + 1) UInt16 values. For example, with rpmPoints = 15 and loadPoints = 15
           ' that is 256 values, or 512 bytes.
           If index = 0 Or index = 1 Then
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       frmGlobal.arrayData.fuel.raw(L, x) = bReader.ReadUInt16
                   Next
               Next
           Else
               ' Fuel is not wanted for index 2 or 3, but its cells must still be consumed so the
               ' ignition table starts at the right offset.
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       tempUInt16 = bReader.ReadUInt16
                   Next
               Next
           End If
           '------------------------------------------------
           If index = 0 Or index = 2 Then
               ' Ignition is kept for a full load (index 0) or an ignition-only load (index 2).
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       frmGlobal.arrayData.ignition.raw(L, x) = bReader.ReadUInt16
                   Next
               Next
           Else
               ' Skipped by index 1 and 3 with the same cell count as the fuel table.
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       tempUInt16 = bReader.ReadUInt16
                   Next
               Next
           End If
           '--------------------------
           If index = 0 Or index = 3 Then
               ' Desired lambda is kept for index 0 or 3 and is the last table shared by every
               ' index.
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       frmGlobal.arrayData.desiredLambda.raw(L, x) = bReader.ReadUInt16
                   Next
               Next
           Else
               ' Consumed only to keep alignment. The partial-load paths go no further into the
               ' stream after this.
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       tempUInt16 = bReader.ReadUInt16
                   Next
               Next
           End If
           '---------------------
           If index = 0 Then
               ' Everything from here to the trailer is read only for a full load, and assumes the
               ' stream is now positioned just past the desired-lambda table.
               frmGlobal.engineData.systemTempType = bReader.ReadByte
               frmGlobal.engineData.systemPressureType = bReader.ReadByte
               frmGlobal.engineData.numberOfTachPulsesType = bReader.ReadByte
               frmGlobal.engineData.numberOfCylindersType = bReader.ReadByte
               frmGlobal.engineData.mapSensorType = bReader.ReadByte
               frmGlobal.engineData.tpsSensorType = bReader.ReadByte
               frmGlobal.engineData.airTempSensorType = bReader.ReadByte
               frmGlobal.engineData.waterTempSensorType = bReader.ReadByte
               frmGlobal.engineData.triggerWheelType = bReader.ReadByte
               frmGlobal.engineData.triggerSensorType = bReader.ReadByte
               frmGlobal.engineData.syncPulsesType = bReader.ReadByte
               frmGlobal.engineData.syncSensorType = bReader.ReadByte
               frmGlobal.engineData.injectionType = bReader.ReadByte
               frmGlobal.engineData.ignitionType = bReader.ReadByte
               ' The byte between ignitionType and tpsSensorMaxVolts is read and discarded.
               singleByte = bReader.ReadByte
               frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16
               frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16
               ' The angle is stored unsigned but held as Short, so its two bytes are read
               ' directly as a signed value.
               frmGlobal.engineData.triggerReferenceAngle = bReader.ReadInt16
               frmGlobal.engineData.minOpenTime = bReader.ReadUInt16
               frmGlobal.engineData.peakCurrent = bReader.ReadUInt16
               frmGlobal.engineData.holdCurrent = bReader.ReadUInt16
               ' fuelAngle is read as signed, unlike the unsigned injector timing values just
               ' before it.
               frmGlobal.engineData.fuelAngle = bReader.ReadInt16
               frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16
               ' Each rev limit type occupies two bytes, stored as a UInt16 after its RPM value.
               frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16
               frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16
               frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16
               frmGlobal.engineData.fuelEnable = bReader.ReadByte
               frmGlobal.engineData.fuelCompAirEnable = bReader.ReadByte
               frmGlobal.engineData.fuelCompWaterEnable = bReader.ReadByte
               frmGlobal.engineData.fuelCompBatteryEnable = bReader.ReadByte
               frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte
               frmGlobal.engineData.fuelCompAccelEnable = bReader.ReadByte
               frmGlobal.engineData.fuelCompDecelEnable = bReader.ReadByte
               frmGlobal.engineData.ignitionEnable = bReader.ReadByte
               frmGlobal.engineData.ignitionCompAirEnable = bReader.ReadByte
               frmGlobal.engineData.ignitionCompWaterEnable = bReader.ReadByte
               frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte
               ' The four starting fuel compensation values come first, followed by the
               ' revolution, RPM and priming pulse settings.
               frmGlobal.engineData.startingFuelComp1 = bReader.ReadUInt16
               frmGlobal.engineData.startingFuelComp2 = bReader.ReadUInt16
               frmGlobal.engineData.startingFuelComp3 = bReader.ReadUInt16
               frmGlobal.engineData.startingFuelComp4 = bReader.ReadUInt16
               frmGlobal.engineData.startingFuelRevolutions = bReader.ReadUInt16
               frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
               frmGlobal.engineData.startingFuelPrimingPulse = bReader.ReadUInt16
               ' The starting ignition angle is signed, while the RPM that follows it is unsigned.
               frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
               frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16

               ' These eight acceleration and deceleration fuel settings are all unsigned 16-bit
               ' values in this order.
               frmGlobal.engineData.accelFuelCompTpsRateOfChangeMin = bReader.ReadUInt16
               frmGlobal.engineData.accelFuelCompInitial = bReader.ReadUInt16
               frmGlobal.engineData.accelFuelCompCounterMax = bReader.ReadUInt16
               frmGlobal.engineData.accelFuelCompTpsPercentMin = bReader.ReadUInt16
               frmGlobal.engineData.accelFuelCompRpm = bReader.ReadUInt16
               frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16
               frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
               frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16

               ' Each of these arrays is filled up to its current upper bound, so the file must
               ' hold exactly that many elements for every later field to line up.
               For x = 0 To UBound(frmGlobal.engineData.chargeTimeArray)
                   frmGlobal.engineData.chargeTimeArray(x) = bReader.ReadUInt16
               Next
               For x = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                   frmGlobal.engineData.batteryFuelCompArray(x) = bReader.ReadUInt16
               Next
               For x = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionArray)
                   ' Cylinder ignition compensation is signed, while the charge time and battery
                   ' arrays above it are unsigned.
                   frmGlobal.engineData.cylinderCompIgnitionArray(x) = bReader.ReadInt16
               Next
               For x = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                   ' One byte per digital output type, followed by a signed 16-bit value per
                   ' output in the next loop.
                   frmGlobal.engineData.digitalOutputType(x) = bReader.ReadByte
               Next

               For x = 0 To UBound(frmGlobal.engineData.digitalOutputValues)
                   frmGlobal.engineData.digitalOutputValues(x) = bReader.ReadInt16


               Next

               For x = 0 To UBound(frmGlobal.engineData.digitalInputType)
                   frmGlobal.engineData.digitalInputType(x) = bReader.ReadByte
               Next

               ' extraArray is kept as raw bytes here and is handed to
               ' frmEthernet.decodeExtraArray only after the whole configuration has been read.
               For x = 0 To UBound(frmGlobal.engineData.extraArray)
                   frmGlobal.engineData.extraArray(x) = bReader.ReadByte
               Next
               frmGlobal.engineData.iacEnable = bReader.ReadByte
               frmGlobal.engineData.iacPolarity = bReader.ReadByte
               frmGlobal.engineData.iacType = bReader.ReadByte
               ' After iacGainP, one signed 16-bit value is read into tempInt16 and discarded
               ' before the desired IAC positions.
               frmGlobal.engineData.iacGainP = bReader.ReadInt16
               tempInt16 = bReader.ReadInt16
               frmGlobal.engineData.iacDesiredPositionStart = bReader.ReadInt16
               frmGlobal.engineData.iacDesiredPositionPark = bReader.ReadInt16
               frmGlobal.engineData.iacDesiredPositionMin = bReader.ReadInt16
               frmGlobal.engineData.iacDesiredPositionMax = bReader.ReadInt16
               frmGlobal.engineData.iacIdleRpm0 = bReader.ReadInt16
               frmGlobal.engineData.iacIdleRpm1 = bReader.ReadInt16
               frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
               frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
               frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
               frmGlobal.engineData.everOtherRevOpenTime = bReader.ReadUInt16
               frmGlobal.engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
               frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte
               ' Only the first four save-list entries sit here. Entries 4 to 8 are stored later,
               ' after the PWM block.
               frmGlobal.engineData.dataAcqSaveList(0) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(1) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(2) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(3) = bReader.ReadByte
               frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
               frmGlobal.engineData.iacManualFlag = bReader.ReadByte
               ' The next six bytes are single-byte settings for barometer handling and
               ' compensation enables.
               frmGlobal.engineData.yfzConfig = bReader.ReadByte
               frmGlobal.engineData.barometerType = bReader.ReadByte
               frmGlobal.engineData.barometerChannel = bReader.ReadByte
               frmGlobal.engineData.barometerLatch = bReader.ReadByte
               frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte
               frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte
               frmGlobal.engineData.lambdaEnable = bReader.ReadByte
               ' Barometer fuel compensation is unsigned and barometer ignition compensation is
               ' signed. Each array length comes from its current bound.
               For x = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                   frmGlobal.engineData.baroFuelCompArray(x) = bReader.ReadUInt16
               Next
               For x = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                   frmGlobal.engineData.baroIgnCompArray(x) = bReader.ReadInt16
               Next
               '--------fuel and ignition swapped----------------
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   ' The swapped tables use the same RPM-by-load row layout as the main tables and
                   ' are always read in full on this path.
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       frmGlobal.arrayData.fuelSwapped(L, x) = bReader.ReadUInt16
                   Next
               Next
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       frmGlobal.arrayData.ignitionSwapped(L, x) = bReader.ReadUInt16
                   Next
               Next
               For L = 0 To frmGlobal.arrayData.rpmPoints
                   For x = 0 To frmGlobal.arrayData.loadPoints
                       frmGlobal.arrayData.desiredLambdaSwapped(L, x) = bReader.ReadUInt16
                   Next
               Next
               ' Trigger and sync polarity and peak types are one byte each, in the order trigger
               ' then sync.
               frmGlobal.engineData.triggerPolarityType = bReader.ReadByte
               frmGlobal.engineData.triggerPeakType = bReader.ReadByte
               frmGlobal.engineData.syncPolarityType = bReader.ReadByte
               frmGlobal.engineData.syncPeakType = bReader.ReadByte
               '----------------------------------------
               frmGlobal.engineData.lambdaSensorType = bReader.ReadByte
               frmGlobal.engineData.lambdaSensorChannel = bReader.ReadByte
               frmGlobal.engineData.lambdaEnable = bReader.ReadByte
               ' The lambda timing and calibration points are unsigned 16-bit values. The trim
               ' limits and steps that follow are signed.
               frmGlobal.engineData.lambdaTransport = bReader.ReadUInt16
               frmGlobal.engineData.lambdaResponse = bReader.ReadUInt16
               frmGlobal.engineData.lambdaCal_0V = bReader.ReadUInt16
               frmGlobal.engineData.lambdaCal_5V = bReader.ReadUInt16
               frmGlobal.engineData.lambdaCal_1_Lambda_Volt = bReader.ReadUInt16
               frmGlobal.engineData.lambdaMaxStfEvents = bReader.ReadUInt16
               frmGlobal.engineData.lambdaMaxStf = bReader.ReadInt16
               frmGlobal.engineData.lambdaMaxLtf = bReader.ReadInt16
               frmGlobal.engineData.lambdaLtfStep = bReader.ReadInt16
               frmGlobal.engineData.lambdaStfStep = bReader.ReadInt16
               frmGlobal.engineData.lambdaDeadband = bReader.ReadInt16
               frmGlobal.engineData.lambdaMaxTpsRate = bReader.ReadInt16
               frmGlobal.engineData.lambdaMinTemp = bReader.ReadInt16
               ' One enable byte sits between the signed lambda limits and the deadband values.
               frmGlobal.engineData.floodClearEnable = bReader.ReadByte
               '----
               frmGlobal.engineData.lambdaRpmDeadband = bReader.ReadInt16
               frmGlobal.engineData.lambdaLoadDeadBand = bReader.ReadInt16
               frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16
               frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16
               ' Rev limit deadbands are unsigned, while the lambda deadbands just above them are
               ' signed.
               frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16
               frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16
               ' Data acquisition start settings are four single bytes, read before the analog
               ' channel records.
               frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte
               frmGlobal.engineData.dataAcqStartAndOr = bReader.ReadByte
               frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte
               frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte
               For Ch As Integer = 0 To 7
                   For x As Integer = 0 To 7
                       ' Each of the 8 analog channels starts with an 8-byte name, which is then
                       ' converted to nameString by frmGlobal.ByteArrayToString.
                       frmGlobal.engineData.analogChannelName(Ch).nameArray(x) = bReader.ReadByte
                   Next
                   frmGlobal.engineData.analogChannelName(Ch).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.analogChannelName(Ch).nameArray)
                   For x As Integer = 0 To 3
                       ' Scale and offset bytes are interleaved rather than stored as two runs.
                       ' For stream bytes b0 to b7, scale receives b0, b2, b4 and b6, and offset
                       ' receives b1, b3, b5 and b7.
                       frmGlobal.engineData.analogChannelScale(Ch).calArray(x) = bReader.ReadByte
                       frmGlobal.engineData.analogChannelOffset(Ch).calArray(x) = bReader.ReadByte
                   Next
                   ' The four collected bytes are turned into calValue by
                   ' frmGlobal.ByteArrayToSingle, and both the raw bytes and the value are kept.
                   ' Each analog channel therefore takes 16 bytes, or 128 bytes for all eight.
                   frmGlobal.engineData.analogChannelScale(Ch).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(Ch).calArray)
                   frmGlobal.engineData.analogChannelOffset(Ch).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(Ch).calArray)
               Next
               ' The single enable byte comes before the four frequency channel records.
               frmGlobal.engineData.frequencyChannelEnable = bReader.ReadByte
               For Ch As Integer = 0 To 3
                   For x As Integer = 0 To 7
                       ' Each frequency channel holds an 8-byte name and a 4-byte scale, with no
                       ' offset, so 12 bytes per channel and 48 bytes for all four.
                       frmGlobal.engineData.frequencyChannelName(Ch).nameArray(x) = bReader.ReadByte
                   Next
                   frmGlobal.engineData.frequencyChannelName(Ch).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.frequencyChannelName(Ch).nameArray)
                   For x As Integer = 0 To 3
                       frmGlobal.engineData.frequencyChannelScale(Ch).calArray(x) = bReader.ReadByte
                   Next
                   frmGlobal.engineData.frequencyChannelScale(Ch).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.frequencyChannelScale(Ch).calArray)
               Next
               ' Sensor bounds are stored as signed lower and upper pairs for TPS, air
               ' temperature, water temperature, MAP and barometer.
               frmGlobal.engineData.tpsSensorLowerBounds = bReader.ReadInt16
               frmGlobal.engineData.tpsSensorUpperBounds = bReader.ReadInt16
               frmGlobal.engineData.airTempLowerBounds = bReader.ReadInt16
               frmGlobal.engineData.airTempUpperBounds = bReader.ReadInt16
               frmGlobal.engineData.waterTempLowerBounds = bReader.ReadInt16
               frmGlobal.engineData.waterTempUpperBounds = bReader.ReadInt16
               frmGlobal.engineData.mapSensorLowerBounds = bReader.ReadInt16
               frmGlobal.engineData.mapSensorUpperBounds = bReader.ReadInt16
               frmGlobal.engineData.barometerLowerBounds = bReader.ReadInt16
               frmGlobal.engineData.barometerUpperBounds = bReader.ReadInt16
               frmGlobal.engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte
               For y As Integer = 0 To 7
                   ' Delay, duty and flyback are interleaved for each of the 8 entries: 6 bytes
                   ' per entry, 48 bytes in total.
                   frmGlobal.engineData.peakAndHoldDelay(y) = bReader.ReadUInt16
                   frmGlobal.engineData.peakAndHoldDuty(y) = bReader.ReadUInt16
                   frmGlobal.engineData.peakAndHoldFlyback(y) = bReader.ReadUInt16
               Next
               frmGlobal.engineData.basicModeEnable = bReader.ReadByte
               frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte
               For i As Integer = 0 To 2
                   ' Basic mode fuel and ignition values alternate for each of the three entries.
                   frmGlobal.engineData.basicModeFuelArray(i) = bReader.ReadInt16
                   frmGlobal.engineData.basicModeIgnitionArray(i) = bReader.ReadInt16
               Next
               frmGlobal.engineData.stagedEnable = bReader.ReadByte
               frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte
               frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte

               ' The boost rev limit settings are three unsigned 16-bit values.
               frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16
               frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16
               frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16

               ' Fast interrupt and PWM frequency settings are four single-byte indexes.
               frmGlobal.engineData.fastInterruptType = bReader.ReadByte
               frmGlobal.engineData.fastInterruptDelayIndex = bReader.ReadByte
               frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte
               frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte


               For index1 As Integer = 0 To UBound(frmGlobal.engineData.pwm)
                   With frmGlobal.engineData.pwm(index1)
                       ' Each PWM record starts with three bytes: enable, X type and Y type.
                       .enable = bReader.ReadByte
                       .xType = bReader.ReadByte
                       .yType = bReader.ReadByte
                       For x As Integer = 0 To UBound(.xArray)
                           ' The X and Y axis values alternate, and the count is taken from
                           ' xArray's bound only, so yArray needs at least as many elements.
                           .xArray(x) = bReader.ReadInt16
                           .yArray(x) = bReader.ReadInt16
                       Next  'x
                       For r As Integer = 0 To UBound(.array, 1)
                           For c As Integer = 0 To UBound(.array, 2)
                               ' The PWM cell matrix is one byte per cell, with rows in the outer
                               ' loop and columns in the inner loop.
                               .array(r, c) = bReader.ReadByte
                           Next  'c
                       Next  'r   
                   End With    'pwm
               Next    'index

               ' The remaining save-list entries, 4 through 8, complete the list that was started
               ' before the IAC settings.
               frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte
               frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte
               frmGlobal.engineData.engineType = bReader.ReadByte
               frmGlobal.engineData.modelType = bReader.ReadByte

               ' Each compensation record holds its load axis, then its temperature axis, then a
               ' signed row-major matrix sized by the record's own array bounds.
               For index1 = 0 To UBound(frmGlobal.engineData.comp)
                   For index2 As Integer = 0 To UBound(frmGlobal.engineData.comp(index1).loadArray)
                       frmGlobal.engineData.comp(index1).loadArray(index2) = bReader.ReadInt16
                   Next
                   For index2 As Integer = 0 To UBound(frmGlobal.engineData.comp(index1).tempArray)
                       frmGlobal.engineData.comp(index1).tempArray(index2) = bReader.ReadInt16
                   Next
                   For r As Integer = 0 To UBound(frmGlobal.engineData.comp(index1).array, 1)
                       For c As Integer = 0 To UBound(frmGlobal.engineData.comp(index1).array, 2)
                           frmGlobal.engineData.comp(index1).array(r, c) = bReader.ReadInt16
                       Next
                   Next
               Next
               ' The fuel angle array is signed and sized by its current bound.
               For index1 = 0 To UBound(frmGlobal.engineData.fuelAngleArray)
                   frmGlobal.engineData.fuelAngleArray(index1) = bReader.ReadInt16
               Next
               '  
               For i As Integer = 0 To UBound(frmGlobal.engineData.UIextraS)
                   ' UIextraS holds unsigned values and SIextraS holds signed values. Both are
                   ' read to their current bounds.
                   frmGlobal.engineData.UIextraS(i) = bReader.ReadUInt16
               Next
               For i As Integer = 0 To UBound(frmGlobal.engineData.SIextraS)
                   frmGlobal.engineData.SIextraS(i) = bReader.ReadInt16
               Next
               frmGlobal.engineData.user1TempSensorType = bReader.ReadByte
               frmGlobal.engineData.user2TempSensorType = bReader.ReadByte
               For r = 0 To 3
                   For c = 0 To 2
                       ' Temperature sensor resistance is a 4 × 3 grid stored row by row: 12
                       ' unsigned values, 24 bytes.
                       frmGlobal.engineData.tempSensorResistance(r, c) = bReader.ReadUInt16
                   Next
               Next
               For ch4 As Integer = 0 To 3
                   ' Each of the four analog cut records is a channel byte, a type byte and two
                   ' signed points, so 6 bytes per record and 24 bytes in total.
                   frmGlobal.engineData.analogCutChannel(ch4) = bReader.ReadByte
                   frmGlobal.engineData.analogCutType(ch4) = bReader.ReadByte
                   For c = 0 To 1
                       frmGlobal.engineData.analogCutPoints(ch4, c) = bReader.ReadInt16
                   Next
               Next
               frmGlobal.engineData.userTempEnable = bReader.ReadByte
               ' MAP and barometer calibration pairs are stored upper first, then lower.
               frmGlobal.engineData.mapSensorUpperCal = bReader.ReadInt16
               frmGlobal.engineData.mapSensorLowerCal = bReader.ReadInt16
               frmGlobal.engineData.barometerUpperCal = bReader.ReadInt16
               frmGlobal.engineData.barometerLowerCal = bReader.ReadInt16
               frmGlobal.engineData.ignitionAngleMax = bReader.ReadInt16
               frmGlobal.engineData.ignitionAngleMin = bReader.ReadInt16
               frmGlobal.engineData.dataAcqStartValue = bReader.ReadInt16
               frmGlobal.engineData.dataAcqStartGreaterLess = bReader.ReadByte
               ' Traction control settings start with type and enable bytes, followed by four
               ' channel bytes and two-element pulse, distance and averaging arrays.
               frmGlobal.engineData.tcType = bReader.ReadByte
               frmGlobal.engineData.tcEnable = bReader.ReadByte
               For x As Integer = 0 To 3
                   frmGlobal.engineData.tcChannel(x) = bReader.ReadByte
               Next
               For x As Integer = 0 To 1
                   frmGlobal.engineData.tcPulses(x) = bReader.ReadByte
               Next
               For x As Integer = 0 To 1
                   ' Traction control distances are unsigned 16-bit values, while the pulse counts
                   ' and averaging factors around them are single bytes.
                   frmGlobal.engineData.tcDistance(x) = bReader.ReadUInt16
               Next
               For x As Integer = 0 To 1
                   frmGlobal.engineData.tcAverageFactor(x) = bReader.ReadByte
               Next
               ' The seven traction control targets and gains are all signed 16-bit values.
               frmGlobal.engineData.tcDesiredValue = bReader.ReadInt16
               frmGlobal.engineData.tcMaxIgnitionReduction = bReader.ReadInt16
               frmGlobal.engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
               frmGlobal.engineData.tcGainP = bReader.ReadInt16
               frmGlobal.engineData.tcGainI = bReader.ReadInt16
               frmGlobal.engineData.tcCutGainP = bReader.ReadInt16
               frmGlobal.engineData.tcCutGainI = bReader.ReadInt16
               ' smallTableFlag is read as a plain byte here. Nothing in this method uses it to
               ' change how any table is sized.
               frmGlobal.engineData.smallTableFlag = bReader.ReadByte
               For i As Integer = 0 To 7
                   ' The 8 cylinder tooth bytes come first, then the 8 cylinder offset angle
                   ' bytes.
                   frmGlobal.engineData.cylinderTooth(i) = bReader.ReadByte
               Next
               For i As Integer = 0 To 7
                   frmGlobal.engineData.cylinderOffsetAngle(i) = bReader.ReadByte
               Next
               frmGlobal.engineData.lambdaUpperBounds = bReader.ReadInt16
               frmGlobal.engineData.lambdaLowerBounds = bReader.ReadInt16
               frmGlobal.engineData.syncTooth = bReader.ReadByte
               ' Filter types are one byte per sensor, followed by one byte for each of the 8
               ' analog channels.
               frmGlobal.engineData.airTempFilterType = bReader.ReadByte
               frmGlobal.engineData.waterTempFilterType = bReader.ReadByte
               frmGlobal.engineData.mapFilterType = bReader.ReadByte
               frmGlobal.engineData.tpsFilterType = bReader.ReadByte
               frmGlobal.engineData.baroFilterType = bReader.ReadByte
               frmGlobal.engineData.lambdaFilterType = bReader.ReadByte
               For i As Integer = 0 To 7
                   frmGlobal.engineData.analogChannelFilter(i) = bReader.ReadByte
               Next
               frmGlobal.engineData.fuelCompMapEnable = bReader.ReadByte
               frmGlobal.engineData.ignitionCompMapEnable = bReader.ReadByte
               For i As Integer = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                   ' MAP compensation values are stored as triples (MAP, fuel, ignition) for each
                   ' index, with the count taken from mapCompMapArray's bound.
                   frmGlobal.engineData.mapCompMapArray(i) = bReader.ReadInt16
                   frmGlobal.engineData.mapCompFuelArray(i) = bReader.ReadInt16
                   frmGlobal.engineData.mapCompIgnitionArray(i) = bReader.ReadInt16
               Next
               For i As Integer = 0 To UBound(frmGlobal.engineData.digitalInputFixedAdvance)
                   ' Fixed advance values are signed, one per entry of digitalInputFixedAdvance.
                   frmGlobal.engineData.digitalInputFixedAdvance(i) = bReader.ReadInt16
               Next
               ' The lambda operating window is stored as minimum RPM, maximum RPM, minimum load
               ' and maximum load.
               frmGlobal.engineData.lambdaMinRpm = bReader.ReadInt16
               frmGlobal.engineData.lambdaMaxRpm = bReader.ReadInt16
               frmGlobal.engineData.lambdaMinLoad = bReader.ReadInt16
               frmGlobal.engineData.lambdaMaxLoad = bReader.ReadInt16
               For i As Integer = 0 To UBound(frmGlobal.engineData.user)
                   ' Each user record is three bytes (enable, type and channel), then alternating
                   ' type and channel values counted by typeArray's bound.
                   frmGlobal.engineData.user(i).enable = bReader.ReadByte
                   frmGlobal.engineData.user(i).type = bReader.ReadByte
                   frmGlobal.engineData.user(i).channel = bReader.ReadByte
                   For x = 0 To UBound(frmGlobal.engineData.user(i).typeArray)
                       frmGlobal.engineData.user(i).typeArray(x) = bReader.ReadInt16
                       frmGlobal.engineData.user(i).channelArray(x) = bReader.ReadInt16
                   Next
               Next
               frmGlobal.engineData.smartCoilEnable = bReader.ReadByte
               frmGlobal.engineData.infoLightEnable1 = bReader.ReadByte
               frmGlobal.engineData.infoLightEnable2 = bReader.ReadByte
               ' One byte selects the cylinder fuel compensation type before its input axis and
               ' value matrix.
               frmGlobal.engineData.cylinderCompFuelType = bReader.ReadByte
               For x = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)
                   frmGlobal.engineData.cylinderCompFuelInputArray(x) = bReader.ReadInt16
               Next
               For r As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 1)
                   For c As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                       ' The cylinder fuel compensation matrix is stored row-major as signed
                       ' values, using the array's own bounds.
                       frmGlobal.engineData.cylinderCompFuelValueArray(r, c) = bReader.ReadInt16
                   Next
               Next
               For x = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                   ' IAC RPM bump values are signed and sized by their current bound.
                   frmGlobal.engineData.iacRpmBump(x) = bReader.ReadInt16
               Next
               frmGlobal.engineData.cylinderCompFuelEnable = bReader.ReadByte

               For x As Integer = 0 To 3
                   ' One filter byte for each of the four frequency channels.
                   frmGlobal.engineData.frequencyChannelFilter(x) = bReader.ReadByte
               Next
               frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
               frmGlobal.engineData.tcMinTps = bReader.ReadInt16
               ' The minimum non-driven speed is unsigned, unlike the signed minimum TPS just
               ' before it.
               frmGlobal.engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16

               ' This table's order differs from the PWM records: the two axis type bytes come
               ' first, then the full matrix, then the X axis and finally the Y axis.
               frmGlobal.engineData.tcDesiredArray.xType = bReader.ReadByte
               frmGlobal.engineData.tcDesiredArray.yType = bReader.ReadByte


               For r As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)
                   For c As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)
                       ' The matrix is read row-major using its own bounds, so it is not tied to
                       ' the axis lengths.
                       frmGlobal.engineData.tcDesiredArray.array(r, c) = bReader.ReadInt16
                   Next
               Next
               For x As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray)
                   frmGlobal.engineData.tcDesiredArray.xArray(x) = bReader.ReadInt16
               Next
               For y As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray)
                   frmGlobal.engineData.tcDesiredArray.yArray(y) = bReader.ReadInt16
               Next

               ' Skips 84 bytes (i from 0 to 83). This is the end of the section every stream of
               ' this layout carries.
               For i As Integer = 0 To 83
                   singleByte = bReader.ReadByte
               Next
               ' With versionFlag at zero this block is absent, and the trailer must follow the 84
               ' skipped bytes directly.
               If versionFlag > 0 Then
                   For i As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName)
                       ' Each name's byte count comes from its current nameArray bound, and the
                       ' name is converted to nameString the same way as the channel names.
                       For x As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName(i).nameArray)
                           frmGlobal.engineData.digitalInputName(i).nameArray(x) = bReader.ReadByte
                       Next
                       frmGlobal.engineData.digitalInputName(i).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalInputName(i).nameArray)
                   Next
                   For i As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName)
                       For x As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName(i).nameArray)
                           frmGlobal.engineData.digitalOutputName(i).nameArray(x) = bReader.ReadByte
                       Next
                       frmGlobal.engineData.digitalOutputName(i).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalOutputName(i).nameArray)
                   Next
                   frmGlobal.engineData.lambdaDisplayType = bReader.ReadByte
                   ' The two stoichiometric ratios are unsigned 16-bit values, read between the
                   ' display type byte and the input direction byte.
                   frmGlobal.engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16
                   frmGlobal.engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16
                   frmGlobal.engineData.digitalInputDirection = bReader.ReadByte
                   frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                   frmGlobal.engineData.iacStartTime = bReader.ReadUInt16
                   ' Skips 251 bytes (i from 0 to 250) that close the optional block.
                   For i As Integer = 0 To 250
                       singleByte = bReader.ReadByte
                   Next
               End If
               ' The trailer is two bytes, read in the order &H55 then &HAA. Any other pair,
               ' including a swapped pair, gives a False result.
               singleByte = bReader.ReadByte
               doubleByte = bReader.ReadByte
               If singleByte = &H55 And doubleByte = &HAA Then

                   ReadData_V_3 = True
               Else
                   ' A bad trailer leaves every field already loaded in place. Only the return
                   ' value reports the problem.
                   ReadData_V_3 = False
               End If
               ' Runs after extraArray and every other field have been read, whether or not the
               ' trailer matched. It is reached only on the full-load path.
               Call frmEthernet.decodeExtraArray()
           End If  'index 0
       Catch
           ' Any exception lands here, for example the EndOfStreamException BinaryReader throws
           ' when the stream ends early. Fields assigned before the failure keep their new values.
           Dim tString As String = "An error has occured while reading your file." & vbNewLine & _
                    "Please resave the file and try to load it again."
           myMsgBox(tString, myMsgBoxType.Critical)
           ' The user sees the message, and the caller also gets False, so both are informed of
           ' the failure.
           ReadData_V_3 = False
       End Try
   End Function

#End Region

#End Region

End Class
