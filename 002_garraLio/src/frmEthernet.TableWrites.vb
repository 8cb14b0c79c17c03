' Builds and sends UDP write packets that copy edited table regions (fuel, ignition, desired
' lambda and an extra byte array) and firmware blocks to the ECU, then judges each reply. Every
' packet starts with &H50 &H45, a one-byte data code, a separator byte and a big-endian 16-bit
' length, followed by the payload. Each writer passes its packet to SendUdpData, which sends it
' and waits for one reply datagram, and then to CheckForOK. The table writers send nothing and
' report success when ecuOnline is False.
Option Strict Off
Option Explicit On
Imports System
Imports System.Net
Imports System.Net.Sockets
Partial Module frmEthernet

    ''' <summary>
    ''' Sends the fuel cells in rows minRow..maxRow and columns minCol..maxCol under data code
    ''' &amp;H14. The length counts the four bound bytes plus one byte per cell. For example, rows
    ''' 0..1 and columns 0..2 give 6 cells and length 10, so the packet is 16 bytes: a 6-byte header
    ''' plus 10.
    ''' </summary>
    Public Function WriteFuelArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim offSet As Integer
        Dim length As UShort
        Dim receiveBuffer() As Byte

        If (ecuOnline = True) Then
            ' Set before sending, so the change is marked even if the ECU gives no
            ' acknowledgement.
            dataChangedFlag = True
            length = CType(((maxRow - minRow) + 1) * ((maxCol - minCol) + 1) + 4, UInt16)
            Dim sendBuffer(CInt(length + 5)) As Byte
            WriteFuelArray = False
            'sequence + length
            sendBuffer(0) = &H50
            sendBuffer(1) = &H45
            sendBuffer(2) = &H14                    ' data code
            sendBuffer(3) = &H7C                    ' |
            sendBuffer(4) = frmGlobal.HighByteUI(length)    ' high byte of the data length
            sendBuffer(5) = frmGlobal.LowByteUI(length)     ' low byte of the length
            'start building the write command
            sendBuffer(6) = minRow
            sendBuffer(7) = maxRow
            sendBuffer(8) = minCol
            sendBuffer(9) = maxCol
            offSet = 10
            ' Cells go row by row with columns as the inner loop, while raw is indexed column
            ' first as (j, i).
            For i = minRow To maxRow
                For j = minCol To maxCol
                    sendBuffer(offSet) = CType(frmGlobal.arrayData.fuel.raw(j, i), Byte)
                    offSet = offSet + 1
                Next j
            Next i
            receiveBuffer = SendUdpData(sendBuffer)
            WriteFuelArray = CheckForOK(receiveBuffer)
        Else
            ' When offline, nothing is sent and the write reports success.
            WriteFuelArray = True
        End If

    End Function

    ''' <summary>
    ''' Same layout as WriteFuelArray, sending the desired lambda table under data code &amp;H16.
    ''' </summary>
    Public Function WriteDesiredLambdaArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean

        Dim i, j As Integer
        Dim offSet As Integer
        Dim length As UShort
        Dim receiveBuffer() As Byte

        If (ecuOnline = True) Then
            dataChangedFlag = True
            length = CType(((maxRow - minRow) + 1) * ((maxCol - minCol) + 1) + 4, UInt16)
            Dim sendBuffer(CInt(length + 5)) As Byte
            WriteDesiredLambdaArray = False
            'sequence + length
            sendBuffer(0) = &H50
            sendBuffer(1) = &H45
            sendBuffer(2) = &H16                    ' data code
            sendBuffer(3) = &H7C                    ' |
            sendBuffer(4) = frmGlobal.HighByteUI(length)    ' high byte of the data length
            sendBuffer(5) = frmGlobal.LowByteUI(length)     ' low byte of the length
            'start building the write command
            sendBuffer(6) = CType(minRow, Byte)
            sendBuffer(7) = CType(maxRow, Byte)
            sendBuffer(8) = CType(minCol, Byte)
            sendBuffer(9) = CType(maxCol, Byte)
            offSet = 10
            For i = minRow To maxRow
                For j = minCol To maxCol
                    sendBuffer(offSet) = CType(frmGlobal.arrayData.desiredLambda.raw(j, i), Byte)
                    offSet = offSet + 1
                Next j
            Next i
            receiveBuffer = SendUdpData(sendBuffer)
            WriteDesiredLambdaArray = CheckForOK(receiveBuffer)
        Else
            WriteDesiredLambdaArray = True
        End If

    End Function

    ''' <summary>
    ''' Sends extraArray entries minIndex..maxindex under data code &amp;H17. Unlike the tables, the
    ''' bounds are 16-bit values sent high byte first, and the length is the entry count plus 4. For
    ''' example, indices 10..19 give length 14.
    ''' </summary>
    Public Function WriteExtraArray(ByVal minIndex As Integer, ByVal maxindex As Integer) As Boolean

        Dim i As Integer
        Dim offset As Integer
        Dim length As UShort
        Dim sendBuffer() As Byte
        Dim receiveBuffer() As Byte

        ' Runs before the online check, so it runs even when nothing is sent. The loop below then
        ' reads frmGlobal.engineData.extraArray.
        encodeExtraArray()

        If (ecuOnline = True) Then
            dataChangedFlag = True
            length = CType(maxindex - minIndex + 1 + 4, UInt16)
            ReDim sendBuffer(length + 6)
            WriteExtraArray = False
            'sequence + length
            sendBuffer(0) = &H50
            sendBuffer(1) = &H45
            sendBuffer(2) = &H17                    ' data code
            sendBuffer(3) = &H7C                    ' |
            sendBuffer(4) = frmGlobal.HighByteUI(length)    ' high byte of the data length
            sendBuffer(5) = frmGlobal.LowByteUI(length)     ' low byte of the length
            'start building the write command
            sendBuffer(6) = frmGlobal.HighByteUI(CType(minIndex, UShort))
            sendBuffer(7) = frmGlobal.LowByteUI(CType(minIndex, UShort))
            sendBuffer(8) = frmGlobal.HighByteUI(CType(maxindex, UShort))
            sendBuffer(9) = frmGlobal.LowByteUI(CType(maxindex, UShort))
            offset = 10
            For i = minIndex To maxindex
                sendBuffer(offset) = frmGlobal.engineData.extraArray(i)
                offset += 1
            Next
            receiveBuffer = SendUdpData(sendBuffer)
            WriteExtraArray = CheckForOK(receiveBuffer)
        Else
            WriteExtraArray = True
        End If

    End Function

    ''' <summary>
    ''' Sends count bytes of firmware from data(offset) as one block; an empty block (count 0)
    ''' ends the transfer. Each block is answered with the OK reply.
    ''' </summary>
    Public Function SendFirmwareBlock(ByRef data() As Byte, ByVal offset As Integer, ByVal count As Integer) As Boolean

        ' The packet is the 6-byte header followed by count data bytes. Its separator is &H7B,
        ' where the table writes use &H7C.
        Dim sendBuffer(count + 5) As Byte
        Dim receiveBuffer() As Byte

        sendBuffer(0) = &H50
        sendBuffer(1) = &H45
        sendBuffer(2) = &H46                    ' "F" firmware block
        sendBuffer(3) = &H7B                    ' {
        sendBuffer(4) = frmGlobal.HighByteUI(CType(count, UShort))
        sendBuffer(5) = frmGlobal.LowByteUI(CType(count, UShort))
        ' Skipped for the empty terminating block. Otherwise data must hold offset + count bytes,
        ' or Array.Copy throws.
        If count > 0 Then Array.Copy(data, offset, sendBuffer, 6, count)
        ' There is no ecuOnline test here. SendUdpData sends only when ecuOnline or
        ' overRideEcuOnlineFlag is set; otherwise its 1-byte fallback makes this return False.
        receiveBuffer = SendUdpData(sendBuffer)
        SendFirmwareBlock = CheckForOK(receiveBuffer)

    End Function

    ''' <summary>
    ''' Same layout as WriteFuelArray for the ignition table, under data code &amp;H15.
    ''' </summary>
    Public Function WriteIgnitionArray(ByVal minRow As Integer, ByVal maxRow As Integer, ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim offSet As Integer
        Dim length As UShort
        Dim receiveBuffer() As Byte

        If (ecuOnline = True) Then
            dataChangedFlag = True
            length = CType(((maxRow - minRow) + 1) * ((maxCol - minCol) + 1) + 4, UInt16)
            Dim sendBuffer(CInt(length + 5)) As Byte
            WriteIgnitionArray = False
            'sequence + length
            sendBuffer(0) = &H50
            sendBuffer(1) = &H45
            sendBuffer(2) = &H15                    ' data code
            sendBuffer(3) = &H7C                    ' |
            sendBuffer(4) = frmGlobal.HighByteUI(length)    ' high byte of the data length
            sendBuffer(5) = frmGlobal.LowByteUI(length)     ' low byte of the length
            'start building the write command
            sendBuffer(6) = minRow
            sendBuffer(7) = maxRow
            sendBuffer(8) = minCol
            sendBuffer(9) = maxCol
            offSet = 10
            For i = minRow To maxRow
                For j = minCol To maxCol
                    sendBuffer(offSet) = CType(frmGlobal.arrayData.ignition.raw(j, i), Byte)
                    offSet = offSet + 1
                Next j
            Next i
            receiveBuffer = SendUdpData(sendBuffer)
            WriteIgnitionArray = CheckForOK(receiveBuffer)
        Else
            WriteIgnitionArray = True
        End If

    End Function

    ''' <summary>
    ''' Accepts only a 6-byte reply whose bytes 4 and 5 are both 90. The 1-byte buffer that
    ''' SendUdpData returns on timeout or when offline therefore fails this check.
    ''' </summary>
    Public Function CheckForOK(ByRef buffer() As Byte) As Boolean

        CheckForOK = False 'assume bad return
        If buffer.Length = 6 Then
            If buffer(4) = 90 And buffer(5) = 90 Then
                CheckForOK = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Sends the packet on sendingUdpClient and blocks on receivingUdpClient for one datagram. A
    ''' waitTimeout of -1 means ethernetTimeOutValue is used; any other value applies to this call
    ''' only.
    ''' </summary>
    Public Function SendUdpData(ByRef sendBuffer() As Byte, Optional ByVal waitTimeout As Integer = -1) As Byte()

        ' Dim with upper bound 0 gives one element, so the fallback has Length 1 and never passes
        ' CheckForOK.
        Dim dummyBuffer(0) As Byte

        If waitTimeout = -1 Then waitTimeout = ethernetTimeOutValue
        If (ecuOnline = True) Or (overRideEcuOnlineFlag = True) Then
            'sends block of data then gets response
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            If frmDebug.Visible = True Then frmDebug.displaySendBlock("SendUdpData", sendBuffer)
            receivingUdpClient.Client.ReceiveTimeout = waitTimeout
            Try
                ' Receive stores the sender's address in myIpEndPoint. A timeout or socket error
                ' goes to the Catch.
                SendUdpData = receivingUdpClient.Receive(myIpEndPoint)
                If frmDebug.Visible = True Then frmDebug.displayReceiveBlock("SendUpdData", SendUdpData)
            Catch
                SendUdpData = dummyBuffer
            End Try
            ' Restores the shared default timeout, so a custom waitTimeout does not carry over to
            ' later receives.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Else
            ' When offline with no override, nothing is sent and the fallback buffer is returned.
            SendUdpData = dummyBuffer
        End If

    End Function

End Module
