' Captures trigger diagnostic samples through frmEthernet, or loads them from a .peDiag file, and
' turns them into 24 traces: crank and cam analog values, status bits, injector and coil bits,
' tooth number and RPM. It plots them beside a DataGridView in which row r labels trace r-1 and
' shows its value at two cursors. GetData and readTheData fill graphData.yRaw. reDrawGraph then
' runs hidePlots, MoveGrid, FindMaxMin, ScalePlot and updateText in that order before Refresh
' raises Paint for DrawGraph. Zoom, unZoom, pan, the mouse and the arrow keys change the shared
' window indexMin..indexMax or the cursor indexes, then redraw.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Brush
Imports System.Drawing.Drawing2D

Public Class frmTriggerDiagnostics
    ''' <summary>
    ''' Cursor A is red in both its plot line and the heading of grid column 1; cursor B is blue for
    ''' column 2.
    ''' </summary>
    Dim cursorAColor As Color = Color.Red
    Dim cursorAPen As New Pen(cursorAColor, 1)
    Dim cursorBColor As Color = Color.Blue
    Dim cursorBPen As New Pen(cursorBColor, 1)
    ''' <summary>
    ''' Read by the field initializer before the constructor body runs, so it holds the form colour
    ''' from before SetupFrame switches Me.BackColor to plotBackgroundColor; grid cells keep that
    ''' earlier colour.
    ''' </summary>
    Dim gridBackgroundColor As Color = Me.BackColor
    Dim gridColor As Color = Color.Black
    Dim plotBackgroundColor As Color = Color.Black
    Dim plotLineColor As Color = Color.LimeGreen
    Dim plotLinePen As New Pen(plotLineColor, 1)
    Dim plotGridColor As Color = Color.LightGreen
    ''' <summary>
    ''' A 0.1-wide pen, made dotted in SetupFrame, draws the horizontal line under each visible grid
    ''' row across the plot area.
    ''' </summary>
    Dim plotGridPen As New Pen(plotGridColor, 0.1)
    ''' <summary>
    ''' Slot in frmGlobal.saveWindow that holds this form's open flag, geometry and window state; it
    ''' is set to 8 after SetupFrame, the same number frmActivated writes as the focused window.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' False while the constructor builds the form and briefly inside reDrawGraph; while it is
    ''' False, reDrawGraph, MoveGrid's layout block, DrawGraph, the row-height, scroll and hide
    ''' handlers and updateArmButton do nothing.
    ''' </summary>
    Dim setupFinishedFlag As Boolean
    ''' <summary>
    ''' Each button is created hidden in SetupFrame; the same actions are reached through menu
    ''' items, and MoveGrid still positions the buttons.
    ''' </summary>
    Dim zoomButton, unZoomButton, getButton, redrawButton, saveButton, readButton, extractButton, armButton As Button
    Dim armedFlag As Boolean
    ''' <summary>
    ''' Created hidden; hidePlots reads the hide menu items, not these boxes, and their change
    ''' handler only redraws.
    ''' </summary>
    Dim hideCheckBox(1) As CheckBox
    Dim drawGraphFlag As Boolean
    Dim label1, label2, label3, label4, label5, armLabel As Label
    Dim label1Offset(1), label2Offset(1) As Single
    Dim graphX(2048) As Single
    Dim graphY(2048, 2) As Single
    ''' <summary>
    ''' Shared plot state: raw samples (xRaw, yRaw), pixel coordinates (xData, yData), the visible
    ''' index window, cursor indexes, per-channel min/max and axis limits, row windows and
    ''' frameWidth. LoadGraphicsData sizes its arrays, and the other methods index them assuming it
    ''' has run.
    ''' </summary>
    Dim graphData As graphType
    ' Cursor
    Dim mouseX, mouseY As Single
    Dim mouseDownFlag As Boolean
    ''' <summary>
    ''' Pixel x where cursor A was last drawn, written by DrawGraph; PlotMouseDown hit-tests against
    ''' it and AdjustCursor turns it back into a sample index.
    ''' </summary>
    Dim cursorAx As Single
    Dim moveCursorAFlag As Boolean
    Dim cursorBx As Single
    Dim moveCursorBFlag As Boolean
    ''' <summary>
    ''' Set when a mouse press misses both cursors, so that later moves pan the window instead of
    ''' dragging a cursor.
    ''' </summary>
    Dim movePlotFlag As Boolean
    Dim plotX1, plotX2 As Integer

    Dim myCheckBox(10) As CheckBox

    ''' <summary>
    ''' Time per sample in milliseconds. 1 is the default and the fallback for files without a
    ''' stored value, and updateText then labels intervals in samples rather than ms or s; GetData
    ''' derives the real value and saveTheData stores it.
    ''' </summary>
    Dim deltaTime As Single
    ''' <summary>
    ''' Counts Timer1 ticks so that the first tick passes without a capture.
    ''' </summary>
    Dim tmpCounter As Long
    ''' <summary>
    ''' Mouse x at the previous pan step; PlotMouseMove resets it after each pan, so panDistance is
    ''' the movement since the last event, not since the press.
    ''' </summary>
    Public panStart As Integer ' for pan
    Public panDistance As Single ' for pan
    ' My data
    Dim myNumberOfInjectors As Byte
    Dim myNumberOfCoils As Byte
    Dim mySyncSensorType As Byte
    ''' <summary>
    ''' Multi-line ECU settings summary shown in label3 and saved as the trailing string of a
    ''' .peDiag file.
    ''' </summary>
    Dim infoText As String
    ''' <summary>
    ''' Cleared before GetData's wait loop and set by Timer3_Tick, which ends the loop after
    ''' Timer3's interval.
    ''' </summary>
    Dim waitForDelayFlag As Boolean
    ''' <summary>
    ''' Text for the cursor labels in the plot's top strip; updateText writes these strings and
    ''' DrawGraph copies them onto label1 and label2.
    ''' </summary>
    Dim myLabelStrA As String
    Dim myLabelStrB As String
    ''' <summary>
    ''' Sample-rate choice of 0, 1 or 2 picked from the menus and passed to
    ''' frmEthernet.StartDiagnostics at the next capture; the default of 1 matches the second item
    ''' of each menu group being checked.
    ''' </summary>
    Dim zeroRpmSampleRate As Byte
    Dim validRpmSampleRate As Byte

    ''' <summary>
    ''' Order matters here. SetupFrame runs with setupFinishedFlag False, so the many row-height
    ''' changes it makes do not trigger redraws. It also calls LoadGraphicsData, which sizes the
    ''' graphData arrays that LoadDebugData fills afterwards.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Initializations
        setupFinishedFlag = False
        DoubleBuffered = True ' prevent form flicker
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetupFrame()
        Me.Text = "Trigger Diagnostics"
        windowNumber = 8
        setupFinishedFlag = True

        ' Do my Graphics initializations
        graphData.indexMin = 500 ' For plot zoom to only look at a part of the table
        graphData.indexMax = 600
        graphData.indexOffset = 0 ' offset when dragging the plot
        ' The initial cursors sit on the edges of the initial 500..600 window, so both are drawn;
        ' GetData and readTheData replace these with positions across the full range.
        graphData.cursorBIndex = 600
        graphData.cursorAIndex = 500
        deltaTime = 1 ' ms

        ' Set shortcut keys
        menuZoomIn.ShortcutKeyDisplayString = "+"
        menuZoomOut.ShortcutKeyDisplayString = "-"
        menuMoveA.ShortcutKeyDisplayString = "Arrow or drag with mouse"
        menuMoveB.ShortcutKeyDisplayString = "Shift arrow or drag with mouse"

        ' Runs after SetupFrame so the arrays exist; it replaces whatever LoadGraphicsData
        ' produced with flat zero traces until real data arrives.
        LoadDebugData()

        'defeault values for zero and valid RPM sample rates
        zeroRpmSampleRate = 1
        validRpmSampleRate = 1
        menuValidRpmRate2.Checked = True
        menuZeroRpmRate2.Checked = True
    End Sub


    ''' <summary>
    ''' Sets xRaw to the sample index and zeroes every channel in yRaw, giving drawable placeholder
    ''' data of the size LoadGraphicsData chose.
    ''' </summary>
    Private Sub LoadDebugData()
        Dim i, j As Integer
        For i = 0 To UBound(graphData.yRaw)
            graphData.xRaw(i) = i
            For j = 0 To UBound(graphData.yRaw, 2)
                graphData.yRaw(i, j) = 0
            Next
        Next

    End Sub

    ''' <summary>
    ''' Marks this form as the focused window, using the same 8 as windowNumber, and reapplies the
    ''' default row heights and row visibility each time the form is activated.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 8
        setupPlots()
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' A close by the user records the window as closed, and the window state is saved whatever the
    ''' close reason. When frmGlobal.overrideDisposeFlag is set, the close is cancelled and the form
    ''' is hidden, so this instance and its data survive.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' if user is closing window then window is closed - unload says otherwise - this will hide if unload=0
        If e.CloseReason = CloseReason.UserClosing Then
            ' user closing
            frmGlobal.saveWindow(windowNumber).open = 0
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        'write other data here as necessary
        If frmGlobal.overrideDisposeFlag Then
            ' user wants to keep this open and invisible
            e.Cancel = 1
            Me.Visible = 0
        End If

    End Sub
    ' Buttons and boxes
    Private Sub SetupFrame()
        getButton = New Windows.Forms.Button
        getButton.Text = "Get"
        getButton.AutoSize = True
        TopPanel.Controls.Add(getButton)
        AddHandler getButton.Click, AddressOf getButtonClick
        getButton.Visible = False

        zoomButton = New Windows.Forms.Button
        zoomButton.Text = "Zoom In"
        zoomButton.AutoSize = True
        TopPanel.Controls.Add(zoomButton)
        AddHandler zoomButton.Click, AddressOf zoomButtonClick
        zoomButton.Visible = False

        unZoomButton = New Windows.Forms.Button
        unZoomButton.Text = "Zoom Out"
        unZoomButton.AutoSize = True
        TopPanel.Controls.Add(unZoomButton)
        AddHandler unZoomButton.Click, AddressOf unZoomButtonClick
        unZoomButton.Visible = False

        redrawButton = New Windows.Forms.Button
        redrawButton.Text = "Redraw"
        redrawButton.AutoSize = True
        TopPanel.Controls.Add(redrawButton)
        AddHandler redrawButton.Click, AddressOf redrawButtonClick
        redrawButton.Visible = False

        saveButton = New Windows.Forms.Button
        saveButton.Text = "Save to File"
        saveButton.AutoSize = True
        TopPanel.Controls.Add(saveButton)
        AddHandler saveButton.Click, AddressOf saveButtonClick
        saveButton.Visible = False

        extractButton = New Windows.Forms.Button
        extractButton.Text = "Extract Analog Data"
        extractButton.AutoSize = True
        TopPanel.Controls.Add(extractButton)
        AddHandler extractButton.Click, AddressOf extractButtonClick
        extractButton.Visible = False

        armButton = New Windows.Forms.Button
        armButton.Text = "Auto Trigger"
        armButton.AutoSize = True
        TopPanel.Controls.Add(armButton)
        AddHandler armButton.Click, AddressOf armButtonClick
        armedFlag = False
        armButton.Visible = False

        readButton = New Windows.Forms.Button
        readButton.Text = "Read from File"
        readButton.AutoSize = True
        TopPanel.Controls.Add(readButton)
        AddHandler readButton.Click, AddressOf readButtonClick
        readButton.Visible = False

        Dim i As Integer

        ' Tag holds the box index, although the shared handler does not look at which box changed.
        For i = 0 To 1
            hideCheckBox(i) = New Windows.Forms.CheckBox
            With hideCheckBox(i)
                .AutoSize = True
                TopPanel.Controls.Add(hideCheckBox(i))
                .Tag = i
                AddHandler .CheckedChanged, AddressOf hideCheckBoxCheckChanged
            End With
        Next
        hideCheckBox(0).Text = "Hide Injectors"
        hideCheckBox(1).Text = "Hide Coils"
        hideCheckBox(0).Visible = False
        hideCheckBox(1).Visible = False

        ' Plot background forms
        plotGridPen.DashStyle = Drawing2D.DashStyle.Dot

        ' Make labels for the graphics
        ' arm label
        armLabel = New Windows.Forms.Label
        ' Added to the form itself rather than to a panel, so it floats over the plot area;
        ' DrawGraph re-centres it on each paint.
        Me.Controls.Add(armLabel)
        With armLabel
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = Me.plotBackgroundColor
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            .Text = ""
        End With
        ' two cursor labels
        label1 = New Windows.Forms.Label
        ' label1 and label2 sit on the form over the plot's top strip; DrawGraph moves them and
        ' fills them from myLabelStrA and myLabelStrB.
        Me.Controls.Add(label1)
        With label1
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = Me.plotBackgroundColor
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            .Text = "A"
        End With
        label1Offset(0) = -6.8
        label1Offset(1) = -19.56
        label2Offset(0) = -6.8
        label2Offset(1) = -19.56
        label2 = New Windows.Forms.Label
        Me.Controls.Add(label2)
        With label2
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = Me.plotBackgroundColor
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            .Text = "B"
        End With
        ' Time label
        label4 = New Windows.Forms.Label
        TopPanel.Controls.Add(label4)
        With label4
            .Visible = True
            .AutoSize = True
            .Text = "Interval A->B:       "
        End With
        label3 = New Windows.Forms.Label
        ' Shows infoText in FillPanel under the grid; the fixed-width font keeps the padEnd
        ' columns built by createInfoText aligned.
        FillPanel.Controls.Add(label3)
        With label3
            .Font = New Font("Courier New", fontSize8, FontStyle.Bold)
            .AutoSize = True
            .Visible = True
            .Text = ""
        End With
        label5 = New Windows.Forms.Label
        TopPanel.Controls.Add(label5)
        With label5
            .Visible = True
            .AutoSize = True
            .Text = "Drag cursors with mouse to move." & vbCrLf _
            & "Arrow to move Cursor A, shift-Arrow to move Cursor B"
            .Visible = 0
        End With
        ' The interval label starts hidden, but updateText keeps its text current.
        label4.Visible = 0
        ' Initialize the scroll bar
        With VScrollBar1
            .Minimum = 0
            .Maximum = 10
            .SmallChange = 1
            .LargeChange = 1
            .Value = 0
        End With
        ' Initialized the Grid 
        With Grid
            ' Row 0 holds the column headings, and rows 1..24 label traces 0..23 in order; Item
            ' takes the column first, then the row. DrawGraph, ScalePlot and updateText all rely
            ' on this row r to trace r-1 mapping.
            .RowCount = 25
            .ColumnCount = 3
            .Item(0, 0).Value = "Signal"
            .Item(1, 0).Value = "Cursor" + vbCrLf + "A"
            .Item(1, 0).Style.WrapMode = DataGridViewTriState.True
            .Item(2, 0).Value = "Cursor" + vbCrLf + "B"
            .Item(2, 0).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 1).Value = "Trigger" + vbCrLf + "Analog"
            .Item(0, 1).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 2).Value = "Trigger"
            .Item(0, 3).Value = "Trigger Error"
            .Item(0, 4).Value = "Sync" + vbCrLf + "Analog"
            .Item(0, 4).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 5).Value = "Sync"
            .Item(0, 6).Value = "Sync Error"
            .Item(0, 7).Value = "Injector #1"
            .Item(0, 8).Value = "Injector #2"
            .Item(0, 9).Value = "Injector #3"
            .Item(0, 10).Value = "Injector #4"
            .Item(0, 11).Value = "Injector #5"
            .Item(0, 12).Value = "Injector #6"
            .Item(0, 13).Value = "Injector #7"
            .Item(0, 14).Value = "Injector #8"
            .Item(0, 15).Value = "Coil #1"
            .Item(0, 16).Value = "Coil #2"
            .Item(0, 17).Value = "Coil #3"
            .Item(0, 18).Value = "Coil #4"
            .Item(0, 19).Value = "Coil #5"
            .Item(0, 20).Value = "Coil #6"
            .Item(0, 21).Value = "Coil #7"
            .Item(0, 22).Value = "Coil #8"
            .Item(0, 23).Value = "Trigger" + vbCrLf + "Tooth"
            .Item(0, 23).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 24).Value = "RPM"
            .Item(0, 24).Style.WrapMode = DataGridViewTriState.True

            ' Every cell gets the same look, and the selection colours copy the normal ones so
            ' that a clicked cell does not appear selected.
            For i = 0 To 2
                Dim j As Integer
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.ForeColor = gridColor
                    .Item(i, j).Style.BackColor = gridBackgroundColor
                    .Item(i, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Bold)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next
            Next
            .Item(2, 0).Style.ForeColor = cursorBColor
            .Item(1, 0).Style.ForeColor = cursorAColor
            ' Called here while setupFinishedFlag is still False, so its row-height changes raise
            ' RowHeightChanged without redrawing.
            setupPlots()
        End With

        ' The panels copy the form colour before it is switched to the plot background, so only
        ' the area the traces are painted on shows as dark plot background.
        TopPanel.BackColor = Me.BackColor
        LeftPanel.BackColor = Me.BackColor
        RightPanel.BackColor = Me.BackColor
        FillPanel.BackColor = Me.BackColor
        Me.BackColor = plotBackgroundColor

        ' With zero counts, hidePlots hides the sync, injector and coil rows until a capture or a
        ' file sets real values.
        mySyncSensorType = 0
        myNumberOfCoils = 0
        myNumberOfInjectors = 0

        ' Sizes graphData from triggerDiagnosticsTmpArray and converts whatever the shared capture
        ' arrays currently hold.
        LoadGraphicsData()
    End Sub
    ''' <summary>
    ''' Restores fixed widths, and fixed heights for the rows hidePlots does not size (the header,
    ''' trigger rows 1 to 3, tooth row 23 and RPM row 24), then lets hidePlots size and hide the
    ''' configurable rows.
    ''' </summary>
    Private Sub setupPlots()
        With Grid
            ' Set defaults
            .Columns(0).Width = 85
            .Columns(1).Width = 50
            .Rows(0).Height = 30
            .Rows(1).Height = 90
            .Rows(2).Height = 30
            .Rows(3).Height = 30
            .Rows(23).Height = 90
            .Rows(24).Height = 60
        End With
        hidePlots()
    End Sub
    ''' <summary>
    ''' First makes every row visible. Then it shows or hides sync rows 4..6, injector rows 7..14
    ''' and coil rows 15..22 from the capture's configuration and the hide menus, giving hidden
    ''' configurable rows height 0. Finally the scroll position hides the leading visible rows.
    ''' </summary>
    Private Sub hidePlots()
        With Grid
            ' Make all visible to measure height
            Dim i As Integer
            For i = 0 To .RowCount - 1
                .Rows(i).Visible = True
            Next

            If mySyncSensorType = 0 Then
                .Rows(4).Visible = False
                .Rows(4).Height = 0
                .Rows(5).Visible = False
                .Rows(5).Height = 0
                .Rows(6).Visible = False
                .Rows(6).Height = 0
            Else
                .Rows(4).Visible = True
                .Rows(4).Height = 90
                .Rows(5).Visible = True
                .Rows(5).Height = 30
                .Rows(6).Visible = True
                .Rows(6).Height = 30
            End If

            Dim j As Integer
            ' Injector n uses row 6+n, so with 4 injectors rows 7..10 follow the hide menu and
            ' rows 11..14 are hidden; with 8 injectors the second loop does not run.
            For j = 1 To myNumberOfInjectors
                If Me.menuHideInjectors.Checked Then
                    .Rows(6 + j).Visible = False
                    .Rows(6 + j).Height = 0
                Else
                    .Rows(6 + j).Visible = True
                    .Rows(6 + j).Height = 30
                End If
            Next
            For j = myNumberOfInjectors + 1 To 8
                .Rows(6 + j).Visible = False
                .Rows(6 + j).Height = 0
            Next

            ' Coil n uses row 14+n, covering rows 15..22 in the same way as the injectors.
            For j = 1 To myNumberOfCoils
                If Me.menuHideCoils.Checked Then
                    .Rows(14 + j).Visible = False
                    .Rows(14 + j).Height = 0
                Else
                    .Rows(14 + j).Visible = True
                    .Rows(14 + j).Height = 30
                End If
            Next
            For j = myNumberOfCoils + 1 To 8
                .Rows(14 + j).Visible = False
                .Rows(14 + j).Height = 0
            Next

            ' Check Scroll bar position - hide the graphs scrolled off the top
            Dim graphNum As Integer = 0
            For i = 1 To .RowCount - 1
                If .Rows(i).Visible Then ' only want visible grpahs
                    If graphNum < VScrollBar1.Value Then
                        .Rows(i).Visible = False
                        graphNum += 1
                    End If
                End If
            Next

        End With
    End Sub
    ''' <summary>
    ''' Writes the current capture as a binary .peDiag file: a 4-byte header, the sync type and
    ''' injector and coil counts, deltaTime, every sample of every channel, the xRaw indexes and
    ''' infoText. readTheData reads the fields in the same order and sizes and takes the sample
    ''' count from its current arrays, so both sides must agree on UBound.
    ''' </summary>
    Private Sub saveTheData()
        Dim saveFileDialog1 As New SaveFileDialog
        Dim myFile As String
        Dim fs As System.IO.FileStream
        Dim myByte As Byte
        Dim myUShort As UInt16
        Dim i, j, k As Integer

        ' Define the dialog and get the drive and directory from user
        With saveFileDialog1
            .InitialDirectory = startUpDirectory
            .Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
            .AddExtension = True
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                myFile = .FileName

                Dim fi As New System.IO.FileInfo(myFile)

                ' Write the file
                Dim f = fi.OpenWrite()

                Using w = New System.IO.BinaryWriter(f)
                    ' File section
                    myByte = Asc("P")  ' next 3 bytes are "PE" followed by a version number
                    w.Write(myByte)
                    myByte = Asc("E")
                    w.Write(myByte)
                    myByte = 2 ' version number- save this in the file as the 3rd byte: Changed from 1 to 2 for this version with added deltaTime value
                    w.Write(myByte)
                    myByte = 26 ' marks this as a trigger diagnostics file - triggered diagnostics opened from a larger file would be 27
                    w.Write(myByte)

                    ' Engine data
                    'also used to rebuild traces screen
                    w.Write(mySyncSensorType)
                    w.Write(myNumberOfInjectors)
                    w.Write(myNumberOfCoils)

                    'time between samples for this data set
                    w.Write(deltaTime)


                    ' Yraw
                    For i = 0 To UBound(graphData.yRaw)
                        For j = 0 To UBound(graphData.yRaw, 2)
                            If j = 0 Or j = 3 Then ' single float point
                                w.Write(graphData.yRaw(i, j))
                            ElseIf j = 23 Then 'Unsigned 16 bit integer
                                myUShort = CUShort(graphData.yRaw(i, j))
                                w.Write(myUShort)
                            Else ' byte
                                myByte = CByte(graphData.yRaw(i, j))
                                w.Write(myByte)
                            End If
                        Next
                    Next

                    ' Xraw
                    For i = 0 To UBound(graphData.xRaw)
                        myUShort = CUShort(graphData.xRaw(i))
                        w.Write(myUShort)
                    Next
                    ' Write the string
                    w.Write(If(infoText, ""))
                    w.Close()
                    frmMain.myMsgBox("Done!", myMsgBoxType.Ok)
                End Using
            End If
        End With

    End Sub
    Private Sub saveButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        saveTheData()
    End Sub
    ''' <summary>
    ''' Builds infoText from the live ECU settings and readings when ecuOnline, and empties it
    ''' otherwise. Each line pads its fields to fixed widths (36, 25, 30 and sometimes 45
    ''' characters) so that label3's Courier New text shows them as columns.
    ''' </summary>
    Private Sub createInfoText()
        Dim strSep As String = "      "
        If ecuOnline Then
            infoText = ""
            infoText += "Version: " & p1VersionString & vbCrLf
            infoText += vbCrLf
            infoText += padEnd("Trigger Sensor: " & triggerSensorTypeArray(engineData.triggerSensorType), 36)
            infoText += padEnd(triggerWheelTypeArray(engineData.triggerWheelType), 25)
            ' Trigger sensor type 0 is described with peak-tracking and zero-crossing wording; any
            ' other type is described with edge wording.
            If engineData.triggerSensorType = 0 Then
                If engineData.triggerPeakType > 0 Then
                    infoText += padEnd("Peak Track Low Checked", 30)
                Else
                    infoText += padEnd("Peak Track Low NOT Checked", 30)
                End If
                If engineData.triggerPolarityType > 0 Then
                    infoText += "Positive Going Zero Crossing Checked"
                Else
                    infoText += "Positive Going Zero Crossing NOT Checked"
                End If
            Else
                If engineData.triggerPolarityType > 0 Then
                    infoText += "Rising Edge Checked"
                Else
                    infoText += "Rising Edge NOT Checked"
                End If
            End If
            infoText += vbCrLf
            infoText += padEnd("Sync Sensor: " & syncSensorTypeArray(engineData.syncSensorType), 36)
            ' Sync details are added only for a nonzero sync sensor type; type 1 uses the peak and
            ' zero-crossing wording, and other types use the edge wording.
            If engineData.syncSensorType <> 0 Then
                infoText += padEnd(syncPulsesArray(engineData.syncPulsesType), 25)
                If engineData.syncSensorType = 1 Then
                    If engineData.syncPeakType > 0 Then
                        infoText += padEnd("Peak Track Low Checked", 30)
                    Else
                        infoText += padEnd("Peak Track Low NOT Checked", 30)
                    End If
                    If engineData.syncPolarityType > 0 Then
                        infoText += padEnd("Positive Going Zero Crossing Checked", 45)
                    Else
                        infoText += padEnd("Positive Going Zero Crossing NOT Checked", 45)
                    End If
                Else
                    If engineData.syncPolarityType > 0 Then
                        infoText += padEnd("Rising Edge Checked", 30)
                    Else
                        infoText += padEnd("Rising Edge NOT Checked", 30)
                    End If
                End If
                infoText += "Sync Tooth " & CStr(engineData.syncTooth)
            End If
            infoText += vbCrLf
            infoText += padEnd("Fuel Type: " & injectionTypeArray(engineData.injectionType), 36)
            infoText += padEnd("Open Time " & realTimeData.fuel.cal.ToString("F2"), 25)
            infoText += padEnd("Fuel Angle " & realTimeData.fuelAngle.ToString("F1"), 30)
            infoText += computeFuelStatusString()
            infoText += vbCrLf
            infoText += padEnd("Ignition Type: " & ignitionTypeArray(engineData.ignitionType), 36)
            infoText += padEnd("Angle " & realTimeData.ignition.cal.ToString("F1"), 25)
            ' chargeTime is divided by 100 before display, so 350 shows as 3.50.
            infoText += padEnd("Charge Time " & (realTimeData.chargeTime / 100).ToString("F2"), 30)
            infoText += computeIgnitionStatusString()
            infoText += vbCrLf
            Dim i As Integer
            Dim tdcToothString As String = "TDC Tooth: "
            Dim tdcAngleString As String = "TDC Angle: "
            ' Must run before the loop, which reads numberOfCoilsAndInjectors to know how many
            ' cylinder tooth and angle entries to list, each padded to 5 characters.
            computeNumberOfCoilsAndInjectors()
            For i = 0 To numberOfCoilsAndInjectors - 1
                tdcToothString += pad(engineData.cylinderTooth(i), 5)
                tdcAngleString += pad(engineData.cylinderOffsetAngle(i), 5)
            Next
            infoText += tdcToothString & vbCrLf & tdcAngleString
        Else
            infoText = ""
        End If
    End Sub
    ''' <summary>
    ''' Loads a .peDiag file written by saveTheData into graphData, replacing the capture's
    ''' configuration, deltaTime and infoText, then shows the whole capture. It checks bytes 0, 1
    ''' and 3 of the header; byte 2 only decides whether a deltaTime Single follows.
    ''' </summary>
    Private Sub readTheData()
        Dim myFile, myInfoString As String
        Dim fs As System.IO.FileStream
        Dim myByte, i, j, k As Integer
        Dim mySequence(3) As Byte
        Dim validFile As Boolean

        validFile = True
        ' Define the dialog and get the drive and directory from user
        Dim openFileDialog1 As New OpenFileDialog()
        ' Define the dialog and get the drive and directory from user
        With openFileDialog1
            .InitialDirectory = startUpDirectory
            .Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                myFile = .FileName

                Dim fi As New System.IO.FileInfo(myFile)
                ' save the new startup Directory
                startUpDirectory = System.IO.Path.GetDirectoryName(myFile)


                ' Read the file
                Dim f = fi.OpenRead()
                Dim mySize As Integer
                Using r = New System.IO.BinaryReader(f)

                    ' Read the file signature
                    For i = 0 To 3
                        mySequence(i) = r.ReadByte()
                    Next
                    ' 80 and 69 are the character codes of the 'P' and 'E' that saveTheData writes
                    ' with Asc, and 26 is the type byte it writes.
                    If mySequence(0) = 80 And mySequence(1) = 69 And mySequence(3) = 26 Then ' Specific to this version of peDiag files
                        ' Engine data

                        mySyncSensorType = r.ReadByte()
                        myNumberOfInjectors = r.ReadByte()
                        myNumberOfCoils = r.ReadByte()

                        ' Files with version byte 2 carry deltaTime. Any other version reads no
                        ' bytes here and falls back to 1, so intervals are shown in samples.
                        If mySequence(2) = 2 Then ' new version with delta time
                            deltaTime = r.ReadSingle
                        Else
                            deltaTime = 1
                        End If

                        ' Reads the same 31-byte per-sample layout that saveTheData writes, for as
                        ' many samples as the current arrays hold.
                        For i = 0 To UBound(graphData.yRaw)
                            For j = 0 To UBound(graphData.yRaw, 2)
                                If j = 0 Or j = 3 Then ' single float point
                                    graphData.yRaw(i, j) = r.ReadSingle
                                ElseIf j = 23 Then 'Unsigned 16 bit integer
                                    graphData.yRaw(i, j) = r.ReadUInt16
                                Else ' byte
                                    graphData.yRaw(i, j) = r.ReadByte
                                End If
                            Next
                        Next

                        ' Xraw
                        For i = 0 To UBound(graphData.xRaw)
                            graphData.xRaw(i) = r.ReadUInt16
                        Next
                        ' A file that ends before the string makes ReadString throw
                        ' EndOfStreamException, which is caught to give an empty info text.
                        Try ' for backward compatability
                            myInfoString = r.ReadString
                        Catch
                            myInfoString = ""
                        End Try
                        r.Close()
                        infoText = myInfoString
                        label3.Text = infoText & vbCrLf & vbCrLf _
                            & "File: " & myFile
                    Else ' not a peDiag file
                        validFile = False
                    End If
                End Using
                ' Set up the graphics display, variables, etc
                If validFile Then
                    ' hidePlots runs first so the rows match the file's sync type and injector and
                    ' coil counts before reDrawGraph lays out the grid.
                    hidePlots()

                    ' Set the axes and local variables
                    graphData.indexMin = 0
                    graphData.indexMax = UBound(graphData.xData)
                    ' Cursors start at 5/16 and 11/16 of the full range; with an upper bound of
                    ' 1600 that is samples 500 and 1100.
                    graphData.cursorAIndex = graphData.indexMax * 5 / 16
                    graphData.cursorBIndex = graphData.indexMax * 11 / 16
                    graphData.indexOffset = 0 ' offset when dragging the plot

                    reDrawGraph()
                Else
                    frmMain.myMsgBox("Invalid peDiag file version. Please try v3.02.11", myMsgBoxType.Ok)
                End If
            End If
        End With

    End Sub
    Private Sub readButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        readTheData()
    End Sub
    ''' <summary>
    ''' Writes a CSV of time in seconds and the two analog channels, 0 and 3, for every sample
    ''' regardless of zoom. Time is i * deltaTime / 1000, so sample 250 at 0.5 ms gives 0.1250; with
    ''' deltaTime 1 the column is the sample index divided by 1000.
    ''' </summary>
    Private Sub extractTheData()
        Dim saveFileDialog1 As New SaveFileDialog
        Dim myFile As String
        Dim fs As System.IO.FileStream
        Dim myByte As Byte
        Dim myUShort As UInt16
        Dim myTime As Single
        Dim i, j, k As Integer

        ' Define the dialog and get the drive and directory from user
        With saveFileDialog1
            .InitialDirectory = startUpDirectory
            .Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
            If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                myFile = .FileName

                ' Write the file
                Using w = New System.IO.StreamWriter(myFile)
                    w.WriteLine("Time (sec),Trigger (crank),Sync (cam)")
                    For i = 0 To UBound(graphData.yRaw)
                        myTime = i * deltaTime / 1000
                        Dim myString As String = myTime.ToString("F4") + ", " _
                            + graphData.yRaw(i, 0).ToString("F2") + ", " _
                            + graphData.yRaw(i, 3).ToString("F2")
                        w.WriteLine(myString)
                    Next
                    w.Close()
                    frmMain.myMsgBox("Done!", myMsgBoxType.Ok)
                End Using
            End If
        End With

    End Sub
    Private Sub extractButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        extractTheData()
    End Sub
    Private Sub redrawButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        reDrawGraph()
    End Sub
    Private Sub zoomButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        zoom()
    End Sub
    ''' <summary>
    ''' Sets the window to the span between the cursors, adjusted by a fiftieth of their distance,
    ''' then clamps it to the array. deltaIndex has the sign of A minus B: A=500 and B=600 give -2
    ''' and a window of 498..602, while A=600 and B=500 give 2 and a window of 502..598.
    ''' </summary>
    Private Sub zoom()
        Dim deltaIndex As Single
        Dim myAbs As Integer
        deltaIndex = (graphData.cursorAIndex - graphData.cursorBIndex) / 50
        If graphData.cursorAIndex < graphData.cursorBIndex Then
            graphData.indexMin = graphData.cursorAIndex + deltaIndex
            graphData.indexMax = graphData.cursorBIndex - deltaIndex
        Else
            graphData.indexMin = graphData.cursorBIndex + deltaIndex
            graphData.indexMax = graphData.cursorAIndex - deltaIndex
        End If
        ' Clamping keeps FindMaxMin, ScalePlot and the draw loops inside the arrays.
        If graphData.indexMin < LBound(graphData.xData) Then
            graphData.indexMin = LBound(graphData.xData)
        End If
        If graphData.indexMax > UBound(graphData.xData) Then
            graphData.indexMax = UBound(graphData.xData)
        End If
        reDrawGraph()
    End Sub
    Private Sub unZoomButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        unZoom()
    End Sub
    ''' <summary>
    ''' Doubles the visible span by adding half of it on each side, then clamps each end separately,
    ''' so near an array end the span grows less. Example: 498..602 gives q1 = 52 and a window of
    ''' 446..654.
    ''' </summary>
    Private Sub unZoom()
        Dim q1, q2, upper, lower As Integer
        lower = LBound(graphData.xData)
        upper = UBound(graphData.xData)
        q1 = (graphData.indexMax - graphData.indexMin) / 2
        graphData.indexMax += q1
        If graphData.indexMax > upper Then
            graphData.indexMax = upper
        End If

        graphData.indexMin -= q1
        If graphData.indexMin < lower Then
            graphData.indexMin = lower
        End If
        reDrawGraph()
    End Sub
    ''' <summary>
    ''' Runs one capture. It stops frmMain.Timer1, starts diagnostics with the chosen sample rates,
    ''' waits for Timer3 while pumping messages, reads 18 frames through frmEthernet.GetDiagnostics,
    ''' then converts and displays the data. frmMain.Timer1 is re-enabled at the end whether or not
    ''' the capture succeeded.
    ''' </summary>
    Private Sub GetData()
        ' A capture is already waiting on Timer3
        If Timer3.Enabled Then
            Exit Sub
        End If
        ' update the form
        frmMain.Timer1.Enabled = False
        armedFlag = False
        frmMain.Cursor = Cursors.WaitCursor ' spinning wheel
        ' get the data
        frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate)
        ' Wait for Timer3 before grabbing data.
        VScrollBar1.Value = 0
        Timer3.Interval = 1000
        Timer3.Enabled = True
        waitForDelayFlag = False
        ' Spins, processing messages, until Timer3_Tick sets the flag about one second later.
        Do Until waitForDelayFlag = True
            Application.DoEvents()
        Loop

        ' Do your work here'
        Dim i, t As Integer
        Dim frameDone As Boolean
        Dim dataOk As Boolean
        ' The info text is built now from the live settings, so it describes the ECU as it was at
        ' capture time.
        createInfoText()
        label3.Text = infoText
        ' Get the data and display it
        ' Get the data for the analog conversions
        dataOk = True
        t = 0
        ' Frames 0..17 are fetched in order, and each gets up to 8 attempts, with t as the attempt
        ' number passed to GetDiagnostics. After the eighth failure dataOk becomes False and the
        ' remaining frames are skipped.
        For i = 0 To 17
            t = 0
            frameDone = False
            If dataOk Then
                While Not frameDone
                    If frmEthernet.GetDiagnostics(i, t) Then
                        frameDone = True
                    Else
                        t += 1
                        If t = 8 Then ' failure
                            ' Hard Error
                            dataOk = False
                            frameDone = True
                        End If
                    End If
                End While
            End If
        Next
        If dataOk Then
            frmEthernet.StopDiagnostics()

            ' Get the data for the digital signals, stored in frmGlobal.triggerDiagnosticsArray
            deltaTime = triggerDiagnosticsSampleTime / UBound(graphData.xData)
        End If

        If dataOk Then
            frmEthernet.fixDiagnosticsArray()
            'save this data to make the trace screens
            mySyncSensorType = engineData.syncSensorType
            myNumberOfCoils = realTimeData.numberOfCoils
            myNumberOfInjectors = realTimeData.numberOfInjectors
            ' Load the data to the graphing display arrays
            LoadGraphicsData()

            ' Set the axes and local variables
            graphData.indexMin = 0
            graphData.indexMax = UBound(graphData.xData)
            graphData.cursorAIndex = graphData.indexMax * 5 / 16
            graphData.cursorBIndex = graphData.indexMax * 11 / 16
            graphData.indexOffset = 0 ' offset when dragging the plot

            reDrawGraph()

            frmMain.Cursor = Cursors.Default
        Else
            ' On failure this form's Timer1 is turned off, which ends the repeated captures it
            ' drives.
            Me.Timer1.Enabled = False
            frmMain.Cursor = Cursors.Default
            frmMain.myMsgBox("Data Error", myMsgBoxType.Critical)
        End If

        frmMain.Timer1.Enabled = True
    End Sub
    ''' <summary>
    ''' Disables Get for a 3-second cool-down once GetData returns; Timer2_Tick re-enables it and
    ''' refreshes the arm button.
    ''' </summary>
    Private Sub getTheData()
        getButton.Enabled = False
        GetData()
        Timer2.Interval = 3000
        Timer2.Enabled = True
    End Sub
    Private Sub getButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        getTheData()
    End Sub
    ''' <summary>
    ''' One-shot: the timer disables itself first, so the flag is set once per wait, and
    ''' Timer3.Enabled going False lets GetData's re-entry check pass again.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        waitForDelayFlag = True
    End Sub

    ''' <summary>
    ''' One-shot end of the cool-down started by getTheData or checkForAutoStart.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
        getButton.Enabled = True
        updateArmButton()
    End Sub
    ''' <summary>
    ''' Marks the window open, restores the saved bounds only in Normal state, then applies the
    ''' saved window state and shows the form.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = 1
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = CInt(frmGlobal.saveWindow(windowNumber).windowState)
        drawGraphFlag = True
        Me.Visible = 1
    End Sub
    ''' <summary>
    ''' Saves the bounds only in Normal state, so a maximized or minimized size does not overwrite
    ''' the restore geometry.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ' Draw the plot and respond to mouse
    Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        mouseDownFlag = True
        If Abs(e.X - cursorAx) < 5 Then
            moveCursorAFlag = True
        ElseIf Abs(e.X - cursorBx) < 5 Then
            moveCursorBFlag = True
        Else
            movePlotFlag = True
            plotX1 = e.X 'start point 
            panStart = e.X ' for the new pan
        End If

    End Sub
    ''' <summary>
    ''' A cursor drag only records x and repaints: DrawGraph draws the cursor at mouseX, and the
    ''' index is snapped on mouse up. A pan moves the window by the distance since the previous
    ''' event and redraws at once.
    ''' </summary>
    Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If moveCursorAFlag Or moveCursorBFlag Then
            mouseX = e.X
            ' Redraw
            Me.Refresh()
        End If
        Try
            If movePlotFlag Then
                ' new
                panDistance = e.X - panStart ' this is relative to where the movement started
                pan()
                panStart = e.X ' so it is a reset after pan() is done - this is remarkably simple, 
                ' but it is easy to forget that panStart and panDistance must be properly updated'
                graphData.indexOffset = 0
                reDrawGraph()
            End If
        Catch
            Debug.Print("Try/Catch Graphics Error")
            graphData.indexOffset = 0
            reDrawGraph()
        End Try
    End Sub
    ''' <summary>
    ''' Converts panDistance from pixels to samples at span/frameWidth samples per pixel, negated so
    ''' that dragging right shows earlier samples. Example: window 500..600, frameWidth 500 and a
    ''' +10 px drag give -2, so 498..598. A move that would put either end outside the array is
    ''' dropped whole, keeping the span. The Long conversions round, so steps under half a sample do
    ''' nothing.
    ''' </summary>
    Private Sub pan()
        Dim outOfBounds As Boolean
        Dim LBoundx, UBoundx As Long
        Dim LBoundi, UBoundi As Long
        Dim offset As Single
        LBoundx = LBound(graphData.xData)
        UBoundx = UBound(graphData.xData)
        offset = (graphData.indexMax - graphData.indexMin) / graphData.frameWidth
        offset = -offset * panDistance
        LBoundi = graphData.indexMin + offset
        UBoundi = graphData.indexMax + offset
        outOfBounds = False
        If LBoundi < LBoundx Then
            outOfBounds = True
        End If
        If UBoundi > UBoundx Then
            outOfBounds = True
        End If
        If outOfBounds = False Then
            graphData.indexMin = LBoundi
            graphData.indexMax = UBoundi
        End If
    End Sub
    ''' <summary>
    ''' Ends any drag. A dragged cursor is snapped to the nearest sample by AdjustCursor, and a pan
    ''' folds indexOffset into the window and clamps each end.
    ''' </summary>
    Private Sub PlotMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        mouseDownFlag = False
        If moveCursorAFlag Then
            moveCursorAFlag = False
            AdjustCursor(0)
        End If
        If moveCursorBFlag Then
            moveCursorBFlag = False
            AdjustCursor(1)
        End If
        If movePlotFlag Then
            movePlotFlag = False
            graphData.indexMin += graphData.indexOffset
            graphData.indexMax += graphData.indexOffset
            graphData.indexOffset = 0
            ' Overshoot checks
            If graphData.indexMin < 0 Then
                graphData.indexMin = 0
            End If
            If graphData.indexMax > UBound(graphData.xData) Then
                graphData.indexMax = UBound(graphData.xData)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns a cursor's pixel x back into a sample index. It scans the visible window for xData(i)
    ''' &lt;= t &lt; xData(i+1) using channel 0's x, which every channel shares, and takes whichever
    ''' of i and i+1 is nearer, the left one on a tie. Example: points at 300 and 304 with t=303
    ''' give i+1. Left of the window snaps to indexMin, right of the last point to indexMax; t
    ''' exactly on the last point matches neither and keeps the old index.
    ''' </summary>
    Private Sub AdjustCursor(ByVal index As Integer)
        Dim t, dtpoint, dtpointplus1, dtCursor As Single
        Dim tmpIndex As Integer

        ' set up t, the time of the cursor
        Select Case index
            Case 0
                t = cursorAx
            Case 1
                t = cursorBx
            ' PlotMouseUp passes only 0 or 1.
            Case Else
                t = 0 : MsgBox("Unknown Cursor")
        End Select
        ' Find the point at which the cursor is not to the right of t and the point after
        Dim i As Integer
        Dim found As Boolean
        i = graphData.indexMin
        found = False
        Do Until i >= graphData.indexMax Or found
            If t >= graphData.xData(i, 0) And t < graphData.xData(i + 1, 0) Then
                found = True
                tmpIndex = i
            End If
            i = i + 1
        Loop
        ' Move the cursor to the nearest one
        If found Then
            dtpoint = Abs(t - graphData.xData(tmpIndex, 0))
            dtpointplus1 = Abs(t - graphData.xData(tmpIndex + 1, 0))
            If dtpoint > dtpointplus1 Then
                tmpIndex = tmpIndex + 1
            End If
            Select Case index
                Case 0
                    graphData.cursorAIndex = tmpIndex
                    updateText()
                    Me.Refresh()
                Case 1
                    graphData.cursorBIndex = tmpIndex
                    updateText()
                    Me.Refresh()
            End Select
        Else ' check for the buoundary conditions
            If t < graphData.xData(graphData.indexMin, 0) Then
                Select Case index
                    Case 0
                        graphData.cursorAIndex = graphData.indexMin
                        updateText()
                        Me.Refresh()
                    Case 1
                        graphData.cursorBIndex = graphData.indexMin
                        updateText()
                        Me.Refresh()
                End Select
            End If
            If t > graphData.xData(graphData.indexMax, 0) Then
                Select Case index
                    Case 0
                        graphData.cursorAIndex = graphData.indexMax
                        updateText()
                        Me.Refresh()
                    Case 1
                        graphData.cursorBIndex = graphData.indexMax
                        updateText()
                        Me.Refresh()
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the grid's initial selection so that no cell looks highlighted when the form opens.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Grid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Lays out the panels, scroll bar, top-bar controls and grid. It then sizes the grid to its
    ''' visible rows, places FillPanel under it and sets graphData.frameWidth, the plot width that
    ''' ScalePlot and pan use. Example: client width 1000, left panel 10, right panel 30 and grid
    ''' 185 give 775.
    ''' </summary>
    Private Sub MoveGrid()
        Dim myTop, myLeft, margin As Single
        If setupFinishedFlag Then
            ' Locate relative to menu strip
            TopPanel.Location = New Drawing.Point(0, MenuStrip1.Bottom)
            TopPanel.Size = New Drawing.Point(Me.ClientSize.Width, 1)


            LeftPanel.Location = New Drawing.Point(0, TopPanel.Bottom)
            LeftPanel.Size = New Drawing.Point(10, Me.ClientSize.Height - TopPanel.Bottom)

            RightPanel.Location = New Drawing.Point(Me.ClientSize.Width - VScrollBar1.Width - 4, _
                TopPanel.Bottom)
            RightPanel.Size = New Drawing.Point(30, Me.ClientSize.Height - TopPanel.Bottom)

            myLeft = Me.ClientSize.Width - VScrollBar1.Width - 2
            VScrollBar1.Location = New Drawing.Point(myLeft, _
                TopPanel.Bottom)
            VScrollBar1.Height = Me.ClientSize.Height - TopPanel.Bottom - 2

            ' Put buttons in the top bar
            margin = 10
            myLeft = 100
            myTop = 10

            ' Each control is placed to the right of the previous one, so the AutoSize widths
            ' decide the positions.
            getButton.Location = New Point(margin, myTop)
            armButton.Location = New Point(getButton.Right + margin, myTop)
            redrawButton.Location = New Point(armButton.Right + margin, myTop)
            zoomButton.Location = New Point(redrawButton.Right + margin, myTop)
            unZoomButton.Location = New Point(zoomButton.Right + margin, myTop)
            label4.Location = New Point(unZoomButton.Right + margin, myTop + 2)
            saveButton.Location = New Point(label4.Right + margin, myTop)
            readButton.Location = New Point(saveButton.Right + 10, myTop)
            'checkbox
            hideCheckBox(0).Location = New Point(readButton.Right + margin, 5)
            hideCheckBox(1).Location = New Point(readButton.Right + margin, 25)
            label5.Location = New Point(hideCheckBox(0).Right + 10, 5)
            extractButton.Location = New Point(label5.Right + 10, myTop)
            ' setup the Grid
            With Grid
                .Location = New Point(10, TopPanel.Bottom)
                .Columns(0).Width = 85
                .Columns(1).Width = 50
                .Columns(2).Width = 50
                ' 185 is the sum of the three column widths, so the plot area starts right at the
                ' grid's edge.
                .Width = 185
                myTop = 0
                Dim i As Integer
                For i = 0 To .RowCount - 1
                    myTop += .Rows(i).Height
                Next
                .Height = myTop
            End With
            ' Set the label Location
            label3.Location = New Point(10, 10)

        End If
        ' The grid height is recomputed from the visible rows only, replacing the all-row sum
        ' above.
        myTop = 0
        Dim j As Integer
        For j = 0 To Grid.RowCount - 1
            If Grid.Rows(j).Visible Then
                myTop += Grid.Rows(j).Height
            End If
        Next
        Grid.Height = myTop
        myTop = Grid.Top + Grid.Height
        myLeft = Grid.Left
        FillPanel.Location = New Point(myLeft, myTop)
        myLeft = RightPanel.Left - LeftPanel.Right
        myTop = Me.ClientSize.Height - Grid.Bottom
        FillPanel.Size = New Point(myLeft, myTop)
        graphData.frameWidth = Me.ClientSize.Width - LeftPanel.Width _
             - RightPanel.Width - Grid.Width
    End Sub
    ''' <summary>
    ''' Any resize re-lays out and rescales the plot; the saved position waits for ResizeEnd.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        reDrawGraph()
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Draws a step trace: for each sample pair, a horizontal line at the first sample's y to the
    ''' next x, then a vertical line to the next y. It covers the window that ScalePlot converted,
    ''' and draws nothing when indexMin equals indexMax.
    ''' </summary>
    Private Sub DrawDigitalGraph(ByVal e As System.Drawing.Graphics, ByVal index As Integer)
        Dim i As Integer
        Dim limit As Integer
        For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
            e.DrawLine(plotLinePen, graphData.xData(i, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i, index))
            e.DrawLine(plotLinePen, graphData.xData(i + 1, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i + 1, index))
        Next
    End Sub
    ''' <summary>
    ''' Draws straight segments between consecutive samples, then writes the window's min and max
    ''' from FindMaxMin into the label cell of row 1, 4 or 24 for channels 0, 3 and 23.
    ''' </summary>
    Private Sub DrawAnalogGraph(ByVal e As System.Drawing.Graphics, ByVal index As Integer)
        Dim i As Integer
        Dim limit As Integer
        For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
            e.DrawLine(plotLinePen, graphData.xData(i, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i + 1, index))
        Next
        'Add min and max
        If index = 0 Then
            Grid.Item(0, 1).Value = "Trigger" + vbCrLf + "Analog" + vbCrLf + "max= " _
                + Format(graphData.yMax(0), "F2") + vbCrLf + "min= " + Format(graphData.yMin(0), "F2")
        ElseIf index = 3 Then
            Grid.Item(0, 4).Value = "Sync" + vbCrLf + "Analog" + vbCrLf + "max= " _
                + Format(graphData.yMax(3), "F2") + vbCrLf + "min= " + Format(graphData.yMin(3), "F2")
        ElseIf index = 23 Then
            Grid.Item(0, 24).Value = "RPM" + vbCrLf + "max= " _
                + Format(graphData.yMax(23), "F0") + vbCrLf + "min= " + Format(graphData.yMin(23), "F0")

        End If
    End Sub
    ' This makes paint work for the form
    Private Sub frmTriggerDiagnostics_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Do all of the graphics here
        DrawGraph(e.Graphics)
    End Sub
    ''' <summary>
    ''' Paints the grid lines and the traces for visible rows, then the two cursors and their
    ''' labels. Row r's visibility selects trace r-1, drawn analog for traces 0, 3 and 23 and
    ''' stepped for the rest; each trace lies in its own row window.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As System.Drawing.Graphics)
        Dim i As Integer
        Dim myHight, x1, x2, y1, y2 As Single
        Dim myPoint As Drawing.Point
        If setupFinishedFlag Then

            ' The plot starts 4 pixels right of the grid's three columns, matching ScalePlot's
            ' windowLeft.
            x1 = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width + 4
            x2 = x1 + graphData.frameWidth - 4
            y1 = Grid.Top
            ' One dotted line is drawn along the bottom of each visible row. After the loop y2
            ' holds the bottom of the last visible row, which becomes the lower end of both cursor
            ' lines.
            For i = 0 To Grid.RowCount - 1
                If Grid.Rows(i).Visible Then
                    y1 = y1 + Grid.Rows(i).Height
                    y2 = y1
                    e.DrawLine(plotGridPen, x1, y1, x2, y2)
                End If
            Next
            If Grid.Rows(1).Visible Then
                Me.DrawAnalogGraph(e, 0)
            End If
            If Grid.Rows(2).Visible Then
                Me.DrawDigitalGraph(e, 1)
            End If
            If Grid.Rows(3).Visible Then
                Me.DrawDigitalGraph(e, 2)
            End If
            If Grid.Rows(4).Visible Then
                Me.DrawAnalogGraph(e, 3)
            End If
            If Grid.Rows(5).Visible Then
                Me.DrawDigitalGraph(e, 4)
            End If
            If Grid.Rows(6).Visible Then
                Me.DrawDigitalGraph(e, 5)
            End If
            If Grid.Rows(7).Visible Then
                Me.DrawDigitalGraph(e, 6)
            End If
            If Grid.Rows(8).Visible Then
                Me.DrawDigitalGraph(e, 7)
            End If
            If Grid.Rows(9).Visible Then
                Me.DrawDigitalGraph(e, 8)
            End If
            If Grid.Rows(10).Visible Then
                Me.DrawDigitalGraph(e, 9)
            End If
            If Grid.Rows(11).Visible Then
                Me.DrawDigitalGraph(e, 10)
            End If
            If Grid.Rows(12).Visible Then
                Me.DrawDigitalGraph(e, 11)
            End If
            If Grid.Rows(13).Visible Then
                Me.DrawDigitalGraph(e, 12)
            End If
            If Grid.Rows(14).Visible Then
                Me.DrawDigitalGraph(e, 13)
            End If
            If Grid.Rows(15).Visible Then
                Me.DrawDigitalGraph(e, 14)
            End If
            If Grid.Rows(16).Visible Then
                Me.DrawDigitalGraph(e, 15)
            End If
            If Grid.Rows(17).Visible Then
                Me.DrawDigitalGraph(e, 16)
            End If
            If Grid.Rows(18).Visible Then
                Me.DrawDigitalGraph(e, 17)
            End If
            If Grid.Rows(19).Visible Then
                Me.DrawDigitalGraph(e, 18)
            End If
            If Grid.Rows(20).Visible Then
                Me.DrawDigitalGraph(e, 19)
            End If
            If Grid.Rows(21).Visible Then
                Me.DrawDigitalGraph(e, 20)
            End If
            If Grid.Rows(22).Visible Then
                Me.DrawDigitalGraph(e, 21)
            End If
            If Grid.Rows(23).Visible Then
                Me.DrawDigitalGraph(e, 22)
            End If
            If Grid.Rows(24).Visible Then
                Me.DrawAnalogGraph(e, 23)
            End If

            ' A cursor is drawn only when its index lies inside the window. Its x is stored in
            ' cursorAx on every paint, and that is the position PlotMouseDown hit-tests.
            If graphData.indexMin <= graphData.cursorAIndex And graphData.cursorAIndex <= graphData.indexMax Then
                If moveCursorAFlag Then
                    x1 = mouseX
                Else
                    x1 = graphData.xData(graphData.cursorAIndex, 0)
                End If
                cursorAx = x1
                ' Draw Cursor a
                y1 = Grid.Top + 1 + Grid.Rows(0).Height
                e.DrawLine(cursorAPen, x1, y1, x1, y2)
                ' Put the text next to cursor 
                label1.Visible = True
                label1.Text = myLabelStrA
                myPoint = New Drawing.Point(Grid.Right, Grid.Top + 4)
                label1.Location = myPoint
            Else
                label1.Visible = False
            End If
            ' armLabel is centred between the grid's right edge and RightPanel.
            myPoint = New Drawing.Point((Grid.Right + RightPanel.Left) / 2 - armLabel.Width / 2, Grid.Top + 4)
            armLabel.Location = myPoint

            If graphData.indexMin <= graphData.cursorBIndex And graphData.cursorBIndex <= graphData.indexMax Then
                ' Draw Cursor b
                If moveCursorBFlag Then
                    x1 = mouseX
                Else
                    x1 = graphData.xData(graphData.cursorBIndex, 0)
                End If
                cursorBx = x1
                y1 = Grid.Top + 1 + Grid.Rows(0).Height
                e.DrawLine(cursorBPen, x1, y1, x1, y2)
                ' Put the text next to cursor
                label2.Text = myLabelStrB
                ' label2 is right-aligned 10 pixels from RightPanel.
                myPoint = New Drawing.Point(RightPanel.Left - label2.Width - 10, Grid.Top + 4)
                label2.Location = myPoint
                label2.Visible = True
            Else
                label2.Visible = False
            End If
            ' Adjust the grid height
            myHight = 0
            For i = 0 To Grid.RowCount - 1
                If Grid.Rows(i).Visible Then
                    myHight = myHight + Grid.Rows(i).Height
                End If
            Next
            Grid.Height = myHight
        End If
    End Sub
    ''' <summary>
    ''' Full refresh in a fixed order. hidePlots decides the visible rows, MoveGrid lays out and
    ''' sets frameWidth, FindMaxMin sets axis limits, ScalePlot turns them into pixels, updateText
    ''' clamps the cursors and fills values, and Refresh paints. Any other order would scale or draw
    ''' with stale layout or limits.
    ''' </summary>
    Private Sub reDrawGraph()
        If setupFinishedFlag Then
            Me.SuspendLayout()
            ' Mono raises RowHeightChanged for every height hidePlots sets, even an unchanged one,
            ' so the flag is held off meanwhile or this would call itself without end.
            setupFinishedFlag = False
            hidePlots()
            setupFinishedFlag = True
            MoveGrid()
            FindMaxMin()
            ScalePlot()
            updateText()
            Me.Refresh()
            Me.ResumeLayout()
        End If
    End Sub
    ''' <summary>
    ''' Sizes every graphData array to the capture, upper+1 samples by 24 channels, clearing old
    ''' contents. It then converts the shared capture arrays sample by sample into two analog
    ''' channels, 0/1 channels for status, injector and coil bits, the tooth number and RPM.
    ''' Example: an upper bound of 16399 gives 16399 \ 8 - 2 = 2047, so 2048 samples.
    ''' </summary>
    Private Sub LoadGraphicsData()
        Dim i As Integer
        Dim upper As Integer = UBound(triggerDiagnosticsTmpArray) \ 8 - 2
        ' Size the graph arrays to the data
        ReDim graphData.xRaw(upper)
        ReDim graphData.yRaw(upper, 23)
        ReDim graphData.xData(upper, 23)
        ReDim graphData.yData(upper, 23)
        ReDim graphData.yMin(23)
        ReDim graphData.yMax(23)
        ReDim graphData.yMaxAxis(23)
        ReDim graphData.yMinAxis(23)
        ReDim graphData.windowHeight(23)
        ReDim graphData.windowLeft(23)
        ReDim graphData.windowTop(23)
        ReDim graphData.windowWidth(23)
        ' Xraw and Y raw
        For i = 0 To upper
            ' The analog scaling depends on boardId. With boardId 2, a raw 0 gives 10.83 and a raw
            ' 128 gives about -0.85; otherwise a raw 122 gives 0 and a raw 100 gives about 3.22.
            Select Case boardId
                Case 2
                    ' yData(- 0 = crank sensor
                    graphData.yRaw(i, 0) = 10.83 - 4.67 * triggerDiagnosticsArrayCrank(i) * 5 / 256
                    ' yData - 3 = camshaft sensor
                    graphData.yRaw(i, 3) = 10.83 - 4.67 * triggerDiagnosticsArrayCam(i) * 5 / 256
                Case Else
                    ' yData- 0 = crank sensor
                    graphData.yRaw(i, 0) = 7.5 * (122 - triggerDiagnosticsArrayCrank(i)) * 5 / 256
                    ' yData - 3 = camshaft sensor
                    graphData.yRaw(i, 3) = 7.5 * (122 - triggerDiagnosticsArrayCam(i)) * 5 / 256
            End Select
            ' yData- 1- 2- 4- 5 are status bits:
            If triggerDiagnosticsArrayStatus(i) And 4 Then
                graphData.yRaw(i, 1) = 1
            Else
                graphData.yRaw(i, 1) = 0
            End If
            If triggerDiagnosticsArrayStatus(i) And 8 Then
                graphData.yRaw(i, 2) = 1
            Else
                graphData.yRaw(i, 2) = 0
            End If
            If triggerDiagnosticsArrayStatus(i) And 1 Then
                graphData.yRaw(i, 4) = 1
            Else
                graphData.yRaw(i, 4) = 0
            End If
            If triggerDiagnosticsArrayStatus(i) And 2 Then
                graphData.yRaw(i, 5) = 1
            Else
                graphData.yRaw(i, 5) = 0
            End If

            ' Injector 1 - 8
            If triggerDiagnosticsArrayInjector(i) And 1 Then
                graphData.yRaw(i, 6) = 1
            Else
                graphData.yRaw(i, 6) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 2 Then
                graphData.yRaw(i, 7) = 1
            Else
                graphData.yRaw(i, 7) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 4 Then
                graphData.yRaw(i, 8) = 1
            Else
                graphData.yRaw(i, 8) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 8 Then
                graphData.yRaw(i, 9) = 1
            Else
                graphData.yRaw(i, 9) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 16 Then
                graphData.yRaw(i, 10) = 1
            Else
                graphData.yRaw(i, 10) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 32 Then
                graphData.yRaw(i, 11) = 1
            Else
                graphData.yRaw(i, 11) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 64 Then
                graphData.yRaw(i, 12) = 1
            Else
                graphData.yRaw(i, 12) = 0
            End If
            If triggerDiagnosticsArrayInjector(i) And 128 Then
                graphData.yRaw(i, 13) = 1
            Else
                graphData.yRaw(i, 13) = 0
            End If

            ' Coils 1 - 8
            If triggerDiagnosticsArrayCoil(i) And 1 Then
                graphData.yRaw(i, 14) = 1
            Else
                graphData.yRaw(i, 14) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 2 Then
                graphData.yRaw(i, 15) = 1
            Else
                graphData.yRaw(i, 15) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 4 Then
                graphData.yRaw(i, 16) = 1
            Else
                graphData.yRaw(i, 16) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 8 Then
                graphData.yRaw(i, 17) = 1
            Else
                graphData.yRaw(i, 17) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 16 Then
                graphData.yRaw(i, 18) = 1
            Else
                graphData.yRaw(i, 18) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 32 Then
                graphData.yRaw(i, 19) = 1
            Else
                graphData.yRaw(i, 19) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 64 Then
                graphData.yRaw(i, 20) = 1
            Else
                graphData.yRaw(i, 20) = 0
            End If
            If triggerDiagnosticsArrayCoil(i) And 128 Then
                graphData.yRaw(i, 21) = 1
            Else
                graphData.yRaw(i, 21) = 0
            End If
            ' Tooth number
            graphData.yRaw(i, 22) = triggerDiagnosticsArrayTooth(i)
            ' RPM
            graphData.yRaw(i, 23) = triggerDiagnosticArrayRpm(i)

            ' Xdata
            graphData.xRaw(i) = i

        Next
        ' Rows follow the counts current at this moment; GetData sets them just before calling
        ' this.
        hidePlots()
    End Sub
    ''' <summary>
    ''' Clamps both cursor indexes into the arrays, which is what stops the arrow keys from running
    ''' past the data. It then writes each channel's value at both cursors into columns 1 and 2, and
    ''' formats the A-to-B interval for label4 and label1.
    ''' </summary>
    Private Sub updateText()
        Dim i, j, k As Integer
        Dim t, dt As Single
        Dim rpmSum As Single
        Dim rpmAvg As Single
        Dim rotAngle As Single
        Dim myUBound As Int16
        myUBound = UBound(graphData.xData)
        With Grid
            If graphData.cursorAIndex < 0 Then
                graphData.cursorAIndex = 0
            End If
            If graphData.cursorAIndex > myUBound Then
                graphData.cursorAIndex = myUBound
            End If
            If graphData.cursorBIndex < 0 Then
                graphData.cursorBIndex = 0
            End If
            If graphData.cursorBIndex > myUBound Then
                graphData.cursorBIndex = myUBound
            End If
            ' Analog rows 1 and 4 show two decimals; every other trace, including tooth and RPM,
            ' shows none.
            .Item(1, 1).Value = graphData.yRaw(graphData.cursorAIndex, 0).ToString("F2")
            .Item(2, 1).Value = graphData.yRaw(graphData.cursorBIndex, 0).ToString("F2")

            .Item(1, 2).Value = graphData.yRaw(graphData.cursorAIndex, 1).ToString("F0")
            .Item(2, 2).Value = graphData.yRaw(graphData.cursorBIndex, 1).ToString("F0")

            .Item(1, 3).Value = graphData.yRaw(graphData.cursorAIndex, 2).ToString("F0")
            .Item(2, 3).Value = graphData.yRaw(graphData.cursorBIndex, 2).ToString("F0")

            .Item(1, 4).Value = graphData.yRaw(graphData.cursorAIndex, 3).ToString("F2")
            .Item(2, 4).Value = graphData.yRaw(graphData.cursorBIndex, 3).ToString("F2")

            For j = 4 To 23
                .Item(1, j + 1).Value = graphData.yRaw(graphData.cursorAIndex, j).ToString("F0")
                .Item(2, j + 1).Value = graphData.yRaw(graphData.cursorBIndex, j).ToString("F0")
            Next
            ' dt is signed: with B left of A it is negative and always takes the short branch.
            ' Example: at 0.5 ms, B-A=300 gives 150.0 (ms) and B-A=3000 gives 1.500 s; with
            ' deltaTime 1 both show as sample counts.
            dt = (graphData.cursorBIndex - graphData.cursorAIndex) * deltaTime
            If dt < 1000 Then ' short time
                If graphData.cursorAIndex > graphData.cursorBIndex Then
                    i = graphData.cursorBIndex
                    k = graphData.cursorAIndex
                Else
                    i = graphData.cursorAIndex
                    k = graphData.cursorBIndex
                End If
                rpmSum = 0
                For j = i To k
                    rpmSum += graphData.yRaw(j, 23)
                Next
                rpmAvg = rpmSum / (k - i + 1)
                rotAngle = rpmAvg / 60 * dt / 1000 * 360
                If deltaTime = 1 Then
                    label4.Text = "Interval A->B: " & dt.ToString("F0") & " (samples)"
                    myLabelStrA = "Interval A->B: " & dt.ToString("F0") & " (samples)"
                Else
                    label4.Text = "Interval A->B: " & dt.ToString("F1") & " (ms)"
                    myLabelStrA = "Interval A->B: " & dt.ToString("F1") & " (ms)"
                    myLabelStrB = ""
                End If
            Else ' long time
                If deltaTime = 1 Then
                    label4.Text = "Interval A->B: " & dt.ToString("F0") & " (samples)"
                    myLabelStrA = "Interval A->B: " & dt.ToString("F0") & " (samples)"
                    myLabelStrB = ""
                Else
                    label4.Text = "Interval A->B: " & (dt / 1000).ToString("F3") & " s"
                    myLabelStrA = "Interval A->B: " & (dt / 1000).ToString("F3") & " s"
                    myLabelStrB = ""
                End If
            End If

        End With

    End Sub
    ''' <summary>
    ''' Finds the x range and each channel's y range over the visible window, then pads each y range
    ''' by 10%, at least 1, to give axis limits. Example: a 0/1 trace gets -0.1..1.1, and a constant
    ''' 5 gets 4..6. Channels 0 and 3 are then widened to at least 2 units and RPM to at least 100.
    ''' </summary>
    Private Sub FindMaxMin()
        ' Note that 0 <= indexMin <= indexMax <= dataCount
        Dim i, j As Integer
        Dim temp As Single
        graphData.xMin = graphData.xRaw(graphData.indexMin + graphData.indexOffset)
        graphData.xMax = graphData.xRaw(graphData.indexMax + graphData.indexOffset)
        For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
            If graphData.xRaw(i) > graphData.xMax Then
                graphData.xMax = graphData.xRaw(i)
            End If
            If graphData.xRaw(i) < graphData.xMin Then
                graphData.xMin = graphData.xRaw(i)
            End If
        Next
        ' Find the min and max and look at the fog (width)
        For j = 0 To UBound(graphData.yRaw, 2)
            ' The y scan starts from the first visible sample and stops one short of indexMax, so
            ' the last visible sample does not affect the limits.
            graphData.yMax(j) = graphData.yRaw(graphData.indexMin + graphData.indexOffset, j)
            graphData.yMin(j) = graphData.yMax(j)
            For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
                If graphData.yRaw(i, j) > graphData.yMax(j) Then
                    graphData.yMax(j) = graphData.yRaw(i, j)
                End If
                If graphData.yRaw(i, j) < graphData.yMin(j) Then
                    graphData.yMin(j) = graphData.yRaw(i, j)
                End If
            Next
            temp = (graphData.yMax(j) - graphData.yMin(j)) * 0.1
            If temp = 0 Then ' always have at least a little height on the plot
                temp = 1
            End If
            graphData.yMaxAxis(j) = graphData.yMax(j) + temp
            graphData.yMinAxis(j) = graphData.yMin(j) - temp
        Next

        ' Special cases for the plotting of cam and crank signals
        If graphData.yMaxAxis(0) - graphData.yMinAxis(0) < 2 Then
            graphData.yMaxAxis(0) = graphData.yMaxAxis(0) + 1
            graphData.yMinAxis(0) = graphData.yMinAxis(0) - 1
        End If
        If graphData.yMaxAxis(3) - graphData.yMinAxis(3) < 2 Then
            graphData.yMaxAxis(3) = graphData.yMaxAxis(3) + 1
            graphData.yMinAxis(3) = graphData.yMinAxis(3) - 1
        End If
        ' Special case for RPM
        If graphData.yMaxAxis(23) - graphData.yMinAxis(23) < 100 Then
            graphData.yMaxAxis(23) = graphData.yMaxAxis(23) + 50
            graphData.yMinAxis(23) = graphData.yMinAxis(23) - 50
        End If

    End Sub
    ''' <summary>
    ''' Maps the visible samples of every channel to pixels. Channel j's window is the row below row
    ''' j, stacked over visible rows only, and its height comes from Rows(j+1). x runs linearly from
    ''' xMin..xMax across frameWidth-4, and y is inverted so yMaxAxis is at the row's top. Example:
    ''' row top 120, height 30, axis -0.1..1.1: value 1 maps to 122.5, value 0 to 147.5.
    ''' </summary>
    Private Sub ScalePlot()
        ' Scale 
        ' All of the digital points are either at 0 or in.25, except for tooth - leave at 0.
        ' Analog points, rpm, are scaled in the usual way
        Dim i, j As Integer
        Dim x1, x2, y1, y2 As Single
        x1 = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width
        y1 = Grid.Top
        ' windowTop(j) grows only by visible rows, so hidden or scrolled-off rows take no space.
        For j = 0 To UBound(graphData.yRaw, 2)
            graphData.windowLeft(j) = x1 + 4
            If Grid.Rows(j).Visible Then ' need this?
                y1 += Grid.Rows(j).Height
            End If
            graphData.windowTop(j) = y1
            graphData.windowWidth(j) = graphData.frameWidth - 4
            graphData.windowHeight(j) = Grid.Rows(j + 1).Height
        Next
        ' Graph
        For j = 0 To UBound(graphData.yRaw, 2)
            For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset
                graphData.xData(i, j) = graphData.windowLeft(j) + (graphData.xRaw(i) _
                    - graphData.xMin) * graphData.windowWidth(j) / (graphData.xMax - graphData.xMin)
                graphData.yData(i, j) = graphData.windowTop(j) + graphData.windowHeight(j) _
                    - graphData.windowHeight(j) * (graphData.yRaw(i, j) - graphData.yMinAxis(j)) _
                      / (graphData.yMaxAxis(j) - graphData.yMinAxis(j))
            Next
        Next
    End Sub
    ''' <summary>
    ''' Row height changes, including a user dragging a row border, trigger a full redraw once setup
    ''' is done; reDrawGraph suppresses the ones that hidePlots causes.
    ''' </summary>
    Private Sub Grid_RowHeightChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles Grid.RowHeightChanged
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub

    ''' <summary>
    ''' A capture runs on every tick after the first. GetData turns this timer off when a capture
    ''' fails, and the timer also stops once the ECU is offline.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        tmpCounter += 1
        ' Do the trigger diagnostics here as soon as possible, as it can times out.
        If tmpCounter > 1 Then
            GetData()
        End If
        If ecuOnline = False Then
            Timer1.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Arrow keys move cursor A one sample and Shift+arrow moves cursor B, returning True so the
    ''' key is consumed; updateText then clamps the index to the data. Plus and minus keys zoom, but
    ''' since CursorIndex stays 0 they are still passed to the base class.
    ''' </summary>
    Protected Overloads Overrides Function ProcessCmdKey( _
            ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim leftArrow As Boolean
        Dim CursorIndex As Integer = 0
        Dim returnValue As Boolean = True
        Dim shift As Boolean
        If keyData And Keys.Shift Then
            shift = True
        Else
            shift = False
        End If
        Dim keyValue As Long = keyData And Keys.KeyCode
        Select Case keyValue
            Case Keys.Left ' Left Arrow
                CursorIndex = -1
            Case Keys.Right ' right Arrow
                CursorIndex = 1
            Case 107, 187 '+
                zoom()
            Case 109, 189 '-
                unZoom()
        End Select
        If CursorIndex <> 0 Then
            If Not shift Then ' Move Cursor A
                graphData.cursorAIndex = graphData.cursorAIndex + CursorIndex
                updateText()
                Me.Refresh()
            Else ' shift
                graphData.cursorBIndex = graphData.cursorBIndex + CursorIndex
                updateText()
                Me.Refresh()
            End If
        Else ' Otherwise, let the system handle the keypress otherwise
            returnValue = MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return returnValue
    End Function

    ''' <summary>
    ''' Only redraws; hidePlots takes the hide state from the menu items.
    ''' </summary>
    Private Sub hideCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub
    ''' <summary>
    ''' The new scroll value reaches hidePlots through reDrawGraph, which hides that many leading
    ''' rows.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        If setupFinishedFlag Then
            reDrawGraph()
            MoveGrid()
        End If
    End Sub

    Private Sub armButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Shows armedFlag on the arm button and armLabel, and re-enables the button, which
    ''' checkForAutoStart disables once it triggers.
    ''' </summary>
    Private Sub updateArmButton()
        If setupFinishedFlag Then
            armButton.Enabled = True
            If armedFlag Then
                armButton.Text = "Armed"
                armLabel.Text = "Searching for RPM trigger"
                Me.Refresh()
            Else
                armButton.Text = "Auto Trigger"
                armLabel.Text = ""
            End If
        End If
    End Sub
    ''' <summary>
    ''' Public so that other code can poll it. When armed and live RPM is above 10, it runs one
    ''' capture with the same 3-second cool-down as getTheData, then disarms and clears the menu
    ''' check.
    ''' </summary>
    Public Sub checkForAutoStart()
        If armedFlag Then
            If realTimeData.rpm.cal > 10 Then
                ' Start the rest of the program
                getButton.Enabled = False
                armButton.Enabled = False
                GetData()
                Timer2.Interval = 3000
                Timer2.Enabled = True
                armButton.Text = "Triggered"
                armLabel.Text = ""
                armedFlag = False
                menuAutoTrigger.Checked = False
            End If
        Else
            'nothing to do
        End If
    End Sub
    ' Menu item responses---------------------------------------------------------
    Private Sub menuRedraw1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRedraw1.Click
        reDrawGraph()
    End Sub
    Private Sub menuRedraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRedraw.Click
        reDrawGraph()
    End Sub
    Private Sub menuZoomIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn1.Click
        zoom()
    End Sub
    Private Sub menuZoomOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut1.Click
        unZoom()
    End Sub
    Private Sub menuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn.Click
        zoom()
    End Sub
    Private Sub menuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut.Click
        unZoom()
    End Sub
    Private Sub menuSaveData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveData.Click
        saveTheData()
    End Sub
    Private Sub menuReadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuReadData.Click
        readTheData()
    End Sub
    Private Sub menuExtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExtract.Click
        extractTheData()
    End Sub


    ''' <summary>
    ''' hidePlots reads menuHideInjectors, so this second menu entry toggles that item and copies
    ''' its state onto itself.
    ''' </summary>
    Private Sub menuHideInjectors1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideInjectors1.Click
        Me.menuHideInjectors.Checked = Not Me.menuHideInjectors.Checked
        Me.menuHideInjectors1.Checked = Me.menuHideInjectors.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub
    Private Sub menuHideInjectors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideInjectors.Click

        ' Toggles its own check; hidePlots reads it during the redraw.
        Me.menuHideInjectors.Checked = Not Me.menuHideInjectors.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If

    End Sub
    ''' <summary>
    ''' hidePlots reads menuHideCoils, so this second entry toggles that item and mirrors its state.
    ''' </summary>
    Private Sub menuHideCoils1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideCoils1.Click
        Me.menuHideCoils.Checked = Not Me.menuHideCoils.Checked
        Me.menuHideCoils1.Checked = Me.menuHideCoils.Checked

        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub
    Private Sub menuHideCoils_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideCoils.Click

        Me.menuHideCoils.Checked = Not Me.menuHideCoils.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub
    Private Sub menuGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGet.Click
        getTheData()
    End Sub
    ''' <summary>
    ''' The menu check is the armed state that checkForAutoStart acts on.
    ''' </summary>
    Private Sub menuAutoTrigger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAutoTrigger.Click
        menuAutoTrigger.Checked = Not menuAutoTrigger.Checked
        armedFlag = menuAutoTrigger.Checked
        updateArmButton()
    End Sub

    Private Sub menuMyText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub menuMyText_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' The three zero-RPM rate items act as a group: each stores its rate of 0, 1 or 2 and leaves
    ''' only itself checked.
    ''' </summary>
    Private Sub menuZeroRpmRate1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZeroRpmRate1.Click

        setupZeroRpmRate(0)
        menuZeroRpmRate1.Checked = True
        menuZeroRpmRate2.Checked = False
        menuZeroRpmRate3.Checked = False

    End Sub

    Private Sub menuZeroRpmRate2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZeroRpmRate2.Click

        setupZeroRpmRate(1)
        menuZeroRpmRate1.Checked = False
        menuZeroRpmRate2.Checked = True
        menuZeroRpmRate3.Checked = False

    End Sub

    Private Sub menuZeroRpmRate3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZeroRpmRate3.Click

        setupZeroRpmRate(2)
        menuZeroRpmRate1.Checked = False
        menuZeroRpmRate2.Checked = False
        menuZeroRpmRate3.Checked = True

    End Sub

    ''' <summary>
    ''' Only stored; the rate reaches the ECU at the next frmEthernet.StartDiagnostics call in
    ''' GetData.
    ''' </summary>
    Private Sub setupZeroRpmRate(ByVal rate As Byte)

        zeroRpmSampleRate = rate

    End Sub

    ''' <summary>
    ''' The valid-RPM rate items form the same kind of group, storing 0, 1 or 2.
    ''' </summary>
    Private Sub menuValidRpmRate1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuValidRpmRate1.Click

        setupValidRpmRate(0)
        menuValidRpmRate1.Checked = True
        menuValidRpmRate2.Checked = False
        menuValidRpmRate3.Checked = False

    End Sub

    Private Sub menuValidRpmRate2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuValidRpmRate2.Click

        setupValidRpmRate(1)
        menuValidRpmRate1.Checked = False
        menuValidRpmRate2.Checked = True
        menuValidRpmRate3.Checked = False

    End Sub

    Private Sub menuValidRpmRate3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuValidRpmRate3.Click

        setupValidRpmRate(2)
        menuValidRpmRate1.Checked = False
        menuValidRpmRate2.Checked = False
        menuValidRpmRate3.Checked = True

    End Sub

    ''' <summary>
    ''' Only stored; GetData passes it as the first rate argument to StartDiagnostics.
    ''' </summary>
    Private Sub setupValidRpmRate(ByVal rate As Byte)

        validRpmSampleRate = rate

    End Sub

    ''' <summary>
    ''' The quick and alternate get entries run the same capture and cool-down as the Get button.
    ''' </summary>
    Private Sub menuGetQuick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGetQuick.Click
        getTheData()
    End Sub

    Private Sub menuGet1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGet1.Click
        getTheData()
    End Sub


End Class
