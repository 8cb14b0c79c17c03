<Collection("ecu")>
Public Class DisplayWindowsTests
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    <Fact>
    Public Sub TheDataWindowShowsEachLivePacketInTheCellOfItsValue()
        Assert.True(ecu.Connect())
        Dim window As New frmData
        window.SetupWindow()
        Dim cell As cellType = frmGlobal.realTimeData.rpm.cell
        Assert.Equal("RPM", window.Grid(cell.colLabel, cell.rowLabel).Value)

        Assert.True(frmEthernet.ReadRealTimeData())
        window.UpdateDataGrid()
        ' The data cell shows cal formatted with no decimals, so the value read and the grid text
        ' must agree exactly.
        Dim first As String = window.Grid(cell.colData, cell.rowData).Value
        Assert.Equal(frmGlobal.realTimeData.rpm.cal.ToString("0"), first)
        Threading.Thread.Sleep(600)
        Assert.True(frmEthernet.ReadRealTimeData())
        window.UpdateDataGrid()
        Assert.NotEqual(first, window.Grid(cell.colData, cell.rowData).Value)
        window.Dispose()
    End Sub

    <Fact>
    Public Sub NotesWrittenFromTheNotesWindowAreBackAfterAFreshLoad()
        Assert.True(ecu.Connect())
        Dim window As New frmNotes
        window.SetupWindow()
        Dim box As Windows.Forms.TextBox = window.Controls(0)
        box.Text = "Cam +2, race fuel"
        box.Modified = True
        window.WriteNotes()

        ' Clearing the in-memory notes means the text checked next can only come from the unit on
        ' reconnect.
        frmGlobal.arrayData.infoString = ""
        Assert.True(ecu.Connect())
        window.SetupWindow()
        Assert.Equal("Cam +2, race fuel", window.Controls(0).Text)
        window.Dispose()
    End Sub

    <Fact>
    Public Sub AnEnabledAirTempFuelCompensationShowsItsValueAtTheLiveAirTemperature()
        Assert.True(ecu.Connect())
        Dim c As compType = frmGlobal.engineData.comp(0)
        ' Column col gets the breakpoint for col*20 degrees and the factor 100+10*col percent in
        ' every load row. For example, column 2 is 40 degrees at 120 percent.
        For col As Integer = 0 To UBound(c.tempArray)
            c.tempArray(col) = frmGlobal.TemperatureToEcuUnits(col * 20)
            For row As Integer = 0 To UBound(c.loadArray)
                c.array(row, col) = frmGlobal.PercentToEcuUnits(100 + 10 * col)
            Next
        Next
        frmGlobal.engineData.fuelCompAirEnable = 1
        Assert.True(frmEthernet.WriteCompA(0))
        Assert.True(frmEthernet.ReadRealTimeData())
        Assert.True(frmEthernet.ReadRealFactorsData())
        ' The expectation treats tempArray as holding ten times air.cal.
        Dim x As Single = frmGlobal.realTimeData.air.cal * 10
        ' k is the last breakpoint at or below x. The test relies on x lying inside the table,
        ' since k = -1 or the last index would break the k + 1 lookups.
        Dim k As Integer = Array.FindLastIndex(c.tempArray, Function(t) t <= x)
        Dim expected As Single = c.array(0, k) + (c.array(0, k + 1) - c.array(0, k)) * (x - c.tempArray(k)) / (c.tempArray(k + 1) - c.tempArray(k))
        Assert.NotEqual(0, frmGlobal.compFactors.airTempFuelComp)
        ' Expected is interpolated along load row 0 between columns k and k+1. An x halfway
        ' between the two breakpoints gives the mean of their raw values, within plus or minus 5.
        Assert.InRange(frmGlobal.compFactors.airTempFuelComp, expected - 5, expected + 5)

        frmGlobal.engineData.fuelCompAirEnable = 0
        Assert.True(frmEthernet.WriteCompA(0))
        Assert.True(frmEthernet.ReadRealFactorsData())
        Assert.Equal(0, frmGlobal.compFactors.airTempFuelComp)
    End Sub
End Class
