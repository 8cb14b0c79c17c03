''' <summary>
''' Injector peak-and-hold (window 35): per injector the peak duty, the delay and the flyback,
''' plus the adaptive enable. They are read with ReadPeakAndHold at load and sent whole with
''' WritePeakAndHold after each edit.
''' </summary>
Public Class frmPeakAndHold

    Private windowNumber As Integer = frmPeakAndHoldWindowNumber
    Private setupFlag As Boolean

    ' Grid rows: duty (percent of 256 counts), delay and flyback (unit counts); columns are the
    ' injectors, numbered by the grid.
    Private Const DUTY_ROW As Integer = 0
    Private Const DELAY_ROW As Integer = 1
    Private Const FLYBACK_ROW As Integer = 2

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; the state is saved for every close.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' setupFlag keeps the handlers from writing while the controls are filled.
        setupFlag = True
        SetupFrame()
        setupFlag = False
        setupEnables()
    End Sub

    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        With Grid
            .RowCount = 3
            .ColumnCount = 8
            For col As Integer = 0 To 7
                .Columns(col).Width = 48
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            .Visible = True
        End With
        AdaptiveCheckBox.Checked = (engineData.peakAndHoldAdaptiveEnable <> 0)
        LoadValues()
    End Sub

    Private Sub LoadValues()
        For col As Integer = 0 To 7
            Grid.Item(col, DUTY_ROW).Value = (engineData.peakAndHoldDuty(col) * 100 / 256).ToString("F1")
            Grid.Item(col, DELAY_ROW).Value = engineData.peakAndHoldDelay(col).ToString()
            Grid.Item(col, FLYBACK_ROW).Value = engineData.peakAndHoldFlyback(col).ToString()
        Next
    End Sub

    ''' <summary>
    ''' Called from the main timer. The grid is usable only when peak and hold is enabled in the
    ''' setup, and only for the injectors the engine has. With the adaptive mode on, the unit
    ''' adjusts duty and delay itself, so those are read back with ReadPeakAndHoldShort, which
    ''' leaves the enable and flyback the user set untouched.
    ''' </summary>
    Public Sub setupEnables()
        computeNumberOfCoilsAndInjectors()
        Grid.Enabled = (engineData.peakAndHoldEnable <> 0)
        For col As Integer = 0 To 7
            Grid.Columns(col).ReadOnly = (col >= numberOfCoilsAndInjectors)
            Grid.Columns(col).DefaultCellStyle.BackColor = If(Grid.Enabled And col < numberOfCoilsAndInjectors, Color.White, DISABLE_COLOR)
        Next
        If AdaptiveCheckBox.Checked And ecuOnline And Not Grid.IsCurrentCellInEditMode Then
            If frmEthernet.ReadPeakAndHoldShort() Then LoadValues()
        End If
    End Sub

    Private Sub AdaptiveCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdaptiveCheckBox.CheckedChanged
        If setupFlag Then Exit Sub
        engineData.peakAndHoldAdaptiveEnable = If(AdaptiveCheckBox.Checked, CByte(1), CByte(0))
        frmEthernet.WritePeakAndHold()
    End Sub

    ''' <summary>
    ''' Each edited cell is clamped to its range, stored in engineData and the whole block sent.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim value As Single
        Try
            value = CSng(Grid.Item(e.ColumnIndex, e.RowIndex).Value)
        Catch
            value = 0
        End Try
        If value < 0 Then value = 0
        Select Case e.RowIndex
            Case DUTY_ROW
                If value > 100 Then value = 100
                engineData.peakAndHoldDuty(e.ColumnIndex) = CUShort(value * 256 / 100)
            Case DELAY_ROW
                engineData.peakAndHoldDelay(e.ColumnIndex) = CUShort(Math.Min(value, 65535))
            Case FLYBACK_ROW
                engineData.peakAndHoldFlyback(e.ColumnIndex) = CUShort(Math.Min(value, 65535))
        End Select
        LoadValues()
        frmEthernet.WritePeakAndHold()
    End Sub

End Class
