<Collection("ecu")>
Public Class TuningWindowsTests
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    <Fact>
    Public Sub TheBasicModePasswordTheUnitHoldsIsCheckedByFrmPassword1()
        Assert.True(ecu.Connect())
        ' A 16-byte buffer with "tune" at the start is written to the unit. The local copy is then
        ' cleared and Connect runs again, so the password frmPassword1 checks has been read back
        ' from the unit.
        frmGlobal.engineData.basicModePassword = New Byte(15) {}
        Text.Encoding.ASCII.GetBytes("tune").CopyTo(frmGlobal.engineData.basicModePassword, 0)
        Assert.True(frmEthernet.WriteSetupBlock())
        Array.Clear(frmGlobal.engineData.basicModePassword, 0, 16)
        Assert.True(ecu.Connect())

        Dim dialog As New frmPassword1
        dialog.Show()
        dialog.PasswordBox.Text = "tuna"
        dialog.OkButton.PerformClick()
        ' A near-miss password must leave basicModeFlag unset before the right one is tried.
        Assert.False(frmGlobal.basicModeFlag)
        dialog.PasswordBox.Text = "tune"
        dialog.OkButton.PerformClick()
        Assert.True(frmGlobal.basicModeFlag)

        Array.Clear(frmGlobal.engineData.basicModePassword, 0, 16)
        frmEthernet.WriteSetupBlock()
    End Sub

    <Fact>
    Public Sub AFuelAngleRaisedFromTheToolbarIsBackAfterAFreshLoad()
        Assert.True(ecu.Connect())
        Dim window As frmFuelAngle = garraLio.My.MyProject.Forms.frmFuelAngle
        window.SetupWindow()
        Dim before As Short = frmGlobal.engineData.fuelAngleArray(3)
        window.Grid.ClearSelection()
        window.Grid.Item(3, 0).Selected = True
        ' Column 3 of row 0 is the only selected cell, so ModifyGrid(5, 1) changes just that
        ' entry; the assertion expects it to rise by 50, e.g. 120 becomes 170.
        window.ModifyGrid(5, 1)
        frmGlobal.engineData.fuelAngleArray(3) = 0
        Assert.True(ecu.Connect())
        Assert.Equal(before + 50, CInt(frmGlobal.engineData.fuelAngleArray(3)))
        window.Close()
    End Sub
    <Fact>
    Public Sub EnterOnAnEditedTemperatureAxisCellOfACompensationWindowWritesIt()
        Assert.True(ecu.Connect())
        Dim window As New frmCompA(0)
        window.SetupWindow()
        CType(window.Controls(3), CheckBox).Checked = True
        ' The control indexes follow the window's layout order, so moving a control on the form
        ' breaks these lookups.
        Dim tempGrid As DataGridView = window.Controls(2).Controls(0)
        tempGrid.Focus()
        tempGrid.CurrentCell = tempGrid.Item(7, 0)
        tempGrid.BeginEdit(True)
        tempGrid.EditingControl.Text = "180"
        TablesTests.Press(tempGrid, Keys.Enter)
        Assert.False(tempGrid.IsCurrentCellInEditMode)
        ' Enter must commit the edit and leave the current cell on column 7 instead of moving on.
        Assert.Same(tempGrid.Item(7, 0), tempGrid.CurrentCell)
        frmGlobal.engineData.comp(0).tempArray(7) = 0
        Assert.True(frmEthernet.ReadCompA(0))
        Assert.Equal(frmGlobal.TemperatureToEcuUnits(180), frmGlobal.engineData.comp(0).tempArray(7))
        ' text that is no number keeps the breakpoint the cell had
        tempGrid.BeginEdit(True)
        tempGrid.EditingControl.Text = "x"
        TablesTests.Press(tempGrid, Keys.Enter)
        Assert.True(frmEthernet.ReadCompA(0))
        Assert.Equal(frmGlobal.TemperatureToEcuUnits(180), frmGlobal.engineData.comp(0).tempArray(7))
        window.Dispose()
    End Sub

    <Fact>
    Public Sub AnAnalogInputCellLeftEmptyKeepsTheValueItHad()
        Assert.True(ecu.Connect())
        Dim window = garraLio.My.MyProject.Forms.frmAnalog
        Dim before = frmGlobal.engineData.analogInputType(0)
        frmGlobal.engineData.analogInputType(0) = ANALOG_INPUT_TYPE_FUEL
        ' Setting the type to fuel at 100 percent gives the cell a known value that an empty entry
        ' must keep.
        frmGlobal.engineData.analogInputArray(0, 4) = PercentToEcuUnits(100)
        window.SetupWindow()
        Dim g As DataGridView = GetType(frmAnalog).GetField("Grid", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(window)(0)
        g.Focus()
        g.CurrentCell = g.Item(4, 0)
        g.BeginEdit(True)
        g.EditingControl.Text = ""
        TablesTests.Press(g, Keys.Enter)
        Assert.Equal(CInt(PercentToEcuUnits(100)), CInt(frmGlobal.engineData.analogInputArray(0, 4)))
        ' The cell must show the kept value again, formatted to one decimal.
        Assert.Equal("100.0", g.Item(4, 0).Value)
        frmGlobal.engineData.analogInputType(0) = before
        frmEthernet.WriteAnalogArrays()
        window.Close()
    End Sub

    <Fact>
    Public Sub AnRpmLimitTypedPastWhatTheUnitHoldsIsWrittenAsTheHighestItHolds()
        Assert.True(ecu.Connect())
        Dim before = frmGlobal.engineData.lambdaMaxRpm
        Dim window As New frmLambda()
        window.SetupWindow()
        ' The private text-box array is read by reflection and indexed with the lambda RPM-limit
        ' constant.
        Dim box As MyTextBox = GetType(frmLambda).GetField("myText", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(window)(frmGlobal.LAMBDA_MAX_RPM)
        box.Text = "33000"
        ' Calling OnLostFocus directly commits the text as leaving the box would, without moving
        ' focus.
        GetType(MyTextBox).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
        Assert.True(ecu.Connect())
        ' 33000 does not fit a Short, so the unit is expected to hold 32767.
        Assert.Equal(Short.MaxValue, frmGlobal.engineData.lambdaMaxRpm)
        frmGlobal.engineData.lambdaMaxRpm = before
        frmEthernet.WriteLambda()
        window.Dispose()
    End Sub

    <Fact>
    Public Sub TheCompensationAndPwmWindowsShowEveryAxisCell()
        Assert.True(ecu.Connect())
        Dim comp As New frmCompA(1)
        comp.SetupWindow()
        ' DisplayedRowCount(False) counts only fully visible rows, so 4 means every axis cell fits
        ' without scrolling.
        Assert.Equal(4, CType(comp.Controls(1).Controls(0), DataGridView).DisplayedRowCount(False))
        Assert.Equal(8, CType(comp.Controls(2).Controls(0), DataGridView).DisplayedColumnCount(False))
        Dim pwm As New frmPwm(0)
        pwm.SetupWindow()
        Assert.Equal(8, CType(pwm.Controls(1).Controls(0), DataGridView).DisplayedRowCount(False))
        Assert.Equal(8, CType(pwm.Controls(2).Controls(0), DataGridView).DisplayedColumnCount(False))
        comp.Dispose()
        pwm.Dispose()
    End Sub
End Class
