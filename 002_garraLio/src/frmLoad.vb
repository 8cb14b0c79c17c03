''' <summary>
''' Help > Update Firmware. The chosen file (firmwareUpdateFileName) is sent to the unit in
''' blocks with SendFirmwareBlock, then an empty block ends the transfer. ecuUpdateCodeFlag holds
''' the main timer's polling off meanwhile, and overRideEcuOnlineFlag lets a unit that was found
''' but refused (for example for its version) still take the new code.
''' </summary>
Public Class frmLoad

    Private Const BLOCK_SIZE As Integer = 512

    Private Sub frmLoad_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        FileBox.Text = firmwareUpdateFileName
        StatusLabel.Text = ""
    End Sub

    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        OpenFileDialog1.FileName = FileBox.Text
        If OpenFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            FileBox.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub SendButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SendButton.Click
        Dim data() As Byte
        Dim offset As Integer
        Dim count As Integer
        Dim result As Boolean

        firmwareUpdateFileName = FileBox.Text
        StatusLabel.Text = ""
        If Not System.IO.File.Exists(firmwareUpdateFileName) Then
            StatusLabel.Text = "File not found!"
            Exit Sub
        End If
        data = System.IO.File.ReadAllBytes(firmwareUpdateFileName)
        If data.Length = 0 Then
            StatusLabel.Text = "The file is empty!"
            Exit Sub
        End If
        If frmMain.myMsgBox("Load " & System.IO.Path.GetFileName(firmwareUpdateFileName) & " (" & data.Length & " bytes)" & vbCrLf & _
                            "into the ECU?", myMsgBoxType.YesNo) <> myMsgBoxAnswer.Yes Then
            Exit Sub
        End If

        ecuUpdateCodeFlag = True
        overRideEcuOnlineFlag = True
        SendButton.Enabled = False
        ProgressBar1.Maximum = data.Length
        result = True
        offset = 0
        Do While result And offset < data.Length
            count = Math.Min(BLOCK_SIZE, data.Length - offset)
            result = frmEthernet.SendFirmwareBlock(data, offset, count)
            If result Then offset += count
            ProgressBar1.Value = offset
            StatusLabel.Text = offset & " of " & data.Length & " bytes"
            Application.DoEvents()
        Loop
        ' The empty block ends the transfer.
        If result Then result = frmEthernet.SendFirmwareBlock(data, 0, 0)
        overRideEcuOnlineFlag = False
        ecuUpdateCodeFlag = False
        SendButton.Enabled = True

        If result Then
            StatusLabel.Text = "ECU accepted " & data.Length & " bytes"
        Else
            StatusLabel.Text = "No answer from the ECU after " & offset & " of " & data.Length & " bytes"
        End If
    End Sub

End Class
