' Builds and runs the child windows of the main MDI form. It parents and hides every tuning form,
' reopens the windows recorded as open, and sends toolbar edit commands to whichever grid window
' has focus. SetupForms attaches the forms. SetupAllWindows later walks the saved window list and
' calls one Open routine per window number, and each Open routine runs the form's SetupWindow
' before raising or showing it. The same window numbers appear in windowWithFocus, so AddMultiply
' and Smooth pick their target grid from that shared value. The ECU search handlers rebuild the
' windows only after a search reports success.
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the amount used by the add and subtract buttons. AddMultiply reads it as a Single and
    ''' may overwrite it with the smallest allowed fuel-grid step.
    ''' </summary>
    Friend WithEvents ToolStripAddSubText As MyToolStripTextBox
    ''' <summary>
    ''' Holds the factor used by the multiply and divide buttons. AddMultiply parses it, and for
    ''' divide it takes the reciprocal of this value.
    ''' </summary>
    Friend WithEvents ToolStripMultDivideText As MyToolStripTextBox
    ''' <summary>
    ''' Source of the frames for the toolbar animation. updateAnimation indexes it from 0 to 7, so
    ''' it needs at least eight images.
    ''' </summary>
    Friend WithEvents myImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel

    ''' <summary>
    ''' The fuel, ignition and desired-lambda grids share the frmGrid type, and the fuel and
    ''' ignition factors share frmFactors. Each instance is reached through its own field, so the
    ''' Open, AddMultiply and Smooth routines address the right one by window number.
    ''' </summary>
    Public frmFuelGrid As frmGrid
    Public frmIgnitionGrid As frmGrid
    Public frmDesiredLambdaGrid As frmGrid
    Public frmFuelFactors As frmFactors
    Public frmIgnitionFactors As frmFactors
    ''' <summary>
    ''' SetupAllWindows opens indices 0 through 7 of this array. SetupForms walks it up to UBound,
    ''' so it must be allocated before SetupForms runs.
    ''' </summary>
    Public frmPwmArray() As frmPwm
    ''' <summary>
    ''' Indices 0 through 3 are opened from saved windows 46 to 49. Like the other form arrays, it
    ''' must be allocated before SetupForms loops over it.
    ''' </summary>
    Public frmCompArray() As frmCompA
    ''' <summary>
    ''' Indices 0 through 7 are opened from saved windows 60 to 67. It too must be allocated before
    ''' SetupForms loops over it.
    ''' </summary>
    Public frmUserArray() As frmUser

    ''' <summary>
    ''' Current frame index for updateAnimation. It runs from 0 to 7 and then wraps back to 0.
    ''' </summary>
    Private animationLoopCounter As Integer


    ''' <summary>
    ''' Restores the window layout. The extra data is decoded and the ECU notes are set up on every
    ''' call, but saved windows are reopened only when passwordValidFlag is set. Windows reopen in
    ''' ascending number order from 1 to 69, not in the order the Case branches are written, so
    ''' saveWindow must accept every index in that range.
    ''' </summary>
    Sub SetupAllWindows()
        frmEthernet.decodeExtraArray()
        SetupEcuNotes()
        If passwordValidFlag Then
            For window As Integer = 1 To 69
                ' Only entries flagged open are touched. A window that is closed in the saved
                ' layout is left as SetupForms made it.
                If saveWindow(window).open Then
                    Select Case window
                        Case 1        'fuel grid
                            OpenFuelGrid()
                        Case 2    'ignition grid
                            OpenIgnitionGrid()
                        Case 3        'data
                            OpenDataGrid()
                        Case 4            'setup
                            OpenSetup()

                        Case 6 'Ignition Plot
                            Open3dIgnitionPlot()
                        Case 5     '3D Fuel Plot
                            Open3dFuelPlot()
                        Case 7  'output diagnostics
                            OpenOutputDiagnostics()
                        Case 8 'trigger diagnostics
                            OpenTriggerDiagnostics()
                        Case 9             ' comp
                            OpenComp()
                        Case 10            ' accel
                            OpenAccel()
                        Case 11         ' cylinder
                            OpenCylinder()
                        Case 52              ' Analog Input 1-4, CLT, O2_1, TPS, BAT1
                            OpenAnalog1()
                        Case 13    ' Digital Input
                            OpenDigitalInput()
                        Case 14    ' Digital Output
                            openDigitalOutput()

                        Case 15           ' Timing Tables
                            OpenTables()
                        Case 16               ' Fuel Factors
                            OpenFuelFactors()
                        Case 17           ' Ignition Factors
                            OpenIgnitionFactors()
                        Case 18           ' Status
                            OpenStatus()
                        Case 19      ' desired lambda
                            OpenDesiredLambdaGrid()
                        Case 20    'System Color
                            OpenSystemColors()

                        Case 21   ' Data Acquisition
                            OpenDataAcquisition()
                        Case 30   ' Data Acquisition Channel
                            OpenDataAcquisitionChannel()
                        Case 22   'Input Diagnostics
                            OpenInputDiagnostics()

                        Case 23 'IAC
                            OpenIac()
                        Case 24 'Yfz
                            OpenYfz()

                        Case 25 'lambda 
                            OpenLambda()
                        Case 27  'array
                            OpenLambdaArray()

                        Case 26 'real time plot
                            OpenRealTimePlot()

                        Case 29
                            Open3dLambdaCorrectionPlot()
                        Case 28
                            Open3dLambdaDesiredPlot()
                        ' Window numbers 31 and 51 are matched but open nothing. This keeps a
                        ' saved open flag for them from reaching the "not defined" message.
                        Case 31    'Config is now a menu option

                        Case 51

                        Case 32 ' Sensor
                            OpenSensor()
                        Case 33   ' Data User
                            OpenDataUser()
                        Case 34   ' Data Acquisition Setup
                            OpenDataAcquisitionSetup()
                        Case 35  ' Peak And Hold OBSOLETE
                            OpenPeakAndHold()
                        Case 36   ' Basic Setting
                            OpenBasic()

                        ' Saved windows 37 to 44 map in order to PWM form indices 0 to 7. For
                        ' example, window 40 opens frmPwmArray index 3.
                        Case 37 ' Open PWM
                            OpenPwm(0)
                        Case 38 ' Open PWM
                            OpenPwm(1)
                        Case 39 ' Open PWM
                            OpenPwm(2)
                        Case 40 ' Open PWM
                            OpenPwm(3)
                        Case 41 ' Open PWM
                            OpenPwm(4)
                        Case 42 ' Open PWM
                            OpenPwm(5)
                        Case 43 ' Open PWM
                            OpenPwm(6)
                        Case 44 ' Open PWM
                            OpenPwm(7)
                        Case 45
                            OpenNotes()

                        ' Saved windows 46 to 49 map to comp form indices 0 to 3.
                        Case 46
                            OpenCompA(0)
                        Case 47
                            OpenCompA(1)
                        Case 48
                            OpenCompA(2)
                        Case 49
                            OpenCompA(3)

                        Case 50
                            OpenFuelAngle()

                        Case 53
                            OpenTractionControl()

                        Case 54
                            OpenSecondaryTables()
                        Case 55
                            openExtra()

                        Case 56
                            Open2dGraph()

                        Case 57
                            Open3dGraph()

                        Case 58
                            OpenEthernetSetup()

                        Case 59
                            openCompMap()

                        ' Saved windows 60 to 67 map to user form indices 0 to 7. For example,
                        ' window 63 opens index 3.
                        Case 60
                            openUser(0)
                        Case 61
                            openUser(1)
                        Case 62
                            openUser(2)
                        Case 63
                            openUser(3)

                        Case 64
                            openUser(4)
                        Case 65
                            openUser(5)
                        Case 66
                            openUser(6)
                        Case 67
                            openUser(7)

                        Case 12
                            OpenLight()

                        Case 68
                            OpenCylinderFuel()
                        Case 69
                            openDigitalNames()

                        Case Else
                            ' Any number in 1 to 69 that has no branch but is saved as open
                            ' produces this message, once per such window.
                            MsgBox("Window " & window & " not defined!")
                    End Select
                End If
            Next window
        End If
    End Sub

    ''' <summary>
    ''' Each Open routine below follows the same pattern: SetupWindow refreshes the form, then
    ''' BringToFront raises it above its MDI siblings. BringToFront only changes the stacking order,
    ''' so it does not make a hidden form visible on its own.
    ''' </summary>
    Sub openCompMap()
        frmCompMap.SetupWindow()
        frmCompMap.BringToFront()
    End Sub

    Sub OpenSystemColors()
        frmSystemColors.SetupWindow()
        frmSystemColors.BringToFront()
    End Sub

    Sub OpenBasic()
        frmBasic.SetupWindow()
        frmBasic.BringToFront()
    End Sub

    Sub OpenDesiredLambdaGrid()
        frmDesiredLambdaGrid.SetupWindow()
        frmDesiredLambdaGrid.BringToFront()
    End Sub

    Sub OpenFuelGrid()
        'bring to front
        frmFuelGrid.SetupWindow()
        frmFuelGrid.BringToFront()
    End Sub

    Private Sub OpenTractionControl()
        'bring to front
        frmTractionControl.SetupWindow()
        frmTractionControl.BringToFront()
    End Sub
    Sub OpenCylinder()
        'bring to front
        frmCylinder.SetupWindow()
        frmCylinder.BringToFront()
    End Sub
    Sub OpenCylinderFuel()
        'bring to front
        frmCylinderFuel.SetupWindow()
        frmCylinderFuel.BringToFront()
    End Sub
    Sub OpenLight()
        frmLight.SetupWindow()
        frmLight.BringToFront()
    End Sub
    Sub OpenAnalog1()
        'bring to front
        frmAnalog.SetupWindow()
        frmAnalog.BringToFront()
    End Sub
    Sub OpenAccel()
        'bring to front
        frmAccel.SetupWindow()
        frmAccel.BringToFront()
    End Sub

    Sub OpenFuelAngle()
        'bring to front
        frmFuelAngle.SetupWindow()
        frmFuelAngle.BringToFront()
    End Sub

    Sub OpenComp()
        'bring to front
        frmComp.SetupWindow()
        frmComp.BringToFront()
    End Sub
    Sub OpenTriggerDiagnostics()
        'bring to front
        frmTriggerDiagnostics.SetupWindow()
        frmTriggerDiagnostics.BringToFront()
    End Sub
    Sub Open2dGraph()
        'bring to front
        frm2dGraph.SetupWindow()
        frm2dGraph.BringToFront()
    End Sub
    ''' <summary>
    ''' Skips the redraw while the 2D graph form is hidden, so callers can invoke this
    ''' unconditionally.
    ''' </summary>
    Sub draw2Dgraph()
        If frm2dGraph.Visible Then
            frm2dGraph.updateGraph()
        End If
    End Sub
    Sub OpenIgnitionGrid()
        'bring to front
        frmIgnitionGrid.SetupWindow()
        frmIgnitionGrid.BringToFront()
    End Sub
    Sub OpenDataGrid()
        'bring to front
        frmData.SetupWindow()
        frmData.BringToFront()
    End Sub
    Public Sub OpenDataUser()
        'bring to front
        frmDataUser.SetupWindow()
        frmDataUser.BringToFront()
    End Sub
    Sub OpenSetup()
        'bring to front
        frmSetup.SetupWindow()
        frmSetup.BringToFront()
    End Sub
    Sub OpenSensor()
        'bring to front
        frmSensor.SetupWindow()
        frmSensor.BringToFront()
    End Sub
    Sub OpenTables()
        'bring to front
        frmTables.SetupWindow()
        frmTables.BringToFront()
    End Sub

    Sub OpenSecondaryTables()
        'bring to front
        frmSecondaryTables.SetupWindow()
        frmSecondaryTables.BringToFront()
    End Sub

    Sub OpenFuelFactors()
        frmFuelFactors.SetupWindow()
        frmFuelFactors.BringToFront()
    End Sub

    Sub OpenIgnitionFactors()
        frmIgnitionFactors.SetupWindow()
        frmIgnitionFactors.BringToFront()
    End Sub
    ''' <summary>
    ''' The 3D plot and graph openers call Show rather than BringToFront. Show makes a form visible
    ''' that SetupForms left hidden, and it also activates it.
    ''' </summary>
    Sub Open3dIgnitionPlot()
        frm3DIgnitionPlot.SetupWindow()
        frm3DIgnitionPlot.Show()
    End Sub
    Sub Open3dGraph()
        frm3dGraph.SetupWindow()
        frm3dGraph.Show()
    End Sub
    Sub Open3dFuelPlot()
        frm3DFuelPlot.SetupWindow()
        frm3DFuelPlot.Show()
    End Sub
    Sub Open3dLambdaDesiredPlot()
        frm3DLambdaDesired.SetupWindow()
        frm3DLambdaDesired.Show()
    End Sub
    Sub Open3dLambdaCorrectionPlot()
        frm3DLambdaCorrection.SetupWindow()
        frm3DLambdaCorrection.Show()
    End Sub
    Sub OpenOutputDiagnostics()
        'bring to front
        frmOutputDiagnostics.SetupWindow()
        frmOutputDiagnostics.BringToFront()
    End Sub
    Sub openDigitalNames()
        frmDigitalNames.SetupWindow()
        frmDigitalNames.BringToFront()
    End Sub
    ''' <summary>
    ''' The menu item and any saved-layout reopen share openDigitalNames, so both paths set up the
    ''' form the same way.
    ''' </summary>
    Private Sub menuDigitalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDigitalNames.Click
        openDigitalNames()
    End Sub
    Sub OpenDigitalInput()
        'bring to front
        frmDigitalInput.SetupWindow()
        frmDigitalInput.BringToFront()
    End Sub
    Sub openDigitalOutput()
        'bring to front
        frmDigitalOutput.SetupWindow()
        frmDigitalOutput.BringToFront()
    End Sub

    Sub OpenStatus()
        'bring to front
        frmStatus.SetupWindow()
        frmStatus.BringToFront()
    End Sub

    Sub OpenDataAcquisitionChannel()
        'bring to front
        frmDataAcquisitionChannel.SetupWindow()
        frmDataAcquisitionChannel.BringToFront()
    End Sub
    Sub OpenDataAcquisition()
        'bring to front
        frmDataAcquisition.SetupWindow()
        frmDataAcquisition.BringToFront()
    End Sub
    Sub OpenDataAcquisitionSetup()
        'bring to front
        frmDataAcquisitionSetup.SetupWindow()
        frmDataAcquisitionSetup.BringToFront()
    End Sub
    Sub OpenPeakAndHold()
        'bring to front
        frmPeakAndHold.SetupWindow()
        frmPeakAndHold.BringToFront()
    End Sub

    Sub OpenInputDiagnostics()
        'bring to front
        frmInputDiagnostics.SetupWindow()
        frmInputDiagnostics.BringToFront()
    End Sub
    Sub OpenLambda()
        'bring to front
        frmLambda.SetupWindow()
        frmLambda.BringToFront()
    End Sub
    Sub OpenLambdaArray()
        'bring to front
        frmLambdaArray.SetupWindow()
        frmLambdaArray.BringToFront()
    End Sub
    Sub OpenIac()
        'bring to front
        frmIac.SetupWindow()
        frmIac.BringToFront()
    End Sub
    Sub OpenYfz()
        'bring to front
        frmYfz.SetupWindow()
        frmYfz.BringToFront()
    End Sub

    Sub OpenRealTimePlot()
        'bring to front
        frmRealTimePlot.SetupWindow()
        frmRealTimePlot.BringToFront()
    End Sub

    Sub OpenEthernetSetup()
        'bring to front
        frmEthernetSetup.SetupWindow()
        frmEthernetSetup.BringToFront()
    End Sub


    ''' <summary>
    ''' Process.Start opens the PDF with whatever program the system associates with that file type.
    ''' A missing file or a missing viewer raises an exception, which is reported here with its
    ''' message instead of being passed up.
    ''' </summary>
    Sub OpenBrowserHelpFile()
        Try
            System.Diagnostics.Process.Start(startUpDirectory & "\pe3Manual.pdf")
        Catch ex As Exception
            MsgBox("Can't load Help File!" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Works the same way as the help file, but for the wiring diagram PDF in the startup
    ''' directory.
    ''' </summary>
    Sub OpenBrowserWireDiagram()
        Try
            System.Diagnostics.Process.Start(startUpDirectory & "\pe3WireDiagram.pdf")
        Catch ex As Exception
            MsgBox("Can't load Wiring Diagram!" & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The four toolbar buttons share AddMultiply and select the operation by code: 1 add, 2
    ''' subtract, 3 multiply, 4 divide.
    ''' </summary>
    Private Sub ToolStripMultButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMultButton.Click
        AddMultiply(3)
    End Sub

    Private Sub ToolStripDivideButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripDivideButton.Click
        AddMultiply(4)
    End Sub

    Private Sub ToolStripSubButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSubButton.Click
        AddMultiply(2)
    End Sub

    Private Sub ToolStripMenuAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripAddButton.Click
        AddMultiply(1)
    End Sub

    ''' <summary>
    ''' Turns a toolbar operation into an add value and a multiply factor, then applies both to the
    ''' grid window that has focus. Add and subtract leave the factor at 1, and multiply and divide
    ''' leave the add value at 0, so each button changes the grid in only one way.
    ''' </summary>
    Sub AddMultiply(ByVal index As Integer)

        Dim addValue As Single
        Dim multValue As Single
        Dim maxChangeValue As Single

        ' Text that cannot be converted to a Single makes CSng throw. The catch then falls back to
        ' an add value of 0, so a bad entry changes nothing.
        If index = 1 Or index = 2 Then
            'default to do nothing... mult = 1 , add = 0
            multValue = 1.0

            Try
                addValue = CSng(ToolStripAddSubText.Text)
            Catch
                addValue = 0
            End Try

        End If

        ' An unparsable factor falls back to 1, the neutral value for multiplication.
        If index = 3 Or index = 4 Then
            addValue = 0
            Try
                multValue = CSng(ToolStripMultDivideText.Text)
            Catch
                multValue = 1
            End Try
        End If


        Select Case index
            Case 1
            Case 2
                ' Subtract reuses the add path with the sign flipped. For example, text "2" with
                ' button 2 gives an add value of -2.
                addValue = -addValue
            Case 3
            Case 4
                ' Divide is done as multiplication by the reciprocal, so the grids only ever
                ' receive a factor. For example, text "4" gives 0.25. A zero entry is treated as
                ' 1, so it leaves the grid unchanged.
                Try
                    If multValue = 0 Then
                        multValue = 1
                    Else
                        multValue = 1.0 / multValue
                    End If
                Catch
                    multValue = 1
                End Try

            Case Else
                MsgBox("Unknown AddMultiplyIndex")
        End Select

        ' Uses the same window numbers as SetupAllWindows. Only the fuel grid, ignition grid,
        ' comp, timing tables, desired lambda and fuel angle windows accept these edits.
        Select Case windowWithFocus
            Case 1          'fuel grid
                '1.25v -> 5v = 1024 counts
                'TPS is 256 counts, or 1024/range
                'new integer = old integer * TPS mult + TPS add
                '    256                  4 (+1)      4
                maxChangeValue = CSng((engineData.openTimeRangeType + 1) * 4 / 256)
                ' A nonzero step smaller than that minimum is raised to it, and the text box is
                ' rewritten so the user sees the step actually used. For example, adding 0.01 with
                ' range type 0 becomes 0.015625, shown as "0.02". An add value of 0 is left alone.
                If (addValue > 0) Then
                    If (addValue < maxChangeValue) Then
                        addValue = maxChangeValue
                        ToolStripAddSubText.Text = maxChangeValue.ToString("F2")
                    End If
                End If
                ' Small negative steps are pushed out to the minimum in the same way. The text box
                ' shows the magnitude only, because the subtract button adds the sign itself.
                If (addValue < 0) Then
                    If (addValue > -maxChangeValue) Then
                        addValue = -maxChangeValue
                        ToolStripAddSubText.Text = maxChangeValue.ToString("F2")
                    End If
                End If

                frmFuelGrid.ModifyGrid(addValue, multValue)

            Case 2          'ignition grid
                frmIgnitionGrid.ModifyGrid(addValue, multValue)

            Case 9 'comp
                frmComp.ModifyGrid(addValue, multValue)


            Case 15  'Timing Tables
                frmTables.ModifyGrid(addValue, multValue)

            Case 19      ' desired lambda
                frmDesiredLambdaGrid.ModifyGrid(addValue, multValue)


            Case 50          ' fuel angle
                ' you can also have a blank window with focus!
                frmFuelAngle.ModifyGrid(addValue, multValue)

            Case Else
                myMsgBox("Nothing Selected!", myMsgBoxType.Critical)
        End Select
    End Sub


    Private Sub ToolStripSmoothButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripSmoothButton.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Sends the smoothing request to the same set of focus windows that AddMultiply accepts. Each
    ''' form does its own smoothing.
    ''' </summary>
    Sub Smooth()
        Select Case windowWithFocus
            Case 1          'fuel grid
                frmFuelGrid.Smooth()

            Case 2          'ignition grid
                frmIgnitionGrid.Smooth()

            Case 9 'comp
                frmComp.Smooth()


            Case 15  'Timing Tables
                frmTables.Smooth()


            Case 19      ' desired lambda
                frmDesiredLambdaGrid.Smooth()


            Case 50          ' fuel angle
                ' you can also have a blank window with focus!
                frmFuelAngle.Smooth()

            Case Else
                myMsgBox("Nothing Selected to Smooth!", myMsgBoxType.Critical)
        End Select
    End Sub


    ''' <summary>
    ''' Makes every child form part of this MDI container and hides it, so nothing appears until an
    ''' Open routine runs. The three form arrays are walked from 0 to UBound, so they must already
    ''' be allocated. A Nothing array would make UBound throw.
    ''' </summary>
    Sub SetupForms()
        frmFuelGrid.MdiParent = Me
        frmFuelGrid.Visible = False

        frmIgnitionGrid.MdiParent = Me
        frmIgnitionGrid.Visible = False

        frmDesiredLambdaGrid.MdiParent = Me
        frmDesiredLambdaGrid.Visible = False

        frmData.MdiParent = Me
        ' The data and setup windows get their captions from shared labels here. This is the only
        ' place in this code that sets a caption.
        frmData.Text = dataWindowLabel
        frmData.Visible = False

        frmSetup.MdiParent = Me
        frmSetup.Text = setupWindowLabel
        frmSetup.Visible = False

        frm3DFuelPlot.MdiParent = Me
        frm3DFuelPlot.Visible = False

        frm3DIgnitionPlot.MdiParent = Me
        frm3DIgnitionPlot.Visible = False

        frmOutputDiagnostics.MdiParent = Me
        frmOutputDiagnostics.Visible = False

        frmTriggerDiagnostics.MdiParent = Me
        frmTriggerDiagnostics.Visible = False

        frmComp.MdiParent = Me
        frmComp.Visible = False

        frmAccel.MdiParent = Me
        frmAccel.Visible = False

        frmCylinder.MdiParent = Me
        frmCylinder.Visible = False

        frmCylinderFuel.MdiParent = Me
        frmCylinderFuel.Visible = False

        For index = 0 To UBound(frmUserArray)
            frmUserArray(index).MdiParent = Me
            frmUserArray(index).Visible = False
        Next

        frmAnalog.MdiParent = Me
        frmAnalog.Visible = False

        frmDigitalInput.MdiParent = Me
        frmDigitalInput.Visible = False

        frmDigitalOutput.MdiParent = Me
        frmDigitalOutput.Visible = False

        frmTables.MdiParent = Me
        frmTables.Visible = False

        frmIgnitionFactors.MdiParent = Me
        frmIgnitionFactors.Visible = False

        frmFuelFactors.MdiParent = Me
        frmFuelFactors.Visible = False

        frmStatus.MdiParent = Me
        frmStatus.Visible = False

        frmSystemColors.MdiParent = Me
        frmSystemColors.Visible = False

        frmDataAcquisition.MdiParent = Me
        frmDataAcquisition.Visible = False

        frmDataAcquisitionSetup.MdiParent = Me
        frmDataAcquisitionSetup.Visible = False

        frmDataAcquisitionChannel.MdiParent = Me
        frmDataAcquisitionChannel.Visible = False

        frmInputDiagnostics.MdiParent = Me
        frmInputDiagnostics.Visible = False

        frmIac.MdiParent = Me
        frmIac.Visible = False

        frmYfz.MdiParent = Me
        frmYfz.Visible = False

        frmLambda.MdiParent = Me
        frmLambda.Visible = False

        frmRealTimePlot.MdiParent = Me
        frmRealTimePlot.Visible = False

        frmLambdaArray.MdiParent = Me
        frmLambdaArray.Visible = False

        frm3DLambdaCorrection.MdiParent = Me
        frm3DLambdaCorrection.Visible = False

        frm3DLambdaDesired.MdiParent = Me
        frm3DLambdaDesired.Visible = False

        frmSensor.MdiParent = Me
        frmSensor.Visible = False

        frmDataUser.MdiParent = Me
        frmDataUser.Visible = False

        frmPeakAndHold.MdiParent = Me
        frmPeakAndHold.Visible = False

        frmBasic.MdiParent = Me
        frmBasic.Visible = False

        For index = 0 To UBound(frmPwmArray)
            frmPwmArray(index).MdiParent = Me
            frmPwmArray(index).Visible = False
        Next

        For index = 0 To UBound(frmCompArray)
            frmCompArray(index).MdiParent = Me
            frmCompArray(index).Visible = False
        Next

        frmConfig.MdiParent = Me
        frmConfig.Visible = False

        frmNotes.MdiParent = Me
        frmNotes.Visible = False

        frmFuelAngle.MdiParent = Me
        frmFuelAngle.Visible = False

        frmTractionControl.MdiParent = Me
        frmTractionControl.Visible = False

        frmSecondaryTables.MdiParent = Me
        frmSecondaryTables.Visible = False

        frmExtra.MdiParent = Me
        frmExtra.Visible = False

        frm2dGraph.MdiParent = Me
        frm2dGraph.Visible = False

        frm3dGraph.MdiParent = Me
        frm3dGraph.Visible = False

        frmEthernetSetup.MdiParent = Me
        frmEthernetSetup.Visible = False

        frmCompMap.MdiParent = Me
        frmCompMap.Visible = False

        frmLight.MdiParent = Me
        frmLight.Visible = False

        frmDigitalNames.MdiParent = Me
        frmDigitalNames.Visible = False

    End Sub

    ''' <summary>
    ''' The quick search reuses the last chosen connection. The windows are rebuilt only when the
    ''' ECU answers, and ecuOnline keeps the result either way.
    ''' </summary>
    Private Sub menuFindEcuQuick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFindEcuQuick.Click
        ecuOnline = FindEcuQuick(True)
        If ecuOnline Then
            SetupAllWindows()
        End If
    End Sub

    ''' <summary>
    ''' The full search always asks for the connection type first, so the user can switch between
    ''' direct and networked.
    ''' </summary>
    Private Sub ToolStripMenuFindEcu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFindEcu.Click
        ecuOnline = FindEcu(True)
        If ecuOnline Then
            SetupAllWindows()
        End If
    End Sub

    ''' <summary>
    ''' Asks for a direct or networked connection, then searches with frmEthernet.FindTheEcu.
    ''' Any other answer leaves the unit offline.
    ''' </summary>
    Function FindEcu(ByVal displayFoundFlag As Boolean) As Boolean
        ' The chosen port is kept in myIpPort. A later FindEcuQuick then searches the same way
        ' without asking again.
        Select Case myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            Case myMsgBoxAnswer.Direct
                myIpPort = PORT_LOCAL
            Case myMsgBoxAnswer.Networked
                myIpPort = PORT_NETWORK
            Case Else
                Return False
        End Select
        ' A search that is cancelled at the prompt returns False before frmEthernet is contacted.
        Return frmEthernet.FindTheEcu(displayFoundFlag)
    End Function

    ''' <summary>
    ''' Searches again on the connection chosen last, and asks only when none was chosen yet.
    ''' </summary>
    Function FindEcuQuick(ByVal displayFoundFlag As Boolean) As Boolean
        ' When no connection has been chosen yet, the quick search falls back to the full prompt.
        ' That includes the first search after startup if myIpPort begins undefined.
        If myIpPort = PORT_NOT_DEFINED Then Return FindEcu(displayFoundFlag)
        Return frmEthernet.FindTheEcu(displayFoundFlag)
    End Function

    Private Sub updateAnimation()

        ' The frame is set before the counter advances, so frames play in order 0 through 7. After
        ' frame 7 the counter wraps and the next call shows frame 0.
        ToolStripLabel1.Image = myImageList.Images(animationLoopCounter)

        If animationLoopCounter = 7 Then
            animationLoopCounter = 0
        Else
            animationLoopCounter = animationLoopCounter + 1
        End If

    End Sub

End Class
