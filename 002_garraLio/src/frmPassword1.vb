''' <summary>
''' Basic-mode password dialog, shown by menuBasic_Click. The entry is checked against the
''' basic-mode password the unit holds (engineData.basicModePassword, 16 plain bytes, read with
''' ReadBasicMode); a match sets basicModeFlag, anything else clears it.
''' </summary>
Public Class frmPassword1

    Private Sub frmPassword1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        basicModeFlag = False
        PasswordBox.Text = ""
    End Sub

    ''' <summary>
    ''' The entry goes into 16 bytes, one character each and zero-filled after it, the same form
    ''' the unit keeps.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim entry(15) As Byte
        Dim text() As Byte = System.Text.Encoding.ASCII.GetBytes(PasswordBox.Text)
        Array.Copy(text, entry, Math.Min(text.Length, 16))

        basicModeFlag = True
        For i As Integer = 0 To UBound(engineData.basicModePassword)
            If engineData.basicModePassword(i) <> entry(i) Then basicModeFlag = False
        Next
        ' A wrong entry keeps the dialog open to try again or cancel.
        If basicModeFlag Then
            Me.Close()
        Else
            Label1.Text = "Incorrect Password!"
            PasswordBox.Text = ""
        End If
    End Sub

End Class
