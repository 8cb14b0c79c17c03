''' <summary>
''' Shows and edits eight per-coil ignition compensation values, in degrees, that are stored in ECU
''' units in engineData.cylinderCompIgnitionArray. SetupWindow restores the window from saveWindow
''' slot 11 and calls SetupFrame, which lays out the rows and loads each box through
''' EcuUnitsToAngle. It then calls enableCylinderComp, which enables only as many rows as
''' numberOfCoilsAndInjectors reports. When a box loses focus, its value is converted back with
''' AngleToEcuUnits. Only a changed value is stored in the array and followed by
''' frmEthernet.WriteSetupBlock. Activation, deactivation and closing update the shared
''' windowWithFocus and saveWindow entries, and closing hides the form instead of disposing it while
''' overrideDisposeFlag is set.
''' </summary>
Public Class frmCylinder

  ''' <summary>
  ''' Fixed at 11 by the constructor; it is both the index into saveWindow and the value this form
  ''' writes to windowWithFocus.
  ''' </summary>
  Private windowNumber As Integer
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    windowNumber = 11

    Me.Text = "Cylinder Compensation - Ignition "

  End Sub

  Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

    ' Records in the shared windowWithFocus that this form is the active one.
    windowWithFocus = windowNumber

  End Sub
  ''' <summary>
  ''' On deactivation the focus record is set to frmMainWindowNumber rather than left at this form's
  ''' number.
  ''' </summary>
  Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

    '  save the window with focus
    windowWithFocus = frmMainWindowNumber

  End Sub

  Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    ' Other close reasons leave the saved open flag True, so the saved state still marks the
    ' window as open.
    If e.CloseReason = CloseReason.UserClosing Then
      '  Only change the open menu if initiated by user
      saveWindow(windowNumber).open = False
    End If

    ' The window state is saved for every close reason, so SetupWindow can reapply it when the
    ' form is shown again.
    saveWindow(windowNumber).windowState = Me.WindowState

    If overrideDisposeFlag Then

      '  Prevents the window from being disposed
      '  We'll hide it instead so it can be used later

      e.Cancel = True
      ' Cancelling the close and hiding keeps the form object and its controls, so SetupWindow can
      ' show the same instance again.
      Me.Visible = False

    End If

  End Sub

  ''' <summary>
  ''' Set True only while SetupFrame runs inside SetupWindow.
  ''' </summary>
  Dim setupFlag As Boolean

  Public Sub SetupWindow()

    ' Pairs with frmFormClosing, which clears this flag only when the user closes the form.
    saveWindow(windowNumber).open = True

    ' This tests the form's current state, before the saved state is applied below. The client
    ' size is always fixed at 280 by 300, and the saved width and height are not applied here.
    If Me.WindowState = FormWindowState.Normal Then

      Me.Top = saveWindow(windowNumber).top
      Me.Left = saveWindow(windowNumber).left

      Me.ClientSize = New System.Drawing.Point(280, 300)

    End If

    ' Applied after the position, so a saved minimized or maximized state takes over from the
    ' restored bounds.
    Me.WindowState = saveWindow(windowNumber).windowState

    Me.Visible = True

    setupFlag = True

    ' SetupFrame reads the engine data, so reopening the window refreshes every box from the
    ' current array values.
    SetupFrame()

    setupFlag = False

    ' Runs last, after every box holds its value, so rows beyond the coil count are shown but
    ' disabled.
    enableCylinderComp()

  End Sub

  Sub SaveFormPosition()

    '  Save last screen position regardless of the screen status
    If Me.WindowState = FormWindowState.Normal Then

      saveWindow(windowNumber).top = Me.Top
      saveWindow(windowNumber).left = Me.Left
      saveWindow(windowNumber).width = Me.Width
      saveWindow(windowNumber).height = Me.Height

    End If

  End Sub

  Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

    ' ResizeEnd also fires after the user finishes moving the form, so both moves and resizes
    ' update saveWindow.
    SaveFormPosition()
    Me.Refresh()

  End Sub

  Private Sub SetupFrame()

    Me.MyFrameBox2.Location = New Point(10, 10)
    ' The frame is inset 10 pixels on each side; with the 280 by 300 client area from SetupWindow
    ' it becomes 260 by 280.
    Me.MyFrameBox2.Size = New Point(Me.ClientSize.Width - 20, Me.ClientSize.Height - 20)

    Me.MyFrameBox2.Text = "Ignition - (Degrees) "
    Me.MyFrameBox2.Font = New Font("Arial", fontSize8, FontStyle.Regular)

    Label17.Text = "(Positive Degrees Advance Timing)"


    'Setup labels
    Label9.Text = "Coil #1"
    Label10.Text = "Coil #2"
    Label11.Text = "Coil #3"
    Label12.Text = "Coil #4"
    Label13.Text = "Coil #5"
    Label14.Text = "Coil #6"
    Label15.Text = "Coil #7"
    Label16.Text = "Coil #8"


    'Setup label fonts
    Label9.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label10.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label11.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label12.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label13.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label14.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label15.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Label16.Font = New Font("Arial", fontSize8, FontStyle.Regular)

    Dim labelSpacingX As Integer = 30
    Dim labelSpacingY As Integer = 10
    Dim labelOffsetY As Integer = 30

    'Setup Label Locations
    Label9.Location = New Point(labelSpacingX, labelSpacingY + (1 * labelOffsetY))
    Label10.Location = New Point(labelSpacingX, labelSpacingY + (2 * labelOffsetY))
    Label11.Location = New Point(labelSpacingX, labelSpacingY + (3 * labelOffsetY))
    Label12.Location = New Point(labelSpacingX, labelSpacingY + (4 * labelOffsetY))
    Label13.Location = New Point(labelSpacingX, labelSpacingY + (5 * labelOffsetY))
    Label14.Location = New Point(labelSpacingX, labelSpacingY + (6 * labelOffsetY))
    Label15.Location = New Point(labelSpacingX, labelSpacingY + (7 * labelOffsetY))
    Label16.Location = New Point(labelSpacingX, labelSpacingY + (8 * labelOffsetY))

    ' Places the advance note at the top of the frame, above the first coil row at y 40.
    Label17.Location = New Point(5, 15)

    Dim textBoxSpacingX As Integer = 100
    ' From here on, row n's text box is at y = 10 - LabelToTextBoxOffset + 30n, offset from its
    ' label by LabelToTextBoxOffset.
    labelSpacingY -= LabelToTextBoxOffset

    'Setup Textbox Locations
    With MyTextBox9
      .Location = New Point(textBoxSpacingX, labelSpacingY + (1 * labelOffsetY))
      ' Array index 0 is Coil #1. Each following box reads the next index, up to index 7 for Coil
      ' #8.
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(0))
      .Text = .myValue.ToString(.myFormat)
      ' Every box gets the same limits of minus 20 to plus 20 degrees, matching the note that
      ' positive values advance timing.
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox10
      .Location = New Point(textBoxSpacingX, labelSpacingY + (2 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(1))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox11
      .Location = New Point(textBoxSpacingX, labelSpacingY + (3 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(2))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox12
      .Location = New Point(textBoxSpacingX, labelSpacingY + (4 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(3))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox13
      .Location = New Point(textBoxSpacingX, labelSpacingY + (5 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(4))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox14
      .Location = New Point(textBoxSpacingX, labelSpacingY + (6 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(5))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox15
      .Location = New Point(textBoxSpacingX, labelSpacingY + (7 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(6))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    With MyTextBox16
      .Location = New Point(textBoxSpacingX, labelSpacingY + (8 * labelOffsetY))
      .myValue = EcuUnitsToAngle(engineData.cylinderCompIgnitionArray(7))
      .Text = .myValue.ToString(.myFormat)
      .myMaxValue = 20.0!
      .myMinValue = -20.0!
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

  End Sub

  Private Sub MyTextBox9_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox9.LostFocus

    ' The degree value is converted back to ECU units as an Int16 before it is compared with the
    ' stored entry.
    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox9.SingleValue))

    ' Because the comparison uses ECU units, an edit that converts to the stored value sends
    ' nothing.
    If engineData.cylinderCompIgnitionArray(0) <> temp Then

      engineData.cylinderCompIgnitionArray(0) = temp
      ' WriteSetupBlock is called once for each changed box, as soon as that box loses focus.
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox10_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox10.LostFocus

    ' Same pattern as MyTextBox9, for array index 1.
    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox10.SingleValue))

    If engineData.cylinderCompIgnitionArray(1) <> temp Then

      engineData.cylinderCompIgnitionArray(1) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox11_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox11.LostFocus

    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox11.SingleValue))

    If engineData.cylinderCompIgnitionArray(2) <> temp Then

      engineData.cylinderCompIgnitionArray(2) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox12_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox12.LostFocus

    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox12.SingleValue))

    If engineData.cylinderCompIgnitionArray(3) <> temp Then

      engineData.cylinderCompIgnitionArray(3) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox13_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox13.LostFocus

    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox13.SingleValue))

    If engineData.cylinderCompIgnitionArray(4) <> temp Then

      engineData.cylinderCompIgnitionArray(4) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox14_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox14.LostFocus

    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox14.SingleValue))

    If engineData.cylinderCompIgnitionArray(5) <> temp Then

      engineData.cylinderCompIgnitionArray(5) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox15_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox15.LostFocus

    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox15.SingleValue))

    If engineData.cylinderCompIgnitionArray(6) <> temp Then

      engineData.cylinderCompIgnitionArray(6) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  Private Sub MyTextBox16_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyTextBox16.LostFocus

    ' Same pattern, for the last entry, array index 7 (Coil #8).
    Dim temp As Int16 = AngleToEcuUnits(Convert.ToSingle(MyTextBox16.SingleValue))

    If engineData.cylinderCompIgnitionArray(7) <> temp Then

      engineData.cylinderCompIgnitionArray(7) = temp
      frmEthernet.WriteSetupBlock()

    End If

  End Sub

  ''' <summary>
  ''' Public, so other code can re-run it when the coil count changes, without rebuilding the
  ''' layout.
  ''' </summary>
  Public Sub enableCylinderComp()

    Me.SuspendLayout()
    ' Refreshes numberOfCoilsAndInjectors before the thresholds below read it.
    computeNumberOfCoilsAndInjectors()

    Debug.Print("enableCylinder " & CStr(numberOfCoilsAndInjectors))

    ' Every row is disabled first, so a lower count turns off rows that an earlier call had
    ' enabled.
    Label9.Enabled = False
    Label10.Enabled = False
    Label11.Enabled = False
    Label12.Enabled = False
    Label13.Enabled = False
    Label14.Enabled = False
    Label15.Enabled = False
    Label16.Enabled = False

    MyTextBox9.Enabled = False
    MyTextBox10.Enabled = False
    MyTextBox11.Enabled = False
    MyTextBox12.Enabled = False
    MyTextBox13.Enabled = False
    MyTextBox14.Enabled = False
    MyTextBox15.Enabled = False
    MyTextBox16.Enabled = False

    ' The checks are cumulative. A count of 4 enables rows 1 to 4 (MyTextBox9 to MyTextBox12), a
    ' count of 0 or less leaves all rows disabled, and any count above 8 enables all eight.
    If numberOfCoilsAndInjectors >= 1 Then
      Label9.Enabled = True
      MyTextBox9.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 2 Then
      Label10.Enabled = True
      MyTextBox10.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 3 Then
      Label11.Enabled = True
      MyTextBox11.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 4 Then
      Label12.Enabled = True
      MyTextBox12.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 5 Then
      Label13.Enabled = True
      MyTextBox13.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 6 Then
      Label14.Enabled = True
      MyTextBox14.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 7 Then
      Label15.Enabled = True
      MyTextBox15.Enabled = True
    End If

    If numberOfCoilsAndInjectors >= 8 Then
      Label16.Enabled = True
      MyTextBox16.Enabled = True
    End If

    ' Ends the layout suspension started above, so the enable changes are applied in a single
    ' layout pass.
    Me.ResumeLayout()

  End Sub

End Class
