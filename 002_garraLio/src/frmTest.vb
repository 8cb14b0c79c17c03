' Builds a test-bench window with grids of buttons for injector, coil, digital output, digital
' input, analog and other ECU channels, plus a log text box, Start/Stop/Reset buttons and a column
' of unit-test buttons, and lays them out again on each resize once loading is done. Clicking an
' injector button runs FireInjector, which syncs the peak-and-hold setting with the ECU, fires
' that one injector and pulls 16 diagnostic blocks; fixArray then turns the raw trigger bytes into
' the injectorCurrent sample array. That array is either written to a numbered profile file or
' checked point by point against a min/max reference file, and updateSatus colours the button and
' logs the result. The unit-test buttons go through runTest, which finds the ECU via frmEthernet
' or sends a UDP digital-output request. setupFlag keeps the click and resize handlers idle until
' setupWindow has built every control.
#Region " Imports "

Imports System
Imports System.Math
Imports System.IO
Imports System.Diagnostics
Imports System.Drawing.Font
Imports System.Drawing.Drawing2D
Imports System.ComponentModel


#End Region

Public Class frmTest

#Region " Const "

    ''' <summary>
    ''' Test-type codes for updateSatus. testButtonClick also matches the Start, Stop and Reset tags
    ''' 0, 1 and 2 against the first three of them.
    ''' </summary>
    Const TEST_INJECTOR As Integer = 0
    Const TEST_COIL As Integer = 1
    Const TEST_DIGITAL_OUTPUT As Integer = 2
    Const TEST_DIGITAL_INPUTS As Integer = 3
    Const TEST_ANALOG As Integer = 4
    Const TEST_OTHER As Integer = 5

    ''' <summary>
    ''' Result codes that updateSatus maps to a log word and to one of the COLOR_ button colours
    ''' below.
    ''' </summary>
    Const STATUS_PASS As Integer = 0
    Const STATUS_FAIL As Integer = 1
    Const STATUS_NO_DATA As Integer = 2

    ''' <summary>
    ''' A button shows COLOR_PASS, COLOR_FAIL or COLOR_NO_DATA after a test. ResetTest puts every
    ''' channel button back to COLOR_RESET.
    ''' </summary>
    Private COLOR_PASS = System.Drawing.Color.Lime
    Private COLOR_FAIL = System.Drawing.Color.Red
    Private COLOR_NO_DATA = System.Drawing.Color.Fuchsia
    Private COLOR_RESET = System.Drawing.Color.Aquamarine

    ''' <summary>
    ''' Index and Tag of each myButton entry. runTest's Case values 0 to 4 follow this same order.
    ''' </summary>
    Const BUTTON_FIND_ECU = 0
    Const BUTTON_INJECTOR = 1
    Const BUTTON_PEAK_AND_HOLD = 2
    Const BUTTON_COIL As Integer = 3
    Const BUTTON_DIGITAL_OUTPUT = 4

    ''' <summary>
    ''' Command code placed in byte 6 of the UDP request that DigitalOutputTest builds.
    ''' </summary>
    Const UUT_TEST_DIGITAL_OUTPUT As Integer = 101


#End Region

#Region " iVAR "
    ''' <summary>
    ''' Suffix for profile file names. It is zeroed in setupWindow and incremented after each file
    ''' that createInjectorCurrentProfile writes.
    ''' </summary>
    Dim myIndex As Byte
    ''' <summary>
    ''' True until frmTest_Load has built the controls, so Resize and the click handlers that fire
    ''' during setup do nothing.
    ''' </summary>
    Private setupFlag As Boolean = True

    Dim myButton(10) As Button
    Dim infoBox As TextBox

#End Region

    ''' <summary>
    ''' Current samples for the injector just fired. The array is resized by InjectorTest (2001
    ''' entries) and by fixArray (751 entries, trimmed at the end marker), so code must use UBound
    ''' and never assume 1000.
    ''' </summary>
    Dim injectorCurrent(1000) As UInt16
    Dim injectorCurrentCal(1000) As UInt16
    ''' <summary>
    ''' Results of FindMaxMin, kept as fields so callers read them after the call.
    ''' </summary>
    Dim myMax As UInt16
    Dim myMin As UInt16
    ''' <summary>
    ''' Prefixes for injector profile and reference file names. Paths are relative, so they resolve
    ''' against the process's current directory.
    ''' </summary>
    Private INJECTOR_P_H_FILE_NAME As String = "inj_p_h"
    Private INJECTOR_FILE_NAME As String = "inj"

    ''' <summary>
    ''' Injector buttons 0 to 7 fire injectors #1 to #8 normally, and buttons 8 to 15 fire the same
    ''' injectors in peak-and-hold mode.
    ''' </summary>
    Dim injectorFrame As MyFrameBox
    Dim injectorButton(15) As Button

    Dim coilFrame As MyFrameBox
    Dim coilButton(7) As Button

    Dim digitalOutputFrame As MyFrameBox
    Dim digitalOutputButton(19) As Button
    Dim digitalInputFrame As MyFrameBox
    Dim digitalInputButton(6) As Button

    Dim analogFrame As MyFrameBox
    Dim analogButton(11) As Button

    Dim otherFrame As MyFrameBox
    Dim otherButton(11) As Button

    ''' <summary>
    ''' Start, Stop and Reset buttons, with tags 0, 1 and 2.
    ''' </summary>
    Dim testButton(2) As Button

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' DoEvents lets pending Resize and layout events run while setupFlag is still True, so they
    ''' skip moveWindow. The flag is cleared only after that.
    ''' </summary>
    Private Sub frmTest_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Location = New Point(10, 10)
        Me.Size = New Point(1100, 550)
        setupWindow()
        Application.DoEvents()
        setupFlag = False
        Me.Text = "Test"
    End Sub

    ''' <summary>
    ''' Creates every control once and then calls moveWindow for positions. Each Size is
    ''' (leftOffset, topOffset), so channel buttons are 50x35 and the other, test and unit buttons
    ''' are 100x35. moveWindow reads these widths back.
    ''' </summary>
    Private Sub setupWindow()
        Dim i As Integer
        Dim leftOffset As Integer
        Dim topOffset As Integer

        topOffset = 35
        leftOffset = 50

        injectorFrame = New MyFrameBox()
        Me.Controls.Add(injectorFrame)
        injectorFrame.Text = "Injector "
        For i = 0 To UBound(injectorButton)
            injectorButton(i) = New Button
            With injectorButton(i)
                injectorFrame.Controls.Add(injectorButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
                ' Tags 8 to 15 carry the "P-H" label. injectorButtonClick subtracts 8 from them to
                ' get the injector index.
                If i < 8 Then
                    .Text = "#" & (i + 1)
                Else
                    .Text = "P-H"
                End If
            End With
            AddHandler injectorButton(i).Click, AddressOf injectorButtonClick
        Next

        ' The coil, output, input, analog and other buttons get no Click handler in this file.
        ' Only their colours are set, by ResetTest.
        coilFrame = New MyFrameBox()
        Me.Controls.Add(coilFrame)
        coilFrame.Text = "Coil "
        For i = 0 To UBound(coilButton)
            coilButton(i) = New Button
            With coilButton(i)
                coilFrame.Controls.Add(coilButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
                If i < 4 Then
                    .Text = "#" & (i + 1)
                Else
                    .Text = "OC"
                End If
            End With
        Next

        digitalOutputFrame = New MyFrameBox()
        Me.Controls.Add(digitalOutputFrame)
        digitalOutputFrame.Text = "DO "
        For i = 0 To UBound(digitalOutputButton)
            digitalOutputButton(i) = New Button
            With digitalOutputButton(i)
                digitalOutputFrame.Controls.Add(digitalOutputButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
                If i < 10 Then
                    .Text = "#" & (i + 1)
                Else
                    .Text = "OC"
                End If
            End With
        Next

        digitalInputFrame = New MyFrameBox()
        Me.Controls.Add(digitalInputFrame)
        digitalInputFrame.Text = "DI "
        For i = 0 To UBound(digitalInputButton)
            digitalInputButton(i) = New Button
            With digitalInputButton(i)
                digitalInputFrame.Controls.Add(digitalInputButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
                .Text = "#" & (i + 1)
            End With
        Next

        analogFrame = New MyFrameBox()
        Me.Controls.Add(analogFrame)
        analogFrame.Text = "Analog "
        For i = 0 To UBound(analogButton)
            analogButton(i) = New Button
            With analogButton(i)
                analogFrame.Controls.Add(analogButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
                .Text = "#" & (i + 1)
            End With
        Next
        analogButton(8).Text = "MAP"
        analogButton(9).Text = "TPS"
        analogButton(10).Text = "Water"
        analogButton(11).Text = "Air"

        ' From here on, buttons are 100 wide. moveWindow sizes the Other frame and spaces the
        ' bottom row from these widths.
        leftOffset = 100

        otherFrame = New MyFrameBox()
        Me.Controls.Add(otherFrame)
        otherFrame.Text = "Other "
        ' Only otherButton 0 to 8 get captions below, so entries 9 to 11 stay blank.
        For i = 0 To UBound(otherButton)
            otherButton(i) = New Button
            With otherButton(i)
                otherFrame.Controls.Add(otherButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
            End With
        Next
        otherButton(0).Text = "Hall"
        otherButton(1).Text = "Two Wire"
        otherButton(2).Text = "Stepper"
        otherButton(3).Text = "Tach"
        otherButton(4).Text = "Can Bus"
        otherButton(5).Text = "Enable"
        otherButton(6).Text = "Watch Dog"
        otherButton(7).Text = "5 Volt Bus"
        otherButton(8).Text = "Reverse Polarity"

        infoBox = New TextBox
        infoBox.Multiline = True
        Me.Controls.Add(infoBox)
        infoBox.Text = ""
        infoBox.ScrollBars = ScrollBars.Both

        For i = 0 To UBound(testButton)
            testButton(i) = New Button
            With testButton(i)
                Me.Controls.Add(testButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
            End With
            AddHandler testButton(i).Click, AddressOf testButtonClick
        Next
        testButton(0).Text = "Start"
        testButton(1).Text = "Stop"
        testButton(2).Text = "Reset"

        ' myButton tags are the BUTTON_ numbers that runTest takes.
        For i = 0 To BUTTON_DIGITAL_OUTPUT
            myButton(i) = New Button
            With myButton(i)
                Me.Controls.Add(myButton(i))
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Tag = i
                .Size = New Point(leftOffset, topOffset)
            End With
            AddHandler myButton(i).Click, AddressOf myButton_Click
        Next
        myButton(BUTTON_FIND_ECU).Text = "Find ECU"
        myButton(BUTTON_INJECTOR).Text = "Injector"
        myButton(BUTTON_PEAK_AND_HOLD).Text = "Peak And Hold"
        myButton(BUTTON_COIL).Text = "Coil"
        myButton(BUTTON_DIGITAL_OUTPUT).Text = "Digital Output"

        moveWindow()

        ' Profile numbering starts again at 0 for each new window.
        myIndex = 0

        ' Paints every channel button with COLOR_RESET and clears infoBox, so the window opens in
        ' a neutral state.
        ResetTest()

    End Sub

    ''' <summary>
    ''' Positions everything from the current button widths and client size. It is called once from
    ''' setupWindow and then on each Resize after setup. Two-column frames are 20+10+2*width wide:
    ''' with width 50 that gives 130, and the second column sits at x = 20+50 = 70. Rows are 40
    ''' apart starting at y = 20, so eight rows end at y = 300 inside a frame 345 high.
    ''' </summary>
    Private Sub moveWindow()
        Dim tmpY As Integer
        Dim i As Integer
        Dim leftOffset As Integer
        Dim buttonWidth As Integer

        buttonWidth = injectorButton(0).Width

        leftOffset = 20 + 10 + buttonWidth * 2

        'Injector Buttons
        injectorFrame.Location = New Point(10, 10)
        injectorFrame.Size = New Point(leftOffset, 345)
        For i = 0 To UBound(injectorButton)
            If i < 8 Then
                injectorButton(i).Location = New Point(10, 20 + 40 * i)
            Else
                ' Peak-and-hold buttons 8 to 15 line up beside injectors 0 to 7 on the same rows,
                ' so i - 8 restarts the row count.
                injectorButton(i).Location = New Point(20 + buttonWidth, 20 + 40 * (i - 8))
            End If
        Next

        'coil buttons
        coilFrame.Location = New Point(injectorFrame.Right + 10, 10)
        coilFrame.Size = New Point(leftOffset, 180)
        For i = 0 To UBound(coilButton)
            If i < 4 Then
                coilButton(i).Location = New Point(10, 20 + 40 * i)
            Else
                coilButton(i).Location = New Point(20 + buttonWidth, 20 + 40 * (i - 4))
            End If
        Next

        'Digital Output buttons
        digitalOutputFrame.Location = New Point(coilFrame.Right + 10, 10)
        ' Ten rows per column end at y = 20+40*9 = 380, which is why this frame is 450 high.
        digitalOutputFrame.Size = New Point(leftOffset, 450)
        For i = 0 To UBound(digitalOutputButton)
            If i < 10 Then
                digitalOutputButton(i).Location = New Point(10, 20 + 40 * i)
            Else
                digitalOutputButton(i).Location = New Point(20 + buttonWidth, 20 + 40 * (i - 10))
            End If
        Next

        ' Single-column frames are 20 + button width, which is 70 for the 50-wide buttons.
        leftOffset = 20 + buttonWidth

        'Digital Input buttons
        digitalInputFrame.Location = New Point(digitalOutputFrame.Right + 10, 10)
        digitalInputFrame.Size = New Point(leftOffset, 300)
        For i = 0 To UBound(digitalInputButton)
            digitalInputButton(i).Location = New Point(10, 20 + 40 * i)
        Next

        'analog buttons
        analogFrame.Location = New Point(digitalInputFrame.Right + 10, 10)
        analogFrame.Size = New Point(leftOffset, 500)
        For i = 0 To UBound(analogButton)
            analogButton(i).Location = New Point(10, 20 + 40 * i)
        Next

        leftOffset = 20 + otherButton(0).Width

        'other buttons
        otherFrame.Location = New Point(analogFrame.Right + 10, 10)
        otherFrame.Size = New Point(leftOffset, 500)
        For i = 0 To UBound(otherButton)
            otherButton(i).Location = New Point(10, 20 + 40 * i)
        Next

        ' The log box takes the full height and whatever width is left right of the Other frame,
        ' so it grows and shrinks with the window.
        infoBox.Location = New Point(otherFrame.Right + 10, 10)
        infoBox.Height = Me.ClientSize.Height - 20
        infoBox.Width = Me.ClientSize.Width - otherFrame.Right - 20

        ' Bottom row sits 40 px above the client bottom. setupCheckBox, which FireInjector uses to
        ' pick recording over checking, follows the three 100-wide test buttons at x = 30+3*100 =
        ' 330.
        tmpY = Me.ClientSize.Height - 40

        buttonWidth = testButton(0).Width
        testButton(0).Location = New Point(10, tmpY)
        testButton(1).Location = New Point(20 + buttonWidth, tmpY)
        testButton(2).Location = New Point(30 + buttonWidth * 2, tmpY)

        setupCheckBox.Location = New Point(30 + buttonWidth * 3, tmpY)

        ' The unit buttons stand in a column under the coil buttons.
        For i = 0 To BUTTON_DIGITAL_OUTPUT
            ' Unit-test buttons stack 40 px apart starting 10 px below the coil frame, in the gap
            ' under the short coil frame.
            myButton(i).Location = New Point(coilFrame.Left, coilFrame.Bottom + 10 + 40 * i)
        Next

    End Sub

    ''' <summary>
    ''' Tag is the button's BUTTON_ index. It is converted to String here and back to Integer by
    ''' runTest's parameter.
    ''' </summary>
    Private Sub myButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myButton As Button
        Dim tag As String

        myButton = CType(sender, System.Windows.Forms.Button)
        tag = myButton.Tag
        If setupFlag = False Then
            runTest(tag)
        End If
    End Sub

    ''' <summary>
    ''' Appends to infoBox by rebuilding its whole text. A CR LF pair is added unless noNewLineFlag
    ''' is set, which lets callers build one line from several calls.
    ''' </summary>
    Private Sub displayText(ByVal tmpStr As String, Optional ByVal noNewLineFlag As Boolean = False)
        If noNewLineFlag Then
            infoBox.Text = infoBox.Text & tmpStr
        Else
            infoBox.Text = infoBox.Text & tmpStr & Chr(13) & Chr(10)
        End If
    End Sub

    Private Sub frmTest_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag = False Then

            moveWindow()

        End If
    End Sub

    ''' <summary>
    ''' Dispatches a unit-test button by its index. Case 0 picks port 1 and reports the ECU state
    ''' from FindTheEcuTestMode (0 not found, 1 online, 2 bootload, anything else error). Case 1
    ''' runs InjectorTest on injector #1 only, since the loop is 0 To 0. Cases 2 and 3 only log a
    ''' start line.
    ''' </summary>
    Private Sub runTest(ByVal Index As Integer)
        Dim foundFlag As Byte
        Dim tmpStr As String
        Dim i As Integer

        Select Case Index
            Case 0
                frmGlobal.myIpPort = 1
                foundFlag = frmEthernet.FindTheEcuTestMode()
                Select Case foundFlag
                    Case 0
                        displayText("Ecu NOT Found")
                    Case 1
                        displayText("Online")
                    Case 2
                        displayText("Bootload")
                    Case Else
                        displayText("Error")
                End Select
            Case 1
                displayText("Start Injector Test")
                For i = 0 To 0
                    If InjectorTest(i, False) Then
                        tmpStr = "  Injector #" & (i + 1) & "  Pass"
                    Else
                        tmpStr = "  Injector #" & (i + 1) & "  Fail"
                    End If
                    displayText(tmpStr)
                Next
            Case 2
                displayText("Start Peak And Hold Test")
            Case 3
                displayText("Start Coil Test")
            Case 4
                foundFlag = DigitalOutputTest(0)
            Case Else
                displayText("Unknown Button")
        End Select
    End Sub

    ''' <summary>
    ''' Sends one 8-byte UDP request and waits for the reply. The request holds a fixed four-byte
    ''' header, the bytes 0 and 2, the command code UUT_TEST_DIGITAL_OUTPUT and the output number.
    ''' Returns True only when the ECU is online and the reply is exactly 700 bytes long.
    ''' </summary>
    Private Function DigitalOutputTest(ByVal outputNumber) As Boolean
        Dim tmpArray(0) As Byte
        Dim udpArray(7) As Byte
        Dim i As Integer
        Dim msgLength As Integer
        Dim ecuReturnFlag As Boolean
        Dim udpReturn() As Byte

        ecuReturnFlag = False
        udpArray(0) = &H50
        udpArray(1) = &H45
        udpArray(2) = &H64
        udpArray(3) = &H7C
        udpArray(4) = &H0
        udpArray(5) = &H2
        udpArray(6) = UUT_TEST_DIGITAL_OUTPUT
        udpArray(7) = outputNumber

        If frmGlobal.ecuOnline Then
            frmEthernet.sendingUdpClient.Send(udpArray, udpArray.Length)
            Try
                ' Receive blocks until a datagram arrives. Any exception swaps in the one-byte
                ' tmpArray, so the length check below fails and the result is False.
                udpReturn = frmEthernet.receivingUdpClient.Receive(frmEthernet.myIpEndPoint) 'typeB message
            Catch
                udpReturn = tmpArray
            End Try
            i = 4
            msgLength = udpReturn.Length
            If msgLength = 700 Then
                ' Prints 101 four-byte records starting at byte 4. Record i uses bytes 4i+4 to
                ' 4i+7: the first two are shown raw and the last two as a big-endian 16-bit value.
                ' The last record, i = 100, reads bytes 404 to 407, well inside the 700-byte
                ' reply.
                For i = 0 To 100
                    Debug.Print("" & i & " " & udpReturn(i * 4 + 4) & " " & udpReturn(i * 4 + 5) & " " & _
                    (udpReturn(i * 4 + 6) * 256 + udpReturn(i * 4 + 7)))
                Next
                ecuReturnFlag = True
            End If
        End If

        Return ecuReturnFlag

    End Function

    ''' <summary>
    ''' ReDim without Preserve replaces injectorCurrent with 2001 zero entries (indices 0 to 2000)
    ''' before it is written out as a profile.
    ''' </summary>
    Private Function InjectorTest(ByVal injectorNumber As Byte, ByVal peakAndHoldFlag As Boolean) As Boolean
        Dim tmpBool As Boolean
        Dim endFlag As Boolean

        ReDim injectorCurrent(2000)
        Debug.Print("InjectorTest ")
        endFlag = False

        createInjectorCurrentProfile(injectorNumber, peakAndHoldFlag)

        Return tmpBool

    End Function

    ''' <summary>
    ''' Writes each sample of injectorCurrent as a Single, one per line, to a file named prefix +
    ''' injector number + "_" + myIndex. For example, injector 3, normal mode, myIndex 5 gives
    ''' "inj3_5". checkInjector instead opens names without the "_" suffix and reads two lines per
    ''' sample.
    ''' </summary>
    Private Sub createInjectorCurrentProfile(ByVal injectorNumber As Byte, ByVal peakAndHoldFlag As Boolean)
        Dim i As Integer
        Dim logFile As StreamWriter
        Dim injectorCurrentFloat As Single

        Debug.Print("createInjectorCurrentProfile " & injectorNumber & " " & peakAndHoldFlag)

        If peakAndHoldFlag Then
            logFile = New StreamWriter(INJECTOR_P_H_FILE_NAME & injectorNumber & "_" & myIndex)
        Else
            logFile = New StreamWriter(INJECTOR_FILE_NAME & injectorNumber & "_" & myIndex)
        End If
        ' myIndex is a Byte, so under VB's default overflow checking a 256th increment raises
        ' OverflowException.
        myIndex += 1

        For i = 0 To UBound(injectorCurrent)
            injectorCurrentFloat = injectorCurrent(i)
            logFile.WriteLine(injectorCurrentFloat)
        Next
        logFile.Close()
    End Sub

    ''' <summary>
    ''' Scans xArray from startIndex to endIndex inclusive and leaves the extremes in myMax and
    ''' myMin. An empty range (startIndex &gt; endIndex) leaves them at 0 and 65535.
    ''' </summary>
    Private Sub FindMaxMin(ByVal xArray() As UInt16, ByVal startIndex As Integer, ByVal endIndex As Integer)
        Dim i As Integer

        myMax = 0
        myMin = 65535
        For i = startIndex To endIndex
            If xArray(i) > myMax Then
                myMax = xArray(i)
            End If
            If xArray(i) < myMin Then
                myMin = xArray(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fires one injector and records or grades its current trace. Every return path resets the
    ''' wait cursor. The result is True only on a pass; recording mode, a failed check, no data and
    ''' a missing reference file all return False.
    ''' </summary>
    Private Function FireInjector(ByVal index As Byte, ByVal peakAndHold As Boolean) As Boolean
        Dim count As Integer
        Dim okToContinue As Boolean
        Dim phEnable As Byte

        frmMain.Cursor = Cursors.WaitCursor

        frmGlobal.diagnosticFireCoil = 0 'nonInvalidByte
        frmGlobal.diagnosticFireInjector = 0 'nonInvalidByte
        frmGlobal.diagnosticFireDigital1 = 0 'nonInvalidByte
        frmGlobal.diagnosticFireDigital2 = 0

        If peakAndHold Then
            phEnable = 1
        Else
            phEnable = 0
        End If
        ' The ECU setup block is rewritten only when the requested mode differs from the stored
        ' one. The 10-unit delay then gives the ECU time before firing.
        If phEnable <> frmGlobal.engineData.peakAndHoldEnable Then
            frmGlobal.engineData.peakAndHoldEnable = phEnable
            frmEthernet.WriteSetupBlock()
            displayText("Peak and Hold Mode Changed " & phEnable)
            frmMain.Delay(10)
        End If

        ' One-hot injector mask, so index 3 gives 2^3 = 8. The other diagnostic fire fields were
        ' zeroed above, so only this injector is driven.
        frmGlobal.diagnosticFireInjector = 2 ^ index
        frmEthernet.StopDiagnostics()
        frmEthernet.WriteDiagnosticOutputs()

        okToContinue = True
        ' Fetches diagnostic blocks 0 to 15 in order. After the first failure okToContinue stays
        ' False and the later blocks are skipped, so a partial capture is reported as No Data.
        For count = 0 To 15
            If okToContinue Then
                okToContinue = frmEthernet.GetDiagnostics(count, 0)
            End If
        Next
        frmEthernet.StartDiagnostics(0, 0)

        If okToContinue Then
            fixArray()
            ' With setupCheckBox ticked, the trace is only saved as a numbered profile and the
            ' function returns False. Unticked, the trace is graded against the reference file.
            If setupCheckBox.Checked Then
                createInjectorCurrentProfile(index, peakAndHold)
                okToContinue = False
                displayText("Injector #" & (index + 1) & ": Average" & myIndex)
            Else
                Try
                    count = checkInjector(peakAndHold, index)
                Catch ex As FileNotFoundException
                    updateSatus(TEST_INJECTOR, STATUS_NO_DATA, index, peakAndHold)
                    frmMain.Cursor = Cursors.Default
                    Return False
                End Try
                ' Pass allows up to 9 out-of-range samples. For example, 10 stray points gives
                ' Fail, and the count is shown in the log.
                If count < 10 Then
                    updateSatus(TEST_INJECTOR, STATUS_PASS, index, peakAndHold)
                    okToContinue = True
                Else
                    updateSatus(TEST_INJECTOR, STATUS_FAIL, index, peakAndHold, count)
                    okToContinue = False
                End If
            End If

        Else
            updateSatus(TEST_INJECTOR, STATUS_NO_DATA, index, peakAndHold)
            okToContinue = False
        End If
        frmMain.Cursor = Cursors.Default
        Return okToContinue

    End Function

    ''' <summary>
    ''' Parses frmGlobal.triggerDiagnosticsTmpArray as 4-byte records: a big-endian current, then a
    ''' big-endian marker. Reading up to 751 records needs at least 3004 bytes. Samples are copied
    ''' in order until the first marker equal to 65535.
    ''' </summary>
    Public Sub fixArray()
        Dim okToContinue As Boolean
        Dim i As Integer
        Dim numberOfPointsAdjusted As Integer
        Dim currentValue As UInt16
        Dim markerValue As UInt16

        okToContinue = False
        numberOfPointsAdjusted = 0
        ReDim injectorCurrent(750)
        okToContinue = True
        ' i walks byte offsets 0, 4, ..., 3000, one record per step. The loop keeps running after
        ' the marker, but okToContinue stops any further copying.
        For i = 0 To UBound(injectorCurrent) * 4 Step 4
            If okToContinue Then
                currentValue = ((frmGlobal.triggerDiagnosticsTmpArray(i) * 256) + frmGlobal.triggerDiagnosticsTmpArray(i + 1))
                markerValue = ((frmGlobal.triggerDiagnosticsTmpArray(i + 2) * 256) + frmGlobal.triggerDiagnosticsTmpArray(i + 3))
                If markerValue <> 65535 Then
                    injectorCurrent(numberOfPointsAdjusted) = currentValue
                    numberOfPointsAdjusted += 1
                Else
                    okToContinue = False
                End If
            End If
        Next
        ' When a marker ended the scan, the array is trimmed to the samples kept. A marker at
        ' record 300 leaves indices 0 to 299, and a marker at record 0 gives ReDim(-1), an empty
        ' array. With no marker, all 751 entries stay.
        If Not okToContinue Then
            ReDim Preserve injectorCurrent(numberOfPointsAdjusted - 1)
        End If
    End Sub

    ''' <summary>
    ''' Tag 0 to 7 fires that injector normally, and tag 8 to 15 fires injector tag - 8 in
    ''' peak-and-hold mode. updateSatus adds the 8 back to colour the same button.
    ''' </summary>
    Private Sub injectorButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tag As String
        Dim myButton As Button
        Dim peakAndHold As Boolean
        Dim testResult As Boolean

        myButton = CType(sender, System.Windows.Forms.Button)
        tag = myButton.Tag
        testResult = False
        If setupFlag = False Then
            If tag < 8 Then
                testResult = FireInjector(tag, False)
            Else
                testResult = FireInjector(tag - 8, True)
                peakAndHold = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts samples outside a per-point band. The reference file holds a min line then a max line
    ''' for each sample. At most indices 0 to 750 are compared, so longer arrays are cut at 751
    ''' points. Example: min 300, max 450 and a sample of 470 adds 1. A missing file raises
    ''' FileNotFoundException from the StreamReader constructor, and FireInjector turns that into No
    ''' Data.
    ''' </summary>
    Private Function checkInjector(ByVal peakAndHoldFlag As Boolean, ByVal injectorNumber As Byte) As Integer
        Dim i As Integer
        Dim count As Integer
        Dim endFlag As Integer
        Dim logFile As StreamReader
        Dim currentFloat As Single
        Dim currentFloatMin As Single
        Dim currentFloatMax As Single

        If peakAndHoldFlag Then
            logFile = New StreamReader(INJECTOR_P_H_FILE_NAME & injectorNumber)
        Else
            logFile = New StreamReader(INJECTOR_FILE_NAME & injectorNumber)
        End If
        endFlag = UBound(injectorCurrent, 1)
        If endFlag > 750 Then
            endFlag = 750
        End If

        count = 0
        For i = 0 To endFlag
            currentFloat = injectorCurrent(i)
            currentFloatMin = CSng(logFile.ReadLine())
            currentFloatMax = CSng(logFile.ReadLine())
            If (currentFloatMin > currentFloat) Or (currentFloat > currentFloatMax) Then
                Debug.Print("" & i & " " & currentFloatMin & " " & currentFloat & " " & currentFloatMax)
                count += 1
            End If
        Next

        logFile.Close()

        Return count

    End Function

    ''' <summary>
    ''' Maps a test result to a log line and a button colour. Only TEST_INJECTOR does anything. The
    ''' other known types are accepted silently, and an unknown type shows a message box. For
    ''' peak-and-hold, buttonIndex moves to the P-H column: injector index 2 colours
    ''' injectorButton(10).
    ''' </summary>
    Private Sub updateSatus(ByVal testType As Byte, ByVal testStatus As Byte, ByVal testIndex As Byte, ByVal testFlag As Boolean, Optional ByVal count As Integer = 0)
        Dim tmpStr As String
        Dim buttonIndex As Byte

        tmpStr = ""
        buttonIndex = testIndex
        Select Case testType
            Case TEST_INJECTOR
                If testFlag Then
                    tmpStr = "  (Peak & Hold)"
                    buttonIndex = buttonIndex + 8
                End If
                Select Case testStatus
                    Case STATUS_PASS
                        displayText("Injector #" & (testIndex + 1) & ": Pass" & tmpStr)
                        injectorButton(buttonIndex).BackColor = COLOR_PASS
                    Case STATUS_FAIL
                        displayText("Injector #" & (testIndex + 1) & ": Fail" & tmpStr & "  Count " & count)
                        injectorButton(buttonIndex).BackColor = COLOR_FAIL
                    Case STATUS_NO_DATA
                        displayText("Injector #" & (testIndex + 1) & ": No Data" & tmpStr)
                        injectorButton(buttonIndex).BackColor = COLOR_NO_DATA
                End Select
            Case TEST_COIL
            Case TEST_DIGITAL_OUTPUT
            Case TEST_DIGITAL_INPUTS
            Case TEST_ANALOG
            Case TEST_OTHER
            Case Else
                MsgBox("Unknow Test")
        End Select

    End Sub

    ''' <summary>
    ''' Only colours are reset. The injector sample array and the myIndex profile counter are left
    ''' as they are.
    ''' </summary>
    Private Sub ResetTest()
        Dim i As Integer

        For i = 0 To UBound(injectorButton)
            injectorButton(i).BackColor = COLOR_RESET
        Next

        For i = 0 To UBound(coilButton)
            coilButton(i).BackColor = COLOR_RESET
        Next

        For i = 0 To UBound(digitalOutputButton)
            digitalOutputButton(i).BackColor = COLOR_RESET
        Next

        For i = 0 To UBound(digitalInputButton)
            digitalInputButton(i).BackColor = COLOR_RESET
        Next

        For i = 0 To UBound(otherButton)
            otherButton(i).BackColor = COLOR_RESET
        Next

        For i = 0 To UBound(analogButton)
            analogButton(i).BackColor = COLOR_RESET
        Next

        infoBox.Text = ""

    End Sub

    ''' <summary>
    ''' Tags 0, 1 and 2 are Start, Stop and Reset, matched here through the TEST_ constants that
    ''' share those values. Only Reset does more than log a line.
    ''' </summary>
    Private Sub testButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myButton As Button
        Dim tag As String

        myButton = CType(sender, System.Windows.Forms.Button)
        tag = myButton.Tag
        Select Case tag
            Case TEST_INJECTOR
                displayText("Start")
            Case TEST_COIL
                displayText("Stop")
            Case TEST_DIGITAL_OUTPUT
                ResetTest()
                displayText("Reset")
        End Select

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

End Class
