<Collection("ecu")>
Public Class EcuTests
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    <Fact>
    Public Sub FindTheEcuLoadsTheUnitsDataAndPollsItLive()
        Assert.True(ecu.Connect())
        Assert.Equal("127.0.0.1", frmGlobal.myIpAddress)
        Assert.True(frmEthernet.checkForValidVersion())
        Assert.True(frmGlobal.engineData.minOpenTime >= 100)
        Assert.NotEqual(frmGlobal.engineData.ignitionAngleMax, frmGlobal.engineData.ignitionAngleMin)
        Assert.True(frmEthernet.ReadRealTimeData())
        Dim firstRpm As Single = frmGlobal.realTimeData.rpm.cal
        Threading.Thread.Sleep(600)
        Assert.True(frmEthernet.ReadRealTimeData())
        Assert.NotEqual(firstRpm, frmGlobal.realTimeData.rpm.cal)
    End Sub

    <Fact>
    Public Sub AWrittenFuelCellIsReadBack()
        Assert.True(ecu.Connect())
        frmGlobal.arrayData.fuel.raw(3, 4) = 77
        Assert.True(frmEthernet.WriteFuelArray(4, 4, 3, 3))
        ' Zeroing the cell in memory means 77 can only come from the unit.
        frmGlobal.arrayData.fuel.raw(3, 4) = 0
        Assert.True(frmEthernet.ReadFuelArray())
        Assert.Equal(77, CInt(frmGlobal.arrayData.fuel.raw(3, 4)))
    End Sub
End Class
