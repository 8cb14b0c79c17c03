''' <summary>
''' Drives the password and firmware load windows while a 200 ms timer running Answer plays the user
''' in every modal dialog. guess and asked are shared between each test and that handler: a test
''' sets guess before calling Connect, and asked records whether the password dialog came up. Each
''' test starts its own timer and disposes it at the end.
''' </summary>
<Collection("ecu")>
Public Class PasswordTests
    Private ReadOnly ecu As EcuStandIn
    Private guess As String
    Private asked As Boolean

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    ' Answers the program's modal dialogs as a user would: the password question with guess,
    ' a message box with its first button (OK / Yes).
    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        ' ToList snapshots the forms, since clicking closes one during the loop.
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf form Is frmGetPassword Then
                asked = True
                CType(form, frmGetPassword).PasswordBox.Text = guess
                CType(form, frmGetPassword).OkButton.PerformClick()
            ElseIf TypeOf form Is frmMsg AndAlso form.Visible Then
                CType(form, frmMsg).Button1.PerformClick()
            End If
        Next
    End Sub

    <Fact>
    Public Sub APasswordSetFromTheMenuIsAskedForAtTheNextFind()
        Dim answerer As New Timer With {.Interval = 200}
        AddHandler answerer.Tick, AddressOf Answer
        answerer.Start()
        Dim main = garraLio.My.MyProject.Forms.frmMain
        Assert.True(ecu.Connect())
        Dim dialog As New frmPassword
        dialog.Show()
        dialog.NewBox.Text = "tune"
        dialog.ConfirmBox.Text = "tune"
        dialog.SetButton.PerformClick()

        guess = "tuna"
        ' The result is not checked, because a wrong password is expected to leave the unit
        ' locked.
        ecu.Connect()
        Assert.True(asked)
        Assert.False(frmGlobal.passwordValidFlag)
        Assert.False(main.MenuFuel.Enabled)

        guess = "tune"
        ' With the right password the flag is set and the Fuel menu becomes enabled.
        Assert.True(ecu.Connect())
        Assert.True(frmGlobal.passwordValidFlag)
        Assert.True(main.MenuFuel.Enabled)

        dialog = New frmPassword
        dialog.Show()
        dialog.OldBox.Text = "tune"
        dialog.ClearButton.PerformClick()
        asked = False
        ' After the password is cleared, a find must not ask for it again.
        Assert.True(ecu.Connect())
        Assert.False(asked)
        answerer.Dispose()
    End Sub

    <Fact>
    Public Sub AFirmwareFileIsSentAndAnEmptyOneRefused()
        Dim answerer As New Timer With {.Interval = 200}
        AddHandler answerer.Tick, AddressOf Answer
        answerer.Start()
        Assert.True(ecu.Connect())
        ' GetTempFileName creates an empty file, so the first send is expected to be refused.
        Dim file As String = Path.GetTempFileName()
        Dim dialog As New frmLoad
        dialog.Show()
        dialog.FileBox.Text = file
        dialog.SendButton.PerformClick()
        Assert.Equal("The file is empty!", dialog.StatusLabel.Text)

        ' 1200 zero bytes, matching the byte count in the accepted status.
        IO.File.WriteAllBytes(file, New Byte(1199) {})
        dialog.SendButton.PerformClick()
        Assert.Equal("ECU accepted 1200 bytes", dialog.StatusLabel.Text)
        Assert.False(frmGlobal.ecuUpdateCodeFlag)
        dialog.Dispose()
        answerer.Dispose()
        IO.File.Delete(file)
    End Sub
End Class
