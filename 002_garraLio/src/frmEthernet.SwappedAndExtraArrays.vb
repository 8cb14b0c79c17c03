Option Strict Off
Option Explicit On

Imports System.Byte
Imports System.Array
Imports System.Math
Imports System.Text
Imports Microsoft.Win32
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet
    '[Public Declarations]

    Public Function ReadAfrCorrectionArray() As Boolean
        ' Sends a five-byte request with command byte &HF. Returns True only when the ECU is
        ' online and answers with exactly 654 bytes. In that case every cell of
        ' lambdaCorrectionArray is overwritten; otherwise the array keeps its previous contents.
        Dim udpData() As Byte
        Dim udpDataGarbage(0) As Byte
        Dim udpTxData(4) As Byte
        Dim dataValid As Boolean

        dataValid = False

        '---------------------------------------------------------
        'Build data telegram to send "PE"
        udpTxData(0) = &H50 ' P
        udpTxData(1) = &H45 ' E
        udpTxData(2) = &HF ' Command
        udpTxData(3) = &H7C ' |
        udpTxData(4) = &H0
        '-----------------------------------------------------

        If ecuOnline = True Then
            ' The request goes out on sendingUdpClient but the answer is read from
            ' receivingUdpClient, so both clients and myIpEndPoint must already be set up before
            ' this is called.
            sendingUdpClient.Send(udpTxData, udpTxData.Length)

            Try
                'PE| & data
                udpData = receivingUdpClient.Receive(myIpEndPoint) 'Hangs here

            Catch
                ' Any exception from Receive is swallowed and replaced by a one-byte array, which
                ' can never pass the length test below, so a failed read simply returns False.
                udpData = udpDataGarbage
            End Try

            ' Grid data is taken from offset 4 onward; the first four reply bytes are not stored.
            If udpData.Length = 654 Then
                For column = 0 To arrayData.loadPoints
                    For row = 0 To arrayData.rpmPoints
                        ' The reply is column-major: all rpm rows of load column 0 come first,
                        ' then column 1, and so on. With rpmPoints = 15, cell (row 3, column 2) is
                        ' read from byte 4 + 2*16 + 3 = 39. Only this table passes each byte
                        ' through SignedCharConversion; the other grids read in this module store
                        ' the received byte unchanged.
                        arrayData.lambdaCorrectionArray(row, column) = SignedCharConversion(udpData(4 + column * (arrayData.rpmPoints + 1) + row))
                    Next row
                Next column
                dataValid = True
            End If

        End If

        Return dataValid
    End Function

    ''' <summary>
    ''' Sends command &amp;H35 carrying one action byte and reports, via CheckForOK, whether the ECU
    ''' acknowledged it. When the ECU is offline nothing is sent and True is returned, so callers
    ''' see offline as success.
    ''' </summary>
    Public Function WriteSwappedArrayAction(ByVal action As Byte) As Boolean
        Dim dataOK As Boolean
        Dim udpTxLength As UInt16
        Dim dataReceived() As Byte

        If ecuOnline = True Then
            ' Set before sending, so the changed state is recorded even if the ECU then fails to
            ' acknowledge.
            dataChangedFlag = True

            udpTxLength = 20

            ' The upper bound udpTxLength + 6 gives a 27-byte buffer. Only the header and byte 6
            ' are filled; the remaining bytes go out as zeros.
            Dim udpTxData(udpTxLength + 6) As Byte

            udpTxData(0) = &H50 'P
            udpTxData(1) = &H45 'E
            udpTxData(2) = &H35 '5 
            udpTxData(3) = &H7C '|

            ' The declared payload length is carried high byte first in byte 4, low byte in byte
            ' 5, the same layout WritePrimarySecondaryArrays uses.
            udpTxData(4) = HighByteUI(udpTxLength)
            udpTxData(5) = LowByteUI(udpTxLength)

            udpTxData(6) = action

            ' The reply from SendUdpData goes straight to CheckForOK, and that result is what this
            ' function returns.
            dataReceived = SendUdpData(udpTxData, -1)
            dataOK = CheckForOK(dataReceived)
        Else
            dataOK = True
        End If


        Return dataOK
    End Function

    'Routine is called when transfering data from VE_View to PC
    Public Function WritePrimarySecondaryArrays(ByVal writePrimaryFlag As Boolean, ByVal index As Integer) As Boolean
        ' Uploads one of the three swapped grids (index 0 fuel, 1 ignition, 2 desired lambda) with
        ' command &H24. Returns False only if the ECU is online and CheckForOK rejects the reply;
        ' offline it sends nothing and returns True.
        Dim txIndex As Integer
        Dim column As Integer
        Dim row As Integer
        Dim offset As Integer
        Dim udpTxLength As UInt16
        Dim dataReceived() As Byte
        Dim returnValue As Boolean

        ' The table selector sent in byte 6 is index plus this offset, so primary tables use 0 to
        ' 2 and secondary tables 3 to 5. For example, writing ignition (index 1) to the secondary
        ' set sends 4.
        If writePrimaryFlag = True Then
            offset = 0
        Else
            offset = 3
        End If


        returnValue = True
        'V2.2.0.2 (V2.2.0.2) 'add a tx/rx to determine the connection status
        If ecuOnline = True Then
            dataChangedFlag = True

            udpTxLength = 654
            ' An upper bound of 654 + 6 makes a 661-byte buffer: a seven-byte header (P, E,
            ' command, separator, two length bytes, selector) followed by the grid.
            Dim udpTxData((udpTxLength + 6)) As Byte

            udpTxData(0) = &H50 'P
            udpTxData(1) = &H45 'E

            udpTxData(2) = &H24 '-- function swhich writes only VE array
            udpTxData(3) = &H7C '-- protocomm version number

            '-----UINT16
            udpTxData(4) = HighByteUI(udpTxLength)
            udpTxData(5) = LowByteUI(udpTxLength)

            udpTxData(6) = index + offset
            ' txIndex starts right after the selector. The loops append cells column by column, in
            ' the same column-major order the read routines use, so a grid that is read and
            ' written back keeps its layout.
            txIndex = 7
            'This routine is using the primary table
            Select Case index
                ' An index outside 0 to 2 fills no cells; the packet is still sent with its
                ' payload left at zero.
                Case 0
                    'This routine is using the primary table
                    For column = 0 To arrayData.loadPoints
                        For row = 0 To arrayData.rpmPoints
                            udpTxData(txIndex) = arrayData.fuelSwapped(row, column)
                            txIndex = txIndex + 1
                        Next row
                    Next column
                Case 1
                    'This routine is using the primary table
                    For column = 0 To arrayData.loadPoints
                        For row = 0 To arrayData.rpmPoints
                            udpTxData(txIndex) = arrayData.ignitionSwapped(row, column)
                            txIndex = txIndex + 1
                        Next row
                    Next column
                Case 2
                    'This routine is using the primary table
                    For column = 0 To arrayData.loadPoints
                        For row = 0 To arrayData.rpmPoints
                            udpTxData(txIndex) = arrayData.desiredLambdaSwapped(row, column)
                            txIndex = txIndex + 1
                        Next row
                    Next column

            End Select

            dataReceived = SendUdpData(udpTxData, -1)
            If CheckForOK(dataReceived) = False Then returnValue = False

        End If
        'V2.2.0.2 end of section
        Return returnValue
    End Function

    ''' <summary>
    ''' Reads the three swapped grids (fuel, ignition, desired lambda) with one command &amp;H12
    ''' request each. Returns False if the ECU is offline or any reply has the wrong length. Grids
    ''' read successfully earlier in the loop keep their new values even when a later one fails.
    ''' </summary>
    Public Function ReadSwappedArrays() As Boolean
        'Routines uses secondary if secondary is being used
        Dim udpTxData(7) As Byte
        Dim udpDataGarbage(0) As Byte
        Dim column As Integer
        Dim row As Integer
        Dim arrayNum As Integer
        Dim offset As Integer
        Dim udpData() As Byte
        Dim returnValue As Boolean

        returnValue = True

        ' With usingSecondaryTablesFlag set, the selectors sent are 0 to 2; otherwise they are 3
        ' to 5.
        If usingSecondaryTablesFlag = True Then
            offset = 0
        Else
            offset = 3
        End If

        For arrayNum = 0 To 2
            '---------------------------------------------------------
            'Build data telegram to read arrays
            udpTxData(0) = &H50 ' P
            udpTxData(1) = &H45 ' E
            udpTxData(2) = &H12 ' Command
            udpTxData(3) = &H7C ' |
            ' Bytes 4 and 5 hold 0 and 1, in the positions where the write routines put the high
            ' and low payload-length bytes. Byte 7 of this eight-byte request stays zero.
            udpTxData(4) = &H0
            udpTxData(5) = &H1
            ' arrayNum picks which grid this pass asks for, and the Select Case below stores the
            ' reply into the matching array.
            udpTxData(6) = arrayNum + offset

            '-----------------------------------------------------------


            If ecuOnline = True Then
                sendingUdpClient.Send(udpTxData, udpTxData.Length)

                Try
                    'PE| & data
                    udpData = receivingUdpClient.Receive(myIpEndPoint) 'Hangs here

                Catch
                    udpData = udpDataGarbage
                End Try


                ' Uses the same 654-byte, column-major reply layout as ReadAfrCorrectionArray, but
                ' each received byte is stored unchanged.
                If udpData.Length = 654 Then
                    Select Case arrayNum
                        Case 0
                            'This routine is using the primary table
                            For column = 0 To arrayData.loadPoints
                                For row = 0 To arrayData.rpmPoints
                                    arrayData.fuelSwapped(row, column) = udpData(4 + column * (arrayData.rpmPoints + 1) + row)
                                Next row
                            Next column
                        Case 1
                            'This routine is using the primary table
                            For column = 0 To arrayData.loadPoints
                                For row = 0 To arrayData.rpmPoints
                                    arrayData.ignitionSwapped(row, column) = udpData(4 + column * (arrayData.rpmPoints + 1) + row)
                                Next row
                            Next column
                        Case 2
                            'This routine is using the primary table
                            For column = 0 To arrayData.loadPoints
                                For row = 0 To arrayData.rpmPoints
                                    arrayData.desiredLambdaSwapped(row, column) = udpData(4 + column * (arrayData.rpmPoints + 1) + row)
                                Next row
                            Next column

                    End Select
                Else
                    returnValue = False
                End If
            Else
                ' When offline, no request is sent, but the loop still runs all three passes and
                ' the function returns False.
                returnValue = False
            End If

        Next arrayNum
        Return returnValue
    End Function

    ''' <summary>
    ''' Fetches the extra block with command &amp;HE, stores 652 bytes of it in
    ''' engineData.extraArray and immediately unpacks it with decodeExtraArray. If the ECU is
    ''' offline or the reply is not exactly 656 bytes, nothing is stored and False is returned.
    ''' </summary>
    Public Function ReadExtraArray() As Boolean
        Dim index As Integer
        Dim udpData() As Byte
        Dim udpDataGarbage(0) As Byte
        Dim udpTxData(4) As Byte
        Dim dataValid As Boolean

        dataValid = False

        '---------------------------------------------------------
        'Build data telegram to send "PE"
        udpTxData(0) = &H50 ' P
        udpTxData(1) = &H45 ' E
        udpTxData(2) = &HE ' Command
        udpTxData(3) = &H7C '|
        udpTxData(4) = &H0
        '-----------------------------------------------------

        If ecuOnline = True Then
            sendingUdpClient.Send(udpTxData, udpTxData.Length)
            ' frmDebug is only fed while that form is visible. The received block is shown before
            ' its length is checked, so malformed replies appear there too.
            If frmDebug.Visible = True Then
                frmDebug.displaySendBlock("Extra", udpTxData)
            End If

            Try
                'PE| & data
                udpData = receivingUdpClient.Receive(myIpEndPoint) 'Hangs here
                If frmDebug.Visible = True Then
                    frmDebug.displayReceiveBlock("Extra", udpData)
                End If

            Catch
                udpData = udpDataGarbage
            End Try

            If udpData.Length = 656 Then
                ' Reply bytes 4 to 655 become extraArray(0) to extraArray(651); the four leading
                ' bytes are dropped.
                For index = 0 To 651
                    engineData.extraArray(index) = udpData(index + 4)
                Next
                dataValid = True

                'Decode extra array
                decodeExtraArray()
            End If
        End If

        Return dataValid
    End Function

    ''' <summary>
    ''' Packs the marker colors of the fuel, ignition and desired lambda grids into
    ''' engineData.extraArray, followed by the info string at &amp;H1FB and the password at
    ''' &amp;H27B. decodeExtraArray reads the same layout back. Each color byte holds a 2x2 block of
    ''' cells at 2 bits per cell.
    ''' </summary>
    Public Sub encodeExtraArray()
        Dim rowEx As Integer
        Dim columnEx As Integer
        Dim index As Integer
        Dim value As Byte
        Dim rowHi As Integer
        Dim columnHi As Integer

        'encode fuel array background color = Fuel
        index = 0
        ' All three grids are walked with the fuel grid's bounds, so they must share its
        ' dimensions.
        rowHi = UBound(arrayData.fuel.backgroundColor, 1)
        columnHi = UBound(arrayData.fuel.backgroundColor, 2)

        ' One byte per block of two rows and two columns: bits 0-1 hold (row, col), bits 2-3
        ' (row+1, col), bits 4-5 (row, col+1) and bits 6-7 (row+1, col+1). Marker indices 0 to 3
        ' fit in 2 bits, so the multipliers 4, 16 and 64 move each index into its own pair.
        ' Example: indices 1, 0, 2, 3 give 1 + 0 + 32 + 192 = 225.
        For rowEx = 0 To rowHi Step 2
            For columnEx = 0 To columnHi Step 2
                value = encodeColorIndex(arrayData.fuel.backgroundColor(rowEx, columnEx), FUEL_TYPE)
                ' On an odd upper bound the last block has no partner row or column, and the bits
                ' for the missing cells stay 0.
                If rowEx + 1 <= rowHi Then
                    value += (encodeColorIndex(arrayData.fuel.backgroundColor(rowEx + 1, columnEx), FUEL_TYPE) * 4)
                End If
                If columnEx + 1 <= columnHi Then
                    value += (encodeColorIndex(arrayData.fuel.backgroundColor(rowEx, columnEx + 1), FUEL_TYPE) * 16)
                    If rowEx + 1 <= rowHi Then
                        value += (encodeColorIndex(arrayData.fuel.backgroundColor(rowEx + 1, columnEx + 1), FUEL_TYPE) * 64)
                    End If
                End If
                ' index runs on across all three grids without resetting. The ignition bytes
                ' therefore begin right after the last fuel byte, matching
                ' startOfIgnitionInExtraArray in decodeExtraArray.
                engineData.extraArray(index) = value
                index += 1
            Next
        Next

        'encode ignition array background color = Ignition
        value = encodeColorIndex(arrayData.ignition.backgroundColor(0, 0), IGNITION_TYPE)

        For rowEx = 0 To rowHi Step 2
            For columnEx = 0 To columnHi Step 2
                value = encodeColorIndex(arrayData.ignition.backgroundColor(rowEx, columnEx), IGNITION_TYPE)
                If rowEx + 1 <= rowHi Then
                    value += (encodeColorIndex(arrayData.ignition.backgroundColor(rowEx + 1, columnEx), IGNITION_TYPE) * 4)
                End If
                If columnEx + 1 <= columnHi Then
                    value += (encodeColorIndex(arrayData.ignition.backgroundColor(rowEx, columnEx + 1), IGNITION_TYPE) * 16)
                    If rowEx + 1 <= rowHi Then
                        value += (encodeColorIndex(arrayData.ignition.backgroundColor(rowEx + 1, columnEx + 1), IGNITION_TYPE) * 64)
                    End If
                End If
                engineData.extraArray(index) = value
                index += 1
            Next
        Next

        'encode desired lambda array background color = DesiredLambda
        For rowEx = 0 To rowHi Step 2
            For columnEx = 0 To columnHi Step 2
                value = encodeColorIndex(arrayData.desiredLambda.backgroundColor(rowEx, columnEx), LAMBDA_DESIRED_TYPE)
                If rowEx + 1 <= rowHi Then
                    value += (encodeColorIndex(arrayData.desiredLambda.backgroundColor(rowEx + 1, columnEx), LAMBDA_DESIRED_TYPE) * 4)
                End If
                If columnEx + 1 <= columnHi Then
                    value += (encodeColorIndex(arrayData.desiredLambda.backgroundColor(rowEx, columnEx + 1), LAMBDA_DESIRED_TYPE) * 16)
                    If rowEx + 1 <= rowHi Then
                        value += (encodeColorIndex(arrayData.desiredLambda.backgroundColor(rowEx + 1, columnEx + 1), LAMBDA_DESIRED_TYPE) * 64)
                    End If
                End If
                engineData.extraArray(index) = value
                index += 1
            Next
        Next

        ' &H1FB is 507. The 128 info-string bytes fill 507 to 634, and the password at &H27B (635)
        ' takes 635 to 650.
        index = &H1FB
        'encode user Info string
        arrayData.infoString = ConvertToDisplayableString(arrayData.infoString)

        ' Encoding.Unicode is UTF-16, two bytes per character. The loop below therefore needs a
        ' string of at least 64 characters to supply 128 bytes; any bytes beyond 128 are not
        ' stored.
        arrayData.infoStringArray = Encoding.Unicode.GetBytes(arrayData.infoString)

        For i = 0 To 127
            engineData.extraArray(index) = arrayData.infoStringArray(i)
            index += 1
        Next

        index = &H27B
        'encode password
        For i = 0 To 15
            ' Each password byte is XORed with the matching byte of myArray. decodeExtraArray
            ' applies the same XOR, which restores the original byte.
            engineData.extraArray(index) = arrayData.passwordArray(i) Xor myArray(i)
            index += 1
        Next

    End Sub

    ''' <summary>
    ''' Unpacks engineData.extraArray into the three grids' backgroundColor arrays and, only while
    ''' the ECU is online, into infoString and passwordArray. Like encodeExtraArray, it uses the
    ''' fuel grid's bounds for all three grids.
    ''' </summary>
    Public Sub decodeExtraArray()
        Dim rowEx As Integer
        Dim columnEx As Integer
        Dim index As Integer
        Dim rowHi As Integer
        Dim columnHi As Integer
        Dim startOfIgnitionInExtraArray As Integer
        Dim startAddress As Integer
        Dim dataStr As String
        'Decode extra array
        'Get high and low in array of arrays
        rowHi = UBound(arrayData.fuel.backgroundColor, 1)
        columnHi = UBound(arrayData.fuel.backgroundColor, 2)
        For columnEx = 0 To columnHi
            For rowEx = 0 To rowHi
                'use simple linear index -- easier to figure out and faster to execute than fancy polynomial
                index = (columnEx \ 2) + (rowEx \ 2) * (columnHi \ 2 + 1)
                ' The column is passed as decodeColorIndex's row argument and the row as its col
                ' argument. In that order, the bit pair picked for each cell matches the one
                ' encodeExtraArray wrote. Example with columnHi = 15: cell (row 5, column 6) reads
                ' byte 3 + 2*8 = 19, and with an even column and an odd row it takes bits 2-3.
                arrayData.fuel.backgroundColor(rowEx, columnEx) = decodeColorIndex(engineData.extraArray(index), columnEx, rowEx, FUEL_TYPE)
            Next
        Next

        ' This is the number of packed bytes per grid. With bounds of 15 in both dimensions it is
        ' 8 * 8 = 64, so ignition starts at 64 and desired lambda at 128.
        startOfIgnitionInExtraArray = (columnHi \ 2 + 1) * (rowHi \ 2 + 1)
        startAddress = startOfIgnitionInExtraArray
        For columnEx = 0 To columnHi
            For rowEx = 0 To rowHi
                'use simple linear index -- easier to figure out and faster to execute than fancy polynomial
                index = startAddress + (columnEx \ 2) + (rowEx \ 2) * (columnHi \ 2 + 1)
                arrayData.ignition.backgroundColor(rowEx, columnEx) = decodeColorIndex(engineData.extraArray(index), columnEx, rowEx, IGNITION_TYPE)
            Next
        Next

        startAddress = startOfIgnitionInExtraArray * 2

        For columnEx = 0 To columnHi
            For rowEx = 0 To rowHi
                'use simple linear index -- easier to figure out and faster to execute than fancy polynomial
                index = startAddress + (columnEx \ 2) + (rowEx \ 2) * (columnHi \ 2 + 1)
                arrayData.desiredLambda.backgroundColor(rowEx, columnEx) = decodeColorIndex(engineData.extraArray(index), columnEx, rowEx, LAMBDA_DESIRED_TYPE)
            Next
        Next

        startAddress = &H1FB
        ' When offline, the info string and password are left as they were; only the colors are
        ' refreshed.
        If ecuOnline = True Then
            'decode user Info string
            For index = 0 To 127
                arrayData.infoStringArray(index) = engineData.extraArray(index + startAddress)
            Next
            ' A first byte of &HFF is treated as an unwritten area and replaced with 64 spaces
            ' instead of being decoded.
            If arrayData.infoStringArray(0) = &HFF Then
                dataStr = New String(" "c, 64)
            Else
                dataStr = Encoding.Unicode.GetString(arrayData.infoStringArray)
            End If
            arrayData.infoString = ConvertToDisplayableString(dataStr)

            startAddress = &H27B
            'decode password
            For index = 0 To 15
                arrayData.passwordArray(index) = engineData.extraArray(index + startAddress) Xor myArray(index)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Maps a color to its 2-bit marker index by comparing it with the four marker colors of the
    ''' given grid type. If no color matches, or the type is unknown, 0 is returned. If several
    ''' markers equal the color, the highest matching index wins, because the loop does not stop
    ''' early.
    ''' </summary>
    Public Function encodeColorIndex(ByVal value As System.Drawing.Color, ByVal arrayIndex As Integer) As Byte
        Dim temp As Byte
        Dim index As Integer

        temp = 0
        Select Case arrayIndex

            Case FUEL_TYPE
                For index = 0 To 3
                    If value = FuelArrayMarkerColor(index) Then temp = index
                Next
            Case IGNITION_TYPE
                For index = 0 To 3
                    If value = IgnitionArrayMarkerColor(index) Then temp = index
                Next
            Case LAMBDA_DESIRED_TYPE
                For index = 0 To 3
                    If value = DesiredLambdaArrayMarkerColor(index) Then temp = index
                Next
            Case Else
                Debug.Print("encodeColorIndex Error")
        End Select

        Return temp
    End Function

    ''' <summary>
    ''' Extracts one 2-bit field from a packed byte and returns the marker color it indexes. The
    ''' field is chosen by the parity of row and col; callers in this module pass the column number
    ''' as row and the row number as col.
    ''' </summary>
    Public Function decodeColorIndex(ByVal value As Byte, ByVal row As Integer, ByVal col As Integer, ByVal arrayIndex As Integer) As System.Drawing.Color
        Dim temp As Byte
        Dim rowOdd As Byte
        Dim colOdd As Byte
        Dim color As System.Drawing.Color

        ' Parity is found by integer division: for 7, 7 - 3*2 = 1; for 6, it is 0. For
        ' non-negative inputs, exactly one of the four tests below matches.
        rowOdd = row - (row \ 2) * 2
        colOdd = col - (col \ 2) * 2

        If rowOdd = 0 And colOdd = 0 Then
            temp = value And &H3
        End If

        If rowOdd = 0 And colOdd = 1 Then
            ' Masking and then dividing by 4, 16 or 64 moves the pair down to 0-3. The masked
            ' value is an exact multiple, so the conversion back to Byte loses nothing. For
            ' example, with value 225: (225 And &HC0) / 64 = 3.
            temp = (value And &HC) / 4
        End If

        If rowOdd = 1 And colOdd = 0 Then
            temp = (value And &H30) / 16
        End If

        If rowOdd = 1 And colOdd = 1 Then
            temp = (value And &HC0) / 64
        End If

        'Index to value Fuel, Timing, DesiredLambda
        Select Case arrayIndex

            Case FUEL_TYPE
                color = FuelArrayMarkerColor(temp)
            Case IGNITION_TYPE
                color = IgnitionArrayMarkerColor(temp)
            Case LAMBDA_DESIRED_TYPE
                color = DesiredLambdaArrayMarkerColor(temp)
            ' For an unknown type, color keeps its default Color value, and that value is
            ' returned.
            Case Else
                Debug.Print("DecodeColorIndex error ")
        End Select

        Return color

    End Function

    ''' <summary>
    ''' Reads the ignition grid with command 5. Each cell keeps the raw ECU byte in ignition.raw and
    ''' the angle produced by EcuUnitsToIgnitionAngle in ignition.cal. Returns False and leaves both
    ''' arrays untouched when offline or when the reply is not exactly 654 bytes.
    ''' </summary>
    Public Function ReadIgnitionArray() As Boolean
        Dim column As Integer
        Dim row As Integer
        Dim udpData() As Byte
        Dim udpDataGarbage(0) As Byte
        Dim udpTxData(4) As Byte
        Dim dataValid As Boolean

        dataValid = False

        '---------------------------------------------------------
        'Build data telegram to send "PE"
        'SISComm = 5

        udpTxData(0) = &H50 ' P
        udpTxData(1) = &H45 ' E
        udpTxData(2) = &H5 ' Command
        udpTxData(3) = &H7C '|
        udpTxData(4) = &H0
        '-----------------------------------------------------

        If ecuOnline = True Then
            sendingUdpClient.Send(udpTxData, udpTxData.Length)

            Try
                'PE| & data
                udpData = receivingUdpClient.Receive(myIpEndPoint) 'Hangs here

            Catch
                udpData = udpDataGarbage
            End Try

            If udpData.Length = 654 Then
                For column = 0 To arrayData.loadPoints
                    For row = 0 To arrayData.rpmPoints
                        arrayData.ignition.raw(row, column) = udpData(4 + column * (arrayData.rpmPoints + 1) + row)
                        arrayData.ignition.cal(row, column) = EcuUnitsToIgnitionAngle(arrayData.ignition.raw(row, column))
                    Next row
                Next column
                dataValid = True
            End If

        End If

        Return dataValid

    End Function

    ''' <summary>
    ''' Waits for one hello datagram. Returns 0 when it is missing or not 16 bytes, 1 or 2 for the
    ''' two recognised tags in bytes 4-5, and 3 for any other 16-byte message. In every case it also
    ''' sets destIpAddress, destMacAddress, myMacAddress and hardwareId.
    ''' </summary>
    Public Function DecodeHello() As Byte
        Dim udpData() As Byte
        Dim udpDataGarbage(0) As Byte
        Dim retStatus As Byte

        retStatus = 0
        'Connected
        '1.) 7y3
        'Server Port= 0xa6 0xcd
        'Hardware ID= 0x10

        'Following string gets appended when connected with PC-ECU-Editor: 
        'Server User Connected= 0xa0 0x0 0x0 0x6c 0xf1 0xc6 0x12 0x40

        '2.) PE1
        'Unconnected
        'Ignore the MAC address becase it reqresents the PC MAC
        'SocketIPAddres= 0xc0 0xa8 0x1 0x2e
        'Server Port= 0xa6 0xcd
        'Hardware ID= 0x10

        Try
            ' Nothing is sent first; this only listens on receivingUdpClient.
            udpData = receivingUdpClient.Receive(myIpEndPoint)
            If frmDebug.Visible = True Then
                frmDebug.displayReceiveBlock("Hello", udpData)
            End If
        Catch
            ' A failed receive becomes a one-byte array, which the length test turns into status
            ' 0.
            udpDataGarbage(0) = 0
            udpData = udpDataGarbage
        End Try

        'Verify the HELLO message is 16 bytes
        If udpData.Length = 16 Then
            'Convert the IP address to String
            If udpData(4) = &H45 And udpData(5) = &H31 Then
                retStatus = 1
            ElseIf udpData(4) = &H42 And udpData(5) = &H31 Then
                retStatus = 2
            Else
                retStatus = 3
            End If

            ' Bytes 6-9 give the IP address as dotted decimal. Bytes 10-15 are written twice: as
            ' dotted decimal into destMacAddress and, through hex1, dash-separated into
            ' myMacAddress.
            If retStatus = 1 Or retStatus = 2 Then
                destIpAddress = CStr(udpData(6)) & "." & CStr(udpData(7)) & "." & CStr(udpData(8)) & "." & CStr(udpData(9))

                destMacAddress = CStr(udpData(10)) & "." & CStr(udpData(11)) & "." & CStr(udpData(12)) & "." & CStr(udpData(13)) & "." & CStr(udpData(14)) & "." & CStr(udpData(15))

                myMacAddress = hex1(udpData(10)) & "-" & hex1(udpData(11)) & "-" & hex1(udpData(12)) & "-" & hex1(udpData(13)) & "-" & hex1(udpData(14)) & "-" & hex1(udpData(15))
            Else
                ' Status 3 and a wrong length both reset the addresses to all-zero strings, with
                ' myMacAddress copied from destMacAddress.
                destIpAddress = "0.0.0.0"
                destMacAddress = "00.00.00.00.00.00"
                Debug.Print("Invalid Status")
                myMacAddress = destMacAddress
            End If
        Else
            destIpAddress = "0.0.0.0"
            destMacAddress = "00.00.00.00.00.00"
            Debug.Print("Invalid Length")
            myMacAddress = destMacAddress
        End If

        ' Only status 1 takes hardwareId from byte 3; every other result, status 2 included,
        ' stores 255.
        If retStatus = 1 Then
            hardwareId = udpData(3)
        Else
            hardwareId = 255
        End If

        Return retStatus
    End Function

    ''' <summary>
    ''' Asks the ECU (command &amp;H76) for its own IPv4 address and the PC's. When the first two
    ''' octets differ, it shows a critical message and sets ecuOnline to False, which makes the read
    ''' and write routines in this module skip all traffic. A reply that is not exactly 12 bytes
    ''' leaves ecuOnline unchanged.
    ''' </summary>
    Public Sub verifyIpConnection()
        Dim udpData() As Byte
        Dim hardwareEthIPaddress As String
        Dim pcEthIPaddress As String
        Dim errorMsgString As String

        'Ping the hardware to get the ethernet IP addrees
        '-extended command 'v; PCCS_v2.0
        'Return = |SN {4}{5} {8}{9} (2,3 deleted starting with v2.1)
        'Where = hardware Static ethernet IP address {4,5,8,9} 4.5.8.9

        Dim udpTxData(4) As Byte '4
        udpTxData(0) = &H50 'P
        udpTxData(1) = &H45 'E
        udpTxData(2) = &H76 '3 Command = 'v
        udpTxData(3) = &H7B '{      Version
        udpTxData(4) = &H0

        clearInputBuffer()

        udpData = SendUdpData(udpTxData, -1)

        If udpData.Length = 12 Then

            'Compare the first 2 bytes of the received IP address to the hardware IP address
            If udpData(4) = udpData(8) And udpData(5) = udpData(9) Then
                'Stay on page
            Else

                'Tell user he has to change his PC eth IP Address then re-power the PC-ECU-editor
                hardwareEthIPaddress = udpData(4) & "." & udpData(5) & "." & udpData(6) & "." & udpData(7)
                pcEthIPaddress = udpData(8) & "." & udpData(9) & "." & udpData(10) & "." & udpData(11)

                errorMsgString = "Ethernet connection error! " & vbCrLf
                errorMsgString = errorMsgString & "ECU found at IP Address " & hardwareEthIPaddress & vbCrLf
                errorMsgString = errorMsgString & "but" & vbCrLf
                errorMsgString = errorMsgString & "PC-IP Address " & pcEthIPaddress & vbCrLf
                errorMsgString = errorMsgString & "The first two numbers of the IP address and the PC-IP address must agree."
                errorMsgString = errorMsgString & vbCrLf & vbCrLf
                errorMsgString = errorMsgString & "If your connection is direct (PC <-> ECU) try a fixed IP address of 169.254.112.100" & vbCrLf & vbCrLf
                errorMsgString = errorMsgString & "If your connection is networked (PC <-> Router <-> ECU) do not used a fixed IP address" & vbCrLf & vbCrLf

                'Popup a restart dialog message box
                frmMain.myMsgBox(errorMsgString, myMsgBoxType.Critical)

                ecuOnline = False

            End If
        Else
            'Incorrect data telegram received; stay on page
        End If

    End Sub

    Private Function checkIp(ByVal str1 As Object, ByVal str2 As Object) As Boolean
        Dim returnValue As Boolean
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim i4 As Integer
        Dim a1 As String
        Dim a2 As String

        returnValue = True

        If str1 = "" Or str2 = "" Then
            returnValue = False
        Else

            i1 = InStr(CStr(str1), ".")
            i2 = InStr(CStr(str2), ".")

            If i1 = 0 Or i2 = 0 Then
                returnValue = False
            Else

                ' The first field is taken up to and including its dot, converted through CByte,
                ' then held as a String for the comparison.
                a1 = CByte(Mid(CStr(str1), 1, i1))
                a2 = CByte(Mid(CStr(str2), 1, i2))
                If a1 <> a2 Then
                    returnValue = False
                Else
                    ' The second field lies between the first and second dots, so each input needs
                    ' at least two dots to supply this substring.
                    i3 = InStr(i1 + 1, CStr(str1), ".")
                    i4 = InStr(i2 + 1, CStr(str2), ".")
                    a1 = CByte(Mid(CStr(str1), i1 + 1, i3 - i1 - 1))
                    a2 = CByte(Mid(CStr(str2), i2 + 1, i4 - i2 - 1))
                    If a1 <> a2 Then
                        returnValue = False
                    End If
                End If
            End If
        End If

        Return returnValue
    End Function

End Module
