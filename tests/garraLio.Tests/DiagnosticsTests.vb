''' <summary>
''' The diagnostics jobs against the ECU stand-in: output diagnostics, the trigger capture and its
''' .peDiag file, the data acquisition download and erase, the Test window, and ECU Diagnostics/Reset's
''' dump stopped with its Cancel. Needs a display (Xvfb); a timer answers each file dialog with
''' dialogFile and presses each message box's first button (OK, or Yes), keeping its text.
''' </summary>
<Collection("ecu")>
Public Class DiagnosticsTests
    Implements IDisposable

    ''' <summary>
    ''' The fixture shared by every class in the "ecu" collection; each test calls its Connect
    ''' before talking to the unit.
    ''' </summary>
    Private ReadOnly ecu As EcuStandIn
    ''' <summary>
    ''' The program's default frmMain instance, shared with the other test classes through My.Forms,
    ''' so its state carries over between them.
    ''' </summary>
    Private ReadOnly main As frmMain = garraLio.My.MyProject.Forms.frmMain
    ''' <summary>
    ''' A WinForms timer ticks on the UI thread, so it fires inside a modal dialog's message loop
    ''' too; that is how it answers dialogs that a blocked PerformClick has opened.
    ''' </summary>
    Private ReadOnly answer As New Timer With {.Interval = 50}
    ''' <summary>
    ''' Message box texts in the order they were first seen; tests read the newest with Last().
    ''' </summary>
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' Each test sets this before the click that opens a file dialog, and it stays in force until
    ''' it is changed again.
    ''' </summary>
    Private dialogFile As String

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
        ' Each tick looks at every visible form. A frmMsg has its text recorded and its first
        ' button clicked, and a form whose type is named DialogForm has dialogFile typed into its
        ' file name field and is accepted.
        AddHandler answer.Tick, Sub()
                                    ' ToList takes a snapshot, because a click closes a form and
                                    ' changes OpenForms while the loop runs.
                                    For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                        Dim box = TryCast(f, frmMsg)
                                        If box IsNot Nothing Then
                                            ' Tag marks a box as already recorded, so a box still
                                            ' visible at the next 50 ms tick is not added to
                                            ' messages twice.
                                            If box.Tag Is Nothing Then messages.Add(box.myMessageString)
                                            box.Tag = True
                                            box.Button1.PerformClick()
                                        ElseIf f.GetType().Name = "DialogForm" Then
                                            ' The file name field is found as the first combo box
                                            ' under the dialog that is editable (DropDown style);
                                            ' First throws if the dialog has none.
                                            All(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = dialogFile
                                            CType(f.AcceptButton, Button).PerformClick()
                                        End If
                                    Next
                                End Sub
        answer.Start()
        ' The diagnostics windows are opened through main, so it must be on screen before any test
        ' runs.
        If Not main.Visible Then main.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disabling main's Timer1 here as well keeps it from firing after this class's tests are
        ' done, since main is shared with other classes.
        answer.Stop()
        main.Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Depth-first, pre-order walk: each child is yielded before its own descendants, and c itself
    ''' is never yielded. The recursion is as deep as the control nesting.
    ''' </summary>
    Private Iterator Function All(ByVal c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each grand In All(child)
                Yield grand
            Next
        Next
    End Function

    ''' <summary>
    ''' Returns the clicked button so the caller can read its state afterwards, such as its
    ''' BackColor as a check result. First throws if no button under parent has exactly this text.
    ''' </summary>
    Private Function Click(ByVal parent As Control, ByVal text As String) As Button
        Dim b = All(parent).OfType(Of Button)().First(Function(x) x.Text = text)
        b.PerformClick()
        Return b
    End Function

    <Fact>
    Public Sub OutputsWrittenAreReportedByTheNextRealTimeRead()
        Assert.True(ecu.Connect())
        ' The other fire groups are zeroed so that only the digital output pattern 4 is sent.
        diagnosticFireInjector = 0 : diagnosticFireCoil = 0 : diagnosticFireDigital2 = 0
        diagnosticFireDigital1 = 4
        diagnosticDigitalOutputOnTime = 300
        Assert.True(frmEthernet.WriteDiagnosticOutputs())
        Assert.True(frmEthernet.ReadRealTimeData())
        Assert.Equal(4, CInt(realTimeData.output1Status))
        ' Clearing the flag and writing again must bring the status back to 0, so the status
        ' follows the latest write and is not latched.
        diagnosticFireDigital1 = 0
        Assert.True(frmEthernet.WriteDiagnosticOutputs())
        Assert.True(frmEthernet.ReadRealTimeData())
        Assert.Equal(0, CInt(realTimeData.output1Status))
    End Sub

    <Fact>
    Public Sub ATriggerCaptureSavedAsPeDiagComesBackWhenOpened()
        Dim fileA = Path.Combine(Path.GetTempPath(), "garraLioA.peDiag"), fileB = Path.Combine(Path.GetTempPath(), "garraLioB.peDiag")
        ' Deleting the files first keeps leftovers from an earlier run from satisfying the size
        ' and equality checks.
        File.Delete(fileA) : File.Delete(fileB)
        Assert.True(ecu.Connect())
        main.OpenTriggerDiagnostics()
        Dim trigger As frmTriggerDiagnostics = garraLio.My.MyProject.Forms.frmTriggerDiagnostics
        trigger.menuGet.PerformClick()
        dialogFile = fileA
        trigger.menuSaveData.PerformClick()
        ' Another capture takes its place before the file is opened.
        trigger.menuGet.PerformClick()
        ' dialogFile still holds fileA here, so the open dialog loads the first capture over the
        ' second, and saving that to fileB must give the same bytes.
        trigger.menuReadData.PerformClick()
        dialogFile = fileB
        trigger.menuSaveData.PerformClick()
        trigger.Close()
        ' The size floor rules out two empty or header-only saves comparing equal.
        Assert.True(New FileInfo(fileA).Length > 1000)
        Assert.Equal(File.ReadAllBytes(fileA), File.ReadAllBytes(fileB))
    End Sub

    <Fact>
    Public Sub ALogDownloadsPageByPageToCsvAndEraseAnsweredYesEmptiesTheDirectory()
        Assert.True(ecu.Connect())
        Assert.True(frmEthernet.DataAcqStartStop())
        Threading.Thread.Sleep(300)
        Assert.True(frmEthernet.DataAcqStartStop())
        main.OpenDataAcquisition()
        Dim acq As frmDataAcquisition = garraLio.My.MyProject.Forms.frmDataAcquisition
        acq.UpdateStatus()
        acq.GetDirectoryButton.PerformClick()
        ' The directory read fills acq.List, and the last entry listed is the one downloaded.
        acq.List.SelectedIndex = acq.List.Items.Count - 1
        dialogFile = Path.Combine(Path.GetTempPath(), "garraLioLog.csv")
        ' The old CSV is removed so the lines read next can only come from this download.
        File.Delete(dialogFile)
        ' The test reads the file right after this click, so it expects the download to have
        ' finished and the success box to have been answered by then.
        acq.GetFileButton.PerformClick()
        Dim lines = File.ReadAllLines(dialogFile)
        Assert.StartsWith("Time (sec),", lines(0))
        ' More than two lines means the header plus at least two data rows.
        Assert.True(lines.Length > 2)
        Assert.StartsWith("File Transfer Success!", messages.Last())
        acq.UpdateStatus()
        ' The timer answers the confirmation with its first button, Yes, so the erase goes ahead.
        acq.EraseFilesButton.PerformClick()
        Assert.Equal("Are you sure you want to erase all data?", messages.Last())
        acq.GetDirectoryButton.PerformClick()
        acq.Close()
        ' The list keeps its items after Close, so the result of the directory read after the
        ' erase can still be checked.
        Assert.Equal("No Files Found", acq.List.Items(0))
    End Sub

    <Fact>
    Public Sub TheTestWindowFindsTheUnitAndChecksAnInjectorAgainstItsSavedProfile()
        Dim here = Environment.CurrentDirectory
        ' The injector profiles inj0_0 and inj0 are used by relative name, so the working folder
        ' is moved to temp. Finally restores it, so other tests' relative paths are unaffected.
        Environment.CurrentDirectory = Path.GetTempPath()
        Try
            ' With both profiles gone, the first check starts without any limits.
            File.Delete("inj0_0") : File.Delete("inj0")
            Assert.True(ecu.Connect())
            Dim test As frmTest = garraLio.My.MyProject.Forms.frmTest
            test.Show()
            Click(test, "Find ECU")
            ' Single also fails the test if the window holds more or fewer than one text box.
            Assert.StartsWith("Online", All(test).OfType(Of TextBox)().Single().Text)
            Dim injectors = All(test).OfType(Of MyFrameBox)().First(Function(x) x.Text = "Injector ")
            ' Before a profile is saved the check has no limits to read, and reports no data.
            test.setupCheckBox.Checked = False
            Assert.Equal(Color.Fuchsia, Click(injectors, "#1").BackColor)
            ' With Setup ticked the injector's trace is saved as a profile (inj0_0); the check reads
            ' limits from inj0, here the same trace as both minimum and maximum.
            test.setupCheckBox.Checked = True
            Click(injectors, "#1")
            ' SelectMany doubles each line in place, so a trace with lines a, b becomes a, a, b,
            ' b.
            File.WriteAllLines("inj0", File.ReadAllLines("inj0_0").SelectMany(Function(l) {l, l}))
            test.setupCheckBox.Checked = False
            ' The trace just saved lies within limits built from itself, so the check passes
            ' (Lime).
            Assert.Equal(Color.Lime, Click(injectors, "#1").BackColor)
            test.Close()
        Finally
            Environment.CurrentDirectory = here
        End Try
    End Sub

    <Fact>
    Public Sub TheDumpWritesTheDirectoryAndTheLogsPagesUntilCancel()
        Assert.True(ecu.Connect())
        Assert.True(frmEthernet.DataAcqStartStop())
        Threading.Thread.Sleep(300)
        Assert.True(frmEthernet.DataAcqStartStop())
        Dim reset As frmReset = garraLio.My.MyProject.Forms.frmReset
        reset.Show()
        ' The dump in dataAcquisitionDump runs until it is cancelled. This one-shot timer clicks
        ' Button4 after 400 ms, and the test relies on the dump letting that tick run while it is
        ' still busy.
        Dim cancel As New Timer With {.Interval = 400}
        AddHandler cancel.Tick, Sub()
                                    ' Stopping first makes the cancel click happen only once.
                                    cancel.Stop()
                                    reset.Button4.PerformClick()
                                End Sub
        cancel.Start()
        reset.dataAcquisitionDump()
        reset.Close()
        Dim lines = File.ReadAllLines(iniDirectory & "dataAcqDump.txt")
        ' The first token of the dump's first line is the value of directory entry 0.
        Assert.Equal(CStr(dataAcquisitionDirectory(0)), lines(0).Trim().Split(" "c)(0))
        Assert.True(dataAcquisitionDirectory(0) > 0 And dataAcquisitionDirectory(1) = &HFFFF)
        ' A line holding just "0" starts page 0, and the line after it must begin with the bytes
        ' AA 55.
        Dim page0 = Array.FindIndex(lines, Function(l) l.Trim() = "0")
        Assert.StartsWith("AA 55", lines(page0 + 1).Trim())
        Assert.Contains("Cancled", reset.dumpLabel.Text)
    End Sub
End Class
