' Requests a configuration block from the ECU over UDP and, when a reply of exactly 700 bytes
' arrives, unpacks it field by field into frmGlobal.engineData and frmGlobal.boardId. ReadOther
' sends a fixed five-byte request through sendingUdpClient, waits on receivingUdpClient, and walks
' the reply with a running offset, so each later field's position depends on the fields and array
' sizes before it. Multi-byte values take two bytes, high byte first. The forms are refreshed
' through frmSetup.SetupUnits and frmGlobal.updateAllFormsWithLambdaUnits only after a complete
' parse.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Net
Imports System.Net.Sockets
Partial Module frmEthernet
	

    ''' <summary>
    ''' Returns True only when the ECU is online and a 700-byte reply has been parsed. It returns
    ''' False without touching engineData when offline, when Receive throws, or when the reply has
    ''' any other length.
    ''' </summary>
    Public Function ReadOther() As Boolean
        ' One-element array used as the reply after a failed receive; its length of 1 can never
        ' pass the 700-byte check.
        Dim buffer(0) As Byte
        Dim buffer2() As Byte
        Dim toWriteLen As Integer
        Dim x As Integer
        Dim i As Integer
        Dim y As Integer
        Dim yl As Integer
        Dim xl As Integer
        Dim k As Integer
        Dim ptr As Integer
        Dim UDPbuffer() As Byte

        ReadOther = False

        ' Fixed five-byte request. The bytes are sent as they are, and nothing in the reply is
        ' checked against them.
        ReDim buffer2(4)
        buffer2(0) = Asc("P")
        buffer2(1) = Asc("E")
        buffer2(2) = &H8
        buffer2(3) = &H7C
        buffer2(4) = 0


        If frmGlobal.ecuOnline Then

            sendingUdpClient.Send(buffer2, buffer2.Length)

            Try
                ' Receive blocks until a datagram arrives and fills myIpEndPoint with the sender's
                ' address. Any exception it raises is swallowed and replaced by the one-byte
                ' buffer, so the length test below fails.
                UDPbuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                UDPbuffer = buffer
            End Try

            ' Parsing starts at offset 5; the first five bytes of the reply are never read.
            ptr = 5

            ' &H2BC is 700. This check guards only the packet size. The offsets read below depend
            ' on the sizes of engineData's arrays, so those arrays must match the ECU's layout, or
            ' fields land in the wrong places or an index past 699 throws.
            If UDPbuffer.Length = &H2BC Then

                With frmGlobal.engineData

                    ' Fixed-offset single-byte settings. Offset ptr+17 is skipped and ptr+19 is
                    ' never read.
                    .systemTempType = UDPbuffer(ptr + 0)
                    .systemPressureType = UDPbuffer(ptr + 1)
                    .yfzConfig = UDPbuffer(ptr + 2)
                    .loadType = UDPbuffer(ptr + 3)

                    .numberOfTachPulsesType = UDPbuffer(ptr + 4)
                    .numberOfCylindersType = UDPbuffer(ptr + 5)
                    .mapSensorType = UDPbuffer(ptr + 6)
                    .tpsSensorType = UDPbuffer(ptr + 7)
                    .airTempSensorType = UDPbuffer(ptr + 8)
                    .waterTempSensorType = UDPbuffer(ptr + 9)
                    .triggerWheelType = UDPbuffer(ptr + 10)
                    .triggerSensorType = UDPbuffer(ptr + 11)
                    .syncPulsesType = UDPbuffer(ptr + 12)
                    .syncSensorType = UDPbuffer(ptr + 13)
                    .injectionType = UDPbuffer(ptr + 14)
                    .openTimeRangeType = UDPbuffer(ptr + 15)
                    .ignitionType = UDPbuffer(ptr + 16)
                    ' Not taken from the reply; every successful read resets this angle to zero.
                    .triggerReferenceAngle = 0
                    frmGlobal.boardId = UDPbuffer(ptr + 18)

                    .everyOtherRevOpenTimeEnable = UDPbuffer(ptr + 20)

                    ' Two-byte values are big-endian: high byte times 256 plus low byte. For bytes
                    ' &H01 and &H2C this gives 256 + 44 = 300; the largest result, 65535, still
                    ' fits CUShort.
                    .everOtherRevOpenTime = CUShort(UDPbuffer(ptr + 21) * 256 + UDPbuffer(ptr + 22))

                    .smallTableFlag = UDPbuffer(ptr + 23)

                    .tpsSensorMaxVolts = CUShort(UDPbuffer(ptr + 24) * 256 + UDPbuffer(ptr + 25))

                    .tpsSensorMinVolts = CUShort(UDPbuffer(ptr + 26) * 256 + UDPbuffer(ptr + 27))

                    .minOpenTime = CUShort(UDPbuffer(ptr + 28) * 256 + UDPbuffer(ptr + 29))

                    .peakCurrent = CUShort(UDPbuffer(ptr + 30) * 256 + UDPbuffer(ptr + 31))

                    .holdCurrent = CUShort(UDPbuffer(ptr + 32) * 256 + UDPbuffer(ptr + 33))


                    .peakAndHoldEnable = UDPbuffer(ptr + 34)

                    .syncTooth = UDPbuffer(ptr + 35)

                    .ignitionCompMapEnable = UDPbuffer(ptr + 36)
                    .fuelCompMapEnable = UDPbuffer(ptr + 37)

                    .fuelEnable = UDPbuffer(ptr + 38)
                    .fuelCompAirEnable = UDPbuffer(ptr + 39)
                    .fuelCompWaterEnable = UDPbuffer(ptr + 40)
                    .fuelCompBatteryEnable = UDPbuffer(ptr + 41)
                    .fuelCompStartingEnable = UDPbuffer(ptr + 42)
                    .fuelCompAccelEnable = UDPbuffer(ptr + 43)
                    .fuelCompDecelEnable = UDPbuffer(ptr + 44)

                    .ignitionEnable = UDPbuffer(ptr + 45)
                    .ignitionCompAirEnable = UDPbuffer(ptr + 46)
                    .ignitionCompWaterEnable = UDPbuffer(ptr + 47)
                    .ignitionCompStartingEnable = UDPbuffer(ptr + 48)

                    .primaryRevLimitType = UDPbuffer(ptr + 49)
                    .primaryRevLimitRpm = CUShort(UDPbuffer(ptr + 50) * 256 + UDPbuffer(ptr + 51))

                    .secondaryRevLimitType = UDPbuffer(ptr + 52)
                    .secondaryRevLimitRpm = CUShort(UDPbuffer(ptr + 53) * 256 + UDPbuffer(ptr + 54))

                    .startingIgnitionRpm = CUShort(UDPbuffer(ptr + 55) * 256 + UDPbuffer(ptr + 56))

                    ' From here the offset is variable: x starts at reply byte 62 (5 + 57) and
                    ' moves two bytes per battery compensation entry.
                    x = ptr + 57
                    ' The bound is inclusive, so batteryFuelCompPoints + 1 entries are read; with
                    ' a value of 7, eight entries consume 16 bytes and x ends at 78.
                    For y = 0 To .batteryFuelCompPoints
                        .batteryFuelCompArray(y) = CUShort(UDPbuffer(x) * 256 + UDPbuffer(x + 1))
                        x = x + 2
                    Next

                    ' The starting-fuel block is read from x+1, so the byte at x itself is not
                    ' used.
                    .startingFuelComp1 = CUShort(UDPbuffer(x + 1) * 256 + UDPbuffer(x + 2))
                    .startingFuelComp2 = CUShort(UDPbuffer(x + 3) * 256 + UDPbuffer(x + 4))

                    .startingFuelComp3 = CUShort(UDPbuffer(x + 5) * 256 + UDPbuffer(x + 6))

                    .startingFuelComp4 = CUShort(UDPbuffer(x + 7) * 256 + UDPbuffer(x + 8))

                    .startingFuelRevolutions = CUShort(UDPbuffer(x + 9) * 256 + UDPbuffer(x + 10))
                    .startingFuelRpm = CUShort(UDPbuffer(x + 11) * 256 + UDPbuffer(x + 12))
                    .startingFuelPrimingPulse = CUShort(UDPbuffer(x + 13) * 256 + UDPbuffer(x + 14))

                    ' Signed fields pass their high and low bytes to SignedIntConversion instead
                    ' of using the unsigned formula.
                    .startingIgnitionAngle = SignedIntConversion(UDPbuffer(x + 15), UDPbuffer(x + 16))
                    .accelFuelCompTpsRateOfChangeMin = CUShort(UDPbuffer(x + 17) * 256 + UDPbuffer(x + 18))

                    .accelFuelCompInitial = CUShort(UDPbuffer(x + 19) * 256 + UDPbuffer(x + 20))

                    .accelFuelCompCounterMax = CUShort(UDPbuffer(x + 21) * 256 + UDPbuffer(x + 22))
                    .accelFuelCompTpsPercentMin = CUShort(UDPbuffer(x + 23) * 256 + UDPbuffer(x + 24))

                    .accelFuelCompRpm = CUShort(UDPbuffer(x + 25) * 256 + UDPbuffer(x + 26))

                    .decelFuelCompRpm = CUShort(UDPbuffer(x + 27) * 256 + UDPbuffer(x + 28))
                    .decelFuelCompMinTpsPercent = CUShort(UDPbuffer(x + 29) * 256 + UDPbuffer(x + 30))
                    .decelFuelCompRpmDelta = CUShort(UDPbuffer(x + 31) * 256 + UDPbuffer(x + 32))

                    ' Seven two-byte entries occupy x+33 through x+46. Byte x+48, between the
                    ' filter type and the cylinder table, is skipped.
                    For k = 0 To 6
                        .iacRpmBump(k) = SignedIntConversion(UDPbuffer(x + 33 + k * 2), UDPbuffer(x + 34 + k * 2))
                    Next k
                    .iacRpmFilterType = UDPbuffer(x + 47)

                    ' Eight entries occupy x+49 through x+64, so the next block begins at x+65.
                    For k = 0 To 7
                        .cylinderCompIgnitionArray(k) = SignedIntConversion(UDPbuffer(x + 49 + k * 2), UDPbuffer(x + 50 + k * 2))
                    Next k

                    ptr = x + 65

                    ' One byte per digital input. The count follows the array's upper bound, which
                    ' shifts every offset after it.
                    For y = 0 To UBound(.digitalInputType)
                        .digitalInputType(y) = UDPbuffer(ptr)
                        ptr = ptr + 1
                    Next y

                    ' The idle air control block spans ptr through ptr+29; bytes ptr+5, ptr+6,
                    ' ptr+25 and ptr+26 are not read.
                    .iacEnable = UDPbuffer(ptr)
                    .iacPolarity = UDPbuffer(ptr + 1)
                    .iacType = UDPbuffer(ptr + 2)
                    .iacGainP = SignedIntConversion(UDPbuffer(ptr + 3), UDPbuffer(ptr + 4))
                    .iacDesiredPositionStart = SignedIntConversion(UDPbuffer(ptr + 7), UDPbuffer(ptr + 8))
                    .iacDesiredPositionPark = SignedIntConversion(UDPbuffer(ptr + 9), UDPbuffer(ptr + 10))
                    .iacDesiredPositionMin = SignedIntConversion(UDPbuffer(ptr + 11), UDPbuffer(ptr + 12))
                    .iacDesiredPositionMax = SignedIntConversion(UDPbuffer(ptr + 13), UDPbuffer(ptr + 14))
                    .iacIdleRpm0 = SignedIntConversion(UDPbuffer(ptr + 15), UDPbuffer(ptr + 16))
                    .iacIdleRpm1 = SignedIntConversion(UDPbuffer(ptr + 17), UDPbuffer(ptr + 18))
                    .iacRpmStart = SignedIntConversion(UDPbuffer(ptr + 19), UDPbuffer(ptr + 20))
                    .iacTpsPercent = SignedIntConversion(UDPbuffer(ptr + 21), UDPbuffer(ptr + 22))
                    .iacRpmDeadBand = SignedIntConversion(UDPbuffer(ptr + 23), UDPbuffer(ptr + 24))
                    .iacDesiredPositionManual = SignedIntConversion(UDPbuffer(ptr + 27), UDPbuffer(ptr + 28))
                    .iacManualFlag = UDPbuffer(ptr + 29)

                    ptr = ptr + 30

                    ' Eight unsigned values and then eight signed values follow, two bytes each,
                    ' 32 bytes in all.
                    For toWriteLen = 0 To 7
                        .UIextraS(toWriteLen) = CUShort(UDPbuffer(ptr) * 256 + UDPbuffer(ptr + 1))
                        ptr = ptr + 2
                    Next toWriteLen

                    For toWriteLen = 0 To 7
                        .SIextraS(toWriteLen) = SignedIntConversion(UDPbuffer(ptr), UDPbuffer(ptr + 1))
                        ptr = ptr + 2
                    Next toWriteLen

                    ' The entry count follows the array's upper bound, two bytes per entry.
                    For toWriteLen = 0 To UBound(.fuelAngleArray)
                        .fuelAngleArray(toWriteLen) = SignedIntConversion(UDPbuffer(ptr), UDPbuffer(ptr + 1))
                        ptr = ptr + 2
                    Next

                    ' Eight analog filter bytes come first, then ten single-byte settings at ptr
                    ' through ptr+9 before the offset advances by 10.
                    For toWriteLen = 0 To 7
                        .analogChannelFilter(toWriteLen) = UDPbuffer(ptr)
                        ptr = ptr + 1
                    Next toWriteLen

                    .airTempFilterType = UDPbuffer(ptr)
                    .waterTempFilterType = UDPbuffer(ptr + 1)
                    .mapFilterType = UDPbuffer(ptr + 2)
                    .tpsFilterType = UDPbuffer(ptr + 3)
                    .baroFilterType = UDPbuffer(ptr + 4)
                    .lambdaFilterType = UDPbuffer(ptr + 5)

                    .frequencyChannelFilter(0) = UDPbuffer(ptr + 6)
                    .frequencyChannelFilter(1) = UDPbuffer(ptr + 7)
                    .frequencyChannelFilter(2) = UDPbuffer(ptr + 8)
                    .frequencyChannelFilter(3) = UDPbuffer(ptr + 9)

                    ptr = ptr + 10

                    ' The table is read row by row, with the first dimension outer and the second
                    ' inner. For a 2x3 table the order is (0,0), (0,1), (0,2), (1,0) and so on,
                    ' two bytes each.
                    For yl = 0 To UBound(.tcDesiredArray.array, 1)
                        For xl = 0 To UBound(.tcDesiredArray.array, 2)
                            .tcDesiredArray.array(yl, xl) = SignedIntConversion(UDPbuffer(ptr), UDPbuffer(ptr + 1))
                            ptr = ptr + 2
                        Next
                    Next

                    ' The axis values follow the table: the x axis first, then the y axis, each
                    ' sized by its own upper bound.
                    For xl = 0 To UBound(.tcDesiredArray.xArray)
                        .tcDesiredArray.xArray(xl) = SignedIntConversion(UDPbuffer(ptr), UDPbuffer(ptr + 1))
                        ptr = ptr + 2
                    Next

                    For yl = 0 To UBound(.tcDesiredArray.yArray)
                        .tcDesiredArray.yArray(yl) = SignedIntConversion(UDPbuffer(ptr), UDPbuffer(ptr + 1))
                        ptr = ptr + 2
                    Next

                    ' These trailing settings occupy ptr through ptr+14 and are the last bytes
                    ' read from the reply.
                    .tcDesiredArray.xType = UDPbuffer(ptr)
                    .tcDesiredArray.yType = UDPbuffer(ptr + 1)

                    .tcMinTps = SignedIntConversion(UDPbuffer(ptr + 2), UDPbuffer(ptr + 3))
                    .tcMinNonDrivenSpeed = CUShort(UDPbuffer(ptr + 4) * 256 + UDPbuffer(ptr + 5))

                    .lambdaPrimaryStochRatio = CUShort(UDPbuffer(ptr + 6) * 256 + UDPbuffer(ptr + 7))
                    .lambdaSecondaryStochRatio = CUShort(UDPbuffer(ptr + 8) * 256 + UDPbuffer(ptr + 9))
                    .lambdaDisplayType = UDPbuffer(ptr + 10)

                    .iacUpdateRate = CUShort(UDPbuffer(ptr + 11) * 256 + UDPbuffer(ptr + 12))

                    .iacStartTime = CUShort(UDPbuffer(ptr + 13) * 256 + UDPbuffer(ptr + 14))

                    ptr = ptr + 11

                End With

                ' Setup units and every form's lambda units are refreshed only after all fields,
                ' including lambdaDisplayType, have been stored.
                frmSetup.SetupUnits()

                frmGlobal.updateAllFormsWithLambdaUnits()

                ReadOther = True

            End If

        End If

    End Function
End Module
