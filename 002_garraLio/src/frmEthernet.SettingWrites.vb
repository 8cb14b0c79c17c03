' Packs engine settings from the shared engineData into command buffers for the ECU and reads user
' channel names and calibrations back from it. Every Write function sets dataChangedFlag while
' ecuOnline holds, then fills a fixed-size buffer. Each buffer starts with 'P', 'E', a command
' character, '|' and the two bytes of crcData, followed by fields in a fixed order. The buffer
' goes to SendUdpData, and the result is what CheckForOK makes of the reply; when offline, nothing
' is sent and True is returned. ReadUserData instead sends a five-byte request on
' sendingUdpClient, waits on receivingUdpClient, and decodes only a reply of exactly 400 bytes.
' WriteUserData packs the same channel blocks in the same order, starting one byte later.
Partial Module frmEthernet

    ''' <summary>
    ''' Sends the idle-control settings as a 50-byte block with command character '#'; the result is
    ''' CheckForOK's verdict on the reply.
    ''' </summary>
    Public Function WriteIdle() As Boolean

        Dim crcData As UInt16
        Dim rxData() As Byte
        Dim udpWriteBuffer() As Byte
        Dim index As Integer

        If ecuOnline Then

            ' The flag is set before the send, so it stays True even if the ECU never answers or
            ' rejects the block.
            dataChangedFlag = True

            ' crcData does two jobs: it sizes the buffer and goes into header bytes 4 and 5 as the
            ' declared length.
            crcData = 50

            ' ReDim takes an upper bound, so this gives 57 bytes (0 to 56). The fields below end
            ' at byte 52 (index + 46), so bytes 53 to 56 go out as zeros.
            ReDim udpWriteBuffer(crcData + 6)
            udpWriteBuffer(0) = Asc("P"c)
            udpWriteBuffer(1) = Asc("E"c)
            udpWriteBuffer(2) = Asc("#"c)
            udpWriteBuffer(3) = Asc("|"c)
            udpWriteBuffer(4) = HighByteUI(crcData)
            udpWriteBuffer(5) = LowByteUI(crcData)

            index = 6

            udpWriteBuffer(index) = engineData.iacEnable
            udpWriteBuffer(index + 1) = engineData.iacPolarity
            udpWriteBuffer(index + 2) = engineData.iacType
            ' In every two-byte field, the HighByte helper's result takes the lower offset and the
            ' Lowbyte result the next one.
            udpWriteBuffer(index + 3) = HighByteSI(engineData.iacGainP)
            udpWriteBuffer(index + 4) = LowbyteSI(engineData.iacGainP)
            udpWriteBuffer(index + 5) = 0 ' iacGainI
            udpWriteBuffer(index + 6) = 0 ' iacGainD
            udpWriteBuffer(index + 7) = HighByteSI(engineData.iacDesiredPositionStart)
            udpWriteBuffer(index + 8) = LowbyteSI(engineData.iacDesiredPositionStart)
            udpWriteBuffer(index + 9) = HighByteSI(engineData.iacDesiredPositionPark)
            udpWriteBuffer(index + 10) = LowbyteSI(engineData.iacDesiredPositionPark)
            udpWriteBuffer(index + 11) = HighByteSI(engineData.iacDesiredPositionMin)
            udpWriteBuffer(index + 12) = LowbyteSI(engineData.iacDesiredPositionMin)
            udpWriteBuffer(index + 13) = HighByteSI(engineData.iacDesiredPositionMax)
            udpWriteBuffer(index + 14) = LowbyteSI(engineData.iacDesiredPositionMax)
            udpWriteBuffer(index + 15) = HighByteSI(engineData.iacIdleRpm0)
            udpWriteBuffer(index + 16) = LowbyteSI(engineData.iacIdleRpm0)
            udpWriteBuffer(index + 17) = HighByteSI(engineData.iacIdleRpm1)
            udpWriteBuffer(index + 18) = LowbyteSI(engineData.iacIdleRpm1)
            udpWriteBuffer(index + 19) = HighByteSI(engineData.iacRpmStart)
            udpWriteBuffer(index + 20) = LowbyteSI(engineData.iacRpmStart)
            udpWriteBuffer(index + 21) = HighByteSI(engineData.iacTpsPercent)
            udpWriteBuffer(index + 22) = LowbyteSI(engineData.iacTpsPercent)
            udpWriteBuffer(index + 23) = HighByteSI(engineData.iacRpmDeadBand)
            udpWriteBuffer(index + 24) = LowbyteSI(engineData.iacRpmDeadBand)
            udpWriteBuffer(index + 25) = HighByteSI(engineData.iacDesiredPositionManual)
            udpWriteBuffer(index + 26) = LowbyteSI(engineData.iacDesiredPositionManual)
            ' iacManualFlag is a single byte, so the bump words that follow start at offset 34
            ' rather than on an even offset.
            udpWriteBuffer(index + 27) = engineData.iacManualFlag
            udpWriteBuffer(index + 28) = HighByteSI(engineData.iacRpmBump(0))
            udpWriteBuffer(index + 29) = LowbyteSI(engineData.iacRpmBump(0))
            udpWriteBuffer(index + 30) = HighByteSI(engineData.iacRpmBump(1))
            udpWriteBuffer(index + 31) = LowbyteSI(engineData.iacRpmBump(1))
            udpWriteBuffer(index + 32) = HighByteSI(engineData.iacRpmBump(2))
            udpWriteBuffer(index + 33) = LowbyteSI(engineData.iacRpmBump(2))
            udpWriteBuffer(index + 34) = HighByteSI(engineData.iacRpmBump(3))
            udpWriteBuffer(index + 35) = LowbyteSI(engineData.iacRpmBump(3))
            udpWriteBuffer(index + 36) = HighByteSI(engineData.iacRpmBump(4))
            udpWriteBuffer(index + 37) = LowbyteSI(engineData.iacRpmBump(4))
            udpWriteBuffer(index + 38) = HighByteSI(engineData.iacRpmBump(5))
            udpWriteBuffer(index + 39) = LowbyteSI(engineData.iacRpmBump(5))
            udpWriteBuffer(index + 40) = HighByteSI(engineData.iacRpmBump(6))
            udpWriteBuffer(index + 41) = LowbyteSI(engineData.iacRpmBump(6))
            udpWriteBuffer(index + 42) = engineData.iacRpmFilterType
            udpWriteBuffer(index + 43) = HighByteUI(engineData.iacUpdateRate)
            udpWriteBuffer(index + 44) = LowByteUI(engineData.iacUpdateRate)
            udpWriteBuffer(index + 45) = HighByteUI(engineData.iacStartTime)
            udpWriteBuffer(index + 46) = LowByteUI(engineData.iacStartTime)

            ' The whole 57-byte array is passed, including the trailing zero bytes.
            rxData = SendUdpData(udpWriteBuffer, -1)
            WriteIdle = CheckForOK(rxData)

        Else
            ' Offline writes report success so that a caller saving several blocks in a row is not
            ' stopped when no ECU is connected.
            WriteIdle = True

        End If  ' If ecuOnline Then

    End Function

    ''' <summary>
    ''' Sends the traction-control settings and the tcDesiredArray table as a 200-byte block with
    ''' command character 'P'. Fixed fields come first, then the table, its two axes and its two
    ''' axis types.
    ''' </summary>
    Public Function WriteTractionControl() As Boolean

        Dim crcData As UInt16
        Dim rxData() As Byte
        Dim udpWriteBuffer() As Byte
        Dim index, x, y As Integer

        If ecuOnline Then
            dataChangedFlag = True

            crcData = 200

            ' 207 bytes (0 to 206). The table part varies with the array sizes, so everything must
            ' fit: 38 + 2 × (cells + x points + y points) + 2 must not exceed 207, or an index
            ' here throws. For example, an 8 × 8 table with two 8-point axes uses 38 + 160 + 2 =
            ' 200 bytes and leaves 200 to 206 zero.
            ReDim udpWriteBuffer(crcData + 6)
            udpWriteBuffer(0) = Asc("P"c)
            udpWriteBuffer(1) = Asc("E"c)
            udpWriteBuffer(2) = Asc("P"c)
            udpWriteBuffer(3) = Asc("|"c)
            udpWriteBuffer(4) = HighByteUI(crcData)
            udpWriteBuffer(5) = LowByteUI(crcData)

            index = 6

            udpWriteBuffer(index) = engineData.tcEnable
            udpWriteBuffer(index + 1) = engineData.tcType
            ' Channel numbers, pulse counts and average factors are each stored in one byte, so
            ' their values must fit in 0 to 255 for the Byte assignment to succeed.
            udpWriteBuffer(index + 2) = engineData.tcChannel(0)
            udpWriteBuffer(index + 3) = engineData.tcChannel(1)
            udpWriteBuffer(index + 4) = engineData.tcChannel(2)
            udpWriteBuffer(index + 5) = engineData.tcChannel(3)
            udpWriteBuffer(index + 6) = engineData.tcPulses(0)
            udpWriteBuffer(index + 7) = engineData.tcPulses(1)
            udpWriteBuffer(index + 8) = HighByteUI(engineData.tcDistance(0))
            udpWriteBuffer(index + 9) = LowByteUI(engineData.tcDistance(0))
            udpWriteBuffer(index + 10) = HighByteUI(engineData.tcDistance(1))
            udpWriteBuffer(index + 11) = LowByteUI(engineData.tcDistance(1))
            udpWriteBuffer(index + 12) = engineData.tcAverageFactor(0)
            udpWriteBuffer(index + 13) = engineData.tcAverageFactor(1)
            ' These two offsets (20 and 21) go out as zero between the averaging factors and the
            ' ignition reduction word.
            udpWriteBuffer(index + 14) = 0
            udpWriteBuffer(index + 15) = 0
            udpWriteBuffer(index + 16) = HighByteSI(engineData.tcMaxIgnitionReduction)
            udpWriteBuffer(index + 17) = LowbyteSI(engineData.tcMaxIgnitionReduction)
            udpWriteBuffer(index + 18) = HighByteSI(engineData.tcMaxIgnitionCutPercent)
            udpWriteBuffer(index + 19) = LowbyteSI(engineData.tcMaxIgnitionCutPercent)
            udpWriteBuffer(index + 20) = HighByteSI(engineData.tcGainP)
            udpWriteBuffer(index + 21) = LowbyteSI(engineData.tcGainP)
            udpWriteBuffer(index + 22) = HighByteSI(engineData.tcGainI)
            udpWriteBuffer(index + 23) = LowbyteSI(engineData.tcGainI)
            udpWriteBuffer(index + 24) = HighByteSI(engineData.tcCutGainP)
            udpWriteBuffer(index + 25) = LowbyteSI(engineData.tcCutGainP)
            udpWriteBuffer(index + 26) = HighByteSI(engineData.tcCutGainI)
            udpWriteBuffer(index + 27) = LowbyteSI(engineData.tcCutGainI)
            udpWriteBuffer(index + 28) = HighByteSI(engineData.tcMinTps)
            udpWriteBuffer(index + 29) = LowbyteSI(engineData.tcMinTps)
            udpWriteBuffer(index + 30) = HighByteUI(engineData.tcMinNonDrivenSpeed)
            udpWriteBuffer(index + 31) = LowByteUI(engineData.tcMinNonDrivenSpeed)

            ' Skips the 32 fixed bytes so that the table starts at offset 38.
            index += 32

            ' The first dimension is the outer loop, so all cells of x = 0 go out before any of x
            ' = 1, each as two bytes.
            For x = 0 To UBound(engineData.tcDesiredArray.array, 1)
                For y = 0 To UBound(engineData.tcDesiredArray.array, 2)
                    udpWriteBuffer(index) = HighByteSI(engineData.tcDesiredArray.array(x, y))
                    udpWriteBuffer(index + 1) = LowbyteSI(engineData.tcDesiredArray.array(x, y))
                    index += 2
                Next
            Next

            ' The axis lengths come from the arrays themselves. They are not tied to the table
            ' dimensions here, so a mismatch would still be sent as is.
            For x = 0 To UBound(engineData.tcDesiredArray.xArray, 1)
                udpWriteBuffer(index) = HighByteSI(engineData.tcDesiredArray.xArray(x))
                udpWriteBuffer(index + 1) = LowbyteSI(engineData.tcDesiredArray.xArray(x))
                index += 2
            Next

            For x = 0 To UBound(engineData.tcDesiredArray.yArray, 1)
                udpWriteBuffer(index) = HighByteSI(engineData.tcDesiredArray.yArray(x))
                udpWriteBuffer(index + 1) = LowbyteSI(engineData.tcDesiredArray.yArray(x))
                index += 2
            Next

            ' The two axis type codes are single bytes that directly follow the last y-axis word.
            udpWriteBuffer(index) = engineData.tcDesiredArray.xType
            udpWriteBuffer(index + 1) = engineData.tcDesiredArray.yType
            index += 2

            rxData = SendUdpData(udpWriteBuffer, -1)
            WriteTractionControl = CheckForOK(rxData)

        Else
            WriteTractionControl = True

        End If  ' If ecuOnline Then

    End Function

    ''' <summary>
    ''' Requests the user channel block, command byte &amp;H13, and decodes it into engineData. It
    ''' returns True only when a 400-byte reply arrived and was parsed; offline or on any other
    ''' reply it returns False and leaves engineData untouched.
    ''' </summary>
    Public Function ReadUserData() As Boolean

        Dim txArray(0) As Byte
        Dim txString(4) As Byte
        ' rxData starts as the one-byte txArray. A missing or failed receive therefore leaves a
        ' length of 1 and fails the 400-byte check.
        Dim rxData() As Byte = txArray
        Dim index, x, y As Integer

        ReadUserData = False

        txString(0) = Asc("P"c)
        txString(1) = Asc("E"c)
        ' The third byte here is a raw value, whereas the Write functions use a printable
        ' character.
        txString(2) = &H13
        txString(3) = Asc("|"c)
        txString(4) = &H0

        If ecuOnline Then

            ' Send command
            sendingUdpClient.Send(txString, txString.Length)

            ' Data received?
            Try
                ' Any exception from Receive, such as a timeout, is caught, and rxData falls back
                ' to the one-byte array instead of propagating.
                rxData = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                rxData = txArray
            End Try

            If rxData.Length = 400 Then

                ' The first six reply bytes are skipped; channel data starts at offset 6.
                index = 5
                index += 1

                For x = 0 To 7
                    For y = 0 To 7
                        engineData.analogChannelName(x).nameArray(y) = rxData(index)
                        index += 1
                    Next
                Next

                ' Scale and offset bytes are interleaved: byte y of the scale, then byte y of the
                ' offset, for each of the four bytes. So 64 bytes cover offsets 70 to 133.
                For x = 0 To 7
                    For y = 0 To 3
                        engineData.analogChannelScale(x).calArray(y) = rxData(index)
                        engineData.analogChannelOffset(x).calArray(y) = rxData(index + 1)
                        index += 2
                    Next
                Next

                ' The single enable byte sits at offset 134; frequency names then run from 135 to
                ' 166 and their scales from 167 to 182.
                engineData.frequencyChannelEnable = rxData(index)
                index += 1

                For x = 0 To 3
                    For y = 0 To 7
                        engineData.frequencyChannelName(x).nameArray(y) = rxData(index)
                        index += 1
                    Next
                Next

                For x = 0 To 3
                    For y = 0 To 3
                        engineData.frequencyChannelScale(x).calArray(y) = rxData(index)
                        index += 1
                    Next
                Next

                ' The raw byte arrays are converted only after all of their bytes are filled, so
                ' each Single and each name string is built from a complete array.
                For x = 0 To 3
                    engineData.frequencyChannelScale(x).calValue = ByteArrayToSingle(engineData.frequencyChannelScale(x).calArray)
                    engineData.frequencyChannelName(x).nameString = ByteArrayToString(engineData.frequencyChannelName(x).nameArray)
                Next

                For x = 0 To 7
                    engineData.analogChannelScale(x).calValue = ByteArrayToSingle(engineData.analogChannelScale(x).calArray)
                    engineData.analogChannelOffset(x).calValue = ByteArrayToSingle(engineData.analogChannelOffset(x).calArray)
                    engineData.analogChannelName(x).nameString = ByteArrayToString(engineData.analogChannelName(x).nameArray)
                Next

                ' The number of digital input and output names comes from engineData's arrays, not
                ' from the reply. The names start at offset 183, so together at most 27 fit in 400
                ' bytes (183 + 216 = 399); 28 would run past the end and throw.
                For x = 0 To UBound(engineData.digitalInputName)
                    For y = 0 To 7
                        engineData.digitalInputName(x).nameArray(y) = rxData(index)
                        index += 1
                    Next
                    engineData.digitalInputName(x).nameString = ByteArrayToString(engineData.digitalInputName(x).nameArray)
                Next

                For x = 0 To UBound(engineData.digitalOutputName)
                    For y = 0 To 7
                        engineData.digitalOutputName(x).nameArray(y) = rxData(index)
                        index += 1
                    Next
                    engineData.digitalOutputName(x).nameString = ByteArrayToString(engineData.digitalOutputName(x).nameArray)
                Next

                ReadUserData = True

            End If  ' If rxData.Length = 400

        End If  ' If ecuOnline Then

    End Function

    ''' <summary>
    ''' Sends the user channel names and calibrations as a 400-byte block with command character
    ''' '&amp;', in the same order that ReadUserData decodes them. Names and Singles are re-encoded
    ''' from their string and numeric values first.
    ''' </summary>
    Public Function WriteUserData() As Boolean

        Dim crcData As UInt16
        Dim rxData() As Byte
        Dim udpWriteBuffer() As Byte
        Dim i, index, x, y As Integer

        If ecuOnline Then

            dataChangedFlag = True

            crcData = 400

            ' 407 bytes (0 to 406); everything after the 170 marker goes out as zero.
            ReDim udpWriteBuffer(crcData + 6)
            udpWriteBuffer(0) = Asc("P"c)
            udpWriteBuffer(1) = Asc("E"c)
            udpWriteBuffer(2) = Asc("&"c)
            udpWriteBuffer(3) = Asc("|"c)
            udpWriteBuffer(4) = HighByteUI(crcData)
            udpWriteBuffer(5) = LowByteUI(crcData)
            udpWriteBuffer(6) = 0 ' Not used

            ' Data starts at offset 7 here, one byte later than ReadUserData reads it from the
            ' reply.
            index = 7

            For x = 0 To 7
                ' The nameArray in engineData is replaced as a side effect. StringToByteArray must
                ' return at least 8 bytes, or the copy below throws at the first missing index.
                engineData.analogChannelName(x).nameArray = StringToByteArray(engineData.analogChannelName(x).nameString)
                For y = 0 To 7
                    udpWriteBuffer(index) = engineData.analogChannelName(x).nameArray(y)
                    index += 1
                Next
            Next

            For x = 0 To 7
                ' SingleToByteArray must give at least 4 bytes. As in ReadUserData, scale and
                ' offset bytes are interleaved.
                engineData.analogChannelScale(x).calArray = SingleToByteArray(engineData.analogChannelScale(x).calValue)
                engineData.analogChannelOffset(x).calArray = SingleToByteArray(engineData.analogChannelOffset(x).calValue)
                For y = 0 To 3
                    udpWriteBuffer(index) = engineData.analogChannelScale(x).calArray(y)
                    udpWriteBuffer(index + 1) = engineData.analogChannelOffset(x).calArray(y)
                    index += 2
                Next
            Next

            ' The enable byte lands at offset 135. Frequency names take 136 to 167 and frequency
            ' scales 168 to 183, so digital names begin at 184.
            udpWriteBuffer(index) = engineData.frequencyChannelEnable
            index += 1

            For x = 0 To 3
                engineData.frequencyChannelName(x).nameArray = StringToByteArray(engineData.frequencyChannelName(x).nameString)
                For y = 0 To 7
                    udpWriteBuffer(index) = engineData.frequencyChannelName(x).nameArray(y)
                    index += 1
                Next
            Next

            For x = 0 To 3
                engineData.frequencyChannelScale(x).calArray = SingleToByteArray(engineData.frequencyChannelScale(x).calValue)
                For y = 0 To 3
                    udpWriteBuffer(index) = engineData.frequencyChannelScale(x).calArray(y)
                    index += 1
                Next
            Next

            ' Each digital name takes 8 bytes. With N inputs and M outputs, the 170 marker lands
            ' at 184 + 8 × (N + M), which fits only while N + M is at most 27.
            For i = 0 To UBound(engineData.digitalInputName)
                engineData.digitalInputName(i).nameArray = StringToByteArray(engineData.digitalInputName(i).nameString)
                For x = 0 To 7
                    udpWriteBuffer(index) = engineData.digitalInputName(i).nameArray(x)
                    index += 1
                Next
            Next

            For i = 0 To UBound(engineData.digitalOutputName)
                engineData.digitalOutputName(i).nameArray = StringToByteArray(engineData.digitalOutputName(i).nameString)
                For x = 0 To 7
                    udpWriteBuffer(index) = engineData.digitalOutputName(i).nameArray(x)
                    index += 1
                Next
            Next

            ' The 170 marker is written right after the last name. Its offset therefore moves with
            ' the number of digital names.
            udpWriteBuffer(index) = 170

            rxData = SendUdpData(udpWriteBuffer, -1)
            WriteUserData = CheckForOK(rxData)

        Else
            WriteUserData = True

        End If  ' If ecuOnline Then

    End Function

    ''' <summary>
    ''' Sends the lambda-control settings as a 50-byte block with command character '%', ending with
    ''' an &amp;H55 marker.
    ''' </summary>
    Public Function WriteLambda() As Boolean

        Dim crcData As UInt16
        Dim rxData() As Byte
        Dim udpWriteBuffer() As Byte
        Dim index As Integer

        If ecuOnline Then
            dataChangedFlag = True

            crcData = 50

            ' 57 bytes. The fields and the marker fill offsets 6 to 53, leaving 54 to 56 zero.
            ReDim udpWriteBuffer(crcData + 6)
            udpWriteBuffer(0) = Asc("P"c)
            udpWriteBuffer(1) = Asc("E"c)
            udpWriteBuffer(2) = Asc("%"c)
            udpWriteBuffer(3) = Asc("|"c)
            udpWriteBuffer(4) = HighByteUI(crcData)
            udpWriteBuffer(5) = LowByteUI(crcData)

            index = 6

            udpWriteBuffer(index) = engineData.lambdaEnable
            ' Transport, response, calibration voltages, event count and startup delay use the
            ' unsigned UI helpers; the other words use the signed SI helpers.
            udpWriteBuffer(index + 1) = HighByteUI(engineData.lambdaTransport)
            udpWriteBuffer(index + 2) = LowByteUI(engineData.lambdaTransport)
            udpWriteBuffer(index + 3) = HighByteUI(engineData.lambdaResponse)
            udpWriteBuffer(index + 4) = LowByteUI(engineData.lambdaResponse)
            udpWriteBuffer(index + 5) = HighByteUI(engineData.lambdaCal_0V)
            udpWriteBuffer(index + 6) = LowByteUI(engineData.lambdaCal_0V)
            udpWriteBuffer(index + 7) = HighByteUI(engineData.lambdaCal_5V)
            udpWriteBuffer(index + 8) = LowByteUI(engineData.lambdaCal_5V)
            udpWriteBuffer(index + 9) = HighByteUI(engineData.lambdaCal_1_Lambda_Volt)
            udpWriteBuffer(index + 10) = LowByteUI(engineData.lambdaCal_1_Lambda_Volt)
            udpWriteBuffer(index + 11) = HighByteSI(engineData.lambdaMaxStf)
            udpWriteBuffer(index + 12) = LowbyteSI(engineData.lambdaMaxStf)
            udpWriteBuffer(index + 13) = HighByteSI(engineData.lambdaMaxLtf)
            udpWriteBuffer(index + 14) = LowbyteSI(engineData.lambdaMaxLtf)
            udpWriteBuffer(index + 15) = HighByteUI(engineData.lambdaMaxStfEvents)
            udpWriteBuffer(index + 16) = LowByteUI(engineData.lambdaMaxStfEvents)
            udpWriteBuffer(index + 17) = HighByteSI(engineData.lambdaLtfStep)
            udpWriteBuffer(index + 18) = LowbyteSI(engineData.lambdaLtfStep)
            udpWriteBuffer(index + 19) = HighByteSI(engineData.lambdaStfStep)
            udpWriteBuffer(index + 20) = LowbyteSI(engineData.lambdaStfStep)
            udpWriteBuffer(index + 21) = HighByteSI(engineData.lambdaDeadband)
            udpWriteBuffer(index + 22) = LowbyteSI(engineData.lambdaDeadband)
            udpWriteBuffer(index + 23) = HighByteSI(engineData.lambdaMaxTpsRate)
            udpWriteBuffer(index + 24) = LowbyteSI(engineData.lambdaMaxTpsRate)
            udpWriteBuffer(index + 25) = HighByteSI(engineData.lambdaMinTemp)
            udpWriteBuffer(index + 26) = LowbyteSI(engineData.lambdaMinTemp)
            udpWriteBuffer(index + 27) = HighByteSI(engineData.lambdaRpmDeadband)
            udpWriteBuffer(index + 28) = LowbyteSI(engineData.lambdaRpmDeadband)
            udpWriteBuffer(index + 29) = HighByteSI(engineData.lambdaLoadDeadBand)
            udpWriteBuffer(index + 30) = LowbyteSI(engineData.lambdaLoadDeadBand)
            udpWriteBuffer(index + 31) = HighByteUI(engineData.lambdaStartupDelay)
            udpWriteBuffer(index + 32) = LowByteUI(engineData.lambdaStartupDelay)
            udpWriteBuffer(index + 33) = HighByteSI(engineData.lambdaStfDeadband)
            udpWriteBuffer(index + 34) = LowbyteSI(engineData.lambdaStfDeadband)
            udpWriteBuffer(index + 35) = HighByteSI(engineData.lambdaLowerBounds)
            udpWriteBuffer(index + 36) = LowbyteSI(engineData.lambdaLowerBounds)
            udpWriteBuffer(index + 37) = HighByteSI(engineData.lambdaUpperBounds)
            udpWriteBuffer(index + 38) = LowbyteSI(engineData.lambdaUpperBounds)
            udpWriteBuffer(index + 39) = HighByteSI(engineData.lambdaMinLoad)
            udpWriteBuffer(index + 40) = LowbyteSI(engineData.lambdaMinLoad)
            udpWriteBuffer(index + 41) = HighByteSI(engineData.lambdaMaxLoad)
            udpWriteBuffer(index + 42) = LowbyteSI(engineData.lambdaMaxLoad)
            udpWriteBuffer(index + 43) = HighByteSI(engineData.lambdaMinRpm)
            udpWriteBuffer(index + 44) = LowbyteSI(engineData.lambdaMinRpm)
            udpWriteBuffer(index + 45) = HighByteSI(engineData.lambdaMaxRpm)
            udpWriteBuffer(index + 46) = LowbyteSI(engineData.lambdaMaxRpm)
            ' The &H55 marker is at a fixed offset, 53, because this block has no variable-length
            ' part.
            udpWriteBuffer(index + 47) = &H55

            rxData = SendUdpData(udpWriteBuffer, -1)
            WriteLambda = CheckForOK(rxData)

        Else
            WriteLambda = True

        End If  ' If ecuOnline Then

    End Function

    ''' <summary>
    ''' Sends the analog cut settings and analog input arrays as a 350-byte block whose command
    ''' character is a space.
    ''' </summary>
    Public Function WriteAnalogArrays() As Boolean

        Dim crcData As UInt16
        Dim rxData() As Byte
        Dim udpWriteBuffer() As Byte
        Dim index, x As Integer

        If ecuOnline Then
            dataChangedFlag = True

            crcData = 350

            ' The buffer has 357 bytes: each cut entry takes 6, then each analog input its type and
            ' its points as words. analogCutChannel and analogCutPoints need at least as many
            ' entries as analogCutType.
            ReDim udpWriteBuffer(crcData + 6)
            udpWriteBuffer(0) = Asc("P"c)
            udpWriteBuffer(1) = Asc("E"c)
            ' The command character is a space, Asc(" "c) = 32, not a letter or symbol.
            udpWriteBuffer(2) = Asc(" "c)
            udpWriteBuffer(3) = Asc("|"c)
            udpWriteBuffer(4) = HighByteUI(crcData)
            udpWriteBuffer(5) = LowByteUI(crcData)

            index = 6

            ' Each cut entry is a type byte, a channel byte, then its two points as words. With C
            ' entries this part ends at 6 + 6 × C.
            For x = 0 To UBound(engineData.analogCutType)
                udpWriteBuffer(index) = engineData.analogCutType(x)
                udpWriteBuffer(index + 1) = engineData.analogCutChannel(x)
                udpWriteBuffer(index + 2) = HighByteSI(engineData.analogCutPoints(x, 0))
                udpWriteBuffer(index + 3) = LowbyteSI(engineData.analogCutPoints(x, 0))
                udpWriteBuffer(index + 4) = HighByteSI(engineData.analogCutPoints(x, 1))
                udpWriteBuffer(index + 5) = LowbyteSI(engineData.analogCutPoints(x, 1))
                index += 6
            Next
            ' analogInputArray needs a first dimension that covers every index of analogInputType.
            ' Each input then adds 1 + 2 × (points per input) bytes. For example, 4 cut entries
            ' and 8 inputs of 16 points use 6 + 24 + 8 × 33 = 294 bytes, within the 357.
            For x = 0 To UBound(engineData.analogInputType)
                udpWriteBuffer(index) = engineData.analogInputType(x)
                index += 1
                ' The number of points per input is the second dimension of analogInputArray, so
                ' every input sends the same count.
                For i As Integer = 0 To UBound(engineData.analogInputArray, 2)
                    udpWriteBuffer(index) = HighByteSI(engineData.analogInputArray(x, i))
                    udpWriteBuffer(index + 1) = LowbyteSI(engineData.analogInputArray(x, i))
                    index += 2
                Next
            Next

            rxData = SendUdpData(udpWriteBuffer, -1)
            ' As in the other writes, a failed or rejected send is reported only through
            ' CheckForOK's result, and dataChangedFlag stays set.
            WriteAnalogArrays = CheckForOK(rxData)

        Else
            WriteAnalogArrays = True

        End If  ' If ecuOnline Then

    End Function

End Module
