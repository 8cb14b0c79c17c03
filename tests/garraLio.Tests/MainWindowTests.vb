''' <summary>
''' Clears the tables window's open flag and opens it through the Setup Tables menu. It then checks
''' that the flag is set again and that frmTables came up as an MDI child of frmMain.
''' </summary>
<Collection("ecu")>
Public Class MainWindowTests

    Public Sub New(ByVal ecu As EcuStandIn)
    End Sub

    <Fact>
    Public Sub AMenuClickOpensItsWindow()
        Dim main As frmMain = garraLio.My.MyProject.Forms.frmMain
        frmGlobal.saveWindow(frmGlobal.frmTablesWindowNumber).open = False
        main.MenuSetupTables.PerformClick()
        Assert.True(frmGlobal.saveWindow(frmGlobal.frmTablesWindowNumber).open)
        Assert.Same(main, garraLio.My.MyProject.Forms.frmTables.MdiParent)
    End Sub
End Class
