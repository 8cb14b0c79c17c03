''' <summary>
''' Window 45: the notes the unit holds (arrayData.infoString, 64 characters in the extra array).
''' Enter, or leaving the box, writes changed text back with the info-string part of the extra array
''' and refreshes the status bar.
''' </summary>
Public Class frmNotes

    Private windowNumber As Integer

    ' The info string occupies extra array bytes &H1FB to &H27A (64 UTF-16 characters).
    Private Const INFO_STRING_FIRST As Integer = &H1FB
    Private Const INFO_STRING_LAST As Integer = &H27A

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 45

        Text = "ECU Notes"
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState
        TextBox1.Text = RTrim(arrayData.infoString)
        Visible = True
    End Sub

    ''' <summary>
    ''' Sends the box's text when the user has changed it since it was loaded or last sent.
    ''' </summary>
    Public Sub WriteNotes()
        If Not TextBox1.Modified Then Exit Sub
        TextBox1.Modified = False
        arrayData.infoString = TextBox1.Text
        frmEthernet.WriteExtraArray(INFO_STRING_FIRST, INFO_STRING_LAST)
        frmMain.SetupEcuNotes()
    End Sub

    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            WriteNotes()
        End If
    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        WriteNotes()
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
        WriteNotes()
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'this will only execute if the user tries to close this window with X
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = WindowState
        'this is needed to keep user from closing the window or app
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub

    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
End Class
