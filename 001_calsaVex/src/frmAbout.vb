Public NotInheritable Class frmAbout

    ''' <summary>
    ''' Fills the labels at load time, replacing the placeholder texts set in the designer.
    ''' </summary>
    Private Sub frmAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About: calsaVex"
        LabelProductName.Text = "calsaVex"
        If True Then
            LabelVersion.Text = "Version: " & CStr(1) & "." & CStr(8)
        Else
            LabelVersion.Text = "Version: " & CStr(1) & "." & CStr(8) & "." & CStr(0)
        End If
        LabelCopyright.Text = "Copyright: 2011"
        LabelCompanyName.Text = "Sample Instruments"
    End Sub

    ''' <summary>
    ''' OKButton is also the form's CancelButton, so Esc closes the dialog too.
    ''' </summary>
    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

End Class
