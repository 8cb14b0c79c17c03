' Presents eight analog inputs, each with a type combo and a one-row grid of values, and keeps
' them in step with engineData.analogInputType and engineData.analogInputArray. The constructor
' builds every control through SetupFrame while setupFlag is True, which keeps the layout, scroll,
' focus and combo handlers from acting. SetupWindow then restores the saved bounds, clears
' setupFlag, lays out the controls and fills the grids. A combo change resets that input's whole
' row to a default for the new type, while a cell edit, ModifyGrid or Smooth converts displayed
' values back to ECU units through the Adjust helpers; each change is sent with
' frmEthernet.WriteAnalogArrays and redrawn with frmMain.draw2Dgraph.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class frmAnalog

    ''' <summary>
    ''' Index into saveWindow for this form's bounds and open state, and the value placed in
    ''' windowWithFocus; set from frmAnalog1WindowNumber in the constructor.
    ''' </summary>
    Dim windowNumber As Integer

    ''' <summary>
    ''' True from construction until SetupWindow runs; while True, Resize, scroll, grid focus and
    ''' combo changes skip their work, so the SelectedIndex assignments in SetupFrame neither reset
    ''' engineData nor call WriteAnalogArrays.
    ''' </summary>
    Dim setupFlag As Boolean = True

    'References
    Dim Frame(8) As MyFrameBox
    ''' <summary>
    ''' VB arrays declared with (8) have nine slots, 0 to 8; only 0 to 7 are created and used, one
    ''' per analog input.
    ''' </summary>
    Dim Combo(8) As MyComboBox

    Dim GridFrame As MyFrameBox
    Dim GridScroll As VScrollBar
    ''' <summary>
    ''' Each grid has a single row and one column per element of the second dimension of
    ''' analogInputArray; its Tag holds the input index the shared handlers read.
    ''' </summary>
    Dim Grid(8) As MyOtherDataGridView
    Dim GridLabel(8) As Label

    ''' <summary>
    ''' Column range filled by FindMaxMinSelectedRegion and read by cell edit, ModifyLocalGrid and
    ''' SmoothLocalGrid; it is left as it was when the grid has no selected cell.
    ''' </summary>
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer

    ''' <summary>
    ''' Set by GridFocus; ModifyGrid and Smooth act on this grid, and it starts at 0.
    ''' </summary>
    Public gridWithFocus As Integer

#Region "Events"

    ''' <summary>
    ''' SetupFrame needs the designer controls to exist, so it runs after InitializeComponent; the
    ''' form stays hidden until SetupWindow makes it visible.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        SetupFrame()

        Me.Text = "Analog Inputs: Modify Fuel/Ignition"
        windowNumber = frmAnalog1WindowNumber

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' windowNumber marks this window as the target of the main form's add/multiply/smooth, and
        ' Deactivate resets it to 0.
        windowWithFocus = windowNumber
        frmMain.SetupAddMultSmooth(windowNumber)
        frmMain.draw2Dgraph()
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
        frmMain.SetupAddMultSmooth(0)
    End Sub

    ''' <summary>
    ''' Closing by the user marks the window closed, while closes for other reasons leave
    ''' saveWindow's open flag as it was; the window state is saved either way.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form only hidden, so its
        ' controls and selection survive for a later SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies saved bounds only while the form is in Normal state, then applies the saved window
    ''' state, so the restore bounds are set before any maximize or minimize.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        'Bound form size
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        ' Must be cleared before MoveGridFrame, which positions nothing while setupFlag is True;
        ' from here on the resize, scroll, focus and combo handlers also act.
        setupFlag = False

        MoveGridFrame()

        updateWindow()

        Me.Visible = True
    End Sub

    ' Refills the combos and grids from engineData.
    Public Sub updateWindow()
        ' Combos are refreshed first; then for each input EnableGrids sets colors and enabled
        ' state and LoadData fills the converted values.
        updateFrame()
        For index As Integer = 0 To 7
            LoadData(index)
            EnableGrids(index)
        Next
    End Sub

    Private Sub updateFrame()
        Dim index As Integer

        For index = 0 To 7
            ' Types below 200 are positions in the combo list built from analogInputTypeArray;
            ' other values are fixed-function inputs shown as a single disabled entry.
            If engineData.analogInputType(index) < 200 Then
                ' Once setupFlag is False this raises SelectedIndexChanged, which then does
                ' nothing because the stored type already equals the new index.
                Combo(index).SelectedIndex = engineData.analogInputType(index)
            Else
                Select Case engineData.analogInputType(index)
                    Case ANALOG_INPUT_TYPE_FUEL_SENDER
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Fuel Sender")
                        Combo(index).SelectedIndex = 0
                        Combo(index).Enabled = False
                    Case ANALOG_INPUT_TYPE_TILT_SENSOR
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Tilt")
                        Combo(index).SelectedIndex = 0
                        Combo(index).Enabled = False
                    Case ANALOG_INPUT_TYPE_VOLTAGE
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Not Available")
                        Combo(index).SelectedIndex = 0
                        Combo(index).Enabled = False
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only Normal bounds are stored, so a maximized or minimized size never replaces the restore
    ''' size used by SetupWindow.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Resize can fire while the form is still being built, before GridScroll and the grids exist,
    ''' hence the setupFlag guard.
    ''' </summary>
    Private Sub frmAnalog_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If setupFlag = False Then
            MoveGridFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Writes a short label per input into realTimeData.userAnalog at the same index; since + binds
    ''' tighter than &amp;, index 2 set to fuel gives "I3 Fuel".
    ''' </summary>
    Public Sub updateDataLabels()
        Dim index As Integer
        Dim id As Integer

        For index = 0 To 7

            id = index

            Select Case engineData.analogInputType(index)
                Case ANALOG_INPUT_TYPE_OFF
                    realTimeData.userAnalog(id).label = "I" & index + 1 & " Off"

                Case ANALOG_INPUT_TYPE_FUEL
                    realTimeData.userAnalog(id).label = "I" & index + 1 & " Fuel"

                Case ANALOG_INPUT_TYPE_IGNITION
                    realTimeData.userAnalog(id).label = "I" & index + 1 & " Ign"

                Case ANALOG_INPUT_TYPE_WB_SENSOR
                    realTimeData.userAnalog(id).label = "I" & index + 1 & "WB"

                Case ANALOG_INPUT_TYPE_NB_SENSOR
                    realTimeData.userAnalog(id).label = "I" & index + 1 & "NB"

                Case Else
                    realTimeData.userAnalog(id).label = "I" & index + 1 & " NA"
            End Select
           
        Next

    End Sub

    ''' <summary>
    ''' Initial layout: frames 150 by 61 on a 160 by 71 pitch in two rows of four, so index 5 sits
    ''' at (170, 81) and the grid area starts at y = 152. MoveGridFrame replaces these positions
    ''' once SetupWindow runs.
    ''' </summary>
    Private Sub SetupFrame()
        Dim index As Integer

        Dim ULX As Single = 10
        'Upper left corner of top frame
        Dim ULY As Single = 10

        'Horizontal space between frames
        Dim clearance As Single = ULX

        Dim WidthFrame As Single = 150
        Dim HeightFrame As Single = 61

        'Width/Height of each frame, add clearance value for spacing
        Dim WidthZone As Single = WidthFrame + clearance
        Dim HeightZone As Single = HeightFrame + clearance

        'Draw Frames
        For index = 0 To 7
            Frame(index) = New MyFrameBox
            If index < 4 Then
                Frame(index).Location = New Point(ULX + WidthZone * (index), ULY)
            Else
                Frame(index).Location = New Point(ULX + WidthZone * (index - 4), ULY + HeightZone)
            End If
            Frame(index).Size = New Point(WidthFrame, HeightFrame)
            Frame(index).Text = "Analog Input #" & (index + 1).ToString
            Me.Controls.Add(Frame(index))

            Combo(index) = New MyComboBox
            ' Location is relative to the frame the combo is added to, not the form.
            Combo(index).Location = New Point(2 * ULX, 2 * ULY)   'Put combo box near the top of frame
            Combo(index).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' The shared SelectedIndexChanged handler reads Tag to know which input changed.
            Combo(index).Tag = index
            For i = 0 To UBound(analogInputTypeArray)
                Combo(index).Items.Add(analogInputTypeArray(i).ToString)
            Next i
            Frame(index).Controls.Add(Combo(index))
        Next

        'Assign combo box handler
        For index = 0 To 7
            ' Handlers are attached before the selections below are set; setupFlag is still True,
            ' so those assignments do not reset data.
            AddHandler Combo(index).SelectedIndexChanged, AddressOf SelectedIndexChanged
        Next index

        For index = 0 To 7


            If engineData.analogInputType(index) < 200 Then
                Combo(index).SelectedIndex = engineData.analogInputType(index)
                Combo(index).Enabled = True
            Else
                Select Case engineData.analogInputType(index)
                    Case ANALOG_INPUT_TYPE_FUEL_SENDER
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Fuel Sender")
                        Combo(index).SelectedIndex = 0
                        Combo(index).Enabled = False
                    Case ANALOG_INPUT_TYPE_TILT_SENSOR
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Tilt")
                        Combo(index).SelectedIndex = 0
                        Combo(index).Enabled = False
                    Case ANALOG_INPUT_TYPE_VOLTAGE
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Not Usable")
                        Combo(index).SelectedIndex = 0
                        Combo(index).Enabled = False
                End Select
            End If

        Next index


    'Draw Grid Frame
    GridFrame = New MyFrameBox
    GridFrame.Location = New Point(ULX, ULY + HeightZone + HeightZone)
    GridFrame.BorderColor = Color.Transparent
    Me.Controls.Add(GridFrame)

    'Draw Scroll Bar
    GridScroll = New VScrollBar
    GridScroll.Minimum = 0
    ' Value counts how many grids are scrolled off the top; MoveGridFrame shifts every grid up by
    ' 101 pixels per step.
    GridScroll.Maximum = 7
    GridScroll.Value = 0
    GridScroll.SmallChange = 1
    GridScroll.LargeChange = 1
    GridFrame.Controls.Add(GridScroll)

    AddHandler GridScroll.Scroll, AddressOf GridScrollScroll

    'Draw Grid/Labels/DataLabels
    For index = 0 To 7
        Grid(index) = New MyOtherDataGridView
        GridFrame.Controls.Add(Grid(index))
        Grid(index).Visible = True
        Grid(index).Tag = index
        Grid(index).ColumnCount = UBound(engineData.analogInputArray, 2) + 1
        Grid(index).RowCount = 1
        Grid(index).MyUnitFlag = 3
        GridLabel(index) = New Label
        GridLabel(index).Text = "Analog Input #" & (index + 1).ToString
        GridFrame.Controls.Add(GridLabel(index))
        ' CellBeginEdit records the selected column range before editing starts, so CellEndEdit
        ' can apply the typed value to every column in it.
        AddHandler Grid(index).GotFocus, AddressOf GridFocus
        AddHandler Grid(index).CellBeginEdit, AddressOf GridCellBeginEdit
        AddHandler Grid(index).CellEndEdit, AddressOf GridCellEndEdit
    Next index

    Dim gridTemp As MyOtherDataGridView


        For index = 0 To 7

            gridTemp = Grid(index)
            Dim j As Integer

            'Setup column size
            For j = 0 To gridTemp.ColumnCount - 1
                    gridTemp.Columns(j).Name = "X"
                    gridTemp.Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
                    gridTemp.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    gridTemp.Columns(j).DefaultCellStyle.Format = "F1"
                gridTemp(j, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                gridTemp(j, 0).Style.Format = "F1"
            Next j

            gridTemp.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            gridTemp.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            gridTemp.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            gridTemp = Nothing

        Next index
    End Sub

    ''' <summary>
    ''' Channels 2 to 9 map to input index channel minus 2, so channel 5 disables Frame(3), shown as
    ''' Analog Input #4; any other value changes nothing, and nothing here re-enables a frame.
    ''' </summary>
    Public Sub hideChannels()
        Debug.Print("HideChannels " & engineData.barometerChannel)
        Select Case engineData.barometerChannel
            Case 2
                Combo(0).Enabled = False
                Frame(0).Enabled = False
            Case 3
                Combo(1).Enabled = False
                Frame(1).Enabled = False
            Case 4
                Combo(2).Enabled = False
                Frame(2).Enabled = False
            Case 5
                Combo(3).Enabled = False
                Frame(3).Enabled = False
            Case 6
                Combo(4).Enabled = False
                Frame(4).Enabled = False
            Case 7
                Combo(5).Enabled = False
                Frame(5).Enabled = False
            Case 8
                Combo(6).Enabled = False
                Frame(6).Enabled = False
            Case 9
                Combo(7).Enabled = False
                Frame(7).Enabled = False
        End Select
    End Sub

#End Region

#Region "Functions"

    ''' <summary>
    ''' Clears the selection in the other seven grids so the range read by ModifyGrid and Smooth
    ''' comes from one grid only; the graph is redrawn even during setup.
    ''' </summary>
    Private Sub GridFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim g As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
            Dim index As Integer = g.Tag
            Dim i As Integer

            For i = 0 To 7
                If i <> index Then Grid(i).ClearSelection()
            Next i
            gridWithFocus = index
        End If

        frmMain.draw2Dgraph()
    End Sub

    Private Sub GridScrollScroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs)
        If setupFlag = False Then
            MoveGridFrame()
        End If
    End Sub

    ''' <summary>
    ''' Centers the two rows of frames: on a 900 pixel form Temp1 = (900 - 640) / 2 = 130, giving
    ''' frames at x 130, 290, 450 and 610, with 10 as the smallest left margin.
    ''' </summary>
    Private Sub MoveGridFrame()
        Dim index As Integer
        Dim scrollOffset As Single = GridScroll.Value


        Dim WidthFrame As Single = 160
        Dim HeightFrame As Single = 71
        Dim WidthZone As Single = WidthFrame

        Dim Temp1 As Single
        Dim Temp2 As Single = 10.0

        'Place each frame
        Temp1 = (Me.Width - WidthFrame * 4) / 2
        If Temp1 < 10.0 Then
            Temp1 = 10.0
        End If
        Temp2 = 10

        If setupFlag = False Then
            For index = 0 To 7
                If index < 4 Then
                    Frame(index).Location = New Point(Temp1 + WidthZone * (index), Temp2)
                Else
                    Frame(index).Location = New Point(Temp1 + WidthZone * (index - 4), Temp2 + HeightFrame)
                End If
            Next

        ' The grid area is 20 pixels narrower and 160 shorter than the client area, with the
        ' scroll bar along its right edge.
        GridFrame.Size = New Point(Me.ClientRectangle.Width - 20, Me.ClientRectangle.Height - 160)
        GridScroll.Location = New Point(GridFrame.Width - GridScroll.Width, 5)
        GridScroll.Height = GridFrame.Height - 10

            For index = 0 To 7
                ' Grids are 101 pixels apart and shifted by the scroll value: with scroll 2, grid
                ' 2 sits at y 40 and grid 0 at -162, clipped by GridFrame.
                Grid(index).Location = New Point(10, 40.0 + (HeightFrame + 30) * (index - scrollOffset))
                Grid(index).Width = GridFrame.Width - 40
                Grid(index).Height = 65

                Temp1 = GridFrame.Width / 2 - GridLabel(index).Width / 2
                Temp2 = Grid(index).Top - GridLabel(index).Height
                GridLabel(index).Location = New Point(Temp1, Temp2)

                ' Integer division splits the width among the columns plus the row header, which
                ' gets the same width; a 800 pixel grid with 10 columns gives 775 \ 11 = 70, never
                ' below 42.
                Dim offsetX As Single = (Grid(index).Width - 25) \ (Grid(index).ColumnCount + 1)
                If offsetX < 42 Then
                    offsetX = 42
                End If
                Grid(index).RowHeadersWidth = offsetX
                Dim ii As Integer

                For ii = 0 To Grid(0).ColumnCount - 1
                Grid(index).Columns(ii).Width = offsetX
            Next
        Next

        End If
    End Sub

    ''' <summary>
    ''' Acts only when the chosen type differs from engineData, then overwrites the whole row with a
    ''' default for the new type: 0 for off, 100 percent fuel, 0 degrees ignition or lambda 1; other
    ''' types leave the row as it was.
    ''' </summary>
    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim a As MyComboBox
        Dim i As Integer

        If setupFlag = False Then
            a = sender
            index = a.Tag
            If engineData.analogInputType(index) <> a.SelectedIndex Then
                engineData.analogInputType(index) = a.SelectedIndex

                For i = 0 To UBound(engineData.analogInputArray, 2)
                    Select Case engineData.analogInputType(index)
                        Case ANALOG_INPUT_TYPE_OFF
                            engineData.analogInputArray(index, i) = 0
                        Case ANALOG_INPUT_TYPE_FUEL
                            engineData.analogInputArray(index, i) = PercentToEcuUnits(100)
                        Case ANALOG_INPUT_TYPE_IGNITION
                            engineData.analogInputArray(index, i) = AngleToEcuUnits(0)
                        Case ANALOG_INPUT_TYPE_WB_SENSOR
                            engineData.analogInputArray(index, i) = LambdaToEcuUnits(1)
                    End Select
                Next

                ' After the row is reset, labels are rebuilt, the arrays sent, and the grid
                ' recolored and refilled from the new type before the graph is redrawn.
                updateDataLabels()

                frmEthernet.WriteAnalogArrays()

                EnableGrids(index)
                LoadData(index)
                frmMain.draw2Dgraph()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Fuel, ignition and wideband grids are editable and take their marker color; every other
    ''' known type is disabled and all cells get DISABLE_COLOR.
    ''' </summary>
    Private Sub EnableGrids(ByVal index As Integer)
        Dim j As Integer
        Dim gridColor As System.Drawing.Color = Color.Aquamarine
    Dim g As MyOtherDataGridView = Grid(index)

        g.ClearSelection()

        Select Case engineData.analogInputType(index)

            Case ANALOG_INPUT_TYPE_OFF
            g.MyTypeFlag = 100
            g.Enabled = False

            Case ANALOG_INPUT_TYPE_FUEL
            g.MyTypeFlag = 0
            g.Enabled = True
            gridColor = FuelArrayMarkerColor(0) 'Since zero is always at bottom

            Case ANALOG_INPUT_TYPE_IGNITION
            g.MyTypeFlag = 1
            g.Enabled = True
            gridColor = IgnitionArrayMarkerColor(0) 'Since zero is always at bottom



            Case ANALOG_INPUT_TYPE_FUEL_SENDER
                g.Enabled = False

            Case ANALOG_INPUT_TYPE_TILT_SENSOR
                g.Enabled = False

            Case ANALOG_INPUT_TYPE_VOLTAGE
                g.Enabled = False

            Case ANALOG_INPUT_TYPE_WB_SENSOR
            g.MyTypeFlag = 6
            g.Enabled = True
            gridColor = FuelArrayMarkerColor(0) 'Since zero is always at bottom

            Case ANALOG_INPUT_TYPE_NB_SENSOR
            g.Enabled = False

        Case Else
            MsgBox("Unknown Enable Grid " & engineData.analogInputType(index))
        End Select

        If g.Enabled = True Then
            For j = 0 To g.ColumnCount - 1
                g.Item(j, 0).Style.BackColor = gridColor
            Next j
        Else
            For j = 0 To g.ColumnCount - 1
                g.Item(j, 0).Style.BackColor = DISABLE_COLOR
            Next j
        End If

        g = Nothing

    End Sub

    ''' <summary>
    ''' Converts each stored ECU value to display units: percent and degrees with one decimal,
    ''' lambda with two; types without a conversion show blank cells.
    ''' </summary>
    Private Sub LoadData(ByVal index As Integer)
        Dim j As Integer
    Dim g As MyOtherDataGridView = Grid(index)

    For j = 0 To g.ColumnCount - 1
        Select Case engineData.analogInputType(index)

            Case ANALOG_INPUT_TYPE_OFF
            g.Item(j, 0).Value = ""

            Case ANALOG_INPUT_TYPE_FUEL
            ' A negative fuel value is clamped to 0 in engineData itself, not just in the display.
            If engineData.analogInputArray(index, j) < 0 Then
                engineData.analogInputArray(index, j) = 0 'Could be error
            End If
            g.Item(j, 0).Value = EcuUnitsToPercent(engineData.analogInputArray(index, j)).ToString("F1")

            Case ANALOG_INPUT_TYPE_IGNITION
            g.Item(j, 0).Value = EcuUnitsToAngle(engineData.analogInputArray(index, j)).ToString("F1")

            Case ANALOG_INPUT_TYPE_WB_SENSOR
            g.Item(j, 0).Value = EcuUnitsToLambda(engineData.analogInputArray(index, j)).ToString("F2")

            Case Else
            g.Item(j, 0).Value = ""

        End Select
    Next j

    g = Nothing

    End Sub

    Private Sub GridCellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim tempGrid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim index As Integer = tempGrid.Tag

        FindMaxMinSelectedRegion(index) 'Fill range of columns that were selected
    End Sub

    ''' <summary>
    ''' The typed value is applied to every column from selectedColMin to selectedColMax, so
    ''' selecting columns 2 to 5 of a fuel grid and typing 80 stores PercentToEcuUnits(80) in all
    ''' four.
    ''' </summary>
    Private Sub GridCellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        ' Holds the edited column's stored value in display units, used when the cell text cannot
        ' convert to Single, so a bad entry rewrites the old value.
        Dim defaultValue As Single

        Dim b As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim index As Integer = b.Tag
        Select Case engineData.analogInputType(index)
            Case ANALOG_INPUT_TYPE_OFF
                defaultValue = 0

            Case ANALOG_INPUT_TYPE_FUEL
                defaultValue = EcuUnitsToPercent(engineData.analogInputArray(index, e.ColumnIndex))

            Case ANALOG_INPUT_TYPE_IGNITION
                defaultValue = EcuUnitsToAngle(engineData.analogInputArray(index, e.ColumnIndex))

            Case ANALOG_INPUT_TYPE_WB_SENSOR
                defaultValue = EcuUnitsToLambda(engineData.analogInputArray(index, e.ColumnIndex))
        End Select

        Dim temp As MyOtherDataGridView = Grid(index)
        Dim value As Single
        Dim i As Integer
        'value is the current readout
        Try
            ' The cell holds text; converting it to Single throws for non-numeric input, which the
            ' Catch turns into defaultValue.
            value = temp(e.ColumnIndex, e.RowIndex).Value
        Catch
            value = defaultValue
        End Try

Select Case engineData.analogInputType(index)
            Case ANALOG_INPUT_TYPE_OFF

            Case ANALOG_INPUT_TYPE_FUEL
                For i = selectedColMin To selectedColMax
                AdjustFuel(value, i, index)
                Next i
            frmEthernet.WriteAnalogArrays()

        Case ANALOG_INPUT_TYPE_IGNITION
                For i = selectedColMin To selectedColMax
                AdjustIgnition(value, i, index)
                Next i
            frmEthernet.WriteAnalogArrays()

        Case ANALOG_INPUT_TYPE_WB_SENSOR
                For i = selectedColMin To selectedColMax
                AdjustLambda(value, i, index)
                Next i
            frmEthernet.WriteAnalogArrays()
        End Select

        temp = Nothing

        frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Clamps to 0 to 500, stores the ECU value, then writes back the round-tripped value so the
    ''' cell shows exactly what was stored.
    ''' </summary>
    Private Sub AdjustLambda(ByVal value As Single, ByVal col As Integer, ByVal index As Integer)
    Dim temp As Single = value

    If temp > 500 Then temp = 500
    If temp < 0 Then temp = 0

    engineData.analogInputArray(index, col) = LambdaToEcuUnits(temp)
        Grid(index)(col, 0).Value = EcuUnitsToLambda(engineData.analogInputArray(index, col)).ToString("F2")
    End Sub

    ''' <summary>
    ''' Same pattern as AdjustLambda with a 0 to 500 percent range; 600 typed is stored and shown as
    ''' 500.0.
    ''' </summary>
    Private Sub AdjustFuel(ByVal value As Single, ByVal col As Integer, ByVal index As Integer)
    Dim temp As Single = value

    If temp > 500 Then temp = 500
    If temp < 0 Then temp = 0

    engineData.analogInputArray(index, col) = PercentToEcuUnits(temp)
    Grid(index)(col, 0).Value = EcuUnitsToPercent(engineData.analogInputArray(index, col)).ToString("F1")
    End Sub

    ''' <summary>
    ''' Clamps to plus or minus 20 degrees; 30 typed is stored as AngleToEcuUnits(20) and shown as
    ''' 20.0.
    ''' </summary>
    Private Sub AdjustIgnition(ByVal value As Single, ByVal col As Integer, ByVal index As Integer)
    Dim temp As Single = value

    If temp > 20 Then temp = 20
    If temp < -20 Then temp = -20

    engineData.analogInputArray(index, col) = AngleToEcuUnits(temp)
    Grid(index)(col, 0).Value = EcuUnitsToAngle(engineData.analogInputArray(index, col)).ToString("F1")
    End Sub

    ''' <summary>
    ''' Scans the column of every selected cell: selected columns 6, 2 and 4 give min 2 and max 6,
    ''' and callers then loop the full range, including unselected columns 3 and 5.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal index As Integer)
        Dim i As Integer
        Dim col As Integer
        Dim numSelectedCells As Integer

    numSelectedCells = Grid(index).GetCellCount(DataGridViewElementStates.Selected)
    If numSelectedCells <> 0 Then
        selectedColMax = Grid(index).SelectedCells(0).ColumnIndex
        selectedColMin = Grid(index).SelectedCells(0).ColumnIndex


        If numSelectedCells >= 2 Then
            For i = 1 To numSelectedCells - 1
                col = Grid(index).SelectedCells(i).ColumnIndex
                If selectedColMax < col Then selectedColMax = col
                If selectedColMin > col Then selectedColMin = col
            Next i
        End If
    End If
    End Sub

    ''' <summary>
    ''' Works on displayed values, so add and mult are in percent, degrees or lambda: a fuel cell
    ''' showing 80 with mult 1.1 and add 0 becomes 88, then the Adjust helper clamps and stores it.
    ''' </summary>
    Public Sub ModifyLocalGrid(ByVal index As Integer, ByVal add As Single, ByVal mult As Single)
        Dim cellValue As Single

        'Always fix left to right
        FindMaxMinSelectedRegion(index) 'Fill range of columns that were selected

        For i = selectedColMin To selectedColMax

        cellValue = Grid(index)(i, 0).Value * mult + add

        Select Case engineData.analogInputType(index)
            Case ANALOG_INPUT_TYPE_OFF

            Case ANALOG_INPUT_TYPE_FUEL
                AdjustFuel(cellValue, i, index)

            Case ANALOG_INPUT_TYPE_IGNITION
                AdjustIgnition(cellValue, i, index)

            Case ANALOG_INPUT_TYPE_WB_SENSOR
                AdjustLambda(cellValue, i, index)

            Case Else
                MsgBox("Unknown Gird")
        End Select


        Next i
        frmEthernet.WriteAnalogArrays()
        frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Entry point for the main form's add and multiply, applied to the grid that last took focus.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
    ModifyLocalGrid(gridWithFocus, add, mult)
    End Sub

    Public Sub Smooth()
        SmoothLocalGrid(gridWithFocus)
    End Sub

    ''' <summary>
    ''' Replaces the selected range with a straight line between its first and last columns: 80 at
    ''' column 2 and 100 at column 6 gives a step of 5, so columns 2 to 6 become 80, 85, 90, 95 and
    ''' 100. A single-column range changes nothing and sends nothing.
    ''' </summary>
    Private Sub SmoothLocalGrid(ByVal index As Integer)
        Dim i As Integer
        Dim deltaCellIndex As Integer
        Dim deltaCellValue As Single
        Dim firstCellValue As Single
        Dim lastCellValue As Single

        FindMaxMinSelectedRegion(index)
        deltaCellIndex = selectedColMax - selectedColMin

        If deltaCellIndex <> 0 Then
            lastCellValue = Grid(index)(selectedColMax, 0).Value
            firstCellValue = Grid(index)(selectedColMin, 0).Value
            deltaCellValue = (lastCellValue - firstCellValue) / deltaCellIndex

            For i = selectedColMin To selectedColMax
                ' lastCellValue is reused here as the interpolated value for column i.
                lastCellValue = firstCellValue + deltaCellValue * (i - selectedColMin)

                Select Case engineData.analogInputType(index)
                    Case ANALOG_INPUT_TYPE_OFF
                    Case ANALOG_INPUT_TYPE_FUEL
                        AdjustFuel(lastCellValue, i, index)

                    Case ANALOG_INPUT_TYPE_IGNITION
                        AdjustIgnition(lastCellValue, i, index)
                    Case ANALOG_INPUT_TYPE_WB_SENSOR
                        AdjustLambda(lastCellValue, i, index)
                    Case Else
                        MsgBox("Unknown Gird SmoothLocalGrid")
                End Select

            Next i
            frmEthernet.WriteAnalogArrays()
            frmMain.draw2Dgraph()
        End If

    End Sub

    ''' <summary>
    ''' Runs the same smoothing as the main form's command, on the grid in gridWithFocus.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

#End Region

End Class
