''' <summary>
''' Shows the closed loop lambda long-term correction table as percentages in a grid, with rpm
''' across the columns and load down the rows. The user can reload the table, reset it, or fold it
''' into the base fuel table through frmEthernet calls. SetupWindow restores the saved bounds, sizes
''' the grid, fills it through LoadData and lays it out with GridMove; because LoadData repaints
''' every cell background, callers run HighlightGrid again afterwards. updateCursor moves the four
''' red cells that bracket the live rpm and load lookup indices, then updateCursorDot computes where
''' Grid_Paint draws a cross and the optional staged borders. Window position, size, state and open
''' flag live in the shared saveWindow entry at windowNumber.
''' </summary>
Public Class frmLambdaArray
    ''' <summary>
    ''' Stays False until SetupWindow has sized the grid; GridMove returns at once before then, so
    ''' Resize events during construction do nothing.
    ''' </summary>
    Private gridSetupFlag As Boolean
    ''' <summary>
    ''' Index of this form's entry in saveWindow, used to restore and save its bounds, state and
    ''' open flag.
    ''' </summary>
    Private windowNumber As Int32
    ''' <summary>
    ''' True only while SetupFrame runs inside SetupWindow; HighlightGrid does nothing while it is
    ''' set.
    ''' </summary>
    Private setupFlag As Boolean

    Public WithEvents Grid As New MyDataGridView
    ''' <summary>
    ''' Low and high rpm and load lookup indices now shown in red; updateCursor compares them with
    ''' realTimeData to decide whether the highlight must move.
    ''' </summary>
    Private cursorCurrent As cursorDataType = New cursorDataType

    ''' <summary>
    ''' Grid-relative pixel position of the blue cross drawn by Grid_Paint; -10 places it outside
    ''' the visible area.
    ''' </summary>
    Private cursorDotX, cursorDotY As Single

    Private PenB2 As New Pen(Color.Blue, 2.0!)

    Private drawStagedBordersFlag As Boolean
    ''' <summary>
    ''' Staged border endpoints: X(0) is the left end and X(1) the right end of the horizontal line,
    ''' which is also where the vertical line sits; Y(0) is the horizontal line's height and Y(1)
    ''' the vertical line's lower end.
    ''' </summary>
    Private stagedBorderX(1), stagedBorderY(1) As Single
    Private stagedBorderDrawRpmLine, stagedBorderDrawLoadLine As Boolean

    Private PenBlack2 As New Pen(Color.Black, 2.0!)

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Same value frmActivated writes to windowWithFocus, so both identify this window.
        windowNumber = 27
        ' Add any initialization after the InitializeComponent() call.
        Me.Controls.Add(Grid)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 27

        ' Copies the live lookup indices so the red highlight shows the current operating point
        ' when the window regains focus.
        cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
        cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
        cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
        cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2

        'If a cell is under the curser make it "On" by changing its background color
        If Grid.RowCount > 0 And Grid.ColumnCount > 0 Then
            ' False selects red; the row and column check above keeps the cell indexer from
            ' running on an empty grid.
            HighlightGrid(cursorCurrent, False)
        End If
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        'Make it so the keystrokes don't go through for Cut and Paste
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'If only the window is closing and not the whole program then just hide the window. 
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close clears the open flag; closes for any other reason leave it set.
            saveWindow(windowNumber).open = False
        End If
        ' Stored on every close so SetupWindow can apply it again.
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With overrideDisposeFlag set the form is hidden instead of disposed, so this instance
        ' and its grid stay available for later SetupWindow calls.
        If overrideDisposeFlag = True Then
            e.Cancel = True    'this cancels the close event. 
            Me.Visible = False
        End If
    End Sub


    'Set the format for the Form.
    '============================= ==========================
    '==================================================================
    Private Sub setupSmallTables()
        Dim enable As Boolean
        Dim loadUbound, rpmUbound As Int32
        ' A smallTableFlag of zero shows the whole table; any other value hides columns past
        ' SMALL_TABLE_LOAD_INDEX_MAX and rows up to SMALL_TABLE_RPM_INDEX_MAX.
        If engineData.smallTableFlag = 0 Then
            enable = True
            loadUbound = UBound(arrayData.loadArray)
            rpmUbound = UBound(arrayData.rpmArray)
        Else
            enable = False
            loadUbound = CInt(SMALL_TABLE_LOAD_INDEX_MAX)
            rpmUbound = CInt(SMALL_TABLE_RPM_INDEX_MAX)
        End If

        ' Columns up to SMALL_TABLE_LOAD_INDEX_MAX are always shown; later ones follow enable.
        For col As Int32 = 0 To Grid.ColumnCount - 1
            If col <= SMALL_TABLE_LOAD_INDEX_MAX Then
                Grid.Columns(col).Visible = True
            Else
                Grid.Columns(col).Visible = enable
            End If
        Next col

        ' Here the leading rows follow enable and rows past SMALL_TABLE_RPM_INDEX_MAX are always
        ' shown, so a small table keeps the rows at the end of the grid.
        For row As Int32 = 0 To Grid.RowCount - 1
            If row <= SMALL_TABLE_RPM_INDEX_MAX Then
                Grid.Rows(row).Visible = enable
            Else
                Grid.Rows(row).Visible = True
            End If
        Next row
    End Sub

    'Setup the Array in the Grid. Inludes Labeling the rows and columns.
    '========================  ========================  =================
    '==================================================================
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        ' Bounds are applied only while the form is Normal, and the saved WindowState is applied
        ' after them.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True


        'Size the picturebox
        PictureBox1.Height = 77
        PictureBox1.Width = 77

        ' PictureBox1_Paint also measures and draws the rotated load label with this font.
        Label1.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        SetupLoadLabels()

        With Grid
            Dim col As Int32

            'Represents read only status of Grid control.
            'Changes what color the marked cells are.
            .ReadOnly = True

            ' rpmPoints and loadPoints are the highest indices, so the grid holds indices 0
            ' through each; LoadData and ApplyButton_Click walk the same ranges. rpmLabels must
            ' have at least ColumnCount entries.
            .ColumnCount = arrayData.rpmPoints + 1
            .RowCount = arrayData.loadPoints + 1

            'Set each cell display format and labels
            For col = 0 To .ColumnCount - 1
                .Columns(col).Name = arrayData.rpmLabels(col)
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(col).DefaultCellStyle.Format = "F2"
            Next col
            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            'Load Data into Grid
            LoadData()
            PictureBox1.Visible = True

            ' Must be set before GridMove, which exits while it is False.
            gridSetupFlag = True
            GridMove()
            .Visible = True
            Me.Visible = True
        End With
        ' setupFlag brackets SetupFrame so any HighlightGrid call made during it is skipped.
        setupFlag = True
        SetupFrame()
        setupFlag = False

        'Put the cursor at the current location.
        HighlightGrid(cursorCurrent, False)
    End Sub
    ''' <summary>
    ''' Rebuilds every cell from lambdaCorrectionArray and resets its background to the fuel table's
    ''' colour, which removes the red highlight; callers follow it with HighlightGrid or
    ''' updateCursor(True).
    ''' </summary>
    Public Sub LoadData()
        Dim value As Single
        Dim load, rpm As Int32

        With Grid
            ' Bit &H8 of systemStatus1 selects the Secondary title, otherwise Primary.
            If (realTimeData.systemStatus1 And &H8) = &H8 Then
                Me.Text = "Secondary - Closed Loop Lambda Control - Long Term Factor (%)"
            Else
                Me.Text = "Primary - Closed Loop Lambda Control - Long Term Factor (%)"
            End If

            For rpm = 0 To Grid.ColumnCount - 1
                For load = 0 To Grid.RowCount - 1
                    ' Raw correction to percent is (1000 + 2 × raw) / 10, so raw 0 gives 100.0,
                    ' raw -25 gives 95.0 and raw 50 gives 110.0. The first index is the column
                    ' (rpm) and the second the row (load).
                    value = CType((1000 + (2 * arrayData.lambdaCorrectionArray(rpm, load))) / 10, Single)
                    .Item(rpm, load).Value = value.ToString("F1")
                    .Item(rpm, load).Style.BackColor = arrayData.fuel.backgroundColor(rpm, load)
                    .Item(rpm, load).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(rpm, load).Style.Format = "F1"
                Next load
            Next rpm
        End With
        ' Row and column visibility is applied again from smallTableFlag on every load.
        setupSmallTables()
    End Sub

    ''' <summary>
    ''' Only Normal bounds are stored, so minimizing or maximizing never replaces the restore size.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        'This event gets called for both Moves and Resizes
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()

    End Sub

    Private Sub frmGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Every resize lays out the grid, label and buttons again.
        GridMove()
    End Sub
    Private Sub frmGrid_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeBegin
        ' The rotated load label is hidden during a drag resize and shown again when it ends.
        PictureBox1.Visible = False
    End Sub
    Private Sub frmGrid_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        PictureBox1.Visible = True
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Places the grid at (20,20) sized to the form less fixed margins, centres the RPM label, sets
    ''' the three buttons left to right along the bottom with 20-pixel gaps, and centres the load
    ''' label vertically beside the grid.
    ''' </summary>
    Private Sub GridMove()
        Dim col, width, buttonStart As Int32
        If gridSetupFlag = False Then Exit Sub

        PictureBox1.Location = New System.Drawing.Point(0, 20)
        If Grid.ColumnCount <> 0 Then
            With Grid
                .Location = New System.Drawing.Point(20, 20)
                .Width = Me.Width - 35
                .Height = Me.Height - 60 - 25
                Label1.Location = New System.Drawing.Point(CType(Me.Width / 2, Integer), 2)
                Label1.Text = "RPM"
                Label1.TextAlign = ContentAlignment.TopCenter
                ReloadButton.Location = New System.Drawing.Point(20, Me.ClientRectangle.Height - 25)
                buttonStart = ReloadButton.Left + ReloadButton.Width + 20
                ResetButton.Location = New System.Drawing.Point(buttonStart, Me.ClientRectangle.Height - 25)
                buttonStart = ResetButton.Left + ResetButton.Width + 20
                ApplyButton.Location = New System.Drawing.Point(buttonStart, Me.ClientRectangle.Height - 25)

                PictureBox1.Location = New System.Drawing.Point(3, CType(Grid.Top + (Grid.Height / 2) - (PictureBox1.Height / 2), Integer))
                ' Columns and the row header share one width: the grid width less 25, split over
                ' ColumnCount + 1 slots, with a minimum of 42. A 665-pixel grid with 12 columns
                ' gives 640 \ 13 = 49.
                width = (Grid.Width - 25) \ (Grid.ColumnCount + 1)
                If width < 42 Then width = 42
                .RowHeadersWidth = width
                For col = 0 To Grid.ColumnCount - 1
                    .Columns(col).Width = width
                Next col
            End With
        End If
    End Sub
    ''' <summary>
    ''' Draws the load axis label turned to read upwards.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim label As String
        If engineData.loadType = LOAD_TYPE_MAP Then
            If engineData.systemPressureType = PRESSURE_TYPE_PSI Then
                label = "MAP (psi)"
            Else
                label = "MAP (kPa)"
            End If
        Else
            label = "TPS (%)"
        End If
        ' The box takes the text height as its width and the text width as its height, matching
        ' the rotated text.
        Dim size As SizeF = e.Graphics.MeasureString(label, Label1.Font)
        PictureBox1.Width = CInt(size.Height)
        PictureBox1.Height = CInt(size.Width)

        ' Moving the origin down by the text width and rotating -90 degrees makes text drawn at
        ' (0,0) run up from the box's bottom edge.
        e.Graphics.TranslateTransform(0, size.Width)
        e.Graphics.RotateTransform(-90.0!)
        Using labelBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(label, Label1.Font, labelBrush, 0, 0)
        End Using
    End Sub

    Private Sub ReloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadButton.Click
        ' The grid is reloaded only if the read succeeds, but updateCursor is always forced, so
        ' the red cells and cross are redrawn even when the lookup indices have not changed.
        If frmEthernet.ReadAfrCorrectionArray = True Then
            LoadData()
        End If
        updateCursor(True)
    End Sub
    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        Dim success As Boolean
        ' Nothing happens unless the user answers Yes.
        If frmMain.myMsgBox("Are you sure you want to" & Chr(13) & Chr(10) & _
            "reset the Long Term Factors?", myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then

            ' Each step runs only if the previous one returned True: reset on the controller, read
            ' the array back, redisplay, then highlight again because LoadData cleared the red
            ' cells.
            success = frmEthernet.ResetLambdaCorrectionArray(0)
            If success = True Then
                success = frmEthernet.ReadAfrCorrectionArray
                If success = True Then
                    LoadData()
                    HighlightGrid(cursorCurrent, False)
                End If
            End If
        End If
    End Sub
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click
        Dim load, rpm As Int32
        Dim success As Boolean

        If frmMain.myMsgBox("Are you sure you want to " & Chr(13) & Chr(10) & _
            " apply the Long Term Factors " & Chr(13) & Chr(10) & _
            " to the base fuel table?", myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then

            ' Folds each correction into the base fuel table. The fuel time from raw units is
            ' multiplied by the percent the grid shows, divided by 100, and converted back to raw
            ' units. A fuel time of 4.0 with correction 25 (105.0 %) becomes 4.0 × 105 / 100 =
            ' 4.2.
            For load = 0 To arrayData.loadPoints
                For rpm = 0 To arrayData.rpmPoints
                    arrayData.fuel.cal(rpm, load) = CType(EcuUnitsToFuelTime(arrayData.fuel.raw(rpm, load)) * CType((1000.0 + (arrayData.lambdaCorrectionArray(rpm, load) * 2.0)) / 10, Double) / 100, Single)
                    arrayData.fuel.raw(rpm, load) = FuelTimeToEcuUnits(arrayData.fuel.cal(rpm, load))                  'Convert calibration units to raw units
                Next rpm
            Next load

            ' Writes the whole fuel array; dimension 2 of fuel.raw is load and dimension 1 is rpm.
            success = frmEthernet.WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))
            If success = True Then
                ' Once the base table carries the correction, the long-term factors are reset.
                ' Both arrays are then read back so this grid, and the fuel grid window if
                ' visible, match the controller. The chain stops at the first call that returns
                ' False.
                success = frmEthernet.ResetLambdaCorrectionArray(0)
                If success = True Then
                    success = frmEthernet.ReadAfrCorrectionArray
                    If success = True Then
                        success = frmEthernet.ReadFuelArray
                        If success = True Then
                            LoadData()
                            HighlightGrid(cursorCurrent, False)
                            If frmMain.frmFuelGrid.Visible = True Then
                                frmMain.frmFuelGrid.LoadData()
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    'When being tuned this routine gets called a lot to update the cursor position.
    'If the cursur is already there don't do anything
    Public Sub updateCursor(Optional ByVal forceUpdataFlag As Boolean = False)
        ' sameFlag is True when any live lookup index differs from cursorCurrent and False when
        ' all four match.
        Dim sameFlag As Boolean

        If (cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2) And _
            (cursorCurrent.loadIndexLow = realTimeData.lookupLoad1) And _
            (cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2) And _
            (cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1) Then
            sameFlag = False
        Else
            sameFlag = True
        End If

        ' On a move or forced update, the old four cells are restored first, then the new indices
        ' are copied and coloured red. Forcing is needed after LoadData, which repaints cells
        ' without changing the indices.
        If (sameFlag Or forceUpdataFlag) Then
            'Turn Off current cell
            HighlightGrid(cursorCurrent, True)

            cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
            cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
            cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
            cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2

            'Turn on current cell
            HighlightGrid(cursorCurrent, False)
        End If
        ' The cross is recomputed on every call, since rpm and load can change within the same
        ' cell.
        updateCursorDot()
    End Sub

    'If a cell is under the curser make it "On" by changing its background color
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backGroundFlag As Boolean)
        ' Colours the four corner cells of the current interpolation box. Restoring sets
        ' FuelArrayMarkerColor(0), not the per-cell colour LoadData used, and highlighting sets
        ' red. When a low and high index are equal, the same cell is set more than once.
        If setupFlag = False Then

            Me.SuspendLayout()
            If backGroundFlag = True Then
                Grid(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = FuelArrayMarkerColor(0)
                Grid(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = FuelArrayMarkerColor(0)
                Grid(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = FuelArrayMarkerColor(0)
                Grid(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = FuelArrayMarkerColor(0)
            Else
                Grid(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = Color.Red
                Grid(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = Color.Red
                Grid(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = Color.Red
                Grid(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = Color.Red
            End If
            Me.ResumeLayout()
        End If
    End Sub
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Grid.Paint
        ' While ecuOnline is set, a 10-by-10 blue X is drawn centred on the cursor dot in grid
        ' coordinates.
        If ecuOnline = True Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5.0!, cursorDotY - 5.0!, cursorDotX + 5.0!, cursorDotY + 5.0!)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5.0!, cursorDotY + 5.0!, cursorDotX + 5.0!, cursorDotY - 5.0!)

        End If
        ' updateCursorDot decides whether the borders are drawn and which of the two lines apply.
        If engineData.stagedEnable > 0 Then
            If drawStagedBordersFlag = True Then
                If stagedBorderDrawLoadLine = True Then
                    e.Graphics.DrawLine(PenBlack2, stagedBorderX(0), stagedBorderY(0), stagedBorderX(1), stagedBorderY(0))
                End If
                If stagedBorderDrawRpmLine = True Then
                    e.Graphics.DrawLine(PenBlack2, stagedBorderX(1), stagedBorderY(0), stagedBorderX(1), stagedBorderY(1))
                End If
            End If
        End If
    End Sub

    Private Sub updateCursorDot()
        ' Column 2 and row 2 supply the cell size used for every offset, relying on GridMove
        ' giving all columns one width; the grid needs at least three columns and rows.
        Dim colWidth As Single = Grid.Columns(2).Width
        Dim rowHeight As Single = Grid.Rows(2).Height
        Dim xVal, yVal As Single
        Dim xRelative, xLeft, xRight, xDiff As Single
        Dim yRelative, yBottom, yTop, yDiff As Single
        Dim rect As Rectangle

        'Calculate the x location of cursor Dot
        xVal = Grid.RowHeadersWidth + (colWidth * CSng(cursorCurrent.rpmIndexLow + 1))
        yVal = Grid.ColumnHeadersHeight + (rowHeight * CSng(cursorCurrent.loadIndexLow + 1))

        'If Cell is being displayed use cell rectangle parameters as they may have changed the row or column sizes.
        If cursorCurrent.rpmIndexLow + 1 < Grid.ColumnCount And cursorCurrent.loadIndexLow + 1 < Grid.RowCount Then
            ' With the next cell on screen, the right edge of column rpmIndexLow + 1 less 1.5
            ' column widths is the centre of column rpmIndexLow. The bottom of row loadIndexLow +
            ' 1 less half a row is that row's centre. The other branches use the last column or
            ' row instead and add or subtract to reach the same two centres.
            rect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow + 1, cursorCurrent.loadIndexLow + 1, True)
            xVal = rect.Left + rect.Width - CSng((3 * colWidth) / 2)
            yVal = rect.Top + rect.Height - CSng(rowHeight / 2)
        ElseIf cursorCurrent.rpmIndexLow + 1 >= Grid.ColumnCount And cursorCurrent.loadIndexLow + 1 < Grid.RowCount Then
            rect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow, cursorCurrent.loadIndexLow + 1, True)
            xVal = rect.Left + rect.Width - CSng((1 * colWidth) / 2)
            yVal = rect.Top + rect.Height - CSng(rowHeight / 2)
        ElseIf cursorCurrent.rpmIndexLow + 1 < Grid.ColumnCount And cursorCurrent.loadIndexLow + 1 >= Grid.RowCount Then
            rect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow + 1, cursorCurrent.loadIndexLow, True)
            xVal = rect.Left + rect.Width - CSng((3 * colWidth) / 2)
            yVal = rect.Top + rect.Height + CSng(rowHeight / 2)
        Else
            rect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow, cursorCurrent.loadIndexLow, True)
            xVal = rect.Left + rect.Width - CSng((1 * colWidth) / 2)
            yVal = rect.Top + rect.Height + CSng(rowHeight / 2)
        End If

        'Adjust the X cursor dot location to represent the current rpm
        xRelative = realTimeData.rpm.cal
        ' xDiff shifts the dot by the rpm's fraction of the way between the low and high
        ' breakpoints, in column widths. Breakpoints 2000 and 2500, 2250 rpm and 50-pixel columns
        ' give 25 pixels.
        xLeft = arrayData.rpmArray(cursorCurrent.rpmIndexLow)    'Left point
        xRight = arrayData.rpmArray(cursorCurrent.rpmIndexHigh)  'Right Point
        If xLeft = xRight Then
            xDiff = 0
        Else
            'find the difference between the current cursor location and the end of the cell
            xDiff = ((xRelative - xLeft) / (xRight - xLeft)) * colWidth
            'If cursor is in the leftmost column Adjust the X cusor dot to represent 0 rpm. 
            If rect.X = 0 Then
                xDiff = -xVal + 5.0!
            End If
        End If
        'subtract the distance from the end fo the cell
        xVal = xVal + xDiff

        'Adjust the Y cursor dot location to represent the current load
        If engineData.loadType = LOAD_TYPE_MAP Then
            ' Live load is scaled by 100 for MAP or 10 for TPS before it is compared with the
            ' loadArray breakpoints.
            yRelative = realTimeData.map.cal * 100.0!
        Else
            yRelative = realTimeData.tps.cal * 10.0!
        End If
        'end of bottom cell
        yBottom = arrayData.loadArray(UBound(arrayData.loadArray) - cursorCurrent.loadIndexLow)
        'end of top cell
        yTop = arrayData.loadArray(UBound(arrayData.loadArray) - cursorCurrent.loadIndexHigh)
        ' loadArray is read from its end, so grid row i matches loadArray(UBound - i). yDiff moves
        ' the dot up by the load's fraction between yTop and yBottom: yTop 1000, yBottom 800 and
        ' load 900 give half a row up. Equal breakpoints move it a full row up.
        If yTop = yBottom Then
            yDiff = -rowHeight
        Else
            yDiff = -((yRelative - yTop) / (yBottom - yTop)) * rowHeight
        End If
        yVal = yVal + yDiff

        'These are the screen locations of the cursor dot. 
        If rect.X < 2 Then
            ' A display rectangle with X or Y below 2, including the empty one returned for a cell
            ' that is not displayed, parks the dot at -10 so the cross falls outside the visible
            ' grid.
            cursorDotX = -10.0!
        Else
            cursorDotX = xVal
        End If
        If rect.Y < 2 Then
            cursorDotY = -10.0!
        Else
            cursorDotY = yVal
        End If

        'Determine if Combustion Borders should be drawn on the table.
        If engineData.stagedEnable > 0 Then
            Dim rpmValue, loadValue As Int32
            ' A staged rpm index past the last rpm breakpoint uses the previous column and turns
            ' off the vertical line; X(1) is then pushed one column right.
            If engineData.stagedRpmIndex > UBound(arrayData.rpmArray) Then
                rpmValue = engineData.stagedRpmIndex - 1
                stagedBorderDrawRpmLine = False
            Else
                stagedBorderDrawRpmLine = True
                rpmValue = engineData.stagedRpmIndex
            End If

            ' A staged load index past the last load breakpoint uses row 0, turns off the
            ' horizontal line and lifts Y(0) by one row.
            If engineData.stagedLoadIndex > UBound(arrayData.loadArray) Then
                loadValue = 0
                stagedBorderDrawLoadLine = False
            Else
                stagedBorderDrawLoadLine = True
                loadValue = engineData.stagedLoadIndex
            End If

            'Calculate where to draw the borders.
            rect = Grid.GetCellDisplayRectangle(rpmValue, loadValue, True)
            ' If the anchor cell is not displayed its rectangle is empty and no borders are drawn.
            If rect.Height = 0 Or rect.Width = 0 Then
                drawStagedBordersFlag = False
            Else
                drawStagedBordersFlag = True
                ' The horizontal line starts one column width left of Grid.Left and sits at the
                ' bottom of the anchor row; the vertical line is at the anchor cell's left edge.
                stagedBorderX(0) = Grid.Left - colWidth
                stagedBorderY(0) = rect.Y + rowHeight

                stagedBorderX(1) = rect.X
                If stagedBorderDrawRpmLine = False Then
                    stagedBorderX(1) = stagedBorderX(1) + colWidth
                End If
                If stagedBorderDrawLoadLine = False Then
                    stagedBorderY(0) = stagedBorderY(0) - rowHeight
                End If
                ' The vertical line ends at the bottom of row UBound(loadArray) in the anchor
                ' column, or at Grid.Bottom when that cell is not displayed.
                rect = Grid.GetCellDisplayRectangle(rpmValue, UBound(arrayData.loadArray), True)
                If rect.Height = 0 Or rect.Width = 0 Then
                    stagedBorderY(1) = Grid.Bottom
                Else
                    stagedBorderY(1) = rect.Y + rowHeight
                End If
            End If
        End If
        ' Repaints the form and its child controls so Grid_Paint draws the new cross and borders.
        Me.Refresh()
    End Sub
End Class
