''' <summary>
''' Draws one or more stacked plot frames from the shared figure structure, with two vertical
''' cursors, zoom, pan, printing and clipboard copy. SetupWindow restores the saved window geometry,
''' then SetupFrame records the overall x extent and calls Init, which works out each axis's x and y
''' range and tick format. Each paint runs DrawGraph, which lays out the frames, calls ScalePlot to
''' turn samples into screen coordinates, then setupCursors and scaleCursors, and only then draws.
''' Mouse, key and menu handlers change each line's xStartIndex/xEndIndex or the cursors' xScreen
''' values, set cursorSetupFlag to say how the cursors should follow, and then call Init and
''' Refresh. setupFlag holds off painting and position saving until setup ends, and printing swaps
''' colors, offsets and client size for the page before putting them back.
''' </summary>
Public Class frmPlot

    ' globals
    Structure graphDataType
        ''' <summary>
        ''' Two-dimensional x and y sample arrays, kept beside per-window left, top, height and
        ''' width arrays.
        ''' </summary>
        Public xData(,) As Single
        Public yData(,) As Single
        Public windowLeft() As Integer
        Public windowTop() As Integer
        Public windowHeight() As Integer
        Public windowWidth() As Integer
    End Structure

    ''' <summary>
    ''' These start from entry 3 of the screen color set; InitColors rebuilds all four whenever the
    ''' screen or printer color set is chosen.
    ''' </summary>
    Dim plotAxisBrush As New SolidBrush(myColors(3))
    Dim plotAxisPen As New Pen(myColors(3), 0.1F)
    Dim plotGridPen As New Pen(myColors(3), 0.1F)
    Dim cursorBrush As New SolidBrush(myColors(3))
    ''' <summary>
    ''' The two hatch colors of the overall-range strip drawn above the frames; InitColors assigns
    ''' them.
    ''' </summary>
    Dim positionBoxColorA As New Color
    Dim positionBoxColorB As New Color
    ''' <summary>
    ''' Holds every axis, line and cursor drawn here. It must be filled before SetupWindow, because
    ''' SetupFrame and DrawGraph read figure.Axis(0) and its lines(0) without checking.
    ''' </summary>
    Public figure As figureType
    ''' <summary>
    ''' Stays True until SetupWindow has run SetupFrame; while it is True, Paint, Move and Resize do
    ''' nothing, so a half-built figure is never drawn and moves made during construction do not
    ''' overwrite the saved position.
    ''' </summary>
    Dim setupFlag As Boolean = True
    Public activeFlag As Boolean
    Dim windowNumber As Integer
    ''' <summary>
    ''' Set by MouseDown when the click lands within 8 pixels of a cursor. While it is set,
    ''' MouseMove drags that cursor, DrawGraph skips ScalePlot and thins the lines, and scaleCursors
    ''' only clamps positions.
    ''' </summary>
    Public moveCursorFlag As Boolean
    Public moveCursorIndex As Integer
    ''' <summary>
    ''' panStart is the mouse x of the previous pan event; MouseMove resets it after each step so
    ''' every pan step uses only the new movement.
    ''' </summary>
    Public panFlag As Boolean
    Public panStart As Integer
    ''' <summary>
    ''' Holds one of the CURSOR_SETUP_ constants; setupCursors acts on it once and then sets it back
    ''' to CURSOR_SETUP_DONE.
    ''' </summary>
    Dim cursorSetupFlag As Byte
    ''' <summary>
    ''' INIT puts the cursors at 10% and 90% of the frame, RESCALE at its two edges, DO_NOT_MOVE
    ''' keeps their sample indexes and only forces their positions to be worked out again, DONE
    ''' leaves everything as it is.
    ''' </summary>
    Const CURSOR_SETUP_DONE = 0
    Const CURSOR_SETUP_INIT = 1
    Const CURSOR_SETUP_RESCALE = 2
    Const CURSOR_SETUP_DO_NOT_MOVE = 3
    ''' <summary>
    ''' True means cursor 0 answers the arrow keys and carries the triangle marker; False means
    ''' cursor 1 does.
    ''' </summary>
    Dim activeCursorFlag As Boolean ' which cursor is "moveable"
    ''' <summary>
    ''' Direction codes passed to zoom by the menu items and by ProcessCmdKey.
    ''' </summary>
    Const ZOOM_PREVIOUS = 3
    Const ZOOM_RESET = 2
    Const ZOOM_IN = 1
    Const ZOOM_OUT = 0
    ''' <summary>
    ''' Chooses the printer color set in InitColors and turns on landscape rotation in DrawGraph; it
    ''' is True only while PrintDocumentPrintPage runs.
    ''' </summary>
    Public useThePrinterFlag As Boolean
    ''' <summary>
    ''' Added to every drawing coordinate; zero on screen, set to the page margins while a page
    ''' prints.
    ''' </summary>
    Dim printerOffsetY As Integer
    Dim printerOffsetX As Integer
    ''' <summary>
    ''' Full x extent of axis 0's lines, set in SetupFrame. pan uses it as a stop, and the position
    ''' strip uses it as its scale.
    ''' </summary>
    Dim xMaxAll As Single
    Dim xMinAll As Single
    Dim menuSetScale() As ToolStripMenuItem

    ''' <summary>
    ''' Plot window n reads and writes saveWindow entry n + 10, so window 2 uses entry 12.
    ''' DoubleBuffered keeps the frequent repaints during cursor drags and pans from flickering.
    ''' </summary>
    Sub New(ByVal thisWindowNumber As Integer)
        InitializeComponent()
        Font = New Font("Arial", fontSize10, FontStyle.Regular)
        StartPosition = FormStartPosition.Manual
        activeFlag = True
        windowNumber = thisWindowNumber + 10
        DoubleBuffered = True
        useThePrinterFlag = False
    End Sub

    Public Sub InitColors()
        Dim colorSetNumber As Integer
        Dim axisIndex As Integer
        Dim lineIndex As Integer
        Dim dimAxis1 As Integer
        Dim dimLines1 As Integer

        ' select right color sets
        If Not useThePrinterFlag Then colorSetNumber = 0 Else colorSetNumber = 14

        ' initialize pens and brushes
        plotAxisBrush = New SolidBrush(myColors(colorSetNumber + 3))
        plotAxisPen = New Pen(myColors(colorSetNumber + 3), 0.1F)
        ' The grid pen is half the width of the axis pen and dotted, so grid lines stay lighter
        ' than the frame and tick marks.
        plotGridPen = New Pen(myColors(colorSetNumber + 3), 0.05F)
        cursorBrush = New SolidBrush(myColors(colorSetNumber + 3))
        positionBoxColorA = myColors(colorSetNumber + 12)
        positionBoxColorB = myColors(colorSetNumber + 13)
        plotGridPen.DashStyle = Drawing2D.DashStyle.Dot

        ' setup axis and lines colors
        ' -----------------------------------------------------------------
        If figure.plotType <> 2 Then
            With figure
                dimAxis1 = UBound(.Axis)
                For axisIndex = 0 To dimAxis1
                    .Axis(axisIndex).cursor(0).lineColor = myColors(colorSetNumber + 0)
                    .Axis(axisIndex).cursor(1).lineColor = myColors(colorSetNumber + 1)
                    .Axis(axisIndex).backColor = myColors(colorSetNumber + 2)
                    .Axis(axisIndex).lineColor = myColors(colorSetNumber + 3)
                    dimLines1 = UBound(.Axis(axisIndex).lines)
                    For lineIndex = 0 To dimLines1
                        .Axis(axisIndex).lines(lineIndex).LineColor = myColors(colorSetNumber + 4 + lineIndex)
                    Next
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Saves the bounds only in the Normal state, so the bounds of a minimized or maximized window
    ''' are never stored; SetupWindow restores these values.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' The hit test checks every cursor on every axis, and the check does not depend on the line,
    ''' so the last cursor found within 8 pixels decides moveCursorIndex. With cursor 1 at x = 200
    ''' and a click at 203, |3| &lt; 8 picks cursor 1 and makes it the active cursor.
    ''' </summary>
    Private Sub frmPlot_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim axisIndex As Integer
        Dim lineIndex As Integer
        Dim cursorIndex As Integer
        Dim dimAxis1 As Integer
        Dim dimLines1 As Integer
        Dim dimCursors1 As Integer

        panFlag = False

        ' if cursor clicked
        If figure.plotType = 2 Then
            moveCursorFlag = False
            Exit Sub
        End If

        moveCursorFlag = False
        dimAxis1 = UBound(figure.Axis)
        For axisIndex = 0 To dimAxis1
            dimLines1 = UBound(figure.Axis(axisIndex).lines)
            For lineIndex = 0 To dimLines1
                dimCursors1 = UBound(figure.Axis(axisIndex).cursor)
                For cursorIndex = 0 To dimCursors1
                    If Math.Abs(e.X - figure.Axis(axisIndex).cursor(cursorIndex).xScreen) < 8 Then
                        moveCursorFlag = True
                        moveCursorIndex = cursorIndex
                        If cursorIndex = 0 Then activeCursorFlag = True
                        If cursorIndex = 1 Then activeCursorFlag = False
                    End If
                Next
            Next
        Next

        ' see if you click on the frame
        If Not moveCursorFlag Then
            panFlag = True
            panStart = e.X
        End If

    End Sub

    ''' <summary>
    ''' A dragged cursor is set to the mouse x on every axis at once, so the stacked frames keep
    ''' their cursors lined up; scaleCursors clamps the position to the frame during the repaint.
    ''' </summary>
    Private Sub frmPlot_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim dimAxis1 As Integer
        Dim axisIndex As Integer
        Dim iAxis As Integer

        ' if dragging a cursor
        If moveCursorFlag Then
            dimAxis1 = UBound(figure.Axis)
            For axisIndex = 0 To dimAxis1
                figure.Axis(axisIndex).cursor(moveCursorIndex).xScreen = e.X
            Next
            Refresh()
        End If

        ' if dragging a frame
        If panFlag Then
            dimAxis1 = UBound(figure.Axis)
            For iAxis = 0 To dimAxis1
                figure.Axis(iAxis).panDistance = e.X - panStart
            Next
            pan()
            panStart = e.X
            Init()
            Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Setting needToUpdateCursorIndexFlag makes the next scaleCursors snap the dropped cursor to
    ''' its nearest sample and refresh its readouts, which was skipped while it was being dragged.
    ''' </summary>
    Private Sub frmPlot_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Dim axisIndex As Integer
        Dim dimAxis1 As Integer

        ' if dragged a cursor, reset some things
        If moveCursorFlag Then
            moveCursorFlag = False
            dimAxis1 = UBound(figure.Axis)
            For axisIndex = 0 To dimAxis1
                figure.Axis(axisIndex).cursor(moveCursorIndex).needToUpdateCursorIndexFlag = True
            Next
            Refresh()
        End If

        ' This final repaint draws every sample, since DrawGraph thins the lines only while
        ' panFlag or moveCursorFlag is set.
        If panFlag Then
            panFlag = False
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Only the location is stored here; the size is stored through SaveFormPosition from the
    ''' Resize handler.
    ''' </summary>
    Private Sub frmPlot_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
        'Saves new from position in case it is closed
        '------------------------------------------------------------------------------
        If Not setupFlag Then
            If WindowState = FormWindowState.Normal Then
                saveWindow(windowNumber).top = Top
                saveWindow(windowNumber).left = Left
            End If
        End If
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'called before form is closed.  If form was manually closed, then don't show it
        'at startup. If program is exiting then "e.Cancel = True" prevents form from closing
        '------------------------------------------------------------------------------
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        ' The window state is stored apart from the bounds, because SaveFormPosition stores the
        ' bounds only when the window is Normal.
        saveWindow(windowNumber).windowState = WindowState
        SaveFormPosition()
        ' When this is set, the form is hidden instead of closed, so its figure data and handlers
        ' remain.
        If overrideDisposeFlag Then    ' override form disposing
            e.Cancel = True
            Visible = False
        End If
        activeFlag = False
    End Sub

    ''' <summary>
    ''' Records the full x extent while each line's start and end indexes still cover the data to
    ''' show, then runs Init. The sample at xEndIndex is taken as the largest x and the one at
    ''' xStartIndex as the smallest, so each line's xData is expected to increase.
    ''' </summary>
    Private Sub SetupFrame()
        Dim axisIndex As Integer
        Dim lineIndex As Integer
        Dim dimLines1 As Integer

        ' set form caption
        Text = figure.caption

        ' select backcolor
        BackColor = figure.Axis(0).backColor

        ' The next paint will place the cursors at 10% and 90% of the new frame.
        cursorSetupFlag = CURSOR_SETUP_INIT ' fixes pan move problem

        ' need to save max and min if zooming out
        If figure.plotType <> 2 Then
            axisIndex = 0
            ' Only axis 0's lines are read. Lines spanning x 0..10 and 2..12 give xMinAll = 0 and
            ' xMaxAll = 12.
            xMaxAll = figure.Axis(axisIndex).lines(0).xData(figure.Axis(axisIndex).lines(0).xEndIndex)
            xMinAll = figure.Axis(axisIndex).lines(0).xData(figure.Axis(axisIndex).lines(0).xStartIndex)
            dimLines1 = UBound(figure.Axis(axisIndex).lines)
            For lineIndex = 1 To dimLines1
                If figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).lines(lineIndex).xEndIndex) > xMaxAll Then xMaxAll = figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).lines(lineIndex).xEndIndex)
                If figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).lines(lineIndex).xStartIndex) < xMinAll Then xMinAll = figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).lines(lineIndex).xStartIndex)
            Next
        End If

        ' then proceed with initialization
        Init()

    End Sub

    ''' <summary>
    ''' Rebuilds each axis's x and y range and tick format from the lines' current start and end
    ''' indexes; every zoom, pan or reset calls it after changing those indexes.
    ''' </summary>
    Public Sub Init()
        Dim xMax As Single
        Dim xMin As Single
        Dim i As Integer
        Dim axisIndex As Integer
        Dim lineIndex As Integer

        checkStartEndIndex() ' make sure min and max start and end indices are alway in bounds (they will change if graphs change)

        ' Pick right tic number and formating on axes
        '---------------------------------------------------
        For axisIndex = 0 To UBound(figure.Axis)
            ' plotType 2 takes its x range from ComputeMaxMin, padded by 2% like the y range; the
            ' other types use the exact first and last x of the visible samples.
            If figure.plotType = 2 Then
                ComputeMaxMin(xMin, xMax, figure.Axis(axisIndex).lines(0).xData, figure.Axis(axisIndex).lines(0).xStartIndex, figure.Axis(axisIndex).lines(0).xEndIndex)
                figure.Axis(axisIndex).xMax = xMax
                figure.Axis(axisIndex).xMin = xMin
                menuZoomIn.Visible = False
                menuZoomOut.Visible = False
                menuReset.Visible = False
                ToolStripSeparator1.Visible = False
            Else
                ' Min is seeded with the overall maximum and max with the overall minimum, so the
                ' first line with a non-empty window replaces both.
                figure.Axis(axisIndex).xMin = xMaxAll ' large X
                figure.Axis(axisIndex).xMax = xMinAll ' small X
                For lineIndex = 0 To UBound(figure.Axis(axisIndex).lines)
                    If figure.Axis(axisIndex).lines(lineIndex).xStartIndex <> figure.Axis(axisIndex).lines(lineIndex).xEndIndex Then
                        xMax = figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).lines(lineIndex).xEndIndex)
                        xMin = figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).lines(lineIndex).xStartIndex)
                        If xMax > figure.Axis(axisIndex).xMax Then figure.Axis(axisIndex).xMax = xMax
                        If xMin < figure.Axis(axisIndex).xMin Then figure.Axis(axisIndex).xMin = xMin
                    End If
                Next
            End If
            ' Tick count here comes from the client width; DrawGraph later works it out again from
            ' the actual frame width.
            ComputeXAxisFormat(figure.Axis(axisIndex).xMin, figure.Axis(axisIndex).xMax, figure.Axis(axisIndex).xTicsNum, figure.Axis(axisIndex).xTicsFormat, ClientSize.Width)

            For i = 0 To UBound(figure.Axis(axisIndex).lines)
                ' The y range of each line's visible window goes into the xMin/xMax variables and
                ' is then merged across lines into the axis's yMin/yMax.
                ComputeMaxMin(xMin, xMax, figure.Axis(axisIndex).lines(i).yData, figure.Axis(axisIndex).lines(i).xStartIndex, figure.Axis(axisIndex).lines(i).xEndIndex)
                If i = 0 Then
                    figure.Axis(axisIndex).yMax = xMax : figure.Axis(axisIndex).yMin = xMin
                Else
                    If xMax > figure.Axis(axisIndex).yMax Then figure.Axis(axisIndex).yMax = xMax
                    If xMin < figure.Axis(axisIndex).yMin Then figure.Axis(axisIndex).yMin = xMin
                End If
            Next
            ComputeYAxisFormat(figure.Axis(axisIndex).yMin, figure.Axis(axisIndex).yMax, figure.Axis(axisIndex).yTicsNum, figure.Axis(axisIndex).yTicsFormat, ClientSize.Height)

            ' make sure there is room for all the tics
            ReDim figure.Axis(axisIndex).xTicsPosition(10)
            ' Each tick array gets 11 slots, enough for the indexes 0..5 that the format routines
            ' can ask for.
            ReDim figure.Axis(axisIndex).yTicsPosition(10)
            ReDim figure.Axis(axisIndex).yTicsLabel(10)
            ReDim figure.Axis(axisIndex).xTicsLabel(10)
        Next

        ' set max and min x axis for multiple frames
        ' -----------------------------------------------------------------
        If figure.plotType = 1 Then
            xMax = figure.Axis(0).xMax
            xMin = figure.Axis(0).xMin
            For axisIndex = 1 To UBound(figure.Axis)
                If figure.Axis(axisIndex).xMax > xMax Then xMax = figure.Axis(axisIndex).xMax
                If figure.Axis(axisIndex).xMin < xMin Then xMin = figure.Axis(axisIndex).xMin
            Next
            For axisIndex = 0 To UBound(figure.Axis)
                figure.Axis(axisIndex).xMax = xMax
                figure.Axis(axisIndex).xMin = xMin
            Next
        End If

        ' regrab the colors
        InitColors()

    End Sub

    ''' <summary>
    ''' Places the cursors according to cursorSetupFlag. With len as the fraction, the formula
    ''' reduces to left + len * width, so for left 50 and width 400 INIT puts the cursors at 90 and
    ''' 410 and RESCALE at 50 and 450. needToUpdateCursorIndexFlag makes scaleCursors snap each
    ''' cursor to a real sample afterward.
    ''' </summary>
    Private Sub setupCursors()
        Dim len As Single
        Dim x As Single
        Dim cursorIndex As Integer
        Dim axisIndex As Integer
        Dim dimLines1 As Integer
        Dim lineIndex As Integer
        Dim dimAxis1 As Integer
        Dim dimCursors1 As Integer


        Select Case cursorSetupFlag
            Case CURSOR_SETUP_INIT
                ' initialize the cursors at 10% and 90%
                For axisIndex = 0 To UBound(figure.Axis)
                    For cursorIndex = 0 To UBound(figure.Axis(axisIndex).cursor)
                        If cursorIndex = 0 Then len = 0.1 Else len = 0.9
                        x = figure.Axis(axisIndex).xMin + (figure.Axis(axisIndex).xMax - figure.Axis(axisIndex).xMin) * len
                        figure.Axis(axisIndex).cursor(cursorIndex).xScreen = figure.Axis(axisIndex).left + (x - figure.Axis(axisIndex).xMin) * figure.Axis(axisIndex).width / (figure.Axis(axisIndex).xMax - figure.Axis(axisIndex).xMin)
                        figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag = False
                        figure.Axis(axisIndex).cursor(cursorIndex).needToUpdateCursorIndexFlag = True
                    Next
                Next
            Case CURSOR_SETUP_RESCALE
                ' initialize the cursors at 0% and 100%
                For axisIndex = 0 To UBound(figure.Axis)
                    For cursorIndex = 0 To UBound(figure.Axis(axisIndex).cursor)
                        If cursorIndex = 0 Then len = 0 Else len = 1
                        x = figure.Axis(axisIndex).xMin + (figure.Axis(axisIndex).xMax - figure.Axis(axisIndex).xMin) * len
                        figure.Axis(axisIndex).cursor(cursorIndex).xScreen = figure.Axis(axisIndex).left + (x - figure.Axis(axisIndex).xMin) * figure.Axis(axisIndex).width / (figure.Axis(axisIndex).xMax - figure.Axis(axisIndex).xMin)
                        figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag = False
                        figure.Axis(axisIndex).cursor(cursorIndex).needToUpdateCursorIndexFlag = True
                    Next
                Next
            ' DO_NOT_MOVE leaves xScreen alone and only sets needToScaleFlag, so scaleCursors puts
            ' each cursor back from its stored sample index under the new axis range.
            Case CURSOR_SETUP_DO_NOT_MOVE
                ' over ride anything that is user done (move cursors accordingly)
                For axisIndex = 0 To UBound(figure.Axis)
                    For cursorIndex = 0 To UBound(figure.Axis(axisIndex).cursor)
                        figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag = True
                    Next
                Next
        End Select

        ' don't redo unless something changes
        cursorSetupFlag = CURSOR_SETUP_DONE

    End Sub

    ''' <summary>
    ''' Finds the range of the window and pads it by 2% of the span on each side. Values 10..20 give
    ''' 9.8..20.2. Flat data at 5 uses 2% of the value, giving 4.9..5.1, and the Abs keeps flat
    ''' negative data widening the right way: -5 gives -5.1..-4.9.
    ''' </summary>
    Private Sub ComputeMaxMin(ByRef xMin As Single, ByRef xMax As Single, ByVal xData() As Single, ByVal indexStart As Long, ByVal indexEnd As Long)
        Dim iFound As Long
        Dim offset As Single

        ' find min and max then add or subtract 2% to each to scale the axis
        '------------------------------------------------------------------------------
        xMin = MinValue(xData, indexStart, indexEnd, iFound) 'return smallest value in xData
        xMax = MaxValue(xData, indexStart, indexEnd, iFound) 'return largest value in xData
        offset = (xMax - xMin) * 0.02
        If offset = 0 Then offset = Math.Abs(0.02 * xMax)
        xMax = xMax + offset
        xMin = xMin - offset
        ' After padding the two can only be equal when the offset is zero, which happens when
        ' every value is zero; a fixed range of -0.02..0.02 is then used.
        If xMin = xMax Then
            If xMin = 0 Then
                xMax = 0.02
                xMin = -0.02
            Else
                xMax = xMax + offset
                xMin = xMin - offset
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same padding as ComputeMaxMin except that the flat-data offset keeps the sign of xMax, so
    ''' values all equal to -5 give xMax = -5.1 and xMin = -4.9.
    ''' </summary>
    Private Sub ComputeMaxMinOld(ByRef xMin As Single, ByRef xMax As Single, ByVal xData() As Single, ByVal indexStart As Long, ByVal indexEnd As Long)
        Dim iFound As Long
        Dim offset As Single

        ' find min and max then add or subtract 2% to each to scale the axis
        '------------------------------------------------------------------------------
        xMin = MinValue(xData, indexStart, indexEnd, iFound) 'return smallest value in xData
        xMax = MaxValue(xData, indexStart, indexEnd, iFound) 'return largest value in xData
        offset = (xMax - xMin) * 0.02
        If offset = 0 Then offset = 0.02 * xMax
        xMax = xMax + offset
        xMin = xMin - offset
        If xMin = xMax Then
            If xMin = 0 Then
                xMax = 0.02
                xMin = -0.02
            Else
                xMax = xMax + offset
                xMin = xMin - offset
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear scan over data(indexStart) to data(indexEnd), both included; if indexEnd is below
    ''' indexStart the loop never runs and data(indexStart) is returned.
    ''' </summary>
    Function MaxValue(ByVal data() As Single, ByVal indexStart As Long, ByVal indexEnd As Long, ByVal iFound As Long) As Single
        'return the max value in an array
        '------------------------------------------------------------------------------
        Dim tempData As Single
        Dim i As Long

        iFound = indexStart
        tempData = data(indexStart)
        For i = indexStart + 1 To indexEnd
            If data(i) > tempData Then
                tempData = data(i)
                iFound = i
            End If
        Next
        Return tempData

    End Function

    ''' <summary>
    ''' Mirror of MaxValue with the comparison reversed; the same index bounds and empty-window
    ''' behavior apply.
    ''' </summary>
    Function MinValue(ByVal data() As Single, ByVal indexStart As Long, ByVal indexEnd As Long, ByVal iFound As Long) As Single
        'return the min value in an array
        '------------------------------------------------------------------------------
        Dim tempData As Single
        Dim i As Long

        iFound = indexStart
        tempData = data(indexStart)
        For i = indexStart + 1 To indexEnd
            If data(i) < tempData Then
                tempData = data(i)
                iFound = i
            End If
        Next
        Return tempData

    End Function

    ''' <summary>
    ''' Chooses a numeric format from the decimal magnitudes of the two ends. With xMin 2 and xMax
    ''' 250, NumberRange gives 0 and 2, so range is 2 and the result is "###0.0". If no case
    ''' matches, the initial "#" is returned.
    ''' </summary>
    Function PickFormat(ByVal xMin As Single, ByVal xMax As Single) As String
        'pick number format
        '------------------------------------------------------------------------------
        Dim iMax, iMin, range As Integer
        Dim formatString As String

        formatString = "#"
        iMax = NumberRange(xMax)
        iMin = NumberRange(xMin)
        range = iMax - iMin

        ' NumberRange is above 5 only for magnitudes above about 316,228, where the named format
        ' "Scientific" is used.
        If iMax > 5 Or iMin > 5 Then
            formatString = "Scientific"
        Else
            ' range is negative when |xMin| has the larger magnitude. xMin -50 and xMax 3 give -2,
            ' which falls to Case Else and keeps "#"; -1 gets "###0.0".
            Select Case range
                Case 0
                    Select Case iMax
                        Case 0
                            formatString = "0.000"
                        Case 1
                            formatString = "0.000"
                        Case 2
                            formatString = "#0.00"
                        Case 3
                            formatString = "##0.0"
                        Case 4
                            formatString = "###0"
                        Case 5
                            formatString = "####0"
                        Case Else
                            Debug.Print("Pick format error 3 (" & iMax & ")")
                    End Select
                Case 1
                    ' Here xMin is one magnitude below xMax. xMin 5 and xMax 40 give magnitudes 1
                    ' and 2, so iMax - 1 is 1 and the result is "##0.0".
                    Select Case iMax - 1
                        Case 0
                            formatString = "#0.00"
                        Case 1
                            formatString = "##0.0"
                        Case 2
                            formatString = "###0"
                        Case 3
                            formatString = "###0"
                        Case 4
                            formatString = "####0"
                        Case Else
                            Debug.Print("Pick format error 2 (" & iMax & ")")
                    End Select
                Case 2
                    formatString = "###0.0"
                Case 3
                    formatString = "###0.0"
                Case 4
                    formatString = "###0.0"
                Case 5
                    formatString = "###0.0"
                Case -1
                    formatString = "###0.0"
                Case Else
                    Debug.Print("Pick format error 1 (" & range & ")")
            End Select
        End If
        Return formatString

    End Function

    ''' <summary>
    ''' Returns log10 of |y| turned into an Integer, which in VB rounds to the nearest whole number:
    ''' 3 gives 0, 5 gives 1 (0.699 rounds up), 250 gives 2. Magnitudes below 1 are raised to 1, so
    ''' the result is never negative.
    ''' </summary>
    Private Function NumberRange(ByVal y As Single) As Integer
        'find the range of a number (0 = 1.0 - 9.999, 1 = 10 - 99.99) etc
        '------------------------------------------------------------------------------
        Dim xx As Single

        xx = Math.Abs(y)
        If xx < 1 Then xx = 1
        Return Math.Log(xx) / (Math.Log(10))

    End Function

    ''' <summary>
    ''' Ytics counts intervals, and DrawGraph draws Ytics + 1 ticks: a frame 150 pixels tall gets 3
    ''' intervals and 4 ticks, under 70 gets 1, and 200 or more gets 5.
    ''' </summary>
    Private Sub ComputeYAxisFormat(ByVal yMin As Single, ByVal yMax As Single, ByRef Ytics As Integer, ByRef yformat As String, ByVal ScreenDimension As Integer)
        'pick tic number Ytics And format string for Y axis
        '------------------------------------------------------------------------------
        If ScreenDimension < 70 Then Ytics = 1 Else If ScreenDimension < 200 Then Ytics = 3 Else Ytics = 5
        yformat = PickFormat(yMin, yMax) 'return string to formate number with

    End Sub

    ''' <summary>
    ''' Frames under 200 pixels wide get 3 x intervals and wider ones get 5.
    ''' </summary>
    Private Sub ComputeXAxisFormat(ByVal xMin As Single, ByVal xMax As Single, ByRef Xtics As Integer, ByRef xformat As String, ByVal ScreenDimension As Integer)
        'pick tic number (Xtics) and format string for X axis
        '------------------------------------------------------------------------------
        If ScreenDimension < 200 Then Xtics = 3 Else Xtics = 5
        xformat = PickFormat(xMin, xMax) 'return string to formate number with
    End Sub

    ''' <summary>
    ''' Painting is skipped until SetupWindow has finished building the figure.
    ''' </summary>
    Private Sub frmPlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If Not setupFlag Then
            DrawGraph(e.Graphics)
        End If
    End Sub

    ''' <summary>
    ''' Shared by screen painting and printing. It lays out the frames, works out the tick formats
    ''' again, rescales the data and cursors, then draws each frame with its lines, ticks, labels,
    ''' cursors and readouts, and ends with the position strip. Every coordinate carries
    ''' printerOffsetX/Y so the same code lands inside the page margins.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As Graphics)
        'redraws function screen
        '------------------------------------------------------------------------------
        Dim c As Single
        Dim w, h As Single
        Dim windowPen As Pen 'To label the mouse selected windows
        Dim windowW As Single
        Dim windowH As Single
        Dim windowHstart As Single
        Dim windowVstart As Single
        Dim label As String
        Dim txLabel, tyLabel As Single
        Dim DrawPen As Pen
        Dim stringSize As SizeF
        Dim tb, t, b, l, r As Single
        Dim yLabelLength, yLabelOffset, xTitlePosition As Single
        Dim axisIndex As Integer
        Dim lineIndex As Integer
        Dim cursorIndex As Integer
        Dim stringFormatLeft As New StringFormat
        Dim stringFormatCenter As New StringFormat
        Dim labelLeft, labelTop As Single
        Dim dimLines1 As Integer
        Dim dimCursors1 As Integer
        Dim dimTics1 As Integer
        Dim ticIndex As Integer
        Dim dimAxis1 As Integer
        Dim point1() As Point
        Dim yOffset As Single
        Dim tStartIndex As Long
        Dim dataStepIndex As Long
        Dim triangleBrush As SolidBrush

        If Not setupFlag Then
            ' don't draw much to load or change images quicker while cursor is being moved or pan is on
            If Not (moveCursorFlag Or panFlag) Then frmMain.Cursor = Cursors.WaitCursor
            ' assign some things

            SuspendLayout() 'used to prevent over writting between Draw graph and OnPaint routine

            ' For landscape pages the drawing is turned 90 degrees and then shifted by the
            ' printable width, which PrintDocumentPrintPage stores in myPrinter.width, so the
            ' turned image falls back onto the page.
            If useThePrinterFlag Then
                If myPrinter.landscapeFlag Then
                    e.RotateTransform(90)
                    e.TranslateTransform(0, -myPrinter.width)
                End If
            End If

            dimAxis1 = UBound(figure.Axis)


            ' set up size of frames
            BackColor = figure.Axis(0).backColor
            ' Layout keeps 10% margins. For a 500 x 400 client with two axes, left is 50, width
            ' 400, labelTop 40, each height (400 - 5 - 40 - 80) / 2 = 137.5, and the tops are 40
            ' and 217.5.
            For axisIndex = 0 To dimAxis1
                labelLeft = ClientSize.Width * 0.1
                labelTop = ClientSize.Height * 0.1
                windowHstart = labelLeft
                windowVstart = ClientRectangle.Top + 2
                windowH = 15
                windowW = ClientSize.Width - labelLeft * 2
                figure.Axis(axisIndex).width = ClientSize.Width - labelLeft * 2
                figure.Axis(axisIndex).height = (ClientSize.Height - 5 - labelTop - labelTop * (dimAxis1 + 1)) / (dimAxis1 + 1)
                figure.Axis(axisIndex).top = labelTop + (figure.Axis(axisIndex).height + labelTop) * axisIndex
                figure.Axis(axisIndex).left = labelLeft
            Next

            ' setup size and tics positions of frames
            For axisIndex = 0 To UBound(figure.Axis)
                ' Tick counts now follow each frame's real size rather than the whole client area,
                ' as Init used.
                ComputeYAxisFormat(figure.Axis(axisIndex).yMin, figure.Axis(axisIndex).yMax, figure.Axis(axisIndex).yTicsNum, figure.Axis(axisIndex).yTicsFormat, figure.Axis(axisIndex).height)
                ComputeXAxisFormat(figure.Axis(axisIndex).xMin, figure.Axis(axisIndex).xMax, figure.Axis(axisIndex).xTicsNum, figure.Axis(axisIndex).xTicsFormat, figure.Axis(axisIndex).width)
            Next

            ' re-scale the data
            If Not moveCursorFlag Then Call ScalePlot()

            ' setup the cursors
            If figure.plotType = 2 Then
                ' no cursors
            Else
                ' The order matters: ScalePlot has just rebuilt every sample's screen x,
                ' setupCursors sets positions or flags, and scaleCursors then turns those into
                ' sample indexes using the fresh screen arrays.
                setupCursors()
                scaleCursors()
            End If

            ' draw stuff on every frame
            For axisIndex = 0 To UBound(figure.Axis)
                ' Frame edges in client coordinates, used for the frame, ticks, labels and cursor
                ' lines below.
                t = figure.Axis(axisIndex).top
                b = figure.Axis(axisIndex).top + figure.Axis(axisIndex).height
                l = figure.Axis(axisIndex).left
                r = figure.Axis(axisIndex).left + figure.Axis(axisIndex).width
                w = figure.Axis(axisIndex).width
                h = figure.Axis(axisIndex).height

                ' draw frames
                e.DrawRectangle(plotAxisPen, printerOffsetX + l, printerOffsetY + t, w, h)

                ' draw data
                For lineIndex = 0 To UBound(figure.Axis(axisIndex).lines)

                    ' make the lines
                    windowPen = New Pen(figure.Axis(axisIndex).lines(lineIndex).LineColor, 1)

                    ' if FFT is image then draw vector data (when makes one sure the graphs paint over each other the highest numbers go first)
                    If figure.plotType = 2 Then
                        ' plotType 2 always draws every segment of its window, even during a drag.
                        For dataStepIndex = figure.Axis(axisIndex).lines(lineIndex).xStartIndex To figure.Axis(axisIndex).lines(lineIndex).xEndIndex - 1
                            e.DrawLine(windowPen, printerOffsetX + figure.Axis(axisIndex).lines(lineIndex).xScreen(dataStepIndex), printerOffsetY + figure.Axis(axisIndex).lines(lineIndex).yScreen(dataStepIndex), printerOffsetX + figure.Axis(axisIndex).lines(lineIndex).xScreen(dataStepIndex + 1), printerOffsetY + figure.Axis(axisIndex).lines(lineIndex).yScreen(dataStepIndex + 1))    ' draw the graph as raster
                        Next
                    Else
                        ' step through data (could do this better based on pixel resolution
                        If moveCursorFlag Or panFlag Then
                            ' During a drag or pan the step keeps about 8 segments per pixel of
                            ' frame width: 100000 visible samples in a 400-pixel frame give 100000
                            ' \ 3200 = 31. Each segment still joins a sample to its next neighbor,
                            ' so only every 31st segment is drawn.
                            dataStepIndex = (figure.Axis(axisIndex).lines(lineIndex).xEndIndex - figure.Axis(axisIndex).lines(lineIndex).xStartIndex) \ CLng(w * 8)
                            If dataStepIndex < 1 Then dataStepIndex = 1
                        Else
                            dataStepIndex = 1
                        End If
                        For tStartIndex = figure.Axis(axisIndex).lines(lineIndex).xStartIndex To figure.Axis(axisIndex).lines(lineIndex).xEndIndex - 1 Step dataStepIndex
                            e.DrawLine(windowPen, printerOffsetX + figure.Axis(axisIndex).lines(lineIndex).xScreen(tStartIndex), printerOffsetY + figure.Axis(axisIndex).lines(lineIndex).yScreen(tStartIndex), printerOffsetX + figure.Axis(axisIndex).lines(lineIndex).xScreen(tStartIndex + 1), printerOffsetY + figure.Axis(axisIndex).lines(lineIndex).yScreen(tStartIndex + 1))    ' draw the graph as raster
                        Next
                    End If
                    windowPen.Dispose()
                Next
                ' Far/Center puts y labels right-aligned and centered on their tick, left of the
                ' frame; Center/Near centers x labels and the title just below their point.
                stringFormatLeft.Alignment = StringAlignment.Far
                stringFormatLeft.LineAlignment = StringAlignment.Center
                stringFormatCenter.Alignment = StringAlignment.Center
                stringFormatCenter.LineAlignment = StringAlignment.Near

                'label the grid lines and pick right tic labeling
                ' ---------------------------------------------------
                dimTics1 = figure.Axis(axisIndex).xTicsNum
                ' Draws xTicsNum + 1 ticks, each with short marks at the top and bottom of the
                ' frame, a label below, and a dotted grid line when frmMain.menuGridLines is
                ' checked.
                For ticIndex = 0 To dimTics1
                    e.DrawLine(plotAxisPen, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + t, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + t + figure.Axis(axisIndex).xTicsSize)
                    e.DrawLine(plotAxisPen, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + b, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + b - figure.Axis(axisIndex).xTicsSize)
                    e.DrawString(figure.Axis(axisIndex).xTicsLabel(ticIndex), Font, plotAxisBrush, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + b + figure.Axis(axisIndex).xTicsSize, stringFormatCenter)
                    If frmMain.menuGridLines.Checked Then e.DrawLine(plotGridPen, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + t, printerOffsetX + figure.Axis(axisIndex).xTicsPosition(ticIndex), printerOffsetY + b)
                Next

                ' put title centered below the frame
                yOffset = b + figure.Axis(axisIndex).xTicsSize * 2 + Font.Height
                ' The title is pulled up when needed so it stays inside the client area.
                If yOffset > ClientSize.Height - Font.Height Then yOffset = ClientSize.Height - Font.Height
                ' plotType 3 draws no title; its per-line labels are drawn further down instead.
                If figure.plotType = 3 Then
                Else
                    e.DrawString(figure.Axis(axisIndex).title, Font, plotAxisBrush, printerOffsetX + (r + l) / 2, printerOffsetY + yOffset, stringFormatCenter)
                End If

                ' put labels on the tic marks
                yLabelOffset = 0
                ' Y ticks run from the frame top down, with marks on both sides and labels to the
                ' left.
                dimTics1 = figure.Axis(axisIndex).yTicsNum
                For ticIndex = 0 To dimTics1
                    e.DrawLine(plotAxisPen, printerOffsetX + l, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex), printerOffsetX + l + figure.Axis(axisIndex).yTicsSize, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex))
                    e.DrawString(figure.Axis(axisIndex).yTicsLabel(ticIndex), Font, plotAxisBrush, printerOffsetX + l - figure.Axis(axisIndex).yTicsSize, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex), stringFormatLeft)
                    e.DrawLine(plotAxisPen, printerOffsetX + r, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex), printerOffsetX + r - figure.Axis(axisIndex).yTicsSize, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex))
                    stringSize = e.MeasureString(figure.Axis(axisIndex).yTicsLabel(ticIndex), Font)
                    If yLabelOffset < stringSize.Width Then yLabelOffset = stringSize.Width
                    If frmMain.menuGridLines.Checked Then e.DrawLine(plotGridPen, printerOffsetX + r, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex), printerOffsetX + l, printerOffsetY + figure.Axis(axisIndex).yTicsPosition(ticIndex))
                Next

                ' plotType 3 writes each line's yLabel along the top and its fileName along the
                ' bottom, each in the line's color, moving on by the measured text width plus 10
                ' pixels: a 60-pixel label at l puts the next one at l + 70.
                If figure.plotType = 3 Then
                    yLabelOffset = l
                    txLabel = l

                    ' labels at top
                    For lineIndex = 0 To UBound(figure.Axis(axisIndex).lines)
                        cursorBrush = New SolidBrush(figure.Axis(axisIndex).lines(lineIndex).LineColor)

                        ' y labels
                        e.DrawString(figure.Axis(axisIndex).lines(lineIndex).yLabel, Font, cursorBrush, printerOffsetX + yLabelOffset, printerOffsetY + t - Font.Height * 2)
                        stringSize = e.MeasureString(figure.Axis(axisIndex).lines(lineIndex).yLabel, Font)
                        yLabelOffset = yLabelOffset + stringSize.Width + 10

                        ' t labels
                        yOffset = ClientSize.Height - Font.Height
                        e.DrawString(figure.Axis(axisIndex).lines(lineIndex).fileName, Font, cursorBrush, printerOffsetX + txLabel, yOffset)
                        stringSize = e.MeasureString(figure.Axis(axisIndex).lines(lineIndex).fileName, Font)
                        txLabel = txLabel + stringSize.Width + 10
                        cursorBrush.Dispose()
                    Next
                Else
                    ' put label in the middle of the frame for yLabel
                    stringSize = e.MeasureString(figure.Axis(axisIndex).yLabel, Font)
                    ' Even-numbered axes move their y label one text height further left than odd
                    ' ones. With l = 50 and a text height of 14, even axes start near 2.7 and odd
                    ' ones near 16.7; a negative result is clamped to 0.
                    If axisIndex Mod 2 = 0 Then
                        yLabelLength = 1
                    Else
                        yLabelLength = 0
                    End If
                    xTitlePosition = printerOffsetX + l / 3 - stringSize.Height * yLabelLength
                    If xTitlePosition < 0 Then xTitlePosition = 0
                    yLabelOffset = printerOffsetY + (t + b) / 2
                    ' Translating to the label point and rotating -90 draws the text upward, and
                    ' the two steps are undone in reverse order so later drawing uses the normal
                    ' transform again.
                    e.TranslateTransform(xTitlePosition, yLabelOffset)
                    e.RotateTransform(-90)
                    e.DrawString(figure.Axis(axisIndex).yLabel, Font, plotAxisBrush, 0, 0, stringFormatCenter)
                    e.RotateTransform(90)
                    e.TranslateTransform(-xTitlePosition, -yLabelOffset)
                End If

                ' draw cursor line
                If figure.plotType <> 2 Then
                    dimCursors1 = UBound(figure.Axis(axisIndex).cursor)
                    For cursorIndex = 0 To dimCursors1
                        DrawPen = New Pen(figure.Axis(axisIndex).cursor(cursorIndex).lineColor, 1)
                        ' A cursor line is drawn only while its x lies within the frame.
                        If figure.Axis(axisIndex).cursor(cursorIndex).xScreen >= figure.Axis(axisIndex).left And figure.Axis(axisIndex).cursor(cursorIndex).xScreen <= figure.Axis(axisIndex).left + figure.Axis(axisIndex).width Then e.DrawLine(DrawPen, printerOffsetX + figure.Axis(axisIndex).cursor(cursorIndex).xScreen, printerOffsetY + t, printerOffsetX + figure.Axis(axisIndex).cursor(cursorIndex).xScreen, printerOffsetY + b)
                        DrawPen.Dispose()
                    Next

                    ' draw cursor triangle
                    If activeCursorFlag Then cursorIndex = 0 Else cursorIndex = 1
                    ' A filled triangle above the frame marks the active cursor: its tip is on the
                    ' frame top and its 6-pixel base sits 6 pixels above it.
                    triangleBrush = New SolidBrush(figure.Axis(axisIndex).cursor(cursorIndex).lineColor)
                    Dim cursor1 As Point = New Point(CInt(printerOffsetX + figure.Axis(axisIndex).cursor(cursorIndex).xScreen), CInt(printerOffsetY + t))
                    Dim cursor2 As Point = New Point(CInt(printerOffsetX + figure.Axis(axisIndex).cursor(cursorIndex).xScreen - 3), CInt(printerOffsetY + t - 6))
                    Dim cursor3 As Point = New Point(CInt(printerOffsetX + figure.Axis(axisIndex).cursor(cursorIndex).xScreen + 3), CInt(printerOffsetY + t - 6))
                    point1 = New Point(2) {cursor1, cursor2, cursor3}
                    If figure.Axis(axisIndex).cursor(cursorIndex).xScreen >= figure.Axis(axisIndex).left And figure.Axis(axisIndex).cursor(cursorIndex).xScreen <= figure.Axis(axisIndex).left + figure.Axis(axisIndex).width Then e.FillPolygon(triangleBrush, point1)
                    triangleBrush.Dispose()

                    ' print position below A or B of the CH depressed
                    stringSize = e.MeasureString("X", Font)
                    ' Readout rows are one text height plus 2 pixels apart; tb counts rows and
                    ' moves in half steps between groups.
                    tyLabel = stringSize.Height + 2
                    tb = 0
                    c = figure.Axis(axisIndex).cursor(1).xData(figure.Axis(axisIndex).cursor(1).indexOfLineUsed) - figure.Axis(axisIndex).cursor(0).xData(figure.Axis(axisIndex).cursor(0).indexOfLineUsed)
                    label = " (dt)  " & Format(c, figure.Axis(axisIndex).lines(0).xFormat)
                    e.DrawString(label, Font, plotAxisBrush, printerOffsetX + figure.Axis(axisIndex).left + figure.Axis(axisIndex).width + 15, printerOffsetY + figure.Axis(axisIndex).top + tyLabel * tb)
                    tb = tb + 1.5
                    dimCursors1 = UBound(figure.Axis(axisIndex).cursor)
                    ' For each cursor the readout shows a T row with its x when that sample is
                    ' valid, then one row per line with that line's y value, or "--" when the
                    ' cursor index falls outside the line.
                    For cursorIndex = 0 To dimCursors1
                        cursorBrush = New SolidBrush(figure.Axis(axisIndex).cursor(cursorIndex).lineColor)

                        ' print time first
                        lineIndex = figure.Axis(axisIndex).cursor(cursorIndex).indexOfLineUsed
                        If figure.Axis(axisIndex).cursor(cursorIndex).validData(lineIndex) Then
                            label = " (T)  " & Format(figure.Axis(axisIndex).cursor(cursorIndex).xData(lineIndex), figure.Axis(axisIndex).lines(0).xFormat)
                            e.DrawString(label, Font, cursorBrush, printerOffsetX + figure.Axis(axisIndex).left + figure.Axis(axisIndex).width + 15, printerOffsetY + figure.Axis(axisIndex).top + tyLabel * tb)
                            tb = tb + 1
                        End If
                        dimLines1 = UBound(figure.Axis(axisIndex).lines)
                        For lineIndex = 0 To dimLines1
                            ' The brush is rebuilt for each line so each value appears in its
                            ' line's color; the last one is disposed after this loop.
                            cursorBrush.Dispose()
                            cursorBrush = New SolidBrush(figure.Axis(axisIndex).lines(lineIndex).LineColor)
                            If figure.Axis(axisIndex).cursor(cursorIndex).validData(lineIndex) Then
                                label = " (L" & lineIndex + 1 & ")  " & Format(figure.Axis(axisIndex).cursor(cursorIndex).yData(lineIndex), figure.Axis(axisIndex).lines(lineIndex).yFormat)
                                e.DrawString(label, Font, cursorBrush, printerOffsetX + figure.Axis(axisIndex).left + figure.Axis(axisIndex).width + 15, printerOffsetY + figure.Axis(axisIndex).top + tyLabel * tb)
                                tb = tb + 1
                            Else
                                label = " (Y" & lineIndex + 1 & ")" & " --"
                                e.DrawString(label, Font, cursorBrush, printerOffsetX + figure.Axis(axisIndex).left + figure.Axis(axisIndex).width + 15, printerOffsetY + figure.Axis(axisIndex).top + tyLabel * tb)
                                tb = tb + 1
                            End If
                        Next
                        cursorBrush.Dispose()
                        tb = tb + 0.5
                    Next
                End If
            Next

            ' draw the little time window
            If figure.plotType <> 2 Then
                Dim p1 As Single

                ' compute left and rights and verticle heights 
                Dim theBrush As New Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.Percent50, positionBoxColorA, positionBoxColorB)
                ' The strip spans the same width as the frames and is 15 pixels tall, using the
                ' values left from the layout loop.
                e.FillRectangle(theBrush, printerOffsetX + windowHstart, printerOffsetY + windowVstart, windowW, windowH)
                theBrush.Dispose()

                ' draw the time window rectangle (or filled rectangle)
                axisIndex = 0 ' plot A
                ' Maps axis 0's visible x range onto the strip as (x - xMinAll) / (xMaxAll -
                ' xMinAll) * windowW + windowHstart. With a full range of 0..10, a view of 2..5,
                ' windowW 400 and a start of 50, the bar runs from 130 to 250, with tyLabel reused
                ' as its right edge.
                p1 = (figure.Axis(axisIndex).xMin - xMinAll) / (xMaxAll - xMinAll) * windowW + windowHstart
                tyLabel = (figure.Axis(axisIndex).xMax - xMinAll) / (xMaxAll - xMinAll) * windowW + windowHstart
                ' The bar is inset 6 pixels from the strip's top and bottom, so it is 3 pixels
                ' tall.
                e.FillRectangle(plotAxisBrush, printerOffsetX + p1, printerOffsetY + windowVstart + 6, tyLabel - p1, windowH - 12)

                ' draw cursor lines
                lineIndex = figure.Axis(axisIndex).cursor(0).indexOfLineUsed
                ' The same mapping places each cursor's x value on the strip as a line in that
                ' cursor's color.
                p1 = (figure.Axis(axisIndex).cursor(0).xData(lineIndex) - xMinAll) / (xMaxAll - xMinAll) * windowW + windowHstart
                windowPen = New Pen(figure.Axis(axisIndex).cursor(0).lineColor, 1)
                e.DrawLine(windowPen, printerOffsetX + p1, printerOffsetY + windowVstart, printerOffsetX + p1, printerOffsetY + windowH)
                windowPen.Dispose()
                lineIndex = figure.Axis(axisIndex).cursor(1).indexOfLineUsed
                p1 = (figure.Axis(axisIndex).cursor(1).xData(lineIndex) - xMinAll) / (xMaxAll - xMinAll) * windowW + windowHstart
                windowPen = New Pen(figure.Axis(axisIndex).cursor(1).lineColor, 1)
                e.DrawLine(windowPen, printerOffsetX + p1, printerOffsetY + windowVstart, printerOffsetX + p1, printerOffsetY + windowH)
                windowPen.Dispose()
            End If

            ResumeLayout()
            frmMain.Cursor = Cursors.Default
        End If
        ' The two string formats are disposed even when nothing was drawn, because they are
        ' created on entry in every case.
        stringFormatLeft.Dispose()
        stringFormatCenter.Dispose()
    End Sub

    ''' <summary>
    ''' Turns every sample, not only the visible window, into screen coordinates: x = left + (x -
    ''' xMin) * width / (xMax - xMin), with y turned upside down so larger values sit higher.
    ''' Samples outside the window land outside the frame, which findIndex in pan and zoom out
    ''' needs. With left 50, width 400 and an x range of 0..10, x = 2.5 maps to 150.
    ''' </summary>
    Private Sub ScalePlot()
        Dim xPixels As Single
        Dim yPixels As Single
        Dim axisIndex As Integer
        Dim lineIndex As Integer
        Dim dimLines1 As Integer
        Dim dimLinesData1 As Long
        Dim dimStep As Long
        Dim ticIndex As Integer
        Dim xData, x, xMin, xMax, yData, y, yMin, ymax As Single
        Dim dim1 As Integer

        ' convert data to screen locations for lines and hardware window (hw) locations for hw lines
        '------------------------------------------------------------------------------
        dim1 = UBound(figure.Axis)
        For axisIndex = 0 To dim1
            dimLines1 = UBound(figure.Axis(axisIndex).lines)
            xMin = figure.Axis(axisIndex).xMin
            xMax = figure.Axis(axisIndex).xMax
            yMin = figure.Axis(axisIndex).yMin
            ymax = figure.Axis(axisIndex).yMax
            ' Pixels per tick interval; with zero intervals the whole frame width or height is
            ' used.
            If figure.Axis(axisIndex).xTicsNum = 0 Then xPixels = figure.Axis(axisIndex).width Else xPixels = figure.Axis(axisIndex).width / figure.Axis(axisIndex).xTicsNum
            If figure.Axis(axisIndex).yTicsNum = 0 Then yPixels = figure.Axis(axisIndex).height Else yPixels = figure.Axis(axisIndex).height / figure.Axis(axisIndex).yTicsNum

            ' scale the signal
            For lineIndex = 0 To dimLines1
                ' The sample count comes from xScreen, so xData and yData must be at least as
                ' long.
                dimLinesData1 = UBound(figure.Axis(axisIndex).lines(lineIndex).xScreen)

                For dimStep = 0 To dimLinesData1
                    xData = figure.Axis(axisIndex).lines(lineIndex).xData(dimStep)
                    yData = figure.Axis(axisIndex).lines(lineIndex).yData(dimStep)
                    figure.Axis(axisIndex).lines(lineIndex).xScreen(dimStep) = figure.Axis(axisIndex).left + (xData - xMin) * figure.Axis(axisIndex).width / (xMax - xMin)
                    figure.Axis(axisIndex).lines(lineIndex).yScreen(dimStep) = figure.Axis(axisIndex).top + figure.Axis(axisIndex).height - figure.Axis(axisIndex).height * (yData - yMin) / (ymax - yMin)
                Next

                ' computer the grid points (move tics points
                '------------------------------------------------------------------------------
                For ticIndex = 0 To figure.Axis(axisIndex).xTicsNum
                    ' Ticks are evenly spaced in pixels and each label is the value at that pixel:
                    ' 5 intervals on a 400-wide frame over 0..10 give ticks every 80 pixels
                    ' labelled 0, 2, 4, 6, 8, 10.
                    figure.Axis(axisIndex).xTicsPosition(ticIndex) = figure.Axis(axisIndex).left + ticIndex * xPixels
                    x = xMin + (xMax - xMin) * ticIndex * xPixels / figure.Axis(axisIndex).width
                    figure.Axis(axisIndex).xTicsLabel(ticIndex) = Format(x, figure.Axis(axisIndex).xTicsFormat)
                Next
                figure.Axis(axisIndex).xTicsSize = 5

                For ticIndex = 0 To figure.Axis(axisIndex).yTicsNum
                    figure.Axis(axisIndex).yTicsPosition(ticIndex) = figure.Axis(axisIndex).top + ticIndex * yPixels
                    ' Y ticks count from the top, so tick 0 is labelled yMax and the last one
                    ' yMin.
                    y = ymax + (yMin - ymax) * ticIndex * yPixels / figure.Axis(axisIndex).height
                    figure.Axis(axisIndex).yTicsLabel(ticIndex) = Format(y, figure.Axis(axisIndex).yTicsFormat)
                Next
                figure.Axis(axisIndex).yTicsSize = 5
            Next
        Next

        If figure.plotType = 2 Then Exit Sub

    End Sub

    ''' <summary>
    ''' Snaps cursors to real samples and refreshes their readouts. Cursors whose screen position
    ''' changed get new per-line indexes first; then every cursor flagged for scaling reads x and y
    ''' from its samples and moves onto the x of the nearest line's sample.
    ''' </summary>
    Private Sub scaleCursors()
        Dim cursorIndex As Long
        Dim xData() As Single
        Dim minVal As Single
        Dim minValIndex As Integer
        Dim axisIndex As Integer
        Dim dimLines1 As Integer
        Dim lineIndex As Integer
        Dim dimAxis1 As Integer
        Dim dimCursors1 As Integer
        Dim xValue As Single
        Dim yValue As Single
        Dim dimData1 As Integer


        ' if cursor is being moved just jam its location into the "right place"
        If moveCursorFlag Then
            dimAxis1 = UBound(figure.Axis)
            For axisIndex = 0 To dimAxis1
                dimCursors1 = UBound(figure.Axis(axisIndex).cursor)
                For cursorIndex = 0 To dimCursors1
                    ' don't let them go off screen
                    If figure.Axis(axisIndex).cursor(cursorIndex).xScreen < figure.Axis(axisIndex).left Then figure.Axis(axisIndex).cursor(cursorIndex).xScreen = figure.Axis(axisIndex).left
                    If figure.Axis(axisIndex).cursor(cursorIndex).xScreen > figure.Axis(axisIndex).left + figure.Axis(axisIndex).width Then figure.Axis(axisIndex).cursor(cursorIndex).xScreen = figure.Axis(axisIndex).left + figure.Axis(axisIndex).width
                Next
            Next
            Exit Sub
        End If

        'find screen cursors location
        '------------------------------------------------------------------------------
        dimAxis1 = UBound(figure.Axis)
        For axisIndex = 0 To dimAxis1
            dimLines1 = UBound(figure.Axis(axisIndex).lines)
            ' Holds the findIndex distance for each line, used below to pick the line whose sample
            ' is closest to the cursor.
            ReDim xData(dimLines1)
            dimCursors1 = UBound(figure.Axis(axisIndex).cursor)
            For cursorIndex = 0 To dimCursors1

                ' if cursor already set then nothing needs to scale flag
                If Not figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag Then
                    ' find indexes with respect to the X screen location (no scale needed)
                    If figure.Axis(axisIndex).cursor(cursorIndex).needToUpdateCursorIndexFlag Then
                        ' Each line's index is found from the cursor's screen x, and
                        ' needToScaleFlag is then set so the next block handles the cursor in this
                        ' same pass.
                        figure.Axis(axisIndex).cursor(cursorIndex).needToUpdateCursorIndexFlag = False
                        For lineIndex = 0 To dimLines1
                            figure.Axis(axisIndex).cursor(cursorIndex).index(lineIndex) = findIndex(figure.Axis(axisIndex).cursor(cursorIndex).xScreen, figure.Axis(axisIndex).lines(lineIndex).xScreen, xData(lineIndex))
                        Next
                        figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag = True
                    End If
                End If

                ' if cursor being scaled
                If figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag Then
                    figure.Axis(axisIndex).cursor(cursorIndex).needToScaleFlag = False

                    ' find all cursors y values for each line
                    '------------------------------------------------
                    For lineIndex = 0 To dimLines1
                        ' findIndex returns one past either end when the cursor lies beyond a
                        ' line's samples; such lines are marked invalid and keep their previous
                        ' cursor x and y.
                        If figure.Axis(axisIndex).cursor(cursorIndex).index(lineIndex) > UBound(figure.Axis(axisIndex).lines(lineIndex).xData) Or figure.Axis(axisIndex).cursor(cursorIndex).index(lineIndex) < LBound(figure.Axis(axisIndex).lines(lineIndex).xData) Then
                            figure.Axis(axisIndex).cursor(cursorIndex).validData(lineIndex) = False
                        Else
                            figure.Axis(axisIndex).cursor(cursorIndex).validData(lineIndex) = True
                            xValue = figure.Axis(axisIndex).lines(lineIndex).xData(figure.Axis(axisIndex).cursor(cursorIndex).index(lineIndex))
                            figure.Axis(axisIndex).cursor(cursorIndex).xData(lineIndex) = xValue
                            yValue = figure.Axis(axisIndex).lines(lineIndex).yData(figure.Axis(axisIndex).cursor(cursorIndex).index(lineIndex))
                            figure.Axis(axisIndex).cursor(cursorIndex).yData(lineIndex) = yValue
                        End If
                    Next

                    ' let cursor x data line be the first of the cursors active lines
                    minValIndex = 0
                    minVal = xData(0)
                    dimData1 = UBound(figure.Axis(axisIndex).cursor(cursorIndex).xData)
                    For lineIndex = 1 To dimData1
                        If xData(lineIndex) < minVal Then
                            minVal = xData(lineIndex)
                            minValIndex = lineIndex
                        End If
                    Next
                    figure.Axis(axisIndex).cursor(cursorIndex).indexOfLineUsed = minValIndex
                    ' Puts the cursor exactly on the chosen sample: x = 2.5 on a 0..10 axis with
                    ' left 50 and width 400 gives 150.
                    figure.Axis(axisIndex).cursor(cursorIndex).xScreen = figure.Axis(axisIndex).left + (figure.Axis(axisIndex).cursor(cursorIndex).xData(minValIndex) - figure.Axis(axisIndex).xMin) * figure.Axis(axisIndex).width / (figure.Axis(axisIndex).xMax - figure.Axis(axisIndex).xMin)

                End If
            Next
        Next


    End Sub

    ''' <summary>
    ''' Keeps the last interval whose ends enclose x, which relies on xArray not decreasing, then
    ''' returns whichever end is closer. For [100, 110, 120] and x = 117 the interval is 1, the
    ''' distances are 7 and 3, so 2 is returned with dx = 3. Beyond the last element (x = 130) the
    ''' result is UBound + 1, and before the first (x = 95) it is LBound - 1.
    ''' </summary>
    Private Function findIndex(ByVal x As Single, ByVal xArray() As Single, ByRef dx As Single) As Long
        'find index nearest X point
        '------------------------------------------------------------------------------
        Dim xLeft As Single
        Dim xRight As Single
        Dim index As Long

        findIndex = -1
        For index = 0 To UBound(xArray) - 1
            If xArray(index) <= x And xArray(index + 1) >= x Then findIndex = index
        Next
        If findIndex > -1 Then
            xLeft = Math.Abs(xArray(findIndex) - x)
            xRight = Math.Abs(xArray(findIndex + 1) - x)
            dx = xLeft
            If xRight < xLeft Then
                findIndex = findIndex + 1
                dx = xRight
            End If
        Else
            If x > xArray(UBound(xArray)) Then
                findIndex = UBound(xArray) + 1
            Else
                findIndex = LBound(xArray) - 1
            End If
            ' An off-range lookup reports the whole span as its distance, so such a line loses the
            ' nearest-line choice in scaleCursors against any line that encloses the cursor.
            dx = Math.Abs(xArray(0) - xArray(UBound(xArray)))
        End If
        Return findIndex
    End Function

    ''' <summary>
    ''' Resizing keeps each cursor on its data x by putting it back from the stored value. Left and
    ''' width are only updated in DrawGraph, so DO_NOT_MOVE also makes the repaint place the cursors
    ''' again from their indexes after the new layout.
    ''' </summary>
    Private Sub frmPlot_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        'Repaint and invaidate when resized
        '------------------------------------------------------------------------------
        Dim dim1 As Integer
        Dim dim2 As Integer
        Dim i As Integer
        Dim j As Integer
        Dim axisIndex As Integer


        If setupFlag = False Then
            SaveFormPosition()
            If figure.plotType <> 2 Then
                dim1 = UBound(figure.Axis)
                For i = 0 To dim1
                    axisIndex = i
                    dim2 = UBound(figure.Axis(axisIndex).cursor)
                    For j = 0 To dim2
                        figure.Axis(axisIndex).cursor(j).xScreen = figure.Axis(axisIndex).left + (figure.Axis(axisIndex).cursor(j).xData(figure.Axis(axisIndex).cursor(j).indexOfLineUsed) - figure.Axis(axisIndex).xMin) * figure.Axis(axisIndex).width / (figure.Axis(axisIndex).xMax - figure.Axis(axisIndex).xMin)
                    Next
                Next
                cursorSetupFlag = CURSOR_SETUP_DO_NOT_MOVE
            End If
            Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved bounds only for a Normal window and then applies the saved state.
    ''' SetupFrame runs with setupFlag True so no paint sees partial data, and the shortcut strings
    ''' only label the menu items, since the keys themselves are handled in ProcessCmdKey.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState
        Visible = True
        setupFlag = True
        SetupFrame()
        setupFlag = False
        menuZoomIn.ShortcutKeyDisplayString = " + "
        menuZoomOut.ShortcutKeyDisplayString = " - "
        menuSwapCursors.ShortcutKeyDisplayString = "Tab"
        menuZoomOutPrevious.ShortcutKeyDisplayString = "P"
        menuReset.ShortcutKeyDisplayString = "R"
    End Sub

    ''' <summary>
    ''' Swapping only changes which cursor the keys move and the triangle marks; no cursor position
    ''' changes.
    ''' </summary>
    Private Sub menuSwapCursors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSwapCursors.Click
        activeCursorFlag = Not activeCursorFlag
        Refresh()
    End Sub

    ''' <summary>
    ''' Masking with &amp;HFFFF drops the modifier bits, so Shift+Left acts like Left. Left and
    ''' Right step the active cursor one sample along its indexOfLineUsed line on every axis, Tab
    ''' swaps cursors and snaps the new one with a step of zero, and the zoom keys call zoom. The
    ''' key is always passed on to the base handler as well.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim index As Long
        Dim i As Integer
        Dim cur As Integer
        Dim bad As Boolean
        Dim key As Long
        Dim c, inc As Integer
        Dim x, xNewScreen As Single
        Dim dim1 As Integer

        ' handles cursors move
        '------------------------------------------------------------------------------
        If figure.plotType <> 2 Then
            key = keyData And &HFFFF
            bad = False
            Select Case key
                Case System.Windows.Forms.Keys.Left
                    bad = True
                    inc = -1
                    c = 0
                Case System.Windows.Forms.Keys.Right
                    bad = True
                    inc = 1
                    c = 0
                Case System.Windows.Forms.Keys.Add, System.Windows.Forms.Keys.Oemplus
                    Call zoom(ZOOM_IN)
                Case System.Windows.Forms.Keys.Subtract, System.Windows.Forms.Keys.OemMinus
                    Call zoom(ZOOM_OUT)
                Case System.Windows.Forms.Keys.R
                    Call zoom(ZOOM_RESET)
                Case System.Windows.Forms.Keys.P
                    Call zoom(ZOOM_PREVIOUS)
                Case System.Windows.Forms.Keys.Tab
                    bad = True
                    activeCursorFlag = Not activeCursorFlag
                    inc = 0
            End Select

            If bad Then
                If activeCursorFlag Then cur = 0 Else cur = 1
                dim1 = UBound(figure.Axis)
                For i = 0 To dim1 ' step through each axis
                    ' move cursor (by indexes)
                    index = figure.Axis(i).cursor(cur).index(figure.Axis(i).cursor(cur).indexOfLineUsed) + inc
                    ' The new index is clamped to the line's array, so stepping past either end
                    ' stays on the end sample.
                    If index < LBound(figure.Axis(i).lines(figure.Axis(i).cursor(cur).indexOfLineUsed).xData) Then index = LBound(figure.Axis(i).lines(figure.Axis(i).cursor(cur).indexOfLineUsed).xData)
                    If index > UBound(figure.Axis(i).lines(figure.Axis(i).cursor(cur).indexOfLineUsed).xData) Then index = UBound(figure.Axis(i).lines(figure.Axis(i).cursor(cur).indexOfLineUsed).xData)
                    x = figure.Axis(i).lines(figure.Axis(i).cursor(cur).indexOfLineUsed).xData(index)
                    ' The sample's x is turned into a screen position, and the flag makes
                    ' scaleCursors find matching indexes on the other lines at the next paint.
                    xNewScreen = figure.Axis(i).left + (x - figure.Axis(i).xMin) * figure.Axis(i).width / (figure.Axis(i).xMax - figure.Axis(i).xMin)
                    figure.Axis(i).cursor(cur).xScreen = xNewScreen
                    figure.Axis(i).cursor(cur).needToUpdateCursorIndexFlag = True
                Next
                Refresh()
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub menuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn.Click
        Zoom(ZOOM_IN)
    End Sub

    Private Sub menuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut.Click
        Zoom(ZOOM_OUT)
    End Sub

    Private Sub menuReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuReset.Click
        Zoom(ZOOM_RESET)
    End Sub

    Private Sub menuZoomOutPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOutPrevious.Click
        Zoom(ZOOM_PREVIOUS)
    End Sub

    ''' <summary>
    ''' Uses the first axis with a non-zero panDistance and stops, since MouseMove gives every axis
    ''' the same value. The screen window moves opposite to the drag: with left 50, width 400 and a
    ''' drag of +10, it becomes 40..440, showing earlier data. At the matching end of the full
    ''' extent the window stays where it is.
    ''' </summary>
    Private Sub pan()
        Dim panDistance As Single
        Dim xMinNew As Single
        Dim xMaxNew As Single
        Dim dim1 As Integer
        Dim i As Integer

        ' move all the axis
        dim1 = UBound(figure.Axis)
        For i = 0 To dim1
            If figure.Axis(i).panDistance <> 0 Then
                panDistance = figure.Axis(i).panDistance / figure.Axis(i).width * (figure.Axis(i).xMax - figure.Axis(i).xMin)
                xMinNew = figure.Axis(i).left - figure.Axis(i).panDistance ' screen location
                xMaxNew = figure.Axis(i).left + figure.Axis(i).width - figure.Axis(i).panDistance ' screen location
                If figure.Axis(i).panDistance < 0 Then
                    If figure.Axis(i).xMax >= xMaxAll Then
                        xMaxNew = figure.Axis(i).left + figure.Axis(i).width
                        xMinNew = figure.Axis(i).left
                    End If
                Else
                    If figure.Axis(i).xMin <= xMinAll Then
                        xMaxNew = figure.Axis(i).left + figure.Axis(i).width
                        xMinNew = figure.Axis(i).left
                    End If
                End If
                reDrawWithNewMaxMin(xMinNew, xMaxNew, CURSOR_SETUP_DO_NOT_MOVE)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Turns the screen edges into start and end indexes through each line's current xScreen, so
    ''' ScalePlot must already have run with the present ranges; out-of-range results are then
    ''' clamped and the ranges rebuilt.
    ''' </summary>
    Private Sub reDrawWithNewMaxMin(ByVal xMinNew As Single, ByVal xMaxNew As Single, ByVal cursorFlag As Byte)
        Dim i As Integer, j As Integer, iFound As Single

        ' find new start index based on max and min screen locations
        For i = 0 To UBound(figure.Axis)
            For j = 0 To UBound(figure.Axis(i).lines)
                figure.Axis(i).lines(j).xStartIndex = findIndex(xMinNew, figure.Axis(i).lines(j).xScreen, iFound)
                figure.Axis(i).lines(j).xEndIndex = findIndex(xMaxNew, figure.Axis(i).lines(j).xScreen, iFound)
            Next
        Next
        checkStartEndIndex()
        cursorSetupFlag = cursorFlag
        Init()
        Refresh()
    End Sub
    ''' <summary>
    ''' The two cursors' screen positions, in order, set the new window. The loop leaves the last
    ''' axis's values, and those are applied to every axis.
    ''' </summary>
    Private Sub zoomIn()
        Dim i As Integer
        Dim xMin As Single
        Dim xMax As Single

        ' smallest and biggest mouse locations
        For i = 0 To UBound(figure.Axis)
            If figure.Axis(i).cursor(0).xScreen < figure.Axis(i).cursor(1).xScreen Then
                xMin = figure.Axis(i).cursor(0).xScreen
                xMax = figure.Axis(i).cursor(1).xScreen
            Else
                xMin = figure.Axis(i).cursor(1).xScreen
                xMax = figure.Axis(i).cursor(0).xScreen
            End If
        Next
        'redraw with new scale
        reDrawWithNewMaxMin(xMin, xMax, CURSOR_SETUP_RESCALE)

    End Sub
    ''' <summary>
    ''' Changes the visible window of every line. Zoom in pushes the current window onto each line's
    ''' history, whose oldest entry drops off, and caps zoomPreviousIndex at the history's upper
    ''' bound. Zoom out widens by a fixed fraction of the frame, previous pops the history, and
    ''' reset shows all samples.
    ''' </summary>
    Private Sub zoom(ByVal direction As Byte)
        Dim index As Integer ' short int
        Dim xMin As Single
        Dim xMax As Single
        Dim cur As Long
        Dim axisIndex As Integer
        Dim lineIndex As Integer
        Dim lineIndex1 As Integer
        Dim index1 As Integer
        Dim stopFlag As Boolean = False
        Dim index2 As Integer
        Dim axisIndex1 As Integer
        Dim lineIndex2 As Integer
        Dim axisIndex2 As Integer
        Dim dimAxis3 As Integer
        Dim axisIndex4 As Integer
        Dim fraction As Single
        Dim iFound As Single


        Select Case direction
            Case ZOOM_IN
                For axisIndex = 0 To UBound(figure.Axis)
                    For lineIndex = 0 To UBound(figure.Axis(axisIndex).lines)
                        index2 = UBound(figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious)
                        For index = index2 To 1 Step -1
                            figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious(index) = figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious(index - 1)
                            figure.Axis(axisIndex).lines(lineIndex).xEndIndexPrevious(index) = figure.Axis(axisIndex).lines(lineIndex).xEndIndexPrevious(index - 1)
                        Next
                        figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious(0) = figure.Axis(axisIndex).lines(lineIndex).xStartIndex
                        figure.Axis(axisIndex).lines(lineIndex).xEndIndexPrevious(0) = figure.Axis(axisIndex).lines(lineIndex).xEndIndex
                        If figure.Axis(axisIndex).lines(lineIndex).zoomPreviousIndex < index2 Then
                            figure.Axis(axisIndex).lines(lineIndex).zoomPreviousIndex = figure.Axis(axisIndex).lines(lineIndex).zoomPreviousIndex + 1
                        End If
                    Next
                Next
                zoomIn()
            ' Zooms each line to the samples under its two cursors; stopFlag stays True when every
            ' line has both cursors on the same sample, and the cursors are then left in place.
            Case 99
                stopFlag = True ' don't allow a spread of the samples to to be any smaller than the previous smallest
                For axisIndex = 0 To UBound(figure.Axis)
                    For lineIndex = 0 To UBound(figure.Axis(axisIndex).lines)

                        '  first rotate pervious index
                        index2 = UBound(figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious)
                        For index = index2 To 1 Step -1
                            figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious(index) = figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious(index - 1)
                            figure.Axis(axisIndex).lines(lineIndex).xEndIndexPrevious(index) = figure.Axis(axisIndex).lines(lineIndex).xEndIndexPrevious(index - 1)
                        Next
                        figure.Axis(axisIndex).lines(lineIndex).xStartIndexPrevious(0) = figure.Axis(axisIndex).lines(lineIndex).xStartIndex
                        figure.Axis(axisIndex).lines(lineIndex).xEndIndexPrevious(0) = figure.Axis(axisIndex).lines(lineIndex).xEndIndex
                        If figure.Axis(axisIndex).lines(lineIndex).zoomPreviousIndex < index2 Then
                            figure.Axis(axisIndex).lines(lineIndex).zoomPreviousIndex = figure.Axis(axisIndex).lines(lineIndex).zoomPreviousIndex + 1
                        End If

                        ' if set zoomed all data
                        cur = figure.Axis(axisIndex).cursor(0).index(lineIndex)
                        index = figure.Axis(axisIndex).cursor(1).index(lineIndex)
                        If Math.Abs(cur - index) > 0 Then

                            ' set up the new min and max index values
                            If cur < index Then
                                figure.Axis(axisIndex).lines(lineIndex).xStartIndex = cur
                                figure.Axis(axisIndex).lines(lineIndex).xEndIndex = index
                                checkStartEndIndex()
                                stopFlag = False
                            Else
                                figure.Axis(axisIndex).lines(lineIndex).xStartIndex = index
                                figure.Axis(axisIndex).lines(lineIndex).xEndIndex = cur
                                checkStartEndIndex()
                                stopFlag = False
                            End If
                        End If
                    Next
                Next
                If stopFlag Then
                    cursorSetupFlag = CURSOR_SETUP_DO_NOT_MOVE
                Else
                    cursorSetupFlag = CURSOR_SETUP_RESCALE
                End If

                Init()
                Refresh()
            ' Widens the window by width / 7.5 pixels on each side, about 53 pixels for a
            ' 400-pixel frame, so the new span is roughly 1.27 times the old. Samples outside the
            ' frame already have screen x values from ScalePlot, which lets findIndex find them.
            Case ZOOM_OUT
                For axisIndex1 = 0 To UBound(figure.Axis)
                    fraction = figure.Axis(axisIndex1).width / 7.5
                    xMin = figure.Axis(axisIndex1).left - fraction
                    xMax = figure.Axis(axisIndex1).left + figure.Axis(axisIndex1).width + fraction
                    For lineIndex1 = 0 To UBound(figure.Axis(axisIndex1).lines)
                        index = findIndex(xMin, figure.Axis(axisIndex1).lines(lineIndex1).xScreen, iFound)
                        If index < LBound(figure.Axis(axisIndex1).lines(lineIndex1).xData) Then index = LBound(figure.Axis(axisIndex1).lines(lineIndex1).xData)
                        If index > UBound(figure.Axis(axisIndex1).lines(lineIndex1).xData) Then index = UBound(figure.Axis(axisIndex1).lines(lineIndex1).xData)
                        figure.Axis(axisIndex1).lines(lineIndex1).xStartIndex = index
                        index = findIndex(xMax, figure.Axis(axisIndex1).lines(lineIndex1).xScreen, iFound)
                        If index < LBound(figure.Axis(axisIndex1).lines(lineIndex1).xData) Then index = LBound(figure.Axis(axisIndex1).lines(lineIndex1).xData)
                        If index > UBound(figure.Axis(axisIndex1).lines(lineIndex1).xData) Then index = UBound(figure.Axis(axisIndex1).lines(lineIndex1).xData)
                        figure.Axis(axisIndex1).lines(lineIndex1).xEndIndex = index
                        checkStartEndIndex()
                    Next
                Next
                cursorSetupFlag = CURSOR_SETUP_DO_NOT_MOVE

                Init()
                Refresh()
            ' Pops one level of history per line, moving the remaining entries up. With an empty
            ' history the window falls back to indexes 0 through the last sample.
            Case ZOOM_PREVIOUS
                For axisIndex2 = 0 To UBound(figure.Axis)
                    For lineIndex2 = 0 To UBound(figure.Axis(axisIndex2).lines)
                        If figure.Axis(axisIndex2).lines(lineIndex2).zoomPreviousIndex = 0 Then
                            figure.Axis(axisIndex2).lines(lineIndex2).xStartIndex = 0
                            figure.Axis(axisIndex2).lines(lineIndex2).xEndIndex = UBound(figure.Axis(axisIndex2).lines(lineIndex2).xData)
                        Else

                            ' setup pervious
                            figure.Axis(axisIndex2).lines(lineIndex2).xStartIndex = figure.Axis(axisIndex2).lines(lineIndex2).xStartIndexPrevious(0)
                            figure.Axis(axisIndex2).lines(lineIndex2).xEndIndex = figure.Axis(axisIndex2).lines(lineIndex2).xEndIndexPrevious(0)
                            figure.Axis(axisIndex2).lines(lineIndex2).zoomPreviousIndex = figure.Axis(axisIndex2).lines(lineIndex2).zoomPreviousIndex - 1
                            index1 = UBound(figure.Axis(axisIndex2).lines(lineIndex2).xStartIndexPrevious)
                            ' rotate pervious index
                            For index = 0 To index1 - 1
                                figure.Axis(axisIndex2).lines(lineIndex2).xStartIndexPrevious(index) = figure.Axis(axisIndex2).lines(lineIndex2).xStartIndexPrevious(index + 1)
                                figure.Axis(axisIndex2).lines(lineIndex2).xEndIndexPrevious(index) = figure.Axis(axisIndex2).lines(lineIndex2).xEndIndexPrevious(index + 1)
                            Next
                        End If
                    Next
                Next
                cursorSetupFlag = CURSOR_SETUP_DO_NOT_MOVE

                Init()
                Refresh()
            ' Reset shows every sample and puts the cursors back at 10% and 90%; the zoom history
            ' is left as it is.
            Case ZOOM_RESET
                dimAxis3 = UBound(figure.Axis)
                For axisIndex4 = 0 To dimAxis3
                    For lineIndex2 = 0 To UBound(figure.Axis(axisIndex4).lines)
                        figure.Axis(axisIndex4).lines(lineIndex2).xStartIndex = LBound(figure.Axis(axisIndex4).lines(lineIndex2).xData)
                        figure.Axis(axisIndex4).lines(lineIndex2).xEndIndex = UBound(figure.Axis(axisIndex4).lines(lineIndex2).xData)
                    Next
                Next
                cursorSetupFlag = CURSOR_SETUP_INIT

                Init()
                Refresh()
        End Select
    End Sub

    ''' <summary>
    ''' Clamps each line's start and end indexes into its xData bounds; it does not put start before
    ''' end.
    ''' </summary>
    Private Sub checkStartEndIndex()
        Dim index As Long
        Dim i As Integer

        For i = 0 To UBound(figure.Axis)
            For index = 0 To UBound(figure.Axis(i).lines)
                If figure.Axis(i).lines(index).xStartIndex < LBound(figure.Axis(i).lines(index).xData) Then figure.Axis(i).lines(index).xStartIndex = LBound(figure.Axis(i).lines(index).xData)
                If figure.Axis(i).lines(index).xEndIndex < LBound(figure.Axis(i).lines(index).xData) Then figure.Axis(i).lines(index).xEndIndex = LBound(figure.Axis(i).lines(index).xData)
                If figure.Axis(i).lines(index).xStartIndex > UBound(figure.Axis(i).lines(index).xData) Then figure.Axis(i).lines(index).xStartIndex = UBound(figure.Axis(i).lines(index).xData)
                If figure.Axis(i).lines(index).xEndIndex > UBound(figure.Axis(i).lines(index).xData) Then figure.Axis(i).lines(index).xEndIndex = UBound(figure.Axis(i).lines(index).xData)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Preview and print both render through PrintDocumentPrintPage.
    ''' </summary>
    Private Sub menuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrintPreview.Click
        PrintPreviewDialog1.Document = PrintDocument1
        PrintPreviewDialog1.ShowDialog()
    End Sub
    Private Sub menuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrint.Click
        PrintDialog1.Document = PrintDocument1
        If PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PrintDocument1.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws the page by resizing the form's client area to the printable size, drawing with the
    ''' printer colors and margin offsets, then restoring size, colors and offsets. Margins are in
    ''' hundredths of an inch: letter paper 850 x 1100 with half-inch margins gives a portrait print
    ''' area of 750 x 1000.
    ''' </summary>
    Private Sub PrintDocumentPrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        Dim xPx As Single
        Dim yPix As Single
        Dim cxPix As Single
        Dim cyPix As Single
        Dim printHeight As Integer
        Dim printWidth As Integer
        Dim p As Printing.PageSettings

        xPx = ClientSize.Width
        yPix = ClientSize.Height
        useThePrinterFlag = True

        ' setup colors and get margings and available information to pick size 
        InitColors()
        p = PrintDocument1.PrinterSettings.DefaultPageSettings
        p.Margins.Top = myPrinter.marginTop * 100
        p.Margins.Left = myPrinter.marginLeft * 100
        p.Margins.Bottom = myPrinter.marginBottom * 100
        p.Margins.Right = myPrinter.marginRight * 100
        p.Landscape = myPrinter.landscapeFlag
        ' In landscape the paper's width and height trade roles when the print area is worked out.
        If p.Landscape Then
            printHeight = p.PaperSize.Width - p.Margins.Top - p.Margins.Bottom
            printWidth = p.PaperSize.Height - p.Margins.Left - p.Margins.Right
        Else
            printHeight = p.PaperSize.Height - p.Margins.Top - p.Margins.Bottom
            printWidth = p.PaperSize.Width - p.Margins.Left - p.Margins.Right
        End If
        ' When actually printing, the page graphics start at the printable area, so the hard
        ' margins are taken off the offsets; a preview draws from the paper edge and keeps the
        ' full margins.
        If Not PrintDocument1.PrintController.IsPreview Then
            p.Margins.Top = p.Margins.Top - p.HardMarginY
            p.Margins.Left = p.Margins.Left - p.HardMarginX
        End If
        printerOffsetX = p.Margins.Left
        printerOffsetY = p.Margins.Top

        ' put the size of the printer in key location
        myPrinter.height = p.PaperSize.Height ' in units of 1/100 of an inch
        myPrinter.width = printWidth ' in units of 1/100 of an inch

        ' if screen maintain aspect ratio (16:9 for example)
        cxPix = printWidth
        ' With aspectFlag set, the page height follows the window's shape: an 800 x 450 client
        ' printed 750 wide gets 421.875 high, limited to the space between the margins.
        If myPrinter.aspectFlag Then
            cyPix = cxPix * yPix / xPx
            If cyPix > (p.PaperSize.Height - p.Margins.Top - p.Margins.Bottom) Then cyPix = p.PaperSize.Height - p.Margins.Top - p.Margins.Bottom
        Else
            cyPix = printHeight
        End If
        p = Nothing

        ' then redraw graphs
        ClientSize = New Point(cxPix, cyPix)
        cursorSetupFlag = CURSOR_SETUP_DO_NOT_MOVE
        ScalePlot()
        If figure.plotType = 2 Then
        Else
            setupCursors()
            scaleCursors()
        End If
        Refresh()
        DrawGraph(e.Graphics)
        Application.DoEvents()

        ' put thing back to screen
        printerOffsetX = 0
        printerOffsetY = 0
        useThePrinterFlag = False
        ClientSize = New Point(xPx, yPix)
        InitColors()
        cursorSetupFlag = CURSOR_SETUP_DO_NOT_MOVE
        Refresh()
    End Sub

    ''' <summary>
    ''' Copies the screen pixels within a rectangle of the form's size into a 32-bit bitmap and puts
    ''' it on the clipboard; DoEvents first lets pending paints finish.
    ''' </summary>
    Private Sub menuCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCopyToClipboard.Click
        Dim screenSize As Rectangle
        Dim bmp As Bitmap
        Dim Grp As Graphics

        Application.DoEvents()
        screenSize.Width = Width
        screenSize.Height = Height
        screenSize.X = Top
        screenSize.Y = Left
        bmp = New Bitmap(screenSize.Width, screenSize.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Grp = Graphics.FromImage(bmp)
        Grp.CopyFromScreen(screenSize.Top, screenSize.Left, 0, 0, screenSize.Size, CopyPixelOperation.SourceCopy)
        Grp.Dispose()
        My.Computer.Clipboard.SetImage(bmp)
    End Sub

    ''' <summary>
    ''' Moves both cursors to the frame edges right away; the repaint then snaps them to the nearest
    ''' samples.
    ''' </summary>
    Private Sub menuResetCursors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuResetCursors.Click
        cursorSetupFlag = CURSOR_SETUP_RESCALE
        setupCursors()
        Refresh()
    End Sub

    ''' <summary>
    ''' Only repaints; no ranges or cursor states are changed.
    ''' </summary>
    Private Sub menuRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Refresh()
    End Sub
End Class
