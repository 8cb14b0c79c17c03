<Collection("ecu")>
Public Class TuningWindowsTests
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    <Fact>
    Public Sub TheBasicModePasswordTheUnitHoldsIsCheckedByFrmPassword1()
        Assert.True(ecu.Connect())
        frmGlobal.engineData.basicModePassword = New Byte(15) {}
        Text.Encoding.ASCII.GetBytes("tune").CopyTo(frmGlobal.engineData.basicModePassword, 0)
        Assert.True(frmEthernet.WriteSetupBlock())
        Array.Clear(frmGlobal.engineData.basicModePassword, 0, 16)
        Assert.True(ecu.Connect())

        Dim dialog As New frmPassword1
        dialog.Show()
        dialog.PasswordBox.Text = "tuna"
        dialog.OkButton.PerformClick()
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
        window.ModifyGrid(5, 1)
        frmGlobal.engineData.fuelAngleArray(3) = 0
        Assert.True(ecu.Connect())
        Assert.Equal(before + 50, CInt(frmGlobal.engineData.fuelAngleArray(3)))
        window.Close()
    End Sub
End Class
