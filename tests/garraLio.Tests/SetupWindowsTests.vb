''' <summary>
''' The setup windows change engineData through their own controls and send it with the write that
''' carries it; a fresh load from the ECU stand-in brings the change back.
''' </summary>
<Collection("ecu")>
Public Class SetupWindowsTests
    ''' <summary>
    ''' Shared collection fixture; each test reconnects at the start and again at the end.
    ''' </summary>
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    ' The first control under parent (at any depth) of type T whose Tag is tag.
    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal tag As Object) As T
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso Object.Equals(c.Tag, tag) Then Return DirectCast(c, T)
            Dim inner As T = Find(Of T)(c, tag)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub SetupBlockEditsFromSetupEngineAndChannelSelectionAreLoadedBack()
        Assert.True(ecu.Connect())
        Dim setup As New frmSetup
        setup.InitTabs()
        Dim wheel As MyComboBox = Find(Of MyComboBox)(setup, "triggerWheelType")
        ' The new value always differs from the current one (13, or 17 when it is already 13), so
        ' the check cannot pass from the old value.
        Dim newWheel As Integer = If(frmGlobal.engineData.triggerWheelType = 13, 17, 13)
        wheel.SelectedIndex = newWheel
        Dim channels As New frmDataAcquisitionChannel
        channels.updateValues()
        ' The checkbox tagged 7 maps to bit &H80 of dataAcqSaveList(0), the bit asserted below.
        Dim mapRate As CheckBox = Find(Of CheckBox)(channels, 7)
        Dim wasOn As Boolean = mapRate.Checked
        mapRate.Checked = Not wasOn

        ' Zeroing both fields in memory means the values checked next must come from the unit.
        frmGlobal.engineData.triggerWheelType = 0
        frmGlobal.engineData.dataAcqSaveList(0) = 0
        Assert.True(ecu.Connect())
        Assert.Equal(newWheel, CInt(frmGlobal.engineData.triggerWheelType))
        Assert.Equal(Not wasOn, (frmGlobal.engineData.dataAcqSaveList(0) And &H80) <> 0)
    End Sub

    <Fact>
    Public Sub DigitalOutputUseAndBatteryCompensationAreLoadedBack()
        Assert.True(ecu.Connect())
        Dim outputs As New frmDigitalOutput
        outputs.reBuildCombo(2)
        Dim useCombo As MyComboBox = Find(Of MyComboBox)(outputs, 2)
        Dim newUse As Integer = If(frmGlobal.engineData.digitalOutputType(2) = 3, 5, 3)
        useCombo.SelectedIndex = newUse

        Dim comp As New frmComp
        comp.Show()
        comp.SetupWindow()
        Dim battery As MyOtherDataGridView = Find(Of MyOtherDataGridView)(comp, 0)
        battery.ClearSelection()
        ' Column 4 of row 0 is the cell that holds batteryFuelCompArray(4).
        battery.Item(4, 0).Selected = True
        Dim before As Single = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.batteryFuelCompArray(4))
        comp.ModifyGrid(0.5F, 2.0F)
        comp.Close()

        frmGlobal.engineData.digitalOutputType(2) = 0
        frmGlobal.engineData.batteryFuelCompArray(4) = 0
        Assert.True(ecu.Connect())
        Assert.Equal(newUse, CInt(frmGlobal.engineData.digitalOutputType(2)))
        ' The grid change multiplies by 2 and then adds 0.5, so 1.25 becomes 3.0; the comparison
        ' is to 2 decimal places.
        Assert.Equal(before * 2 + 0.5F, frmGlobal.EcuUnitsToTime(frmGlobal.engineData.batteryFuelCompArray(4)), 2)
    End Sub
End Class
