''' <summary>
''' Basic Configuration (window 36), opened from menuBasic once frmPassword1 has accepted the
''' basic-mode password. It edits the basic-mode values that WriteBasicMode sends: the enable, the
''' rev limit bump, three fuel and three ignition trims and the idle rpm adder.
''' </summary>
Public Class frmBasic

    Private windowNumber As Integer = frmBasicWindowNumber
    Private setupFlag As Boolean

    ' Grid rows: fuel trim in percent (tenths in the unit), ignition trim in degrees (tenths).
    Private Const FUEL_ROW As Integer = 0
    Private Const IGNITION_ROW As Integer = 1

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
        updateRpm()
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
            .RowCount = 2
            .ColumnCount = 3
            For col As Integer = 0 To 2
                .Columns(col).Width = 75
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .Item(col, FUEL_ROW).Value = (engineData.basicModeFuelArray(col) / 10).ToString("F1")
                .Item(col, IGNITION_ROW).Value = EcuUnitsToAngle(engineData.basicModeIgnitionArray(col)).ToString("F1")
            Next
            .Visible = True
        End With
        EnableCheckBox.Checked = (engineData.basicModeEnable <> 0)
        RevLimitBox.myValue = engineData.basicModeRevLimitBump
        RevLimitBox.Text = RevLimitBox.myValue.ToString(RevLimitBox.myFormat)
        IdleRpmBox.myValue = engineData.basicModeIdleRpmAdder
        IdleRpmBox.Text = IdleRpmBox.myValue.ToString(IdleRpmBox.myFormat)
    End Sub

    ''' <summary>
    ''' Called from the main timer: the live rpm and the trims the unit applies now.
    ''' </summary>
    Public Sub updateRpm()
        RpmLabel.Text = "RPM " & realTimeData.rpm.cal.ToString("F0") & _
            "    Fuel Trim " & (realTimeData.basicModeFuelComp / 10).ToString("F1") & " %" & _
            "    Ignition Trim " & EcuUnitsToAngle(realTimeData.basicModeIgnitionComp).ToString("F1") & " Deg"
    End Sub

    ''' <summary>
    ''' Switches the program in or out of basic mode (SetupBasicMode), then sends the values.
    ''' </summary>
    Private Sub EnableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        If setupFlag Then Exit Sub
        frmMain.SetupBasicMode(EnableCheckBox.Checked)
        frmEthernet.WriteBasicMode()
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim value As Single
        Try
            value = CSng(Grid.Item(e.ColumnIndex, e.RowIndex).Value)
        Catch
            value = 0
        End Try
        If e.RowIndex = FUEL_ROW Then
            value = Math.Max(Math.Min(value, 50), -50)
            engineData.basicModeFuelArray(e.ColumnIndex) = CShort(value * 10)
            Grid.Item(e.ColumnIndex, e.RowIndex).Value = (engineData.basicModeFuelArray(e.ColumnIndex) / 10).ToString("F1")
        Else
            value = Math.Max(Math.Min(value, 10), -10)
            engineData.basicModeIgnitionArray(e.ColumnIndex) = AngleToEcuUnits(value)
            Grid.Item(e.ColumnIndex, e.RowIndex).Value = EcuUnitsToAngle(engineData.basicModeIgnitionArray(e.ColumnIndex)).ToString("F1")
        End If
        frmEthernet.WriteBasicMode()
    End Sub

    Private Sub RevLimitBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles RevLimitBox.LostFocus
        Dim temp As Byte = CByte(RevLimitBox.myValue)
        If engineData.basicModeRevLimitBump <> temp Then
            engineData.basicModeRevLimitBump = temp
            frmEthernet.WriteBasicMode()
        End If
    End Sub

    Private Sub IdleRpmBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles IdleRpmBox.LostFocus
        Dim temp As Short = CShort(IdleRpmBox.myValue)
        If engineData.basicModeIdleRpmAdder <> temp Then
            engineData.basicModeIdleRpmAdder = temp
            frmEthernet.WriteBasicMode()
        End If
    End Sub

End Class
