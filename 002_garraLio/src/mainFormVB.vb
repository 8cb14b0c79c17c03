' Runs the application's main MDI window: on load it builds the plot, grid, factor and array child
' forms, restores its own bounds, searches for the unit and starts the polling timer. Most menu
' and button handlers only forward to Open routines, while the user menu captions are built from
' engineData.user. closeCurrentWindow maps the numeric id in windowWithFocus to a child form,
' hides it and clears that id's open flag in saveWindow, the array whose slot 0 places this
' window. MyHelpProvider sends control help requests through displayHelp, which opens a topic in
' the CHM file.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created at the end of SetupProgram with HelpNamespace set to the CHM file in the start-up
    ''' directory; displayHelp reads that path both to open topics and in its not-found message.
    ''' </summary>
    Public myHelp As MyHelpProvider

    ''' <summary>
    ''' The eight user menu items, captioned by setupMenus through getUserText, each calling
    ''' openUser with its own index 0 to 7.
    ''' </summary>
    Friend WithEvents menuUser0 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuUser7 As System.Windows.Forms.ToolStripMenuItem

    Public Sub New()
        InitializeComponent()
    End Sub

    ' The start: the data and windows, the main window placed from its slot, then the search for
    ' the unit and the live polling.
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetupProgram()
        ' Slot 0 of saveWindow holds this window's bounds; the other slots are indexed by the
        ' window ids used in closeCurrentWindow.
        Top = saveWindow(0).top
        Left = saveWindow(0).left
        Width = saveWindow(0).width
        Height = saveWindow(0).height
        ' Showing the window before FindEcu lets anything it displays appear over it; frmMsg, for
        ' one, centres itself on this form's position.
        Show()
        ' SetupAllWindows runs only when the unit answers, but the timer is enabled either way, so
        ' polling starts with ecuOnline False as well.
        ecuOnline = FindEcu(True)
        If ecuOnline Then
            SetupAllWindows()
        End If
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The 3D plots exist before InitData, which hides the fuel plot; the other windows read the
    ''' data that InitData makes.
    ''' </summary>
    Friend Sub SetupProgram()
        ' The five plots share frm3dPlot and are told apart only by the type constant given to the
        ' constructor; the grids and factor forms below follow the same pattern.
        frm3DFuelPlot = New frm3dPlot(FUEL_TYPE)
        frm3DIgnitionPlot = New frm3dPlot(IGNITION_TYPE)
        frm3DLambdaDesired = New frm3dPlot(LAMBDA_DESIRED_TYPE)
        frm3DLambdaCorrection = New frm3dPlot(LAMBDA_CORRECTION_TYPE)
        frm3dGraph = New frm3dPlot(GRAPH_TYPE)
        InitData()
        frmFuelGrid = New frmGrid(FUEL_TYPE)
        frmIgnitionGrid = New frmGrid(IGNITION_TYPE)
        frmDesiredLambdaGrid = New frmGrid(LAMBDA_DESIRED_TYPE)
        frmFuelFactors = New frmFactors(FUEL_TYPE)
        frmIgnitionFactors = New frmFactors(IGNITION_TYPE)
        ' ReDim with an upper bound of 7 gives eight elements, 0 to 7, and 3 gives four; these
        ' indices line up with window ids 37 to 44, 60 to 67 and 46 to 49 in closeCurrentWindow.
        ReDim frmPwmArray(7)
        ReDim frmUserArray(7)
        ReDim frmCompArray(3)
        ' Each PWM and user form is built with its own index, the same one used to pick it out of
        ' its array later.
        For i As Byte = 0 To 7
            frmPwmArray(i) = New frmPwm(i)
            frmUserArray(i) = New frmUser(i)
        Next
        For i As Byte = 0 To 3
            frmCompArray(i) = New frmCompA(i)
        Next
        ' These run only after every form above exists; setupMenus reads engineData.user to
        ' caption the user menus.
        SetupForms()
        SetupStatusBar()
        setupMenus()
        myHelp = New MyHelpProvider
        ' The path is kept even when the file is absent; displayHelp checks helpFileExists rather
        ' than the path.
        myHelp.HelpNamespace = System.IO.Path.Combine(startUpDirectory, HELP_FILE_NAME_CHM)
    End Sub

    ' Child windows only hide while overrideDisposeFlag is set. Their FormClosing runs before this
    ' one and their cancel is handed on to this close, so it is taken back here.
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        overrideDisposeFlag = False
        e.Cancel = False
    End Sub

    ' Mono puts a child that is shown again or activated first among the MDI client's controls
    ' without lifting its window, so its BringToFront does nothing; a move to the back and then to
    ' the front lifts it.
    Private Sub frmMain_MdiChildActivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.MdiChildActivate
        If ActiveMdiChild IsNot Nothing Then
            ActiveMdiChild.SendToBack()
            ActiveMdiChild.BringToFront()
        End If
    End Sub

#Region "menu Handlers"

    ''' <summary>
    ''' SetupWindow runs before the form is made visible, so its contents are refreshed each time it
    ''' is opened from the menu.
    ''' </summary>
    Private Sub openExtra()
        frmExtra.SetupWindow()
        frmExtra.Visible = True
        frmExtra.BringToFront()
    End Sub

    ''' <summary>
    ''' The menu and toolbar handlers below only forward to Open routines; several entries share
    ''' one, such as MenuFuel and FuelButton both calling OpenFuelGrid.
    ''' </summary>
    Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetup.Click
        OpenSetup()
    End Sub

    Private Sub MenuSetupSensors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupSensors.Click
        OpenSensor()
    End Sub

    Private Sub MenuSetupTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupTables.Click
        OpenTables()
    End Sub

    Private Sub MenuSetupYfz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupYfz.Click
        OpenYfz()
    End Sub

    Private Sub MenuOutputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOutputDiagnostics.Click
        OpenOutputDiagnostics()
    End Sub

    Private Sub MenuInputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuInputDiagnostics.Click
        OpenInputDiagnostics()
    End Sub

    Private Sub MenuTriggerDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTriggerDiagnostics.Click
        OpenTriggerDiagnostics()
    End Sub

    Private Sub MenuStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStatus.Click
        OpenStatus()
    End Sub

    Private Sub MenuFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFuel.Click
        OpenFuelGrid()
    End Sub

    Private Sub MenuIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnition.Click
        OpenIgnitionGrid()
    End Sub

    Private Sub MenuDesiredLambda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDesiredLambda.Click
        OpenDesiredLambdaGrid()
    End Sub

    Private Sub MenuLambdaControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuLambdaControl.Click
        OpenLambda()
    End Sub

    Private Sub MenuCylinderComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCylinderComp.Click
        OpenCylinder()
    End Sub

    Private Sub MenuAWBcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAWBcomp.Click
        OpenComp()
    End Sub

    Private Sub MenuSADcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSADcomp.Click
        OpenAccel()
    End Sub

    Private Sub menuOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOnOff.Click
        openDigitalOutput()
    End Sub

    Private Sub MenuIac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIac.Click
        OpenIac()
    End Sub

    Private Sub MenuDigitalInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDigitalInputs.Click
        OpenDigitalInput()
    End Sub

    Private Sub MenuData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuData.Click
        OpenDataGrid()
    End Sub

    Private Sub Menu3dFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dFuel.Click
        Open3dFuelPlot()
    End Sub

    Private Sub Menu3dIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dIgnition.Click
        Open3dIgnitionPlot()
    End Sub

    Private Sub MenuFuelFactors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFuelFactors.Click
        OpenFuelFactors()
    End Sub

    Private Sub MenuIgnitionFactor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnitionFactor.Click
        OpenIgnitionFactors()
    End Sub

    Private Sub MenuSystemColors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSystemColors.Click
        OpenSystemColors()
    End Sub

    Private Sub FuelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FuelButton.Click
        OpenFuelGrid()
    End Sub

    Private Sub IgnitionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnitionButton.Click
        OpenIgnitionGrid()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' The About box is an Ok-type message showing mainWindowLabel.
        myMsgBox(mainWindowLabel, myMsgBoxType.Ok)
    End Sub

#Region "menuSpecial Handlers"
    Private Sub menuExtra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExtra.Click
        openExtra()
    End Sub

    Private Sub menuFuelAngle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFuelAngle.Click
        OpenFuelAngle()
    End Sub

    Private Sub menuWireDiagram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuWireDiagram.Click
        OpenBrowserWireDiagram()
    End Sub

#End Region

#Region "menuView Handlers"
    Private Sub menuTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTest.Click
        ' The test, system information and debug windows are shown through their default
        ' instances, with this form set as MDI parent before each Show.
        frmTest.MdiParent = Me
        frmTest.Show()
    End Sub

    Private Sub menuTractionControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTractionControl.Click
        OpenTractionControl()
    End Sub


    Private Sub ResetEepromMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetEepromMenu.Click
        ' ShowDialog blocks until the reset form closes; disposing it afterwards means the next
        ' use of the default instance builds a fresh form.
        frmReset.ShowDialog(Me)
        frmReset.Dispose()
    End Sub

    Private Sub menuSecondaryTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSecondaryTables.Click
        OpenSecondaryTables()
    End Sub

#End Region

    Private Sub menuCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCopyToClipboard.Click
        Dim winImage As Bitmap
        Dim g As Graphics
        Dim myRectangle As Rectangle

        ' DoEvents lets pending messages run first, such as the repaint left by the menu that was
        ' just clicked, so it is not in the image.
        Application.DoEvents()
        myRectangle.Width = Me.Width
        myRectangle.Height = Me.Height
        ' X receives Top and Y receives Left, but CopyFromScreen below reads Top (which is Y) as
        ' the source X and Left (which is X) as the source Y, so the capture starts at the form's
        ' Left, Top corner on screen.
        myRectangle.X = Me.Top
        myRectangle.Y = Me.Left

        ' The bitmap covers the whole outer window, borders and title bar included, since Width
        ' and Height are the outer size.
        winImage = New Bitmap(myRectangle.Width, myRectangle.Height, Imaging.PixelFormat.Format32bppArgb)
        g = Graphics.FromImage(winImage)

        g.CopyFromScreen(myRectangle.Top, myRectangle.Left, 0, 0, myRectangle.Size, CopyPixelOperation.SourceCopy)
        g.Dispose()

        ' The image is on the clipboard before the confirmation appears, so the message box is
        ' never part of it.
        My.Computer.Clipboard.SetImage(winImage)

        myMsgBox("Display copied to the clipboard.", myMsgBoxType.Ok)

    End Sub

    ''' <summary>
    ''' Opens the given topic id in the CHM file when helpFileExists is set; otherwise a Critical
    ''' message names the missing path. MyHelpProvider and the help menu both call it.
    ''' </summary>
    Public Sub displayHelp(ByVal topicIdString As String)
        If helpFileExists = True Then
            Help.ShowHelp(Me, myHelp.HelpNamespace, HelpNavigator.TopicId, topicIdString)
        Else
            Dim s As String
            s = "Help File Not Found!" & vbCrLf + myHelp.HelpNamespace
            myMsgBox(s, myMsgBoxType.Critical)
        End If
        ' For a super user the title shows the requested id whether or not the help file opened,
        ' which reveals the topic a control asks for.
        If superUserFlag = True Then
            Me.Text = "HelpID = " & topicIdString
        End If
    End Sub

    Private Sub menuSystemInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSystemInfo.Click
        frmSystem.MdiParent = Me
        frmSystem.Show()
    End Sub

#Region "main Screen Events"
    Private Sub menu2DGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu2DGraph.Click
        Open2dGraph()
    End Sub

    Private Sub menu3dGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu3dGraph.Click
        Open3dGraph()
    End Sub

    Private Sub menuEthernetSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEthernetSetup.Click
        OpenEthernetSetup()
    End Sub

    Private Sub menuMapCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMapCompFuel.Click
        openCompMap()
    End Sub

    ''' <summary>
    ''' Each user item passes its fixed slot, matching the caption setupMenus gave it.
    ''' </summary>
    Private Sub menuUser0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser0.Click
        openUser(0)
    End Sub

    Private Sub menuUser1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser1.Click
        openUser(1)
    End Sub

    Private Sub menuUser2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser2.Click
        openUser(2)
    End Sub

    Private Sub menuUser3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser3.Click
        openUser(3)
    End Sub

    Private Sub menuUser4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser4.Click
        openUser(4)
    End Sub

    Private Sub menuUser5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser5.Click
        openUser(5)
    End Sub

    Private Sub menuUser6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser6.Click
        openUser(6)
    End Sub

    Private Sub menuUser7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser7.Click
        openUser(7)
    End Sub


    Private Sub menuUserCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUserCut.Click
        OpenAnalog1()
    End Sub

    Private Sub menuSetupLight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupLight.Click
        OpenLight()
    End Sub

    Private Sub menuCylinderCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCylinderCompFuel.Click
        OpenCylinderFuel()
    End Sub

#End Region


    ''' <summary>
    ''' Rebuilds all eight user captions from engineData.user each time it runs, then updatePwmMenu
    ''' handles the PWM menu.
    ''' </summary>
    Public Sub setupMenus()
        menuUser0.Text = getUserText(0)
        menuUser1.Text = getUserText(1)
        menuUser2.Text = getUserText(2)
        menuUser3.Text = getUserText(3)
        menuUser4.Text = getUserText(4)
        menuUser5.Text = getUserText(5)
        menuUser6.Text = getUserText(6)
        menuUser7.Text = getUserText(7)
        updatePwmMenu()

    End Sub

    ''' <summary>
    ''' A user whose channel is USER_CHANNEL_NONE gets no channel name; otherwise any type other
    ''' than USER_TYPE_MODIFY_FUEL is labelled Ignition. For index 2 with a fuel type the text is
    ''' Fuel Compensation - U3: followed by the userInputChannelArray entry for that user's channel.
    ''' </summary>
    Private Function getUserText(ByVal index As Byte) As String
        If engineData.user(index).channel = USER_CHANNEL_NONE Then
            ' The shown number is index + 1, so the menus read U1 to U8.
            getUserText = "Not Defined - U" & (index + 1) & ": "
        Else
            If engineData.user(index).type = USER_TYPE_MODIFY_FUEL Then
                getUserText = "Fuel Compensation - U" & (index + 1) & ": "
            Else
                getUserText = "Ignition Compensation - U" & (index + 1) & ": "
            End If
            getUserText = getUserText & userInputChannelArray(engineData.user(index).channel)
        End If
    End Function


#Region "main form - Window Menu"

    ''' <summary>
    ''' Hides rather than closes the child whose id is in windowWithFocus, so the form and its
    ''' contents survive and can be shown again. The ids are not in order; a window without a Case
    ''' here falls into Case Else, is not hidden and keeps its open flag.
    ''' </summary>
    Public Sub closeCurrentWindow()
        Dim index As Integer
        ' flag stays True only when a Case hid a form, and only then is the saveWindow slot
        ' cleared.
        Dim flag As Boolean = True

        index = windowWithFocus

        Select Case index
            Case 1
                frmFuelGrid.Visible = False
            Case 2
                frmIgnitionGrid.Visible = False
            Case 3
                frmData.Visible = False
            Case 26
                frmRealTimePlot.Visible = False
            Case 4
                frmSetup.Visible = False

            Case 9
                frmComp.Visible = False
            Case 10
                frmAccel.Visible = False

            Case 8
                frmTriggerDiagnostics.Visible = False
            Case 11
                frmCylinder.Visible = False
            Case 68
                frmCylinderFuel.Visible = False
            Case 52
                frmAnalog.Visible = False
            Case 15
                frmTables.Visible = False
            Case 13
                frmDigitalInput.Visible = False
            Case 14
                frmDigitalOutput.Visible = False
            Case 7
                frmOutputDiagnostics.Visible = False
            Case 69
                frmDigitalNames.Visible = False

            Case 5
                frm3DFuelPlot.Visible = False
            Case 6
                frm3DIgnitionPlot.Visible = False
            Case 29
                frm3DLambdaCorrection.Visible = False
            Case 28
                frm3DLambdaDesired.Visible = False

            Case 16
                frmFuelFactors.Visible = False
            Case 17
                frmIgnitionFactors.Visible = False

            Case 18
                frmStatus.Visible = False
            Case 21
                frmDataAcquisition.Visible = False
            Case 22
                frmInputDiagnostics.Visible = False
            Case 23
                frmIac.Visible = False
            Case 24
                frmYfz.Visible = False
            Case 25
                frmLambda.Visible = False
            Case 19
                frmDesiredLambdaGrid.Visible = False
            Case 27
                frmLambdaArray.Visible = False

            Case 32
                frmSensor.Visible = False
            Case 33
                frmDataUser.Visible = False
            Case 34
                frmDataAcquisitionSetup.Visible = False
            Case 35
                frmPeakAndHold.Visible = False
            Case 30
                frmDataAcquisitionChannel.Visible = False
            Case 20
                frmSystemColors.Visible = False
            Case 45
                frmNotes.Visible = False

            Case 50
                frmFuelAngle.Visible = False
            Case 53
                frmTractionControl.Visible = False
            Case 54
                frmSecondaryTables.Visible = False
            Case 55
                frmExtra.Visible = False
            Case 56
                frm2dGraph.Visible = False
            Case 57
                frm3dGraph.Visible = False
            Case 59
                frmCompMap.Visible = False

            Case 12
                frmLight.Visible = False
            Case 37
                ' PWM forms use ids 37 to 44, so the array index is the id minus 37.
                frmPwmArray(0).Visible = False
            Case 38
                frmPwmArray(1).Visible = False
            Case 39
                frmPwmArray(2).Visible = False
            Case 40
                frmPwmArray(3).Visible = False
            Case 41
                frmPwmArray(4).Visible = False
            Case 42
                frmPwmArray(5).Visible = False
            Case 43
                frmPwmArray(6).Visible = False
            Case 44
                frmPwmArray(7).Visible = False

            Case 46
                ' Compensation forms use ids 46 to 49, index = id - 46.
                frmCompArray(0).Visible = False
            Case 47
                frmCompArray(1).Visible = False
            Case 48
                frmCompArray(2).Visible = False
            Case 49
                frmCompArray(3).Visible = False

            Case 60
                ' User forms use ids 60 to 67, index = id - 60; id 60 hides frmUserArray(0).
                frmUserArray(0).Visible = False
            Case 61
                frmUserArray(1).Visible = False
            Case 62
                frmUserArray(2).Visible = False
            Case 63
                frmUserArray(3).Visible = False
            Case 64
                frmUserArray(4).Visible = False
            Case 65
                frmUserArray(5).Visible = False
            Case 66
                frmUserArray(6).Visible = False
            Case 67
                frmUserArray(7).Visible = False

            Case 0
                ' Id 0 means no child has focus; it also keeps slot 0, this window's own bounds,
                ' from being marked closed.
                flag = False

            Case Else
                flag = False
                Debug.Print("unknown Window   " & CStr(index))
        End Select
        If flag = True Then
            ' The window id doubles as the saveWindow slot, so id 23 clears saveWindow(23).open
            ' for frmIac.
            saveWindow(index).open = False
            Debug.Print("currentwindow    " & CStr(index))
        End If
    End Sub

    Private Sub menuCloseCurrentWindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCloseCurrentWindow.Click
        closeCurrentWindow()
    End Sub


#End Region

    Private Sub menuDebug_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDebug.Click
        frmDebug.MdiParent = Me
        frmDebug.Show()
        frmDebug.displayString("Debug Start", True)
    End Sub


#Region "help menu"

    Private Sub menuHelpManualChm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpManualChm.Click
        Debug.Print("Help")
        ' CStr turns the number into the string that displayHelp passes on as the TopicId.
        displayHelp(CStr(10001))
    End Sub

#End Region

#End Region

End Class

''' <summary>
''' A HelpProvider whose help string is treated as a topic id: when a control's help string is
''' requested, the string registered for it is handed to displayHelp and an empty string is returned
''' in its place.
''' </summary>
Public Class MyHelpProvider
    Inherits HelpProvider

    Public Overrides Function GetHelpString(ByVal ctl As System.Windows.Forms.Control) As String
        Dim helpString As String
        helpString = MyBase.GetHelpString(ctl).ToString
        frmMain.displayHelp(helpString)
        Return ""
    End Function
End Class
