''' <summary>
''' Fuel Angle (window 50): the injection angle at each rpm point of the tables (fuelAngleArray,
''' one per arrayData.rpmArray entry). Cells are edited directly or with the main toolbar's add,
''' multiply and smooth (ModifyGrid, Smooth); WriteFuelAngleArrays sends the whole array.
''' </summary>
Public Class frmFuelAngle

    Private windowNumber As Integer = frmFuelAngleWindowNumber

    ' One row of angles in degrees under the rpm points (column headers from rpmLabels).
    Private Const ANGLE_ROW As Integer = 0
    Private Const ANGLE_MAX As Single = 720

    Private selectedColMin As Integer
    Private selectedColMax As Integer

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
        frmMain.SetupAddMultSmooth(windowNumber)
        setupGridMenuStrip()
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
        frmMain.SetupAddMultSmooth(0)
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

        setupGrids()
        updateValues()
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

    ''' <summary>
    ''' Builds the grid from the rpm axis and the stored angles. frmTables calls it again when the
    ''' rpm axis changes.
    ''' </summary>
    Public Sub setupGrids()
        With Grid
            .RowCount = 1
            .ColumnCount = UBound(engineData.fuelAngleArray) + 1
            .MyUnitFlag = 7
            .MyTypeFlag = 1
            .RowHeadersWidth = 50
            For col As Integer = 0 To .ColumnCount - 1
                .Columns(col).Width = 45
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .Item(col, ANGLE_ROW).Value = EcuUnitsToAngle(engineData.fuelAngleArray(col)).ToString("F1")
            Next
            .Visible = True
        End With
    End Sub

    ''' <summary>
    ''' Called from the main timer: marks the rpm points the unit is working between.
    ''' </summary>
    Public Sub updateValues()
        For col As Integer = 0 To Grid.ColumnCount - 1
            If col = realTimeData.lookupRpm1Fuel Or col = realTimeData.lookupRpm2Fuel Then
                Grid.Item(col, ANGLE_ROW).Style.BackColor = FuelArrayMarkerColor(0)
            Else
                Grid.Item(col, ANGLE_ROW).Style.BackColor = Color.White
            End If
        Next
    End Sub

    ''' <summary>
    ''' The context menu shows the factors of the main toolbar, as the table grids do.
    ''' </summary>
    Public Sub setupGridMenuStrip()
        MenuItemAdd.Text = "Add Selected         " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSubtract.Text = "Subtract Selected    " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemMultiply.Text = "Multiply Selected    " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemDivide.Text = "Divide Selected      " & Trim(frmMain.ToolStripMultDivideText.Text)
    End Sub

    ''' <summary>
    ''' The angle row's selected columns, from first to last; False when none is selected.
    ''' </summary>
    Private Function FindSelectedColumns() As Boolean
        selectedColMin = Grid.ColumnCount
        selectedColMax = -1
        For Each cell As DataGridViewCell In Grid.SelectedCells
            If cell.RowIndex = ANGLE_ROW Then
                selectedColMin = Math.Min(selectedColMin, cell.ColumnIndex)
                selectedColMax = Math.Max(selectedColMax, cell.ColumnIndex)
            End If
        Next
        Return selectedColMax >= 0
    End Function

    ''' <summary>
    ''' Clamps the angle to 0 to 720 degrees, stores it and shows the stored value.
    ''' </summary>
    Private Sub AdjustAngle(ByVal value As Single, ByVal col As Integer)
        value = Math.Max(Math.Min(value, ANGLE_MAX), 0)
        engineData.fuelAngleArray(col) = AngleToEcuUnits(value)
        Grid.Item(col, ANGLE_ROW).Value = EcuUnitsToAngle(engineData.fuelAngleArray(col)).ToString("F1")
    End Sub

    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multValue As Single)
        If Not FindSelectedColumns() Then Exit Sub
        For Each cell As DataGridViewCell In Grid.SelectedCells
            If cell.RowIndex = ANGLE_ROW Then
                AdjustAngle(EcuUnitsToAngle(engineData.fuelAngleArray(cell.ColumnIndex)) * multValue + addValue, cell.ColumnIndex)
            End If
        Next
        frmEthernet.WriteFuelAngleArrays()
    End Sub

    ''' <summary>
    ''' Straight line between the first and last selected angles.
    ''' </summary>
    Public Sub Smooth()
        If Not FindSelectedColumns() Then Exit Sub
        If selectedColMax = selectedColMin Then Exit Sub
        Dim minVal As Single = EcuUnitsToAngle(engineData.fuelAngleArray(selectedColMin))
        Dim maxVal As Single = EcuUnitsToAngle(engineData.fuelAngleArray(selectedColMax))
        Dim increment As Single = (maxVal - minVal) / (selectedColMax - selectedColMin)
        For col As Integer = selectedColMin To selectedColMax
            AdjustAngle(minVal + increment * (col - selectedColMin), col)
        Next
        frmEthernet.WriteFuelAngleArrays()
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim value As Single
        Try
            value = CSng(Grid.Item(e.ColumnIndex, e.RowIndex).Value)
        Catch
            value = EcuUnitsToAngle(engineData.fuelAngleArray(e.ColumnIndex))
        End Try
        AdjustAngle(value, e.ColumnIndex)
        frmEthernet.WriteFuelAngleArrays()
    End Sub

    Private Sub MenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click
        frmMain.AddMultiply(1)
    End Sub

    Private Sub MenuItemSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSubtract.Click
        frmMain.AddMultiply(2)
    End Sub

    Private Sub MenuItemMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemMultiply.Click
        frmMain.AddMultiply(3)
    End Sub

    Private Sub MenuItemDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDivide.Click
        frmMain.AddMultiply(4)
    End Sub

    Private Sub MenuItemSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmooth.Click
        frmMain.Smooth()
    End Sub

End Class
