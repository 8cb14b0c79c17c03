' Menu and toolbar wiring, title text and mode switching for the main window of a program that
' edits and saves engine control unit data. Most click handlers forward to an Open routine that
' runs a window's SetupWindow and then BringToFront, so each window sets itself up before being
' raised. ConfigMonitorBasedOnHardware derives the caption and which extra menus are visible from
' hardwareId and superUserFlag, while SetupBasicMode enables or disables nearly every command at
' once, hiding advanced windows on entry and zeroing the basic-mode trims in engineData on exit.
' Prompts go through myMsgBox, and CheckDataChanged offers an ECU save before a step that could
' lose unsaved edits. All of these routines read and write shared state such as engineData, the
' mode flags and the saveWindow records.
Imports Microsoft.Win32
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are WithEvents fields, which the Handles clauses below need in order to attach their
    ''' click handlers; the later ones are also enabled, hidden, checked or retitled in code by the
    ''' mode and PWM routines.
    ''' </summary>
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dFuel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dIgnition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UpdateFirmware As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetupTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFuelFactors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIgnitionFactor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFuelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FuelButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents IgnitionButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ExportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportFuelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportDesiredLambdaMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportFuelMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportIgnitionMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportDesiredLambdaMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetupYfz As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetEepromMenu As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuRealTimePlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dLambdaDesired As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Menu3dLambdaCorrection As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuFuel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIgnition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDesiredLambda As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLambdaArray As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuAWBcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSADcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuCylinderComp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuIac As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuLambdaControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUserCut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDigitalInputs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuDigitalOutputs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSaveEcuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuPassword As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSetupSensors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUserData As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataAcq As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MenuSystemColors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPeakAndHold As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuBasic As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator12 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MenuPwm As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPwm8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuResetWindowPositions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCloseAllWindows As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEcuNotes As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStrip3 As System.Windows.Forms.ToolStrip
    Friend WithEvents menuSetupUserSensors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDataAcqChannel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAFcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCFcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAIcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuCIcomp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuFuelAngle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuTractionControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSecondaryTables As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu2DGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menu3dGraph As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuEthernetSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuDigitalNames As System.Windows.Forms.ToolStripMenuItem
    '
    '================================================================================================
    '   Display Message Box
    '================================================================================================
    Public Function myMsgBox(ByVal myMessage As String, ByVal myType As myMsgBoxType) As myMsgBoxAnswer
        '
        '   Shows message box in center of window
        '
        Try
            ' Setting Manual means the dialog does not pick its own start position; the message,
            ' type and answer are passed through public members of frmMsg rather than through
            ' ShowDialog arguments.
            frmMsg.StartPosition = FormStartPosition.Manual
            frmMsg.myMessageString = myMessage
            frmMsg.myMessageType = myType
            ' ShowDialog blocks until the dialog closes, so the answer read on the next line is
            ' the one the user gave.
            frmMsg.ShowDialog(Me)
            ' The answer has to be read before Dispose. If anything in the Try block throws, the
            ' function returns the default value of myMsgBoxAnswer and only a debug line is
            ' written.
            myMsgBox = frmMsg.myMessageAnswer
            frmMsg.Dispose()
        Catch ex As Exception
            Debug.Print("myMsgbox Error")
        End Try
    End Function
    ''' <summary>
    ''' The Help menu entry and the toolbar help button both open the same help file through
    ''' OpenBrowserHelpFile.
    ''' </summary>
    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles menuHelpManual.Click

        OpenBrowserHelpFile()

    End Sub
    Private Sub HelpToolStripButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles HelpToolStripButton.Click

        OpenBrowserHelpFile()

    End Sub
    Private Sub MenuRealTimePlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRealTimePlot.Click
        OpenRealTimePlot()
    End Sub
    Private Sub MenuLambdaArray_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MenuLambdaArray.Click
        OpenLambdaArray()
    End Sub
    Private Sub Menu3dLambdaCorrection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dLambdaCorrection.Click
        Open3dLambdaCorrectionPlot()
    End Sub
    Private Sub Menu3dLambdaDesired_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dLambdaDesired.Click
        Open3dLambdaDesiredPlot()
    End Sub
    ''' <summary>
    ''' Refreshes only the windows that are visible. The fuel and ignition grids rerun SetupWindow,
    ''' and the 3-D plots redraw their surfaces, so the screen shows data that has just been loaded
    ''' or changed.
    ''' </summary>
    Sub UpdateOpenWindows()
        '
        '   Update all open windows on screen
        '
        If (frmFuelGrid.Visible) Then
            frmFuelGrid.SetupWindow()
        End If
        If (frmIgnitionGrid.Visible) Then
            frmIgnitionGrid.SetupWindow()
        End If
        If (frm3DFuelPlot.Visible) Then
            frm3DFuelPlot.DrawSurface()
        End If
        If (frm3DIgnitionPlot.Visible) Then
            frm3DIgnitionPlot.DrawSurface()
        End If
        If (frm3dGraph.Visible) Then
            frm3dGraph.DrawSurface()
        End If
    End Sub

    ''' <summary>
    ''' Example: with hardwareId 5 and superUserFlag False, the caption ends in "Smart Coil Mode",
    ''' the PWM 7 and 8 menus are hidden and the extra setup menus stay hidden. With an id not
    ''' listed, such as 9, hardwareId is reset to 0 and the extra menus are shown.
    ''' </summary>
    Public Sub ConfigMonitorBasedOnHardware()
        '
        '   Configures features based on selected options
        '
        Dim temp As Boolean = False

        ' Cases 1 and 4 index modelTypeArray with engineData.modelType, so that value must lie
        ' within the array's bounds or the lookup throws.
        Select Case hardwareId
            Case 1
                Text = mainWindowLabel & " - Model Type: " & modelTypeArray(engineData.modelType)
                temp = True
            Case 0
                Text = mainWindowLabel & " - Full Mode"
            Case 15
                Text = mainWindowLabel & "  - Special Mode"
            Case 2
                Text = mainWindowLabel & "  - Single Cylinder Mode"
            Case 3
                Text = mainWindowLabel & "  - Twin Cylinder Mode"
            Case 4
                Text = mainWindowLabel & " - Model Type: " & modelTypeArray(engineData.modelType)
            Case 5
                Text = mainWindowLabel & " - Smart Coil Mode"
                ' Only this case changes the visibility of the PWM 7 and 8 menus.
                menuPwm7.Visible = False
                menuPwm8.Visible = False
            Case 255
                Text = mainWindowLabel & "  - Offline"
            Case Else
                ' An unrecognised id is overwritten with 0 before the caption is set, so code that
                ' runs later sees the Full Mode id even though the caption reads Unknown Mode.
                hardwareId = 0
                Text = mainWindowLabel & "  - Unknown Mode"
                temp = True
        End Select

        ' Super user overrides the hardware choice, so the extra menus are shown in every mode.
        If superUserFlag = True Then
            temp = True
        End If

        ' The three items are shown or hidden together, and they use the flag worked out above.
        MenuSetupYfz.Visible = temp
        menuBasic.Visible = temp
        ToolStripSeparator12.Visible = temp
    End Sub
    Private Sub menuUserData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUserData.Click
        OpenDataUser()


    End Sub

    Private Sub menuSetupUserSensors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupUserSensors.Click
        OpenDataAcquisitionSetup()
    End Sub

    Private Sub menuDataAcqChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataAcqChannel.Click
        OpenDataAcquisitionChannel()
    End Sub

    ''' <summary>
    ''' Menu click handlers from here down only forward to the matching Open routine, so any change
    ''' to how a window opens belongs in that routine.
    ''' </summary>
    Private Sub menuDataAcq_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataAcq.Click
        OpenDataAcquisition()
    End Sub


    Private Sub MenuUserData1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenDataUser()
    End Sub


    Private Sub menuPeakAndHold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPeakAndHold.Click
        OpenPeakAndHold()
    End Sub

    ''' <summary>
    ''' CheckDataChanged runs before the password dialog so that pending edits can be saved first.
    ''' </summary>
    Private Sub menuBasic_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuBasic.Click
        CheckDataChanged()
        ' basicModeFlag is read after the dialog has closed and been disposed, so whatever the
        ' dialog leaves in that flag decides whether OpenBasic runs.
        frmPassword1.ShowDialog(Me)
        frmPassword1.Dispose()
        If basicModeFlag = True Then
            OpenBasic()
        End If
    End Sub

    ' Offers to save changed settings to the unit's EEPROM before they could be lost.
    Sub CheckDataChanged()
        ' Both conditions are needed: with the unit offline nothing can be saved, and with no
        ' change there is nothing to ask. Answering No leaves dataChangedFlag as it was, so the
        ' same prompt comes back at the next check.
        If ecuOnline And dataChangedFlag Then
            If myMsgBox("Data has changed!" & vbCrLf & "Save to ECU?", myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then
                SaveToEcu()
            End If
        End If
    End Sub

    ''' <summary>
    ''' myFlag True enters basic mode and False leaves it. The single Boolean temp is the inverse of
    ''' myFlag and drives every Enabled assignment below, so the affected commands always switch
    ''' together.
    ''' </summary>
    Public Sub SetupBasicMode(ByVal myFlag As Boolean)
        Dim temp As Boolean

        '
        '   If true then advanced modes are not available (false)
        '
        If myFlag = True Then
            '
            '   Turn on basic menu enable flag
            '
            engineData.basicModeEnable = 1
            temp = False

            ' On entering basic mode the advanced windows are hidden before their menus are
            ' disabled, so none of them stays open with no enabled command to reach it.
            closeAdvancedWindows()

        Else
            temp = True

            '
            '   Turn off basic mode table uploading
            '
            engineData.basicModeEnable = 0

            ' Leaving basic mode zeroes the rev-limit bump and the three fuel and ignition trim
            ' entries, so no basic-mode offsets stay in engineData once advanced editing is back.
            engineData.basicModeRevLimitBump = 0
            engineData.basicModeFuelArray(0) = 0
            engineData.basicModeFuelArray(1) = 0
            engineData.basicModeFuelArray(2) = 0

            engineData.basicModeIgnitionArray(0) = 0
            engineData.basicModeIgnitionArray(1) = 0
            engineData.basicModeIgnitionArray(2) = 0
            '
            '   Close basic form
            '
            frmBasic.Visible = False
            ' The saved-window record at index 36 is also marked closed here.
            saveWindow(36).open = False
        End If
        ' menuBasic and the help commands are not in this list, so they stay usable in basic mode
        ' and the user can still leave it. The Save to ECU toolbar button, ToolStripButton1, is
        ' disabled along with the rest.
        OpenToolStripMenuItem.Enabled = temp
        OpenFuelMenu.Enabled = temp
        OpenIgnitionMenu.Enabled = temp
        ImportFuelMenu.Enabled = temp
        ImportIgnitionMenu.Enabled = temp
        ExportFuelMenu.Enabled = temp
        ExportIgnitionMenu.Enabled = temp
        SaveToolStripMenuItem.Enabled = temp
        SaveToolStripButton.Enabled = temp
        SaveAsToolStripMenuItem.Enabled = temp
        MenuSetupTables.Enabled = temp
        MenuSetupYfz.Enabled = temp
        MenuSetup.Enabled = temp
        menuDataAcq.Enabled = temp
        MenuFuel.Enabled = temp
        MenuIgnition.Enabled = temp
        MenuDesiredLambda.Enabled = temp
        MenuLambdaControl.Enabled = temp
        menuUserCut.Enabled = temp
        Menu3dFuel.Enabled = temp
        Menu3dIgnition.Enabled = temp
        Menu3dLambdaDesired.Enabled = temp
        Menu3dLambdaCorrection.Enabled = temp
        MenuAWBcomp.Enabled = temp
        MenuCylinderComp.Enabled = temp
        MenuDigitalInputs.Enabled = temp
        MenuDigitalOutputs.Enabled = temp
        menuDigitalNames.Enabled = temp
        MenuFuelFactors.Enabled = temp
        MenuIac.Enabled = temp
        MenuIgnitionFactor.Enabled = temp
        MenuLambdaArray.Enabled = temp
        MenuLambdaControl.Enabled = temp
        MenuPassword.Enabled = temp
        MenuRealTimePlot.Enabled = temp
        MenuSADcomp.Enabled = temp
        MenuSaveEcuData.Enabled = temp
        MenuSystemColors.Enabled = temp

        menu2DGraph.Enabled = temp
        menu3dGraph.Enabled = temp

        menuTractionControl.Enabled = temp
        menuPeakAndHold.Enabled = temp

        MenuSetupSensors.Enabled = temp
        menuUserData.Enabled = temp
        menuSetupUserSensors.Enabled = temp

        menuFuelAngle.Enabled = temp

        menuAFcomp.Enabled = temp
        menuAIcomp.Enabled = temp
        menuCFcomp.Enabled = temp
        menuCIcomp.Enabled = temp

        menuPwm1.Enabled = temp
        menuPwm2.Enabled = temp
        menuPwm3.Enabled = temp
        menuPwm4.Enabled = temp
        menuPwm5.Enabled = temp
        menuPwm6.Enabled = temp
        menuPwm7.Enabled = temp
        menuPwm8.Enabled = temp
        MenuPwm.Enabled = temp

        menuEcuNotes.Enabled = temp
        menuSecondaryTables.Enabled = temp

        menuDataAcqChannel.Enabled = temp

        ExportMenuItem.Enabled = temp
        ImportMenuItem.Enabled = temp
        ExportDesiredLambdaMenu.Enabled = temp
        ImportDesiredLambdaMenu.Enabled = temp
        MenuData.Enabled = temp

        UpdateFirmware.Enabled = temp
        ResetEepromMenu.Enabled = temp

        menuCloseAllWindows.Enabled = temp
        menuResetWindowPositions.Enabled = temp
        menuEthernetSetup.Enabled = temp

        OpenToolStripButton.Enabled = temp
        PrintToolStripButton.Enabled = temp
        FuelButton.Enabled = temp
        IgnitionButton.Enabled = temp
        SaveButton.Enabled = temp
        ToolStripButton1.Enabled = temp
    End Sub
    ''' <summary>
    ''' Windows are hidden by setting Visible to False, not closed. The PWM and comp array windows
    ''' and frmBasic are not touched here.
    ''' </summary>
    Public Sub closeAdvancedWindows()
        '
        '   Ecu Maps
        '
        frmFuelGrid.Visible = False
        frmIgnitionGrid.Visible = False
        '
        '   Calibration
        '
        frmSetup.Visible = False
        frmComp.Visible = False
        frmAccel.Visible = False
        frmCylinder.Visible = False
        frmCylinderFuel.Visible = False
        frmAnalog.Visible = False
        frmTables.Visible = False
        '
        '   Digital Inputs and Outputs
        '
        frmDigitalInput.Visible = False
        frmDigitalOutput.Visible = False
        frmDigitalNames.Visible = False
        '
        '   3-D Maps
        '
        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False
        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False
        '
        '   Factors, Only needed for early version of firmware
        '
        frmFuelFactors.Visible = False
        frmIgnitionFactors.Visible = False
        '
        '   Lambda Array
        '
        frmDataAcquisition.Visible = False
        frmIac.Visible = False
        frmLambda.Visible = False
        frmDesiredLambdaGrid.Visible = False
        frmLambdaArray.Visible = False
        frmSensor.Visible = False
        frmDataUser.Visible = False
        frmDataAcquisitionSetup.Visible = False
        frmPeakAndHold.Visible = False

        frm2dGraph.Visible = False
        frm3dGraph.Visible = False

        ' Every entry of frmUserArray is hidden, from index 0 up to its upper bound.
        For x As Integer = 0 To UBound(frmUserArray)
            frmUserArray(x).Visible = False
        Next
    End Sub
    '
    '==============================================
    '   Update Pwm names in menus
    '==============================================
    '
    Public Sub updatePwmMenu()
        ' Output indexes 0 to 7 appear to the user as #1 to #8. Trim removes padding around each
        ' stored name. Example: a name of "Fan   " gives "Digital Output #1 (Fan) - PWM Table".
        menuPwm1.Text = "Digital Output #1 (" & Trim(engineData.digitalOutputName(0).nameString) & ") - PWM Table"
        menuPwm2.Text = "Digital Output #2 (" & Trim(engineData.digitalOutputName(1).nameString) & ") - PWM Table"
        menuPwm3.Text = "Digital Output #3 (" & Trim(engineData.digitalOutputName(2).nameString) & ") - PWM Table"
        menuPwm4.Text = "Digital Output #4 (" & Trim(engineData.digitalOutputName(3).nameString) & ") - PWM Table"
        menuPwm5.Text = "Digital Output #5 (" & Trim(engineData.digitalOutputName(4).nameString) & ") - PWM Table"
        menuPwm6.Text = "Digital Output #6 (" & Trim(engineData.digitalOutputName(5).nameString) & ") - PWM Table"
        menuPwm7.Text = "Digital Output #7 (" & Trim(engineData.digitalOutputName(6).nameString) & ") - PWM Table"
        menuPwm8.Text = "Digital Output #8 (" & Trim(engineData.digitalOutputName(7).nameString) & ") - PWM Table"
    End Sub

    ' Each PWM menu item is checked while its table is enabled.
    Public Sub setupPwmChecks()
        ' The array order matches the pwm table index, so items(i) reflects engineData.pwm(i). Any
        ' nonzero enable value counts as on; for example, an enable of 2 still checks the item.
        Dim items() As ToolStripMenuItem = {menuPwm1, menuPwm2, menuPwm3, menuPwm4, menuPwm5, menuPwm6, menuPwm7, menuPwm8}
        For i As Integer = 0 To 7
            items(i).Checked = (engineData.pwm(i).enable <> 0)
        Next
    End Sub
    Private Sub menuPwm1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm1.Click
        ' The PWM menus pass zero-based indexes 0 to 7 to OpenPwm.
        OpenPwm(0)
    End Sub

    Private Sub menuPwm2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm2.Click
        OpenPwm(1)
    End Sub

    Private Sub menuPwm3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm3.Click
        OpenPwm(2)
    End Sub

    Private Sub menuPwm4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm4.Click
        OpenPwm(3)
    End Sub

    Private Sub menuPwm5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm5.Click
        OpenPwm(4)
    End Sub

    Private Sub menuPwm6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm6.Click
        OpenPwm(5)
    End Sub

    Private Sub menuPwm7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm7.Click
        OpenPwm(6)
    End Sub

    Private Sub menuPwm8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPwm8.Click
        OpenPwm(7)
    End Sub
    ''' <summary>
    ''' index must fall within frmUserArray, because it is used directly as the array index.
    ''' </summary>
    Public Sub openUser(ByVal index As Byte)
        frmUserArray(index).SetupWindow()
        frmUserArray(index).BringToFront()
    End Sub

    ''' <summary>
    ''' A PWM table window opens only when its output is either off or already set to table PWM. Any
    ''' other output type gets a message instead.
    ''' </summary>
    Public Sub OpenPwm(ByVal index As Byte)
        Dim myString As String

        If (engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_OFF) Or (engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_TABLE_PWM) Then
            frmPwmArray(index).SetupWindow()
            frmPwmArray(index).BringToFront()
        Else
            ' Example: index 2 assigned to another output type produces "Digital Output #3 is
            ' currently defined for another use…", because the zero-based index is shown plus one.
            myString = "Digital Output #" & (index + 1) & " is currently defined for another use. Please select a different channel."
            myMsgBox(myString, myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Only visible comp windows have their colours reset. Hidden ones are left as they are.
    ''' </summary>
    Public Sub updateCompAColors()
        For a As Integer = 0 To UBound(frmCompArray)
            If frmCompArray(a).Visible Then
                frmCompArray(a).resetColor()
            End If
        Next
    End Sub

    ''' <summary>
    ''' index is declared without a type, so it arrives as Object and is converted when it is used
    ''' as an array index. The four comp menus below pass 0 to 3.
    ''' </summary>
    Public Sub OpenCompA(ByVal index)
        frmCompArray(index).SetupWindow()
        frmCompArray(index).BringToFront()
    End Sub

    Private Sub menuResetWindowPositions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuResetWindowPositions.Click
        ResetWindowPositions()
    End Sub

    Private Sub menuCloseAllWindows_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCloseAllWindows.Click
        ' After the windows close, saved-window entries 0 to 69 are marked closed and set back to
        ' Normal, so the saved layout no longer records any of them as open, minimised or
        ' maximised. saveWindow therefore needs at least 70 entries.
        CloseAllWindows()

        For x As Integer = 0 To 69
            saveWindow(x).open = False
            saveWindow(x).windowState = FormWindowState.Normal
        Next
    End Sub

    Private Sub menuEcuNotes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEcuNotes.Click

        OpenNotes()

    End Sub

    ' The status bar shows the notes that the unit holds in its extra array.
    Sub SetupEcuNotes()
        ecuNotesLabel.Text = "Ecu Notes: " & arrayData.infoString
    End Sub

    ''' <summary>
    ''' Like the other Open routines, this prepares the notes window with SetupWindow and then
    ''' brings it forward.
    ''' </summary>
    Sub OpenNotes()
        frmNotes.SetupWindow()
        frmNotes.BringToFront()
    End Sub


    ''' <summary>
    ''' Saves straight to the unit without the CheckDataChanged prompt.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        SaveToEcu()
    End Sub


    Private Sub frmMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps ToolStrip3 flush with the right edge on every resize. Example: a client width of
        ' 1000 and a strip width of 120 put the strip's left edge at 880.
        Me.ToolStrip3.Left = Me.ClientSize.Width - Me.ToolStrip3.Width
    End Sub


    Private Sub ToolStripButton1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

        SaveToEcu()

    End Sub

    ''' <summary>
    ''' The four comp menus map to frmCompArray indexes 0 to 3 in the order AF, CF, AI, CI.
    ''' </summary>
    Private Sub menuAFcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAFcomp.Click
        OpenCompA(0)
    End Sub

    Private Sub menuCFcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCFcomp.Click
        OpenCompA(1)
    End Sub

    Private Sub menuAIcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAIcomp.Click
        OpenCompA(2)
    End Sub

    Private Sub menuCIcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCIcomp.Click
        OpenCompA(3)
    End Sub
End Class
