''' <summary>
''' Lets the user view and edit the use and the fixed advance of seven digital inputs held in
''' engineData, sending each change straight to the ECU through frmEthernet.WriteDigitalArrays. The
''' constructor builds one row of controls per input and puts the row index in each control's Tag,
''' so the two shared change handlers can tell which row fired. SetupWindow fills the use lists and
''' then calls UpdateForm, which loads names, uses and advances from engineData into the controls.
''' setupFlag stays True while the form sets its own controls, so only changes the user makes are
''' written back.
''' </summary>
Public Class frmDigitalInput

    Dim windowNumber As Integer
    ''' <summary>
    ''' True while the form is filling its own controls; both change handlers return at once while
    ''' it is set, so loading values never triggers an ECU write.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' One row per digital input (0 to 6): its name, its use and the advance that a fixed advance
    ''' input holds.
    ''' </summary>
    Dim nameLabel(6) As Label
    Dim typeCombo(6) As MyComboBox
    Dim advanceText(6) As MyTextBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        windowNumber = frmDigitalInputWindowNumber
        Me.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)

        Dim heading As New Label
        heading.Text = "Input                  Use                                                  Fixed Advance (deg)"
        heading.AutoSize = True
        heading.Location = New Point(10, 10)
        Me.Controls.Add(heading)

        Dim i As Integer
        ' UBound(typeCombo) is 6, giving seven rows 27 pixels apart; labels sit 3 pixels lower
        ' than the boxes so their text lines up.
        For i = 0 To UBound(typeCombo)
            nameLabel(i) = New Label
            nameLabel(i).AutoSize = True
            nameLabel(i).Location = New Point(10, 38 + i * 27)
            Me.Controls.Add(nameLabel(i))

            typeCombo(i) = New MyComboBox
            ' The Tag holds the row index, which the handlers read back with CInt to find the
            ' input that changed.
            typeCombo(i).Tag = i
            typeCombo(i).Width = 220
            typeCombo(i).Location = New Point(90, 35 + i * 27)
            Me.Controls.Add(typeCombo(i))
            AddHandler typeCombo(i).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

            advanceText(i) = New MyTextBox
            advanceText(i).Tag = i
            advanceText(i).Width = 70
            advanceText(i).TextAlign = HorizontalAlignment.Center
            advanceText(i).Location = New Point(330, 35 + i * 27)
            Me.Controls.Add(advanceText(i))
            ' The advance is taken when the box loses focus, so it is written once the user leaves
            ' the box.
            AddHandler advanceText(i).LostFocus, AddressOf advanceTextLostFocus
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
        ' the same instance and its controls are reused by the next SetupWindow.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Places the window, refills every use list from digitalInputTypeArray (the list position is
    ''' the type code) and shows the stored values.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True        'Note needs to be done after windowState

        ' The lists are cleared and refilled under setupFlag, because clearing a list changes its
        ' SelectedIndex and raises the change event.
        setupFlag = True
        Dim i As Integer, j As Integer
        For i = 0 To UBound(typeCombo)
            typeCombo(i).Items.Clear()
            For j = 0 To UBound(digitalInputTypeArray)
                typeCombo(i).Items.Add(digitalInputTypeArray(j))
            Next j
        Next i
        setupFlag = False
        UpdateForm()
    End Sub

    ''' <summary>
    ''' Shows names, uses and advances from engineData. A type past the end of the list (a code the
    ''' ECU keeps for itself) shows an empty, locked box.
    ''' </summary>
    Public Sub UpdateForm()
        setupFlag = True
        Dim i As Integer
        For i = 0 To UBound(typeCombo)
            nameLabel(i).Text = engineData.digitalInputName(i).nameString
            ' If the list has 5 entries, a stored type of 5 or more is shown blank and locked, and
            ' the stored code stays as it is.
            If engineData.digitalInputType(i) < typeCombo(i).Items.Count Then
                typeCombo(i).SelectedIndex = engineData.digitalInputType(i)
                typeCombo(i).Enabled = True
            Else
                typeCombo(i).SelectedIndex = -1
                typeCombo(i).Enabled = False
            End If
            With advanceText(i)
                ' The box limits come from the ECU's ignition angle limits, converted to degrees
                ' in the same way as the value.
                .myMinValue = EcuUnitsToAngle(engineData.ignitionAngleMin)
                .myMaxValue = EcuUnitsToAngle(engineData.ignitionAngleMax)
                .myValue = EcuUnitsToAngle(engineData.digitalInputFixedAdvance(i))
                .Text = .myValue.ToString(.myFormat)
                ' The advance box is editable only when the input's use is fixed advance.
                .Enabled = (engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_FIXED_ADVANCE)
            End With
        Next i
        setupFlag = False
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

    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim index As Integer = CInt(DirectCast(sender, MyComboBox).Tag)
        Dim value As Integer = typeCombo(index).SelectedIndex
        ' A negative index (nothing selected) or the type already stored is ignored, so no write
        ' is sent when nothing changed.
        If value >= 0 And value <> engineData.digitalInputType(index) Then
            engineData.digitalInputType(index) = CByte(value)
            ' The write's result is not checked, so engineData keeps the new type even if the ECU
            ' does not answer OK.
            frmEthernet.WriteDigitalArrays()
            advanceText(index).Enabled = (engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_FIXED_ADVANCE)
        End If
    End Sub

    Private Sub advanceTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim index As Integer = CInt(DirectCast(sender, MyTextBox).Tag)
        ' The degrees in the box are converted back to ECU units; only a value that differs from
        ' the stored one is written, so tabbing through the boxes sends nothing.
        Dim value As Short = AngleToEcuUnits(advanceText(index).myValue)
        If value <> engineData.digitalInputFixedAdvance(index) Then
            engineData.digitalInputFixedAdvance(index) = value
            frmEthernet.WriteDigitalArrays()
        End If
    End Sub

End Class
