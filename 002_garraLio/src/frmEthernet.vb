' Exchanges UDP datagrams with an ECU using two clients: one sends from local port 54321 to a
' configured ECU address and port, and the other listens on 54322 for replies. FindTheEcu connects
' to the direct or network address chosen by frmGlobal.myIpPort, sends a hello and sorts the reply
' code into found, bootload, timeout or error outcomes. On success it reconnects to destIpAddress
' and calls GetEcuData, which reads the parameter blocks in a fixed order and stops at the first
' failed read. Each request built here is a five-byte frame whose third byte selects the command.
' The clients, the shared endpoint and frmGlobal flags such as ecuOnline carry state between all
' these routines.
Partial Module frmEthernet

    ''' <summary>
    ''' Constructing the client binds local port 54321 when the module is first used, so that port
    ''' must be free then.
    ''' </summary>
    Public sendingUdpClient As New System.Net.Sockets.UdpClient(54321)

    ''' <summary>
    ''' Replies are expected on local port 54322, the port this client binds.
    ''' </summary>
    Public receivingUdpClient As New System.Net.Sockets.UdpClient(54322)
    ''' <summary>
    ''' Passed ByRef to every Receive, so after each call it holds the address of whoever sent the
    ''' last datagram rather than Any.
    ''' </summary>
    Public myIpEndPoint As New System.Net.IPEndPoint(System.Net.IPAddress.Any, 54322)

    ''' <summary>
    ''' Follows the same connect-then-hello path as FindTheEcu but returns DecodeHello's raw code
    ''' without catching Connect errors or acting on the result. On an unknown port it still sends
    ''' the hello to whatever address the client was last connected to.
    ''' </summary>
    Public Function FindTheEcuTestMode() As Byte
        Dim errorCount As Byte

        'Set the Wait time before declaring a Time Out
        receivingUdpClient.Client.ReceiveTimeout = frmGlobal.ethernetTimeOutValue

        Select Case frmGlobal.myIpPort
            Case 2 'Direct connection


                ' Connect on a UDP client only sets the default destination for later Send calls;
                ' no packet is exchanged here.
                sendingUdpClient.Connect(My.Settings.EcuDirectAddress, My.Settings.EcuPort)



            Case 1 'Network

                sendingUdpClient.Connect(My.Settings.EcuNetworkAddress, My.Settings.EcuPort)

            Case Else
                MsgBox("Unknown Port")
        End Select

        ' SendHello drains queued datagrams first, so DecodeHello reads the reply to this hello
        ' and not an older packet.
        SendHello()
        errorCount = DecodeHello()

        Return errorCount
    End Function

    Dim destMacAddress As String
    Dim destIpAddress As String

    Public Function FindTheEcu(Optional ByVal displayFoundFlag As Boolean = True) As Boolean
        Dim returnValue As Boolean
        Dim errorCount As Byte
        Dim myLine As String
        Dim versionString As String
        'Set the Wait time before declaring a Time Out
        receivingUdpClient.Client.ReceiveTimeout = frmGlobal.ethernetTimeOutValue

        ' Code 10 is reserved for a Connect exception: it skips the hello and falls into a silent
        ' case below, because the error was already shown.
        errorCount = 0

        Select Case frmGlobal.myIpPort
            Case 2 'Direct connection
                Try
                    sendingUdpClient.Connect(My.Settings.EcuDirectAddress, My.Settings.EcuPort)
                Catch e As Exception
                    errorCount = 10
                    frmMain.myMsgBox("Connection Error - No network Found" & vbCrLf & vbCrLf & e.Message, myMsgBoxType.Critical)
                End Try
            Case 1 'Network
                Try
                    sendingUdpClient.Connect(My.Settings.EcuNetworkAddress, My.Settings.EcuPort)
                Catch e As Exception
                    errorCount = 10
                    frmMain.myMsgBox("Connection Error - No Network Found" & vbCrLf & vbCrLf & e.Message, myMsgBoxType.Critical)
                End Try
            Case Else
                MsgBox("Unknown Port")
        End Select

        If errorCount = 0 Then
            SendHello()
            errorCount = DecodeHello()
        End If
        ' On the network route, a code 1 reply that came from the direct address is turned into
        ' code 4. For example, with myIpPort = 1 and destIpAddress equal to EcuDirectAddress, the
        ' user is told to try a direct connection.
        If (errorCount = 1) And (frmGlobal.myIpPort = 1) Then
            If destIpAddress = My.Settings.EcuDirectAddress Then
                errorCount = 4
            End If
        End If

        ' Both mode flags are cleared before classifying so values from an earlier search never
        ' survive a new one.
        frmGlobal.bootLoadModeFlag = False
        frmGlobal.incorrectVersionModeFlag = False

        Select Case errorCount
            Case 1 'Most likely a direct connection
                ' With displayFoundFlag False, a code 1 reply changes nothing here, so ecuOnline
                ' keeps its earlier value and that alone decides whether GetEcuData runs below.
                If (displayFoundFlag = True) Then
                    ReadVersion(True)
                    If checkForValidVersion() = True Then
                        myLine = "ECU Found!" & vbCrLf
                        myLine = myLine & "IP Address " & destIpAddress & vbCrLf
                        frmMain.myMsgBox(myLine, myMsgBoxType.Ok)
                        frmGlobal.ecuOnline = True
                    Else
                        versionString = frmGlobal.versionString
                        frmGlobal.incorrectVersionModeFlag = True
                        myLine = "ECU Found!" & vbCrLf
                        myLine = myLine & "IP Address " & destIpAddress & vbCrLf
                        myLine = myLine & "Incorrect Version!" & vbCrLf & vbCrLf
                        myLine = myLine & "Expecting: " & versionString & vbCrLf
                        myLine = myLine & "Found: (P1) " & frmGlobal.p1VersionString & vbCrLf
                        myLine = myLine & "Found: (P2) " & frmGlobal.p2VersionString & vbCrLf
                        frmGlobal.ecuOnline = False
                        frmMain.UpdateStatusBar()
                        frmMain.myMsgBox(myLine, myMsgBoxType.Critical)
                    End If
                End If
            Case 2 'Boot Load Mode
                'If you already have put the ECU into boot load mode, you will hit this
                frmMain.UpdateStatusBar()
                frmGlobal.bootLoadModeFlag = True
                frmGlobal.ecuOnline = False
                frmMain.myMsgBox("ECU found! (Bootload Mode)", myMsgBoxType.Ok)

            Case 3 ' Timed out
                frmGlobal.ecuOnline = False
                frmMain.myMsgBox("ECU not found!", myMsgBoxType.Critical)

            Case 4
                frmGlobal.ecuOnline = False

                frmMain.myMsgBox("ECU connection error! " & vbCrLf & "Please try a direct connection.", myMsgBoxType.Critical)

            Case 10
                frmGlobal.ecuOnline = False

            Case Else 'From decode hello
                frmGlobal.ecuOnline = False
                frmMain.myMsgBox("ECU not found!", myMsgBoxType.Critical)

        End Select

        ' From here on, requests go to the address the ECU answered from instead of the configured
        ' search address.
        If frmGlobal.ecuOnline Then
            sendingUdpClient.Connect(destIpAddress, My.Settings.EcuPort)

            GetEcuData()

        End If


        returnValue = frmGlobal.ecuOnline
        ' Updated even when the ECU was not found, so it always reflects the last search.
        frmGlobal.myIpAddress = destIpAddress
        Return returnValue
    End Function

    ''' <summary>
    ''' Returns True only when both processors report major 3, minor 3, build 13 and sub-build 0;
    ''' any other combination fails.
    ''' </summary>
    Public Function checkForValidVersion() As Boolean
        Dim returnValue As Boolean = False

        If (frmGlobal.p1VersionMajor = 3 And frmGlobal.p2VersionMajor = 3) Then
            If (frmGlobal.p1VersionMinor = 3 And frmGlobal.p2VersionMinor = 3) Then
                If (frmGlobal.p1VersionBuild = 13 And frmGlobal.p2VersionBuild = 13) Then
                    If (frmGlobal.p1VersionBuildSub = 0 And frmGlobal.p2VersionBuildSub = 0) Then
                        returnValue = True
                    End If
                End If
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Returns True when the stored password differs from eight blank spaces and also differs from
    ''' the byte-wise complement of frmGlobal.myArray. Returns False when the stored password is
    ''' blank or matches that complement.
    ''' </summary>
    Public Function CheckForPassword() As Boolean
        Dim returnValue As Boolean
        Dim passwordBad As Boolean
        Dim myPassword(15) As Byte
        Dim index As Integer
        passwordBad = False
        returnValue = True
        ' Replaces the array with the 16-byte UTF-16 encoding of eight spaces, which is the blank
        ' pattern compared against below.
        myPassword = System.Text.Encoding.Unicode.GetBytes(Space(8))

        For index = 0 To UBound(frmGlobal.arrayData.passwordArray)

            If myPassword(index) <> frmGlobal.arrayData.passwordArray(index) Then
                passwordBad = True
            End If

        Next

        If passwordBad Then
            returnValue = False


            For index = 0 To UBound(frmGlobal.arrayData.passwordArray)

                ' Each byte of frmGlobal.myArray is complemented before comparing. For example,
                ' 255 Xor &H0F gives &HF0, so a stored &HF0 counts as a match at that index. Any
                ' mismatch marks the password as needing entry.
                If (255 Xor frmGlobal.myArray(index)) <> frmGlobal.arrayData.passwordArray(index) Then
                    returnValue = True
                End If

            Next

        End If


        ' A blank stored password short-circuits to False whatever the second loop found.
        If (passwordBad = False) Then
            Return False
        Else

            Return returnValue
        End If
    End Function

    'This is the big one. This reads ALL the parameters to upload them
    'from the ECU.
    Public Sub GetEcuData()
        Dim returnValue As Boolean
        Dim returnFinal As Boolean
        Dim passwordFail As Boolean
        Dim myTime As Double
        Dim myLooptime As Double
        Dim k As Byte
        Dim counter As Integer
        Dim counter1 As Integer
        Dim counter2 As Integer

        ' If this first read fails, no other block is read, but the failure message and form setup
        ' calls at the end still run.
        returnValue = ReadExtraArray()

        If returnValue = True Then

            passwordFail = False
            ' Starts True and is cleared only when the user fails the password prompt. Reduced
            ' access is shown to the user after the load, not used to stop it.
            frmGlobal.passwordValidFlag = True

            If passwordFail = False Then
                If CheckForPassword() Then
                    If (frmMain.AskForPassword = True) Then
                        returnFinal = True


                    Else
                        returnFinal = True
                        frmGlobal.passwordValidFlag = False
                    End If
                Else
                    returnFinal = True
                End If

            Else
                returnFinal = True


            End If

            ' DateAndTime.Timer counts seconds since midnight, so the later difference is the load
            ' time in seconds.
            myTime = DateAndTime.Timer

            k = &HE6

            If (returnValue = True) Then
                returnValue = ReadVersion(True)


            End If

            ' Each read runs only while every earlier read succeeded. After the first failure
            ' returnValue stays False and the loops below still iterate but send nothing.
            If returnValue = True Then returnValue = ReadOther()
            If returnValue = True Then returnValue = ReadOtherTwo()
            If returnValue = True Then returnValue = ReadUserData()
            If returnValue = True Then returnValue = ReadPeakAndHold()
            If returnValue = True Then returnValue = ReadBasicMode()
            ' PWM channels and user arrays are each read for indices 0 to 7, and CompA for indices
            ' 0 to 3.
            For counter = 0 To 7
                If returnValue = True Then returnValue = ReadPwm(counter)
            Next

            For counter = 0 To 7
                If returnValue = True Then returnValue = ReadUserArrays(counter)
            Next

            For counter = 0 To 3
                If returnValue = True Then returnValue = ReadCompA(counter)
            Next

            If returnValue = True Then returnValue = ReadFuelArray()
            If returnValue = True Then returnValue = ReadIgnitionArray()
            If returnValue = True Then returnValue = ReadDesiredLambdaArray()
            If returnValue = True Then returnValue = ReadSwappedArrays()
            If returnValue = True Then returnValue = ReadAfrCorrectionArray()
            If returnValue = True Then returnValue = ReadRealTimeData()
            myLooptime = DateAndTime.Timer - myTime

            If frmGlobal.passwordValidFlag = False Then
                frmMain.UpdateStatusBar()
                frmMain.myMsgBox("Incorrect Password! " & vbCrLf & "You have reduced access to the ECU", myMsgBoxType.Critical)

            End If

        End If

        ' A failed load marks the ECU offline. The setup calls below run either way, so menus and
        ' checks reflect the new state.
        If returnValue = False Then
            frmMain.myMsgBox("Load Fail!", myMsgBoxType.Critical)
            frmGlobal.ecuOnline = False
        End If

        frmMain.enablePasswordFeatures()
        frmGlobal.CheckForBadData()
        frmMain.setupPwmChecks()
        frmMain.setupMenus()
        frmMain.ConfigMonitorBasedOnHardware()

    End Sub


    ''' <summary>
    ''' Returns 0 when offline without sending. Otherwise it returns the big-endian 16-bit value in
    ''' bytes 4 and 5 of a 6-byte reply (bytes &amp;H01, &amp;H02 give 258), or 100000 on timeout or
    ''' any other reply length.
    ''' </summary>
    Public Function SaveEcuData() As Long
        Dim ethernetSend0(4) As Byte
        Dim ethernetRecieve0() As Byte
        Dim errorCount As Long
        Dim badData(0) As Byte

        ethernetSend0(0) = &H50
        ethernetSend0(1) = &H45
        ethernetSend0(2) = &H32
        ethernetSend0(3) = &H7B
        ethernetSend0(4) = &H0


        If frmGlobal.ecuOnline Then
            sendingUdpClient.Send(ethernetSend0, ethernetSend0.Length)
            ' The timeout is widened to 25000 ms for this one reply and restored to the normal
            ' value right after Receive returns or fails.
            receivingUdpClient.Client.ReceiveTimeout = 25000

            frmMain.Cursor = Cursors.WaitCursor
            Try
                ethernetRecieve0 = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ethernetRecieve0 = badData

            End Try
            receivingUdpClient.Client.ReceiveTimeout = frmGlobal.ethernetTimeOutValue
            frmMain.Cursor = Cursors.Default

            If ethernetRecieve0.Length = 6 Then
                errorCount = ethernetRecieve0(4) * 256 + ethernetRecieve0(5)
            Else
                errorCount = 100000
            End If
            ' Cleared whenever the ECU is online, whatever the reply said.
            frmGlobal.dataChangedFlag = False

            Return errorCount

        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Reads and discards queued datagrams. Checking Available first means Receive never blocks,
    ''' and the loop ends as soon as the queue is empty.
    ''' </summary>
    Public Sub clearInputBuffer()
        Dim myData As Byte()
        Dim datafound As Boolean = False
        Do Until (datafound = True)

            If receivingUdpClient.Available > 0 Then
                myData = receivingUdpClient.Receive(myIpEndPoint)
            Else
                datafound = True
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Send failures are shown and mark the ECU offline instead of throwing, so callers go on to
    ''' DecodeHello, which then sees no reply.
    ''' </summary>
    Public Sub SendHello()
        Dim ethernetSend0(4) As Byte

        ethernetSend0(0) = &H50
        ethernetSend0(1) = &H45
        ethernetSend0(2) = &H68
        ethernetSend0(3) = &H7B
        ethernetSend0(4) = &H0

        clearInputBuffer()
        Try
            sendingUdpClient.Send(ethernetSend0, ethernetSend0.Length)
            If (frmDebug.Visible) Then
                frmDebug.displaySendBlock("Hello", ethernetSend0)
            End If
        Catch ex As Exception
            frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
            frmGlobal.ecuOnline = False

        End Try
    End Sub

    ''' <summary>
    ''' With no port chosen yet (myIpPort 0), the user is asked to pick one. Answer 3 selects the
    ''' direct address and answer 4 the network address. Any other answer leaves the port at 0, and
    ''' the function returns False without sending.
    ''' </summary>
    Public Function sendResetEeprom() As Boolean
        Dim ethernetSend0(4) As Byte
        Dim ethernetRecieve0() As Byte
        Dim returnValue As Boolean
        Dim myAnswer As Integer
        Dim retryCount As Byte
        returnValue = False

        If frmGlobal.myIpPort = 0 Then
            myAnswer = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If (myAnswer = 3) Then ' Board Net
                frmGlobal.myIpPort = 2
                sendingUdpClient.Connect(My.Settings.EcuDirectAddress, My.Settings.EcuPort)

            End If
            If (myAnswer = 4) Then ' Universal Net
                frmGlobal.myIpPort = 1
                sendingUdpClient.Connect(My.Settings.EcuNetworkAddress, My.Settings.EcuPort)


            End If

        End If

        If frmGlobal.myIpPort <> 0 Then
            ethernetSend0(0) = &H50
            ethernetSend0(1) = &H45
            ethernetSend0(2) = &H2A
            ethernetSend0(3) = &H7B
            ethernetSend0(4) = &H0

            ' This flag is raised only for the duration of this single exchange and lowered right
            ' after the reply is checked.
            frmGlobal.overRideEcuOnlineFlag = True
            ethernetRecieve0 = SendUdpData(ethernetSend0, -1)
            returnValue = CheckForOK(ethernetRecieve0)
            frmGlobal.overRideEcuOnlineFlag = False
        Else
            returnValue = False
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Sends without reading a reply, and Send exceptions are not caught here.
    ''' </summary>
    Public Sub SendReboot()
        Dim ethernetSend0(4) As Byte

        ethernetSend0(0) = &H50
        ethernetSend0(1) = &H45
        ethernetSend0(2) = &H52
        ethernetSend0(3) = &H7B
        ethernetSend0(4) = &H0

        sendingUdpClient.Send(ethernetSend0, ethernetSend0.Length)

    End Sub

    ' This function reads back the real time ECU data.
    ' Checks for a proper 272 byte block.
    Public Function ReadRealTimeData() As Boolean
        Dim ethernet() As Byte
        Dim ethernet0(4) As Byte
        Dim returnValue As Boolean
        Dim badData(0) As Byte
        Dim ethernetByteData As Byte
        Dim myErrorMsgBox As Integer

        returnValue = True

        ' The sequence counter runs 0 to 255 and wraps, so 255 is followed by 0. It travels in the
        ' fourth byte of the request.
        If (frmGlobal.realTimeDataCounter < 255) Then
            frmGlobal.realTimeDataCounter += 1
        Else
            frmGlobal.realTimeDataCounter = 0
        End If

        ethernet0(0) = &H50
        ethernet0(1) = &H45
        ethernet0(2) = &HA
        ethernet0(3) = frmGlobal.realTimeDataCounter
        ethernet0(4) = &H0


        ' When the ECU is offline, nothing is sent and the function still returns True.
        If frmGlobal.ecuOnline Then
            receivingUdpClient.Client.ReceiveTimeout = frmGlobal.ethernetTimeOutValue
            Try
                sendingUdpClient.Send(ethernet0, ethernet0.Length)

            Catch ex As Exception

                myErrorMsgBox = frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                returnValue = False
                ' A send failure marks the ECU offline, which also stops later calls from sending.
                frmGlobal.ecuOnline = False

            End Try

            If returnValue = True Then

                Try
                    ethernet = receivingUdpClient.Receive(myIpEndPoint)
                    returnValue = True

                Catch

                    ethernet = badData
                    Debug.Print("Real Time: No Data  TimeOut " & frmGlobal.ethernetTimeOutValue)
                    returnValue = False

                End Try
            Else
                ethernet = badData

            End If

            If returnValue = True Then
                ' Only an exact 272-byte reply is decoded. A longer reply returns True without
                ' decoding, and a shorter one fails.
                If ethernet.Length = 272 Then
                    ' If the packet length is OK see if it is OK
                    decodeRealTime(ethernet)
                Else
                    If ethernet.Length > 272 Then
                        Debug.Print("Try to recover")
                        returnValue = True
                    Else
                        returnValue = False
                    End If
                End If
            End If
        End If

        If returnValue = False Then
            Debug.Print("ReadRealTimeData Fail")

        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Works like ReadRealTimeData but expects 256 bytes. It first waits for the reply to arrive,
    ''' then makes up to 11 receive attempts, each blocking for up to the normal timeout.
    ''' </summary>
    Public Function ReadRealTimeDataNew() As Boolean
        Dim ethernet() As Byte
        Dim ethernet0(4) As Byte
        Dim returnValue As Boolean
        Dim badData(0) As Byte
        Dim ethernetByteData As Byte
        Dim myErrorMsgBox As Integer
        Dim waitCount As Integer
        Dim datafound As Boolean

        returnValue = True

        If (frmGlobal.realTimeDataCounter < 255) Then
            frmGlobal.realTimeDataCounter += 1
        Else
            frmGlobal.realTimeDataCounter = 0
        End If
        ethernet = badData

        ethernet0(0) = &H50
        ethernet0(1) = &H45
        ethernet0(2) = &HA
        ethernet0(3) = frmGlobal.realTimeDataCounter
        ethernet0(4) = &H0
        waitCount = 0

        If frmGlobal.ecuOnline Then

            receivingUdpClient.Client.ReceiveTimeout = frmGlobal.ethernetTimeOutValue
            ' Stays raised from before the send until the very end, and is cleared on every path
            ' including failures.
            frmGlobal.waitingOnRealTimeDataFlag = True
            Try
                sendingUdpClient.Send(ethernet0, ethernet0.Length)

            Catch ex As Exception

                myErrorMsgBox = frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                returnValue = False
                frmGlobal.ecuOnline = False

            End Try
            datafound = False
            waitCount = 0
            If returnValue = True Then
                ' The Boolean result is not checked: the receive loop below runs whether or not
                ' data arrived.
                waitForEthernetData(500)
                Do Until (datafound = True)
                    Try
                        ethernet = receivingUdpClient.Receive(myIpEndPoint)
                        returnValue = True
                        datafound = True
                    Catch
                        returnValue = False
                    End Try

                    If (datafound = False) Then
                        ' DoEvents lets the UI process messages between failed receive attempts.
                        ' When waitCount passes 10, the loop stops with returnValue False.
                        Application.DoEvents()
                        waitCount += 1
                        If waitCount > 10 Then
                            datafound = True
                        End If
                    End If

                Loop


            End If

            If returnValue = True Then
                ' The same length rule as ReadRealTimeData applies, but with 256 bytes: exact is
                ' decoded, longer passes undecoded, shorter fails.
                If ethernet.Length = 256 Then
                    ' If the packet length is OK see if it is OK
                    decodeRealTime(ethernet)
                Else
                    If ethernet.Length > 256 Then
                        Debug.Print("Try to recover")
                        returnValue = True
                    Else
                        returnValue = False
                    End If
                End If
            End If
        End If

        If returnValue = False Then
            Debug.Print("ReadRealTimeData Fail")
        End If

        frmGlobal.waitingOnRealTimeDataFlag = False
        Return returnValue
    End Function


    ''' <summary>
    ''' Polls in frmMain.Delay1(1) steps until more than 10 bytes are queued or the step count
    ''' exceeds timeOut10Ms. For example, 500 allows up to 501 steps. Returns True when data arrived
    ''' and False on expiry, despite the name of the local that holds it.
    ''' </summary>
    Private Function waitForEthernetData(ByVal timeOut10Ms As Integer) As Boolean
        Dim returnValue As Boolean
        Dim timeOut As Boolean = False
        Dim timeOutCounter As Long
        Dim timeOutThresh As Long

        timeOutThresh = timeOut10Ms
        timeOutCounter = 0
        returnValue = False

        'First check for OK
        If receivingUdpClient.Available > 10 Then
            returnValue = True
            timeOut = True

        End If

        Do Until (returnValue = True)

            frmMain.Delay1(1)
            timeOutCounter = timeOutCounter + 1

            If timeOutCounter > timeOutThresh Then
                returnValue = True
                timeOut = False
            End If
            If receivingUdpClient.Available > 10 Then
                returnValue = True
                timeOut = True

            End If

        Loop

        If timeOutCounter > 1 Then
            Debug.Print("TimeOutCounter " & timeOutCounter)
        End If
        Return timeOut
    End Function
End Module
