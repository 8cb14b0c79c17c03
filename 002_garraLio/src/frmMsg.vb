''' <summary>
''' Shows a message whose button captions, window size and button positions follow myMessageType,
''' and records the pressed button in myMessageAnswer. Load fills the captions, measures the text to
''' size the client area, centres the form over frmMain and then places the buttons. Each click
''' handler maps its button to an answer and closes the form.
''' </summary>
Public Class frmMsg

    ''' <summary>
    ''' Message text and type are read in frmMsg_Load, so they must be set before the form loads; a
    ''' type matching none of the checks below leaves all three captions empty.
    ''' </summary>
    Public myMessageString As String
    Public myMessageType As myMsgBoxType
    ''' <summary>
    ''' Set only by the button handlers just before Close; closing the form any other way leaves
    ''' whatever value it already held.
    ''' </summary>
    Public myMessageAnswer As myMsgBoxAnswer

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' In the FindEcu layout the first two buttons choose how the unit is reached, so they
        ' answer Networked and Direct instead of Yes and No.
        If myMessageType = myMsgBoxType.FindEcu Then
            myMessageAnswer = myMsgBoxAnswer.Networked
        Else
            myMessageAnswer = myMsgBoxAnswer.Yes
        End If
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If myMessageType = myMsgBoxType.FindEcu Then
            myMessageAnswer = myMsgBoxAnswer.Direct
        Else
            myMessageAnswer = myMsgBoxAnswer.No
        End If
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Button3 gets a caption only in the FindEcu layout, where it is the No choice.
        myMessageAnswer = myMsgBoxAnswer.No
        Close()
    End Sub

    Private Sub frmMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim buttonGap As Integer
        Dim messageGap As Integer
        Dim g As Graphics
        Dim myRectangle As Rectangle
        Dim myPoint As Point
        Dim myMessageSize As SizeF
        Dim x As Single
        Dim y As Single

        ' This Graphics is needed only to measure the message text and is disposed straight after
        ' MeasureString.
        g = Me.CreateGraphics()

        Button1.Text = ""
        Button2.Text = ""
        Button3.Text = ""

        If myMessageType = myMsgBoxType.Critical Then
            Button1.Text = "OK"
        End If
        If myMessageType = myMsgBoxType.Ok Then
            Button1.Text = "OK"
        End If
        If myMessageType = myMsgBoxType.YesNo Then
            Button1.Text = "Yes"
            Button2.Text = "No"
        End If
        If myMessageType = myMsgBoxType.FindEcu Then
            Button1.Text = "Networked"
            Button2.Text = "Direct"
            Button3.Text = "No"
        End If

        Label1.Font = SystemFonts.MessageBoxFont
        Label1.Text = myMessageString
        myMessageSize = g.MeasureString(myMessageString, Label1.Font)
        g.Dispose()
        buttonGap = 20
        messageGap = 10

        If myMessageType = myMsgBoxType.FindEcu Then
            ' Width is the buttons plus their gaps: three 75-wide buttons give 225 + 2*20 + 2*10 =
            ' 285, two give 150 + 40 + 10 = 200. Height leaves 50 pixels under the label for the
            ' button row.
            myPoint = New Point(Button1.Width + Button2.Width + Button3.Width + 2 * buttonGap + 2 * messageGap, Label1.Height + 50)
        Else
            myPoint = New Point(Button1.Width + Button2.Width + 2 * buttonGap + messageGap, Label1.Height + 50)
        End If

        ' Wider text splits the extra space between the side margins: for text 300 wide and X =
        ' 200, buttonGap becomes 20 + (300 - 200 + 20) / 2 = 80 and X becomes 320, so two buttons
        ' at 80 and 165 end at 240 and leave 80 on the right.
        If myPoint.X < myMessageSize.Width Then
            buttonGap += (myMessageSize.Width - myPoint.X + 20) / 2
            myPoint.X = myMessageSize.Width + 20
        End If

        ' The client size must be set before the centring below, which reads the final Width,
        ' Height and ClientRectangle.
        Me.ClientSize = myPoint

        ' A minimized main form gives no usable position and size to centre on, so it is restored
        ' first.
        If frmMain.WindowState = FormWindowState.Minimized Then
            frmMain.WindowState = FormWindowState.Normal
        End If
        x = frmMain.Left + frmMain.ClientRectangle.Width / 2 - Me.Width / 2
        y = frmMain.Top + frmMain.ClientRectangle.Height / 2 - Me.Height / 2
        Me.Text = msgBoxTitle
        Me.Location = New Point(x, y)

        Label1.Location = New Point(Me.ClientRectangle.Width / 2 - Label1.Width / 2, 10)

        If myMessageType = myMsgBoxType.Critical Then
            System.Media.SystemSounds.Asterisk.Play()
            Button1.Location = New Point(Me.ClientRectangle.Width / 2 - Button1.Width / 2, Me.ClientRectangle.Height - 35)
            Button2.Visible = False
            Button3.Visible = False
        End If
        If myMessageType = myMsgBoxType.Ok Then
            Button1.Location = New Point(Me.ClientRectangle.Width / 2 - Button1.Width / 2, Me.ClientRectangle.Height - 35)
            Button2.Visible = False
            Button3.Visible = False
        End If
        If myMessageType = myMsgBoxType.YesNo Then
            Button2.Visible = True
            Button1.Location = New Point(buttonGap, Me.ClientRectangle.Height - 35)
            Button2.Location = New Point(Button1.Right + messageGap, Me.ClientRectangle.Height - 35)
            Button3.Visible = False
        End If
        If myMessageType = myMsgBoxType.FindEcu Then
            Button1.Location = New Point(buttonGap, Me.ClientRectangle.Height - 35)
            Button2.Location = New Point(Button1.Right + messageGap, Me.ClientRectangle.Height - 35)
            Button3.Location = New Point(Button2.Right + messageGap, Me.ClientRectangle.Height - 35)
        End If

        Me.Visible = True

    End Sub


End Class
