Imports System.IO

Module frmGlobal
    'form global variables
    Public overrideDisposeFlag As Boolean 'flag used to override the showing of a form that is terminating
    Public myPlot() As frmPlot 'array to hold the forms
    Public windowWithFocus As Integer

    'constants for windowType (formStatus in calsaVex.cfg file)
    Public Const CFG_FILE_NAME = "calsaVex.cfg"
    Public Const CFG_FILE_VERSION = 2

    'put software version information here
    Public Const SOFTWARE_VERSION_MAJOR = 1
    Public Const SOFTWARE_VERSION_MINOR = 8
    Public Const SOFTWARE_VERSION_BUILD = 0

    'constants for windowType Low index = window number - 1
    Public Const NUMBER_OF_WINDOWS = 27
    Public Const frmMainWindowNumber As Integer = 0
    Public Const frmGridWindowNumber As Integer = 1
    Public Const frmColorsWindowNumber As Integer = 2
    Public Const frmPageSetupWindowNumber As Integer = 3
    Public Const frmNotUsedStart As Integer = 4
    Public Const frmNotUsedEnd As Integer = 9
    Public Const frmFigureWindowNumberStart As Integer = 10

    'constants for limiting the number of plots
    Public Const MAX_FIGURES As Integer = 16
    Public Const MAX_FIGURES_STRING As String = "Too many figures! Please close one."
    Public Const MAX_LINES As Integer = 7

    'important constants for DateGridView
    Public FILE_NAME_COLUMN = 0
    Public NAME_COLUMN = 1
    Public POINTS_COLUMN = 2
    Public RAW_INDEX_COLUMN = 3
    Public COLUMN_INDEX_COLUMN = 4
    Public MIN_DATA_COLUMN = 5
    Public MAX_DATA_COLUMN = 6
    Public MIN_TIME_COLUMN = 7
    Public MAX_TIME_COLUMN = 8

    'plotting type constants
    Public Const PLOT_TYPE_SINGLE As Integer = 0
    Public Const PLOT_TYPE_MULTI As Integer = 1
    Public Const PLOT_TYPE_CROSS As Integer = 2
    Public Const PLOT_TYPE_OVERLAY As Integer = 3

    ' a line keeps its last ten zoom ranges for zoom previous
    Public Const ZOOM_HISTORY_LENGTH As Integer = 10

    'color constants
    Public Const CURSOR_A_COLOR_INDEX As Integer = 0
    Public Const CURSOR_B_COLOR_INDEX As Integer = 1
    Public Const PLOT_BACKGROUND_COLOR_INDEX As Integer = 2
    Public Const PLOT_AXIS_COLOR_INDEX As Integer = 3
    Public Const PLOT_LINE_1_COLOR_INDEX As Integer = 4
    Public Const PLOT_LINE_2_COLOR_INDEX As Integer = 5
    Public Const PLOT_LINE_3_COLOR_INDEX As Integer = 6
    Public Const PLOT_LINE_4_COLOR_INDEX As Integer = 7
    Public Const PLOT_LINE_5_COLOR_INDEX As Integer = 8
    Public Const PLOT_LINE_6_COLOR_INDEX As Integer = 9
    Public Const PLOT_LINE_7_COLOR_INDEX As Integer = 10
    Public Const PLOT_LINE_8_COLOR_INDEX As Integer = 11
    Public Const PLOT_POSITION_BACKGROUND_A As Integer = 12
    Public Const PLOT_POSITION_BACKGROUND_B As Integer = 13
    Public Const PRINTER_COLOR_OFFSET_INDEX As Integer = 14

    'font sizes
    Public fontSize8 = 8.0F
    Public fontSize9 = 9.0F
    Public fontSize10 = 10.0F
    Public fontSize12 = 12.0F

    'important variables
    Public currentFileIndex As Integer
    ''' <summary>
    ''' Upper bound 27 gives 28 entries, 0 to 27. SetSystemColors fills every one of them, so
    ''' resizing this array needs matching defaults there.
    ''' </summary>
    Public myColors(27) As Color
    Public startUpDirectory As String
    Public iniDirectory As String
    ''' <summary>
    ''' Upper bound 27 gives 28 entries, but SetWindowPositions only fills 0 to NUMBER_OF_WINDOWS -
    ''' 1 (26), so entry 27 keeps its default values.
    ''' </summary>
    Public saveWindow(27) As windowType 'array to save window information
    Public myPrinter As printerType
    Public rawData() As rawDataType

    Public msgBoxTitle As String
    ''' <summary>
    ''' Sets the settings folder first, then overwrites windows, colours and printer with defaults.
    ''' Calling it after settings are read would discard them.
    ''' </summary>
    Public Sub InitData()

        'set beginning data variables
        msgBoxTitle = "calsaVex"

        'define the directory used to save and retrieve system information
        startUpDirectory = My.Application.Info.DirectoryPath
        ' GetFolderPath returns an empty string when the folder cannot be found, and the Else
        ' branch then uses the program's own folder instead.
        iniDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        If iniDirectory <> "" Then
            'add directory name
            iniDirectory = iniDirectory & "\Sample Instruments\"
            'test if directory exists
            If My.Computer.FileSystem.DirectoryExists(iniDirectory) Then
                'exists
            Else
                'does not exist
                Directory.CreateDirectory(iniDirectory)
            End If
        Else
            iniDirectory = startUpDirectory
        End If

        'put default windows and colors into the system
        Call SetWindowPositions()
        Call SetSystemColors()

        'set default printer settings into the system
        Call SetSystemPrinter()

    End Sub
    Public Sub SetWindowPositions()
        Dim k, i As Integer
        'set default positions into the save window variables
        'Main System Window
        saveWindow(0).top = 100
        saveWindow(0).left = 100
        saveWindow(0).width = 800
        saveWindow(0).height = 600
        'Grid Window
        saveWindow(1).top = 10
        saveWindow(1).left = 10
        saveWindow(1).width = 750
        saveWindow(1).height = 300
        'Colors Window
        saveWindow(2).top = 10
        saveWindow(2).left = 10
        saveWindow(2).width = 300
        saveWindow(2).height = 100
        'PageSetupWindow
        saveWindow(3).top = 10
        saveWindow(3).left = 10
        saveWindow(3).width = 300
        saveWindow(3).height = 100
        'Not Used
        For k = frmNotUsedStart To frmNotUsedEnd Step 1
            saveWindow(k).top = 10
            saveWindow(k).left = 10
            saveWindow(k).width = 300
            saveWindow(k).height = 100
            saveWindow(k).windowState = FormWindowState.Normal
        Next k
        'Plot Windows
        For i = frmFigureWindowNumberStart To (NUMBER_OF_WINDOWS - 1)
            saveWindow(i).top = 10 + 20 * i
            saveWindow(i).left = 10 + 20 * i
            saveWindow(i).width = 800
            saveWindow(i).height = 500
            saveWindow(i).windowState = FormWindowState.Normal
        Next i

    End Sub
    Public Sub SetSystemPrinter()

        'put default printer variables into the printer object
        myPrinter.marginTop = 1.0
        myPrinter.marginLeft = 1.0
        myPrinter.marginBottom = 1.0
        myPrinter.marginRight = 1.0
        myPrinter.landscapeFlag = False
        myPrinter.aspectFlag = True

    End Sub
    Public Sub SetSystemColors()

        myColors(CURSOR_A_COLOR_INDEX) = Color.Red 'cursor A color
        myColors(CURSOR_B_COLOR_INDEX) = Color.Lime 'cursor B color
        myColors(PLOT_BACKGROUND_COLOR_INDEX) = Color.Black 'background
        myColors(PLOT_AXIS_COLOR_INDEX) = Color.White 'axis color
        myColors(PLOT_LINE_1_COLOR_INDEX) = Color.Yellow 'line1 color
        myColors(PLOT_LINE_2_COLOR_INDEX) = Color.Magenta 'line2 color
        myColors(PLOT_LINE_3_COLOR_INDEX) = Color.Cyan 'line3 color
        myColors(PLOT_LINE_4_COLOR_INDEX) = Color.Orange 'line4 color
        myColors(PLOT_LINE_5_COLOR_INDEX) = Color.Blue 'line5 color
        myColors(PLOT_LINE_6_COLOR_INDEX) = Color.Lime 'line6 color
        myColors(PLOT_LINE_7_COLOR_INDEX) = Color.Red 'line7 color
        myColors(PLOT_LINE_8_COLOR_INDEX) = Color.White 'line8 color
        myColors(PLOT_POSITION_BACKGROUND_A) = Color.Green 'position background color
        myColors(PLOT_POSITION_BACKGROUND_B) = Color.Black 'position background color
        myColors(PRINTER_COLOR_OFFSET_INDEX) = Color.Red 'offset color
        ' Entries from 15 up have no named index constant.
        myColors(15) = Color.Blue
        myColors(16) = Color.White 'Drawing Area Background Color
        myColors(17) = Color.Black 'Drawing Area Foreground Color
        myColors(18) = Color.Green
        myColors(19) = Color.Magenta
        myColors(20) = Color.Cyan
        myColors(21) = Color.Orange
        myColors(22) = Color.Blue
        myColors(23) = Color.Yellow
        myColors(24) = Color.Red
        myColors(25) = Color.White
        myColors(26) = Color.Green
        myColors(27) = Color.White
    End Sub
    ''' <summary>
    ''' Reads a data log into rawData(currentFileIndex): a header row "Time (sec)," and the channel
    ''' names, then one row per sample, each value followed by a comma. Row 0 of data is time.
    ''' Returns False and adds nothing when the file is not such a log.
    ''' </summary>
    Public Function ReadDataFile(ByVal fileName As String) As Boolean
        Dim fileLines() As String = File.ReadAllLines(fileName)
        Dim samples As New List(Of String())
        Dim fields() As String
        Dim thisData As rawDataType
        Dim row, column, decimals, maxDecimals As Integer
        Dim value As Single

        If fileLines.Length = 0 OrElse Not fileLines(0).StartsWith("Time (sec),") Then Return False
        thisData.name = fileLines(0).TrimEnd(","c).Split(","c)
        For row = 1 To fileLines.Length - 1
            If fileLines(row).Trim() <> "" Then
                fields = fileLines(row).TrimEnd(","c).Split(","c)
                If fields.Length <> thisData.name.Length Then Return False
                samples.Add(fields)
            End If
        Next
        If samples.Count = 0 Then Return False

        thisData.fileName = fileName
        thisData.fileNameNoPath = Path.GetFileName(fileName)
        thisData.points = samples.Count
        ReDim thisData.data(UBound(thisData.name), samples.Count - 1)
        ReDim thisData.min(UBound(thisData.name))
        ReDim thisData.max(UBound(thisData.name))
        ReDim thisData.format(UBound(thisData.name))
        For column = 0 To UBound(thisData.name)
            maxDecimals = 0
            For row = 0 To samples.Count - 1
                If Not Single.TryParse(samples(row)(column), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then Return False
                thisData.data(column, row) = value
                If row = 0 OrElse value < thisData.min(column) Then thisData.min(column) = value
                If row = 0 OrElse value > thisData.max(column) Then thisData.max(column) = value
                decimals = samples(row)(column).Trim().Length - samples(row)(column).Trim().IndexOf(".") - 1
                If samples(row)(column).Contains(".") And decimals > maxDecimals Then maxDecimals = decimals
            Next
            ' the display format keeps as many decimals as the file gives
            thisData.format(column) = "0" & If(maxDecimals > 0, "." & New String("0"c, maxDecimals), "")
        Next

        ReDim Preserve rawData(currentFileIndex)
        rawData(currentFileIndex) = thisData
        currentFileIndex += 1
        Return True
    End Function

    ''' <summary>
    ''' Builds a figure from channels given as rawData index and data row. Single and overlay put
    ''' every line on one axis, multi stacks one axis per channel, and cross plots the other
    ''' channels against the first one.
    ''' </summary>
    Public Function MakeFigure(ByVal plotType As Integer, ByVal fileIndex() As Integer, ByVal columnIndex() As Integer) As figureType
        Dim thisFigure As figureType
        Dim thisAxis As axisType
        Dim thisLine As lineType
        Dim axisCount, lineCount, firstLine, axisIndex, lineIndex, k, cursorIndex As Integer
        Dim lastIndex As Long

        If plotType = PLOT_TYPE_MULTI Then axisCount = fileIndex.Length Else axisCount = 1
        If plotType = PLOT_TYPE_CROSS Then firstLine = 1 Else firstLine = 0
        lineCount = (fileIndex.Length - firstLine) \ axisCount
        thisFigure.plotType = plotType
        thisFigure.caption = Choose(plotType + 1, "Single", "Multi", "Cross", "Overlay") & ": " & rawData(fileIndex(0)).fileNameNoPath
        ReDim thisFigure.Axis(axisCount - 1)
        For axisIndex = 0 To axisCount - 1
            thisAxis = New axisType
            ReDim thisAxis.lines(lineCount - 1)
            ReDim thisAxis.cursor(1)
            thisAxis.yLabel = ""
            thisAxis.backColor = myColors(PLOT_BACKGROUND_COLOR_INDEX)
            thisAxis.lineColor = myColors(PLOT_AXIS_COLOR_INDEX)
            For lineIndex = 0 To lineCount - 1
                ' one of axisIndex and lineIndex is always 0
                k = firstLine + axisIndex + lineIndex
                thisLine = New lineType
                lastIndex = rawData(fileIndex(k)).points - 1
                If plotType = PLOT_TYPE_CROSS Then
                    lastIndex = Math.Min(lastIndex, rawData(fileIndex(0)).points - 1)
                    thisLine.xData = ChannelData(fileIndex(0), columnIndex(0), lastIndex)
                    thisLine.xFormat = rawData(fileIndex(0)).format(columnIndex(0))
                    thisAxis.title = rawData(fileIndex(0)).name(columnIndex(0))
                Else
                    thisLine.xData = ChannelData(fileIndex(k), 0, lastIndex)
                    thisLine.xFormat = rawData(fileIndex(k)).format(0)
                    thisAxis.title = rawData(fileIndex(k)).name(0)
                End If
                thisLine.yData = ChannelData(fileIndex(k), columnIndex(k), lastIndex)
                thisLine.yFormat = rawData(fileIndex(k)).format(columnIndex(k))
                ReDim thisLine.xScreen(lastIndex)
                ReDim thisLine.yScreen(lastIndex)
                ReDim thisLine.xStartIndexPrevious(ZOOM_HISTORY_LENGTH - 1)
                ReDim thisLine.xEndIndexPrevious(ZOOM_HISTORY_LENGTH - 1)
                thisLine.xStartIndex = 0
                thisLine.xEndIndex = lastIndex
                thisLine.yLabel = rawData(fileIndex(k)).name(columnIndex(k))
                thisLine.fileName = rawData(fileIndex(k)).fileNameNoPath
                thisLine.LineColor = myColors(PLOT_LINE_1_COLOR_INDEX + lineIndex)
                thisAxis.lines(lineIndex) = thisLine
                thisAxis.yLabel &= If(lineIndex > 0, ", ", "") & thisLine.yLabel
            Next
            For cursorIndex = 0 To 1
                ReDim thisAxis.cursor(cursorIndex).index(lineCount - 1)
                ReDim thisAxis.cursor(cursorIndex).xData(lineCount - 1)
                ReDim thisAxis.cursor(cursorIndex).yData(lineCount - 1)
                ReDim thisAxis.cursor(cursorIndex).validData(lineCount - 1)
            Next
            thisFigure.Axis(axisIndex) = thisAxis
        Next
        Return thisFigure
    End Function

    Private Function ChannelData(ByVal fileIndex As Integer, ByVal columnIndex As Integer, ByVal lastIndex As Long) As Single()
        Dim values(lastIndex) As Single
        Dim i As Long
        For i = 0 To lastIndex
            values(i) = rawData(fileIndex).data(columnIndex, i)
        Next
        Return values
    End Function

    ''' <summary>
    ''' Shows a figure in the first free plot window slot and returns the slot, or -1 with a
    ''' message when MAX_FIGURES are open.
    ''' </summary>
    Public Function ShowFigure(ByVal thisFigure As figureType) As Integer
        Dim n As Integer
        If myPlot Is Nothing Then ReDim myPlot(MAX_FIGURES - 1)
        For n = 0 To MAX_FIGURES - 1
            If myPlot(n) Is Nothing OrElse Not myPlot(n).activeFlag Then Exit For
        Next
        If n = MAX_FIGURES Then
            MsgBox(MAX_FIGURES_STRING, MsgBoxStyle.Exclamation, msgBoxTitle)
            Return -1
        End If
        thisFigure.number = n
        myPlot(n) = New frmPlot(n)
        myPlot(n).figure = thisFigure
        myPlot(n).MdiParent = frmMain
        myPlot(n).SetupWindow()
        Return n
    End Function
End Module
