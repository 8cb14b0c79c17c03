''' <summary>
''' Each setup window's write path against the ECU stand-in: a value changed as the window changes
''' it, written with the window's write call, comes back when the unit is loaded again.
''' </summary>
<Collection("ecu")>
Public Class ExistingWindowsTests
    ''' <summary>
    ''' Shared collection fixture; every test here reconnects before it reads or writes.
    ''' </summary>
    Private ReadOnly ecu As EcuStandIn

    Public Sub New(ByVal ecu As EcuStandIn)
        Me.ecu = ecu
    End Sub

    ' Sets (v given) or reads the value the window edits, or writes it (write = True).
    Private Function Field(ByVal window As String, Optional ByVal v As Object = Nothing, Optional ByVal write As Boolean = False) As Integer
        With engineData
            ' Each case pairs one field with the write call that carries it. Accel, Cylinder and
            ' Yfz all go out in the setup block.
            Select Case window
                Case "Accel"
                    ' A VB True converts to -1, so the negation gives 1 for a successful write and
                    ' 0 for a failed one; the test compares the result with 1.
                    If write Then Return -CInt(frmEthernet.WriteSetupBlock())
                    If v IsNot Nothing Then .decelFuelCompRpmDelta = v
                    Return .decelFuelCompRpmDelta
                Case "Cylinder"
                    If write Then Return -CInt(frmEthernet.WriteSetupBlock())
                    If v IsNot Nothing Then .cylinderCompIgnitionArray(7) = v
                    Return .cylinderCompIgnitionArray(7)
                Case "Yfz"
                    If write Then Return -CInt(frmEthernet.WriteSetupBlock())
                    If v IsNot Nothing Then .yfzConfig = v
                    Return .yfzConfig
                Case "Tables"
                    If write Then Return -CInt(frmEthernet.WriteTableArrays())
                    If v IsNot Nothing Then arrayData.loadArray(25) = v
                    Return arrayData.loadArray(25)
                Case "Lambda"
                    If write Then Return -CInt(frmEthernet.WriteLambda())
                    If v IsNot Nothing Then .lambdaMaxRpm = v
                    Return .lambdaMaxRpm
                Case "CompA"
                    If write Then Return -CInt(frmEthernet.WriteCompA(3))
                    If v IsNot Nothing Then .comp(3).array(3, 7) = v
                    Return .comp(3).array(3, 7)
                Case "Pwm"
                    If write Then Return -CInt(frmEthernet.WritePwm(5))
                    If v IsNot Nothing Then .pwm(5).array(7, 7) = v
                    Return .pwm(5).array(7, 7)
                Case "PwmOutput"
                    If write Then Return -CInt(frmEthernet.WriteDigitalArrays())
                    If v IsNot Nothing Then .digitalOutputValues(19) = v
                    Return .digitalOutputValues(19)
                Case "Iac"
                    If write Then Return -CInt(frmEthernet.WriteIdle())
                    If v IsNot Nothing Then .iacStartTime = v
                    Return .iacStartTime
                Case "User"
                    If write Then Return -CInt(frmEthernet.WriteUserArrays(6))
                    If v IsNot Nothing Then .user(6).channelArray(16) = v
                    Return .user(6).channelArray(16)
                Case "Analog"
                    If write Then Return -CInt(frmEthernet.WriteAnalogArrays())
                    If v IsNot Nothing Then .analogCutPoints(3, 1) = v
                    Return .analogCutPoints(3, 1)
                Case "Extra"
                    If write Then Return -CInt(frmEthernet.WriteExtra())
                    If v IsNot Nothing Then .SIextraS(7) = v
                    Return .SIextraS(7)
            End Select
        End With
        ' An unknown window name does nothing and gives 0.
        Return 0
    End Function

    <Theory>
    <InlineData("Accel")>
    <InlineData("Cylinder")>
    <InlineData("Yfz")>
    <InlineData("Tables")>
    <InlineData("Lambda")>
    <InlineData("CompA")>
    <InlineData("Pwm")>
    <InlineData("PwmOutput")>
    <InlineData("Iac")>
    <InlineData("User")>
    <InlineData("Analog")>
    <InlineData("Extra")>
    Public Sub AWindowsWriteComesBackOnAFreshLoad(ByVal window As String)
        Assert.True(ecu.Connect())
        Dim before As Integer = Field(window)
        Field(window, 99)
        Assert.Equal(1, Field(window, , True))
        ' Overwriting memory with 1 means 99 can only come back from the unit on the reload.
        Field(window, 1)
        Assert.True(ecu.Connect())
        Assert.Equal(99, Field(window))
        Field(window, before)
        Field(window, , True)
    End Sub
End Class
