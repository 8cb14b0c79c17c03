' Stand-in for the engine controller (ECU), an outside device that is not rebuilt here.
' It answers the UDP commands that garraLio's frmEthernet sends. It binds 127.0.0.1 at the port
' given on its command line and sends each reply to the sender's address at port 54322, the PC
' program's fixed receive port. Every block it serves starts from plain defaults built below; each
' write is stored where the matching read returns it, and a few live values move with time. The
' air and coolant temperature compensation factors follow the tables 0x2B writes.
' Usage: mono ecu.exe <port>
Module EcuStandIn

    Const PC_PORT As Integer = 54322
    Const PAGE_MAX As Integer = 32768

    Dim udp As UdpClient
    Dim clock As Stopwatch = Stopwatch.StartNew()
    Dim quitting As Boolean

    ' Blocks keyed by the read command that returns them (plus the index for the indexed reads).
    Dim mem As New Dictionary(Of String, Byte())
    Dim saved As New Dictionary(Of String, Byte())

    ' Engine state and the last diagnostic output settings (0x2E payload bytes 6..16).
    Dim running As Boolean = True
    Dim rebootPending As Boolean
    Dim diag(10) As Byte
    Dim digitalOnUntil As Double

    ' Trigger capture: 1152 samples of 8 bytes, served in 18 blocks of 512.
    Dim capture() As Byte
    Dim captureMs As Double

    ' Data acquisition log: 256-byte pages, and the end page of each finished file.
    Dim logPages As New List(Of Byte())
    Dim logDir As New List(Of Integer)
    Dim logging As Boolean
    Dim logNext As Double
    Dim logPtr As Integer
    Dim logRecSize As Integer
    Dim logFields As New List(Of Integer)

    ' Firmware transfer slot (0x46).
    Dim firmware As New List(Of Byte)

    Class Live
        Public rpm, tps, map, air, water, batt, lambda, desired, fuelMs, ign, duty, load As Double
        Public iLoad, jRpm As Integer
    End Class

    Dim hardwareId As Byte ' second command-line argument, 0 (full) when left out

    Function Main(ByVal args() As String) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) OrElse port < 1 OrElse port > 65535 _
            OrElse port = 54321 OrElse port = PC_PORT Then
            Console.WriteLine("usage: ecu.exe <port> [hardware id]   (not 54321/54322, which the PC program holds)")
            Return 1
        End If
        If args.Length > 1 Then hardwareId = CByte(args(1))
        LoadDefaults()
        saved = CopyOf(mem)
        udp = New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
        AddHandler Console.CancelKeyPress, AddressOf OnCancel
        Console.WriteLine("ECU stand-in on 127.0.0.1:" & port & ", replies go to port " & PC_PORT)
        Dim src As New IPEndPoint(IPAddress.Any, 0)
        Do Until quitting
            Dim req() As Byte
            Try
                req = udp.Receive(src)
            Catch ex As SocketException When ex.SocketErrorCode = SocketError.ConnectionReset
                Continue Do
            Catch ex As Exception
                Exit Do
            End Try
            If req.Length < 3 Then Continue Do
            Dim reply() As Byte = Handle(req, src)
            If reply Is Nothing Then
                Console.WriteLine("cmd 0x" & Hex(req(2)).PadLeft(2, "0"c) & " -> no reply")
            Else
                udp.Send(reply, reply.Length, New IPEndPoint(src.Address, PC_PORT))
                Console.WriteLine("cmd 0x" & Hex(req(2)).PadLeft(2, "0"c) & " -> " & reply.Length & " bytes")
            End If
        Loop
        Console.WriteLine("ECU stand-in stopped")
        Return 0
    End Function

    Sub OnCancel(ByVal sender As Object, ByVal e As ConsoleCancelEventArgs)
        e.Cancel = True
        quitting = True
        udp.Close()
    End Sub

    Function Secs() As Double
        Return clock.Elapsed.TotalSeconds
    End Function

    '---------------------------------------------------------------------------------------------
    ' Dispatch on byte 2 (CMD). Returns the reply, or Nothing for a command that expects none.
    Function Handle(ByVal q() As Byte, ByVal src As IPEndPoint) As Byte()
        Dim cmd As Byte = q(2)
        Dim t As Double = Secs()
        LogTick(t)
        Select Case cmd
            Case &H68 ' hello: 'E1' online, own address, a MAC
                Dim r = Reply(q, 16)
                r(3) = hardwareId
                r(4) = &H45 : r(5) = &H31
                Array.Copy(CType(udp.Client.LocalEndPoint, IPEndPoint).Address.GetAddressBytes(), 0, r, 6, 4)
                r(10) = 2 : r(15) = 1
                Return r
            Case &H11 ' version 3.3.13.0 on both processors, and the hardware id
                Dim r = Reply(q, 64)
                r(5) = hardwareId
                r(6) = 3 : r(7) = 3 : r(8) = 13 : r(9) = 3 : r(10) = 3 : r(11) = 13
                Return r
            Case &H32 ' save to EEPROM: error count 0
                saved = CopyOf(mem)
                Return Reply(q, 6)
            Case &H2A ' reset EEPROM
                LoadDefaults()
                saved = CopyOf(mem)
                Return OK(q)
            Case &H52 ' reboot: unsaved changes are lost, the engine runs again
                mem = CopyOf(saved)
                If logging Then LogStop()
                running = True
                rebootPending = True
                Array.Clear(diag, 0, diag.Length)
                Return Nothing
            Case &H76 ' addresses: ECU, then PC
                Dim r = Reply(q, 12)
                Array.Copy(CType(udp.Client.LocalEndPoint, IPEndPoint).Address.GetAddressBytes(), 0, r, 4, 4)
                Array.Copy(src.Address.GetAddressBytes(), 0, r, 8, 4)
                Return r
            Case &H0B ' extra live data (UIextraD, SIextraD): none held
                Return Reply(q, 36)
            Case &HD ' compensation factors, as in the real-time block
                Dim rt = RealTime(q, t)
                Dim r = Reply(q, 68)
                Array.Copy(rt, 180, r, 4, 60)
                Array.Copy(rt, 244, r, 64, 4)
                Return r
            Case &HA
                Return RealTime(q, t)
            Case &H4, &H5, &H6, &HF, &HE, &H8, &H9, &H13, &H3C, &H3D, &H31
                Return Serve(q, Hex2(cmd))
            Case &H12
                Return Serve(q, "12" & Arg(q, 6, 5))
            Case &H3E, &H40
                Return Serve(q, Hex2(cmd) & Arg(q, 6, 7))
            Case &H3F
                Return Serve(q, "3F" & Arg(q, 6, 3))
            Case &H64 ' digital output test: 101 records (index, output, current)
                Dim r = Reply(q, 700)
                For i = 0 To 100
                    r(4 + i * 4) = CByte(i)
                    r(5 + i * 4) = If(q.Length > 7, q(7), CByte(0))
                    PutW(r, 6 + i * 4, CInt(Sim(t).batt * 10))
                Next
                Return r

            ' ---- trigger diagnostics
            Case &H79 ' start: capture now
                MakeCapture(t)
                Return OK(q)
            Case &H7A ' block 0..17 of the capture
                If capture Is Nothing Then MakeCapture(t)
                Dim r = Reply(q, 560)
                Dim blk As Integer = Arg(q, 6, 17)
                PutW(r, 4, capture.Length \ 8)
                Array.Copy(capture, blk * 512, r, 6, 512)
                Return r
            Case &H78 ' stop: the capture's span in 1/750 ms counts
                If capture Is Nothing Then MakeCapture(t)
                Dim r = Reply(q, 50)
                Dim counts As Long = CLng(captureMs * 750)
                PutW(r, 11, CInt(counts \ 65536))
                PutW(r, 13, CInt(counts Mod 65536))
                r(15) = 1
                Return r

            ' ---- data acquisition
            Case &HA0 ' directory: end page of each file, 0xFFFF ends the list
                Dim r = Reply(q, 306)
                For k = 0 To 128
                    PutW(r, 4 + 2 * k, If(k < logDir.Count, logDir(k), &HFFFF))
                Next
                Return r
            Case &HA1 ' one page, erased flash (0xFF) past the log
                Dim r = Reply(q, 264)
                Dim page As Integer = If(q.Length > 7, q(6) * 256 + q(7), 0)
                If page < logPages.Count Then
                    Array.Copy(logPages(page), 0, r, 4, 256)
                Else
                    For k = 4 To 259 : r(k) = &HFF : Next
                End If
                Return r
            Case &HA2, &HA5 ' erase files / format
                logging = False
                logPages.Clear()
                logDir.Clear()
                Return OK(q)
            Case &HA3 ' status: flash idle, event 4 armed or 5 running
                Dim r = Reply(q, 6)
                r(5) = If(logging, CByte(5), CByte(4))
                Return r
            Case &HA4 ' manual start / stop
                If logging Then LogStop() Else LogStart(t)
                Return OK(q)

            ' ---- writes: each is stored where the matching read returns it
            Case &H14, &H15, &H16 ' table rectangle: rows = load, columns = rpm
                Dim tb = mem(Hex2(cmd - &H10))
                Dim p As Integer = 10
                For i = CInt(q(6)) To q(7)
                    For j = CInt(q(8)) To q(9)
                        If p < q.Length AndAlso i <= 25 AndAlso j <= 24 Then tb(4 + i * 25 + j) = q(p)
                        p += 1
                    Next
                Next
                Return OK(q)
            Case &H17 ' extra array range
                Dim lo As Integer = q(6) * 256 + q(7), hi As Integer = q(8) * 256 + q(9)
                Copy(q, 10, mem("0E"), 4 + lo, Math.Min(hi, 651) - lo + 1)
                Return OK(q)
            Case &H1E
                WriteSetup(q)
                Return OK(q)
            Case &H1F ' compensation arrays
                Copy(q, 6, mem("08"), 62, 34)
                Copy(q, 40, mem("09"), 177, 68)
                Copy(q, 108, mem("09"), 457, 102)
                Return OK(q)
            Case &H20 ' analog cuts
                Copy(q, 6, mem("09"), 368, 24)
                Return OK(q)
            Case &H21 ' digital inputs / outputs
                Copy(q, 6, mem("08"), 161, 7)
                Copy(q, 13, mem("09"), 15, 50)
                Copy(q, 63, mem("09"), 333, 3)
                Copy(q, 66, mem("09"), 567, 16)
                Return OK(q)
            Case &H22 ' table axes
                Copy(q, 6, mem("09"), 65, 102)
                Return OK(q)
            Case &H23 ' idle
                Copy(q, 6, mem("08"), 168, 5)
                Copy(q, 13, mem("08"), 175, 18)
                Copy(q, 31, mem("08"), 195, 3)
                Copy(q, 34, mem("08"), 129, 15)
                Copy(q, 49, mem("08"), 469, 4)
                Return OK(q)
            Case &H24 ' swapped table
                Copy(q, 7, mem("12" & Arg(q, 6, 5)), 4, 650)
                Return OK(q)
            Case &H25 ' lambda
                Copy(q, 6, mem("09"), 248, 35)
                Copy(q, 41, mem("09"), 315, 4)
                Copy(q, 45, mem("09"), 559, 8)
                Return OK(q)
            Case &H26 ' user data, one byte later than the read
                Copy(q, 7, mem("13"), 6, 313)
                Return OK(q)
            Case &H27, &H28 ' peak and hold, basic mode, one byte later than the read
                Copy(q, 6, mem(If(cmd = &H27, "3C", "3D")), 5, If(cmd = &H27, 49, 16))
                Return OK(q)
            Case &H29 ' pwm[idx]
                Copy(q, 7, mem("3E" & Arg(q, 6, 7)), 4, 99)
                Return OK(q)
            Case &H2B ' comp[idx]
                Copy(q, 7, mem("3F" & Arg(q, 6, 3)), 4, 89)
                Return OK(q)
            Case &H2C ' extra settings
                Copy(q, 6, mem("08"), 198, 32)
                Return OK(q)
            Case &H2D ' fuel angles
                Copy(q, 6, mem("08"), 230, 50)
                Return OK(q)
            Case &H2E ' diagnostic outputs
                Copy(q, 6, diag, 0, 11)
                If diag(2) <> 0 Or diag(3) <> 0 Then digitalOnUntil = t + (diag(9) * 256 + diag(10)) / 100.0
                Return OK(q)
            Case &H2F ' stop engine: stays stopped until a reboot
                running = False
                Return OK(q)
            Case &H30 ' reset event counters
                Array.Clear(mem("31"), 5, 42)
                Return OK(q)
            Case &H33 ' reset lambda correction
                Array.Clear(mem("0F"), 4, 650)
                Return OK(q)
            Case &H34, &H35 ' temperature array, swapped-table action: no read returns them
                Return OK(q)
            Case &H50 ' traction control
                Dim b8 = mem("08"), b9 = mem("09")
                Copy(q, 6, b9, 406, 14)
                Copy(q, 22, b9, 424, 2)
                Copy(q, 24, b9, 422, 2)
                Copy(q, 26, b9, 426, 4)
                Copy(q, 30, b9, 437, 4)
                Copy(q, 34, b8, 460, 4)
                Copy(q, 38, b8, 298, 162)
                Return OK(q)
            Case &H51 ' user[idx]: enable, type, channel, then (type, channel) pairs, as the read returns them
                Copy(q, 7, mem("40" & Arg(q, 6, 7)), 4, 71)
                Return OK(q)
            Case &H53 ' cylinder fuel compensation
                Copy(q, 6, mem("09"), 583, 73)
                Copy(q, 79, mem("09"), 657, 1)
                Return OK(q)

            ' ---- firmware transfer slot: '{' blocks [LEN_HI LEN_LO data], an empty block ends it
            Case &H46
                Dim n As Integer = If(q.Length > 5, q(4) * 256 + q(5), 0)
                If n = 0 Then
                    Console.WriteLine("firmware transfer done: " & firmware.Count & " bytes received")
                    firmware.Clear()
                Else
                    For k = 6 To Math.Min(5 + n, q.Length - 1) : firmware.Add(q(k)) : Next
                End If
                Return OK(q)
        End Select
        Return Nothing ' a command this stand-in does not know
    End Function

    ' Setup block 0x1E: its fields are read back through 0x08, 0x09, 0x3D and 0x40.
    Sub WriteSetup(ByVal q() As Byte)
        Dim b8 = mem("08"), b9 = mem("09")
        Copy(q, 6, b8, 5, 17)
        Copy(q, 23, b8, 42, 1)
        Copy(q, 24, b8, 41, 1)
        Copy(q, 25, b9, 656, 1)
        Copy(q, 26, b8, 25, 3)
        Copy(q, 29, b9, 287, 1)
        Copy(q, 30, b8, 29, 12)
        Copy(q, 44, b8, 43, 17)
        Copy(q, 61, b8, 97, 32)
        Copy(q, 93, b8, 464, 5)
        Copy(q, 105, b8, 294, 4)
        Copy(q, 109, b8, 145, 16)
        Copy(q, 125, b9, 5, 10)
        Copy(q, 135, b8, 60, 2)
        Copy(q, 137, b9, 168, 9)
        Copy(q, 146, b9, 247, 1)
        Copy(q, 147, b9, 246, 1)
        Copy(q, 148, b9, 283, 4)
        Copy(q, 152, b9, 288, 7)
        Copy(q, 159, b9, 295, 20)
        Copy(q, 179, b9, 319, 10)
        Copy(q, 189, b9, 329, 4)
        Copy(q, 193, b9, 336, 5)
        Copy(q, 198, b9, 341, 27)
        Copy(q, 225, b9, 395, 11)
        Copy(q, 236, b9, 430, 7)
        Copy(q, 243, b9, 441, 16)
        Copy(q, 259, b8, 28, 1)
        Copy(q, 260, b8, 280, 14)
        Copy(q, 274, mem("3D"), 21, 16)
        For i = 0 To 7
            Copy(q, 296 + i, mem("40" & i), 4, 1)
        Next
    End Sub

    '---------------------------------------------------------------------------------------------
    ' Plain defaults that the program decodes without an error dialog.
    Sub LoadDefaults()
        mem.Clear()
        For Each k In New String() {"08", "09"} : mem(k) = New Byte(699) {} : Next
        mem("13") = New Byte(399) {}
        mem("3C") = New Byte(63) {}
        mem("3D") = New Byte(63) {}
        For i = 0 To 7
            mem("3E" & i) = New Byte(199) {}
            mem("40" & i) = New Byte(199) {}
        Next
        For i = 0 To 3 : mem("3F" & i) = New Byte(99) {} : Next
        For Each k In New String() {"04", "05", "06", "0F", "120", "121", "122", "123", "124", "125"}
            mem(k) = New Byte(653) {}
        Next
        mem("0E") = New Byte(655) {}
        mem("31") = New Byte(199) {}

        Dim b8 = mem("08")
        ' systemTemp, pressure, yfz, load, tach, cylinders, map, tps, air, water, wheel, trigger sensor,
        ' sync pulses, sync sensor, injection, open-time range, ignition
        Dim types() As Byte = {0, 0, 0, 1, 1, 3, 0, 1, 2, 2, 4, 0, 0, 1, 0, 0, 0}
        Array.Copy(types, 0, b8, 5, types.Length)
        b8(23) = 1                  ' boardId
        PutW(b8, 29, 4440)          ' tps max / min volts
        PutW(b8, 31, 500)
        PutW(b8, 33, 140)           ' minOpenTime
        b8(40) = 1                  ' syncTooth
        b8(43) = 1                  ' fuelEnable
        b8(50) = 1                  ' ignitionEnable
        PutW(b8, 55, 7000)          ' primary rev limit
        PutW(b8, 111, 100)          ' starting ignition angle 10.0
        PutW(b8, 464, 1470)         ' stoichiometric ratios
        PutW(b8, 466, 1470)

        Dim b9 = mem("09")
        For i = 0 To 25 : PutW(b9, 65 + 2 * i, i * 40) : Next        ' load axis 0..100 %
        For j = 0 To 24 : PutW(b9, 117 + 2 * j, j * 325) : Next      ' rpm axis 0..7800
        b9(168) = 1 Or 4 Or 8 Or 16 Or 64                           ' log rpm, air, water, tps, map
        b9(169) = 2 Or 4                                            ' battery, lambda
        b9(170) = 1                                                 ' fuel open time
        b9(319) = 2                                                 ' ignition angle
        PutW(b9, 253, 680) : PutW(b9, 255, 1360) : PutW(b9, 257, 450) ' lambda calibration
        PutW(b9, 430, 1000) : PutW(b9, 432, -200)                   ' ignition angle max / min
        For i = 0 To 16
            Dim m As Integer = CInt(200 + i * 87.5)
            PutW(b9, 457 + 2 * i, m)
            PutW(b9, 491 + 2 * i, CInt(m / 1.45037))
        Next

        Dim u = mem("13")
        For c = 0 To 7
            PutText(u, 6 + 8 * c, "Analog " & (c + 1))
            u(70 + 8 * c + 4) = &H80 : u(70 + 8 * c + 6) = &H3F    ' scale 1.0, offset 0.0 interleaved
        Next
        For c = 0 To 3
            PutText(u, 135 + 8 * c, "Freq " & (c + 1))
            u(167 + 4 * c + 2) = &H80 : u(167 + 4 * c + 3) = &H3F  ' scale 1.0
        Next
        For c = 0 To 6 : PutText(u, 183 + 8 * c, "Input " & (c + 1)) : Next
        For c = 0 To 9 : PutText(u, 239 + 8 * c, "Output " & (c + 1)) : Next

        For i = 0 To 25
            For j = 0 To 24
                mem("04")(4 + i * 25 + j) = CByte(40 + 6 * i)                           ' fuel
                mem("05")(4 + i * 25 + j) = CByte(40 + 2 * (10 + 0.8 * j - 0.3 * i))    ' ignition
                mem("06")(4 + i * 25 + j) = 100                                          ' lambda 1.00
                mem("0F")(4 + i * 25 + j) = CByte((j - i + 256) Mod 256)                 ' learned long term factors, -5% to +4.8%
            Next
        Next
        For n = 0 To 5 : Array.Copy(mem(Hex2(4 + n Mod 3)), mem("12" & n), 654) : Next

        Dim x = mem("0E")
        For k = 507 To 634 : x(4 + k) = &HFF : Next                   ' blank info string
        For k = 0 To 7 : x(4 + 635 + 2 * k) = &H20 : Next              ' password "        " (UTF-16)
        PutW(mem("31"), 147, 1)                                         ' power-on counter
    End Sub

    '---------------------------------------------------------------------------------------------
    ' Live values at time t (seconds): rpm sweeps idle to 6100, throttle follows, temperatures drift.
    Function Sim(ByVal t As Double) As Live
        Dim v As New Live
        Dim b8 = mem("08"), b9 = mem("09")
        If running Then
            v.rpm = 900 + 2600 * (1 - Math.Cos(2 * Math.PI * t / 20))
            v.tps = 2 + (v.rpm - 900) / 5200 * 80
            v.map = 4 + v.tps / 100 * 10.7
            v.batt = 13.8 + 0.1 * Math.Sin(t)
        Else
            v.map = 14.7
            v.batt = 12.6
        End If
        v.air = 75 + 5 * Math.Sin(2 * Math.PI * t / 300)
        v.water = 190 - 120 * Math.Exp(-t / 120)
        v.lambda = 1 + 0.03 * Math.Sin(2 * Math.PI * t / 3)
        v.load = If(b8(8) = 0, v.map * 100, v.tps * 10)     ' in the load axes' units
        v.iLoad = 0 : v.jRpm = 0
        For i = 0 To 24
            If GetW(b9, 65 + 2 * i) <= v.load Then v.iLoad = i
        Next
        For j = 0 To 23
            If GetW(b9, 117 + 2 * j) <= v.rpm Then v.jRpm = j
        Next
        Dim cell As Integer = 4 + v.iLoad * 25 + v.jRpm
        v.fuelMs = If(running, (mem("04")(cell) + 1) / 256.0 * (b8(20) + 1) * 4, 0)
        v.ign = (CInt(mem("05")(cell)) - 40) / 2.0
        If diag(6) <> 0 Then v.ign = GetS(diag, 7) / 10.0    ' fixed advance from diagnostics
        v.desired = mem("06")(cell) / 100.0
        If v.rpm > 0 Then v.duty = v.fuelMs / (120000 / v.rpm) * 100
        Return v
    End Function

    ' Real-time block 0x0A, 272 bytes, laid out as decodeRealTime reads it.
    Function RealTime(ByVal q() As Byte, ByVal t As Double) As Byte()
        Dim r = Reply(q, 272)
        Dim v = Sim(t)
        Dim b8 = mem("08")
        PutW(r, 4, CInt(v.rpm))
        PutW(r, 6, CInt(v.air * 10))
        PutW(r, 8, CInt(v.water * 10))
        PutW(r, 10, CInt(v.tps * 10))
        PutW(r, 12, CInt(v.map * 100))
        PutW(r, 14, CInt(v.fuelMs * 100))
        PutW(r, 17, CInt(v.ign * 10))
        PutW(r, 19, CInt(v.batt * 100))
        PutW(r, 39, 1470)                                   ' barometer
        r(41) = If(running, CByte(0), CByte(&H40))          ' fuel disable: stop engine
        If t < digitalOnUntil Then r(46) = diag(2) : r(47) = diag(3)
        r(48) = If(rebootPending, CByte(2), CByte(3))       ' running and healthy (bit 0 clear once after reboot)
        rebootPending = False
        r(49) = CByte(v.iLoad) : r(50) = CByte(v.iLoad + 1)
        r(51) = CByte(v.jRpm) : r(52) = CByte(v.jRpm + 1)
        r(53) = 1                                           ' p2 system status ok
        r(57) = &HFF : r(58) = &HFF                         ' digital outputs enabled
        Dim tpsMv As Double = GetW(b8, 31) + v.tps / 100 * (GetW(b8, 29) - GetW(b8, 31))
        PutW(r, 60, CInt(tpsMv))
        PutW(r, 62, CInt(v.duty * 100))
        PutW(r, 66, CInt(tpsMv / 5000 * 1023 * 64))
        PutW(r, 94, CInt((95 + 49.89) / 0.1501 * 64))      ' system temperature 95 F
        ' Converter counts (0..1023, times 64) of map, air, coolant and battery; user inputs: analog #1
        ' follows the throttle volts, analog #2 swings 0..5 V, digital input #1 and frequency #1 follow rpm.
        PutW(r, 64, CInt(v.map * 60) * 64) : PutW(r, 68, CInt(1023 - v.air * 3) * 64)
        PutW(r, 70, CInt(1023 - v.water * 3) * 64) : PutW(r, 72, CInt(v.batt * 50) * 64)
        For i = 0 To 1
            Dim volts As Double = If(i = 0, tpsMv / 1000, 2.5 + 2.5 * Math.Sin(t))
            PutW(r, 21 + 2 * i, CInt(volts * 1000))
            PutW(r, 74 + 2 * i, CInt(volts / 5 * 1023) * 64)
        Next
        r(96) = If(v.rpm > 3000, CByte(1), CByte(0))
        PutW(r, 103, CInt(v.rpm / 60 * 5))
        mem("31")(149) = CByte(CInt(t) Mod 256)             ' running counter #1 counts seconds
        PutW(r, 113, CInt(v.lambda * 1000))
        PutW(r, 116, CInt(v.desired * 1000))
        PutW(r, 120, Math.Max(logPages.Count - 1, 0))
        PutW(r, 126, CInt(t * 100) Mod 65536)
        r(172) = CByte(b8(10) + 1) : r(173) = CByte(b8(10) + 1)
        ' Compensation factors: fuel air, coolant; ignition air, coolant (0x2B tables 0..3).
        PutW(r, 180, TempComp(0, v.air * 10, v.load))
        PutW(r, 182, TempComp(1, v.water * 10, v.load))
        PutW(r, 204, TempComp(2, v.air * 10, v.load))
        PutW(r, 206, TempComp(3, v.water * 10, v.load))
        Return r
    End Function

    ' Temperature compensation table idx (as 0x3F returns it: 4 enable, 5 temperature axis, 21 load
    ' axis, 29 values by load row then temperature column, S16 words) read at a temperature in
    ' tenths of a degree and a load in its axis' units. The values are tenths of a percent (fuel)
    ' or of a degree (ignition), as the factors are sent; 0 while the table is disabled.
    Function TempComp(ByVal idx As Integer, ByVal temp As Double, ByVal load As Double) As Integer
        Const TEMPS As Integer = 8, LOADS As Integer = 4   ' the sizes InitData gives engineData.comp
        Dim c = mem("3F" & idx)
        If c(4) = 0 Then Return 0
        Dim col As Double = AxisPos(c, 5, TEMPS, temp), row As Double = AxisPos(c, 21, LOADS, load)
        Dim j0 As Integer = CInt(Math.Floor(col)), i0 As Integer = CInt(Math.Floor(row))
        Dim j1 As Integer = Math.Min(j0 + 1, TEMPS - 1), i1 As Integer = Math.Min(i0 + 1, LOADS - 1)
        Dim cell = Function(i As Integer, j As Integer) GetS(c, 29 + 2 * (i * TEMPS + j))
        Dim a As Double = cell(i0, j0) + (cell(i0, j1) - cell(i0, j0)) * (col - j0)
        Dim b As Double = cell(i1, j0) + (cell(i1, j1) - cell(i1, j0)) * (col - j0)
        Return CInt(a + (b - a) * (row - i0))
    End Function

    ' Fractional index of x on an axis of n S16 words at off, rising or falling: linear between
    ' the two neighbouring breakpoints, clamped at the ends.
    Function AxisPos(ByVal a() As Byte, ByVal off As Integer, ByVal n As Integer, ByVal x As Double) As Double
        Dim s As Integer = If(GetS(a, off + 2 * (n - 1)) < GetS(a, off), -1, 1)
        If x * s <= GetS(a, off) * s Then Return 0
        For k = 0 To n - 2
            Dim lo As Double = GetS(a, off + 2 * k) * s, hi As Double = GetS(a, off + 2 * k + 2) * s
            If x * s < hi Then Return k + (x * s - lo) / (hi - lo)
        Next
        Return n - 1
    End Function

    '---------------------------------------------------------------------------------------------
    ' Trigger capture over one engine cycle (two turns) from the wheel and sync settings held in
    ' 0x08. Teeth (total, missing) follow the order frmGlobal declares the CRANK_WHEEL_TYPE names;
    ' names without a tooth count use 12-0.
    Sub MakeCapture(ByVal t As Double)
        Dim wheels(,) As Integer = {{2, 0}, {3, 0}, {4, 0}, {8, 0}, {12, 0}, {12, 1}, {18, 0}, {24, 0}, {24, 1}, {24, 2},
                                    {24, 0}, {30, 2}, {32, 2}, {36, 2}, {60, 0}, {12, 0}, {12, 0}, {36, 1}, {9, 0}, {21, 3}}
        Dim b8 = mem("08")
        Dim w As Integer = If(b8(15) <= wheels.GetUpperBound(0), b8(15), 4)
        Dim teeth As Integer = wheels(w, 0), missing As Integer = wheels(w, 1)
        Dim v = Sim(t)
        Const SAMPLES As Integer = 1152
        ReDim capture(SAMPLES * 8 - 1)
        captureMs = If(v.rpm > 10, 120000 / v.rpm, 1000)
        Dim perTooth As Double = SAMPLES / (2.0 * teeth)
        Dim lastTooth As Integer = -1
        For s = 0 To SAMPLES - 1
            Dim p = s * 8
            Dim pos As Double = s / perTooth
            Dim tooth As Integer = CInt(Math.Floor(pos)) Mod teeth
            Dim turn As Integer = CInt(Math.Floor(pos)) \ teeth
            Dim present As Boolean = tooth < teeth - missing
            Dim crank As Byte = 122, cam As Byte = 122, status As Byte = 0
            If v.rpm > 10 Then
                If present Then crank = If(pos - Math.Floor(pos) < 0.5, CByte(62), CByte(182))
                If present And CInt(Math.Floor(pos)) <> lastTooth Then status = status Or CByte(4)
                If b8(18) <> 0 And turn = 0 And tooth = b8(40) Then
                    cam = 62
                    If CInt(Math.Floor(pos)) <> lastTooth Then status = status Or CByte(1)
                End If
                lastTooth = CInt(Math.Floor(pos))
            End If
            capture(p) = crank
            capture(p + 1) = cam
            capture(p + 3) = status
            capture(p + 5) = CByte(tooth)
            PutW(capture, p + 6, CInt(v.rpm))
        Next
    End Sub

    '---------------------------------------------------------------------------------------------
    ' Data acquisition: a header page (as DecodeFileHeader reads it), then records of 16-bit words,
    ' time first, then one word per save-list bit, computed from the live values.
    Sub LogStart(ByVal t As Double)
        Dim b8 = mem("08"), b9 = mem("09"), u = mem("13")
        Dim saveList() As Byte = {b9(168), b9(169), b9(170), b9(171), b9(319), b9(320), b9(321), b9(322), b9(339), b9(395), b9(396), b9(397)}
        Dim h(255) As Byte
        For k = 0 To 255 : h(k) = &HFF : Next
        h(0) = &HAA : h(1) = &H55 : h(2) = CByte((logDir.Count + 1) And 255)
        Array.Copy(saveList, 0, h, 3, 12)
        h(15) = b8(6) : h(16) = b8(5) : h(17) = 0 : h(18) = u(134)
        For c = 0 To 7
            Array.Copy(u, 6 + 8 * c, h, 21 + 16 * c, 8)
            Array.Copy(u, 70 + 8 * c, h, 29 + 16 * c, 8)
        Next
        For c = 0 To 3
            Array.Copy(u, 135 + 8 * c, h, 149 + 12 * c, 8)
            Array.Copy(u, 167 + 4 * c, h, 157 + 12 * c, 4)
        Next
        For i = 0 To 7
            h(198 + 2 * i) = mem("40" & i)(5)
            h(199 + 2 * i) = mem("40" & i)(6)
        Next
        h(215) = b8(468)
        Array.Copy(b8, 464, h, 216, 4)
        h(220) = 0
        If logPages.Count >= PAGE_MAX Then Exit Sub
        logPages.Add(h)
        logFields.Clear()
        For k = 0 To 11
            For bit = 0 To 7
                If (saveList(k) And (1 << bit)) <> 0 Then logFields.Add(k * 8 + bit)
            Next
        Next
        logRecSize = 2 * (1 + logFields.Count)
        logPtr = 256
        logNext = t
        logging = True
    End Sub

    Sub LogStop()
        logging = False
        logDir.Add(logPages.Count - 1)
    End Sub

    Sub LogTick(ByVal t As Double)
        Dim period As Double = 0.01 * (Math.Min(CInt(mem("09")(323)), 4) + 1)
        Do While logging And logNext <= t
            If logPtr > 256 - logRecSize Then
                If logPages.Count >= PAGE_MAX Then LogStop() : Exit Do
                Dim pg(255) As Byte
                For k = 0 To 255 : pg(k) = &HFF : Next
                logPages.Add(pg)
                logPtr = 0
            End If
            Dim page = logPages(logPages.Count - 1)
            Dim v = Sim(logNext)
            PutW(page, logPtr, CInt(CLng(Math.Floor(logNext * 375000)) Mod 65536))
            Dim p As Integer = logPtr + 2
            For Each f In logFields
                Dim w As Double = 0
                Select Case f
                    Case 0 : w = v.rpm
                    Case 2 : w = v.air * 10
                    Case 3 : w = v.water * 10
                    Case 4 : w = v.tps * 10
                    Case 6 : w = v.map * 100
                    Case 8 : w = 1470
                    Case 9 : w = v.batt * 100
                    Case 10 : w = v.lambda * 1000
                    Case 11 : w = v.desired * 1000
                    Case 16 : w = v.fuelMs * 100
                    Case 17 : w = v.duty * 100
                    Case 33 : w = v.ign * 10
                End Select
                PutW(page, p, CInt(w))
                p += 2
            Next
            logPtr += logRecSize
            logNext += period
        Loop
    End Sub

    '---------------------------------------------------------------------------------------------
    Function Reply(ByVal q() As Byte, ByVal length As Integer) As Byte()
        Dim r(length - 1) As Byte
        r(0) = &H50 : r(1) = &H45 : r(2) = q(2) : r(3) = If(q.Length > 3, q(3), CByte(&H7C))
        Return r
    End Function

    Function OK(ByVal q() As Byte) As Byte()
        Dim r = Reply(q, 6)
        r(4) = &H5A : r(5) = &H5A
        Return r
    End Function

    Function Serve(ByVal q() As Byte, ByVal key As String) As Byte()
        Dim r = CType(mem(key).Clone(), Byte())
        Dim h = Reply(q, 4)
        Array.Copy(h, r, 4)
        Return r
    End Function

    ' Index byte of an indexed request, kept in range.
    Function Arg(ByVal q() As Byte, ByVal pos As Integer, ByVal max As Integer) As Integer
        If q.Length <= pos Then Return 0
        Return Math.Min(CInt(q(pos)), max)
    End Function

    Function Hex2(ByVal b As Integer) As String
        Return Hex(b).PadLeft(2, "0"c)
    End Function

    Sub Copy(ByVal src() As Byte, ByVal s As Integer, ByVal dst() As Byte, ByVal d As Integer, ByVal n As Integer)
        For k = 0 To n - 1
            If s + k < src.Length AndAlso d + k < dst.Length AndAlso d + k >= 0 Then dst(d + k) = src(s + k)
        Next
    End Sub

    Sub PutW(ByVal a() As Byte, ByVal off As Integer, ByVal v As Integer)
        a(off) = CByte((v >> 8) And &HFF)
        a(off + 1) = CByte(v And &HFF)
    End Sub

    Function GetW(ByVal a() As Byte, ByVal off As Integer) As Integer
        Return a(off) * 256 + a(off + 1)
    End Function

    Function GetS(ByVal a() As Byte, ByVal off As Integer) As Integer
        Dim v = GetW(a, off)
        Return If(v >= 32768, v - 65536, v)
    End Function

    Sub PutText(ByVal a() As Byte, ByVal off As Integer, ByVal s As String)
        For k = 0 To 7
            a(off + k) = If(k < s.Length, CByte(AscW(s(k))), CByte(&H20))
        Next
    End Sub

    Function CopyOf(ByVal d As Dictionary(Of String, Byte())) As Dictionary(Of String, Byte())
        Dim c As New Dictionary(Of String, Byte())
        For Each kv In d
            c(kv.Key) = CType(kv.Value.Clone(), Byte())
        Next
        Return c
    End Function

End Module
