''' <summary>
''' Starts the ECU stand-in (stubs/ecu) on the port that the tests' settings name, and the
''' program's globals, once for every test class that shares it.
''' </summary>
Public Class EcuStandIn
    Implements IDisposable

    Private ReadOnly standIn As Process

    Public Sub New()
        Dim root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))
        Dim exe As String = Path.Combine(root, "stubs", "ecu", "bin", "Debug", "net48", "ecu.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & garraLio.My.Settings.EcuPort)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        standIn = Process.Start(info)
        AddHandler standIn.OutputDataReceived, Sub(s, e) Return
        standIn.BeginOutputReadLine()
        Threading.Thread.Sleep(1500)
        frmGlobal.InitData()
    End Sub

    ' Searches directly for the unit and loads everything from it.
    Public Function Connect() As Boolean
        frmGlobal.myIpPort = frmGlobal.PORT_LOCAL
        frmGlobal.ecuOnline = True
        Return frmEthernet.FindTheEcu(False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not standIn.HasExited Then standIn.Kill()
    End Sub
End Class

<CollectionDefinition("ecu")>
Public Class EcuCollection
    Implements ICollectionFixture(Of EcuStandIn)
End Class
