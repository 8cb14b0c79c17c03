' Loads calibration files into the shared engineData and arrayData state, sends that state to the
' ECU, and drives the Open, Save and Save As menus. OpenFile asks for a file. OpenDataFile checks
' its header and hands the open BinaryReader to the reader for its major version. That reader
' fills the tables and settings field by field in one fixed byte order. An index runs through the
' whole path: 0 means everything, while 1, 2 and 3 limit the load and any later send to the fuel,
' ignition or target-lambda table. After a successful load the windows are rebuilt from the new
' state, and saving goes through currentSaveFilename and SaveDataToFile.
Imports System.IO

Partial Public Class frmMain
    Inherits Form

#Region " File "
    ''' <summary>
    ''' Reads a major-version-1 body from the position just after the header, so every field must be
    ''' read in exactly the stored order and size; one missed or extra read shifts everything after
    ''' it. Index 0 replaces the three tables and the whole setup, while 1 to 3 replace one table
    ''' plus the rpm and load axes and two setup bytes. versionFlag is the minor version and adds
    ''' one extra block when it is 1. Returns False when a read fails or, on a full load, when the
    ''' closing marker does not match.
    ''' </summary>
    Private Function ReadData_V_1(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        Dim n As Integer, X As UShort, z As Byte
        Dim ignoreCal() As Short
        Dim data1() As Object
        Dim data2() As Object
        Dim idx0 As Integer, idx1 As Integer, idx2 As Integer, idx3 As Integer, idx4 As Integer, idx5 As Integer, idx6 As Integer
        Dim idx7 As Integer, idx8 As Integer, idx9 As Integer, idx10 As Integer, idx11 As Integer, idx12 As Integer, idx13 As Integer
        Dim x1 As Byte, x2 As Byte
        Dim status As Boolean = True
        Dim note As myMsgBoxAnswer
        Dim compare As Boolean
        Dim temp16Bit As Int16

        ' The scratch axis buffers take their length from the current axes, so a table-only load
        ' reads exactly as many axis values as the arrays in memory already hold.
        ReDim data1(UBound(arrayData.rpmArray))
        ReDim data2(UBound(arrayData.loadArray))
        ' ignoreCal holds one temperature curve at a time, 21 entries, before fixArray spreads it
        ' into a comp table.
        ReDim ignoreCal(20)

        Try
            ' The fuel, ignition and target-lambda tables are always stored first, in that order,
            ' each as (rpmPoints+1)*(loadPoints+1) UInt16 values with the load index running
            ' fastest. A table that is not selected is still read into X and dropped, so the
            ' stream stays aligned for the next one; with bounds of 15 and 11, for example, each
            ' table spans 16*12*2 = 384 bytes.
            If index = 0 Or index = 1 Then
                For n = 0 To arrayData.rpmPoints
                    For idx0 = 0 To arrayData.loadPoints
                        arrayData.fuel.raw(n, idx0) = bReader.ReadUInt16
                    Next
                Next
            Else
                For n = 0 To arrayData.rpmPoints
                    For idx0 = 0 To arrayData.loadPoints
                        X = bReader.ReadUInt16
                    Next
                Next
            End If

            If index = 0 Or index = 2 Then
                For n = 0 To arrayData.rpmPoints
                    For idx0 = 0 To arrayData.loadPoints
                        arrayData.ignition.raw(n, idx0) = bReader.ReadUInt16
                    Next
                Next
            Else
                For n = 0 To arrayData.rpmPoints
                    For idx0 = 0 To arrayData.loadPoints
                        X = bReader.ReadUInt16
                    Next
                Next
            End If

            If index = 0 Or index = 3 Then
                For n = 0 To arrayData.rpmPoints
                    For idx0 = 0 To arrayData.loadPoints
                        arrayData.desiredLambda.raw(n, idx0) = bReader.ReadUInt16
                    Next
                Next
            Else
                For n = 0 To arrayData.rpmPoints
                    For idx0 = 0 To arrayData.loadPoints
                        X = bReader.ReadUInt16
                    Next
                Next
            End If

            ' A table-only load does not parse the setup block. It steps over a fixed 1324 bytes
            ' of it, keeping only the bytes at offsets 2 and 14, which are the same positions the
            ' full load reads as loadType and openTimeRangeType. It then reaches the stored rpm
            ' and load axes.
            If index = 3 Or index = 1 Or index = 2 Then 'read rpm array and load array
                For idx0 = 0 To 1
                    x1 = bReader.ReadByte
                Next
                engineData.loadType = bReader.ReadByte 'don't like that this is stored with engine data.
                For idx0 = 3 To 13
                    x1 = bReader.ReadByte
                Next
                engineData.openTimeRangeType = bReader.ReadByte 'YFZ -- dont like this is stored with engine data like this
                For idx0 = 15 To 1323
                    x1 = bReader.ReadByte
                Next

                compare = True
                For idx1 = 0 To UBound(arrayData.rpmArray)
                    ' Values land in Object slots, so the <> tests compare boxed UInt16 values
                    ' with the current axis entries; any single difference clears compare.
                    data1(idx1) = bReader.ReadUInt16 'read load and rpm arrays here, we'll set them below if they all match
                    If data1(idx1) <> arrayData.rpmArray(idx1) Then compare = False
                Next

                For idx1 = 0 To UBound(arrayData.loadArray)
                    data2(idx1) = bReader.ReadUInt16
                    If data2(idx1) <> arrayData.loadArray(idx1) Then compare = False
                Next

                ' The stored axes replace the current ones whether or not they matched; a mismatch
                ' only raises this warning that tables not loaded now are still laid out against
                ' the old axes.
                If compare = False Then note = myMsgBox("Load or RPM Indices were" & vbCrLf & "different from current.Other tables maybe affected!", myMsgBoxType.Critical)

                For idx1 = 0 To UBound(arrayData.rpmArray)
                    arrayData.rpmArray(idx1) = CUShort(data1(idx1))
                Next

                For idx1 = 0 To UBound(arrayData.loadArray)
                    arrayData.loadArray(idx1) = CUShort(data2(idx1))
                Next

            End If

            ' A full load reads the setup block field by field. BinaryReader reads little-endian,
            ' one byte for ReadByte and two for each 16-bit read, and the signed or unsigned read
            ' for each field must match how it was written.
            If index = 0 Then
                engineData.systemTempType = bReader.ReadByte()
                engineData.systemPressureType = bReader.ReadByte()
                engineData.loadType = bReader.ReadByte()
                engineData.numberOfTachPulsesType = bReader.ReadByte()
                engineData.numberOfCylindersType = bReader.ReadByte()
                engineData.mapSensorType = bReader.ReadByte()
                engineData.tpsSensorType = bReader.ReadByte()
                engineData.airTempSensorType = bReader.ReadByte()
                engineData.waterTempSensorType = bReader.ReadByte()
                engineData.triggerWheelType = bReader.ReadByte()
                engineData.triggerSensorType = bReader.ReadByte()
                engineData.syncPulsesType = bReader.ReadByte()
                engineData.syncSensorType = bReader.ReadByte()
                engineData.injectionType = bReader.ReadByte()
                engineData.openTimeRangeType = bReader.ReadByte()
                engineData.ignitionType = bReader.ReadByte()
                ' A single byte here is read and dropped.
                x1 = bReader.ReadByte()             'one byte unused originally fuelenable, now ignitionEnable
                engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                engineData.tpsSensorMinVolts = bReader.ReadUInt16
                engineData.triggerReferenceAngle = bReader.ReadInt16
                engineData.minOpenTime = bReader.ReadUInt16
                engineData.peakCurrent = bReader.ReadUInt16
                engineData.holdCurrent = bReader.ReadUInt16
                engineData.fuelAngle = bReader.ReadInt16

                'begin version control to load file.  1 byte reserved.
                engineData.primaryRevLimitRpm = bReader.ReadUInt16()
                engineData.primaryRevLimitType = bReader.ReadUInt16()
                engineData.secondaryRevLimitRpm = bReader.ReadUInt16()
                engineData.secondaryRevLimitType = bReader.ReadUInt16()

                engineData.fuelEnable = bReader.ReadByte()
                engineData.fuelCompAirEnable = bReader.ReadByte()
                engineData.fuelCompWaterEnable = bReader.ReadByte()
                engineData.fuelCompBatteryEnable = bReader.ReadByte()
                engineData.fuelCompStartingEnable = bReader.ReadByte()
                engineData.fuelCompAccelEnable = bReader.ReadByte()
                engineData.fuelCompDecelEnable = bReader.ReadByte()
                engineData.ignitionEnable = bReader.ReadByte()
                engineData.ignitionCompAirEnable = bReader.ReadByte()
                engineData.ignitionCompWaterEnable = bReader.ReadByte()
                engineData.ignitionCompStartingEnable = bReader.ReadByte()
                engineData.startingFuelComp1 = bReader.ReadUInt16()
                engineData.startingFuelComp2 = bReader.ReadUInt16()
                engineData.startingFuelComp3 = bReader.ReadUInt16()
                engineData.startingFuelComp4 = bReader.ReadUInt16()
                engineData.startingFuelRevolutions = bReader.ReadUInt16()
                engineData.startingFuelRpm = bReader.ReadUInt16()
                engineData.startingFuelPrimingPulse = bReader.ReadUInt16()
                engineData.startingIgnitionAngle = bReader.ReadInt16()
                engineData.startingIgnitionRpm = bReader.ReadUInt16()
                engineData.accelFuelCompTpsRateOfChangeMin = bReader.ReadUInt16()
                engineData.accelFuelCompInitial = bReader.ReadUInt16()
                engineData.accelFuelCompCounterMax = bReader.ReadUInt16()
                engineData.accelFuelCompTpsPercentMin = bReader.ReadUInt16()
                engineData.accelFuelCompRpm = bReader.ReadUInt16()
                engineData.decelFuelCompRpm = bReader.ReadUInt16()
                engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16()
                engineData.decelFuelCompRpmDelta = bReader.ReadUInt16()


                ' Each array read below takes UBound+1 values, so the array sizes in memory fix
                ' how many bytes are consumed.
                For idx2 = 0 To UBound(engineData.chargeTimeArray)
                    engineData.chargeTimeArray(idx2) = bReader.ReadUInt16()
                Next

                ' Four temperature curves follow, each stored with the length of
                ' batteryFuelCompArray: two unsigned ones, then the battery curve, then two signed
                ' ones. Each goes through ignoreCal into comp tables 0 to 3 rather than into a
                ' field of its own. CShort on an unsigned value above 32767 overflows, and the
                ' Catch below then fails the load.
                For idx2 = 0 To UBound(engineData.batteryFuelCompArray)
                    ignoreCal(idx2) = CShort(bReader.ReadUInt16())
                Next

                fixArray(ignoreCal, 0)

                For idx2 = 0 To UBound(engineData.batteryFuelCompArray)
                    ignoreCal(idx2) = CShort(bReader.ReadUInt16())
                Next

                fixArray(ignoreCal, 1)

                For idx2 = 0 To UBound(engineData.batteryFuelCompArray)
                    engineData.batteryFuelCompArray(idx2) = bReader.ReadUInt16()
                Next

                ' The two curves after the battery curve are stored signed and go to comp tables 2
                ' and 3.
                For idx2 = 0 To UBound(engineData.batteryFuelCompArray)
                    ignoreCal(idx2) = bReader.ReadInt16()
                Next

                fixArray(ignoreCal, 2)

                For idx2 = 0 To UBound(engineData.batteryFuelCompArray)
                    ignoreCal(idx2) = bReader.ReadInt16()
                Next

                fixArray(ignoreCal, 3)

                ' The cylinder ignition values appear twice; only the second run is kept.
                For idx2 = 0 To UBound(engineData.cylinderCompIgnitionArray)
                    X = bReader.ReadUInt16()
                Next
                For idx2 = 0 To UBound(engineData.cylinderCompIgnitionArray)
                    engineData.cylinderCompIgnitionArray(idx2) = bReader.ReadInt16()
                Next

                ' Eight reserved bytes.
                For idx2 = 0 To 7 'note here that like other places, UBound used instead of length.  ubnound starts at zero, length starts at 1
                    z = bReader.ReadByte()
                Next

                ' Digital output types, output values and input types follow, each as long as its
                ' array in memory.
                For idx2 = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(idx2) = bReader.ReadByte()
                Next

                For idx2 = 0 To UBound(engineData.digitalOutputValues)
                    engineData.digitalOutputValues(idx2) = bReader.ReadInt16()
                Next


                For idx2 = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(idx2) = bReader.ReadByte()
                Next

                'YFZ - extraArray
                For idx2 = 0 To UBound(engineData.extraArray)
                    ' extraArray is read raw here and handed to frmEthernet.decodeExtraArray once
                    ' the full body has loaded.
                    engineData.extraArray(idx2) = bReader.ReadByte()
                Next

                'YFZ - everyOtherRev
                For idx2 = 0 To 7
                    ' 8 by 17 Int16 values, 272 bytes in all, are read and dropped.
                    For idx3 = 0 To 16
                        temp16Bit = bReader.ReadInt16()
                    Next
                Next

                'YFZ - iacControl
                engineData.iacEnable = bReader.ReadByte()
                engineData.iacPolarity = bReader.ReadByte()
                engineData.iacType = bReader.ReadByte()
                engineData.iacGainP = bReader.ReadInt16()
                ' The Int16 between iacGainP and iacDesiredPositionStart is read and dropped, as
                ' is the last one of this group.
                temp16Bit = bReader.ReadInt16()
                engineData.iacDesiredPositionStart = bReader.ReadInt16()
                engineData.iacDesiredPositionPark = bReader.ReadInt16()
                engineData.iacDesiredPositionMin = bReader.ReadInt16()
                engineData.iacDesiredPositionMax = bReader.ReadInt16()
                engineData.iacIdleRpm0 = bReader.ReadInt16()
                engineData.iacIdleRpm1 = bReader.ReadInt16()
                engineData.iacRpmStart = bReader.ReadInt16()
                engineData.iacTpsPercent = bReader.ReadInt16()
                engineData.iacRpmDeadBand = bReader.ReadInt16()
                temp16Bit = bReader.ReadInt16()

                engineData.everOtherRevOpenTime = bReader.ReadUInt16()
                engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte()
                'End YFZ

                engineData.peakAndHoldEnable = bReader.ReadByte()
                ' Only the first four save-list entries are in every version 1 file; entries 4 to
                ' 8 come from the versionFlag 1 block.
                engineData.dataAcqSaveList(0) = bReader.ReadByte()
                engineData.dataAcqSaveList(1) = bReader.ReadByte()
                engineData.dataAcqSaveList(2) = bReader.ReadByte()
                engineData.dataAcqSaveList(3) = bReader.ReadByte()

                ' In a full load the rpm and load axes are read here, after the setup fields, and
                ' overwrite the current axes with no comparison.
                For idx3 = 0 To UBound(arrayData.rpmArray)
                    arrayData.rpmArray(idx3) = bReader.ReadUInt16()
                Next

                For idx3 = 0 To UBound(arrayData.loadArray)
                    arrayData.loadArray(idx3) = bReader.ReadUInt16()
                Next
                'End YFZ

                'YFZ iac Manual position
                engineData.iacDesiredPositionManual = bReader.ReadInt16()
                engineData.iacManualFlag = bReader.ReadByte()

                engineData.yfzConfig = bReader.ReadByte()

                engineData.barometerType = bReader.ReadByte()
                engineData.barometerChannel = bReader.ReadByte()
                engineData.barometerLatch = bReader.ReadByte()


                engineData.fuelCompBaroEnable = bReader.ReadByte()
                engineData.ignitionCompBaroEnable = bReader.ReadByte()
                ' lambdaEnable is read again further down, and that later byte is the one left in
                ' engineData.
                engineData.lambdaEnable = bReader.ReadByte()

                For idx3 = 0 To UBound(engineData.baroFuelCompArray)
                    engineData.baroFuelCompArray(idx3) = bReader.ReadUInt16
                Next

                For idx3 = 0 To UBound(engineData.baroIgnCompArray)
                    engineData.baroIgnCompArray(idx3) = bReader.ReadInt16
                Next
                'End YFZ Baro and Lambda

                For idx4 = 0 To arrayData.rpmPoints
                    ' The swapped copies of the three tables are stored in full, in the same order
                    ' and shape as the main tables.
                    For idx5 = 0 To arrayData.loadPoints
                        arrayData.fuelSwapped(idx4, idx5) = bReader.ReadUInt16
                    Next
                Next

                For idx6 = 0 To arrayData.rpmPoints
                    For idx7 = 0 To arrayData.loadPoints
                        arrayData.ignitionSwapped(idx6, idx7) = bReader.ReadUInt16
                    Next
                Next

                For idx8 = 0 To arrayData.rpmPoints
                    For idx9 = 0 To arrayData.loadPoints
                        arrayData.desiredLambdaSwapped(idx8, idx9) = bReader.ReadUInt16
                    Next
                Next

                engineData.triggerPolarityType = bReader.ReadByte
                engineData.triggerPeakType = bReader.ReadByte
                engineData.syncPolarityType = bReader.ReadByte
                engineData.syncPeakType = bReader.ReadByte
                engineData.lambdaSensorType = bReader.ReadByte
                engineData.lambdaSensorChannel = bReader.ReadByte
                engineData.lambdaEnable = bReader.ReadByte
                engineData.lambdaTransport = bReader.ReadUInt16
                engineData.lambdaResponse = bReader.ReadUInt16
                engineData.lambdaCal_0V = bReader.ReadUInt16
                engineData.lambdaCal_5V = bReader.ReadUInt16
                engineData.lambdaCal_1_Lambda_Volt = bReader.ReadUInt16
                engineData.lambdaMaxStfEvents = bReader.ReadUInt16
                engineData.lambdaMaxStf = bReader.ReadInt16
                engineData.lambdaMaxLtf = bReader.ReadInt16
                engineData.lambdaLtfStep = bReader.ReadInt16
                engineData.lambdaStfStep = bReader.ReadInt16
                engineData.lambdaDeadband = bReader.ReadInt16
                engineData.lambdaMaxTpsRate = bReader.ReadInt16
                engineData.lambdaMinTemp = bReader.ReadInt16
                engineData.floodClearEnable = bReader.ReadByte
                engineData.lambdaRpmDeadband = bReader.ReadInt16
                engineData.lambdaLoadDeadBand = bReader.ReadInt16
                engineData.lambdaStartupDelay = bReader.ReadUInt16
                engineData.lambdaStfDeadband = bReader.ReadInt16
                engineData.primaryRevLimitDeadband = bReader.ReadUInt16 'These varaibels added oct 5 2014
                engineData.secondaryRevLimitDeadband = bReader.ReadUInt16 'These varaibels added oct 5 2014

                engineData.dataAcqStartChannel = bReader.ReadByte()
                engineData.dataAcqStartAndOr = bReader.ReadByte()
                engineData.dataAcqStartCondition = bReader.ReadByte()
                engineData.dataAcqUpdateCountMax = bReader.ReadByte()

                ' 33 reserved bytes; what follows depends on versionFlag.
                For idx10 = 0 To 32
                    z = bReader.ReadByte()
                Next

                ' Minor version 1 adds channel setup, limits, peak and hold, basic and staged
                ' modes, boost limit, PWM tables, more save-list entries and engine type. Any
                ' other minor value goes straight to the end marker.
                If versionFlag = 1 Then
                    'analog channel config

                    z = bReader.ReadByte()

                    ' Eight analog channels, each an 8-byte name followed by four pairs of scale
                    ' and offset bytes read alternately.
                    For idx10 = 0 To 7
                        For idx11 = 0 To 7
                            engineData.analogChannelName(idx10).nameArray(idx11) = bReader.ReadByte()
                        Next
                        For idx11 = 0 To 3
                            engineData.analogChannelScale(idx10).calArray(idx11) = bReader.ReadByte()
                            engineData.analogChannelOffset(idx10).calArray(idx11) = bReader.ReadByte()
                        Next
                    Next

                    engineData.frequencyChannelEnable = bReader.ReadByte()

                    ' Four frequency channels, each an 8-byte name and four scale bytes.
                    For idx11 = 0 To 3
                        For idx12 = 0 To 7
                            engineData.frequencyChannelName(idx11).nameArray(idx12) = bReader.ReadByte()
                        Next
                        For idx12 = 0 To 3
                            engineData.frequencyChannelScale(idx11).calArray(idx12) = bReader.ReadByte()
                        Next
                    Next

                    'End analog channel config

                    'limit config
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
                    'end limit config

                    'peak and Hold
                    engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte()

                    ' Delay, duty and flyback are stored interleaved per entry, 6 bytes for each
                    ' of the eight entries.
                    For idx13 = 0 To 7
                        engineData.peakAndHoldDelay(idx13) = bReader.ReadUInt16()
                        engineData.peakAndHoldDuty(idx13) = bReader.ReadUInt16()
                        engineData.peakAndHoldFlyback(idx13) = bReader.ReadUInt16()
                    Next
                    'end peak and hold

                    engineData.basicModeEnable = bReader.ReadByte()
                    engineData.basicModeRevLimitBump = bReader.ReadByte()
                    For idx13 = 0 To 2
                        engineData.basicModeFuelArray(idx13) = bReader.ReadInt16()
                        engineData.basicModeIgnitionArray(idx13) = bReader.ReadInt16()
                    Next 'end basic mode

                    engineData.stagedEnable = bReader.ReadByte()
                    engineData.stagedLoadIndex = bReader.ReadByte()
                    engineData.stagedRpmIndex = bReader.ReadByte() 'end staged

                    engineData.boostRevLimitType = bReader.ReadUInt16()
                    engineData.boostRevLimitMap = bReader.ReadUInt16()
                    engineData.boostRevLimitDeadband = bReader.ReadUInt16()
                    engineData.fastInterruptType = bReader.ReadByte()
                    engineData.fastInterruptDelayIndex = bReader.ReadByte()

                    engineData.pwmFrequencyIndexA = bReader.ReadByte()
                    engineData.pwmFrequencyIndexB = bReader.ReadByte()
                    ' Each PWM entry is stored as its enable, x-type and y-type bytes, then its x
                    ' and y axes interleaved value by value, then its byte table row by row. The y
                    ' axis is read with the x axis's bounds.
                    For index = 0 To UBound(engineData.pwm)
                        Dim a As Integer
                        a = index
                        engineData.pwm(a).enable = bReader.ReadByte()
                        engineData.pwm(a).xType = bReader.ReadByte()
                        engineData.pwm(a).yType = bReader.ReadByte()
                        For i = 0 To UBound(engineData.pwm(a).xArray)
                            engineData.pwm(a).xArray(i) = bReader.ReadInt16()
                            engineData.pwm(a).yArray(i) = bReader.ReadInt16()
                        Next
                        For idx12 = 0 To UBound(engineData.pwm(a).array, 1)
                            For idx13 = 0 To UBound(engineData.pwm(a).array, 2)
                                engineData.pwm(a).array(idx12, idx13) = bReader.ReadByte()
                            Next
                        Next
                    Next

                    engineData.dataAcqSaveList(4) = bReader.ReadByte()
                    engineData.dataAcqSaveList(5) = bReader.ReadByte()
                    engineData.dataAcqSaveList(6) = bReader.ReadByte()
                    engineData.dataAcqSaveList(7) = bReader.ReadByte()
                    engineData.dataAcqSaveList(8) = bReader.ReadByte()

                    engineData.engineType = bReader.ReadByte()
                    engineData.modelType = bReader.ReadByte()

                    'save room
                    For idx13 = 0 To 64
                        z = bReader.ReadByte()
                    Next

                End If

                ' A full body ends with the bytes 85 and 170 (0x55, 0xAA). A wrong pair returns
                ' False, yet every value read above stays in engineData and arrayData. Table-only
                ' loads never reach this check.
                x1 = bReader.ReadByte()
                x2 = bReader.ReadByte()

                If x1 = 85 And x2 = 170 Then status = True Else status = False
                frmEthernet.decodeExtraArray()
            End If

        Catch
            ' Any exception, such as reaching the end of a short file, lands here; values read
            ' before it are left in place and the load reports failure.
            Dim msg As String = "An error has occured while reading your file." & vbCrLf & "Please resave the file and try to load it again."
            myMsgBox(msg, myMsgBoxType.Critical)
            status = False
        End Try

        Return status
    End Function

    ''' <summary>
    ''' Writes the calibration held in engineData and arrayData to the unit. An index of 0 sends
    ''' everything; 1, 2 or 3 sends only the fuel, ignition or target-lambda table, as the file
    ''' readers' index means.
    ''' </summary>
    Sub SendDataToECU(ByVal index As Integer)
        ' The Write*Array calls take the column range (dimension 2) before the row range
        ' (dimension 1), so each call covers the whole table.
        If index = 0 Or index = 1 Then frmEthernet.WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))
        If index = 0 Or index = 2 Then frmEthernet.WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), 0, UBound(arrayData.ignition.raw, 1))
        If index = 0 Or index = 3 Then frmEthernet.WriteDesiredLambdaArray(0, UBound(arrayData.desiredLambda.raw, 2), 0, UBound(arrayData.desiredLambda.raw, 1))
        ' A single-table send finishes with WriteTableArrays and skips every other block; only
        ' index 0 goes on.
        If index <> 0 Then
            frmEthernet.WriteTableArrays()
            Exit Sub
        End If
        frmEthernet.WriteSetupBlock()
        frmEthernet.WriteTableArrays()
        frmEthernet.WriteDigitalArrays()
        frmEthernet.WriteCompArrays()
        frmEthernet.WriteIdle()
        frmEthernet.WriteLambda()
        frmEthernet.WriteTractionControl()
        frmEthernet.WriteAnalogArrays()
        frmEthernet.WriteUserData()
        ' Eight PWM entries and eight user arrays are written by slot, then four comp slots.
        For i As Byte = 0 To 7
            frmEthernet.WritePwm(i)
            frmEthernet.WriteUserArrays(i)
        Next
        For i As Byte = 0 To 3
            frmEthernet.WriteCompA(i)
        Next
    End Sub

    ''' <summary>
    ''' Version 1 files keep the four temperature curves as one-dimensional runs the length of
    ''' batteryFuelCompArray. Selector 0 to 3 names the comp table that replaces each run (air fuel,
    ''' water fuel, air ignition, water ignition, as the Comp menus open them). The run is spread
    ''' evenly across the table's temperature columns and every load row gets the same values.
    ''' </summary>
    Private Sub fixArray(ByVal data() As Short, ByVal selector As Integer)
        ' Worked example: with last = 10 and cols = 4, columns 0 to 4 take data(0),
        ' data(CInt(2.5)) = data(2), data(5), data(CInt(7.5)) = data(8) and data(10). The division
        ' is floating-point and CInt rounds halves to the even integer, so the first and last
        ' columns get the first and last run values.
        Dim last As Integer = UBound(engineData.batteryFuelCompArray)
        Dim cols As Integer = UBound(engineData.comp(selector).array, 2)
        For col As Integer = 0 To cols
            ' Every row of a column gets the same value, so the table does not vary with load.
            For row As Integer = 0 To UBound(engineData.comp(selector).array, 1)
                engineData.comp(selector).array(row, col) = data(CInt(col * last / cols))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads a file written by SaveDataToFile: a 50-character header naming the file version, the
    ''' 0x1A byte, the major and minor version bytes and the 0xAA start marker. The major version
    ''' picks the reader and the minor one is its versionFlag. A header that does not name the
    ''' version its bytes carry, or a version with no reader, is refused before anything is read.
    ''' </summary>
    Function OpenDataFile(ByVal fileName As String, ByVal index As Integer) As Boolean
        Dim status As Boolean = False
        Try
            ' Using closes the file on every exit, including the early Return False and
            ' exceptions.
            Using bReader As New BinaryReader(File.OpenRead(fileName))
                ' The header is exactly 50 bytes decoded as ASCII; only its start is compared
                ' below.
                Dim header As String = System.Text.Encoding.ASCII.GetString(bReader.ReadBytes(50))
                Dim eof As Byte = bReader.ReadByte()
                Dim major As Byte = bReader.ReadByte()
                Dim minor As Byte = bReader.ReadByte()
                ' Or, unlike OrElse, evaluates every operand, so the marker byte is always
                ' consumed before a reader is called. With version bytes 1 and 0, the header must
                ' begin with the file-type text followed by (V1.0).
                If eof <> &H1A Or bReader.ReadByte() <> &HAA Or Not header.StartsWith("Zentrix Motorworks Labs File (V" & major & "." & minor & ")") Then
                    myMsgBox("Not a calibration file:" & vbCrLf & Path.GetFileName(fileName), myMsgBoxType.Critical)
                    Return False
                End If
                ' The stream now sits at the first table value, where every reader starts.
                Select Case major
                    Case 1
                        status = ReadData_V_1(bReader, index, minor)
                    Case 2
                        status = ReadData_V_2(bReader, index, minor)
                    Case 3
                        status = ReadData_V_3(bReader, index, minor)
                    Case Else
                        ' An unknown major version leaves status False.
                        myMsgBox("Unknown file version: " & major & "." & minor, myMsgBoxType.Critical)
                End Select
            End Using
        Catch
            ' Open failures and files too short for the header end here, and the call returns
            ' False.
            myMsgBox("Not a calibration file:" & vbCrLf & Path.GetFileName(fileName), myMsgBoxType.Critical)
        End Try
        Return status
    End Function

    ''' <summary>
    ''' File > Open (index 0) and Open Fuel / Ignition / Desired Lambda Table (1, 2, 3). After a
    ''' load the windows are set up again and, while online, the loaded data can be sent to the ECU
    ''' the way ImportDataFromCsvFile offers it.
    ''' </summary>
    Private Sub OpenFile(ByVal index As Integer)
        Dim OpenFileDialog1 As New OpenFileDialog()

        ' The dialog starts in the last directory used, and that directory is remembered as soon
        ' as a file is chosen, even if the load then fails.
        OpenFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        OpenFileDialog1.Filter = "PED Files (*.ped)|*.ped|All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim fileName As String = OpenFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ' A failed load stops here with no window refresh and no offer to send, though a
            ' reader may already have changed values.
            If Not OpenDataFile(fileName, index) Then Exit Sub
            ' Only a full load becomes the target for a later Save; a table-only load keeps the
            ' previous file name.
            If index = 0 Then currentSaveFilename = fileName
            If frmGlobal.ecuOnline Then
                ' Sending replaces ecuOnline with a fresh FindEcu result; declining sets it False,
                ' so the program no longer treats the unit as connected.
                If myMsgBox("Send Data to ECU?", myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then
                    SendDataToECU(index)
                    frmGlobal.ecuOnline = FindEcu(False)
                Else
                    frmGlobal.ecuOnline = False
                End If
            End If
            ' Windows are rebuilt after every successful load, online or not.
            SetupAllWindows()
            UpdateOpenWindows()
            UpdateStatusBar()
        End If
    End Sub

    ''' <summary>
    ''' The menu item and the toolbar button both open a full calibration.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenToolStripMenuItem.Click, OpenToolStripButton.Click
        OpenFile(0)
    End Sub

    ''' <summary>
    ''' The table-only opens pass 1, 2 or 3, the index that the reader and SendDataToECU use to pick
    ''' the fuel, ignition or target-lambda table.
    ''' </summary>
    Private Sub OpenFuelMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenFuelMenu.Click
        OpenFile(1)
    End Sub

    Private Sub OpenIgnitionMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenIgnitionMenu.Click
        OpenFile(2)
    End Sub

    Private Sub OpenDesiredLambdaMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OpenDesiredLambdaMenu.Click
        OpenFile(3)
    End Sub

    ''' <summary>
    ''' Save writes to the current file; with none yet it asks for a name like Save As.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveToolStripMenuItem.Click, SaveToolStripButton.Click
        ' Path.GetFileName gives "" for a path with no file part and Nothing for Nothing, and VB's
        ' = treats Nothing as equal to "", so both cases go to Save As.
        If Path.GetFileName(currentSaveFilename) = "" Then
            SaveAsToolStripMenuItem_Click(sender, e)
        Else
            SaveDataToFile(currentSaveFilename)
        End If
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SaveAsToolStripMenuItem.Click
        Dim SaveFileDialog1 As New SaveFileDialog()

        SaveFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        SaveFileDialog1.Filter = "PED Files (*.ped)|*.ped|All Files (*.*)|*.*"
        SaveFileDialog1.AddExtension = True

        If SaveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            ' The name is adopted before writing, so later plain Saves go to this file. The status
            ' bar is refreshed here, which the plain Save path does not do.
            currentSaveFilename = SaveFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(currentSaveFilename)
            SaveDataToFile(currentSaveFilename)
            UpdateStatusBar()
        End If
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
#End Region
End Class
