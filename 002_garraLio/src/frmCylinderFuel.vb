''' <summary>
''' Cylinder compensation - fuel (window 68): per cylinder a fuel trim in percent at four input
''' points (rpm, TPS or MAP, chosen by cylinderCompFuelType), plus the enable. WriteCylinderComp
''' sends them after each edit.
''' </summary>
Public Class frmCylinderFuel

    ''' <summary>
    ''' Set at declaration, so it is valid before SetupWindow; it picks this form's saveWindow entry
    ''' and the value put in windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer = frmCylinderFuelWindowNumber
    ''' <summary>
    ''' True only while SetupFrame runs. The check box and combo handlers return early then, because
    ''' setting Checked and SelectedIndex raises their events.
    ''' </summary>
    Private setupFlag As Boolean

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
        ' Cancelling and hiding keeps the instance and its grids for the next SetupWindow.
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
        ' Column locking follows the cylinder count computed each time the window opens.
        enableCylinderComp()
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
    ''' InputGrid holds the four input points; Grid the trims, a row per point and a column per
    ''' cylinder.
    ''' </summary>
    Private Sub SetupFrame()
        TypeComboBox.Items.Clear()
        TypeComboBox.Items.AddRange(cylinderCompFuelTypeArray)
        ' cylinderCompFuelType is used directly as the list index, so it must be below the number
        ' of entries in cylinderCompFuelTypeArray.
        TypeComboBox.SelectedIndex = engineData.cylinderCompFuelType
        EnableCheckBox.Checked = (engineData.cylinderCompFuelEnable <> 0)
        InputGrid.RowCount = 4
        InputGrid.ColumnCount = 1
        InputGrid.Columns(0).Width = 70
        InputGrid.Visible = True
        With Grid
            .RowCount = 4
            .ColumnCount = 8
            For col As Integer = 0 To 7
                ' One column per possible cylinder; sorting is off so a header click cannot
                ' reorder rows away from their InputGrid points.
                .Columns(col).Width = 52
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            .Visible = True
        End With
        LoadValues()
    End Sub

    Private Sub LoadValues()
        For row As Integer = 0 To 3
            ' Each input point is converted with the unit of the current type, so the same raw
            ' value reads differently after a type change.
            InputGrid.Item(0, row).Value = InputToDisplay(engineData.cylinderCompFuelInputArray(row)).ToString("F1")
            For col As Integer = 0 To 7
                ' Trims written by Grid_CellEndEdit are clamped to 0–200 %, so they are not
                ' negative when CUShort converts them.
                Grid.Item(col, row).Value = EcuUnitsToPercent(CUShort(engineData.cylinderCompFuelValueArray(row, col))).ToString("F1")
            Next
        Next
    End Sub

    ' Input points are rpm as they are, TPS in tenths of a percent, MAP in hundredths of a kPa.
    Private Function InputToDisplay(ByVal value As Short) As Single
        Select Case engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                ' A negative raw value is shown as 0 %, which keeps CUShort from overflowing.
                Return EcuUnitsToPercent(CUShort(Math.Max(value, 0)))
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                Return EcuUnitsToPressure(value)
            Case Else
                Return value
        End Select
    End Function

    Private Function DisplayToInput(ByVal value As Single) As Short
        Select Case engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                Return CShort(PercentToEcuUnits(Math.Max(Math.Min(value, 100), 0)))
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                Return PressureToEcuUnits(Math.Max(value, 0))
            Case Else
                ' Rpm is clamped to 0–20000, inside Short's range. CShort rounds halves to even,
                ' so 1500.5 stores 1500 and 1501.5 stores 1502.
                Return CShort(Math.Max(Math.Min(value, 20000), 0))
        End Select
    End Function

    ''' <summary>
    ''' Only the cylinders the engine has can be edited.
    ''' </summary>
    Public Sub enableCylinderComp()
        computeNumberOfCoilsAndInjectors()
        For col As Integer = 0 To 7
            ' With four cylinders, columns 4 to 7 become read-only and greyed while columns 0 to 3
            ' stay editable.
            Grid.Columns(col).ReadOnly = (col >= numberOfCoilsAndInjectors)
            Grid.Columns(col).DefaultCellStyle.BackColor = If(col >= numberOfCoilsAndInjectors, DISABLE_COLOR, Color.White)
        Next
    End Sub

    Private Sub EnableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        If setupFlag Then Exit Sub
        engineData.cylinderCompFuelEnable = If(EnableCheckBox.Checked, CByte(1), CByte(0))
        frmEthernet.WriteCylinderComp()
    End Sub

    Private Sub TypeComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TypeComboBox.SelectedIndexChanged
        ' SelectedIndex is -1 while the list is cleared or empty, and then there is no type to
        ' store.
        If setupFlag Or TypeComboBox.SelectedIndex < 0 Then Exit Sub
        engineData.cylinderCompFuelType = CByte(TypeComboBox.SelectedIndex)
        ' Input points are not converted to the new type. LoadValues shows the same raw numbers in
        ' the new unit, so a raw 500 shown as 500.0 rpm becomes 50.0 % under TPS.
        LoadValues()
        frmEthernet.WriteCylinderComp()
    End Sub

    Private Sub InputGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles InputGrid.CellEndEdit
        Dim value As Single
        Try
            value = CSng(InputGrid.Item(0, e.RowIndex).Value)
        Catch
            ' Unparsable text is stored as 0 rather than restored, and input points are not
            ' checked for order.
            value = 0
        End Try
        engineData.cylinderCompFuelInputArray(e.RowIndex) = DisplayToInput(value)
        ' A full reload shows the clamped, converted value back in the edited cell.
        LoadValues()
        frmEthernet.WriteCylinderComp()
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim value As Single
        Try
            value = CSng(Grid.Item(e.ColumnIndex, e.RowIndex).Value)
        Catch
            value = 0
        End Try
        ' Trims are limited to 0–200 %: typing 250 stores 200 and typing -5 stores 0.
        value = Math.Max(Math.Min(value, 200), 0)
        engineData.cylinderCompFuelValueArray(e.RowIndex, e.ColumnIndex) = CShort(PercentToEcuUnits(value))
        LoadValues()
        frmEthernet.WriteCylinderComp()
    End Sub

End Class
