Option Explicit On

Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ' ---------------------------------------------------------------------------------------
    ' Export CSV menu function. Exports all calibration tables
    ' ---------------------------------------------------------------------------------------
    Friend Sub ExportDataToCsvFile(ByVal fileName As String, ByVal fileType As Byte)

        Dim i As Integer
        Dim j As Integer
        Dim lastLoadCell As Integer

        Dim loadType As String
        Dim maxLoadIndex As Integer
        Dim maxRpmIndex As Integer

        ' set up the load name
        frmGlobal.SetupLoadLabels()

        ' set up the load type string
        If frmGlobal.engineData.loadType = 0 Then

            If frmGlobal.engineData.systemPressureType = 0 Then
                loadType = "MAP Psi"
            Else
                loadType = "MAP Kpa"
            End If
        Else
            loadType = "TPS Percent"
        End If

        ' open file for writing
        Using outputFile As New System.IO.StreamWriter(fileName)

            ' ----------------------------------
            ' Write fuel data
            ' ----------------------------------
            If fileType = 0 Or fileType = 1 Then

                ' write title
                outputFile.WriteLine("Fuel Table (ms)")

                ' write load name
                outputFile.WriteLine(loadType)

                ' write RPM
                outputFile.Write(", ")
                For i = 0 To UBound(frmGlobal.arrayData.fuel.cal, 1)
                    outputFile.Write(", " & frmGlobal.arrayData.rpmArray(i))
                Next i

                outputFile.WriteLine("")

                ' get last cell
                lastLoadCell = UBound(frmGlobal.arrayData.fuel.cal, 2)

                ' write to file
                For j = 0 To UBound(frmGlobal.arrayData.fuel.cal, 2)
                    outputFile.Write(", " & frmGlobal.arrayData.loadLabels(j))
                    For i = 0 To UBound(frmGlobal.arrayData.fuel.cal, 1)
                        outputFile.Write(", " & frmGlobal.EcuUnitsToFuelTime(frmGlobal.arrayData.fuel.raw(i, j)).ToString("F2"))
                    Next i

                    outputFile.WriteLine("")
                Next j

                outputFile.WriteLine("")
            End If
            ' ----------------------------------

            ' ----------------------------------
            ' Write ignition data
            ' ----------------------------------
            If fileType = 0 Or fileType = 2 Then

                ' write title
                outputFile.WriteLine("Ignition Table (deg)")

                ' write load name
                outputFile.WriteLine(loadType)

                ' write RPM
                outputFile.Write(", ")
                For i = 0 To UBound(frmGlobal.arrayData.ignition.cal, 1)
                    outputFile.Write(", " & frmGlobal.arrayData.rpmArray(i))
                Next i

                outputFile.WriteLine("")

                ' get last cell
                lastLoadCell = UBound(frmGlobal.arrayData.ignition.cal, 2)

                ' write to file
                For j = 0 To UBound(frmGlobal.arrayData.ignition.cal, 2)
                    outputFile.Write(", " & frmGlobal.arrayData.loadLabels(j))
                    For i = 0 To UBound(frmGlobal.arrayData.ignition.cal, 1)
                        outputFile.Write(", " & frmGlobal.EcuUnitsToIgnitionAngle(frmGlobal.arrayData.ignition.raw(i, j)).ToString("F1"))
                    Next i

                    outputFile.WriteLine("")
                Next j
            End If
            ' ----------------------------------

            ' ----------------------------------
            ' Write desired lambda data
            ' ----------------------------------
            If fileType = 0 Or fileType = 3 Then

                ' write title
                outputFile.WriteLine("Desired Lambda Table")

                ' write load name
                outputFile.WriteLine(loadType)

                ' write RPM
                outputFile.Write(", ")
                For i = 0 To UBound(frmGlobal.arrayData.desiredLambda.cal, 1)
                    outputFile.Write(", " & frmGlobal.arrayData.rpmArray(i))
                Next i

                outputFile.WriteLine("")

                ' get last cell
                lastLoadCell = UBound(frmGlobal.arrayData.desiredLambda.cal, 2)

                ' write to file
                For j = 0 To UBound(frmGlobal.arrayData.desiredLambda.cal, 2)
                    outputFile.Write(", " & frmGlobal.arrayData.loadLabels(j))
                    For i = 0 To UBound(frmGlobal.arrayData.desiredLambda.cal, 1)
                        outputFile.Write(", " & frmGlobal.EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(i, j)).ToString("F2"))
                    Next i

                    outputFile.WriteLine("")
                Next j
            End If
            ' ----------------------------------

            outputFile.Close()

        End Using

    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Export CSV file for fuel
    ' ---------------------------------------------------------------------------------------
    Private Sub ExportFuelMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportFuelMenu.Click
        Dim SaveFileDialog1 As New SaveFileDialog()

        SaveFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        SaveFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        SaveFileDialog1.AddExtension = True

        If SaveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then

            Dim fileName As String = SaveFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ExportDataToCsvFile(fileName, 1)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Export CSV file for ignition
    ' ---------------------------------------------------------------------------------------
    Private Sub ExportIgnitionMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportIgnitionMenu.Click

        Dim SaveFileDialog1 As New SaveFileDialog()

        SaveFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        SaveFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        SaveFileDialog1.AddExtension = True

        If SaveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim fileName As String = SaveFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ExportDataToCsvFile(fileName, 2)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Export CSV file for desired lambda
    ' ---------------------------------------------------------------------------------------
    Private Sub ExportDesiredLambdaMenu_Click(sender As Object, e As EventArgs) Handles ExportDesiredLambdaMenu.Click
        Dim SaveFileDialog1 As New SaveFileDialog()

        SaveFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        SaveFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        SaveFileDialog1.AddExtension = True

        If SaveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim fileName As String = SaveFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ExportDataToCsvFile(fileName, 3)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Import data from CSV file for FUEL
    ' ---------------------------------------------------------------------------------------
    Private Sub ImportFuelMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportFuelMenu.Click
        Dim OpenFileDialog1 As New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        OpenFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim fileName As String = OpenFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ImportDataFromCsvFile(fileName, 1)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Import data from CSV file for IGNITION
    ' ---------------------------------------------------------------------------------------
    Private Sub ImportIgnitionMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportIgnitionMenu.Click
        Dim OpenFileDialog1 As New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        OpenFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim fileName As String = OpenFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ImportDataFromCsvFile(fileName, 2)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Import data from CSV file for DESIRED LAMBDA
    ' ---------------------------------------------------------------------------------------
    Private Sub ImportDesiredLambdaMenu_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportDesiredLambdaMenu.Click
        Dim OpenFileDialog1 As New OpenFileDialog()

        OpenFileDialog1.InitialDirectory = frmGlobal.startUpDirectory
        OpenFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim fileName As String = OpenFileDialog1.FileName
            frmGlobal.startUpDirectory = Path.GetDirectoryName(fileName)
            ImportDataFromCsvFile(fileName, 3)
        End If
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Import data from CSV file
    ' ---------------------------------------------------------------------------------------
    Friend Sub ImportDataFromCsvFile(ByVal fileName As String, ByVal fileType As Byte)

        Dim maxLoadIndex As Integer
        Dim maxRpmIndex As Integer
        Dim result As Integer
        Dim i As Integer
        Dim k As Integer

        maxLoadIndex = UBound(frmGlobal.arrayData.fuel.cal, 1)
        maxRpmIndex = UBound(frmGlobal.arrayData.fuel.cal, 2)

        Dim loadScale(maxLoadIndex) As Single
        Dim rpmScale(maxRpmIndex) As Single
        Dim dataArray(maxLoadIndex, maxRpmIndex) As Single
        Dim loadArray(maxRpmIndex) As UInt16
        Dim rpmArray(maxLoadIndex) As UInt16
        Dim dataArrayRaw(maxLoadIndex, maxRpmIndex) As UInt16
        Dim words() As String

        Dim rpmOk As Boolean
        Dim loadOk As Boolean
        Dim testString As String
        Dim fileTypeString As String

        testString = ""

        Select Case fileType
            Case 1
                fileTypeString = "Fuel Table (ms)"

            Case 2
                fileTypeString = "Ignition Table (deg)"

            Case 3
                fileTypeString = "Desired Lambda Table"

            Case Else
                fileTypeString = ""
                myMsgBox("Unknown File Type: ", myMsgBoxType.critical)
        End Select

        Dim j As Integer = 0
        Dim fileOk As Boolean = False
        Dim labelsOk As Boolean = False

        If fileTypeString <> "" Then
            fileOk = True

            Dim line As String

            Try
                ' File Stream to read text file
                Using inputFile As New System.IO.StreamReader(fileName)

                    ' find type name
                    For i = 0 To maxRpmIndex + 3

                        ' read entire line of text data
                        line = inputFile.ReadLine()

                        ' split line
                        words = line.Split(","c)

                        ' look for title
                        If i = 0 Then
                            If words(0) = fileTypeString Then
                                labelsOk = True
                            End If
                        End If

                        ' get type of load
                        If i = 1 Then
                            testString = words(0)
                        End If

                        ' read in RPM 
                        If labelsOk Then
                            If i = 2 Then
                                If UBound(words) > maxLoadIndex + 1 Then
                                    For k = 0 To maxLoadIndex
                                        loadScale(k) = CSng(words(k + 2))
                                    Next k
                                Else
                                    labelsOk = False
                                End If
                            End If
                        End If

                        ' read in loads 
                        If labelsOk Then
                            If i > 2 Then
                                If UBound(words) > maxLoadIndex + 1 Then
                                    rpmScale(j) = CSng(words(1))

                                    For k = 0 To maxLoadIndex
                                        dataArray(k, j) = CSng(words(k + 2))
                                    Next k

                                    j = j + 1
                                Else
                                    labelsOk = False
                                End If
                            End If
                        End If

                    Next i
                End Using

            Catch
                fileOk = False
                myMsgBox("File Error!", myMsgBoxType.critical)
            End Try
        End If

        'Check data using modbus format.
        Dim checkValue As Integer
        Dim d As Integer
        Dim maxValue As Single
        ' The injector time range set for a fuel file is put back when the file is refused.
        Dim oldOpenTimeRangeType As Byte = frmGlobal.engineData.openTimeRangeType

        checkValue = 0
        If fileOk Then

            ' validate data
            If labelsOk Then

                ' copy arrays 
                For i = 0 To maxLoadIndex
                    rpmArray(i) = loadScale(i)
                Next i

                If testString = "MAP Kpa" Or testString = "MAP Psi" Then
                    For i = 0 To maxRpmIndex
                        loadArray(maxRpmIndex - i) = frmGlobal.PressureToEcuUnits(rpmScale(i))
                    Next i
                End If

                If testString = "TPS Percent" Then
                    For i = 0 To maxRpmIndex
                        loadArray(maxRpmIndex - i) = frmGlobal.PercentToEcuUnits(rpmScale(i))
                    Next i
                End If

                ' copy data
                Select Case fileType
                    Case 1

                        ' get max fuel value
                        maxValue = 0
                        For i = 0 To maxLoadIndex
                            For j = 0 To maxRpmIndex
                                If dataArray(i, j) > maxValue Then
                                    maxValue = dataArray(i, j)
                                End If
                            Next j
                        Next i

                        ' set injector time range
                        If maxValue <= 4.0 Then
                            frmGlobal.engineData.openTimeRangeType = 0
                        ElseIf maxValue <= 8.0 Then
                            frmGlobal.engineData.openTimeRangeType = 1
                        ElseIf maxValue <= 12.0 Then
                            frmGlobal.engineData.openTimeRangeType = 2
                        ElseIf maxValue <= 16.0 Then
                            frmGlobal.engineData.openTimeRangeType = 3
                        Else
                            frmGlobal.engineData.openTimeRangeType = 4
                        End If

                        ' copy data
                        For i = 0 To maxLoadIndex
                            For j = 0 To maxRpmIndex
                                dataArrayRaw(i, j) = frmGlobal.FuelTimeToEcuUnits(dataArray(i, j))

                                If dataArrayRaw(i, j) > maxValue Then
                                    maxValue = dataArrayRaw(i, j)
                                End If
                            Next j
                        Next i

                    Case 2
                        For i = 0 To maxLoadIndex
                            For j = 0 To maxRpmIndex
                                dataArrayRaw(i, j) = frmGlobal.IgnitionAngleToEcuUnits(dataArray(i, j))
                            Next j
                        Next i

                    Case 3
                        For i = 0 To maxLoadIndex
                            For j = 0 To maxRpmIndex
                                dataArrayRaw(i, j) = frmGlobal.LambdaByteToEcuUnits(dataArray(i, j))
                            Next j
                        Next i

                    Case Else
                        labelsOk = False
                End Select
            End If
        End If

        ' validate data (RPM and load within range)
        Dim sameRpms As Boolean
        Dim sameLoads As Boolean

        If fileOk Then

            ' validate data
            If labelsOk Then

                ' check for increasing RPM
                For i = 1 To maxLoadIndex
                    If rpmArray(i) < rpmArray(i - 1) Then
                        checkValue = 1
                    End If
                Next i

                ' check for decreasing load
                For i = 1 To maxRpmIndex
                    If loadArray(i) < loadArray(i - 1) Then
                        checkValue = 2
                    End If
                Next i

                ' make sure dimensions are the same
                sameRpms = True
                For i = 0 To maxLoadIndex
                    If frmGlobal.arrayData.rpmArray(i) <> rpmArray(i) Then
                        sameRpms = False
                    End If
                Next i

                sameLoads = True
                For i = 0 To maxRpmIndex
                    If frmGlobal.arrayData.loadArray(i) <> loadArray(i) Then
                        sameLoads = False
                    End If
                Next i

                If Not sameLoads Or Not sameRpms Then
                    result = myMsgBox("Load or RPM Indices are" & Chr(13) & Chr(10) & _
                                     "different from current." & Chr(13) & Chr(10) & _
                                     "Replace Data?", myMsgBoxType.yesNo)
                    If result = myMsgBoxAnswer.no Then
                        checkValue = 3
                    End If
                End If

                Select Case checkValue

                    Case 0
                        For i = 0 To maxLoadIndex
                            frmGlobal.arrayData.rpmArray(i) = rpmArray(i)
                        Next i

                        For i = 0 To maxRpmIndex
                            frmGlobal.arrayData.loadArray(i) = loadArray(i)
                        Next i

                        frmGlobal.SetupLoadLabels()

                        Select Case fileType
                            Case 1
                                For i = 0 To maxLoadIndex
                                    For j = 0 To maxRpmIndex
                                        frmGlobal.arrayData.fuel.raw(i, j) = dataArrayRaw(i, j)
                                    Next j
                                Next i

                            Case 2
                                For i = 0 To maxLoadIndex
                                    For j = 0 To maxRpmIndex
                                        frmGlobal.arrayData.ignition.raw(i, j) = dataArrayRaw(i, j)
                                    Next j
                                Next i

                            Case 3
                                For i = 0 To maxLoadIndex
                                    For j = 0 To maxRpmIndex
                                        frmGlobal.arrayData.desiredLambda.raw(i, j) = dataArrayRaw(i, j)
                                    Next j
                                Next i

                            Case Else
                                myMsgBox("Invalid file type!", myMsgBoxType.critical)
                                fileOk = False
                        End Select

                    Case 1
                        myMsgBox("Rpm values must be increasing!", myMsgBoxType.critical)
                        fileOk = False

                    Case 2
                        myMsgBox("Load values must be decreasing!", myMsgBoxType.critical)
                        fileOk = False

                    Case 3
                        ' don't do anything

                End Select
                If checkValue <> 0 Then
                    frmGlobal.engineData.openTimeRangeType = oldOpenTimeRangeType
                End If
            Else
                myMsgBox("File format Error!", myMsgBoxType.critical)
                fileOk = False
            End If
        End If

        Select Case fileType
            Case 1
                If frmFuelGrid.Visible Then
                    frmFuelGrid.SetupWindow()
                End If

            Case 2
                If frmIgnitionGrid.Visible Then
                    frmIgnitionGrid.SetupWindow()
                End If

            Case 3
                If frmDesiredLambdaGrid.Visible Then
                    frmDesiredLambdaGrid.SetupWindow()
                End If
        End Select


        If frmGlobal.ecuOnline And fileOk Then
            If checkValue = 0 Then
                result = myMsgBox("Send Data to ECU?", myMsgBoxType.yesNo)
                If result = myMsgBoxAnswer.yes Then
                    Dim retVal As Boolean = False

                    If fileType = 2 Then
                        retVal = frmEthernet.WriteIgnitionArray(0, UBound(frmGlobal.arrayData.ignition.raw, 2), 0, UBound(frmGlobal.arrayData.ignition.raw, 1))
                    End If

                    If fileType = 1 Then
                        retVal = frmEthernet.WriteFuelArray(0, UBound(frmGlobal.arrayData.fuel.raw, 2), 0, UBound(frmGlobal.arrayData.fuel.raw, 1))
                    End If

                    If fileType = 3 Then
                        retVal = frmEthernet.WriteDesiredLambdaArray(0, UBound(frmGlobal.arrayData.desiredLambda.raw, 2), 0, UBound(frmGlobal.arrayData.desiredLambda.raw, 1))
                    End If

                    If retVal Then
                        frmEthernet.WriteTableArrays()
                    End If

                    frmGlobal.ecuOnline = FindEcu(False)
                Else
                    frmGlobal.ecuOnline = False
                End If

            Else
                frmGlobal.ecuOnline = False
            End If
        End If

        SetupAllWindows()
        UpdateStatusBar()
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Password menu
    ' ---------------------------------------------------------------------------------------
    Private Sub MenuPassword_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuPassword.Click
        frmPassword.ShowDialog(Me)
        frmPassword.Dispose()
    End Sub

    ' ---------------------------------------------------------------------------------------
    ' Ask for password from user. checks password in RAM, if it fails, checks default
    ' password
    ' ---------------------------------------------------------------------------------------
    Function AskForPassword() As Boolean
        Dim i As Integer
        Dim defaultPassword(15) As Byte
        Dim result As Boolean

        Timer1.Enabled = False
        frmGlobal.getPasswordText = "This ECU is password protected!"
        frmGetPassword.ShowDialog(Me)
        frmGetPassword.Dispose()

        ' initialize password array
        For i = 0 To 15
            defaultPassword(i) = 0
        Next

        ' default password (placeholder value, one ascii character every second byte)
        defaultPassword(0) = 80
        defaultPassword(2) = 76
        defaultPassword(4) = 65
        defaultPassword(6) = 67
        defaultPassword(8) = 69
        defaultPassword(10) = 72
        defaultPassword(12) = 76
        defaultPassword(14) = 68

        ' compare passwords
        result = True
        For i = 0 To UBound(frmGlobal.arrayData.passwordArray)
            If frmGlobal.arrayData.passwordArray(i) <> frmGlobal.arrayData.passwordGuessArray(i) Then
                result = False
            End If
        Next i

        If Not result Then
            result = True
            For i = 0 To UBound(frmGlobal.arrayData.passwordArray)
                If defaultPassword(i) <> frmGlobal.arrayData.passwordGuessArray(i) Then
                    result = False
                End If
            Next i
        End If

        AskForPassword = result
        Timer1.Enabled = True
    End Function

    ' ---------------------------------------------------------------------------------------
    ' Enable/disable menu items
    ' ---------------------------------------------------------------------------------------
    Public Sub enablePasswordFeatures()
        ' set menus
        Dim status As Boolean = frmGlobal.passwordValidFlag
        CloseAllWindows()

        ' file menu
        OpenToolStripMenuItem.Enabled = status
        OpenFuelMenu.Enabled = status
        OpenIgnitionMenu.Enabled = status
        ImportFuelMenu.Enabled = status
        ImportIgnitionMenu.Enabled = status
        ImportDesiredLambdaMenu.Enabled = status
        ExportFuelMenu.Enabled = status
        ExportIgnitionMenu.Enabled = status
        ExportDesiredLambdaMenu.Enabled = status
        SaveToolStripMenuItem.Enabled = status
        SaveToolStripButton.Enabled = status
        SaveAsToolStripMenuItem.Enabled = status

        ' setup menu 
        MenuSetupTables.Enabled = status
        MenuSetupYfz.Enabled = status
        MenuSetup.Enabled = status

        ' general engine data
        menuDataAcq.Enabled = status
        MenuFuel.Enabled = status
        MenuIgnition.Enabled = status
        MenuDesiredLambda.Enabled = status
        MenuLambdaControl.Enabled = status
        menuUserCut.Enabled = status

        ' 3d
        Menu3dFuel.Enabled = status
        Menu3dIgnition.Enabled = status
        Menu3dLambdaDesired.Enabled = status
        Menu3dLambdaCorrection.Enabled = status

        ' correction tables
        MenuAWBcomp.Enabled = status
        MenuCylinderComp.Enabled = status
        MenuDigitalInputs.Enabled = status
        MenuDigitalOutputs.Enabled = status
        menuDigitalNames.Enabled = status
        MenuFuelFactors.Enabled = status
        MenuIac.Enabled = status
        MenuIgnitionFactor.Enabled = status
        MenuLambdaArray.Enabled = status
        MenuLambdaControl.Enabled = status
        MenuPassword.Enabled = status
        MenuRealTimePlot.Enabled = status
        MenuSADcomp.Enabled = status
        MenuSaveEcuData.Enabled = status
        MenuSystemColors.Enabled = status
        menuFuelAngle.Enabled = status
        menuAFcomp.Enabled = status
        menuAIcomp.Enabled = status
        menuCFcomp.Enabled = status
        menuCIcomp.Enabled = status
        menuPwm1.Enabled = status
        menuPwm2.Enabled = status
        menuPwm3.Enabled = status
        menuPwm4.Enabled = status
        menuPwm5.Enabled = status
        menuPwm6.Enabled = status
        menuPwm7.Enabled = status
        menuPwm8.Enabled = status
        MenuPwm.Enabled = status
        menuTractionControl.Enabled = status
        menuEcuNotes.Enabled = status

        ' secondary tables
        menuSecondaryTables.Enabled = status
        menuPeakAndHold.Enabled = status

        ' other menus
        MenuSetupSensors.Enabled = status
        menuUserData.Enabled = status
        menuSetupUserSensors.Enabled = status
        menuDataAcqChannel.Enabled = status

        ' import/export ecu data
        ExportMenuItem.Enabled = status
        ImportMenuItem.Enabled = status

        ' toolbar
        OpenToolStripButton.Enabled = status
        PrintToolStripButton.Enabled = status
        FuelButton.Enabled = status
        IgnitionButton.Enabled = status
        SaveButton.Enabled = status
        ToolStripButton1.Enabled = status

    End Sub

    ' ---------------------------------------------------------------------------------------
End Class
