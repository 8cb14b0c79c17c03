' Builds and runs the idle air control settings window: it creates its controls in code, shows the
' idle values held in frmGlobal.engineData, and writes user edits back to that data. Each edit is
' followed by a call to frmEthernet.WriteIdle, but only when the stored value actually changes.
' SetupButtons creates the controls once on Load and then calls loadData. loadData copies
' engineData into the controls and calls UpdateEnable, which enables or disables fields by the
' enable flag and the mode. setupFlag and resetFlag stop the change handlers from writing back
' while code, not the user, is setting control values. The output selection also reassigns entries
' in engineData.digitalOutputType, because the PWM and STAR outputs claim specific digital output
' slots.
Imports System.Windows.Forms

Public Class frmIac
    ''' <summary>
    ''' Key into frmGlobal.saveWindow for this form's saved position, size, state and open flag; set
    ''' to 23 in the constructor.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, the change and lost-focus handlers do nothing, so values that loadData or setup
    ''' code puts into controls are not written back to engineData.
    ''' </summary>
    Dim setupFlag As Boolean
    Public enableCheck As CheckBox
    Dim iacPositionLabel As Label
    ''' <summary>
    ''' Thirteen edit boxes (indexes 0 to 12); each box's Tag holds its index, and that index
    ''' selects the engineData field in myTextBoxLostFocus.
    ''' </summary>
    Dim myText(12) As MyTextBox
    ''' <summary>
    ''' Caption labels paired by index with myText; each text box is placed 150 pixels to the right
    ''' of the label with the same index.
    ''' </summary>
    Dim myLabel(12) As Label
    ''' <summary>
    ''' True when positions are shown as PWM duty percent (0 to 100) rather than raw steps (0 to
    ''' 255); loadData sets it False for STEPPER and STAR output types.
    ''' </summary>
    Dim scaleDataFlag As Boolean
    ''' <summary>
    ''' Index 0 shows current RPM, 1 shows desired RPM, and 2 holds the smaller-font hint placed in
    ''' the bottom-right corner.
    ''' </summary>
    Dim infoLabel(2) As Label
    Dim filterLabel As Label
    Dim filterCombo As MyComboBox
    Dim modeCombo As MyComboBox
    Dim modeLabel As Label
    Dim outputCombo As MyComboBox
    Dim outputLabel As Label
    Dim directionCombo As MyComboBox
    Dim directionLabel As Label
    Dim pwmLabel As Label
    ''' <summary>
    ''' Set just before outputComboSelectedIndexChanged reverts a rejected choice; the
    ''' SelectedIndexChanged event raised by the revert sees it, clears it and does nothing else.
    ''' </summary>
    Dim resetFlag As Boolean

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setupFlag = True
        Me.Text = "Idle Air Control"
        ' Must match the value that frmActivated publishes as windowWithFocus.
        windowNumber = 23
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        ' Publishes this form's window number as the focused window; Deactivate resets it to 0.
        frmGlobal.windowWithFocus = 23
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a user close clears the saved open flag, so a close made by code leaves the window
    ''' flagged to reopen; the window state is saved on every close.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then frmGlobal.saveWindow(windowNumber).open = False
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so its
        ' controls and handlers survive for the next SetupWindow call.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the form again. The saved position and a fixed 585 by 460 client size are applied only
    ''' in Normal state, and the saved state is applied after them. SetupFrame then reloads every
    ''' control under setupFlag.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ClientSize = New Point(585, 460)
        End If
        WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        setupFlag = True
        SetupFrame()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Saves position and size only in Normal state, so a minimized or maximized window does not
    ''' overwrite the last normal bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' Controls are created here rather than in the designer; setupFlag guards the selections and
    ''' check state that SetupButtons sets.
    ''' </summary>
    Private Sub frmIac_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        SetupButtons()
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Shows live values from realTimeData. In PWM mode the raw position is halved to give a
    ''' percent, so a raw 150 displays as 75.0. In step mode the raw value is shown with no
    ''' decimals.
    ''' </summary>
    Public Sub dispalyIacPosition()
        Dim temp As Single
        If scaleDataFlag = True Then
            temp = frmGlobal.realTimeData.iacPosition / 2.0
            iacPositionLabel.Text = "Current Position (PWM duty cycle percent): " & temp.ToString("F1")
        Else
            iacPositionLabel.Text = "Current Position (steps): " & frmGlobal.realTimeData.iacPosition.ToString("F0")
        End If

        infoLabel(0).Text = "Current RPM: " & frmGlobal.realTimeData.iacRpm.ToString("F0")
        infoLabel(1).Text = "Desired RPM: " & frmGlobal.realTimeData.iacDesiredRpm.ToString("F0")
    End Sub

    ''' <summary>
    ''' Creates every control in code and lays it out. Edit rows start at y = 160 and step 30 pixels
    ''' (160, 190, ... 340), with a left column at the enable box's x and a right column at x = 320.
    ''' It ends by filling values through loadData and setting a tab order that follows the visual
    ''' order.
    ''' </summary>
    Private Sub SetupButtons()
        Dim index As Integer
        Dim index2 As Integer
        Dim delta As Single
        ' enable button
        enableCheck = New System.Windows.Forms.CheckBox
        Controls.Add(enableCheck)
        With enableCheck
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf EnableCheckedChanged
        End With
        ' positon start
        iacPositionLabel = New System.Windows.Forms.Label
        Controls.Add(iacPositionLabel)
        With iacPositionLabel
            .AutoSize = True
        End With
        delta = 30.0
        enableCheck.Location = New Point(10, 15)
        iacPositionLabel.Text = "Current Position   "
        iacPositionLabel.Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
        iacPositionLabel.AutoSize = True
        For index = 0 To UBound(infoLabel)
            infoLabel(index) = New System.Windows.Forms.Label
            Controls.Add(infoLabel(index))
            If index = 2 Then
                infoLabel(index).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            Else
                infoLabel(index).Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
            End If

            infoLabel(index).AutoSize = True
        Next

        ' The position and RPM labels are anchored to the client height at load time, 70 pixels
        ' above the bottom, and are stacked 10 pixels apart.
        iacPositionLabel.Location = New Point(10, ClientSize.Height - 70)
        infoLabel(0).Location = New Point(iacPositionLabel.Left, iacPositionLabel.Bottom + 10)
        infoLabel(0).Text = "RPM         "
        infoLabel(1).Location = New Point(iacPositionLabel.Left, infoLabel(0).Bottom + 10)
        infoLabel(1).Text = "Desired RPM"

        index2 = 0
        For index = 0 To UBound(myLabel)
            myLabel(index) = New System.Windows.Forms.Label
            myLabel(index).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            Controls.Add(myLabel(index))
            myLabel(index).AutoSize = True
        Next
        ' Left column top to bottom: update rate (1), gain (0), start position (2), start time
        ' (11), park (3), min (4), max (5); the array order differs from the screen order.
        myLabel(1).Location = New Point(enableCheck.Left, 160.0 + delta * 0.0)
        myLabel(0).Location = New Point(enableCheck.Left, 160.0 + delta * 1.0)
        myLabel(2).Location = New Point(enableCheck.Left, 160.0 + delta * 2.0)
        myLabel(11).Location = New Point(enableCheck.Left, 160.0 + delta * 3.0)
        myLabel(3).Location = New Point(enableCheck.Left, 160.0 + delta * 4.0)
        myLabel(4).Location = New Point(enableCheck.Left, 160.0 + delta * 5.0)
        myLabel(5).Location = New Point(enableCheck.Left, 160.0 + delta * 6.0)
        ' Right column: the two idle RPMs (6, 7), starting RPM (8), TPS (9) and dead band (10).
        ' Row 5 holds the filter combo, and the manual position (12) sits on row 6 at y = 340.
        myLabel(6).Location = New Point(320, 160.0 + delta * 0.0)
        myLabel(7).Location = New Point(320, 160.0 + delta * 1.0)
        myLabel(8).Location = New Point(320, 160.0 + delta * 2.0)
        myLabel(9).Location = New Point(320, 160.0 + delta * 3.0)
        myLabel(10).Location = New Point(320, 160.0 + delta * 4.0)
        myLabel(12).Location = New Point(320, 160.0 + delta * 6.0)


        index2 = 0
        For index = 0 To UBound(myText)
            myText(index) = New MyTextBox
            myText(index).TextAlign = HorizontalAlignment.Center
            ' The Tag lets the single shared LostFocus handler find which field was edited.
            myText(index).Tag = index
            Controls.Add(myText(index))
            AddHandler myText(index).LostFocus, AddressOf myTextBoxLostFocus
            ' Each box takes its label's top, so the label positions must be set before this loop.
            myText(index).Location = New Point(myLabel(index).Left + 150, myLabel(index).Top)

        Next


        filterLabel = New Label
        Controls.Add(filterLabel)
        With filterLabel
            .Text = "RPM Filter"
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        filterCombo = New MyComboBox
        Controls.Add(filterCombo)
        With filterCombo
            ' Matched to a text box width so the filter combo lines up with the other right-column
            ' fields.
            .Width = myText(11).Width
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For index = 0 To UBound(frmGlobal.filterTypeArray)
                .Items.Add(frmGlobal.filterTypeArray(index))
            Next
            ' Set before the handler is attached below, so this initial selection cannot raise a
            ' write.
            .SelectedIndex = frmGlobal.engineData.iacRpmFilterType
        End With
        filterLabel.Location = New Point(myLabel(10).Left, 160.0 + delta * 5.0)
        filterCombo.Location = New Point(filterLabel.Left + 150, filterLabel.Top)
        AddHandler filterCombo.SelectedIndexChanged, AddressOf FilterComboSelectedIndexChanged

        modeLabel = New Label
        Controls.Add(modeLabel)
        With modeLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Text = "Mode:"
        End With
        ' Mode, output and direction combos stack under the enable box, each 10 pixels below the
        ' previous control, with the combo 100 pixels right of its label.
        modeLabel.Location = New Point(enableCheck.Left, enableCheck.Bottom + 10)
        modeCombo = New MyComboBox
        Controls.Add(modeCombo)
        With modeCombo
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Width = 250
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For index = 0 To UBound(frmGlobal.iacModeTypeArray)
                .Items.Add(frmGlobal.iacModeTypeArray(index))
            Next
            .Location = New Point(modeLabel.Left + 100, modeLabel.Top - 2)
            AddHandler .SelectedIndexChanged, AddressOf modeComboSelectedIndexChanged
        End With

        outputLabel = New Label
        Controls.Add(outputLabel)
        With outputLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Text = "Output:"
        End With
        outputLabel.Location = New Point(enableCheck.Left, modeCombo.Bottom + 10)
        outputCombo = New MyComboBox
        Controls.Add(outputCombo)
        With outputCombo
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Width = 250
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For index = 0 To UBound(frmGlobal.iacOutputTypeArray)
                .Items.Add(frmGlobal.iacOutputTypeArray(index))
            Next
            .Location = New Point(outputLabel.Left + 100, outputLabel.Top - 2)
            AddHandler .SelectedIndexChanged, AddressOf outputComboSelectedIndexChanged
        End With

        directionLabel = New Label
        Controls.Add(directionLabel)
        With directionLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Text = "Increase in Position"
        End With
        directionLabel.Location = New Point(enableCheck.Left, outputCombo.Bottom + 10)
        directionCombo = New MyComboBox
        Controls.Add(directionCombo)
        With directionCombo
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Width = 250
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For index = 0 To UBound(frmGlobal.iacDirectionTypeArray)
                .Items.Add(frmGlobal.iacDirectionTypeArray(index))
            Next
            .Location = New Point(outputLabel.Left + 100, directionLabel.Top - 2)
            AddHandler .SelectedIndexChanged, AddressOf directionComboSelectedIndexChanged
        End With

        pwmLabel = New Label
        Controls.Add(pwmLabel)
        With pwmLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .AutoSize = True
        End With
        ' Placed to the right of the output combo, level with the mode row; loadData fills its
        ' text and visibility.
        pwmLabel.Location = New Point(outputCombo.Right + 10, modeLabel.Top)

        ' Must run before loadData because loadData never sets the text of myLabel(6) and
        ' myLabel(7).
        updateUnits()

        loadData()

        ' Tab indexes follow the visual column order instead of the array index order.
        modeCombo.TabIndex = 1
        outputCombo.TabIndex = 2
        directionCombo.TabIndex = 3
        myText(1).TabIndex = 10
        myText(0).TabIndex = 11
        myText(2).TabIndex = 12
        myText(11).TabIndex = 13
        myText(3).TabIndex = 14
        myText(4).TabIndex = 15
        myText(5).TabIndex = 16
        myText(6).TabIndex = 17
        myText(7).TabIndex = 18
        myText(8).TabIndex = 19
        myText(9).TabIndex = 20
        myText(10).TabIndex = 21
        filterCombo.TabIndex = 22
        myText(12).TabIndex = 23
    End Sub
    ''' <summary>
    ''' Stores the selected index as iacPolarity; loadData maps polarity 0 to item 0 and any other
    ''' value to item 1.
    ''' </summary>
    Private Sub directionComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value As Byte

        If setupFlag = False Then
            value = CByte(directionCombo.SelectedIndex)
            If frmGlobal.engineData.iacPolarity <> value Then
                frmGlobal.engineData.iacPolarity = value
                frmEthernet.WriteIdle()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the mode index as iacManualFlag, then calls UpdateEnable so the manual-only and
    ''' automatic-only fields switch state right away.
    ''' </summary>
    Private Sub modeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value As Byte

        If setupFlag = False Then
            value = CByte(modeCombo.SelectedIndex)
            If frmGlobal.engineData.iacManualFlag <> value Then
                frmGlobal.engineData.iacManualFlag = value
                frmEthernet.WriteIdle()
                UpdateEnable()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns True when an output slot is OFF or already holds one of the idle types (STAR,
    ''' STEPPER, IDLE_PWM), so the idle control can take it without displacing another function.
    ''' </summary>
    Private Function checkDigitalOutput(ByVal x As Byte) As Boolean
        If x = frmGlobal.DIGITAL_OUTPUT_TYPE_OFF Or _
            x = frmGlobal.DIGITAL_OUTPUT_TYPE_STAR Or _
            x = frmGlobal.DIGITAL_OUTPUT_TYPE_STEPPER Or _
            x = frmGlobal.DIGITAL_OUTPUT_TYPE_IDLE_PWM Then
            checkDigitalOutput = True
        Else
            checkDigitalOutput = False
        End If
    End Function
    ''' <summary>
    ''' Accepts a new IAC output type only if every digital output slot it needs can be taken. A PWM
    ''' type needs the slot at its own index, STAR needs slots 4 to 7, and STEPPER needs none. On
    ''' acceptance, the type is stored, slots are reassigned and the form is reloaded. On rejection,
    ''' the user is warned and the combo is set back to the stored type.
    ''' </summary>
    Private Sub outputComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim flag As Boolean
        Dim value, index As Byte

        If resetFlag = False Then
            If setupFlag = False Then
                flag = False
                value = CByte(outputCombo.SelectedIndex)
                index = value
                ' For PWM types, the combo index itself is used as the digital output slot index,
                ' so PWM_n checks digitalOutputType at that same index.
                If index >= frmGlobal.IAC_TYPE_PWM_0 And index <= frmGlobal.IAC_TYPE_PWM_7 Then
                    flag = checkDigitalOutput(frmGlobal.engineData.digitalOutputType(value))
                ElseIf index = frmGlobal.IAC_TYPE_STAR Then
                    ' STAR needs all four slots; each check runs only if the earlier ones passed,
                    ' and any slot in use rejects the choice.
                    flag = checkDigitalOutput(frmGlobal.engineData.digitalOutputType(4))
                    If flag Then flag = checkDigitalOutput(frmGlobal.engineData.digitalOutputType(5))
                    If flag Then flag = checkDigitalOutput(frmGlobal.engineData.digitalOutputType(6))
                    If flag Then flag = checkDigitalOutput(frmGlobal.engineData.digitalOutputType(7))
                ElseIf index = frmGlobal.IAC_TYPE_STEPPER Then
                    flag = True
                Else
                    flag = False
                End If

                If flag Then
                    If frmGlobal.engineData.iacType <> value Then
                        frmGlobal.engineData.iacType = value
                        frmEthernet.WriteIdle()

                        fixDigitalOutputs()

                        ' Reloading switches the value boxes between steps and percent to suit the
                        ' new type and updates the PWM frequency label.
                        loadData()
                    End If
                Else
                    ' Setting SelectedIndex below raises this handler again; resetFlag makes that
                    ' second call only clear the flag.
                    resetFlag = True
                    frmMain.myMsgBox("One or more required outputs are already in use!", myMsgBoxType.Ok)
                    outputCombo.SelectedIndex = frmGlobal.engineData.iacType
                End If
            End If
        Else
            resetFlag = False
        End If
    End Sub
    ''' <summary>
    ''' Two passes keep the slot assignments in step with iacType. The first pass frees every slot
    ''' holding IDLE_PWM or STAR. The second claims the slots the current type needs. For example,
    ''' going from PWM_2 to STAR frees slot 2 and sets slots 4 to 7 to STAR.
    ''' </summary>
    Private Sub fixDigitalOutputs()
        Dim flag As Boolean

        ' pass one
        ' remove all idle air control digital outputs
        flag = False
        ' Clearing before assigning ensures that slots left over from the previous type are
        ' released.
        For x = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            If frmGlobal.engineData.digitalOutputType(x) = frmGlobal.DIGITAL_OUTPUT_TYPE_IDLE_PWM Or _
                frmGlobal.engineData.digitalOutputType(x) = frmGlobal.DIGITAL_OUTPUT_TYPE_STAR Then
                frmGlobal.engineData.digitalOutputType(x) = frmGlobal.DIGITAL_OUTPUT_TYPE_OFF
                flag = True
            End If
        Next

        ' pass 2
        ' set up new outputs
        Select Case frmGlobal.engineData.iacType
            Case frmGlobal.IAC_TYPE_STEPPER
                ' nothing to do
            Case frmGlobal.IAC_TYPE_STAR
                frmGlobal.engineData.digitalOutputType(4) = frmGlobal.DIGITAL_OUTPUT_TYPE_STAR
                frmGlobal.engineData.digitalOutputType(5) = frmGlobal.DIGITAL_OUTPUT_TYPE_STAR
                frmGlobal.engineData.digitalOutputType(6) = frmGlobal.DIGITAL_OUTPUT_TYPE_STAR
                frmGlobal.engineData.digitalOutputType(7) = frmGlobal.DIGITAL_OUTPUT_TYPE_STAR
                flag = True
            Case Else
                If frmGlobal.engineData.iacType >= frmGlobal.IAC_TYPE_PWM_0 And _
                    frmGlobal.engineData.iacType <= frmGlobal.IAC_TYPE_PWM_7 Then
                    frmGlobal.engineData.digitalOutputType(frmGlobal.engineData.iacType) = frmGlobal.DIGITAL_OUTPUT_TYPE_IDLE_PWM
                    flag = True
                End If
        End Select


        ' Writes the digital output arrays when any slot was freed or claimed, and refreshes the
        ' digital output window if it is open so it shows the new assignments.
        If flag Then
            frmEthernet.WriteDigitalArrays()
            If frmDigitalOutput.Visible Then
                frmDigitalOutput.UpdateForm()
            End If
        End If
    End Sub

    
    Private Sub FilterComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value As Byte

        ' Same guard-and-compare pattern as the other combos: nothing is written while setupFlag
        ' is set or when the index equals the stored filter type.
        If setupFlag = False Then
            value = CByte(filterCombo.SelectedIndex)
            If frmGlobal.engineData.iacRpmFilterType <> value Then
                frmGlobal.engineData.iacRpmFilterType = value
                frmEthernet.WriteIdle()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies engineData into every control, sets each box's range and number format, and updates
    ''' labels for the current output type. It is called at load, on show, after each text edit and
    ''' after an output change. The combo handlers compare with engineData before writing, so
    ''' reselecting the stored index writes nothing.
    ''' </summary>
    Private Sub loadData()
        Dim units As String
        Dim type As Byte

        If frmGlobal.engineData.iacEnable > 0 Then
            enableCheck.Checked = True
        Else
            enableCheck.Checked = False
        End If
        ' STEPPER and STAR use raw steps; any other type uses PWM percent, which sets the format
        ' and maximum of every position box below.
        If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Or _
            frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR Then
            scaleDataFlag = False
        Else
            scaleDataFlag = True
        End If

        With myText(0)
            .myMinValue = 1.0
            .myMaxValue = 10.0
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.iacGainP
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(1)
            .myMinValue = 0.0
            .myMaxValue = 20.0
            .myFormat = "F2"
            ' The stored rate is in hundredths of a second minus one, so a stored 49 is shown as
            ' 0.50 sec; myTextBoxLostFocus applies the inverse.
            .myValue = (frmGlobal.engineData.iacUpdateRate + 1) / 100.0
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(2)
            .myMinValue = 0.0
            If scaleDataFlag Then
                .myFormat = "F1"
                .myMaxValue = 100.0
                ' In PWM mode the stored units are converted to a percent with a 0 to 100 range;
                ' in step mode the raw value is used with a 0 to 255 range.
                .myValue = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.iacDesiredPositionStart)
            Else
                .myFormat = "F0"
                .myMaxValue = 255.0
                .myValue = frmGlobal.engineData.iacDesiredPositionStart
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(3)
            .myMinValue = 0.0
            If scaleDataFlag Then
                .myFormat = "F1"
                .myMaxValue = 100.0
                .myValue = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.iacDesiredPositionPark)
            Else
                .myFormat = "F0"
                .myMaxValue = 255.0
                .myValue = frmGlobal.engineData.iacDesiredPositionPark
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(4)
            .myMinValue = 0.0
            If scaleDataFlag Then
                .myFormat = "F1"
                .myMaxValue = 100.0
                .myValue = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.iacDesiredPositionMin)
            Else
                .myFormat = "F0"
                .myMaxValue = 255.0
                .myValue = frmGlobal.engineData.iacDesiredPositionMin
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(5)
            .myMinValue = 0.0
            If scaleDataFlag Then
                .myFormat = "F1"
                .myMaxValue = 100.0
                .myValue = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.iacDesiredPositionMax)
            Else
                .myFormat = "F0"
                .myMaxValue = 255.0
                .myValue = frmGlobal.engineData.iacDesiredPositionMax
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(6)
            .myMinValue = 0.0
            .myMaxValue = 20000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.iacIdleRpm0
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(7)
            .myMinValue = 0.0
            .myMaxValue = 20000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.iacIdleRpm1
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(8)
            .myMinValue = 0.0
            .myMaxValue = 20000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.iacRpmStart
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(9)
            .myMinValue = 0.0
            .myMaxValue = 200
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.iacTpsPercent)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(10)
            .myMinValue = 0.0
            .myMaxValue = 1000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.iacRpmDeadBand
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(11)
            .myMinValue = 0.0
            .myMaxValue = 10.0
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.iacStartTime)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With myText(12)
            .myMinValue = 0.0
            If scaleDataFlag Then
                .myFormat = "F1"
                .myMaxValue = 100.0
                .myValue = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.iacDesiredPositionManual)
            Else
                .myFormat = "F0"
                .myMaxValue = 255.0
                .myValue = frmGlobal.engineData.iacDesiredPositionManual
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' Combo selections are restored from engineData after the text values; the handlers
        ' compare with the stored values, so these writes cause no further writes.
        filterCombo.SelectedIndex = frmGlobal.engineData.iacRpmFilterType

        If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Then
            infoLabel(2).Visible = False
        Else
            infoLabel(2).Visible = True
        End If

        modeCombo.SelectedIndex = frmGlobal.engineData.iacManualFlag
        outputCombo.SelectedIndex = frmGlobal.engineData.iacType
        ' Any nonzero polarity maps to the second direction item.
        If frmGlobal.engineData.iacPolarity = 0 Then
            directionCombo.SelectedIndex = 0
        Else
            directionCombo.SelectedIndex = 1
        End If


        type = frmGlobal.engineData.iacType

        ' PWM outputs 0, 1, 4 and 5 show the frequency chosen by pwmFrequencyIndexA; outputs 2, 3,
        ' 6 and 7 use pwmFrequencyIndexB.
        If type = frmGlobal.IAC_TYPE_PWM_0 Or _
            type = frmGlobal.IAC_TYPE_PWM_1 Or _
            type = frmGlobal.IAC_TYPE_PWM_4 Or _
            type = frmGlobal.IAC_TYPE_PWM_5 Then
            units = frmGlobal.pwmFrequencyArray(frmGlobal.engineData.pwmFrequencyIndexA).ToString("F1")
            pwmLabel.Text = "PWM Frequency = " & units & " Hz" & vbCrLf & _
                            "Configure In: " & vbCrLf & _
                            "  - Tuning" & vbCrLf & _
                            "  - Digital Outputs" & vbCrLf & _
                            "  - On/Off Control"
            pwmLabel.Visible = True
        ElseIf type = frmGlobal.IAC_TYPE_PWM_2 Or _
            type = frmGlobal.IAC_TYPE_PWM_3 Or _
            type = frmGlobal.IAC_TYPE_PWM_6 Or _
            type = frmGlobal.IAC_TYPE_PWM_7 Then
            units = frmGlobal.pwmFrequencyArray(frmGlobal.engineData.pwmFrequencyIndexB).ToString("F1")
            pwmLabel.Text = "PWM Frequency = " & units & " Hz" & vbCrLf & _
                            "Configure In: " & vbCrLf & _
                            "  - Tuning" & vbCrLf & _
                            "  - Digital Outputs" & vbCrLf & _
                            "  - On/Off Control"
            pwmLabel.Visible = True
        ElseIf type = frmGlobal.IAC_TYPE_STAR Or _
            type = frmGlobal.IAC_TYPE_STEPPER Then
            pwmLabel.Visible = False
        Else
            units = "Unknow Type"
            pwmLabel.Visible = True
        End If

        ' The unit suffix follows the same STEPPER/STAR test as scaleDataFlag, so the captions
        ' match the value format.
        If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Or _
            frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR Then
            units = " (steps)"
        Else
            units = " (%)"
        End If
        myLabel(1).Text = "Event Update Rate (sec)"
        myLabel(0).Text = "Change in Position per Event"
        myLabel(2).Text = "Position Start" & units
        myLabel(11).Text = "Position Start Time (sec)"
        myLabel(3).Text = "Position Park" & units
        myLabel(4).Text = "Position Min" & units
        myLabel(5).Text = "Position Max" & units
        myLabel(8).Text = "Starting RPM"
        myLabel(9).Text = "Max TPS (%)"
        myLabel(10).Text = "RPM DeadBand"
        myLabel(12).Text = "Manual Position" & units

        myText(0).TabStop = True

        infoLabel(2).Text = "Idle Speed Increase: Configure in Tuning/Digital Inputs:"
        ' Placed after its text is set, so the auto-sized width and height are known when it is
        ' aligned 10 pixels in from the bottom-right corner.
        infoLabel(2).Location = New Point(ClientSize.Width - infoLabel(2).Width - 10, ClientSize.Height - infoLabel(2).Height - 10)

        ' Enable states are refreshed last, after mode and enable values are loaded.
        UpdateEnable()
    End Sub

    ''' <summary>
    ''' Converts the edited value to stored units and writes it only if it differs from the stored
    ''' value. It then reloads the whole form so every box shows the value as stored after
    ''' conversion. CShort rounds to the nearest whole number, with halves going to the even number,
    ''' so 12.5 is stored as 12.
    ''' </summary>
    Private Sub myTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim value As Single
        Dim textBox As MyTextBox
        Dim shortValue As Short

        If setupFlag = False Then
            textBox = CType(sender, MyTextBox)
            index = CInt(textBox.Tag)
            ' The box is looked up by the Tag index in myText, not through the sender, so Tag and
            ' array position must agree.
            value = CType(myText(index).SingleValue, Single)
            shortValue = CShort(value)
            Select Case index
                Case 0
                    If shortValue <> frmGlobal.engineData.iacGainP Then
                        frmGlobal.engineData.iacGainP = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 1
                    ' Clamping to 0.01 to 20 keeps the stored value between 0 and 1999. For
                    ' example, 0.5 sec gives 0.5 * 100 - 1 = 49, and 0.01 gives 0.
                    If value < 0.01 Then value = 0.01
                    If value > 20.0 Then value = 20.0
                    shortValue = CShort(value * 100 - 1)
                    If shortValue <> frmGlobal.engineData.iacUpdateRate Then
                        frmGlobal.engineData.iacUpdateRate = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 2
                    ' In PWM mode the percent is converted back to stored units; in step mode the
                    ' rounded raw value is used as is.
                    If scaleDataFlag Then shortValue = frmGlobal.PwmToEcuUnits(value)
                    If shortValue <> frmGlobal.engineData.iacDesiredPositionStart Then
                        frmGlobal.engineData.iacDesiredPositionStart = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 3
                    If scaleDataFlag Then shortValue = frmGlobal.PwmToEcuUnits(value)
                    If shortValue <> frmGlobal.engineData.iacDesiredPositionPark Then
                        frmGlobal.engineData.iacDesiredPositionPark = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 4
                    If scaleDataFlag Then shortValue = frmGlobal.PwmToEcuUnits(value)
                    If shortValue <> frmGlobal.engineData.iacDesiredPositionMin Then
                        frmGlobal.engineData.iacDesiredPositionMin = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 5
                    If scaleDataFlag Then shortValue = frmGlobal.PwmToEcuUnits(value)
                    If shortValue <> frmGlobal.engineData.iacDesiredPositionMax Then
                        frmGlobal.engineData.iacDesiredPositionMax = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 6
                    If shortValue <> frmGlobal.engineData.iacIdleRpm0 Then
                        frmGlobal.engineData.iacIdleRpm0 = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 7
                    If shortValue <> frmGlobal.engineData.iacIdleRpm1 Then
                        frmGlobal.engineData.iacIdleRpm1 = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 8
                    If shortValue <> frmGlobal.engineData.iacRpmStart Then
                        frmGlobal.engineData.iacRpmStart = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 9
                    ' The TPS percent always goes through PercentToEcuUnits, whatever the output
                    ' type.
                    shortValue = CShort(frmGlobal.PercentToEcuUnits(value))
                    If shortValue <> frmGlobal.engineData.iacTpsPercent Then
                        frmGlobal.engineData.iacTpsPercent = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 10
                    If shortValue <> frmGlobal.engineData.iacRpmDeadBand Then
                        frmGlobal.engineData.iacRpmDeadBand = shortValue
                        frmEthernet.WriteIdle()
                    End If
                Case 11
                    ' Start time is converted from seconds to stored units and then assigned as an
                    ' unsigned short.
                    shortValue = CShort(frmGlobal.TimeToEcuUnits(value))
                    If shortValue <> frmGlobal.engineData.iacStartTime Then
                        frmGlobal.engineData.iacStartTime = CUShort(shortValue)
                        frmEthernet.WriteIdle()
                    End If
                Case 12
                    If scaleDataFlag Then shortValue = frmGlobal.PwmToEcuUnits(value)
                    If shortValue <> frmGlobal.engineData.iacDesiredPositionManual Then
                        frmGlobal.engineData.iacDesiredPositionManual = shortValue
                        frmEthernet.WriteIdle()
                    End If
            End Select
            ' Reloading also re-runs UpdateEnable and shows rounded values, such as 0.50 after 0.5
            ' is entered.
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Saves the new bounds once the user finishes resizing, then repaints.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Used by SetupWindow under setupFlag to refresh every value when the form is shown again.
    ''' </summary>
    Private Sub SetupFrame()
        loadData()
        UpdateEnable()
    End Sub
    ''' <summary>
    ''' Stores the check state as iacEnable (1 or 0), updates which fields are enabled, then writes;
    ''' the setupFlag guard skips the Checked changes made by loadData during setup.
    ''' </summary>
    Private Sub EnableCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag = False Then
            If enableCheck.Checked Then
                frmGlobal.engineData.iacEnable = 1
            Else
                frmGlobal.engineData.iacEnable = 0
            End If
            UpdateEnable()
            frmEthernet.WriteIdle()
        End If
    End Sub

    ''' <summary>
    ''' Disables every edit box, label and the filter combo when idle control is off. When it is on,
    ''' manual mode enables only the manual position (index 12), and other modes enable indexes 0 to
    ''' 11 and disable 12. The mode, output and direction combos are not changed here.
    ''' </summary>
    Public Sub UpdateEnable()
        Dim enable, flag As Boolean

        enable = False
        If frmGlobal.engineData.iacEnable Then enable = True

        For index = 0 To UBound(myText)
            myText(index).Enabled = enable
        Next
        For index = 0 To UBound(myLabel)
            myLabel(index).Enabled = enable
        Next
        filterLabel.Enabled = enable
        filterCombo.Enabled = enable

        If enable Then
            If frmGlobal.engineData.iacManualFlag = frmGlobal.IAC_MODE_MANUAL Then
                flag = True
            Else
                flag = False
            End If
            ' This loop overrides the blanket enable set above, so the manual-or-automatic split
            ' applies only while the feature is enabled.
            For index = 0 To 11
                myLabel(index).Enabled = Not flag
                myText(index).Enabled = Not flag
            Next
            myLabel(12).Enabled = flag
            myText(12).Enabled = flag
        End If

    End Sub

    ''' <summary>
    ''' Rewrites the two idle RPM captions for the temperature unit: type 0 uses Fahrenheit points
    ''' and any other value uses Celsius; the stored RPM values are not changed.
    ''' </summary>
    Public Sub updateUnits()
        If frmGlobal.engineData.systemTempType = 0 Then
            myLabel(6).Text = "Idle RPM at  32 " & frmGlobal.myDegChar & "F"
            myLabel(7).Text = "Idle RPM at 150 " & frmGlobal.myDegChar & "F"
        Else
            myLabel(6).Text = "Idle RPM at  0 " & frmGlobal.myDegChar & "C"
            myLabel(7).Text = "Idle RPM at 65 " & frmGlobal.myDegChar & "C"
        End If
    End Sub
End Class
