' Builds and parses the UDP command packets that exchange digital I/O settings, table axes,
' trigger-wheel diagnostics, data-acquisition pages, event counters, version numbers and injector
' drive settings with the ECU. They read and write module-level state such as ecuOnline,
' engineData, arrayData and the diagnostics and acquisition buffers. Every request starts with
' "P", "E" and a command byte, then a separator, counter or sync byte, and for most commands a
' big-endian two-byte payload length followed by the payload. Writes go through SendUdpData and
' usually judge success with CheckForOK; several reads send and receive on the UDP clients
' themselves and accept only a reply of one exact length. When ecuOnline is False most writes send
' nothing and report True, while the Read functions other than ReadVersion report False.
Imports System.Net
Imports System.Net.Sockets


Partial Module frmEthernet

    ''' <summary>
    ''' Sends command "!" with a fixed 100-byte payload length, in this order: input types, output
    ''' types, output values as two-byte pairs, fast interrupt type and delay index, input
    ''' direction, per-input fixed advance pairs, then two info light enables. How many bytes get
    ''' filled depends on the engineData array lengths. Offline it sends nothing and returns True.
    ''' </summary>
    Public Function WriteDigitalArrays() As Boolean
        Dim i As Integer
        Dim byteCount As Integer
        Dim cmdSize As UShort
        Dim byteResponse() As Byte
        Dim byteData() As Byte


        If ecuOnline = True Then
            ' The flag is raised before the send, so it stays set even when CheckForOK rejects the
            ' reply.
            dataChangedFlag = True

            'eight x output , eight x input )+ output type + output + fast interrupt delay + direction + fixed advance )

            cmdSize = 100
            ' ReDim gives indices 0 to 106, six header bytes plus cmdSize payload bytes, all
            ' starting at zero, so payload positions the loops never reach go out as zeros.
            ReDim byteData(cmdSize + 6)

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = Asc("!")
            byteData(3) = Asc("|")
            ' Header bytes 4 and 5 carry the payload length high byte first, as in the other
            ' length-carrying commands here.
            byteData(4) = HighByteUI(cmdSize)
            byteData(5) = LowByteUI(cmdSize)

            byteCount = 6


            For i = 0 To UBound(engineData.digitalInputType)
                byteData(byteCount) = engineData.digitalInputType(i)
                byteCount = byteCount + 1
            Next i

            For i = 0 To UBound(engineData.digitalOutputType)
                byteData(byteCount) = engineData.digitalOutputType(i)
                byteCount = byteCount + 1
            Next i

            ' Each output value takes two bytes, the HighByteSI result before the LowbyteSI
            ' result, so byteCount moves by 2 per entry.
            For i = 0 To UBound(engineData.digitalOutputValues)
                byteData(byteCount) = HighByteSI(engineData.digitalOutputValues(i))
                byteData(byteCount + 1) = LowbyteSI(engineData.digitalOutputValues(i))
                byteCount = byteCount + 2
            Next i

            ' These three single bytes sit at fixed offsets from byteCount, and byteCount is
            ' advanced once, by 3, after all of them.
            byteData(byteCount) = engineData.fastInterruptType
            byteData(byteCount + 1) = engineData.fastInterruptDelayIndex

            byteData(byteCount + 2) = engineData.digitalInputDirection
            byteCount = byteCount + 3

            ' The loop is bounded by digitalInputType, so one two-byte fixed advance is written
            ' for each input type entry.
            For i = 0 To UBound(engineData.digitalInputType)
                byteData(byteCount) = HighByteSI(engineData.digitalInputFixedAdvance(i))
                byteData(byteCount + 1) = LowbyteSI(engineData.digitalInputFixedAdvance(i))
                byteCount = byteCount + 2
            Next i

            ' The two info-light bytes end the payload, and byteCount is not advanced past them.
            byteData(byteCount) = engineData.infoLightEnable1
            byteData(byteCount + 1) = engineData.infoLightEnable2

            byteResponse = SendUdpData(byteData, -1)
            WriteDigitalArrays = CheckForOK(byteResponse)

        Else
            WriteDigitalArrays = True
        End If


    End Function

    ''' <summary>
    ''' Sends command "x" with a zero-length payload and, on a 50-byte reply, recomputes
    ''' triggerDiagnosticsSampleTime from two sample/tooth counter pairs and the sample count in the
    ''' reply. The function returns True on every path, online or offline, reply or none; only the
    ''' recomputation depends on the reply length.
    ''' </summary>
    Public Function StopDiagnostics() As Boolean

        Dim oldSample, newSample As Long
        Dim oldTooth, newTooth As Long

        Dim byteNumSamples As Byte
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        ReDim byteData(5)

        If ecuOnline = True Then
            StopDiagnostics = False

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = Asc("x")
            byteData(3) = Asc("|")
            byteData(4) = 0  'Index high byte
            byteData(5) = 0  'Index low byte
            byteResponse = SendUdpData(byteData, -1)
            ' Only a reply of exactly 50 bytes is parsed; any other length leaves
            ' triggerDiagnosticsSampleTime at its previous value.
            If byteResponse.Length = 50 Then
                StopDiagnostics = True
                'Calculate mean sample period  - 800 uS engine clock .. .
                oldSample = CLng(byteResponse(7) * 256 + byteResponse(8))
                ' Reply bytes 7-8, 9-10, 11-12 and 13-14 are big-endian 16-bit counts, and byte 15
                ' holds the number of samples.
                oldTooth = CLng(byteResponse(9) * 256 + byteResponse(10))
                newSample = CLng(byteResponse(11) * 256 + byteResponse(12))
                newTooth = CLng(byteResponse(13) * 256 + byteResponse(14))
                byteNumSamples = CByte(byteResponse(15))
                ' The sample difference is scaled by 65536 and added to the tooth difference
                ' before dividing by 750; for example old 1/100 and new 2/850 give (65536 + 750) /
                ' 750 = 88.38, which with 4 samples becomes about 353.5.
                triggerDiagnosticsSampleTime = CSng((((newSample - oldSample) * 65536L) + newTooth - oldTooth) / 750)
                triggerDiagnosticsSampleTime = triggerDiagnosticsSampleTime * byteNumSamples
                StopDiagnostics = True
            Else
                StopDiagnostics = True
            End If
        Else
            StopDiagnostics = True
        End If

    End Function

    ''' <summary>
    ''' Sends command "y" with a two-byte payload holding validRpmRate then zeroRpmRate, both 0 when
    ''' omitted, and returns what CheckForOK makes of the reply. Offline it returns True without
    ''' sending.
    ''' </summary>
    Public Function StartDiagnostics(Optional ByVal validRpmRate As Byte = 0, Optional ByVal zeroRpmRate As Byte = 0) As Boolean

        'Start the triggerwheel diagnostics log . . . once this happens the ecu will stop current operation
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        ReDim byteData(7)

        If ecuOnline = True Then

            StartDiagnostics = False

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = Asc("y")
            byteData(3) = Asc("|")
            byteData(4) = 0  'length high byte
            byteData(5) = 2  'length low byte
            byteData(6) = validRpmRate
            byteData(7) = zeroRpmRate

            byteResponse = SendUdpData(byteData, -1)
            StartDiagnostics = CheckForOK(byteResponse)

        Else
            StartDiagnostics = True
        End If

    End Function

    ''' <summary>
    ''' Fetches one 512-byte block of the trigger diagnostics log with command "z"; the caller's
    ''' counter replaces the usual "|" at byte 3 and the block number is the single payload byte. A
    ''' reply of exactly 560 bytes sets triggerDiagnosticsCount from bytes 4-5 and copies bytes 6 to
    ''' 517 into triggerDiagnosticsTmpArray; any other length returns False and leaves both
    ''' untouched.
    ''' </summary>
    Public Function GetDiagnostics(ByVal block As Byte, ByVal counter As Byte) As Boolean

        Dim byteResponse() As Byte
        Dim i As Integer
        Dim index As Integer
        Dim bufferPointer As Integer
        Dim startIndex As Integer
        Dim byteData() As Byte
        ReDim byteData(6)

        If ecuOnline = True Then

            GetDiagnostics = False

            byteData(0) = 80  '=Asc("P")
            byteData(1) = 69  '= Asc("E")
            byteData(2) = 122 ' = Asc("z")
            byteData(3) = counter   '0-255 counter
            byteData(4) = 0 'Length high
            byteData(5) = 1  'length low
            byteData(6) = block 'block (64 x 8)

            byteResponse = SendUdpData(byteData, -1)

            index = 4
            If byteResponse.Length = 560 Then

                GetDiagnostics = True

                triggerDiagnosticsCount = byteResponse(index + 0) * 256 + byteResponse(index + 1)
                i = 0
                ' Multiplying the Byte block by the Integer 512 yields an Integer, so block 3
                ' fills positions 1536 to 2047.
                bufferPointer = CInt(block * 512)
                For startIndex = bufferPointer To bufferPointer + 511
                    triggerDiagnosticsTmpArray(startIndex) = byteResponse(index + i + 2)
                    i = i + 1
                Next
            End If
        Else
            GetDiagnostics = True
        End If

    End Function

    ''' <summary>
    ''' Splits the raw log into per-signal arrays: every 8 bytes of triggerDiagnosticsTmpArray form
    ''' one record of crank, cam, injector, status, coil and tooth bytes followed by a big-endian
    ''' rpm. It reads only what GetDiagnostics has already copied, so those blocks must be fetched
    ''' first for the arrays to reflect the latest log.
    ''' </summary>
    Public Sub fixDiagnosticsArray()

        Dim i As Integer
        Dim index As Integer

        index = 0
        ' i runs 0, 8, ..., 9208, which is 1152 records reading bytes 0 to 9215, exactly the 18
        ' blocks 0 to 17 that GetDiagnostics can fill; record n goes to index n of every output
        ' array.
        For i = 0 To 9208 Step 8
            triggerDiagnosticsArrayCrank(index) = triggerDiagnosticsTmpArray(i)
            triggerDiagnosticsArrayCam(index) = triggerDiagnosticsTmpArray(i + 1)
            triggerDiagnosticsArrayInjector(index) = triggerDiagnosticsTmpArray(i + 2)
            triggerDiagnosticsArrayStatus(index) = triggerDiagnosticsTmpArray(i + 3)
            triggerDiagnosticsArrayCoil(index) = triggerDiagnosticsTmpArray(i + 4)
            triggerDiagnosticsArrayTooth(index) = triggerDiagnosticsTmpArray(i + 5)
            ' Bytes 6 and 7 of a record give rpm high byte first, so 11 and 184 give 3000.
            triggerDiagnosticArrayRpm(index) = CUShort(triggerDiagnosticsTmpArray(i + 6) * 256 + triggerDiagnosticsTmpArray(i + 7))
            index = index + 1
        Next i

    End Sub

    ''' <summary>
    ''' Sends the load and rpm axis arrays with the double-quote command and a fixed 300-byte
    ''' payload length: every load value as a high/low pair, then every rpm value likewise. When
    ''' engineData.smallTableFlag is above zero, entries past the small-table limits are overwritten
    ''' in arrayData first, so the padding stays in memory after the call. Offline it sends nothing
    ''' and returns True.
    ''' </summary>
    Public Function WriteTableArrays() As Boolean
        Dim i As Integer
        Dim byteCount As Integer
        Dim cmdSize As UShort
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        If ecuOnline = True Then

            If engineData.smallTableFlag > 0 Then
                ' Unused rpm slots become 32000 plus their index, so slot 10 gets 32010 and each
                ' later slot one more, keeping the padded part increasing.
                For i = SMALL_TABLE_RPM_INDEX_MAX + 1 To UBound(arrayData.rpmArray)
                    arrayData.rpmArray(i) = CUShort(32000 + i)
                Next i

                ' Unused load slots are the last real load plus 10000 plus their index; with a
                ' last real load of 500, slot 9 gets 10509.
                For i = SMALL_TABLE_LOAD_INDEX_MAX + 1 To UBound(arrayData.loadArray)
                    arrayData.loadArray(i) = CUShort(arrayData.loadArray(SMALL_TABLE_LOAD_INDEX_MAX) + 10000 + i)
                Next i
            End If

            dataChangedFlag = True

            cmdSize = 300
            ' Indices 0 to 306, six header bytes plus 300 payload bytes; payload bytes the two
            ' loops do not reach stay zero.
            ReDim byteData(cmdSize + 6)

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = Asc("""")
            byteData(3) = Asc("|")
            byteData(4) = HighByteUI(cmdSize)
            byteData(5) = LowByteUI(cmdSize)

            byteCount = 6

            For i = 0 To UBound(arrayData.loadArray)
                byteData(byteCount) = HighByteUI(arrayData.loadArray(i))
                byteData(byteCount + 1) = LowByteUI(arrayData.loadArray(i))
                byteCount = byteCount + 2
            Next i

            For i = 0 To UBound(arrayData.rpmArray)
                byteData(byteCount) = HighByteUI(arrayData.rpmArray(i))
                byteData(byteCount + 1) = LowByteUI(arrayData.rpmArray(i))
                byteCount = byteCount + 2
            Next i

            byteResponse = SendUdpData(byteData, -1)
            WriteTableArrays = CheckForOK(byteResponse)

        Else
            WriteTableArrays = True
        End If

    End Function

    ''' <summary>
    ''' Requests the data-acquisition directory with command byte 160 and a single zero after the
    ''' separator, sending and receiving directly rather than through SendUdpData. A 306-byte reply
    ''' fills 129 entries of dataAcquisitionDirectory from bytes 4 to 261, each high byte first; any
    ''' other reply returns False and leaves the directory unchanged. Offline nothing is sent and
    ''' the result is False.
    ''' </summary>
    Public Function ReadDataAcqDirectory() As Boolean
        Dim byteData() As Byte
        Dim i As Integer
        Dim index As Integer
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte

        ReDim byteData(4)
        ReadDataAcqDirectory = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = 160
        byteData(3) = Asc("|")
        byteData(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            ' Receive blocks on myIpEndPoint; any exception it raises is turned into the one-byte
            ' emptyResponse, so the length check below fails instead of the exception leaving the
            ' function.
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            If byteResponse.Length = 306 Then
                index = 0
                For i = 0 To 256 Step 2
                    dataAcquisitionDirectory(index) = CUShort(byteResponse(4 + i) * 256 + byteResponse(5 + i))
                    index = index + 1
                Next i
                ReadDataAcqDirectory = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads one 256-byte page of acquired data with command byte 161; the caller's sync byte takes
    ''' the place of the "|" separator and the page number follows as a big-endian two-byte payload,
    ''' so page 300 goes out as 1 and 44. A 264-byte reply has bytes 4 to 259 copied into
    ''' dataAcquisitionPage; any other reply, or offline, returns False.
    ''' </summary>
    Public Function ReadDataAcqPage(ByVal page As UShort, ByVal sync As Byte) As Boolean
        Dim byteData() As Byte
        Dim i As Integer
        Dim index As Integer
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte

        ReDim byteData(7)
        ReadDataAcqPage = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = 161
        byteData(3) = sync
        byteData(4) = 0  'length high byte
        byteData(5) = 2  'length low byte
        byteData(6) = HighByteUI(page)
        byteData(7) = LowByteUI(page)

        If ecuOnline = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            If byteResponse.Length = 264 Then
                index = 0
                For i = 0 To 255
                    dataAcquisitionPage(index) = byteResponse(4 + i)
                    index = index + 1
                Next i
                ReadDataAcqPage = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Erase command 162 with no payload; success is judged only by the reply being exactly 6 bytes
    ''' long, not by CheckForOK. Offline it returns True.
    ''' </summary>
    Public Function DataAcqErase() As Boolean
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        ReDim byteData(5)

        If ecuOnline = True Then
            DataAcqErase = False

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = 162
            byteData(3) = Asc("|")
            byteData(4) = 0
            byteData(5) = 0

            byteResponse = SendUdpData(byteData, -1)
            If byteResponse.Length = 6 Then DataAcqErase = True
        Else
            DataAcqErase = True
        End If

    End Function

    ''' <summary>
    ''' Same shape as DataAcqErase but with command byte 165: a 6-byte reply counts as success, and
    ''' offline returns True.
    ''' </summary>
    Public Function DataAcqBulkErase() As Boolean
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        ReDim byteData(5)

        If ecuOnline = True Then
            DataAcqBulkErase = False

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = 165
            byteData(3) = Asc("|")
            byteData(4) = 0
            byteData(5) = 0

            byteResponse = SendUdpData(byteData, -1)
            If byteResponse.Length = 6 Then DataAcqBulkErase = True
        Else
            DataAcqBulkErase = True
        End If

    End Function

    ''' <summary>
    ''' Sends command byte 164 with no payload and returns CheckForOK's verdict; offline it returns
    ''' True without sending.
    ''' </summary>
    Public Function DataAcqStartStop() As Boolean
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        ReDim byteData(5)

        If ecuOnline = True Then
            DataAcqStartStop = False

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = 164
            byteData(3) = Asc("|")
            byteData(4) = 0
            byteData(5) = 0

            If ecuOnline = True Then
                byteResponse = SendUdpData(byteData, -1)
                DataAcqStartStop = CheckForOK(byteResponse)
            End If
        Else
            DataAcqStartStop = True
        End If

    End Function

    ''' <summary>
    ''' Queries status with command 163 and returns CBool of a status byte, so 255 becomes True and
    ''' 0 False. Offline the status stays 255 and the result is True; online it starts at 0 and only
    ''' a 6-byte reply sets it back to 255, storing byte 4 in dataAcquisitionSfmStatus and byte 5 in
    ''' dataAcquisitionEvent.
    ''' </summary>
    Public Function DataAcqStatus() As Boolean
        Dim byteResponse() As Byte
        Dim status As Byte
        Dim byteData() As Byte

        ReDim byteData(5)

        status = 255
        ' dataAcquisitionSfmStatus is preset to 255 so that offline or after a bad reply callers
        ' read 255 rather than an earlier status; dataAcquisitionEvent gets no such reset and
        ' keeps its last value.
        dataAcquisitionSfmStatus = 255

        If ecuOnline = True Then
            status = 0

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = 163
            byteData(3) = Asc("|")
            byteData(4) = 0
            byteData(5) = 0

            byteResponse = SendUdpData(byteData, -1)
            If byteResponse.Length = 6 Then
                dataAcquisitionEvent = byteResponse(5)
                dataAcquisitionSfmStatus = byteResponse(4)
                status = 255
            End If
        End If

        Return CBool(status)

    End Function

    ''' <summary>
    ''' Sends command "0" with the caller's flag as a one-byte payload and returns CheckForOK's
    ''' verdict. Offline it returns False, since the result keeps its preset value.
    ''' </summary>
    Public Function ResetEventCounters(ByVal flag As Byte) As Boolean
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        ReDim byteData(6)
        ResetEventCounters = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = Asc("0")
        byteData(3) = Asc("|")
        byteData(4) = 0  'length high byte
        byteData(5) = 1  'length low byte
        byteData(6) = flag

        If ecuOnline = True Then
            byteResponse = SendUdpData(byteData, -1)
            ResetEventCounters = CheckForOK(byteResponse)
        End If

    End Function

    ''' <summary>
    ''' Reads the event counters with command "1" through a direct send and receive. Only a 200-byte
    ''' reply is parsed: per-channel byte counters from offset 5, then two-byte totals, then fixed
    ''' offsets for the power-on, running, stuck-injector and clipped counters. Any other reply
    ''' leaves every field as it was and returns False.
    ''' </summary>
    Public Function ReadEventCounters() As Boolean
        Dim byteData() As Byte
        Dim i As Integer
        Dim index As Integer
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte

        ReDim byteData(4)
        ReadEventCounters = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = Asc("1")
        byteData(3) = Asc("|")
        byteData(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            index = 5
            If byteResponse.Length = 200 Then

                ' The four single-byte groups (10 outputs, 8 injectors, 8 coils, 16 sensors) take
                ' 42 bytes, offsets 5 to 46.
                For i = 0 To 9
                    engineData.digitalOutputOverCurrentCounter(i) = byteResponse(index)
                    index = index + 1
                Next i

                For i = 0 To 7
                    engineData.injectorOverCurrentCounter(i) = byteResponse(index)
                    index = index + 1
                Next i

                For i = 0 To 7
                    engineData.coilOverCurrentCounter(i) = byteResponse(index)
                    index = index + 1
                Next i

                For i = 0 To 15
                    engineData.sensorOutOfRangeCounters(i) = byteResponse(index)
                    index = index + 1
                Next i

                ' The totals are big-endian 16-bit values, 44 pairs covering offsets 47 to 134;
                ' bytes 1 and 2 give 258.
                For i = 0 To 9
                    engineData.digitalOutputOverCurrentCounterTotal(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    index = index + 2
                Next i

                For i = 0 To 7
                    engineData.injectorOverCurrentCounterTotal(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    index = index + 2
                Next i

                For i = 0 To 7
                    engineData.coilOverCurrentCounterTotal(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    index = index + 2
                Next i

                For i = 0 To 15
                    engineData.sensorOutOfRangeCountersTotal(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    index = index + 2
                Next i

                For i = 0 To 1
                    engineData.coilInjectorClippedCounterTotal(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    index = index + 2
                Next i

                ' index jumps from 135 to 147, so reply bytes 135 to 146 are not read.
                index = 147
                engineData.powerOnCounter = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))

                ' runningCounter takes the eight raw bytes 149 to 156 one by one, without
                ' combining them into a wider number here.
                engineData.runningCounter(0) = byteResponse(149)
                engineData.runningCounter(1) = byteResponse(150)
                engineData.runningCounter(2) = byteResponse(151)
                engineData.runningCounter(3) = byteResponse(152)
                engineData.runningCounter(4) = byteResponse(153)
                engineData.runningCounter(5) = byteResponse(154)
                engineData.runningCounter(6) = byteResponse(155)
                engineData.runningCounter(7) = byteResponse(156)

                ' The stuck-injector count is big-endian at 157-158, and the two clipped counters
                ' follow as single bytes at 159 and 160.
                engineData.stuckInjectorCounter = CUShort(byteResponse(157) * 256 + byteResponse(158))

                engineData.coilInjectorClippedCounter(0) = byteResponse(159)
                engineData.coilInjectorClippedCounter(1) = byteResponse(160)

                ReadEventCounters = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Requests the hardware id and two version numbers with command byte 17. The request goes out
    ''' when ecuOnline is True or overRideOnlineFlag equals True, so with the default argument it is
    ''' sent even offline. A 64-byte reply fills hardwareId and the version fields and builds both
    ''' version strings; any other reply resets them to fallback values and returns False. When
    ''' neither condition holds nothing changes and the result is False.
    ''' </summary>
    Public Function ReadVersion(Optional ByVal overRideOnlineFlag As Object = True) As Boolean
        Dim byteData() As Byte
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte

        ReDim byteData(4)
        ReadVersion = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = 17
        byteData(3) = Asc("|")
        byteData(4) = 0

        ' Because overRideOnlineFlag is typed Object, its comparison with True is resolved at run
        ' time.
        If ecuOnline Or overRideOnlineFlag = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            If byteResponse.Length = 64 Then
                ' Reply byte 5 is the hardware id; 6 to 8 and 9 to 11 are major, minor and build
                ' of the first and second version; the sub-build bytes follow in reverse order, 12
                ' for the second version and 13 for the first.
                hardwareId = byteResponse(5)
                p1VersionMajor = byteResponse(6)
                p1VersionMinor = byteResponse(7)
                p1VersionBuild = byteResponse(8)
                p2VersionMajor = byteResponse(9)
                p2VersionMinor = byteResponse(10)
                p2VersionBuild = byteResponse(11)
                p2VersionBuildSub = byteResponse(12)
                p1VersionBuildSub = byteResponse(13)

                If p1VersionBuildSub = 0 Then
                    p1VersionString = p1VersionMajor & "." & padZeros(p1VersionMinor, 2) & "." & padZeros(p1VersionBuild, 2)
                Else
                    p1VersionString = p1VersionMajor & "." & padZeros(p1VersionMinor, 2) & "." & padZeros(p1VersionBuild, 2) & "." & padZeros(p1VersionBuildSub, 2)
                End If

                If p2VersionBuildSub = 0 Then
                    p2VersionString = p2VersionMajor & "." & padZeros(p2VersionMinor, 2) & "." & padZeros(p2VersionBuild, 2)
                Else
                    p2VersionString = p2VersionMajor & "." & padZeros(p2VersionMinor, 2) & "." & padZeros(p2VersionBuild, 2) & "." & padZeros(p2VersionBuildSub, 2)
                End If

                ReadVersion = True
            Else
                ' On a wrong-length reply the fields are overwritten with these fallbacks, so
                ' earlier readings do not survive a failed read; the result stays False.
                hardwareId = 255
                p1VersionMajor = 0
                p1VersionMinor = 0
                p1VersionBuild = 0
                p2VersionMajor = 0
                p2VersionMinor = 0
                p2VersionBuild = 0
                p2VersionBuildSub = 0
                p1VersionBuildSub = 0
                p1VersionString = "0.00.00.00"
                p2VersionString = "0.00.00.00"
            End If
        End If

    End Function

    ''' <summary>
    ''' Formats num as a whole number and prepends zeros until the text is length characters long; 5
    ''' with length 2 gives "05", while 123 with length 2 stays "123" because the loop never runs
    ''' when the text is already long enough.
    ''' </summary>
    Public Function padZeros(ByVal num As Byte, ByVal length As Integer) As String
        Dim i As Integer
        Dim numString As String = Format(num, "F0")

        For i = Len(numString) + 1 To length
            numString = "0" & numString
        Next i

        Return numString

    End Function

    ''' <summary>
    ''' Reads injector peak-and-hold settings with command "&lt;". A 64-byte reply gives the
    ''' adaptive enable at byte 5, then eight 6-byte groups from byte 6 to 53, each holding duty,
    ''' delay and flyback as big-endian 16-bit values; any other reply, or offline, returns False
    ''' and changes nothing.
    ''' </summary>
    Public Function ReadPeakAndHold() As Boolean
        Dim byteData() As Byte
        Dim i As Integer
        Dim index As Integer
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte

        ReDim byteData(4)
        ReadPeakAndHold = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = Asc("<")
        byteData(3) = Asc("|")
        byteData(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            If byteResponse.Length = 64 Then
                index = 5
                engineData.peakAndHoldAdaptiveEnable = byteResponse(index)
                index = index + 1
                For i = 0 To 7
                    engineData.peakAndHoldDuty(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    engineData.peakAndHoldDelay(i) = CUShort(byteResponse(index + 2) * 256 + byteResponse(index + 3))
                    engineData.peakAndHoldFlyback(i) = CUShort(byteResponse(index + 4) * 256 + byteResponse(index + 5))
                    index = index + 6
                Next i
                ReadPeakAndHold = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Sends the same "&lt;" request as ReadPeakAndHold and walks the same 6-byte groups but stores
    ''' only duty and delay; peakAndHoldAdaptiveEnable and peakAndHoldFlyback keep whatever values
    ''' they had.
    ''' </summary>
    Public Function ReadPeakAndHoldShort() As Boolean
        Dim byteData() As Byte
        Dim i As Integer
        Dim index As Integer
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte

        ReDim byteData(4)
        ReadPeakAndHoldShort = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = Asc("<")
        byteData(3) = Asc("|")
        byteData(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            If byteResponse.Length = 64 Then
                index = 5
                ' The two steps land on offset 6, passing over the adaptive-enable byte at 5
                ' without reading it.
                index = index + 1
                For i = 0 To 7
                    engineData.peakAndHoldDuty(i) = CUShort(byteResponse(index) * 256 + byteResponse(index + 1))
                    engineData.peakAndHoldDelay(i) = CUShort(byteResponse(index + 2) * 256 + byteResponse(index + 3))
                    index = index + 6
                Next i
                ReadPeakAndHoldShort = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Writes peak-and-hold settings with command "'" and a 64-byte payload length, in the field
    ''' order ReadPeakAndHold parses: adaptive enable, then duty, delay and flyback pairs for each
    ''' of eight channels, then the byte &amp;HAA. Offline it returns True without sending.
    ''' </summary>
    Public Function WritePeakAndHold() As Boolean
        Dim i As Integer
        Dim byteCount As Integer
        Dim cmdSize As UShort
        Dim byteResponse() As Byte
        Dim byteData() As Byte

        If ecuOnline = True Then

            cmdSize = 64
            ' Indices 0 to 70: the enable byte at 6, the 48 channel bytes at 7 to 54 and &HAA at
            ' 55 leave 56 to 70 as zeros from ReDim.
            ReDim byteData(cmdSize + 6)

            byteData(0) = Asc("P")
            byteData(1) = Asc("E")
            byteData(2) = Asc("'")
            byteData(3) = Asc("|")
            byteData(4) = HighByteUI(cmdSize)
            byteData(5) = LowByteUI(cmdSize)

            byteData(6) = engineData.peakAndHoldAdaptiveEnable
            byteCount = 7

            For i = 0 To 7
                byteData(byteCount) = HighByteUI(engineData.peakAndHoldDuty(i))
                byteData(byteCount + 1) = LowByteUI(engineData.peakAndHoldDuty(i))
                byteData(byteCount + 2) = HighByteUI(engineData.peakAndHoldDelay(i))
                byteData(byteCount + 3) = LowByteUI(engineData.peakAndHoldDelay(i))
                byteData(byteCount + 4) = HighByteUI(engineData.peakAndHoldFlyback(i))
                byteData(byteCount + 5) = LowByteUI(engineData.peakAndHoldFlyback(i))
                byteCount = byteCount + 6
            Next i

            byteData(byteCount) = &HAA  'sync .. .

            byteResponse = SendUdpData(byteData, -1)
            WritePeakAndHold = CheckForOK(byteResponse)

        Else
            WritePeakAndHold = True
        End If

    End Function

    ''' <summary>
    ''' Reads basic-mode settings with command "=". A 64-byte reply gives the enable at byte 5, the
    ''' rev-limit bump at 6, then seven two-byte values from 7 to 20 (three fuel, three ignition,
    ''' idle rpm adder), each passed through SignedIntConversion and narrowed with CShort, and
    ''' finally the password bytes from offset 21. Any other reply, or offline, returns False.
    ''' </summary>
    Public Function ReadBasicMode() As Boolean
        Dim byteData() As Byte
        Dim byteResponse() As Byte
        Dim emptyResponse(0) As Byte
        Dim i As Integer

        ReDim byteData(4)
        ReadBasicMode = False

        byteData(0) = Asc("P")
        byteData(1) = Asc("E")
        byteData(2) = Asc("=")
        byteData(3) = Asc("|")
        byteData(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(byteData, byteData.Length)
            Try
                byteResponse = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                byteResponse = emptyResponse
            End Try

            If byteResponse.Length = 64 Then
                engineData.basicModeEnable = byteResponse(5)
                engineData.basicModeRevLimitBump = byteResponse(6)
                engineData.basicModeFuelArray(0) = CShort(SignedIntConversion(byteResponse(7), byteResponse(8)))
                engineData.basicModeFuelArray(1) = CShort(SignedIntConversion(byteResponse(9), byteResponse(10)))
                engineData.basicModeFuelArray(2) = CShort(SignedIntConversion(byteResponse(11), byteResponse(12)))
                engineData.basicModeIgnitionArray(0) = CShort(SignedIntConversion(byteResponse(13), byteResponse(14)))
                engineData.basicModeIgnitionArray(1) = CShort(SignedIntConversion(byteResponse(15), byteResponse(16)))
                engineData.basicModeIgnitionArray(2) = CShort(SignedIntConversion(byteResponse(17), byteResponse(18)))
                engineData.basicModeIdleRpmAdder = CShort(SignedIntConversion(byteResponse(19), byteResponse(20)))

                ' The number of password bytes read follows the length of
                ' engineData.basicModePassword, so a longer array reads further into the 64-byte
                ' reply.
                For i = 0 To UBound(engineData.basicModePassword)
                    engineData.basicModePassword(i) = byteResponse(21 + i)
                Next i

                ReadBasicMode = True
            End If
        End If

    End Function

End Module
