''' <summary>
''' Engine > Password Protect ECU. Sets, changes or clears the unit's password; when one is set
''' (CheckForPassword) the old one must be given first. The password is kept in
''' arrayData.passwordArray as UTF-16 text padded with spaces to eight characters (eight spaces =
''' none); encodeExtraArray packs it into the extra array with myArray, and WriteExtraArray sends
''' that range.
''' </summary>
Public Class frmPassword

    Private Const PASSWORD_START As Integer = &H27B
    Private passwordSetFlag As Boolean

    Private Sub frmPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        passwordSetFlag = frmEthernet.CheckForPassword()
        OldBox.Enabled = passwordSetFlag
        Label1.Enabled = passwordSetFlag
        MessageLabel.Text = ""
    End Sub

    Private Sub SetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetButton.Click
        If NewBox.Text = "" Then
            MessageLabel.Text = "Enter a new password"
        ElseIf NewBox.Text <> ConfirmBox.Text Then
            MessageLabel.Text = "The passwords do not match"
        Else
            StorePassword(NewBox.Text)
        End If
    End Sub

    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        StorePassword(Space(8))
    End Sub

    ''' <summary>
    ''' Checks the old password when one is set, then stores and sends the new text.
    ''' </summary>
    Private Sub StorePassword(ByVal text As String)
        Dim oldBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(OldBox.Text.PadRight(8))
        If passwordSetFlag Then
            For i As Integer = 0 To UBound(arrayData.passwordArray)
                If oldBytes(i) <> arrayData.passwordArray(i) Then
                    MessageLabel.Text = "Incorrect Old Password!"
                    OldBox.Text = ""
                    Exit Sub
                End If
            Next
        End If

        Dim newBytes() As Byte = System.Text.Encoding.Unicode.GetBytes(text.PadRight(8))
        Array.Copy(newBytes, arrayData.passwordArray, arrayData.passwordArray.Length)
        If frmEthernet.WriteExtraArray(PASSWORD_START, PASSWORD_START + UBound(arrayData.passwordArray)) Then
            Me.Close()
        Else
            MessageLabel.Text = "Write Fail!"
        End If
    End Sub

End Class
