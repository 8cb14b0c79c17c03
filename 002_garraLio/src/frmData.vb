''' <summary>
''' Window 3: the live engine values in a grid of two rows. Each value has a label cell and a data
''' cell, placed by the cell fields that InitData gives it in realTimeData.
''' </summary>
Public Class frmData

    Private windowNumber As Integer

    Public Grid As statusGrid

    ''' <summary>
    ''' Starts True so the grid is built only once, on the first SetupWindow.
    ''' </summary>
    Private setupFlag As Boolean = True

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 3

        Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' The values shown, in no particular order; each one carries its own label, format, unit and
    ''' cells.
    ''' </summary>
    Private Function dataItems() As RealTimeDataSubType()
        Return New RealTimeDataSubType() {realTimeData.rpm, realTimeData.ignition, realTimeData.fuel, _
            realTimeData.duty, realTimeData.tps, realTimeData.map, realTimeData.air, realTimeData.water, _
            realTimeData.battery, realTimeData.barometer, realTimeData.lambda, realTimeData.lambdaControlDesiredLambda}
    End Function

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState

        If setupFlag Then
            setupGrid()
            setupFlag = False
        End If
        moveGrid()
        Visible = True

        ' Labels are reloaded on every call, since the lambda label and the units can change.
        For Each item As RealTimeDataSubType In dataItems()
            Grid(item.cell.colLabel, item.cell.rowLabel).Value = item.label
        Next
        UpdateDataGrid()
    End Sub

    Private Sub setupGrid()
        Grid = New statusGrid
        Grid.Font = Font
        Grid.ReadOnly = True
        Grid.ScrollBars = ScrollBars.None
        Grid.ColumnCount = 12
        Grid.RowCount = 2
        For col As Integer = 0 To Grid.ColumnCount - 1
            ' Even columns hold labels and odd columns the values beside them.
            If col Mod 2 = 0 Then
                Grid.Columns(col).DefaultCellStyle.BackColor = backColorLabel
                Grid.Columns(col).DefaultCellStyle.ForeColor = foreColorLabel
            Else
                Grid.Columns(col).DefaultCellStyle.BackColor = backColorData
                Grid.Columns(col).DefaultCellStyle.ForeColor = foreColorData
            End If
            Grid.Columns(col).DefaultCellStyle.SelectionBackColor = Grid.Columns(col).DefaultCellStyle.BackColor
            Grid.Columns(col).DefaultCellStyle.SelectionForeColor = Grid.Columns(col).DefaultCellStyle.ForeColor
            Grid.Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        Controls.Add(Grid)
        Grid.Visible = True
    End Sub

    Private Sub moveGrid()
        If setupFlag Then Exit Sub
        Grid.Location = New Point(0, 0)
        Grid.Size = ClientSize
        For col As Integer = 0 To Grid.ColumnCount - 1
            Grid.Columns(col).Width = Math.Max(10, ClientSize.Width \ Grid.ColumnCount)
        Next
        For row As Integer = 0 To Grid.RowCount - 1
            Grid.Rows(row).Height = Math.Max(10, ClientSize.Height \ Grid.RowCount)
        Next
    End Sub

    ''' <summary>
    ''' Called by the main timer: writes each value with its format and unit into its data cell.
    ''' </summary>
    Public Sub UpdateDataGrid()
        If setupFlag Then Exit Sub
        For Each item As RealTimeDataSubType In dataItems()
            Grid(item.cell.colData, item.cell.rowData).Value = item.cal.ToString(item.format) & item.unit
        Next
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this will only execute if the user tries to close this window with X
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = WindowState
        'this is needed to keep user from closing the window or app
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub

    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveGrid()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
End Class
