''' <summary>
''' Window 26: a scrolling plot of the four channels chosen in realTimePlotChannel, each trace scaled
''' so that realTimePlotMin is the bottom of the plot and realTimePlotMax the top. Channel numbers
''' follow the data acquisition start conditions: 0 nothing, 1 RPM, 2 TPS, 3 MAP, 4 air, 5 coolant,
''' 6 to 13 analog #1 to #8 (volts), 14 to 17 frequency #1 to #4.
''' </summary>
Public Class frmRealTimePlot

    Private windowNumber As Integer

    ''' <summary>
    ''' The last PLOT_POINTS samples of each trace, in a ring: nextPoint is where the next sample
    ''' goes, pointCount how many are held.
    ''' </summary>
    Private Const PLOT_POINTS As Integer = 200
    Private samples(3, PLOT_POINTS - 1) As Single
    Private nextPoint As Integer
    Private pointCount As Integer

    Private traceColor() As Color = {Color.Yellow, Color.Lime, Color.Cyan, Color.Magenta}

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 26

        Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Text = "Real Time Plot"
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
        Visible = True
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' The live value of a channel and its name.
    ''' </summary>
    Private Function channelValue(ByVal channel As Integer, ByRef label As String) As Single
        Select Case channel
            Case 1
                label = realTimeData.rpm.label
                Return realTimeData.rpm.cal
            Case 2
                label = realTimeData.tps.label
                Return realTimeData.tps.cal
            Case 3
                label = realTimeData.map.label
                Return realTimeData.map.cal
            Case 4
                label = realTimeData.air.label
                Return realTimeData.air.cal
            Case 5
                label = realTimeData.water.label
                Return realTimeData.water.cal
            Case 6 To 13
                label = Trim(engineData.analogChannelName(channel - 6).nameString)
                Return realTimeData.userAnalog(channel - 6).cal
            Case 14 To 17
                label = Trim(engineData.frequencyChannelName(channel - 14).nameString)
                Return realTimeData.digitalInputFrequency(channel - 14).cal
            Case Else
                label = ""
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Called by the main timer after each real-time packet: adds one sample to every trace and
    ''' redraws.
    ''' </summary>
    Public Sub updateRealTimeData()
        For trace As Integer = 0 To 3
            samples(trace, nextPoint) = channelValue(realTimePlotChannel(trace), "")
        Next
        nextPoint = (nextPoint + 1) Mod PLOT_POINTS
        If pointCount < PLOT_POINTS Then pointCount += 1
        PictureBox1.Invalidate()
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim g As Graphics = e.Graphics
        Dim w As Integer = PictureBox1.ClientSize.Width
        Dim h As Integer = PictureBox1.ClientSize.Height
        Dim label As String = ""

        For division As Integer = 1 To 3
            g.DrawLine(Pens.DimGray, 0, division * h \ 4, w, division * h \ 4)
        Next

        For trace As Integer = 0 To 3
            If realTimePlotChannel(trace) = 0 Then Continue For
            Dim value As Single = channelValue(realTimePlotChannel(trace), label)
            Dim span As Single = realTimePlotMax(trace) - realTimePlotMin(trace)
            Using myPen As New Pen(traceColor(trace)), myBrush As New SolidBrush(traceColor(trace))
                g.DrawString(label & "  " & value.ToString("F2") & "   (" & realTimePlotMin(trace) & " to " & realTimePlotMax(trace) & ")", _
                    Font, myBrush, 5, 5 + trace * (Font.Height + 2))
                If span = 0 Or pointCount < 2 Then Continue For
                ' The oldest sample held is drawn at the left, the newest at the right edge.
                Dim points(pointCount - 1) As PointF
                For k As Integer = 0 To pointCount - 1
                    Dim sample As Single = samples(trace, (nextPoint - pointCount + k + PLOT_POINTS) Mod PLOT_POINTS)
                    Dim y As Single = h - (sample - realTimePlotMin(trace)) / span * h
                    points(k) = New PointF(w - (pointCount - 1 - k) * CSng(w) / (PLOT_POINTS - 1), Math.Max(-1, Math.Min(h, y)))
                Next
                g.DrawLines(myPen, points)
            End Using
        Next
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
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

    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        PictureBox1.Invalidate()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
End Class
