''' <summary>
''' Calibration files through frmMain: SaveDataToFile writes one, OpenDataFile reads its header and
''' hands it to the reader of that version. Needs a display (Xvfb); a timer answers each message box
''' No (so the search at the start stays offline) and keeps its text.
''' </summary>
Public Class FileTests
    Implements IDisposable

    Private ReadOnly main As frmMain = garraLio.My.MyProject.Forms.frmMain
    ''' <summary>
    ''' Each 50 ms tick records every open frmMsg, sets its answer to No and closes it. Closing
    ''' stops a box from being recorded twice.
    ''' </summary>
    Private ReadOnly closer As New Timer With {.Interval = 50}
    Private ReadOnly messages As New List(Of String)
    ''' <summary>
    ''' Both files live in temp and are overwritten by each test that uses them.
    ''' </summary>
    Private ReadOnly fileA As String = Path.Combine(Path.GetTempPath(), "garraLioA.ped")
    Private ReadOnly fileB As String = Path.Combine(Path.GetTempPath(), "garraLioB.ped")

    Public Sub New()
        AddHandler closer.Tick, Sub()
                                    For Each f In Application.OpenForms.OfType(Of frmMsg)().ToList()
                                        messages.Add(f.myMessageString)
                                        f.myMessageAnswer = myMsgBoxAnswer.No
                                        f.Close()
                                    Next
                                End Sub
        closer.Start()
        If Not main.Visible Then main.Show()
        ' xUnit makes a new instance for each test, so every test starts from freshly initialised
        ' data.
        InitData()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        closer.Stop()
    End Sub

    ' Gives every number in the calibration a different value, so a field the reader skips or
    ' misplaces comes back changed.
    Private Function Scramble(ByVal o As Object, ByRef n As Integer) As Object
        For Each f In o.GetType().GetFields()
            Dim v = f.GetValue(o)
            If TypeOf v Is Array Then
                Fill(v, n)
            ElseIf f.FieldType.IsPrimitive Then
                n += 1
                f.SetValue(o, Convert.ChangeType(n Mod 90 + 1, f.FieldType))
            End If
        Next
        Return o
    End Function

    Private Sub Fill(ByVal a As Array, ByRef n As Integer)
        If a.GetType().GetElementType().IsPrimitive Then
            ' Primitive arrays are filled byte by byte through Buffer, so a two-byte element takes
            ' two successive counter values.
            For b = 0 To Buffer.ByteLength(a) - 1
                n += 1
                Buffer.SetByte(a, b, CByte(n Mod 90 + 1))
            Next
        Else
            For i = 0 To a.Length - 1
                ' Elements that are not primitive are scrambled one at a time and written back
                ' with SetValue, since GetValue may hand over a copy.
                a.SetValue(Scramble(a.GetValue(i), n), i)
            Next
        End If
    End Sub

    <Fact>
    Public Sub SaveThenOpenGivesTheSameCalibration()
        Dim n = 0
        engineData = Scramble(engineData, n)
        For Each a In {arrayData.fuel.raw, arrayData.ignition.raw, arrayData.desiredLambda.raw, arrayData.fuelSwapped,
                       arrayData.ignitionSwapped, arrayData.desiredLambdaSwapped, arrayData.rpmArray, arrayData.loadArray}
            Fill(a, n)
        Next
        File.WriteAllBytes(fileA, New Byte(99999) {})
        main.SaveDataToFile(fileA)
        InitData()
        ' Mode 0 opens the whole calibration; the fuel-only test below uses mode 1.
        Assert.True(main.OpenDataFile(fileA, 0))
        main.SaveDataToFile(fileB)
        ' Saving again after the reload must give the same bytes, so any field that the reader
        ' dropped or shifted shows up as a difference.
        Assert.Equal(File.ReadAllBytes(fileA), File.ReadAllBytes(fileB))
    End Sub

    <Fact>
    Public Sub OpenFuelTableTakesOnlyTheFuelTable()
        arrayData.fuel.raw(3, 4) = 77
        arrayData.ignition.raw(3, 4) = 66
        main.SaveDataToFile(fileA)
        InitData()
        Dim ignition = arrayData.ignition.raw(3, 4)
        ' Ignition is bumped by 1 after the reset, so a fuel-only open that also touched ignition
        ' would be caught.
        arrayData.ignition.raw(3, 4) = ignition + 1
        Assert.True(main.OpenDataFile(fileA, 1))
        Assert.Equal(77, CInt(arrayData.fuel.raw(3, 4)))
        Assert.Equal(ignition + 1, CInt(arrayData.ignition.raw(3, 4)))
    End Sub

    <Fact>
    Public Sub AFileWithABadHeaderIsRefusedAndChangesNothing()
        main.SaveDataToFile(fileA)
        Dim bytes = File.ReadAllBytes(fileA)
        ' Changing byte 31 of the header to the character 9 makes the file fail the header check.
        bytes(31) = AscW("9"c)
        File.WriteAllBytes(fileA, bytes)
        arrayData.fuel.raw(0, 0) = 200
        messages.Clear()
        Assert.False(main.OpenDataFile(fileA, 0))
        ' The open is refused before anything is loaded, so the marker 200 must survive.
        Assert.Equal(200, CInt(arrayData.fuel.raw(0, 0)))
        Assert.StartsWith("Not a calibration file", messages.Single())
    End Sub

    <Fact>
    Public Sub ATruncatedFileGetsTheReadersMessage()
        main.SaveDataToFile(fileA)
        Dim bytes = File.ReadAllBytes(fileA)
        ' Keeping only the first half leaves the header intact, so the failure comes from the
        ' version's reader.
        File.WriteAllBytes(fileA, bytes.Take(bytes.Length \ 2).ToArray())
        messages.Clear()
        Assert.False(main.OpenDataFile(fileA, 0))
        Assert.StartsWith("An error has occured while reading your file.", messages.Last())
    End Sub
End Class
