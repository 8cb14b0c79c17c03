''' <summary>
''' Shows the configuration problems that checkForConfigErrors collects in configErrorString. That
''' function shows and hides the window itself.
''' </summary>
Public Class frmConfig

    Dim messageLabel As Label

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        messageLabel = New Label
        messageLabel.Dock = DockStyle.Fill
        messageLabel.Padding = New Padding(10)
        messageLabel.Font = New System.Drawing.Font("Arial", CSng(fontSize8) + 2, FontStyle.Bold)
        messageLabel.ForeColor = foreColorDataError
        messageLabel.BackColor = backColorDataError
        Me.Controls.Add(messageLabel)

    End Sub

    ''' <summary>
    ''' Closing only hides the window, so the next change of the error list can show it again.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub updateMessage()
        messageLabel.ForeColor = foreColorDataError
        messageLabel.BackColor = backColorDataError
        messageLabel.Text = configErrorString
    End Sub

End Class
