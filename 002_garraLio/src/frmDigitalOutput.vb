''' <summary>
''' Lets the user view and edit the use and the on and off switching points of ten digital outputs,
''' converting each point between ECU units and the units of what the output follows, and writing
''' every change to the ECU through frmEthernet.WriteDigitalArrays. Each row has a use list and two
''' value boxes whose Tags index engineData.digitalOutputValues. SetupWindow rebuilds every list
''' with reBuildCombo and then calls UpdateForm to load names, uses and values. setupFlag is held
''' while the form sets its own controls, so the handlers ignore those changes. unitOf picks the
''' unit from the use, and toDisplay and toEcu both branch on its result, so the three must stay in
''' step.
''' </summary>
Public Class frmDigitalOutput

    Dim windowNumber As Integer
    ''' <summary>
    ''' True while the form is filling its own controls; both change handlers return at once while
    ''' it is set, so loading values never triggers an ECU write.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' One row per digital output (0 to 9): its name, its use, and the on and off points that
    ''' engineData.digitalOutputValues keeps for it at 2 * index and 2 * index + 1.
    ''' </summary>
    Dim nameLabel(9) As Label
    Dim typeCombo(9) As MyComboBox
    Dim onText(9) As MyTextBox
    Dim offText(9) As MyTextBox
    Dim unitLabel(9) As Label

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmDigitalOutputWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        Dim heading As New Label
        heading.Text = "Output                 Use                                                  On                  Off"
        heading.AutoSize = True
        heading.Location = New Point(10, 10)
        Me.Controls.Add(heading)

        Dim i As Integer
        For i = 0 To UBound(typeCombo)
            nameLabel(i) = New Label
            nameLabel(i).AutoSize = True
            nameLabel(i).Location = New Point(10, 38 + i * 27)
            Me.Controls.Add(nameLabel(i))

            typeCombo(i) = New MyComboBox
            typeCombo(i).Tag = i
            typeCombo(i).Width = 220
            typeCombo(i).Location = New Point(90, 35 + i * 27)
            Me.Controls.Add(typeCombo(i))
            AddHandler typeCombo(i).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

            onText(i) = New MyTextBox
            ' The on box gets tag 2 * i and the off box 2 * i + 1, so row 3 uses values 6 and 7;
            ' valueTextLostFocus recovers the row as tag \ 2.
            onText(i).Tag = 2 * i
            offText(i) = New MyTextBox
            offText(i).Tag = 2 * i + 1
            ' Both boxes share the same setup and LostFocus handler, which tells them apart only
            ' by their Tag.
            For Each box As MyTextBox In New MyTextBox() {onText(i), offText(i)}
                box.Width = 70
                box.TextAlign = HorizontalAlignment.Center
                Me.Controls.Add(box)
                AddHandler box.LostFocus, AddressOf valueTextLostFocus
            Next
            onText(i).Location = New Point(320, 35 + i * 27)
            offText(i).Location = New Point(400, 35 + i * 27)

            unitLabel(i) = New Label
            unitLabel(i).AutoSize = True
            unitLabel(i).Location = New Point(480, 38 + i * 27)
            Me.Controls.Add(unitLabel(i))
        Next i

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState
        ' While overrideDisposeFlag is set the close is cancelled and the form is only hidden, so
        ' the same instance is reused by the next SetupWindow.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState

        Dim i As Integer
        For i = 0 To UBound(typeCombo)
            reBuildCombo(i)
        Next i
        UpdateForm()
    End Sub

    ''' <summary>
    ''' Refills the use list of one output from digitalOutputTypeArray (list position = type code)
    ''' and selects its stored use. frmPwm calls it when it hands an output back.
    ''' </summary>
    Public Sub reBuildCombo(ByVal index As Integer)
        ' The caller's flag is saved and restored rather than cleared, so a caller that already
        ' holds setupFlag still holds it after this returns.
        Dim saveFlag As Boolean = setupFlag
        setupFlag = True
        typeCombo(index).Items.Clear()
        Dim j As Integer
        For j = 0 To UBound(digitalOutputTypeArray)
            typeCombo(index).Items.Add(digitalOutputTypeArray(j))
        Next j
        ' The stored use is selected after the refill, because clearing the items drops the
        ' selection.
        selectType(index)
        setupFlag = saveFlag
    End Sub

    ''' <summary>
    ''' A type past the end of the list (a code the ECU keeps for itself) shows an empty, locked box.
    ''' </summary>
    Private Sub selectType(ByVal index As Integer)
        ' If the list has 12 entries, a stored type of 12 shows blank and locked; SelectedIndex -1
        ' is also ignored by typeComboSelectedIndexChanged, so the stored code is not overwritten.
        If engineData.digitalOutputType(index) < typeCombo(index).Items.Count Then
            typeCombo(index).SelectedIndex = engineData.digitalOutputType(index)
            typeCombo(index).Enabled = True
        Else
            typeCombo(index).SelectedIndex = -1
            typeCombo(index).Enabled = False
        End If
    End Sub

    Public Sub UpdateForm()
        setupFlag = True
        Dim i As Integer
        For i = 0 To UBound(typeCombo)
            nameLabel(i).Text = engineData.digitalOutputName(i).nameString
            selectType(i)
            showValues(i)
        Next i
        setupFlag = False
    End Sub

    ''' <summary>
    ''' The on/off points are in the units of what the output follows. Uses with no switching point
    ''' lock both boxes.
    ''' </summary>
    Private Sub showValues(ByVal index As Integer)
        ' An empty unit string marks a use with no switching point, and that locks both boxes.
        Dim unitText As String = unitOf(engineData.digitalOutputType(index))
        unitLabel(index).Text = unitText
        For Each box As MyTextBox In New MyTextBox() {onText(index), offText(index)}
            With box
                .Enabled = (unitText <> "")
                ' RPM points show whole numbers (F0); every other unit shows two decimals (F2).
                .myFormat = IIf(unitText = "RPM", "F0", "F2")
                ' The limits are the full Short range, the range of one stored word, whatever the
                ' unit.
                .myMinValue = -32768
                .myMaxValue = 32767
                ' Inside the With block, .Tag is the box's index into digitalOutputValues, so the
                ' on and off boxes read their own words.
                .myValue = toDisplay(engineData.digitalOutputType(index), engineData.digitalOutputValues(.Tag))
                .Text = .myValue.ToString(.myFormat)
            End With
        Next
    End Sub

    Private Function unitOf(ByVal type As Byte) As String
        Select Case type
            Case DIGITAL_OUTPUT_TYPE_RPM
                Return "RPM"
            Case DIGITAL_OUTPUT_TYPE_AIR, DIGITAL_OUTPUT_TYPE_WATER, DIGITAL_OUTPUT_TYPE_USER_TEMP_1, DIGITAL_OUTPUT_TYPE_USER_TEMP_2
                ' The temperature unit follows the system temperature setting, and the pressure
                ' unit below follows the system pressure setting.
                Return IIf(engineData.systemTempType = TEMPERATURE_TYPE_F, myDegChar & "F", myDegChar & "C")
            Case DIGITAL_OUTPUT_TYPE_MAP
                Return IIf(engineData.systemPressureType = PRESSURE_TYPE_PSI, "psi", "kPa")
            Case DIGITAL_OUTPUT_TYPE_TPS
                Return "%"
            ' Any type code from ANALOG_1 through ANALOG_8 inclusive maps to volts.
            Case DIGITAL_OUTPUT_TYPE_ANALOG_1 To DIGITAL_OUTPUT_TYPE_ANALOG_8
                Return "V"
            Case Else
                Return ""
        End Select
    End Function

    Private Function toDisplay(ByVal type As Byte, ByVal value As Short) As Single
        Select Case unitOf(type)
            ' RPM and unitless words are shown as the stored numbers themselves.
            Case "RPM" : Return value
            ' Negative words are clamped to 0 before the unsigned conversion, so a stored -5 shows
            ' as 0 percent.
            Case "%" : Return EcuUnitsToPercent(CUShort(Math.Max(value, 0S)))
            Case "V" : Return EcuUnitsToVolts(value)
            Case "psi", "kPa" : Return EcuUnitsToPressure(value)
            Case "" : Return value
            ' Case Else takes the two temperature units, the only other strings unitOf returns.
            Case Else : Return EcuUnitsToTemperature(value)
        End Select
    End Function

    Private Function toEcu(ByVal type As Byte, ByVal value As Single) As Short
        Select Case unitOf(type)
            ' Typed RPM is clamped to 0 to 32767: 40000 becomes 32767 and -100 becomes 0.
            Case "RPM" : Return CShort(Math.Max(0, Math.Min(value, 32767)))
            ' The percent value is clamped to 0 to 3000 before conversion.
            Case "%" : Return CShort(PercentToEcuUnits(Math.Max(0, Math.Min(value, 3000))))
            Case "V" : Return CShort(VoltsToEcuUnits(value))
            Case "psi", "kPa" : Return PressureToEcuUnits(value)
            Case "" : Return CShort(value)
            Case Else : Return TemperatureToEcuUnits(value)
        End Select
    End Function

    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim index As Integer = CInt(DirectCast(sender, MyComboBox).Tag)
        Dim value As Integer = typeCombo(index).SelectedIndex
        If value >= 0 And value <> engineData.digitalOutputType(index) Then
            engineData.digitalOutputType(index) = CByte(value)
            frmEthernet.WriteDigitalArrays()
            ' The boxes are redrawn for the new unit under setupFlag; the stored on and off words
            ' are kept unchanged, so the same words are now read in the new use's units.
            setupFlag = True
            showValues(index)
            setupFlag = False
        End If
    End Sub

    Private Sub valueTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim box As MyTextBox = DirectCast(sender, MyTextBox)
        Dim valueIndex As Integer = CInt(box.Tag)
        ' The row is valueIndex \ 2, so tag 7 gives row 3, and the typed value is converted with
        ' that row's current use.
        Dim value As Short = toEcu(engineData.digitalOutputType(valueIndex \ 2), box.myValue)
        ' Only a word that differs from the stored one is written, so leaving a box unedited sends
        ' nothing.
        If value <> engineData.digitalOutputValues(valueIndex) Then
            engineData.digitalOutputValues(valueIndex) = value
            frmEthernet.WriteDigitalArrays()
        End If
    End Sub

End Class
