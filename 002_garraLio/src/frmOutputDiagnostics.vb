' Provides a diagnostics window that pulses one ignition coil, injector or digital output at a
' time, toggles per-channel coil and injector disables, and sets a fixed ignition advance. Each
' action writes bitmaps held in frmGlobal and sends them with frmEthernet.WriteDiagnosticOutputs.
' A fire starts Timer1, whose tick calls turnAllOff. turnAllOff restores button colours, reads
' real-time data, reapplies setEnable and reports an overcurrent on the channel just pulsed. With
' repeat mode checked, turnAllOff re-arms Timer2, whose tick replays the last fire, so pulses
' recur with a one-second gap until repeat is cleared.
Imports System.Math

Public Class frmOutputDiagnostics

    ''' <summary>
    ''' Slot of this window in frmGlobal.saveWindow, and the same value that frmActivated writes to
    ''' frmGlobal.windowWithFocus.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True only while Load builds the controls, so the fixed-timing handlers return without
    ''' writing.
    ''' </summary>
    Dim setupFlag As Boolean

    ''' <summary>
    ''' Eight entries each, indices 0 to 7, one per channel. A button's Tag holds its index, which
    ''' the click handlers turn into bit 2^index.
    ''' </summary>
    Public disableInjectorButton(7) As Button
    Public injectorButton(7) As Button
    Public coilButton(7) As Button
    Public disableCoilButton(7) As Button
    Public myLabel As Label

    ''' <summary>
    ''' Ten digital output buttons: the first eight map to bits of the first digital bitmap and the
    ''' last two to the second.
    ''' </summary>
    Public digitalOutputbutton(9) As Button
    Public myFrame(2) As MyFrameBox
    Public myButtonColor As Color

    ''' <summary>
    ''' These record the last fire so that turnAllOff can check that channel's status bits once the
    ''' pulse ends. eventChannel is one-based for coils and injectors but zero-based for digital
    ''' outputs.
    ''' </summary>
    Public eventType As Byte
    Public eventChannel As Byte
    Public eventBitMask As Byte

    Public Const EVENT_TYPE_NONE As Integer = 0
    Public Const EVENT_TYPE_FIRE_COIL As Integer = 1
    Public Const EVENT_TYPE_OPEN_INJECTOR As Integer = 2
    Public Const EVENT_TYPE_FIRE_DIGITAL As Integer = 3


    Public repeatCheckBox As CheckBox
    ''' <summary>
    ''' Last fired command: 0 none, 1 coil, 2 injector, 3 digital. repeatChannel holds its
    ''' zero-based index, which Timer2_Tick replays and updateRepeatLabel describes.
    ''' </summary>
    Public repeatTask As Byte
    Public repeatChannel As Byte
    Public repeatLabel As Label

    Public fixedCheckBox As CheckBox
    Public fixedText As MyTextBox

    Public onTimeCombo As MyComboBox
    Public onTimeLabel As Label

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Output Diagnostics"

        windowNumber = 7
        myButtonColor = SystemColors.Control


        Me.DoubleBuffered = True
        Timer2.Enabled = False
        Timer2.Interval = 1000 'once a second
        ' With no command recorded yet, setEnable keeps the repeat checkbox disabled.
        repeatTask = 0

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Activated


        frmGlobal.windowWithFocus = 7

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Deactivate



        frmGlobal.windowWithFocus = 0
        ' Unchecking stops Timer2 through repeatCheckBoxCheckChanged, so repeat mode only runs
        ' while this window is active.
        repeatCheckBox.Checked = False


    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If


        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        If frmGlobal.overrideDisposeFlag Then

            'sends an escape to the main form to abort the dispose
            'calls this sub again with the flag set
            e.Cancel = True
            Me.Visible = False

        End If

        ' This runs even when the close is cancelled and the form only hidden, so disables, fixed
        ' timing and repeat are always off afterwards. A window never shown has no controls yet.
        If repeatCheckBox IsNot Nothing Then ResetDisables()

        frmMain.Cursor = System.Windows.Forms.Cursors.Default


    End Sub

    ''' <summary>
    ''' Clears the coil and injector disable bitmaps and the fixed advance enable, stops both timers
    ''' and forgets the last command. The write goes out only when one of those flags was set; a
    ''' numeric flag counts as True when it is nonzero.
    ''' </summary>
    Public Sub ResetDisables()

        Dim flag As Boolean = False

        If frmGlobal.diagnosticDisableCoil Then
            frmGlobal.diagnosticDisableCoil = 0
            flag = True
        End If

        If frmGlobal.diagnosticDisableInjector Then
            frmGlobal.diagnosticDisableInjector = 0
            flag = True
        End If

        If frmGlobal.diagnosticFixedAdvanceEnable Then
            frmGlobal.diagnosticFixedAdvanceEnable = 0
            ' Unchecking raises fixedCheckBoxCheckChanged, which zeroes the fire bitmaps and makes
            ' its own write, because setupFlag is False by then.
            fixedCheckBox.Checked = False
            flag = True
        End If

        If flag Then frmEthernet.WriteDiagnosticOutputs()

        Timer1.Enabled = False
        Timer2.Enabled = False
        ' With repeatTask at 0, the repeat caption shows no current command and setEnable keeps
        ' the repeat checkbox disabled.
        repeatTask = 0
        repeatCheckBox.Checked = False

        updateRepeatLabel()


    End Sub
    ''' <summary>
    ''' Restores the saved position and state, shows the window and clears any diagnostic overrides.
    ''' Setting Visible raises Load on first show if it has not yet run, so the controls that
    ''' ResetDisables touches exist.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' Fits the three frames laid out in SetupButtons: 10 + 230 + 10 + 230 + 10 + 120 = 610
            ' wide, and the tallest frame ends at 10 + 530 = 540.
            Me.ClientSize = New Size(620, 550)
        End If
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)

        Me.Visible = True

        ResetDisables()

    End Sub

    ''' <summary>
    ''' Stores bounds only in the Normal state, so a minimised or maximised window does not
    ''' overwrite the restored position.
    ''' </summary>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If


    End Sub

    Private Sub frmOutputDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles Me.Load
        setupFlag = True
        SetupButtons()
        setupFlag = False
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) _
    Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Builds every control in code: three frames side by side for injectors, coils and digital
    ''' outputs, with fire and disable buttons in rows 45 pixels apart, then applies setEnable.
    ''' Example: injector 3 (index 2) sits at y = 25 + 45 * 2 = 115 inside its frame.
    ''' </summary>
    Private Sub SetupButtons()

        Dim verticalSpacing As Integer = 45
        Dim i, k, j As Integer


        
        repeatCheckBox = New CheckBox
        Me.Controls.Add(repeatCheckBox)
        With repeatCheckBox
            .Location = New Point(10, 10)
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            .AutoSize = True
            .Checked = False
            ' Stays disabled until a command has been fired with the engine at or below 10 rpm;
            ' setEnable manages it from then on.
            .Enabled = False
        End With
        AddHandler repeatCheckBox.CheckedChanged, AddressOf repeatCheckBoxCheckChanged

        repeatLabel = New Label
        Me.Controls.Add(repeatLabel)
        With repeatLabel
            .AutoSize = True
            .Text = "Repeat Mode"
            .Font = New Font("Arial", CSng(frmGlobal.fontSize12), FontStyle.Bold)
            .BackColor = Color.Lime
            ' Centred along the bottom edge of the client area, and shown only while repeat is
            ' checked.
            .Location = New Point(CInt((Me.ClientSize.Width / 2) - (.Width / 2)), Me.ClientSize.Height - .Height)
            .Visible = False
        End With

        For k = 0 To UBound(myFrame)

            myFrame(k) = New MyFrameBox
            Me.Controls.Add(myFrame(k))

        Next k

        myFrame(0).Location = New Point(10, repeatCheckBox.Bottom + 10)
        myFrame(0).Size = New Point(230, 390)

        myFrame(1).Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 10)
        myFrame(1).Size = New Point(230, 425)

        myFrame(2).Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 10)
        myFrame(2).Size = New Point(120, 530)

        onTimeLabel = New Label
        myFrame(2).Controls.Add(onTimeLabel)
        With onTimeLabel
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            .Text = "On Time (seconds)"
            .Location = New Point(10, 20)
        End With

        onTimeCombo = New MyComboBox
        myFrame(2).Controls.Add(onTimeCombo)
        With onTimeCombo
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            .Width = myFrame(2).Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            ' Items 1 to 10 are seconds; fireDigital derives the pulse length from SelectedIndex,
            ' not from the item value.
            For k = 0 To 9
                .Items.Add(k + 1)
            Next
            .Location = New Point(10, onTimeLabel.Bottom + 2)
        End With
        onTimeCombo.SelectedIndex = 0

        myFrame(0).Text = "Injectors"
        myFrame(1).Text = "Coils"
        myFrame(2).Text = "Digital Outputs"

        For i = 0 To UBound(injectorButton)
            injectorButton(i) = New Button
            With injectorButton(i)
                .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                .Text = "Fire #" & CStr(i + 1)
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(10, 25 + verticalSpacing * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With

            myFrame(0).Controls.Add(injectorButton(i))
            AddHandler injectorButton(i).Click, AddressOf injectorButtonClick

        Next i

        For j = 0 To UBound(disableInjectorButton)

            disableInjectorButton(j) = New Button
            With disableInjectorButton(j)
                .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                .Text = "Disable #" & CStr(j + 1)
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(120, 25 + verticalSpacing * j)
                .Width = 100
                .Height = 40
                .Tag = j
                .BackColor = myButtonColor

            End With

            myFrame(0).Controls.Add(disableInjectorButton(j))
            AddHandler disableInjectorButton(j).Click, AddressOf disableInjectorButtonClick

        Next j


        ' Explains the yellow colour that setEnable gives to channels reported as locked out.
        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .Location = New Point(myFrame(0).Left + 10, myFrame(0).Bottom + 8)
            .AutoSize = True
            .Text = "Yellow button means that the output is locked out due to overcurrent" & vbNewLine & _
            "Reduce the amount of current in the circuit." & vbNewLine & _
            "Clear the error in:" & vbNewLine & _
            "Diagnostics" & vbNewLine & _
            "- System Status"
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)

        End With

        updateRepeatLabel()

        ' The checkbox sits at the top of the coil frame, which is why coil buttons start at y =
        ' 60 rather than 25.
        fixedCheckBox = New CheckBox
        myFrame(1).Controls.Add(fixedCheckBox)
        With fixedCheckBox
            .AutoSize = True
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            .Text = "Enable fixed ignition" & vbNewLine & "timing (DBTDC)"
            .Checked = False
            .Location = New Point(10, 15)
        End With
        AddHandler fixedCheckBox.CheckedChanged, AddressOf fixedCheckBoxCheckChanged

        ' Accepts -20.0 to 100.0 degrees shown to one decimal; the value is sent only from
        ' fixedTextLostFocus.
        fixedText = New MyTextBox
        myFrame(1).Controls.Add(fixedText)
        With fixedText
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            .Width = 75
            .Location = New Point(fixedCheckBox.Right + 10, fixedCheckBox.Top + 5)
            .Text = "0.0"
            .myFormat = "F1"
            .myMaxValue = 100.0
            .myMinValue = -20.0
            .TextAlign = HorizontalAlignment.Center
        End With
        AddHandler fixedText.LostFocus, AddressOf fixedTextLostFocus


        For i = 0 To UBound(coilButton)

            coilButton(i) = New Button
            With coilButton(i)
                .Text = "Fire #" & CStr(i + 1)
                .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(10, 60 + verticalSpacing * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor

            End With

            myFrame(1).Controls.Add(coilButton(i))
            AddHandler coilButton(i).Click, AddressOf coilButtonClick


        Next i

        For k = 0 To UBound(disableCoilButton)

            disableCoilButton(k) = New Button
            With disableCoilButton(k)
                .Text = "Disable #" & CStr(k + 1)
                .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                ' Each disable button shares the row of its coil button.
                .Location = New Point(120, coilButton(k).Top)
                .Width = 100
                .Height = 40
                .Tag = k
                .BackColor = myButtonColor

            End With

            myFrame(1).Controls.Add(disableCoilButton(k))
            AddHandler disableCoilButton(k).Click, AddressOf disableCoilButtonClick

        Next k


        ' Coils 5 to 8 (indices 4 to 7) are usable only when hardwareId is 5 or smart coils are
        ' enabled. setEnable applies the same rule again on every refresh.
        For i = 4 To 7

            If (frmGlobal.hardwareId = 5) Or (frmGlobal.engineData.smartCoilEnable = 1) Then
                coilButton(i).Visible = True
                disableCoilButton(i).Visible = True
            Else
                coilButton(i).Enabled = False
                disableCoilButton(i).Enabled = False
            End If


        Next


        ' One button per entry of engineData.digitalOutputType; this array has room for ten,
        ' indices 0 to 9.
        For i = 0 To UBound(frmGlobal.engineData.digitalOutputType)

            digitalOutputbutton(i) = New Button
            With digitalOutputbutton(i)
                .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
                .Text = "Fire #" & CStr(i + 1) & vbNewLine & _
                "(" & Trim(frmGlobal.engineData.digitalOutputName(i).nameString) & ")"
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(10, onTimeCombo.Bottom + 10 + verticalSpacing * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With

            myFrame(2).Controls.Add(digitalOutputbutton(i))
            AddHandler digitalOutputbutton(i).Click, AddressOf digitalOutputButtonClick


        Next i

        setEnable()

    End Sub

 
    Private Sub repeatCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Checking only arms Timer2, so the first replay of repeatTask comes one second later.
        If repeatCheckBox.Checked Then
            Timer2.Enabled = True
            repeatLabel.Visible = True
        Else
            Timer2.Enabled = False
            repeatLabel.Visible = False
        End If

        updateRepeatLabel()

    End Sub

    ''' <summary>
    ''' Clears every fire bitmap, so only this coil's bit 2^index is sent, and marks the button
    ''' green; Timer1 calls turnAllOff after 500 ms. Stopping Timer2 keeps a repeat from overlapping
    ''' this pulse until turnAllOff re-arms it. Example: index 3 gives diagnosticFireCoil = 8 and
    ''' eventChannel 4.
    ''' </summary>
    Private Sub fireCoil(ByVal index As Integer)

        repeatTask = 1
        repeatChannel = CByte(index)
        Timer2.Enabled = False
        coilButton(index).BackColor = Color.Lime

        ' Zeroing all four bitmaps first means a single write never fires more than one kind of
        ' output.
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmGlobal.diagnosticFireCoil = CByte(Pow(CDbl(2), CDbl(index)))

        frmEthernet.WriteDiagnosticOutputs()

        Timer1.Interval = 500
        Timer1.Enabled = True

        eventType = EVENT_TYPE_FIRE_COIL
        eventChannel = CByte(index + 1)
        eventBitMask = frmGlobal.diagnosticFireCoil

    End Sub

    Private Sub coilButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim button As Button = DirectCast(sender, Button)
        Dim tag_string As String = CStr(button.Tag)

        Dim index As Integer = CInt(tag_string)

        fireCoil(index)

    End Sub


    ''' <summary>
    ''' Same sequence as fireCoil, but for the injector bitmap; index 0 gives diagnosticFireInjector
    ''' = 1.
    ''' </summary>
    Private Sub fireInjector(ByVal index As Integer)

        repeatTask = 2
        repeatChannel = CByte(index)
        Timer2.Enabled = False
        injectorButton(index).BackColor = Color.Lime

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmGlobal.diagnosticFireInjector = CByte(Pow(CDbl(2), CDbl(index)))

        frmEthernet.WriteDiagnosticOutputs()

        Timer1.Interval = 500
        Timer1.Enabled = True

        eventType = EVENT_TYPE_OPEN_INJECTOR
        eventChannel = CByte(index + 1)
        eventBitMask = frmGlobal.diagnosticFireInjector

    End Sub

    Private Sub injectorButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim button As Button = DirectCast(sender, Button)
        Dim tag_string As String = CStr(button.Tag)

        fireInjector(CInt(tag_string))


    End Sub

    ''' <summary>
    ''' Pulses one digital output for the on time chosen in the combo. Indices 0 to 7 set bit
    ''' 2^index in diagnosticFireDigital1, and 8 or 9 set value 1 or 2 in diagnosticFireDigital2.
    ''' The wait cursor stays until turnAllOff resets it.
    ''' </summary>
    Private Sub fireDigital(ByVal index As Integer)

        repeatTask = 3
        repeatChannel = CByte(index)
        Timer2.Enabled = False

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        If index < 8 Then
            frmGlobal.diagnosticFireDigital1 = CByte(Pow(CDbl(2), CDbl(index)))
            eventType = EVENT_TYPE_FIRE_DIGITAL
            eventChannel = CByte(index)
            eventBitMask = frmGlobal.diagnosticFireDigital1

        Else
            frmGlobal.diagnosticFireDigital2 = CByte(Pow(CDbl(2), CDbl(index - 8)))

            eventType = EVENT_TYPE_FIRE_DIGITAL
            eventChannel = CByte(index)
            ' The status check for outputs 9 and 10 reads bits 32 and 16 of digitalOutputEnable2,
            ' not the fire values 1 and 2 set above; setEnable uses the same 32 and 16 mapping.
            If index = 8 Then eventBitMask = 32
            If index = 9 Then eventBitMask = 16

        End If

        Dim saveColor As Color = digitalOutputbutton(index).BackColor
        digitalOutputbutton(index).BackColor = Color.Lime
        frmMain.Cursor = System.Windows.Forms.Cursors.WaitCursor

        ' SelectedIndex 0 to 9 gives 100 to 1000, and Timer1 waits ten times that in milliseconds.
        ' Example: item "3" is index 2, which gives 300 and a 3000 ms interval, matching the 3
        ' seconds shown.
        frmGlobal.diagnosticDigitalOutputOnTime = CUShort(100 + onTimeCombo.SelectedIndex * 100)


        frmEthernet.WriteDiagnosticOutputs()

        Timer1.Interval = CInt(frmGlobal.diagnosticDigitalOutputOnTime * 10)
        Timer1.Enabled = True

    End Sub
    Private Sub digitalOutputButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim button As Button = DirectCast(sender, Button)
        Dim tag_string As String = CStr(button.Tag)

        fireDigital(CInt(tag_string))

    End Sub

    ''' <summary>
    ''' Runs when Timer1 ends a pulse: restores button colours, reads fresh real-time data,
    ''' reapplies setEnable, then tests the status bit of the channel just fired and shows a
    ''' critical message if it reports overcurrent. It does not change the fire bitmaps itself.
    ''' </summary>
    Private Sub turnAllOff()

        Dim i As Integer

        frmMain.Cursor = System.Windows.Forms.Cursors.Default
        Timer1.Enabled = False

        For i = 0 To UBound(digitalOutputbutton)

            digitalOutputbutton(i).BackColor = myButtonColor

        Next

        For i = 0 To UBound(coilButton)

            coilButton(i).BackColor = myButtonColor

        Next

        For i = 0 To UBound(injectorButton)

            injectorButton(i).BackColor = myButtonColor

        Next


        ' Status is read first because setEnable and the checks below both use realTimeData.
        frmEthernet.ReadRealTimeData()
        setEnable()

        Dim message As String = ""

        Select Case eventType

            Case EVENT_TYPE_NONE

            Case EVENT_TYPE_FIRE_COIL

                ' For coils and injectors, a set status bit means overcurrent.
                If (frmGlobal.realTimeData.p2CoilStatus And eventBitMask) <> 0 Then message = _
                "Coil " & CStr(eventChannel) & " Over Current" & vbNewLine & _
                "Please fix it!" & vbNewLine & _
                "Clear it in Diagnostics/System Status."


            Case EVENT_TYPE_OPEN_INJECTOR

                If (frmGlobal.realTimeData.p2InjectorStatus And eventBitMask) <> 0 Then message = _
                "Injector " & CStr(eventChannel) & " Over Current" & vbNewLine & _
                "Please fix it!" & vbNewLine & _
                "Clear it in Diagnostics/System Status."

            Case EVENT_TYPE_FIRE_DIGITAL

                ' For digital outputs the test is reversed: a clear enable bit means the output is
                ' locked out. eventChannel is zero-based here, hence the +1 in the message.
                If eventChannel < 8 Then

                    If (frmGlobal.realTimeData.digitalOutputEnable1 And eventBitMask) = 0 Then message = _
                    "Digital Output " & CStr(eventChannel + 1) & " Over Current" & vbNewLine & _
                    "Please fix it!" & vbNewLine & _
                    "Clear it in Diagnostics/System Status."

                Else

                    If (frmGlobal.realTimeData.digitalOutputEnable2 And eventBitMask) = 0 Then message = _
                "Digital Output " & CStr(eventChannel + 1) & " Over Current" & vbNewLine & _
                "Please fix it!" & vbNewLine & _
                "Clear it in Diagnostics/System Status."

                End If

            Case Else
                ' Reached only if eventType holds a value other than the four constants.
                message = "Unknown"

        End Select

        If message <> "" Then _
        frmMain.myMsgBox(message, myMsgBoxType.Critical)


        ' Re-arming here, after the status check, gives a one-second gap between the end of one
        ' pulse and the next.
        If repeatCheckBox.Checked Then Timer2.Enabled = True


    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles Timer1.Tick

        turnAllOff()

    End Sub
    ''' <summary>
    ''' Rewrites the repeat checkbox caption from repeatTask and repeatChannel, showing the channel
    ''' one-based.
    ''' </summary>
    Private Sub updateRepeatLabel()

        Dim task As String

        task = ""

        Select Case repeatTask

            Case 1 'coil
                task = "- Current command: Fire Coil " & CStr(repeatChannel + 1)

            Case 3 'digital
                task = "- Current command: Fire Digital " & CStr(repeatChannel + 1)


            Case 2 'injector
                task = "- Current command: Fire Injector " & CStr(repeatChannel + 1)

            Case Else
                task = ""
        End Select

        repeatCheckBox.Text = "Repeat last command once a second" & _
        vbNewLine & task
    End Sub

    ''' <summary>
    ''' Recomputes the enabled state, caption and colour of every button. Above 10 rpm, fire buttons
    ''' and repeat are off and disable buttons are live. At or below 10 rpm the reverse holds, and
    ''' any disables are cleared and written. While Timer1 runs, the status colours are left alone
    ''' so the green pulse marking is kept. The hardware rules come last so that they override the
    ''' earlier loops.
    ''' </summary>
    Public Sub setEnable()


        Dim i As Integer
        Dim disableFlag As Boolean
        Dim bitMask As Byte
        Dim flag As Boolean

        SuspendLayout()

        If frmGlobal.realTimeData.rpm.cal > 10 Then
            disableFlag = True
            Timer2.Enabled = False
            repeatCheckBox.Checked = False
            repeatCheckBox.Enabled = False
        Else
            disableFlag = False
            If repeatTask = 0 Then
                repeatCheckBox.Enabled = False
            Else
                repeatCheckBox.Enabled = True
                updateRepeatLabel()
            End If

        End If


        ' These fire-button states are provisional; the status loops below may turn a channel back
        ' off.
        For i = 0 To UBound(injectorButton)


            injectorButton(i).Enabled = Not disableFlag
            disableInjectorButton(i).Enabled = disableFlag

        Next i

        For i = 0 To UBound(coilButton)

            coilButton(i).Enabled = Not disableFlag
            disableCoilButton(i).Enabled = disableFlag

        Next i


        ' A set bit shows red with "Enable #n", so a second click on that button clears the bit
        ' again.
        For i = 0 To UBound(disableInjectorButton)

            bitMask = CByte(Pow(2, i))
            If frmGlobal.diagnosticDisableInjector And bitMask Then


                disableInjectorButton(i).Text = "Enable #" & CStr(i + 1)
                disableInjectorButton(i).BackColor = Color.Red


            Else
                disableInjectorButton(i).Text = "Disable #" & CStr(i + 1)
                disableInjectorButton(i).BackColor = myButtonColor
            End If

        Next i

        ' At or below 10 rpm, both disable bitmaps are zeroed and sent, so no channel stays
        ' disabled once the engine stops.
        If Not disableFlag Then

            flag = False
            If frmGlobal.diagnosticDisableCoil Then
                frmGlobal.diagnosticDisableCoil = 0
                flag = True
            End If

            If frmGlobal.diagnosticDisableInjector Then
                frmGlobal.diagnosticDisableInjector = 0
                flag = True
            End If


        End If

        For i = 0 To UBound(disableCoilButton)

            bitMask = CByte(Pow(2, i))
            If frmGlobal.diagnosticDisableCoil And bitMask Then


                disableCoilButton(i).Text = "Enable #" & CStr(i + 1)
                disableCoilButton(i).BackColor = Color.Red


            Else
                disableCoilButton(i).Text = "Disable #" & CStr(i + 1)
                disableCoilButton(i).BackColor = myButtonColor
            End If

        Next i

        If flag Then frmEthernet.WriteDiagnosticOutputs()

        ' Skipped while a pulse is running, so the lit button keeps its green colour.
        If Not Timer1.Enabled Then

            For i = 0 To UBound(coilButton)

                bitMask = CByte(Pow(2, i))
                ' Yellow marks a channel reported as overcurrent; its button stays disabled until
                ' a later refresh reads the status as clear.
                If frmGlobal.realTimeData.p2CoilStatus And bitMask Then

                    coilButton(i).BackColor = Color.Yellow
                    coilButton(i).Enabled = False
                Else

                    coilButton(i).BackColor = myButtonColor
                    coilButton(i).Enabled = Not disableFlag


                End If


            Next


            For i = 0 To UBound(injectorButton)

                bitMask = CByte(Pow(2, i))
                If frmGlobal.realTimeData.p2InjectorStatus And bitMask Then

                    injectorButton(i).BackColor = Color.Yellow
                    injectorButton(i).Enabled = False
                Else

                    injectorButton(i).BackColor = myButtonColor
                    injectorButton(i).Enabled = Not disableFlag

                End If

            Next

            For i = 0 To UBound(digitalOutputbutton)


                If i < 8 Then

                    bitMask = CByte(Pow(2, i))
                    ' Digital buttons are enabled from status alone, regardless of engine speed,
                    ' before the hardware rule below is applied.
                    If (frmGlobal.realTimeData.digitalOutputEnable1 And bitMask) = 0 Then

                        digitalOutputbutton(i).BackColor = Color.Yellow
                        digitalOutputbutton(i).Enabled = False

                    Else

                        digitalOutputbutton(i).BackColor = myButtonColor
                        digitalOutputbutton(i).Enabled = True

                    End If


                Else

                    ' Outputs 9 and 10 use bits 32 and 16 of the second enable byte.
                    If i = 8 Then bitMask = CByte(32)
                    If i = 9 Then bitMask = CByte(16)

                    If (frmGlobal.realTimeData.digitalOutputEnable2 And bitMask) = 0 Then

                        digitalOutputbutton(i).BackColor = Color.Yellow
                        digitalOutputbutton(i).Enabled = False

                    Else

                        digitalOutputbutton(i).BackColor = myButtonColor
                        digitalOutputbutton(i).Enabled = True

                    End If

                End If

            Next i

        End If

        ' With hardwareId 5 or smart coils, digital outputs 7 to 10 (indices 6 to 9) are disabled
        ' and coils 5 to 8 keep the state set above. Otherwise, those coils and their disable
        ' buttons are disabled.
        If (frmGlobal.hardwareId = 5) Or (frmGlobal.engineData.smartCoilEnable = 1) Then

            For i = 6 To 9

                digitalOutputbutton(i).Enabled = False

            Next i


        Else

            For i = 4 To 7

                coilButton(i).Enabled = False
                disableCoilButton(i).Enabled = False

            Next
        End If

        ResumeLayout()

    End Sub

    ''' <summary>
    ''' Toggles one injector's disable bit with Xor: Tag 2 gives mask 4, so 0 becomes 4 and 4
    ''' becomes 0. The fire bitmaps are zeroed so this write does not also pulse an output. The
    ''' caption changes on the next setEnable.
    ''' </summary>
    Private Sub disableInjectorButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim button As Button = DirectCast(sender, Button)
        Dim index As String = CStr(button.Tag)
        Dim bitMask As Byte

        bitMask = CByte(Pow(2, CDbl(index)))

        frmGlobal.diagnosticDisableInjector = CByte(frmGlobal.diagnosticDisableInjector Xor bitMask)

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmEthernet.WriteDiagnosticOutputs()

    End Sub

    ''' <summary>
    ''' Same toggle and write as disableInjectorButtonClick, but for the coil disable bitmap.
    ''' </summary>
    Private Sub disableCoilButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim button As Button = DirectCast(sender, Button)
        Dim index As String = CStr(button.Tag)
        Dim bitMask As Byte

        bitMask = CByte(Pow(2, CDbl(index)))

        frmGlobal.diagnosticDisableCoil = CByte(frmGlobal.diagnosticDisableCoil Xor bitMask)

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmEthernet.WriteDiagnosticOutputs()

    End Sub

    ''' <summary>
    ''' Rebuilds the digital output captions so they follow the current engineData names.
    ''' </summary>
    Public Sub updateForm()

        Dim i As Integer

        For i = 0 To UBound(frmGlobal.engineData.digitalOutputType)

            digitalOutputbutton(i).Text = "Fire #" & CStr(i + 1) & vbNewLine & _
"(" & Trim(frmGlobal.engineData.digitalOutputName(i).nameString) & ")"

        Next

    End Sub
    ''' <summary>
    ''' Replays the last command once. The timer stops itself here and turnAllOff re-arms it after
    ''' the pulse, so a pulse and its repeat never overlap.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles Timer2.Tick

        Select Case repeatTask

            Case 2 'injector
                fireInjector(repeatChannel)

            Case 1 'coil
                fireCoil(repeatChannel)

            Case 3 'digital
                fireDigital(repeatChannel)


        End Select

        Timer2.Enabled = False

    End Sub

    ''' <summary>
    ''' Sends the fixed-advance enable with the fire bitmaps zeroed, so toggling timing never pulses
    ''' an output.
    ''' </summary>
    Private Sub fixedCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If setupFlag Then Exit Sub

        If fixedCheckBox.Checked Then
            frmGlobal.diagnosticFixedAdvanceEnable = 1
        Else
            frmGlobal.diagnosticFixedAdvanceEnable = 0
        End If

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmEthernet.WriteDiagnosticOutputs()

        updateRepeatLabel()

    End Sub

    ''' <summary>
    ''' Converts the typed angle to ECU units and back, then shows the result, so the box displays
    ''' the value that the ECU units represent. A write is made only when the unit value changed,
    ''' with the fire bitmaps zeroed first as elsewhere.
    ''' </summary>
    Private Sub fixedTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If setupFlag Then Exit Sub

        Dim myTextBox As MyTextBox
        Dim newValue As Short

        myTextBox = DirectCast(sender, MyTextBox)

        newValue = frmGlobal.AngleToEcuUnits(CSng(myTextBox.SingleValue))
        fixedText.Text = Format(frmGlobal.EcuUnitsToAngle(newValue), "F1")

        If frmGlobal.diagnosticFixedAdvance <> newValue Then
            frmGlobal.diagnosticFixedAdvance = newValue
            frmGlobal.diagnosticFireCoil = 0
            frmGlobal.diagnosticFireInjector = 0
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0
            frmEthernet.WriteDiagnosticOutputs()

            updateRepeatLabel()
        End If

    End Sub

End Class
