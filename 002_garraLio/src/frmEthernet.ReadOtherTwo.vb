' Exchanges fixed-layout UDP packets with the ECU. One request pulls a 700-byte block and unpacks
' it into engineData and arrayData. The others push diagnostic output settings, a stop request and
' the compensation tables. Every packet starts with the same four header bytes, and only the third
' differs between the requests here. All four functions share sendingUdpClient, receivingUdpClient
' and myIpEndPoint, and none of them sends anything unless ecuOnline is True. The map-comp arrays
' that ReadOtherTwo fills are the ones WriteCompArrays sends, and in the same order, so their
' sizes shape both packet layouts.
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet
    ''' <summary>
    ''' Requests the block and walks the reply with a byte cursor, copying each field in turn, but
    ''' only when the reply is exactly 700 bytes long. Any other length, a receive exception or an
    ''' offline ECU leaves engineData and arrayData untouched and returns False. Multi-byte words
    ''' are read high byte first.
    ''' </summary>
    Public Function ReadOtherTwo() As Boolean

        ' Four header bytes and then one zero byte; the requests below carry two bytes after their
        ' header.
        Dim txBytes(4) As Byte
        ' Used as the reply when Receive throws. Its length of 1 can never pass the 700-byte test,
        ' so a timeout ends as a False result rather than an exception.
        Dim defaultRxBytes(0) As Byte
        Dim rxBytes() As Byte
        Dim i, j, k, offset As Integer
        Dim lastElement As Integer
        Dim readOK As Boolean = False

        txBytes(0) = 80
        txBytes(1) = 69
        txBytes(2) = 9
        txBytes(3) = 124

        txBytes(4) = 0

        If ecuOnline = True Then
            ' Receive blocks for up to whatever ReceiveTimeout the shared client currently has.
            ' WriteDiagnosticOutputs changes that value and restores it afterwards. The bare Catch
            ' swallows every receive exception.
            sendingUdpClient.Send(txBytes, txBytes.Length)
            Try
                rxBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rxBytes = defaultRxBytes
            End Try

            ' The payload begins at index 5. j is the read cursor and moves forward by the width
            ' of each field it consumes.
            j = 5

            ' The exact length is the only check on the reply before the fields are overwritten.
            If rxBytes.Length = 700 Then

                ' Loop counts come from the arrays' declared bounds. Resizing any of these arrays
                ' therefore shifts every later offset in the packet and has to match what the ECU
                ' sends.
                lastElement = UBound(engineData.chargeTimeArray)
                For i = 0 To lastElement
                    ' Unsigned 16-bit, high byte first: bytes 0x03 and 0xE8 give 3*256+232 = 1000,
                    ' which fits in UInt16.
                    engineData.chargeTimeArray(i) = CType(rxBytes(j) * &H100 + rxBytes(j + 1), UInt16)
                    j = j + 2
                Next i
                lastElement = UBound(engineData.digitalOutputType)
                For i = 0 To lastElement
                    engineData.digitalOutputType(i) = rxBytes(j)
                    j = j + 1
                Next i
                lastElement = UBound(engineData.digitalOutputValues)
                For i = 0 To lastElement
                    ' Signed words pass the same high-then-low byte pair to SignedIntConversion,
                    ' and the result is narrowed to Int16.
                    engineData.digitalOutputValues(i) = CType(SignedIntConversion(rxBytes(j), rxBytes(j + 1)), Int16)
                    j = j + 2
                Next i
                lastElement = UBound(arrayData.loadArray)
                For i = 0 To lastElement
                    arrayData.loadArray(i) = CType(rxBytes(j) * &H100 + rxBytes(j + 1), UInt16)
                    j = j + 2
                Next i
                lastElement = UBound(arrayData.rpmArray)
                For i = 0 To lastElement
                    arrayData.rpmArray(i) = CType(rxBytes(j) * &H100 + rxBytes(j + 1), UInt16)
                    j = j + 2
                Next i
                ' From here the scalar fields are read at fixed offsets from j, and j itself is
                ' not advanced.
                engineData.dataAcqSaveList(0) = rxBytes(j + 1)
                engineData.dataAcqSaveList(1) = rxBytes(j + 2)
                engineData.dataAcqSaveList(2) = rxBytes(j + 3)
                engineData.dataAcqSaveList(3) = rxBytes(j + 4)
                engineData.barometerType = rxBytes(j + 5)
                engineData.barometerChannel = rxBytes(j + 6)
                engineData.barometerLatch = rxBytes(j + 7)
                engineData.fuelCompBaroEnable = rxBytes(j + 8)
                engineData.ignitionCompBaroEnable = rxBytes(j + 9)

                'baro comp arrays
                i = j + 10
                ' i takes over as the byte cursor so that j can serve as the loop index. The bound
                ' is inclusive, so baroFuelCompPoints+1 words (2 bytes each) are consumed; with 8
                ' points that is 18 bytes.
                For j = 0 To engineData.baroFuelCompPoints
                    engineData.baroFuelCompArray(j) = CType(rxBytes(i) * &H100 + rxBytes(i + 1), UInt16)
                    i = i + 2
                Next j
                ' The ignition compensation words are signed and follow directly after the fuel
                ' compensation words.
                For j = 0 To engineData.baroIgnCompPoints
                    engineData.baroIgnCompArray(j) = CType(SignedIntConversion(rxBytes(i), rxBytes(i + 1)), Int16)
                    i = i + 2
                Next j
                ' j becomes the base again. Because of that, where the lambda, trigger and bounds
                ' fields sit in the packet depends on the two baro point counts read above.
                j = i
                engineData.lambdaSensorType = rxBytes(j + 1)
                engineData.lambdaSensorChannel = rxBytes(j + 2)
                engineData.lambdaEnable = rxBytes(j + 3)
                ' The lambda block mixes unsigned words (transport, response, calibration, event
                ' count, startup delay) with signed ones, each decoded to the matching Int16 or
                ' UInt16 type.
                engineData.lambdaTransport = CType(rxBytes(j + 4) * &H100 + rxBytes(j + 5), UInt16)
                engineData.lambdaResponse = CType(rxBytes(j + 6) * &H100 + rxBytes(j + 7), UInt16)
                engineData.lambdaCal_0V = CType(rxBytes(j + 8) * &H100 + rxBytes(j + 9), UInt16)
                engineData.lambdaCal_5V = CType(rxBytes(j + 10) * &H100 + rxBytes(j + 11), UInt16)
                engineData.lambdaCal_1_Lambda_Volt = CType(rxBytes(j + 12) * &H100 + rxBytes(j + 13), UInt16)
                engineData.lambdaMaxStf = CType(SignedIntConversion(rxBytes(j + 14), rxBytes(j + 15)), Int16)
                engineData.lambdaMaxLtf = CType(SignedIntConversion(rxBytes(j + 16), rxBytes(j + 17)), Int16)
                engineData.lambdaMaxStfEvents = CType(rxBytes(j + 18) * &H100 + rxBytes(j + 19), UInt16)
                engineData.lambdaLtfStep = CType(SignedIntConversion(rxBytes(j + 20), rxBytes(j + 21)), Int16)
                engineData.lambdaStfStep = CType(SignedIntConversion(rxBytes(j + 22), rxBytes(j + 23)), Int16)
                engineData.lambdaDeadband = CType(SignedIntConversion(rxBytes(j + 24), rxBytes(j + 25)), Int16)
                engineData.lambdaMaxTpsRate = CType(SignedIntConversion(rxBytes(j + 26), rxBytes(j + 27)), Int16)
                engineData.lambdaMinTemp = CType(SignedIntConversion(rxBytes(j + 28), rxBytes(j + 29)), Int16)
                engineData.lambdaRpmDeadband = CType(SignedIntConversion(rxBytes(j + 30), rxBytes(j + 31)), Int16)
                engineData.lambdaLoadDeadBand = CType(SignedIntConversion(rxBytes(j + 32), rxBytes(j + 33)), Int16)
                engineData.lambdaStartupDelay = CType(rxBytes(j + 34) * &H100 + rxBytes(j + 35), UInt16)
                engineData.lambdaStfDeadband = CType(SignedIntConversion(rxBytes(j + 36), rxBytes(j + 37)), Int16)
                ' Trigger and sync settings, flood clear and the data acquisition start settings
                ' are single bytes; the rev-limit deadbands between them are unsigned words.
                engineData.triggerPolarityType = rxBytes(j + 38)
                engineData.triggerPeakType = rxBytes(j + 39)
                engineData.syncPolarityType = rxBytes(j + 40)
                engineData.syncPeakType = rxBytes(j + 41)
                engineData.floodClearEnable = rxBytes(j + 42)
                engineData.primaryRevLimitDeadband = CType(rxBytes(j + 43) * &H100 + rxBytes(j + 44), UInt16)
                engineData.secondaryRevLimitDeadband = CType(rxBytes(j + 45) * &H100 + rxBytes(j + 46), UInt16)
                engineData.dataAcqStartChannel = rxBytes(j + 47)
                engineData.dataAcqStartAndOr = rxBytes(j + 48)
                engineData.dataAcqStartCondition = rxBytes(j + 49)

                ' Six lower/upper bound pairs, each value a signed word, filling j+50 to j+73.
                engineData.airTempLowerBounds = CType(SignedIntConversion(rxBytes(j + 50), rxBytes(j + 51)), Int16)
                engineData.airTempUpperBounds = CType(SignedIntConversion(rxBytes(j + 52), rxBytes(j + 53)), Int16)
                engineData.waterTempLowerBounds = CType(SignedIntConversion(rxBytes(j + 54), rxBytes(j + 55)), Int16)
                engineData.waterTempUpperBounds = CType(SignedIntConversion(rxBytes(j + 56), rxBytes(j + 57)), Int16)
                engineData.tpsSensorLowerBounds = CType(SignedIntConversion(rxBytes(j + 58), rxBytes(j + 59)), Int16)
                engineData.tpsSensorUpperBounds = CType(SignedIntConversion(rxBytes(j + 60), rxBytes(j + 61)), Int16)
                engineData.mapSensorLowerBounds = CType(SignedIntConversion(rxBytes(j + 62), rxBytes(j + 63)), Int16)
                engineData.mapSensorUpperBounds = CType(SignedIntConversion(rxBytes(j + 64), rxBytes(j + 65)), Int16)
                engineData.barometerLowerBounds = CType(SignedIntConversion(rxBytes(j + 66), rxBytes(j + 67)), Int16)
                engineData.barometerUpperBounds = CType(SignedIntConversion(rxBytes(j + 68), rxBytes(j + 69)), Int16)
                engineData.lambdaLowerBounds = CType(SignedIntConversion(rxBytes(j + 70), rxBytes(j + 71)), Int16)
                engineData.lambdaUpperBounds = CType(SignedIntConversion(rxBytes(j + 72), rxBytes(j + 73)), Int16)

                ' The save-list entries are spread through the packet: 0-3 earlier, 4-7 here, then
                ' 8, and 9-11 further on.
                engineData.dataAcqSaveList(4) = rxBytes(j + 74)
                engineData.dataAcqSaveList(5) = rxBytes(j + 75)
                engineData.dataAcqSaveList(6) = rxBytes(j + 76)
                engineData.dataAcqSaveList(7) = rxBytes(j + 77)
                engineData.dataAcqUpdateCountMax = rxBytes(j + 78)

                ' Staged, accel comp and boost rev-limit settings are single bytes, except the
                ' boost map and deadband, which are unsigned words.
                engineData.stagedEnable = rxBytes(j + 79)
                engineData.stagedLoadIndex = rxBytes(j + 80)
                engineData.stagedRpmIndex = rxBytes(j + 81)
                engineData.accelFuelCompType = rxBytes(j + 82)
                engineData.boostRevLimitType = rxBytes(j + 83)
                engineData.boostRevLimitMap = CType(rxBytes(j + 84) * &H100 + rxBytes(j + 85), UInt16)
                engineData.boostRevLimitDeadband = CType(rxBytes(j + 86) * &H100 + rxBytes(j + 87), UInt16)

                engineData.fastInterruptType = rxBytes(j + 88)
                engineData.fastInterruptDelayIndex = rxBytes(j + 89)
                engineData.digitalInputDirection = rxBytes(j + 90)
                engineData.pwmFrequencyIndexA = rxBytes(j + 91)
                engineData.pwmFrequencyIndexB = rxBytes(j + 92)
                engineData.engineType = rxBytes(j + 93)
                engineData.dataAcqSaveList(8) = rxBytes(j + 94)
                engineData.modelType = rxBytes(j + 95)
                'temp sensors
                offset = 96
                ' Four sensors by three points, row by row, 2 bytes each. That is 24 bytes from
                ' j+96 to j+119, so the next field is read at j+120. For example, k=1 and i=2
                ' starts at j+96+2*(1*3+2) = j+106.
                For k = 0 To 3
                    For i = 0 To 2
                        engineData.tempSensorResistance(k, i) = CType(rxBytes(j + offset) * &H100 + rxBytes(j + offset + 1), UInt16)
                        offset = offset + 2
                    Next i
                Next k
                engineData.user1TempSensorType = rxBytes(j + 120)
                engineData.user2TempSensorType = rxBytes(j + 121)
                engineData.userTempEnable = rxBytes(j + 122)
                offset = 123
                ' Each entry takes six bytes: type, channel, then two signed cut points. Entry i
                ' starts at j+123+6*i, so entry 3 starts at j+141.
                For i = 0 To 3
                    engineData.analogCutType(i) = rxBytes(j + offset)
                    engineData.analogCutChannel(i) = rxBytes(j + offset + 1)
                    engineData.analogCutPoints(i, 0) = CType(SignedIntConversion(rxBytes(j + offset + 2), rxBytes(j + offset + 3)), Int16)
                    engineData.analogCutPoints(i, 1) = CType(SignedIntConversion(rxBytes(j + offset + 4), rxBytes(j + offset + 5)), Int16)
                    offset = offset + 6
                Next i
                engineData.dataAcqSaveList(9) = rxBytes(j + 150)
                engineData.dataAcqSaveList(10) = rxBytes(j + 151)
                engineData.dataAcqSaveList(11) = rxBytes(j + 152)
                ' Upper calibration values come before lower ones here, the reverse of the bounds
                ' pairs above.
                engineData.mapSensorUpperCal = CType(SignedIntConversion(rxBytes(j + 153), rxBytes(j + 154)), Int16)
                engineData.mapSensorLowerCal = CType(SignedIntConversion(rxBytes(j + 155), rxBytes(j + 156)), Int16)
                engineData.barometerUpperCal = CType(SignedIntConversion(rxBytes(j + 157), rxBytes(j + 158)), Int16)
                engineData.barometerLowerCal = CType(SignedIntConversion(rxBytes(j + 159), rxBytes(j + 160)), Int16)

                ' The traction control block holds byte flags and channels, two unsigned distances
                ' and signed gain and limit words.
                engineData.tcEnable = rxBytes(j + 161)
                engineData.tcType = rxBytes(j + 162)
                engineData.tcChannel(0) = rxBytes(j + 163)
                engineData.tcChannel(1) = rxBytes(j + 164)
                engineData.tcChannel(2) = rxBytes(j + 165)
                engineData.tcChannel(3) = rxBytes(j + 166)
                engineData.tcPulses(0) = rxBytes(j + 167)
                engineData.tcPulses(1) = rxBytes(j + 168)
                engineData.tcDistance(0) = CType(rxBytes(j + 169) * &H100 + rxBytes(j + 170), UInt16)
                engineData.tcDistance(1) = CType(rxBytes(j + 171) * &H100 + rxBytes(j + 172), UInt16)
                engineData.tcAverageFactor(0) = rxBytes(j + 173)
                engineData.tcAverageFactor(1) = rxBytes(j + 174)
                engineData.tcDesiredValue = CType(SignedIntConversion(rxBytes(j + 175), rxBytes(j + 176)), Int16)
                engineData.tcMaxIgnitionCutPercent = CType(SignedIntConversion(rxBytes(j + 177), rxBytes(j + 178)), Int16)
                engineData.tcMaxIgnitionReduction = CType(SignedIntConversion(rxBytes(j + 179), rxBytes(j + 180)), Int16)
                engineData.tcGainP = CType(SignedIntConversion(rxBytes(j + 181), rxBytes(j + 182)), Int16)
                engineData.tcGainI = CType(SignedIntConversion(rxBytes(j + 183), rxBytes(j + 184)), Int16)
                engineData.ignitionAngleMax = CType(SignedIntConversion(rxBytes(j + 185), rxBytes(j + 186)), Int16)
                engineData.ignitionAngleMin = CType(SignedIntConversion(rxBytes(j + 187), rxBytes(j + 188)), Int16)
                engineData.dataAcqStartValue = CType(SignedIntConversion(rxBytes(j + 189), rxBytes(j + 190)), Int16)
                engineData.dataAcqStartGreaterLess = rxBytes(j + 191)
                engineData.tcCutGainP = CType(SignedIntConversion(rxBytes(j + 192), rxBytes(j + 193)), Int16)
                engineData.tcCutGainI = CType(SignedIntConversion(rxBytes(j + 194), rxBytes(j + 195)), Int16)
                ' Eight cylinders, each with one byte for the tooth and one for the offset angle.
                ' These bytes end at j+211.
                engineData.cylinderTooth(0) = rxBytes(j + 196)
                engineData.cylinderTooth(1) = rxBytes(j + 197)
                engineData.cylinderTooth(2) = rxBytes(j + 198)
                engineData.cylinderTooth(3) = rxBytes(j + 199)
                engineData.cylinderTooth(4) = rxBytes(j + 200)
                engineData.cylinderTooth(5) = rxBytes(j + 201)
                engineData.cylinderTooth(6) = rxBytes(j + 202)
                engineData.cylinderTooth(7) = rxBytes(j + 203)
                engineData.cylinderOffsetAngle(0) = rxBytes(j + 204)
                engineData.cylinderOffsetAngle(1) = rxBytes(j + 205)
                engineData.cylinderOffsetAngle(2) = rxBytes(j + 206)
                engineData.cylinderOffsetAngle(3) = rxBytes(j + 207)
                engineData.cylinderOffsetAngle(4) = rxBytes(j + 208)
                engineData.cylinderOffsetAngle(5) = rxBytes(j + 209)
                engineData.cylinderOffsetAngle(6) = rxBytes(j + 210)
                engineData.cylinderOffsetAngle(7) = rxBytes(j + 211)

                ' The map-comp arrays begin right after the last cylinder offset byte. i is the
                ' cursor again while j is the loop index.
                i = j + 212
                lastElement = UBound(engineData.mapCompMapArray)
                For j = 0 To lastElement
                    engineData.mapCompMapArray(j) = CType(SignedIntConversion(rxBytes(i), rxBytes(i + 1)), Int16)
                    i = i + 2
                Next j
                lastElement = UBound(engineData.mapCompFuelArray)
                For j = 0 To lastElement
                    engineData.mapCompFuelArray(j) = CType(SignedIntConversion(rxBytes(i), rxBytes(i + 1)), Int16)
                    i = i + 2
                Next j
                lastElement = UBound(engineData.mapCompIgnitionArray)
                For j = 0 To lastElement
                    engineData.mapCompIgnitionArray(j) = CType(SignedIntConversion(rxBytes(i), rxBytes(i + 1)), Int16)
                    i = i + 2
                Next j
                ' j becomes the base for the four lambda load and rpm limits that follow the comp
                ' arrays.
                j = i 'extends comp arrays
                engineData.lambdaMinLoad = CType(SignedIntConversion(rxBytes(j), rxBytes(j + 1)), Int16)
                engineData.lambdaMaxLoad = CType(SignedIntConversion(rxBytes(j + 2), rxBytes(j + 3)), Int16)
                engineData.lambdaMinRpm = CType(SignedIntConversion(rxBytes(j + 4), rxBytes(j + 5)), Int16)
                engineData.lambdaMaxRpm = CType(SignedIntConversion(rxBytes(j + 6), rxBytes(j + 7)), Int16)
                ' Moves past those four signed words (4 x 2 bytes).
                j = j + 8
                'digital input fixed timing
                lastElement = UBound(engineData.digitalInputFixedAdvance)
                ' The digital input fixed-advance words are signed, and the loop count comes from
                ' the array bound.
                For i = 0 To lastElement
                    engineData.digitalInputFixedAdvance(i) = CType(SignedIntConversion(rxBytes(j), rxBytes(j + 1)), Int16)
                    j = j + 2
                Next i
                engineData.infoLightEnable1 = rxBytes(j)
                engineData.infoLightEnable2 = rxBytes(j + 1)
                engineData.cylinderCompFuelType = rxBytes(j + 2)
                ' The cursor moves past the two info-light bytes and the fuel comp type byte.
                i = j + 3
                lastElement = UBound(engineData.cylinderCompFuelInputArray)
                For j = 0 To lastElement
                    engineData.cylinderCompFuelInputArray(j) = CType(SignedIntConversion(rxBytes(i), rxBytes(i + 1)), Int16)
                    i = i + 2
                Next j
                lastElement = UBound(engineData.cylinderCompFuelValueArray)
                ' VB evaluates a For bound once on entry. Reassigning lastElement to the second
                ' dimension inside the loop therefore does not change how many rows k covers.
                ' Values arrive row by row: with 2 columns, element (1,0) is the third word read.
                For k = 0 To lastElement
                    lastElement = UBound(engineData.cylinderCompFuelValueArray, 2)
                    For j = 0 To lastElement
                        engineData.cylinderCompFuelValueArray(k, j) = CType(SignedIntConversion(rxBytes(i), rxBytes(i + 1)), Int16)
                        i = i + 2
                    Next j
                Next k
                ' The last two flags follow the cylinder comp values. readOK becomes True only
                ' after every field has been copied.
                j = i 'extendsCylinderCompFuel arrays
                engineData.smartCoilEnable = rxBytes(j)
                engineData.cylinderCompFuelEnable = rxBytes(j + 1)
                readOK = True
            Else
                'wrong number of bytes returned from ECU
            End If
        End If

        ' Also False when ecuOnline is False. The write functions below return True when offline.
        Return readOK

    End Function
    ''' <summary>
    ''' Sends the current diagnostic settings as one 11-byte payload and judges the reply with
    ''' CheckForOK. When offline it sends nothing and returns True.
    ''' </summary>
    Public Function WriteDiagnosticOutputs() As Boolean
        Dim dataLength As UInt16
        Dim txByteArray() As Byte
        Dim defaultRxBytes(0) As Byte
        Dim rxBytes() As Byte
        Dim writeOK As Boolean

        If ecuOnline = True Then
            ' The payload holds six single-byte flags, a fixed-advance enable byte, a signed
            ' advance word and an unsigned on-time word: 6+1+2+2 = 11.
            dataLength = 11

            ' An upper bound of dataLength+5 gives 17 bytes (indexes 0 to 16): 4 header bytes, 2
            ' length bytes and 11 payload bytes.
            ReDim txByteArray(dataLength + 5)

            writeOK = False

            txByteArray(0) = 80
            txByteArray(1) = 69
            txByteArray(2) = 46
            txByteArray(3) = 124
            ' Bytes 4 and 5 carry the payload length, split by the same helpers used for the
            ' unsigned on-time word.
            txByteArray(4) = HighByteUI(dataLength)
            txByteArray(5) = LowByteUI(dataLength)

            txByteArray(6) = diagnosticFireInjector
            txByteArray(7) = diagnosticFireCoil
            txByteArray(8) = diagnosticFireDigital1
            txByteArray(9) = diagnosticFireDigital2
            txByteArray(10) = diagnosticDisableInjector
            txByteArray(11) = diagnosticDisableCoil
            txByteArray(12) = diagnosticFixedAdvanceEnable
            ' The advance is signed, so it goes through the SI helpers; the on-time after it uses
            ' the UI helpers.
            txByteArray(13) = HighByteSI(diagnosticFixedAdvance)
            txByteArray(14) = LowbyteSI(diagnosticFixedAdvance)
            txByteArray(15) = HighByteUI(diagnosticDigitalOutputOnTime)
            txByteArray(16) = LowByteUI(diagnosticDigitalOutputOnTime)

            sendingUdpClient.Send(txByteArray, txByteArray.Length)
            ' The timeout is in milliseconds and applies to this reply only. It is set back to
            ' ethernetTimeOutValue once the reply is checked, because the same client serves every
            ' other receive, including ReadOtherTwo's.
            receivingUdpClient.Client.ReceiveTimeout = 3000
            Try
                rxBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' A receive exception leaves a one-byte reply for CheckForOK to judge, not an
                ' exception for the caller.
                rxBytes = defaultRxBytes
            End Try
            writeOK = CheckForOK(rxBytes)
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Else
            ' When offline nothing goes out, and True is returned.
            writeOK = True
        End If

        Return writeOK
    End Function
    ''' <summary>
    ''' Sends the stop request through SendUdpData and returns CheckForOK's verdict on the reply.
    ''' When offline it sends nothing and returns False.
    ''' </summary>
    Public Function StopEngine() As Boolean

        Dim txBytes(5) As Byte
        Dim rxBytes() As Byte
        Dim stopOK As Boolean = False

        txBytes(0) = 80
        txBytes(1) = 69
        txBytes(2) = 47
        txBytes(3) = 124
        ' Bytes 4 and 5 are zero, in the same position the write requests use for the payload
        ' length.
        txBytes(4) = 0
        txBytes(5) = 0

        If ecuOnline = True Then
            rxBytes = SendUdpData(txBytes, -1)
            stopOK = CheckForOK(rxBytes)
        End If

        Return stopOK
    End Function
    ''' <summary>
    ''' Packs six compensation tables into one packet, in this order: battery fuel, baro fuel, baro
    ''' ignition, then map-comp map, fuel and ignition. It returns CheckForOK's verdict on the
    ''' reply, or True when offline.
    ''' </summary>
    Public Function WriteCompArrays() As Boolean
        Dim writeOK As Boolean
        Dim i As Integer
        Dim datalength As UInt16
        Dim txByteArray() As Byte
        Dim rxBytes() As Byte

        If ecuOnline = True Then
            ' This is set before anything is sent, so it stays True even when the ECU rejects or
            ' misses the packet.
            dataChangedFlag = True

            ' The declared payload length of 230 goes into header bytes 4 and 5. The buffer size
            ' is also taken from this number and not from the lengths of the arrays being sent.
            datalength = 210 + 20
            ReDim txByteArray(datalength + 6)

            txByteArray(0) = 80
            txByteArray(1) = 69
            txByteArray(2) = 31
            txByteArray(3) = 124
            txByteArray(4) = HighByteUI(datalength)
            txByteArray(5) = LowByteUI(datalength)

            ' i is the write cursor. It starts right after the 4 header bytes and 2 length bytes.
            i = 6

            'battery and baro comp arrays
            For j = 0 To engineData.batteryFuelCompPoints
                ' Battery and baro fuel values are unsigned and use the UI helpers. Baro ignition
                ' and map-comp values are signed and use the SI helpers, matching the signed
                ' decoding in ReadOtherTwo.
                txByteArray(i) = HighByteUI(engineData.batteryFuelCompArray(j))
                txByteArray(i + 1) = LowByteUI(engineData.batteryFuelCompArray(j))
                i = i + 2
            Next j
            ' The inclusive bounds use the point-count fields, as ReadOtherTwo does. Each table
            ' therefore takes (points+1)*2 bytes.
            For j = 0 To engineData.baroFuelCompPoints
                txByteArray(i) = HighByteUI(engineData.baroFuelCompArray(j))
                txByteArray(i + 1) = LowByteUI(engineData.baroFuelCompArray(j))
                i = i + 2
            Next j
            For j = 0 To engineData.baroIgnCompPoints
                txByteArray(i) = HighByteSI(engineData.baroIgnCompArray(j))
                txByteArray(i + 1) = LowbyteSI(engineData.baroIgnCompArray(j))
                i = i + 2
            Next j
            ' The three map-comp arrays go out in the same order ReadOtherTwo reads them, with
            ' their counts taken from the array bounds.
            For j = 0 To UBound(engineData.mapCompMapArray)
                txByteArray(i) = HighByteSI(engineData.mapCompMapArray(j))
                txByteArray(i + 1) = LowbyteSI(engineData.mapCompMapArray(j))
                i = i + 2
            Next j
            For j = 0 To UBound(engineData.mapCompFuelArray)
                txByteArray(i) = HighByteSI(engineData.mapCompFuelArray(j))
                txByteArray(i + 1) = LowbyteSI(engineData.mapCompFuelArray(j))
                i = i + 2
            Next j
            For j = 0 To UBound(engineData.mapCompIgnitionArray)
                txByteArray(i) = HighByteSI(engineData.mapCompIgnitionArray(j))
                txByteArray(i + 1) = LowbyteSI(engineData.mapCompIgnitionArray(j))
                i = i + 2
            Next j
            'send data
            rxBytes = SendUdpData(txByteArray, -1)
            ' The result depends only on CheckForOK's reading of the reply returned by
            ' SendUdpData.
            writeOK = CheckForOK(rxBytes)
        Else
            writeOK = True
        End If

        Return writeOK
    End Function
End Module
