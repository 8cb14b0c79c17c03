''' <summary>
''' Window 22: the live state of every input, one row each. Analog inputs show the converter count
''' the unit reports (raw) and the value made from it; digital inputs their level; frequency inputs
''' their frequency.
''' </summary>
Public Class frmInputDiagnostics

    ''' <summary>
    ''' Index into saveWindow for this form's saved geometry and open state, and the value
    ''' windowWithFocus takes while the form is active.
    ''' </summary>
    Private windowNumber As Integer

    ''' <summary>
    ''' Created on the first SetupWindow call and reused after that; it is Nothing until then, so
    ''' moveGrid and UpdateValues return early while setupFlag is still True.
    ''' </summary>
    Public Grid As statusGrid

    ''' <summary>
    ''' Stays True until the grid has been built, and guards every method that touches Grid.
    ''' </summary>
    Private setupFlag As Boolean = True

    ' Row 0 is the heading. The rows below follow the order UpdateValues fills them in.
    Private Const FIRST_ANALOG_ROW As Integer = 6
    ''' <summary>
    ''' The ten analog rows come first: 6 plus 8 user channels, plus output current at 14 and system
    ''' temperature at 15, so digital inputs start at 16.
    ''' </summary>
    Private Const FIRST_DIGITAL_ROW As Integer = 16
    ''' <summary>
    ''' The seven digital inputs take rows 16 to 22, which leaves row 23 for the status byte.
    ''' </summary>
    Private Const INPUT_STATUS_ROW As Integer = 23
    ''' <summary>
    ''' The four frequency channels take rows 24 to 27, so the grid needs FIRST_FREQUENCY_ROW + 4 =
    ''' 28 rows.
    ''' </summary>
    Private Const FIRST_FREQUENCY_ROW As Integer = 24

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 22

        Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Text = "Input Diagnostics"
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The saved bounds are applied only in the normal state, before the saved window state is
        ' restored.
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState

        If setupFlag Then
            Grid = New statusGrid
            Grid.Font = Font
            Grid.ReadOnly = True
            Grid.ColumnCount = 3
            ' Gives 28 rows: the heading, then rows 1 to 27 as laid out by the row constants.
            Grid.RowCount = FIRST_FREQUENCY_ROW + 4
            Grid.Columns(0).DefaultCellStyle.BackColor = backColorLabel
            Grid.Columns(0).DefaultCellStyle.ForeColor = foreColorLabel
            Grid.Columns(0).DefaultCellStyle.SelectionBackColor = backColorLabel
            Grid.Columns(0).DefaultCellStyle.SelectionForeColor = foreColorLabel
            For col As Integer = 1 To 2
                Grid.Columns(col).DefaultCellStyle.BackColor = backColorData
                Grid.Columns(col).DefaultCellStyle.ForeColor = foreColorData
                Grid.Columns(col).DefaultCellStyle.SelectionBackColor = backColorData
                Grid.Columns(col).DefaultCellStyle.SelectionForeColor = foreColorData
            Next
            For col As Integer = 0 To 2
                Grid.Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Grid.Rows(0).DefaultCellStyle.BackColor = backColorLabel
            Grid.Rows(0).DefaultCellStyle.ForeColor = foreColorLabel
            Grid(0, 0).Value = "Input"
            Grid(1, 0).Value = "Raw"
            Grid(2, 0).Value = "Value"
            Controls.Add(Grid)
            Grid.Visible = True
            ' Later calls skip this block and keep the same grid. Clearing the flag here, before
            ' moveGrid, lets moveGrid size the new grid instead of exiting.
            setupFlag = False
        End If
        moveGrid()
        Visible = True

        ' Names are reloaded on every call, since the user can rename the inputs.
        Grid(0, 1).Value = realTimeData.map.label
        Grid(0, 2).Value = realTimeData.tps.label
        Grid(0, 3).Value = realTimeData.air.label
        Grid(0, 4).Value = realTimeData.water.label
        Grid(0, 5).Value = realTimeData.battery.label
        For i As Integer = 0 To 7
            Grid(0, FIRST_ANALOG_ROW + i).Value = Trim(engineData.analogChannelName(i).nameString)
        Next
        Grid(0, FIRST_ANALOG_ROW + 8).Value = "Output Current"
        Grid(0, FIRST_ANALOG_ROW + 9).Value = "System Temp"
        For i As Integer = 0 To 6
            Grid(0, FIRST_DIGITAL_ROW + i).Value = Trim(engineData.digitalInputName(i).nameString)
        Next
        Grid(0, INPUT_STATUS_ROW).Value = "Input Status"
        For i As Integer = 0 To 3
            Grid(0, FIRST_FREQUENCY_ROW + i).Value = Trim(engineData.frequencyChannelName(i).nameString)
        Next
        ' Fills the data columns at once, so the window does not wait for the next timer call to
        ' show values.
        UpdateValues()
    End Sub

    Private Sub moveGrid()
        If setupFlag Then Exit Sub
        Grid.Location = New Point(0, 0)
        Grid.Size = ClientSize
        For col As Integer = 0 To 2
            ' Splits the client width into three equal columns after taking off 20 pixels, with a
            ' floor of 10. For example, a width of 320 gives (300) \ 3 = 100 per column.
            Grid.Columns(col).Width = Math.Max(10, (ClientSize.Width - 20) \ 3)
        Next
    End Sub

    Private Sub showAnalog(ByVal row As Integer, ByVal raw As Single, ByVal value As String)
        ' Shows the converter count with no decimal places.
        Grid(1, row).Value = raw.ToString("F0")
        Grid(2, row).Value = value
    End Sub

    ''' <summary>
    ''' Called by the main timer: refills the raw and value columns from the last packet.
    ''' </summary>
    Public Sub UpdateValues()
        If setupFlag Then Exit Sub
        Dim item As RealTimeDataSubType
        Dim row As Integer = 1
        ' The order of this array must match the label rows 1 to 5 set in SetupWindow, because row
        ' simply counts up from 1.
        For Each item In New RealTimeDataSubType() {realTimeData.map, realTimeData.tps, realTimeData.air, realTimeData.water, realTimeData.battery}
            ' Each of these five inputs carries its own format string and unit, and the unit is
            ' appended with no space.
            showAnalog(row, item.raw, item.cal.ToString(item.format) & item.unit)
            row += 1
        Next
        For i As Integer = 0 To 7
            showAnalog(FIRST_ANALOG_ROW + i, realTimeData.userAnalog(i).raw, realTimeData.userAnalog(i).cal.ToString("F3") & " V")
        Next
        showAnalog(FIRST_ANALOG_ROW + 8, realTimeData.digitalOutputCurrent.raw, realTimeData.digitalOutputCurrent.cal.ToString("F1") & " A")
        ' System temperature is shown with no unit.
        showAnalog(FIRST_ANALOG_ROW + 9, realTimeData.systemTemperature.raw, realTimeData.systemTemperature.cal.ToString("F0"))
        For i As Integer = 0 To 6
            Grid(1, FIRST_DIGITAL_ROW + i).Value = realTimeData.digitalInput(i).ToString("F0")
            ' Any nonzero level reads as On.
            Grid(2, FIRST_DIGITAL_ROW + i).Value = IIf(realTimeData.digitalInput(i) = 0, "Off", "On")
        Next
        Grid(1, INPUT_STATUS_ROW).Value = realTimeData.inputStatus.ToString("F0")
        ' Shows the status byte as binary padded to eight digits. For example, 5 becomes
        ' "00000101".
        Grid(2, INPUT_STATUS_ROW).Value = Convert.ToString(realTimeData.inputStatus, 2).PadLeft(8, "0"c)
        For i As Integer = 0 To 3
            ' Frequency rows fill only the Value column, so their Raw cells stay blank.
            Grid(2, FIRST_FREQUENCY_ROW + i).Value = realTimeData.digitalInputFrequency(i).cal.ToString("F1") & " Hz"
        Next
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Losing focus sets windowWithFocus to 0 rather than to another window's number.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this will only execute if the user tries to close this window with X
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close clears the open flag, so other close reasons leave it set.
            saveWindow(windowNumber).open = False
        End If
        ' The window state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = WindowState
        'this is needed to keep user from closing the window or app
        If overrideDisposeFlag Then
            ' Cancelling the close and hiding the form keeps this instance and its grid alive, so
            ' SetupWindow can show it again.
            e.Cancel = True
            Visible = False
        End If
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are saved only in the normal state, so minimized or maximized bounds never
        ' overwrite them.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The setupFlag check in moveGrid covers any resize that happens before the grid exists.
        moveGrid()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Saves the bounds once, when the user finishes moving or sizing the window.
        SaveFormPosition()
    End Sub
End Class
