''' <summary>
''' Help > Debug: a log of the blocks frmEthernet sends and receives while this window is visible,
''' one line per block, its bytes in hex.
''' </summary>
Public Class frmDebug

    Sub New()
        MyBase.New()
        InitializeComponent()

        Text = "Debug"
    End Sub

    ''' <summary>
    ''' Adds text as a line of the log; clear empties the log first.
    ''' </summary>
    Public Sub displayString(ByVal text As String, ByVal clear As Boolean)
        If clear Then TextBox1.Clear()
        TextBox1.AppendText(text & vbCrLf)
    End Sub

    Public Sub displaySendBlock(ByVal name As String, ByVal data() As Byte)
        displayString("Send    " & name & " (" & data.Length & "): " & BitConverter.ToString(data).Replace("-", " "), False)
    End Sub

    Public Sub displayReceiveBlock(ByVal name As String, ByVal data() As Byte)
        displayString("Receive " & name & " (" & data.Length & "): " & BitConverter.ToString(data).Replace("-", " "), False)
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this is needed to keep user from closing the window or app
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub
End Class
