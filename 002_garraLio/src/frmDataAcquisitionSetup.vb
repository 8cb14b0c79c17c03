''' <summary>
''' Edits the user inputs for data acquisition: eight analog rows and four frequency rows, each with
''' a name, a scale, an offset (analog rows only) and a filter, beside the live input and its scaled
''' value. The constructor builds every row's controls and stores the row number in each control's
''' Tag, so the shared handlers know which channel changed. SetupWindow fills the filter lists, then
''' loadData loads the rest and calls UpdateAnalogValues, with setupFlag raised while controls are
''' set. Names, scales and offsets are stored when a box loses focus and sent with
''' frmEthernet.WriteUserData, as is the frequency enable. Filter choices go out with
''' WriteSetupBlock.
''' </summary>
Public Class frmDataAcquisitionSetup

    Dim windowNumber As Integer
    ''' <summary>
    ''' Raised while SetupWindow and loadData set controls from engineData, so the focus, check box
    ''' and combo handlers do not write those values back.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Rows 0 to 7 are the analog channels and rows 8 to 11 the frequency channels 0 to 3. Each has
    ''' a name, a scale, an offset (analog only), a filter, and its live reading and scaled value.
    ''' </summary>
    Private Const FREQ_ROW As Integer = 8
    ''' <summary>
    ''' Name, scale, filter and both label arrays have twelve rows. Only analog rows have an offset,
    ''' so offsetText is indexed 0 to 7.
    ''' </summary>
    Dim nameText(11) As MyStringBox
    Dim scaleText(11) As MyTextBox
    Dim offsetText(7) As MyTextBox
    Dim filterCombo(11) As MyComboBox
    Dim liveLabel(11) As Label
    Dim valueLabel(11) As Label
    Dim frequencyEnable As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmDataAcquisitionSetupWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        Dim heading As New Label
        heading.Text = "Name              Scale          Offset          Filter                         Input                 Value"
        heading.AutoSize = True
        heading.Location = New Point(10, 10)
        Me.Controls.Add(heading)

        frequencyEnable = New CheckBox
        frequencyEnable.Text = "Enable Frequency Inputs"
        frequencyEnable.AutoSize = True
        ' y = 35 + 8 × 26 = 243, the slot left free by moving the frequency rows down one row.
        frequencyEnable.Location = New Point(10, 35 + FREQ_ROW * 26)
        Me.Controls.Add(frequencyEnable)
        AddHandler frequencyEnable.CheckedChanged, AddressOf frequencyEnableCheckChanged

        For i As Integer = 0 To 11
            ' Rows step 26 px from 35, and frequency rows get 26 px more: analog row 7 sits at
            ' 217, the check box at 243 and frequency row 8 at 269.
            Dim y As Integer = 35 + i * 26 + IIf(i >= FREQ_ROW, 26, 0)
            nameText(i) = New MyStringBox
            nameText(i).Tag = i
            ' Eight characters, the length userDataLostFocus pads or cuts every name to.
            nameText(i).MaxLength = 8
            nameText(i).Width = 80
            nameText(i).Location = New Point(10, y)
            Me.Controls.Add(nameText(i))
            AddHandler nameText(i).LostFocus, AddressOf userDataLostFocus

            scaleText(i) = New MyTextBox
            scaleText(i).Tag = i
            scaleText(i).Location = New Point(100, y)
            If i < FREQ_ROW Then
                offsetText(i) = New MyTextBox
                offsetText(i).Tag = i
                offsetText(i).Location = New Point(175, y)
            End If
            ' On frequency rows Math.Min keeps the index in range and yields offsetText(7), which
            ' is already on the form.
            For Each box As MyTextBox In New MyTextBox() {scaleText(i), offsetText(Math.Min(i, 7))}
                box.Width = 65
                box.TextAlign = HorizontalAlignment.Center
                box.myFormat = "F3"
                box.myMinValue = -10000
                box.myMaxValue = 10000
                ' Only a new box has no parent. offsetText(7) is therefore not added again or
                ' given a second LostFocus handler on rows 8 to 11; its format and limits are only
                ' set again to the same values.
                If box.Parent Is Nothing Then
                    Me.Controls.Add(box)
                    AddHandler box.LostFocus, AddressOf userDataLostFocus
                End If
            Next

            filterCombo(i) = New MyComboBox
            filterCombo(i).Tag = i
            filterCombo(i).Width = 100
            filterCombo(i).Location = New Point(250, y)
            Me.Controls.Add(filterCombo(i))
            AddHandler filterCombo(i).SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged

            liveLabel(i) = New Label
            liveLabel(i).AutoSize = True
            liveLabel(i).Location = New Point(370, y + 3)
            Me.Controls.Add(liveLabel(i))
            valueLabel(i) = New Label
            valueLabel(i).AutoSize = True
            valueLabel(i).Location = New Point(460, y + 3)
            Me.Controls.Add(valueLabel(i))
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

        setupFlag = True
        For i As Integer = 0 To 11
            ' The list is rebuilt on every SetupWindow. Clear and the SelectedIndex assignment
            ' both raise SelectedIndexChanged, which setupFlag keeps from writing.
            filterCombo(i).Items.Clear()
            For Each item As String In filterTypeArray
                filterCombo(i).Items.Add(item)
            Next
            Dim filter As Byte = If(i < FREQ_ROW, engineData.analogChannelFilter(i), engineData.frequencyChannelFilter(i Mod FREQ_ROW))
            ' A stored filter past the end of the list shows no selection. The handler ignores -1,
            ' so the stored value stays until the user picks one.
            filterCombo(i).SelectedIndex = IIf(filter <= UBound(filterTypeArray), filter, -1)
        Next
        setupFlag = False
        loadData()
    End Sub

    ''' <summary>
    ''' Shows names, scales and offsets from engineData.
    ''' </summary>
    Private Sub loadData()
        setupFlag = True
        ' Set under setupFlag because frequencyEnableCheckChanged calls loadData, and would
        ' otherwise run again and resend.
        frequencyEnable.Checked = (engineData.frequencyChannelEnable <> 0)
        For i As Integer = 0 To 11
            If i < FREQ_ROW Then
                nameText(i).Text = engineData.analogChannelName(i).nameString.Trim
                scaleText(i).myValue = engineData.analogChannelScale(i).calValue
                offsetText(i).myValue = engineData.analogChannelOffset(i).calValue
                ' The text is written from myValue with the box's own format, so the shown value
                ' matches what userDataLostFocus will compare.
                offsetText(i).Text = offsetText(i).myValue.ToString(offsetText(i).myFormat)
            Else
                nameText(i).Text = engineData.frequencyChannelName(i - FREQ_ROW).nameString.Trim
                scaleText(i).myValue = engineData.frequencyChannelScale(i - FREQ_ROW).calValue
                ' Only the frequency rows follow the enable; analog rows always stay editable.
                nameText(i).Enabled = frequencyEnable.Checked
                scaleText(i).Enabled = frequencyEnable.Checked
                filterCombo(i).Enabled = frequencyEnable.Checked
            End If
            scaleText(i).Text = scaleText(i).myValue.ToString(scaleText(i).myFormat)
        Next
        setupFlag = False
        ' The live labels are filled straight away, so a new window does not show empty readings.
        UpdateAnalogValues()
    End Sub

    ''' <summary>
    ''' Live: the input (volts or Hz) and the scaled value, as CalUserData computes them from the
    ''' last real-time reply.
    ''' </summary>
    Public Sub UpdateAnalogValues()
        For i As Integer = 0 To 11
            If i < FREQ_ROW Then
                ' Analog inputs are shown in volts to three decimals, frequency inputs in Hz to
                ' one, and scaled values to two.
                liveLabel(i).Text = realTimeData.userAnalog(i).cal.ToString("F3") & " V"
                valueLabel(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
            Else
                liveLabel(i).Text = realTimeData.digitalInputFrequency(i - FREQ_ROW).cal.ToString("F1") & " Hz"
                valueLabel(i).Text = realTimeData.digitalInputFrequency(i - FREQ_ROW).userValue.ToString("F2")
            End If
        Next
    End Sub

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

    ''' <summary>
    ''' Stores the row's name (eight characters, padded as frmDigitalNames does), scale and offset,
    ''' each with its byte form, and sends the user data when any of them changed.
    ''' </summary>
    Private Sub userDataLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        ' The Tag gives the row, whichever of its boxes lost focus. All fields of that row are
        ' then compared and stored together.
        Dim i As Integer = CInt(DirectCast(sender, Control).Tag)
        Dim nameStr As String = Trim(nameText(i).Text)
        ' The name is trimmed, then padded to eight or cut to the first eight, so "Boost pressure"
        ' stores "Boost pr". Comparing this padded form with the stored one means an unchanged
        ' name is not counted as a change.
        If Len(nameStr) < 8 Then nameStr = pad(nameStr, 8) Else nameStr = Microsoft.VisualBasic.Left(nameStr, 8)
        Dim changedFlag As Boolean = False
        If i < FREQ_ROW Then
            With engineData
                If .analogChannelName(i).nameString <> nameStr Then
                    .analogChannelName(i).nameString = nameStr
                    .analogChannelName(i).nameArray = StringToByteArray(nameStr)
                    changedFlag = True
                End If
                ' Scale and offset are stored as a pair, each with its SingleToByteArray bytes,
                ' whenever either one differs.
                If .analogChannelScale(i).calValue <> scaleText(i).myValue Or .analogChannelOffset(i).calValue <> offsetText(i).myValue Then
                    .analogChannelScale(i).calValue = scaleText(i).myValue
                    .analogChannelScale(i).calArray = SingleToByteArray(scaleText(i).myValue)
                    .analogChannelOffset(i).calValue = offsetText(i).myValue
                    .analogChannelOffset(i).calArray = SingleToByteArray(offsetText(i).myValue)
                    changedFlag = True
                End If
            End With
        Else
            With engineData
                If .frequencyChannelName(i - FREQ_ROW).nameString <> nameStr Then
                    .frequencyChannelName(i - FREQ_ROW).nameString = nameStr
                    .frequencyChannelName(i - FREQ_ROW).nameArray = StringToByteArray(nameStr)
                    changedFlag = True
                End If
                If .frequencyChannelScale(i - FREQ_ROW).calValue <> scaleText(i).myValue Then
                    .frequencyChannelScale(i - FREQ_ROW).calValue = scaleText(i).myValue
                    .frequencyChannelScale(i - FREQ_ROW).calArray = SingleToByteArray(scaleText(i).myValue)
                    changedFlag = True
                End If
            End With
        End If
        ' Nothing is sent when no field of the row differs from engineData. The channel window is
        ' refreshed so a renamed channel shows its new label there.
        If changedFlag Then
            frmEthernet.WriteUserData()
            If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
        End If
    End Sub

    Private Sub frequencyEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        ' Stored as 1 or 0.
        engineData.frequencyChannelEnable = IIf(frequencyEnable.Checked, 1, 0)
        frmEthernet.WriteUserData()
        ' Reloading greys out or enables the frequency rows to match. The Checked assignment
        ' inside loadData is under setupFlag, so this handler does not run again.
        loadData()
    End Sub

    ''' <summary>
    ''' The channel filters travel in the setup block.
    ''' </summary>
    Private Sub filterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim i As Integer = CInt(DirectCast(sender, MyComboBox).Tag)
        ' -1 occurs while the list is being cleared, or when the stored filter was out of range.
        If filterCombo(i).SelectedIndex < 0 Then Exit Sub
        If i < FREQ_ROW Then
            engineData.analogChannelFilter(i) = CByte(filterCombo(i).SelectedIndex)
        Else
            engineData.frequencyChannelFilter(i - FREQ_ROW) = CByte(filterCombo(i).SelectedIndex)
        End If
        WriteSetupBlock()
    End Sub

End Class
