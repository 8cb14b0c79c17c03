' Polls the ECU on each Timer1 tick through frmEthernet and refreshes the status bar and open
' child windows from the values it reads, spreading the window refreshes over five ticks with
' Timer1Count. When a read fails, a hello probe decides whether it was only a missed frame or a
' lost connection, and on a lost connection the user is offered a reconnect through FindEcuQuick.
' The status bar is rebuilt from the global realTimeData, engineData and mode flags, and
' change-tracking fields (ecuOnlineOld, dataChangedFlagOld) limit repainting to real changes.
' Delay and Delay1 wait in busy loops that count ticks of Timer2 and Timer3 while pumping
' messages. The marker and add/multiply toolstrips store a table slot in each text box's Tag, so
' the LostFocus handlers write edits back to the slot that SetupAddMultSmooth chose.
Partial Public Class frmMain
   Inherits System.Windows.Forms.Form

   Friend WithEvents StatusBarLabel1 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents StatusBarLabel2 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents StatusBarLabel3 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents Timer2 As System.Windows.Forms.Timer
   Friend WithEvents StatusBarLabel4 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents StatusBarLabel5 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
   Friend WithEvents MarkerButton1 As System.Windows.Forms.ToolStripButton
   Friend WithEvents MarkerButton2 As System.Windows.Forms.ToolStripButton
   Friend WithEvents MarkerButton3 As System.Windows.Forms.ToolStripButton
   Friend WithEvents MarkerButton4 As System.Windows.Forms.ToolStripButton
   Friend WithEvents ToolStrip2 As System.Windows.Forms.ToolStrip
   Friend WithEvents StatusBarLabel6 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
   Friend WithEvents Timer3 As System.Windows.Forms.Timer

   ''' <summary>
   ''' Counts 10 ms Timer3 ticks for Delay1 and is reset to zero at the start of each call.
   ''' </summary>
   Dim Timer3Count As Integer
   ''' <summary>
   ''' Counts 100 ms Timer2 ticks for Delay and is reset to zero at the start of each call.
   ''' </summary>
   Dim Timer2Count As Integer
   ''' <summary>
   ''' Cycles 0 to 4 on each tick that is not skipped, and updateWindows uses it to pick one group
   ''' of windows. Starting from 0, ticks give 1, 2, 3, 4, 0, 1, so each group is refreshed every
   ''' fifth tick.
   ''' </summary>
   Dim Timer1Count As Integer

#Region "Timer"

   Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

      ' While this flag is set the tick does nothing at all, not even advancing Timer1Count.
      If (waitingOnRealTimeDataFlag) Then
         Exit Sub
      End If

      Timer1Count += 1
      If Timer1Count = 5 Then
         Timer1Count = 0
      End If

      ' Defaults to No, so the reconnect at the end of the tick runs only after the
      ' lost-connection prompt was shown and answered Yes.
      Dim whatWasTheAnswer As myMsgBoxAnswer = myMsgBoxAnswer.No

      '----------------------------------
      ' Request and display engine data
      '----------------------------------
      If (ecuOnline) And Not (ecuUpdateCodeFlag) Then

         ' The Boolean from this read chooses between the refresh path and the hello probe. The
         ' trigger-diagnostics auto-start check runs after every read attempt, whether it
         ' succeeded or failed, as long as that window is open.
         Dim answer As Boolean = frmEthernet.ReadRealTimeData()
         If (frmTriggerDiagnostics.Visible) Then
            frmTriggerDiagnostics.checkForAutoStart()
         End If
         If (answer) Then

            ' Event counters are read only after a successful real-time read, before the animation
            ' and status bar are redrawn.
            answer = frmEthernet.ReadEventCounters()

            updateAnimation()

            UpdateStatusBar()

            ' Bit 0x4 of systemStatus1 asks for all five tables to be fetched again before the
            ' visible grids reload. For example, &H7 triggers the reload and &H3 skips it.
            If (realTimeData.systemStatus1 And &H4) = &H4 Then
               frmEthernet.ReadFuelArray()
               frmEthernet.ReadIgnitionArray()
               frmEthernet.ReadDesiredLambdaArray()
               frmEthernet.ReadAfrCorrectionArray()
               frmEthernet.ReadSwappedArrays()
               If (frmFuelGrid.Visible) Then
                  frmFuelGrid.LoadData()
               End If
               If (frmIgnitionGrid.Visible) Then
                  frmIgnitionGrid.LoadData()
               End If
               If (frmDesiredLambdaGrid.Visible) Then
                  frmDesiredLambdaGrid.LoadData()
               End If
               If (frmLambdaArray.Visible) Then
                  frmLambdaArray.LoadData()
               End If
            End If

            If (frmRealTimePlot.Visible) Then
               frmRealTimePlot.updateRealTimeData()
            End If

            ' if the system status indicates a reboot - pop message and set ecu online to false
            '   reconnect will be initiated
            If ((realTimeData.systemStatus1 And &H1) = 0) Then
               ecuOnline = False
               UpdateStatusBar()
               myMsgBox("ReBoot Detected", myMsgBoxType.Critical)
            End If

            ' Runs on the success path. On the failure path the windows are refreshed only by the
            ' offline check below.
            updateWindows()
         Else
            ' When the read fails, the hello reply decides the outcome. A DecodeHello value of 1
            ' counts as a missed frame with the ECU still present, and any other value marks the
            ' ECU offline and asks whether to reconnect.
            frmEthernet.SendHello()
            Dim whoAmI As Byte = frmEthernet.DecodeHello()
            If (whoAmI = 1) Then
               frameMissedCount += 1
               UpdateStatusBar()
            Else
               ecuOnline = False
               UpdateStatusBar()
               System.Media.SystemSounds.Asterisk.Play()
               whatWasTheAnswer = myMsgBox("ECU Connection Lost!" & vbCrLf & " Try to Reconnect?", myMsgBoxType.YesNo)
            End If
         End If

      End If

      ' This only occurs if the rentry routine did not auto connect - check this as well
      If Not (ecuOnline) Then
         ' Covers a tick where the ECU was already offline and one where it dropped offline just
         ' now. After a reboot detected in this tick, updateWindows therefore runs twice.
         updateWindows()
      End If

      If (whatWasTheAnswer = myMsgBoxAnswer.Yes) Then
         ' Reconnecting waits until the windows have been refreshed. The result becomes ecuOnline,
         ' and the windows are set up again only when the connection succeeds.
         ecuOnline = FindEcuQuick(True)
         If (ecuOnline) Then
            SetupAllWindows()
         End If
      End If

   End Sub
#End Region

   ''' <summary>
   ''' Refreshes one group of visible child windows per call, chosen by Timer1Count. A value outside
   ''' 0 to 4 refreshes nothing. Each form is checked for Visible, so hidden forms are not updated.
   ''' </summary>
   Sub updateWindows()

      Select Case Timer1Count

         Case 0
            If (frmBasic.Visible) Then
               frmBasic.updateRpm()
            End If
            If (frmDataUser.Visible) Then
               frmDataUser.UpdateDataGrid()
            End If
            If (frmSecondaryTables.Visible) Then
               frmSecondaryTables.setupEnables()
            End If
            If (frmDesiredLambdaGrid.Visible) Then
               frmDesiredLambdaGrid.updateCursor()
            End If
            If (frm3DLambdaCorrection.Visible) Then
               frm3DLambdaCorrection.reDrawSurface()
            End If
            If (frm3DLambdaDesired.Visible) Then
               frm3DLambdaDesired.reDrawSurface()
            End If
            If (frmLambdaArray.Visible) Then
               frmLambdaArray.updateCursor(False)
            End If
            If (frmFuelFactors.Visible) Then
               frmFuelFactors.UpdateGraph()
            End If
            If (frmIgnitionFactors.Visible) Then
               frmIgnitionFactors.UpdateGraph()
            End If

         Case 1
            If (frmDataAcquisition.Visible) Then
               frmDataAcquisition.UpdateStatus()
            End If
            If (frmIac.Visible) Then
               frmIac.dispalyIacPosition()
            End If
            If (frmInputDiagnostics.Visible) Then
               frmInputDiagnostics.UpdateValues()
            End If
            If (frmFuelAngle.Visible) Then
               frmFuelAngle.updateValues()
            End If
            If (frmExtra.Visible) Then
               frmExtra.updateData()
            End If

         Case 2
            If (frmOutputDiagnostics.Visible) Then
               frmOutputDiagnostics.setEnable()
            End If
            If (frmSensor.Visible) Then
               frmSensor.UpdateTpsVoltage()
            End If
            If (frmDataAcquisitionSetup.Visible) Then
               frmDataAcquisitionSetup.UpdateAnalogValues()
            End If
            If frm3dGraph.Visible Then
               frm3dGraph.reDrawSurface()
            End If

         Case 3
            If (frmStatus.Visible) Then
               frmStatus.UpdateValues()
            End If
            If (frmPeakAndHold.Visible) Then
               frmPeakAndHold.setupEnables()
            End If
            ' Reads Visible on every element up to UBound, so each element of frmPwmArray must
            ' already hold a form.
            For index As Integer = 0 To UBound(frmPwmArray)
               If frmPwmArray(index).Visible Then
                  frmPwmArray(index).updateValues()
               End If
            Next
            If (frmTractionControl.Visible) Then
               frmTractionControl.updateOutputs()
            End If


         Case 4
            If (frmData.Visible) Then
               frmData.UpdateDataGrid()
            End If
            If (frmFuelGrid.Visible) Then
               frmFuelGrid.updateCursor()
            End If
            If (frm3DFuelPlot.Visible) Then
               frm3DFuelPlot.reDrawSurface()
            End If
            If (frmIgnitionGrid.Visible) Then
               frmIgnitionGrid.updateCursor()
            End If
            If frm3DIgnitionPlot.Visible Then
               frm3DIgnitionPlot.reDrawSurface()
            End If

            ' check for a configuration error 
            Dim answer As Boolean = checkForConfigErrors()

      End Select

   End Sub

#Region "StatusBar"
   ''' <summary>
   ''' Gives all six labels etched left and right borders, a text-only display and blank text, then
   ''' lets UpdateStatusBar fill in the real content. The yellow-on-black colors of label 3 are set
   ''' only here, because UpdateStatusBar changes just its text and visibility.
   ''' </summary>
   Private Sub SetupStatusBar()

      StatusBarLabel1.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
      StatusBarLabel1.BorderStyle = Border3DStyle.Etched
      StatusBarLabel1.DisplayStyle = ToolStripItemDisplayStyle.Text
      StatusBarLabel1.Text = "      "
      StatusBarLabel2.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
      StatusBarLabel2.BorderStyle = Border3DStyle.Etched
      StatusBarLabel2.DisplayStyle = ToolStripItemDisplayStyle.Text
      StatusBarLabel2.Text = "      "
      StatusBarLabel3.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
      StatusBarLabel3.BorderStyle = Border3DStyle.Etched
      StatusBarLabel3.DisplayStyle = ToolStripItemDisplayStyle.Text
      StatusBarLabel3.Text = "      "
      StatusBarLabel3.BackColor = Drawing.Color.Yellow
      StatusBarLabel3.ForeColor = Drawing.Color.Black
      StatusBarLabel4.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
      StatusBarLabel4.BorderStyle = Border3DStyle.Etched
      StatusBarLabel4.DisplayStyle = ToolStripItemDisplayStyle.Text
      StatusBarLabel4.Text = "      "
      StatusBarLabel5.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
      StatusBarLabel5.BorderStyle = Border3DStyle.Etched
      StatusBarLabel5.DisplayStyle = ToolStripItemDisplayStyle.Text
      StatusBarLabel5.Text = "      "
      StatusBarLabel6.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
      StatusBarLabel6.BorderStyle = Border3DStyle.Etched
      StatusBarLabel6.DisplayStyle = ToolStripItemDisplayStyle.Text
      StatusBarLabel6.Text = "      "

      ' Fills the bar right away so it matches the current state before the first timer tick.
      UpdateStatusBar()

   End Sub

   ' The MDI client area behind the child windows shows the connection state.
   Sub SetMainBackGroundColor(ByVal myColor As Color)
      ' Only the MdiClient is recolored. Toolbars, the status bar and other controls keep their
      ' own colors.
      For Each myControl As Control In Me.Controls
         If TypeOf myControl Is MdiClient Then myControl.BackColor = myColor
      Next
   End Sub

   ''' <summary>
   ''' Can be called several times in one tick and recomputes every label from the current global
   ''' flags and data each time.
   ''' </summary>
   Sub UpdateStatusBar()
      Dim latchedHighs As Long, analogChannel As Integer
      Dim dataLogged As Integer

      ' The background and toolbar image change only when ecuOnline differs from the previous
      ' call. Going offline also swaps ToolStripLabel1's image from myImageList.
      If (ecuOnline <> ecuOnlineOld) Then
         ecuOnlineOld = ecuOnline
         If (ecuOnline) Then
            SetMainBackGroundColor(ONLINE_COLOR)
         Else
            SetMainBackGroundColor(OFFLINE_COLOR)
            ToolStripLabel1.Image = myImageList.Images.Item(8)
         End If

      End If

      ' Display Mode
      If ecuOnline Then
         ' The checks run in order, so online wins over bootload, bootload wins over program mode,
         ' and anything else shows as offline. The mode flags show only while the ECU is offline.
         StatusBarLabel1.Text = "    Online     "
         StatusBarLabel1.BackColor = Drawing.Color.Lime
         StatusBarLabel1.ForeColor = Drawing.Color.Black
      ElseIf bootLoadModeFlag Then
         StatusBarLabel1.Text = "    Bootload  Mode "
         StatusBarLabel1.BackColor = Drawing.Color.Yellow
         StatusBarLabel1.ForeColor = Drawing.Color.Black
      ElseIf incorrectVersionModeFlag Then
         StatusBarLabel1.Text = "    Program Mode   "
         StatusBarLabel1.BackColor = Drawing.Color.Cyan
         StatusBarLabel1.ForeColor = Drawing.Color.Black
      Else
         StatusBarLabel1.Text = "    Offline    "
         StatusBarLabel1.BackColor = Drawing.Color.Red
         StatusBarLabel1.ForeColor = Drawing.Color.Black
      End If

      ' Hides the file label when the saved path has no file-name part. Otherwise only the name is
      ' shown: a path ending in run1.map shows "File: run1.map".
      If System.IO.Path.GetFileName(currentSaveFilename) = "" Then
         StatusBarLabel2.Visible = False
      Else
         StatusBarLabel2.Visible = True
         StatusBarLabel2.Text = "File: " & System.IO.Path.GetFileName(currentSaveFilename)
      End If
      ' A positive value in either the crank status or the crank error count is enough to show the
      ' crank error label.
      If (realTimeData.p2CrankStatus > 0) Or _
      (realTimeData.crankErrorCount > 0) Then
         StatusBarLabel4.Visible = True
         StatusBarLabel4.Text = "    Crank Error    "
         StatusBarLabel4.BackColor = Drawing.Color.Red
         StatusBarLabel4.ForeColor = Drawing.Color.Black
      Else
         StatusBarLabel4.Visible = False
         StatusBarLabel4.Text = "               "
         StatusBarLabel4.BackColor = Drawing.Color.Lime
         StatusBarLabel4.ForeColor = Drawing.Color.Black
      End If
      ' Label 5 is hidden on every call.
      StatusBarLabel5.Visible = False
      ' The label shows one less than the raw total and appears only from a raw total of 2. A raw
      ' 2 shows "Total Crank Errors 1", and a raw 0 or 1 hides the label.
      If (realTimeData.totalCrankErrors < 2) Then
         StatusBarLabel6.Visible = False
      Else
         StatusBarLabel6.Visible = True
         StatusBarLabel6.Text = "Total Crank Errors " & (realTimeData.totalCrankErrors - 1).ToString("F0")
      End If

      ' analog logged ?
      dataLogged = 0
      ' dataLogged becomes 1 only while online with bit 0x1 of p2SystemStatus clear. It then
      ' counts as one of the reasons for "Check System Status".
      If ecuOnline Then
         If (realTimeData.p2SystemStatus And &H1) = 0 Then
            dataLogged = dataLogged + 1
         End If

      End If

      latchedHighs = 0
      ' Adds the over-current and out-of-range counters for channels 0 to 9, so both arrays need
      ' at least ten elements. Any nonzero sum lights the status warning.
      For analogChannel = 0 To 9
         latchedHighs = latchedHighs + engineData.digitalOutputOverCurrentCounter(analogChannel)
         latchedHighs = latchedHighs + engineData.sensorOutOfRangeCounters(analogChannel)
      Next

      ' A hardware failure (bit 0x2 clear while online) takes precedence over the general warning.
      ' Both output-enable bytes must equal &HFF; any other value, for example &HFE, raises the
      ' warning.
      If ((realTimeData.systemStatus1 And &H2) = 0) And ecuOnline Then
         StatusBarLabel3.Visible = True
         StatusBarLabel3.Text = "Hardware Failure"
      ElseIf (realTimeData.sensorHighStatusLatched > 0) Or _
          (realTimeData.sensorLowStatusLatched > 0) Or _
          (realTimeData.p2InjectorStatus > 0) Or (realTimeData.p2CoilStatus > 0) Or _
          (latchedHighs > 0) Or _
          Not (realTimeData.digitalOutputEnable1 = &HFF) Or _
          Not (realTimeData.digitalOutputEnable2 = &HFF) _
          Or (dataLogged > 0) _
          Or (realTimeData.otherStatus > 0) Then
         ' While offline the warning stays hidden, even when stale values still meet the
         ' condition.
         If ecuOnline Then
            StatusBarLabel3.Visible = True
            StatusBarLabel3.Text = "Check System Status"
         Else
            StatusBarLabel3.Visible = False
         End If
      Else
         StatusBarLabel3.Visible = False
      End If

      ' After every call the Old configuration fields equal the current ones, until the next data
      ' read changes them.
      realTimeData.p2ConfigStatus1Old = realTimeData.p2ConfigStatus1
      realTimeData.p2ConfigStatus2Old = realTimeData.p2ConfigStatus2
      realTimeData.p2ConfigStatus3Old = realTimeData.p2ConfigStatus3

      ' Rewrites the button text only when dataChangedFlag has changed since the last call. The
      ' asterisks around ECU mark data that has not been saved yet.
      If (dataChangedFlag <> dataChangedFlagOld) Then
         If (dataChangedFlag) Then
            ToolStripButton1.Text = "Save" & vbCrLf & "Data To The" & vbCrLf & "**ECU**"
         Else
            ToolStripButton1.Text = "Save" & vbCrLf & "Data To The" & vbCrLf & "ECU"
         End If
         dataChangedFlagOld = dataChangedFlag
      End If

   End Sub

   ''' <summary>
   ''' Clicking any of the six labels opens the status window.
   ''' </summary>
   Private Sub StatusBarLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles StatusBarLabel1.Click, StatusBarLabel2.Click, StatusBarLabel3.Click, StatusBarLabel4.Click, StatusBarLabel5.Click, StatusBarLabel6.Click
      OpenStatus()
   End Sub
#End Region

   Private Sub UpdateFirmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateFirmware.Click
      ' A port of 0 is taken to mean no ECU has been found yet. The load dialog is modal and is
      ' disposed once it closes.
      If myIpPort = 0 Then
         myMsgBox("Please Find the ECU", myMsgBoxType.Critical)
         Exit Sub
      End If
      frmLoad.ShowDialog(Me)
      frmLoad.Dispose()

   End Sub


   ''' <summary>
   ''' Blocks the caller until Timer3 has ticked delayTimeIn10ms times at 10 ms intervals. For
   ''' example, 50 gives roughly half a second, and 0 or less returns at once. Other handlers,
   ''' including Timer1_Tick, can run during the wait.
   ''' </summary>
   Sub Delay1(ByVal delayTimeIn10ms As Integer)

      Timer3.Interval = 10
      Dim answer As Boolean = False

      Timer3Count = 0
      Timer3.Enabled = True
      Do While Timer3Count < delayTimeIn10ms
         ' DoEvents is needed because Tick is delivered through the UI message loop. Without it
         ' the counter would never rise and the loop would never end.
         Application.DoEvents()
      Loop
      Timer3.Enabled = False
   End Sub

   Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
      ' Its only job is to advance the counter that Delay1 polls.
      Timer3Count += 1
   End Sub

   ''' <summary>
   ''' Works like Delay1 but uses Timer2 at 100 ms, so 15 waits about one and a half seconds.
   ''' </summary>
   Sub Delay(ByVal delayTimeInTenthsOfSeconds As Integer)

      Timer2.Interval = 100
      Dim answer As Boolean = False

      Timer2Count = 0
      Timer2.Enabled = True
      Do While Timer2Count < delayTimeInTenthsOfSeconds
         Application.DoEvents()
      Loop
      Timer2.Enabled = False
   End Sub

   Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
      ' Its only job is to advance the counter that Delay polls.
      Timer2Count += 1
   End Sub

#Region "Write EEPROM"
   ''' <summary>
   ''' Reads the return code from SaveEcuData. A value under 4096 is reported as success together
   ''' with the number, exactly 100000 is reported as a timeout, and any other value is shown as an
   ''' error code; for example, 4096 gives "Save Error: 4096".
   ''' </summary>
   Private Sub SaveToEcu()
      Dim answer As Long

      If (ecuOnline) Then

         answer = frmEthernet.SaveEcuData()
         '
         ' Here is the answer from save data - this should case transition to reconnect when complete
         '
         If answer < 4096 Then
            myMsgBox("Save Success: " & answer, myMsgBoxType.Ok)
         ElseIf answer = 100000 Then
            myMsgBox("Save Error: Timeout - Please Save Again", myMsgBoxType.Critical)
         Else
            myMsgBox("Save Error: " & answer, myMsgBoxType.Critical)
         End If
      Else
         myMsgBox("ECU NOT Online!", myMsgBoxType.Critical)
      End If
   End Sub

   Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveButton.Click
      SaveToEcu()
   End Sub

   Private Sub MenuSaveEcuData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuSaveEcuData.Click
      SaveToEcu()
   End Sub

   Private Sub MenuStopEngine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStopEngine.Click
      ' The stop command is sent only while online, whereas the reboot below is sent whatever the
      ' connection state.
      If (ecuOnline) Then
         frmEthernet.StopEngine()
      End If
   End Sub

   Private Sub MenuReboot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuReboot.Click
      frmEthernet.SendReboot()
   End Sub
#End Region

   ''' <summary>
   ''' Hides the child forms rather than closing them, so they stay available to be shown again.
   ''' Every element of the three form arrays must already hold a form.
   ''' </summary>
   Sub CloseAllWindows()

      frmFuelGrid.Visible = False
      frmData.Visible = False
      frmIgnitionGrid.Visible = False
      frmRealTimePlot.Visible = False
      frmSetup.Visible = False
      frmComp.Visible = False
      frmAccel.Visible = False
      frmTriggerDiagnostics.Visible = False
      frmCylinder.Visible = False
      frmCylinderFuel.Visible = False
      frmTriggerDiagnostics.Visible = False
      frmAnalog.Visible = False
      frmTables.Visible = False
      frmDigitalInput.Visible = False
      frmDigitalOutput.Visible = False
      frmOutputDiagnostics.Visible = False
      frmDigitalNames.Visible = False
      frm3DFuelPlot.Visible = False
      frm3DIgnitionPlot.Visible = False
      frm3DLambdaCorrection.Visible = False
      frm3DLambdaDesired.Visible = False
      frmFuelFactors.Visible = False
      frmIgnitionFactors.Visible = False
      frmStatus.Visible = False
      frmDataAcquisition.Visible = False
      frmInputDiagnostics.Visible = False
      frmIac.Visible = False
      frmYfz.Visible = False
      frmLambda.Visible = False
      frmDesiredLambdaGrid.Visible = False
      frmLambdaArray.Visible = False
      frmSensor.Visible = False
      frmDataUser.Visible = False
      frmDataAcquisitionSetup.Visible = False
      frmPeakAndHold.Visible = False
      frmDataAcquisitionChannel.Visible = False
      frmSystemColors.Visible = False

      For loopIndex As Integer = 0 To UBound(frmPwmArray)
         frmPwmArray(loopIndex).Visible = False
      Next
      For loopIndex As Integer = 0 To UBound(frmCompArray)
         frmCompArray(loopIndex).Visible = False
      Next
      For loopIndex As Integer = 0 To UBound(frmUserArray)
         frmUserArray(loopIndex).Visible = False
      Next
      frmNotes.Visible = False
      frmFuelAngle.Visible = False
      frmSensor.Visible = False
      frmTractionControl.Visible = False
      frmSecondaryTables.Visible = False
      frmExtra.Visible = False
      frm2dGraph.Visible = False
      frm3dGraph.Visible = False
      frmCompMap.Visible = False
      frmLight.Visible = False
   End Sub

#Region "Markers"
   ''' <summary>
   ''' One handler serves all four marker buttons, and the clicked button's BackColor (set by
   ''' SetupMarkers) is the marker color. windowWithFocus values 1, 2 and 19 go to the fuel,
   ''' ignition and desired-lambda grids; all other values are ignored.
   ''' </summary>
   Private Sub MarkerButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MarkerButton1.Click, MarkerButton2.Click, MarkerButton3.Click, MarkerButton4.Click
      Dim senderColor As Drawing.Color = CType(sender, ToolStripButton).BackColor
      Select Case windowWithFocus
         Case 1
            frmFuelGrid.updateMarker(senderColor)
         Case 2
            frmIgnitionGrid.updateMarker(senderColor)
         Case 19
            frmDesiredLambdaGrid.updateMarker(senderColor)
         Case Else
      End Select
   End Sub

   Sub SetupMarkers(ByVal index As Integer)
      ' Index 0 hides the marker toolbar. Indexes 1 to 3 load the four colors from the matching
      ' array, and any other nonzero index shows the toolbar with its previous colors.
      If index = 0 Then
         ToolStrip1.Visible = False
      Else
         ToolStrip1.Visible = True
      End If
      Select Case index
         Case 1
            MarkerButton1.BackColor = FuelArrayMarkerColor(0)
            MarkerButton2.BackColor = FuelArrayMarkerColor(1)
            MarkerButton3.BackColor = FuelArrayMarkerColor(2)
            MarkerButton4.BackColor = FuelArrayMarkerColor(3)
         Case 2
            MarkerButton1.BackColor = IgnitionArrayMarkerColor(0)
            MarkerButton2.BackColor = IgnitionArrayMarkerColor(1)
            MarkerButton3.BackColor = IgnitionArrayMarkerColor(2)
            MarkerButton4.BackColor = IgnitionArrayMarkerColor(3)
         Case 3
            MarkerButton1.BackColor = DesiredLambdaArrayMarkerColor(0)
            MarkerButton2.BackColor = DesiredLambdaArrayMarkerColor(1)
            MarkerButton3.BackColor = DesiredLambdaArrayMarkerColor(2)
            MarkerButton4.BackColor = DesiredLambdaArrayMarkerColor(3)
      End Select

   End Sub

   Sub SetupAddMultSmooth(ByVal index As Integer)
      ' Maps the window index to a factor slot: 1 to 0, 19 to 1, 2 to 2, 9 to 3, 15 to 5, and
      ' everything else, including 0, to slot 6. The slot goes into both Tags so the LostFocus
      ' handlers update that same slot.
      If index = 0 Then
         ToolStrip2.Visible = False
      Else
         ToolStrip2.Visible = True
      End If
      Select Case index
         Case 1
            ToolStripAddSubText.Text = AddSubFactor(0).ToString("F2")
            ToolStripMultDivideText.Text = MultDivideFactor(0).ToString("F2")
            ToolStripAddSubText.Tag = 0
            ToolStripMultDivideText.Tag = 0
         Case 19
            ToolStripAddSubText.Text = AddSubFactor(1).ToString("F2")
            ToolStripMultDivideText.Text = MultDivideFactor(1).ToString("F2")
            ToolStripAddSubText.Tag = 1
            ToolStripMultDivideText.Tag = 1
         Case 2
            ToolStripAddSubText.Text = AddSubFactor(2).ToString("F2")
            ToolStripMultDivideText.Text = MultDivideFactor(2).ToString("F2")
            ToolStripAddSubText.Tag = 2
            ToolStripMultDivideText.Tag = 2
         Case 9
            ToolStripAddSubText.Text = AddSubFactor(3).ToString("F2")
            ToolStripMultDivideText.Text = MultDivideFactor(3).ToString("F2")
            ToolStripAddSubText.Tag = 3
            ToolStripMultDivideText.Tag = 3
         Case 15
            ToolStripAddSubText.Text = AddSubFactor(5).ToString("F2")
            ToolStripMultDivideText.Text = MultDivideFactor(5).ToString("F2")
            ToolStripAddSubText.Tag = 5
            ToolStripMultDivideText.Tag = 5
         Case Else
            ToolStripAddSubText.Text = AddSubFactor(6).ToString("F2")
            ToolStripMultDivideText.Text = MultDivideFactor(6).ToString("F2")
            ToolStripAddSubText.Tag = 6
            ToolStripMultDivideText.Tag = 6
      End Select

   End Sub

   ''' <summary>
   ''' Text that cannot be converted becomes 0. The value is rounded to two decimals by formatting
   ''' it and converting it back, so "1.234" is stored as 1.23. Each visible grid then rebuilds its
   ''' menu strip to pick up the new factor.
   ''' </summary>
   Private Sub ToolStripAddSubText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripAddSubText.LostFocus
      Dim addSub As Single
      Dim myControl As MyToolStripTextBox = CType(sender, MyToolStripTextBox)

      Try
         addSub = CSng(myControl.Text)
      Catch
         addSub = 0
      End Try
      ToolStripAddSubText.Text = addSub.ToString("F2")
      AddSubFactor(CInt(myControl.Tag)) = CSng(ToolStripAddSubText.Text)

      If (frmFuelGrid.Visible) Then
         frmFuelGrid.setupGridMenuStrip()
      End If
      If (frmIgnitionGrid.Visible) Then
         frmIgnitionGrid.setupGridMenuStrip()
      End If
      If (frmDesiredLambdaGrid.Visible) Then
         frmDesiredLambdaGrid.setupGridMenuStrip()
      End If
      If (frmFuelAngle.Visible) Then
         frmFuelAngle.setupGridMenuStrip()
      End If

   End Sub

   ''' <summary>
   ''' Works like the add/subtract handler, but text that cannot be converted falls back to 1, so
   ''' "abc" becomes 1.00 and the multiply/divide step leaves values unchanged.
   ''' </summary>
   Private Sub ToolStripMultDivideText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMultDivideText.LostFocus
      Dim multDivide As Single

      Dim myControl As MyToolStripTextBox = CType(sender, MyToolStripTextBox)
      Try
         multDivide = CSng(myControl.Text)
      Catch
         multDivide = 1
      End Try
      ToolStripMultDivideText.Text = multDivide.ToString("F2")
      MultDivideFactor(CInt(myControl.Tag)) = CSng(ToolStripMultDivideText.Text)

      If (frmFuelGrid.Visible) Then
         frmFuelGrid.setupGridMenuStrip()
      End If
      If (frmIgnitionGrid.Visible) Then
         frmIgnitionGrid.setupGridMenuStrip()
      End If
      If (frmDesiredLambdaGrid.Visible) Then
         frmDesiredLambdaGrid.setupGridMenuStrip()
      End If
      If (frmFuelAngle.Visible) Then
         frmFuelAngle.setupGridMenuStrip()
      End If
   End Sub

#End Region

End Class
