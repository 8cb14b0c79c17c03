' Exchanges engine calibration tables with the ECU over UDP. Write functions pack fields of
' engineData, or the module's temperatureArray, into a packet, and read functions request one
' table by index and unpack the reply into engineData or realTimeData. Most packets begin with
' 'P', 'E', a command byte and '|'. On writes these are followed by a two-byte payload length, and
' each 16-bit value travels as a high/low byte pair. Writes go through SendUdpData and are
' confirmed by CheckForOK, while reads call sendingUdpClient.Send and receivingUdpClient.Receive
' directly. Every function checks ecuOnline first, and every write except WriteBasicMode sets
' dataChangedFlag.
Imports System.IO.Ports
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet

    ''' <summary>
    ''' Sends the basic-mode settings as one 64-byte payload. Returns CheckForOK's verdict when
    ''' online, and True when offline without sending anything.
    ''' </summary>
    Function WriteBasicMode() As Boolean
        ' write basic mode data
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim wDataLength As UInt16
        Dim result As Boolean

        If (ecuOnline) Then
            wDataLength = 64
            ' A 64-byte payload gives the array an upper bound of 70 (71 bytes). Only offsets 6
            ' through 22 are filled below, so the bytes after the 0xAA marker stay zero as ReDim
            ' left them.
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H28 ' "("
            baWriteData(3) = &H7C ' "|"
            ' The length 64 goes out as 0x00 then 0x40.
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            baWriteData(6) = engineData.basicModeEnable

            baWriteData(7) = engineData.basicModeRevLimitBump

            ' Three fuel values and then three ignition values take offsets 8–19, two bytes each.
            ' The writes are unrolled, so only elements 0–2 of each array are sent.
            baWriteData(8) = HighByteSI(engineData.basicModeFuelArray(0))
            baWriteData(9) = LowbyteSI(engineData.basicModeFuelArray(0))
            baWriteData(10) = HighByteSI(engineData.basicModeFuelArray(1))
            baWriteData(11) = LowbyteSI(engineData.basicModeFuelArray(1))
            baWriteData(12) = HighByteSI(engineData.basicModeFuelArray(2))
            baWriteData(13) = LowbyteSI(engineData.basicModeFuelArray(2))

            baWriteData(14) = HighByteSI(engineData.basicModeIgnitionArray(0))
            baWriteData(15) = LowbyteSI(engineData.basicModeIgnitionArray(0))
            baWriteData(16) = HighByteSI(engineData.basicModeIgnitionArray(1))
            baWriteData(17) = LowbyteSI(engineData.basicModeIgnitionArray(1))
            baWriteData(18) = HighByteSI(engineData.basicModeIgnitionArray(2))
            baWriteData(19) = LowbyteSI(engineData.basicModeIgnitionArray(2))

            baWriteData(20) = HighByteSI(engineData.basicModeIdleRpmAdder)
            baWriteData(21) = LowbyteSI(engineData.basicModeIdleRpmAdder)
            baWriteData(22) = &HAA ' footer
            ' The reply from SendUdpData is passed to CheckForOK, and its Boolean becomes the
            ' function result.
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            ' Offline writes report success, unlike the read functions, which return False when
            ' offline.
            result = True
        End If
        WriteBasicMode = result
    End Function

    ''' <summary>
    ''' Requests one PWM table by index and fills engineData.pwm(index) from the reply. Returns True
    ''' only when a 200-byte reply arrives and the index exists.
    ''' </summary>
    Function ReadPwm(ByVal index As Byte) As Boolean
        ' read PWM settings of selected PWM
        Dim i As Integer, indexCount As Integer, indexMaxArray As Integer
        Dim baWriteData() As Byte, baReadData() As Byte
        ' ba is a one-byte fallback. Assigning it when Receive throws makes the 200-length check
        ' below fail, so no parsing happens.
        Dim ba(0) As Byte
        ReDim baWriteData(0 To 6)
        ReDim baReadData(0)
        Dim result As Boolean
        ' This default is replaced at the end by result, which stays False unless parsing
        ' completes.
        ReadPwm = False ' default result
        baWriteData(0) = &H50 ' "P"
        baWriteData(1) = &H45 ' "E"
        baWriteData(2) = &H3E ' ">"
        baWriteData(3) = &H7C ' "|"
        ' The request payload length is 1 (0x00, 0x01), followed by the single index byte.
        baWriteData(4) = &H0
        baWriteData(5) = &H1
        baWriteData(6) = index
        If ecuOnline Then
            ' The request goes out directly rather than through SendUdpData. Receive blocks for
            ' the reply and updates myIpEndPoint with the sender's address.
            sendingUdpClient.Send(baWriteData, baWriteData.Length)
            Try
                baReadData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                baReadData = ba
            End Try

            ' Only a reply of exactly 200 bytes is parsed, and the reply's data starts at offset
            ' 4.
            If (baReadData.Length = 200) Then
                ' An index beyond engineData.pwm leaves the table untouched and the result False.
                If index <= UBound(engineData.pwm) Then
                    With engineData.pwm(index)
                        .enable = baReadData(4)
                        .xType = baReadData(5)
                        .yType = baReadData(6)
                        indexCount = 7
                        ' xArray's upper bound sets both the axis loop and both dimensions of the
                        ' table loop. yArray and array must be at least that large.
                        indexMaxArray = UBound(.xArray)
                        For i = 0 To indexMaxArray
                            ' Axis points are interleaved: x high/low, then y high/low, for each
                            ' step. With an upper bound of 9, for example, the axes fill offsets
                            ' 7–46 and the 10×10 table fills 47–146.
                            .xArray(i) = SignedIntConversion(baReadData(indexCount), baReadData(indexCount + 1))
                            .yArray(i) = SignedIntConversion(baReadData(indexCount + 2), baReadData(indexCount + 3))
                            indexCount = indexCount + 4
                        Next i
                        For a = 0 To indexMaxArray
                            For b = 0 To indexMaxArray
                                ' Each table cell is one unsigned byte, read with a as the outer
                                ' loop, the same order WritePwm uses.
                                .array(a, b) = baReadData(indexCount)
                                indexCount = indexCount + 1
                            Next b
                        Next a
                        result = True
                    End With
                End If
            End If
        End If
        ReadPwm = result
    End Function

    ''' <summary>
    ''' Sends one PWM table in a 200-byte payload. Its layout is ReadPwm's reply shifted by one,
    ''' because the index sits at offset 6: enable at 7, xType at 8, yType at 9, and axis pairs from
    ''' 10.
    ''' </summary>
    Function WritePwm(ByVal index As Byte) As Boolean
        ' send udp data to write pwm settings
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim wDataLength As UInt16
        Dim indexCount As Integer, result As Boolean, indexMaxArray As Integer

        If (ecuOnline) Then
            dataChangedFlag = True ' ini terperlu, kadang2 kabel masukla ada data bukan 0
            wDataLength = 200
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H29 ' ")"
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            baWriteData(6) = index

            ' index must lie within engineData.pwm, since nothing here checks it.
            With engineData.pwm(index)
                baWriteData(7) = .enable
                baWriteData(8) = .xType
                baWriteData(9) = .yType
                indexCount = 10
                indexMaxArray = UBound(.xArray)
                ' With an upper bound of 9, the axes use offsets 10–49 and the table 50–149. That
                ' fits inside the 207-byte buffer, and the unused tail stays zero.
                For i = 0 To indexMaxArray
                    baWriteData(indexCount) = HighByteSI(.xArray(i))
                    baWriteData(indexCount + 1) = LowbyteSI(.xArray(i))
                    baWriteData(indexCount + 2) = HighByteSI(.yArray(i))
                    baWriteData(indexCount + 3) = LowbyteSI(.yArray(i))
                    indexCount = indexCount + 4
                Next i
                For a = 0 To indexMaxArray
                    For b = 0 To indexMaxArray
                        ' Cells are written as single bytes, row by row, matching the order
                        ' ReadPwm reads them back.
                        baWriteData(indexCount) = .array(a, b)
                        indexCount = indexCount + 1
                    Next b
                Next a
            End With
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            result = True
        End If
        WritePwm = result
    End Function

    ''' <summary>
    ''' Requests one compensation table by index. The reply must be exactly 100 bytes: an enable
    ''' flag at offset 4, then the temperature axis, load axis and table as signed pairs from offset
    ''' 5.
    ''' </summary>
    Function ReadCompA(ByVal index As Byte) As Boolean
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim indexCount As Integer
        Dim ba(0) As Byte
        ReDim baWriteData(0 To 6)
        ReDim baReadData(0)
        ReadCompA = False ' default result
        baWriteData(0) = &H50 ' "P"
        baWriteData(1) = &H45 ' "E"
        baWriteData(2) = &H3F ' "?"
        baWriteData(3) = &H7C ' "|"
        baWriteData(4) = &H0
        baWriteData(5) = &H1
        baWriteData(6) = index
        If ecuOnline Then
            sendingUdpClient.Send(baWriteData, baWriteData.Length)
            Try
                baReadData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                baReadData = ba
            End Try

            If (baReadData.Length = 100) Then
                If (index <= UBound(engineData.comp)) Then
                    With engineData
                        ' Slot mapping: 0 is fuel/air, 1 is fuel/water, 2 is ignition/air and 3 is
                        ' ignition/water. Any other valid index stores no enable flag but still
                        ' fills its arrays.
                        Select Case index
                            Case 0
                                .fuelCompAirEnable = baReadData(4)
                            Case 2
                                .ignitionCompAirEnable = baReadData(4)
                            Case 1
                                .fuelCompWaterEnable = baReadData(4)
                            Case 3
                                .ignitionCompWaterEnable = baReadData(4)
                        End Select
                        indexCount = 5
                        For i = 0 To UBound(.comp(index).tempArray)
                            .comp(index).tempArray(i) = SignedIntConversion(baReadData(indexCount), baReadData(indexCount + 1))
                            indexCount = indexCount + 2
                        Next i
                        For i = 0 To UBound(.comp(index).loadArray)
                            .comp(index).loadArray(i) = SignedIntConversion(baReadData(indexCount), baReadData(indexCount + 1))
                            indexCount = indexCount + 2
                        Next i
                        ' The table is read with the first dimension as the outer loop, two bytes
                        ' per cell, the same order WriteCompA writes it.
                        For a = 0 To UBound(.comp(index).array, 1)
                            For b = 0 To UBound(.comp(index).array, 2)
                                .comp(index).array(a, b) = SignedIntConversion(baReadData(indexCount), baReadData(indexCount + 1))
                                indexCount = indexCount + 2
                            Next b
                        Next a
                    End With
                    ' The return value is set directly, so every failed check leaves the earlier
                    ' False in place.
                    ReadCompA = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Has no As clause, so the Boolean result comes back as Object. The payload has no index: fuel
    ''' type at 6, input axis pairs from 7, the value table row by row, then the enable byte.
    ''' </summary>
    Function WriteCylinderComp()
        Dim wDataLength As UInt16
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim indexCount As Integer, result As Boolean
        If (ecuOnline) Then
            dataChangedFlag = True
            wDataLength = 100
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H53 ' "S"
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            indexCount = 6
            ' Reads from frmGlobal.engineData explicitly, where the other functions use the
            ' unqualified engineData.
            With frmGlobal.engineData
                baWriteData(indexCount) = .cylinderCompFuelType
                indexCount = 7
                For i = 0 To UBound(.cylinderCompFuelInputArray)
                    baWriteData(indexCount) = highByteSI(.cylinderCompFuelInputArray(i))
                    baWriteData(indexCount + 1) = lowbyteSI(.cylinderCompFuelInputArray(i))
                    indexCount = indexCount + 2
                Next i
                For a = 0 To UBound(.cylinderCompFuelValueArray, 1)
                    For b = 0 To UBound(.cylinderCompFuelValueArray, 2)
                        baWriteData(indexCount) = highByteSI(.cylinderCompFuelValueArray(a, b))
                        baWriteData(indexCount + 1) = lowbyteSI(.cylinderCompFuelValueArray(a, b))
                        indexCount = indexCount + 2
                    Next b
                Next a
                ' The enable byte's offset depends on the array sizes, because indexCount is
                ' wherever the table loop stopped.
                baWriteData(indexCount) = .cylinderCompFuelEnable
            End With
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)

        Else
            result = True
        End If
        WriteCylinderComp = result
    End Function

    ''' <summary>
    ''' Sends one compensation table by index with the same field order as ReadCompA's reply,
    ''' shifted by the index byte at 6: enable at 7, and signed pairs from 8.
    ''' </summary>
    Function WriteCompA(ByVal index As Byte) As Boolean
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim wDataLength As UInt16, result As Boolean
        If (ecuOnline) Then
            dataChangedFlag = True
            wDataLength = 100
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H2B ' "+"
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            baWriteData(6) = index
            Dim indexCount As Integer = 7
            With engineData
                ' Uses the same slot mapping as ReadCompA. An index outside 0–3 writes no enable,
                ' leaving offset 7 zero.
                Select Case index
                    Case 0
                        baWriteData(indexCount) = .fuelCompAirEnable
                    Case 2
                        baWriteData(indexCount) = .ignitionCompAirEnable
                    Case 1
                        baWriteData(indexCount) = .fuelCompWaterEnable
                    Case 3
                        baWriteData(indexCount) = .ignitionCompWaterEnable
                End Select
                ' Moves past the enable byte whether or not a case matched, so the arrays always
                ' start at offset 8.
                indexCount = indexCount + 1
                For i = 0 To UBound(.comp(index).tempArray)
                    baWriteData(indexCount) = HighByteSI(.comp(index).tempArray(i))
                    baWriteData(indexCount + 1) = LowbyteSI(.comp(index).tempArray(i))
                    indexCount = indexCount + 2
                Next i
                For i = 0 To UBound(.comp(index).loadArray)
                    baWriteData(indexCount) = HighByteSI(.comp(index).loadArray(i))
                    baWriteData(indexCount + 1) = LowbyteSI(.comp(index).loadArray(i))
                    indexCount = indexCount + 2
                Next i
                For a = 0 To UBound(.comp(index).array, 1)
                    For b = 0 To UBound(.comp(index).array, 2)
                        baWriteData(indexCount) = HighByteSI(.comp(index).array(a, b))
                        baWriteData(indexCount + 1) = LowbyteSI(.comp(index).array(a, b))
                        indexCount = indexCount + 2
                    Next b
                Next a
            End With
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            result = True
        End If
        WriteCompA = result
    End Function


    ''' <summary>
    ''' Fetches the live extra values into realTimeData. Returns True whenever any reply is
    ''' received.
    ''' </summary>
    Function ReadExtraData() As Boolean
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim indexCount As Integer
        Dim result As Boolean
        Dim ba(0) As Byte
        ReDim baWriteData(0 To 4)
        ReDim baReadData(0)
        result = False ' default result
        baWriteData(0) = &H50 ' "P"
        baWriteData(1) = &H45 ' "E"
        ' This request uses command byte 0x0B followed by '{' and a zero byte, not the '|'
        ' separator and length pair of the other requests.
        baWriteData(2) = &HB ' 11
        baWriteData(3) = &H7B ' "{"
        baWriteData(4) = &H0 ' 0
        If ecuOnline Then
            sendingUdpClient.Send(baWriteData, baWriteData.Length)
            Try
                baReadData = receivingUdpClient.Receive(myIpEndPoint)
                ' Success here means only that Receive returned. There is no length check, so the
                ' parsing below reads offsets 4 through 35 of whatever arrived.
                result = True
            Catch
                baReadData = ba
                result = False
            End Try
            ' Eight unsigned pairs at offsets 4–19 are followed by eight signed pairs at 20–35.
            indexCount = 4
            If result Then
                For i = 0 To 7
                    ' Each unsigned pair is decoded as high×256+low. For example, bytes 0x01, 0x2C
                    ' give 300.
                    realTimeData.UIextraD(i) = (baReadData(indexCount) * &H100) + baReadData(indexCount + 1) : indexCount = indexCount + 2
                Next i
                For i = 0 To 7
                    ' Signed values go through SignedIntConversion, the same decoder the table
                    ' reads use.
                    realTimeData.SIextraD(i) = SignedIntConversion(baReadData(indexCount), baReadData(indexCount + 1)) : indexCount = indexCount + 2
                Next i
            End If
        End If
        ReadExtraData = result
    End Function


    ''' <summary>
    ''' Sends the fuel angle values in a 60-byte payload with no index byte, so the pairs start at
    ''' offset 6. Thirty entries would fill offsets 6–65, exactly the payload.
    ''' </summary>
    Function WriteFuelAngleArrays() As Boolean
        Dim indexCount As Integer, wDataLength As UInt16
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim result As Boolean
        If (ecuOnline) Then
            dataChangedFlag = True
            wDataLength = 60
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H2D ' "-"
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            indexCount = 6
            ' The array's own upper bound sets how many pairs go out. It must fit within the
            ' buffer's upper bound of 66.
            For i = 0 To UBound(engineData.fuelAngleArray)
                baWriteData(indexCount) = HighByteSI(engineData.fuelAngleArray(i))
                baWriteData(indexCount + 1) = LowbyteSI(engineData.fuelAngleArray(i))
                indexCount = indexCount + 2
            Next i
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            result = True
        End If
        WriteFuelAngleArrays = result
    End Function

    ''' <summary>
    ''' Sends the stored extra values in a 50-byte payload starting at offset 6: unsigned values
    ''' through the UI helpers, then signed values straight after through the SI helpers.
    ''' </summary>
    Function WriteExtra() As Boolean
        Dim indexCount As Integer, wDataLength As UInt16
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim result As Boolean
        If (ecuOnline) Then
            dataChangedFlag = True
            wDataLength = 50
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H2C ' ","
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            indexCount = 6
            For i = 0 To UBound(engineData.UIextraS)
                baWriteData(indexCount) = HighByteUI(engineData.UIextraS(i))
                baWriteData(indexCount + 1) = LowByteUI(engineData.UIextraS(i))
                indexCount = indexCount + 2
            Next i
            ' The signed block starts wherever the unsigned loop left indexCount, so its offset
            ' depends on UIextraS's length.
            For i = 0 To UBound(engineData.SIextraS)
                baWriteData(indexCount) = highByteSI(engineData.SIextraS(i))
                baWriteData(indexCount + 1) = lowbyteSI(engineData.SIextraS(i))
                indexCount = indexCount + 2
            Next i
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            result = True
        End If
        WriteExtra = result
    End Function
    ''' <summary>
    ''' Sends the module-level temperatureArray, not a field of engineData, with the index byte at
    ''' offset 6 naming the target. The length 600 goes out as 0x02, 0x58, and the buffer's upper
    ''' bound is 606.
    ''' </summary>
    Function WriteTemperatureArray(ByVal index As Byte) As Boolean
        Dim indexCount As Integer, wDataLength As UInt16
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim result As Boolean
        If (ecuOnline) Then ' write array
            dataChangedFlag = True
            wDataLength = 300 * 2 ' 600 bytes
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H34 ' "4"
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            baWriteData(6) = index
            indexCount = 7
            ' Values start at offset 7, so 300 values fill offsets 7–606, the last byte of the
            ' buffer. The array must hold no more than that.
            For i = 0 To UBound(temperatureArray)
                baWriteData(indexCount) = HighByteSI(temperatureArray(i))
                baWriteData(indexCount + 1) = LowbyteSI(temperatureArray(i))
                indexCount = indexCount + 2
            Next i
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            result = True
        End If
        WriteTemperatureArray = result
    End Function


    ''' <summary>
    ''' Sends one user array by index with the same header as WritePwm: enable at 7, type at 8,
    ''' channel at 9, then interleaved type/channel pairs from offset 10, with no table after them.
    ''' </summary>
    Function WriteUserArrays(ByVal index As Byte) As Boolean
        Dim indexCount As Integer, wDataLength As UInt16, indexMaxArray As Integer
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim result As Boolean
        If (ecuOnline) Then
            dataChangedFlag = True
            wDataLength = 100
            ReDim baWriteData(0 To wDataLength + 6) ' 6 header bytes + 1 footer byte
            baWriteData(0) = &H50 ' "P"
            baWriteData(1) = &H45 ' "E"
            baWriteData(2) = &H51 ' "Q"
            baWriteData(3) = &H7C ' "|"
            baWriteData(4) = HighByteUI(wDataLength) ' message length
            baWriteData(5) = LowByteUI(wDataLength) ' message length
            baWriteData(6) = index ' array number
            With engineData.user(index)
                baWriteData(7) = .enable
                baWriteData(8) = .type
                baWriteData(9) = .channel
                indexCount = 10
                ' typeArray's upper bound sets the loop, so channelArray must be at least as long.
                indexMaxArray = UBound(.typeArray)
                For i = 0 To indexMaxArray
                    baWriteData(indexCount) = highByteSI(.typeArray(i))
                    baWriteData(indexCount + 1) = lowbyteSI(.typeArray(i))
                    baWriteData(indexCount + 2) = highByteSI(.channelArray(i))
                    baWriteData(indexCount + 3) = lowbyteSI(.channelArray(i))
                    indexCount = indexCount + 4
                Next i
            End With
            baReadData = SendUdpData(baWriteData, -1)
            result = CheckForOK(baReadData)
        Else
            result = True
        End If
        WriteUserArrays = result
    End Function

    ''' <summary>
    ''' Requests one user array by index. A reply of exactly 200 bytes holds enable, type and
    ''' channel at offsets 4–6 and pairs from 7, which is the write layout without the index byte.
    ''' </summary>
    Function ReadUserArrays(ByVal index As Byte) As Boolean
        ' read user array settings of selected user array
        Dim i As Integer, indexCount As Integer, indexMaxArray As Integer
        Dim baWriteData() As Byte, baReadData() As Byte
        Dim ba(0) As Byte
        ReDim baWriteData(0 To 6)
        ReDim baReadData(0)
        Dim result As Boolean
        ReadUserArrays = False ' default result
        baWriteData(0) = &H50 ' "P"
        baWriteData(1) = &H45 ' "E"
        baWriteData(2) = &H40 ' "@"
        baWriteData(3) = &H7C ' "|"
        baWriteData(4) = &H0
        baWriteData(5) = &H1
        baWriteData(6) = index
        If ecuOnline Then
            sendingUdpClient.Send(baWriteData, baWriteData.Length)
            Try
                baReadData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' The one-byte fallback makes the 200-length check fail after a receive error, so
                ' the result stays False.
                baReadData = ba
            End Try

            If (baReadData.Length = 200) Then
                If index <= UBound(engineData.pwm) Then
                    With engineData.user(index)
                        .enable = baReadData(4)
                        .type = baReadData(5)
                        .channel = baReadData(6)
                        indexCount = 7
                        ' Here channelArray's bound sets the loop, so typeArray must be at least
                        ' as long.
                        indexMaxArray = UBound(.channelArray)
                        For i = 0 To indexMaxArray
                            ' Each step reads a type value first, then a channel value, as WriteUserArrays sends them.
                            .typeArray(i) = SignedIntConversion(baReadData(indexCount), baReadData(indexCount + 1))
                            .channelArray(i) = SignedIntConversion(baReadData(indexCount + 2), baReadData(indexCount + 3))
                            indexCount = indexCount + 4
                        Next i
                        result = True
                    End With
                End If
            End If
        End If
        ' result is True only when the reply was parsed, and otherwise keeps its default False.
        ReadUserArrays = result
    End Function

End Module
