''' <summary>
''' Asks for the ECU password when CheckForPassword finds one set (AskForPassword). It shows
''' getPasswordText and puts the guess into passwordGuessArray in the form the password is kept
''' (UTF-16, padded with spaces to eight characters); AskForPassword compares the two.
''' </summary>
Public Class frmGetPassword

    Private Sub frmGetPassword_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Label1.Text = getPasswordText
        PasswordBox.MaxLength = 8
        ' Until a guess is entered it holds bytes that match no password, so Cancel is refused.
        For i As Integer = 0 To UBound(arrayData.passwordGuessArray)
            arrayData.passwordGuessArray(i) = 255
        Next
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim guess() As Byte = System.Text.Encoding.Unicode.GetBytes(PasswordBox.Text.PadRight(8))
        Array.Copy(guess, arrayData.passwordGuessArray, arrayData.passwordGuessArray.Length)
        Me.Close()
    End Sub

End Class
