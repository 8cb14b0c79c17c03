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

        frmGlobal.arrayData.infoString = ""
        Assert.True(ecu.Connect())
        window.SetupWindow()
        Assert.Equal("Cam +2, race fuel", window.Controls(0).Text)
        window.Dispose()
    End Sub
End Class
