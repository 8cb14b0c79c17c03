' Packs the engine setup held in engineData into one fixed-layout byte buffer and sends it to the
' ECU through SendUdpData, then reports whether the reply passes CheckForOK. Nothing is sent while
' ecuOnline is False; in that case the call simply reports success. The buffer has a six-byte
' header, then the settings in a fixed order, a 4 by 3 resistance table, a second run of settings,
' the password bytes and finally the user enable flags at a fixed position. Each value is found
' only by its position, so moving, inserting or resizing any field shifts everything after it.
Imports System.IO.Ports
Imports System
Imports System.Timers
Imports System.Math
Imports System.Net.Sockets
Imports System.Windows.Forms

Partial Module frmEthernet

    ''' <summary>
    ''' Returns True when the ECU is offline or when CheckForOK accepts the reply to the sent block,
    ''' otherwise whatever CheckForOK returns. Every 16-bit value takes two consecutive slots, with
    ''' the HighByte result first and the Low one second.
    ''' </summary>
    Public Function WriteSetupBlock() As Boolean
        Dim ret As Boolean = False
        Dim index As Integer, j As Integer, i As Integer
        Dim addr As UInt16
        Dim tempArray() As Byte
        Dim numberOfBytes As Integer

        ' Offline case: nothing is built or sent, dataChangedFlag is left untouched, and True is
        ' returned, so callers cannot tell a skipped write from a confirmed one by the result
        ' alone.
        If ecuOnline = False Then
            ret = True
        Else
            ' Set before the send and never cleared here, so it stays True even when CheckForOK
            ' later rejects the reply.
            dataChangedFlag = True

            ' &H12C is 300. It is sent in header slots 4 and 5 and also sizes the buffer below.
            addr = &H12C
            ' Upper bound addr + 6 = 306 gives 307 bytes, which covers the six header bytes plus
            ' payload up to position 306. A new Byte array starts all zero, so any slot not
            ' written below goes out as 0.
            Dim dataArrayOut(addr + 6) As Byte

            ' Slots 0 to 3 are fixed header bytes that do not depend on engineData. Slots 4 and 5
            ' carry addr as two bytes.
            dataArrayOut(0) = Asc("P")                              'PUT DATA INTO OUTPUT ARRAY
            dataArrayOut(1) = Asc("E")                              'PUT DATA INTO OUTPUT ARRAY
            dataArrayOut(2) = 30                                    'PUT DATA INTO OUTPUT ARRAY
            dataArrayOut(3) = 124
            dataArrayOut(4) = HighByteUI(addr)                      'PUT DATA INTO OUTPUT ARRAY
            dataArrayOut(5) = LowByteUI(addr)                       'PUT DATA INTO OUTPUT ARRAY

            ' Payload starts at position 6, so index + n below lands at absolute position n + 6;
            ' for example index + 191 is position 197.
            index = 6

            ' Single-byte settings are copied straight into one slot each, so each value has to
            ' lie in 0 to 255 to fit a Byte.
            dataArrayOut(index + 0) = engineData.systemTempType
            dataArrayOut(index + 1) = engineData.systemPressureType
            dataArrayOut(index + 2) = engineData.yfzConfig
            dataArrayOut(index + 3) = engineData.loadType
            dataArrayOut(index + 4) = engineData.numberOfTachPulsesType
            dataArrayOut(index + 5) = engineData.numberOfCylindersType
            dataArrayOut(index + 6) = engineData.mapSensorType
            dataArrayOut(index + 7) = engineData.tpsSensorType
            dataArrayOut(index + 8) = engineData.airTempSensorType
            dataArrayOut(index + 9) = engineData.waterTempSensorType
            dataArrayOut(index + 10) = engineData.triggerWheelType
            dataArrayOut(index + 11) = engineData.triggerSensorType

            dataArrayOut(index + 12) = engineData.syncPulsesType
            dataArrayOut(index + 13) = engineData.syncSensorType
            dataArrayOut(index + 14) = engineData.injectionType
            dataArrayOut(index + 15) = engineData.openTimeRangeType
            dataArrayOut(index + 16) = engineData.ignitionType
            dataArrayOut(index + 17) = engineData.fuelCompMapEnable
            dataArrayOut(index + 18) = engineData.ignitionCompMapEnable
            dataArrayOut(index + 19) = engineData.smartCoilEnable
            dataArrayOut(index + 20) = engineData.everyOtherRevOpenTimeEnable
            ' Wider values use two slots, so the position of every later field depends on each
            ' earlier one taking exactly two.
            dataArrayOut(index + 21) = HighByteUI(engineData.everOtherRevOpenTime)
            dataArrayOut(index + 22) = LowByteUI(engineData.everOtherRevOpenTime)
            dataArrayOut(index + 23) = engineData.floodClearEnable

            dataArrayOut(index + 24) = HighByteUI(engineData.tpsSensorMaxVolts)                'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 25) = LowByteUI(engineData.tpsSensorMaxVolts)                'PUT CONFIG DATA INTO OUTPUT ARRAY

            dataArrayOut(index + 26) = HighByteUI(engineData.tpsSensorMinVolts)
            dataArrayOut(index + 27) = LowByteUI(engineData.tpsSensorMinVolts)
            dataArrayOut(index + 28) = HighByteUI(engineData.minOpenTime)
            dataArrayOut(index + 29) = LowByteUI(engineData.minOpenTime)
            dataArrayOut(index + 30) = HighByteUI(engineData.peakCurrent)
            dataArrayOut(index + 31) = LowByteUI(engineData.peakCurrent)
            dataArrayOut(index + 32) = HighByteUI(engineData.holdCurrent)
            dataArrayOut(index + 33) = LowByteUI(engineData.holdCurrent)
            dataArrayOut(index + 34) = engineData.peakAndHoldEnable
            dataArrayOut(index + 35) = engineData.syncTooth
            ' The angle goes through the SI pair of helpers while unsigned values use the UI pair.
            ' The same split is used below for bounds, calibrations and angle limits, so keep each
            ' new field on the matching pair.
            dataArrayOut(index + 36) = HighByteSI(engineData.fuelAngle)
            dataArrayOut(index + 37) = LowbyteSI(engineData.fuelAngle)
            dataArrayOut(index + 38) = engineData.fuelEnable
            dataArrayOut(index + 39) = engineData.fuelCompAirEnable
            dataArrayOut(index + 40) = engineData.fuelCompWaterEnable
            dataArrayOut(index + 41) = engineData.fuelCompBatteryEnable
            dataArrayOut(index + 42) = engineData.fuelCompStartingEnable
            dataArrayOut(index + 43) = engineData.fuelCompAccelEnable
            dataArrayOut(index + 44) = engineData.fuelCompDecelEnable
            dataArrayOut(index + 45) = engineData.ignitionEnable
            dataArrayOut(index + 46) = engineData.ignitionCompAirEnable
            dataArrayOut(index + 47) = engineData.ignitionCompWaterEnable
            dataArrayOut(index + 48) = engineData.ignitionCompStartingEnable

            dataArrayOut(index + 49) = engineData.primaryRevLimitType                'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 50) = HighByteUI(engineData.primaryRevLimitRpm)     'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 51) = LowByteUI(engineData.primaryRevLimitRpm)      'PUT CONFIG DATA INTO OUTPUT ARRAY

            dataArrayOut(index + 52) = engineData.secondaryRevLimitType
            dataArrayOut(index + 53) = HighByteUI(engineData.secondaryRevLimitRpm)
            dataArrayOut(index + 54) = LowByteUI(engineData.secondaryRevLimitRpm)

            dataArrayOut(index + 55) = HighByteUI(engineData.startingFuelComp1)
            dataArrayOut(index + 56) = LowByteUI(engineData.startingFuelComp1)
            dataArrayOut(index + 57) = HighByteUI(engineData.startingFuelComp2)
            dataArrayOut(index + 58) = LowByteUI(engineData.startingFuelComp2)
            dataArrayOut(index + 59) = HighByteUI(engineData.startingFuelComp3)
            dataArrayOut(index + 60) = LowByteUI(engineData.startingFuelComp3)
            dataArrayOut(index + 61) = HighByteUI(engineData.startingFuelComp4)
            dataArrayOut(index + 62) = LowByteUI(engineData.startingFuelComp4)
            dataArrayOut(index + 63) = HighByteUI(engineData.startingFuelRevolutions)
            dataArrayOut(index + 64) = LowByteUI(engineData.startingFuelRevolutions)
            dataArrayOut(index + 65) = HighByteUI(engineData.startingFuelRpm)
            dataArrayOut(index + 66) = LowByteUI(engineData.startingFuelRpm)
            dataArrayOut(index + 67) = HighByteUI(engineData.startingFuelPrimingPulse)
            dataArrayOut(index + 68) = LowByteUI(engineData.startingFuelPrimingPulse)

            dataArrayOut(index + 69) = HighByteSI(engineData.startingIgnitionAngle)
            dataArrayOut(index + 70) = LowbyteSI(engineData.startingIgnitionAngle)

            dataArrayOut(index + 71) = HighByteUI(engineData.accelFuelCompTpsRateOfChangeMin)
            dataArrayOut(index + 72) = LowByteUI(engineData.accelFuelCompTpsRateOfChangeMin)
            dataArrayOut(index + 73) = HighByteUI(engineData.accelFuelCompInitial)
            dataArrayOut(index + 74) = LowByteUI(engineData.accelFuelCompInitial)
            dataArrayOut(index + 75) = HighByteUI(engineData.accelFuelCompCounterMax)
            dataArrayOut(index + 76) = LowByteUI(engineData.accelFuelCompCounterMax)
            dataArrayOut(index + 77) = HighByteUI(engineData.accelFuelCompTpsPercentMin)
            dataArrayOut(index + 78) = LowByteUI(engineData.accelFuelCompTpsPercentMin)
            dataArrayOut(index + 79) = HighByteUI(engineData.accelFuelCompRpm)
            dataArrayOut(index + 80) = LowByteUI(engineData.accelFuelCompRpm)

            dataArrayOut(index + 81) = HighByteUI(engineData.decelFuelCompRpm)
            dataArrayOut(index + 82) = LowByteUI(engineData.decelFuelCompRpm)
            dataArrayOut(index + 83) = HighByteUI(engineData.decelFuelCompMinTpsPercent)
            dataArrayOut(index + 84) = LowByteUI(engineData.decelFuelCompMinTpsPercent)
            dataArrayOut(index + 85) = HighByteUI(engineData.decelFuelCompRpmDelta)
            dataArrayOut(index + 86) = LowByteUI(engineData.decelFuelCompRpmDelta)

            dataArrayOut(index + 87) = HighByteUI(engineData.lambdaPrimaryStochRatio)
            dataArrayOut(index + 88) = LowByteUI(engineData.lambdaPrimaryStochRatio)
            dataArrayOut(index + 89) = HighByteUI(engineData.lambdaSecondaryStochRatio)
            dataArrayOut(index + 90) = LowByteUI(engineData.lambdaSecondaryStochRatio)
            dataArrayOut(index + 91) = engineData.lambdaDisplayType
            ' Offsets 92 to 98 (positions 98 to 104) are always sent as zero. They keep the
            ' frequency filters and everything after them at their fixed positions.
            dataArrayOut(index + 92) = 0
            dataArrayOut(index + 93) = 0
            dataArrayOut(index + 94) = 0
            dataArrayOut(index + 95) = 0
            dataArrayOut(index + 96) = 0
            dataArrayOut(index + 97) = 0
            dataArrayOut(index + 98) = 0

            ' Four filter entries are read by index, so engineData.frequencyChannelFilter needs at
            ' least four elements.
            dataArrayOut(index + 99) = engineData.frequencyChannelFilter(0)
            dataArrayOut(index + 100) = engineData.frequencyChannelFilter(1)
            dataArrayOut(index + 101) = engineData.frequencyChannelFilter(2)
            dataArrayOut(index + 102) = engineData.frequencyChannelFilter(3)

            ' Eight signed words, one per cylinder entry 0 to 7, in index order, take offsets 103
            ' to 118.
            dataArrayOut(index + 103) = HighByteSI(engineData.cylinderCompIgnitionArray(0))             'WORD
            dataArrayOut(index + 104) = LowbyteSI(engineData.cylinderCompIgnitionArray(0))
            dataArrayOut(index + 105) = HighByteSI(engineData.cylinderCompIgnitionArray(1))
            dataArrayOut(index + 106) = LowbyteSI(engineData.cylinderCompIgnitionArray(1))
            dataArrayOut(index + 107) = HighByteSI(engineData.cylinderCompIgnitionArray(2))
            dataArrayOut(index + 108) = LowbyteSI(engineData.cylinderCompIgnitionArray(2))
            dataArrayOut(index + 109) = HighByteSI(engineData.cylinderCompIgnitionArray(3))
            dataArrayOut(index + 110) = LowbyteSI(engineData.cylinderCompIgnitionArray(3))

            dataArrayOut(index + 111) = HighByteSI(engineData.cylinderCompIgnitionArray(4))             'WORD
            dataArrayOut(index + 112) = LowbyteSI(engineData.cylinderCompIgnitionArray(4))
            dataArrayOut(index + 113) = HighByteSI(engineData.cylinderCompIgnitionArray(5))
            dataArrayOut(index + 114) = LowbyteSI(engineData.cylinderCompIgnitionArray(5))
            dataArrayOut(index + 115) = HighByteSI(engineData.cylinderCompIgnitionArray(6))
            dataArrayOut(index + 116) = LowbyteSI(engineData.cylinderCompIgnitionArray(6))
            dataArrayOut(index + 117) = HighByteSI(engineData.cylinderCompIgnitionArray(7))
            dataArrayOut(index + 118) = LowbyteSI(engineData.cylinderCompIgnitionArray(7))

            ' Five unsigned words from chargeTimeArray take offsets 119 to 128.
            dataArrayOut(index + 119) = HighByteUI(engineData.chargeTimeArray(0))
            dataArrayOut(index + 120) = LowByteUI(engineData.chargeTimeArray(0))
            dataArrayOut(index + 121) = HighByteUI(engineData.chargeTimeArray(1))
            dataArrayOut(index + 122) = LowByteUI(engineData.chargeTimeArray(1))
            dataArrayOut(index + 123) = HighByteUI(engineData.chargeTimeArray(2))
            dataArrayOut(index + 124) = LowByteUI(engineData.chargeTimeArray(2))
            dataArrayOut(index + 125) = HighByteUI(engineData.chargeTimeArray(3))
            dataArrayOut(index + 126) = LowByteUI(engineData.chargeTimeArray(3))
            dataArrayOut(index + 127) = HighByteUI(engineData.chargeTimeArray(4))
            dataArrayOut(index + 128) = LowByteUI(engineData.chargeTimeArray(4))

            dataArrayOut(index + 129) = HighByteUI(engineData.startingIgnitionRpm)                'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 130) = LowByteUI(engineData.startingIgnitionRpm)                'PUT CONFIG DATA INTO OUTPUT ARRAY

            ' The save list is not sent in one piece: entries 0 to 3 go here, 4 to 7 at offsets
            ' 173 to 176, entry 8 at offset 190 and entries 9 to 11 after the resistance table.
            ' That array therefore needs at least 12 elements.
            dataArrayOut(index + 131) = engineData.dataAcqSaveList(0)
            dataArrayOut(index + 132) = engineData.dataAcqSaveList(1)
            dataArrayOut(index + 133) = engineData.dataAcqSaveList(2)
            dataArrayOut(index + 134) = engineData.dataAcqSaveList(3)
            dataArrayOut(index + 135) = engineData.barometerType
            dataArrayOut(index + 136) = engineData.barometerChannel
            dataArrayOut(index + 137) = engineData.barometerLatch
            dataArrayOut(index + 138) = engineData.fuelCompBaroEnable
            dataArrayOut(index + 139) = engineData.ignitionCompBaroEnable

            dataArrayOut(index + 140) = engineData.lambdaSensorChannel
            dataArrayOut(index + 141) = engineData.lambdaSensorType

            dataArrayOut(index + 142) = engineData.triggerPolarityType
            dataArrayOut(index + 143) = engineData.triggerPeakType
            dataArrayOut(index + 144) = engineData.syncPolarityType
            dataArrayOut(index + 145) = engineData.syncPeakType

            ' Both rev-limit deadbands are unsigned words at offsets 146 to 149, apart from the
            ' limit type and rpm fields written earlier.
            dataArrayOut(index + 146) = HighByteUI(engineData.primaryRevLimitDeadband)                  'JUNE 26
            dataArrayOut(index + 147) = LowByteUI(engineData.primaryRevLimitDeadband)
            dataArrayOut(index + 148) = HighByteUI(engineData.secondaryRevLimitDeadband)
            dataArrayOut(index + 149) = LowByteUI(engineData.secondaryRevLimitDeadband)


            dataArrayOut(index + 150) = engineData.dataAcqStartChannel                      'JUNE 26
            dataArrayOut(index + 151) = engineData.dataAcqStartAndOr
            dataArrayOut(index + 152) = engineData.dataAcqStartCondition
            dataArrayOut(index + 153) = HighByteSI(engineData.airTempLowerBounds)
            dataArrayOut(index + 154) = LowbyteSI(engineData.airTempLowerBounds)
            dataArrayOut(index + 155) = HighByteSI(engineData.airTempUpperBounds)
            dataArrayOut(index + 156) = LowbyteSI(engineData.airTempUpperBounds)
            dataArrayOut(index + 157) = HighByteSI(engineData.waterTempLowerBounds)
            dataArrayOut(index + 158) = LowbyteSI(engineData.waterTempLowerBounds)
            dataArrayOut(index + 159) = HighByteSI(engineData.waterTempUpperBounds)
            dataArrayOut(index + 160) = LowbyteSI(engineData.waterTempUpperBounds)

            dataArrayOut(index + 161) = HighByteSI(engineData.tpsSensorLowerBounds)
            dataArrayOut(index + 162) = LowbyteSI(engineData.tpsSensorLowerBounds)
            dataArrayOut(index + 163) = HighByteSI(engineData.tpsSensorUpperBounds)
            dataArrayOut(index + 164) = LowbyteSI(engineData.tpsSensorUpperBounds)
            dataArrayOut(index + 165) = HighByteSI(engineData.mapSensorLowerBounds)
            dataArrayOut(index + 166) = LowbyteSI(engineData.mapSensorLowerBounds)
            dataArrayOut(index + 167) = HighByteSI(engineData.mapSensorUpperBounds)
            dataArrayOut(index + 168) = LowbyteSI(engineData.mapSensorUpperBounds)
            dataArrayOut(index + 169) = HighByteSI(engineData.barometerLowerBounds)
            dataArrayOut(index + 170) = LowbyteSI(engineData.barometerLowerBounds)
            dataArrayOut(index + 171) = HighByteSI(engineData.barometerUpperBounds)
            dataArrayOut(index + 172) = LowbyteSI(engineData.barometerUpperBounds)
            ' The second group of four save-list entries sits here, after the sensor bounds, not
            ' next to entries 0 to 3.
            dataArrayOut(index + 173) = engineData.dataAcqSaveList(4)
            dataArrayOut(index + 174) = engineData.dataAcqSaveList(5)
            dataArrayOut(index + 175) = engineData.dataAcqSaveList(6)
            dataArrayOut(index + 176) = engineData.dataAcqSaveList(7)

            dataArrayOut(index + 177) = engineData.dataAcqUpdateCountMax
            dataArrayOut(index + 178) = engineData.stagedEnable
            dataArrayOut(index + 179) = engineData.stagedLoadIndex
            dataArrayOut(index + 180) = engineData.stagedRpmIndex


            dataArrayOut(index + 181) = engineData.accelFuelCompType


            dataArrayOut(index + 182) = engineData.boostRevLimitType                'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 183) = HighByteUI(engineData.boostRevLimitMap)     'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 184) = LowByteUI(engineData.boostRevLimitMap)      'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 185) = HighByteUI(engineData.boostRevLimitDeadband)     'PUT CONFIG DATA INTO OUTPUT ARRAY
            dataArrayOut(index + 186) = LowByteUI(engineData.boostRevLimitDeadband)      'PUT CONFIG DATA INTO OUTPUT ARRAY


            dataArrayOut(index + 187) = engineData.pwmFrequencyIndexA
            dataArrayOut(index + 188) = engineData.pwmFrequencyIndexB
            dataArrayOut(index + 189) = engineData.engineType
            ' Offset 191, position 197, is the last fixed single-value slot before the table loop
            ' below.
            dataArrayOut(index + 190) = engineData.dataAcqSaveList(8)
            dataArrayOut(index + 191) = engineData.modelType

            ' numberOfBytes is used here as the running offset from index, picking up straight
            ' after offset 191.
            numberOfBytes = 192

            ' j runs over four rows and i over three columns, with i changing fastest. That gives
            ' 12 words, or 24 bytes, at offsets 192 to 215 (positions 198 to 221).
            For j = 0 To 3
                For i = 0 To 2

                    ' Entry (j, i) is word number j * 3 + i, so its offset is 192 + 2 * (j * 3 +
                    ' i). For example, (1, 2) is word 5 at offset 202, which is positions 208 and
                    ' 209. tempSensorResistance must allow both indexes at least up to (3, 2).
                    dataArrayOut(index + numberOfBytes) = HighByteUI(engineData.tempSensorResistance(j, i))            'TEMP SENSOR RESISTANCE
                    dataArrayOut(index + numberOfBytes + 1) = LowByteUI(engineData.tempSensorResistance(j, i))
                    numberOfBytes = numberOfBytes + 2

                Next i
            Next j

            ' index becomes 6 + 216 = 222, so from here index + n is position 222 + n.
            index = index + numberOfBytes

            ' The fields from here on sit at positions 222 to 273. Their offsets come from the
            ' loop count, so changing the table size moves all of them.
            dataArrayOut(index + 0) = engineData.user1TempSensorType
            dataArrayOut(index + 1) = engineData.user2TempSensorType
            dataArrayOut(index + 2) = engineData.userTempEnable
            dataArrayOut(index + 3) = engineData.dataAcqSaveList(9)
            dataArrayOut(index + 4) = engineData.dataAcqSaveList(10)
            dataArrayOut(index + 5) = engineData.dataAcqSaveList(11)

            ' Calibration values and angle limits are sent as signed words through the SI helpers,
            ' at positions 228 to 239.
            dataArrayOut(index + 6) = HighByteSI(engineData.mapSensorUpperCal)             'WORD
            dataArrayOut(index + 7) = LowbyteSI(engineData.mapSensorUpperCal)
            dataArrayOut(index + 8) = HighByteSI(engineData.mapSensorLowerCal)             'WORD
            dataArrayOut(index + 9) = LowbyteSI(engineData.mapSensorLowerCal)

            dataArrayOut(index + 10) = HighByteSI(engineData.barometerUpperCal)
            dataArrayOut(index + 11) = LowbyteSI(engineData.barometerUpperCal)
            dataArrayOut(index + 12) = HighByteSI(engineData.barometerLowerCal)
            dataArrayOut(index + 13) = LowbyteSI(engineData.barometerLowerCal)

            dataArrayOut(index + 14) = HighByteSI(engineData.ignitionAngleMax)
            dataArrayOut(index + 15) = LowbyteSI(engineData.ignitionAngleMax)
            dataArrayOut(index + 16) = HighByteSI(engineData.ignitionAngleMin)
            dataArrayOut(index + 17) = LowbyteSI(engineData.ignitionAngleMin)

            dataArrayOut(index + 18) = HighByteSI(engineData.dataAcqStartValue)             'WORD
            dataArrayOut(index + 19) = LowbyteSI(engineData.dataAcqStartValue)
            dataArrayOut(index + 20) = engineData.dataAcqStartGreaterLess

            ' Eight tooth values and then eight offset angles take one byte each, at positions 243
            ' to 258, so each element must fit a Byte.
            dataArrayOut(index + 21) = engineData.cylinderTooth(0)                        'BYTE
            dataArrayOut(index + 22) = engineData.cylinderTooth(1)                        'BYTE
            dataArrayOut(index + 23) = engineData.cylinderTooth(2)                        'BYTE
            dataArrayOut(index + 24) = engineData.cylinderTooth(3)                        'BYTE
            dataArrayOut(index + 25) = engineData.cylinderTooth(4)
            dataArrayOut(index + 26) = engineData.cylinderTooth(5)
            dataArrayOut(index + 27) = engineData.cylinderTooth(6)
            dataArrayOut(index + 28) = engineData.cylinderTooth(7)


            dataArrayOut(index + 29) = engineData.cylinderOffsetAngle(0)                        'BYTE
            dataArrayOut(index + 30) = engineData.cylinderOffsetAngle(1)                        'BYTE
            dataArrayOut(index + 31) = engineData.cylinderOffsetAngle(2)                        'BYTE
            dataArrayOut(index + 32) = engineData.cylinderOffsetAngle(3)                        'BYTE
            dataArrayOut(index + 33) = engineData.cylinderOffsetAngle(4)
            dataArrayOut(index + 34) = engineData.cylinderOffsetAngle(5)
            dataArrayOut(index + 35) = engineData.cylinderOffsetAngle(6)
            dataArrayOut(index + 36) = engineData.cylinderOffsetAngle(7)

            dataArrayOut(index + 37) = engineData.smallTableFlag

            ' Eight analog filter bytes sit at positions 260 to 267, followed by six filter-type
            ' bytes at positions 268 to 273.
            dataArrayOut(index + 38) = engineData.analogChannelFilter(0)
            dataArrayOut(index + 39) = engineData.analogChannelFilter(1)
            dataArrayOut(index + 40) = engineData.analogChannelFilter(2)
            dataArrayOut(index + 41) = engineData.analogChannelFilter(3)
            dataArrayOut(index + 42) = engineData.analogChannelFilter(4)
            dataArrayOut(index + 43) = engineData.analogChannelFilter(5)
            dataArrayOut(index + 44) = engineData.analogChannelFilter(6)
            dataArrayOut(index + 45) = engineData.analogChannelFilter(7)

            dataArrayOut(index + 46) = engineData.airTempFilterType    'NOTE ADDED AFTER THIS POINT MESSES BURNINI IF CHANGED
            dataArrayOut(index + 47) = engineData.waterTempFilterType
            dataArrayOut(index + 48) = engineData.mapFilterType
            dataArrayOut(index + 49) = engineData.tpsFilterType
            dataArrayOut(index + 50) = engineData.baroFilterType
            dataArrayOut(index + 51) = engineData.lambdaFilterType

            ' numberOfBytes now holds an absolute position, 222 + 52 = 274, not an offset from
            ' index. The password bytes start right after the last filter-type byte.
            numberOfBytes = index + 52
            ' The password is copied at its full length with no limit. Bytes up to position 295
            ' (22 bytes) are kept, because the user enable writes below start at 296 and replace
            ' anything stored there.
            For i = 0 To UBound(engineData.basicModePassword)
                dataArrayOut(numberOfBytes + i) = engineData.basicModePassword(i)
            Next

            ' 300 - 4 = 296 is an absolute position fixed by the layout, not derived from the
            ' fields above. The user flags therefore stay put even when the password is shorter
            ' and leaves zero gap bytes before them.
            index = 300 - 4

            ' Eight enable flags, one per engineData.user entry 0 to 7, fill positions 296 to 303.
            ' Positions 304 to 306 stay zero.
            dataArrayOut(index) = engineData.user(0).enable
            dataArrayOut(index + 1) = engineData.user(1).enable
            dataArrayOut(index + 2) = engineData.user(2).enable
            dataArrayOut(index + 3) = engineData.user(3).enable
            dataArrayOut(index + 4) = engineData.user(4).enable
            dataArrayOut(index + 5) = engineData.user(5).enable
            dataArrayOut(index + 6) = engineData.user(6).enable
            dataArrayOut(index + 7) = engineData.user(7).enable

            ' The whole 307-byte buffer is handed to SendUdpData with -1 as the second argument.
            ' Its returned bytes are the reply checked next.
            tempArray = SendUdpData(dataArrayOut, -1)
            ' The function's result comes only from CheckForOK on the reply, so a send that
            ' returns no usable reply reports whatever CheckForOK returns for it.
            ret = CheckForOK(tempArray)
        End If
        ' ret is always overwritten before this point: True on the offline path, or CheckForOK's
        ' result on the online one.
        Return ret
    End Function



End Module
