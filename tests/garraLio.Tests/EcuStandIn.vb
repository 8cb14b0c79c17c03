''' <summary>
''' Points the program's settings at the ECU stand-in (stubs/ecu) on this machine, starts it, and
''' sets the program up as its start does, once for every test class that shares it.
''' </summary>
Public Class EcuStandIn
    Implements IDisposable

    Private ReadOnly standIn As Process

    Public Sub New()
        garraLio.My.MySettings.Default("EcuDirectAddress") = "127.0.0.1"
        garraLio.My.MySettings.Default("EcuNetworkAddress") = "127.0.0.1"
        garraLio.My.MySettings.Default("EcuPort") = 47100
        Dim root As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(EcuStandIn).Assembly.Location), "..", "..", "..", "..", ".."))
        Dim exe As String = Path.Combine(root, "stubs", "ecu", "bin", "Debug", "net48", "ecu.exe")
        Dim info As New ProcessStartInfo("mono", """" & exe & """ " & garraLio.My.Settings.EcuPort)
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        standIn = Process.Start(info)
        AddHandler standIn.OutputDataReceived, Sub(s, e) Return
        AddHandler standIn.ErrorDataReceived, Sub(s, e) Return
        standIn.BeginOutputReadLine()
        standIn.BeginErrorReadLine()
        Threading.Thread.Sleep(1500)
        garraLio.My.MyProject.Forms.frmMain.SetupProgram()
    End Sub

    ' Searches directly for the unit and loads everything from it.
    Public Function Connect() As Boolean
        frmGlobal.myIpPort = frmGlobal.PORT_LOCAL
        frmGlobal.ecuOnline = True
        Return frmEthernet.FindTheEcu(False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not standIn.HasExited Then standIn.Kill()
        garraLio.My.MyProject.Forms.frmMain.Dispose()
    End Sub
End Class

<CollectionDefinition("ecu")>
Public Class EcuCollection
    Implements ICollectionFixture(Of EcuStandIn)
End Class
