' Checks the engine setup held in shared globals for conflicting options and keeps the forms in
' step with changes. checkForConfigErrors compares injection, ignition, reference frame, trigger
' wheel, sync sensor and staging settings, and reads live status bits. It stores the resulting
' message text in configErrorString and shows or hides frmConfig, remembering the last text so the
' form is raised only when the message changes. checkForDisabledSensors turns off compensation
' flags whose sensor is absent and writes the setup back. The remaining subs push unit or name
' changes to whichever forms are visible, and resetInsAndOuts switches every input, output and
' user channel off before writing them.
Option Strict Off
Option Explicit On
Partial Module frmGlobal
#Region " Declarations "



#End Region


    ''' <summary>
    ''' Every shown path leaves returnB False, so the result is False each time; callers learn the
    ''' outcome through configErrorString and frmConfig.
    ''' </summary>
    Public Function checkForConfigErrors() As Boolean


        ' Leaving here skips all assignments below, so configErrorString, configErrorStringOld and
        ' the visibility of frmConfig keep their previous values.
        If okToCheckForErrorsFlag = False Then Exit Function
        Dim returnB As Boolean
        Dim errorStr As String
        errorStr = ""
        If ecuOnline Then
            ' Bit 0 of p2SystemStatus is read only while ecuOnline. For example, a status of &H80
            ' gives &H80 And &H1 = 0, so "Invalid Configuration" is added.
            If (realTimeData.p2SystemStatus And &H1) = 0 Then
                errorStr = errorStr & "Invalid Configuration" & vbCrLf
            End If
        End If
        ' A count of -1 skips the injection and ignition checks in this block. A count of 0 is
        ' accepted only when both fuel and ignition are set to none.
        If numberOfCoilsAndInjectors = -1 Then
            returnB = False
        ElseIf numberOfCoilsAndInjectors = 0 Then
            If engineData.injectionType = FUEL_SYSTEM_TYPE_NONE And engineData.ignitionType = IGNITION_SYSTEM_TYPE_NONE Then
            Else : errorStr = errorStr & "This configuration is not supported!" & vbCrLf
            End If
        Else
            ' Under a revolution frame, only sequential injection and sequential ignition are
            ' rejected. The other known types fall into empty Case branches and pass. An unknown
            ' value adds a numbered message that shows the raw type number.
            If engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION Then
                Select Case engineData.injectionType
                    Case FUEL_SYSTEM_TYPE_NONE
                    Case FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL
                    Case FUEL_SYSTEM_TYPE_SEQUENTIAL
                        errorStr = errorStr & "This injection type needs a cycle based reference frame! " & vbCrLf
                    Case FUEL_SYSTEM_TYPE_THROTTLE_BODY
                    Case FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL
                    Case Else
                        errorStr = errorStr & "checkForConfigError 1: " & engineData.injectionType & vbCrLf
                End Select
                Select Case engineData.ignitionType
                    Case IGNITION_SYSTEM_TYPE_NONE
                    Case IGNITION_SYSTEM_TYPE_WASTED_SPARK
                    Case IGNITION_SYSTEM_TYPE_DISTRIBUTOR
                    Case IGNITION_SYSTEM_TYPE_SEQUENTIAL
                        errorStr = errorStr & "This ignition type needs a cycle based reference frame!" & vbCrLf
                    Case Else
                        errorStr = errorStr & "checkForConfigError 2:" & engineData.ignitionType & vbCrLf
                End Select
            Else
            End If
        End If
        ' For the listed wheels with no sync sensor (type 0), only random sequential or no fuel is
        ' allowed, and only distributor or no ignition. Other wheels skip this check.
        Select Case engineData.triggerWheelType
            Case CRANK_WHEEL_TYPE_12_0, CRANK_WHEEL_TYPE_2_0, CRANK_WHEEL_TYPE_4_0, CRANK_WHEEL_TYPE_8_0, CRANK_WHEEL_TYPE_24_0, CRANK_WHEEL_TYPE_60_0
                If engineData.syncSensorType = 0 Then
                    If engineData.injectionType <> FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL And engineData.injectionType <> FUEL_SYSTEM_TYPE_NONE Then
                        errorStr = errorStr & "This configuration is only valid for random sequential or no fuel!" & vbCrLf
                    End If
                    If engineData.ignitionType <> IGNITION_SYSTEM_TYPE_NONE And engineData.ignitionType <> IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                        errorStr = errorStr & "This configuration is only valid for a distributor or no ignition! " & vbCrLf
                    End If
                End If
            Case Else
        End Select
        ' With a sync sensor fitted, sequential ignition on more than CYLINDER_TYPE_4 passes only
        ' if smartCoilEnable is above 0 or hardwareId is 5.
        If Not engineData.syncSensorType = 0 Then
            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL Then
                If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                    Dim testB As Boolean
                    testB = (engineData.smartCoilEnable > 0) Or (hardwareId = 5)
                    If testB Then
                    Else : errorStr = errorStr & "This configuration requires you to enable external coil drivers." & vbCrLf
                    End If
                End If
            Else
            End If
        Else
        End If
        ' Staging is refused when sequential or random sequential injection is used with more than
        ' CYLINDER_TYPE_4.
        If engineData.stagedEnable > 0 Then
            If engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL Or engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
                If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                    errorStr = errorStr & "Staged is not valid for this configration." & vbCrLf
                End If
            Else
            End If
        Else 'not using stage
        End If
        ' Bit 7 (&H80) of the status is tested whether or not ecuOnline is set.
        If (realTimeData.p2SystemStatus And &H80) = &H80 Then
            errorStr = errorStr & "System Overcurrent! All outputs disabled." & vbCrLf
        End If
        configErrorString = errorStr
        ' An empty text hides frmConfig on every call. A non-empty text re-shows and refreshes the
        ' form only when it differs from the previous call's text, so an unchanged message does
        ' not raise the form again.
        If configErrorString = "" Then
            frmConfig.Visible = False
        Else
            If configErrorString <> configErrorStringOld Then
                frmConfig.Visible = True
                frmConfig.updateMessage()
                frmConfig.BringToFront()
            End If
        End If
        ' This is stored on every path past the early exit, including when the text is empty. So a
        ' message that clears and later returns counts as new and shows the form again.
        configErrorStringOld = configErrorString
        checkForConfigErrors = returnB
    End Function

    ''' <summary>
    ''' Each compensation pair is switched off together, even if only one of its flags was 1.
    ''' WriteSetupBlock runs only when at least one pair changed.
    ''' </summary>
    Public Sub checkForDisabledSensors()

        Dim disabledB As Boolean = False

        ' The barometer counts as absent if either its type is none or its channel is 0.
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            If engineData.fuelCompBaroEnable = 1 Or engineData.ignitionCompBaroEnable = 1 Then
                engineData.fuelCompBaroEnable = 0
                engineData.ignitionCompBaroEnable = 0
                disabledB = True
            End If
        End If
        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            If engineData.fuelCompMapEnable = 1 Or engineData.ignitionCompMapEnable = 1 Then
                engineData.fuelCompMapEnable = 0
                engineData.ignitionCompMapEnable = 0
                disabledB = True
            End If
        End If
        If engineData.waterTempSensorType = 0 Then
            If engineData.fuelCompWaterEnable = 1 Or engineData.ignitionCompWaterEnable = 1 Then
                engineData.fuelCompWaterEnable = 0
                engineData.ignitionCompWaterEnable = 0
                disabledB = True
            End If
        End If
        If engineData.airTempSensorType = 0 Then
            If engineData.fuelCompAirEnable = 1 Or engineData.ignitionCompAirEnable = 1 Then
                engineData.fuelCompAirEnable = 0
                engineData.ignitionCompAirEnable = 0
                disabledB = True
            End If
        End If
        ' Unlike the pairs above, this step runs on every call whenever the channel is 0. It calls
        ' WriteLambda even if lambda was already off, and it does not affect disabledB.
        If engineData.lambdaSensorChannel = 0 Then
            engineData.lambdaEnable = 0
            WriteLambda()
            Debug.Print("LambdaControlDisabled")
        End If
        If disabledB Then
            WriteSetupBlock()
        End If
    End Sub
    ''' <summary>
    ''' Hidden forms are skipped. Only forms that are currently visible are refreshed.
    ''' </summary>
    Public Sub updateAllFormsWithTempUnits()

        If frmDataAcquisition.Visible Then frmDataAcquisition.updateValues()
        If frmLambda.Visible Then frmLambda.updateValues()
        If frmIac.Visible Then frmIac.updateUnits()
    End Sub
    Public Sub updateAllFormsWithPressureUnits()

        If frmAccel.Visible Then frmAccel.adjustLables()
        If frmTables.Visible Then frmTables.SetupWindow()
        If frmSetup.Visible Then frmSetup.InitRevLimitTab()
        If frmLambda.Visible Then frmLambda.updateValues()
        If frmDataAcquisition.Visible Then frmDataAcquisition.updateValues()
        If frmCompMap.Visible Then frmCompMap.loadData()
        Dim jjj As Integer
        ' Each compensation form in frmCompArray is redrawn with both its frame and its text, and
        ' only if it is visible.
        For jjj = 0 To UBound(frmMain.frmCompArray)
            If frmMain.frmCompArray(jjj).Visible Then
                frmMain.frmCompArray(jjj).updateFrame()
                frmMain.frmCompArray(jjj).UpdateText()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The arrays are cleared first and written to the unit next, so the visible forms refresh from
    ''' the written state. frmDigitalInput runs SetupWindow before UpdateForm.
    ''' </summary>
    Public Sub resetInsAndOuts()

        Debug.Print("Reset Ins and Outs")
        Dim iii As Integer
        For iii = 0 To UBound(engineData.digitalInputType)
            engineData.digitalInputType(iii) = DIGITAL_INPUT_TYPE_OFF
        Next
        For iii = 0 To UBound(engineData.digitalOutputType)
            engineData.digitalOutputType(iii) = DIGITAL_OUTPUT_TYPE_OFF
        Next
        For iii = 0 To UBound(engineData.analogCutChannel)
            engineData.analogCutChannel(iii) = 0
        Next
        For iii = 0 To UBound(engineData.user)
            engineData.user(iii).channel = USER_CHANNEL_NONE
        Next
        WriteDigitalArrays()
        WriteAnalogArrays()
        If frmDigitalInput.Visible Then frmDigitalInput.SetupWindow()
        If frmAnalog.Visible Then frmAnalog.updateWindow()
        If frmDigitalInput.Visible Then frmDigitalInput.UpdateForm()
        If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
    End Sub

    Public Sub updateDigitalInputNames()
        If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
        If frmDigitalInput.Visible Then frmDigitalInput.UpdateForm()
    End Sub
    Public Sub updateDigitalOutputNames()

        If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
        If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
        If frmOutputDiagnostics.Visible Then frmOutputDiagnostics.updateForm()
        If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
        Dim iii As Integer
        For iii = 0 To UBound(frmMain.frmPwmArray)
            If frmMain.frmPwmArray(iii).Visible Then frmMain.frmPwmArray(iii).updateForm()
        Next
        ' The PWM menu is rebuilt on every call, whether or not any PWM form is visible.
        frmMain.updatePwmMenu()
    End Sub
    Public Sub updateAllFormsWithLambdaUnits()

        ' Only a lambdaDisplayType of 0 gives "Lambda"; any other value, for example 1, gives
        ' "AFR".
        If engineData.lambdaDisplayType = 0 Then
            realTimeData.lambda.label = "Lambda"
        Else
            realTimeData.lambda.label = "AFR"
        End If
        If frmData.Visible Then frmData.SetupWindow()
        If frmLambda.Visible Then frmLambda.updateValues()
        If frmMain.frmDesiredLambdaGrid.Visible Then frmMain.frmDesiredLambdaGrid.SetupWindow()
    End Sub

End Module
