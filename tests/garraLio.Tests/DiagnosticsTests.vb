''' <summary>
''' ECU Diagnostics/Reset against the ECU stand-in: a short log recorded through the data
''' acquisition calls, then the window's dump of the directory and pages, stopped with its Cancel.
''' </summary>
<Collection("ecu")>
Public Class DiagnosticsTests
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    <Fact>
    Public Sub TheDumpWritesTheDirectoryAndTheLogsPagesUntilCancel()
        Assert.True(ecu.Connect())
        Assert.True(frmEthernet.DataAcqStartStop())
        Threading.Thread.Sleep(300)
        Assert.True(frmEthernet.DataAcqStartStop())
        Dim reset As frmReset = garraLio.My.MyProject.Forms.frmReset
        reset.Show()
        Dim cancel As New Timer With {.Interval = 400}
        AddHandler cancel.Tick, Sub()
                                    cancel.Stop()
                                    reset.Button4.PerformClick()
                                End Sub
        cancel.Start()
        reset.dataAcquisitionDump()
        reset.Close()
        Dim lines = File.ReadAllLines(iniDirectory & "dataAcqDump.txt")
        Assert.Equal(CStr(dataAcquisitionDirectory(0)), lines(0).Trim().Split(" "c)(0))
        Assert.True(dataAcquisitionDirectory(0) > 0 And dataAcquisitionDirectory(1) = &HFFFF)
        Dim page0 = Array.FindIndex(lines, Function(l) l.Trim() = "0")
        Assert.StartsWith("AA 55", lines(page0 + 1).Trim())
        Assert.Contains("Cancled", reset.dumpLabel.Text)
    End Sub
End Class
