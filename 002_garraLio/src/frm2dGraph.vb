''' <summary>
''' Window 56: a plot of the parameter curve of the last user window (60 to 67) or analog input
''' window (52) that had focus, value against input, redrawn through frmMain.draw2Dgraph whenever
''' one of those windows gains focus or changes its curve.
''' </summary>
Public Class frm2dGraph

    Private windowNumber As Integer

    ''' <summary>
    ''' The window whose curve is shown; 0 until one of them has had focus.
    ''' </summary>
    Private sourceWindow As Integer

    Private graphTitle As String = ""
    Private xData() As Single
    Private yData() As Single

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 56

        Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Text = "2D Parameter Plot"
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
        updateGraph()
    End Sub

    ''' <summary>
    ''' Takes the curve of the window that has focus, if it is one that has a curve, otherwise of
    ''' the last such window, and redraws.
    ''' </summary>
    Public Sub updateGraph()
        If (windowWithFocus >= 60 And windowWithFocus <= 67) Or windowWithFocus = frmAnalog1WindowNumber Then
            sourceWindow = windowWithFocus
        End If

        If sourceWindow >= 60 Then
            Dim index As Integer = sourceWindow - 60
            Dim user As userType = engineData.user(index)
            Dim myForm As frmUser = frmMain.frmUserArray(index)
            ReDim xData(UBound(user.channelArray))
            ReDim yData(UBound(user.channelArray))
            For i As Integer = 0 To UBound(xData)
                xData(i) = CSng(myForm.decodeEcuDataChannel(user.channelArray(i)))
                yData(i) = CSng(myForm.decodeEcuDataType(user.typeArray(i)))
            Next
            graphTitle = myForm.Text
        ElseIf sourceWindow = frmAnalog1WindowNumber Then
            Dim index As Integer = frmAnalog.gridWithFocus
            ReDim xData(UBound(engineData.analogInputArray, 2))
            ReDim yData(UBound(xData))
            For j As Integer = 0 To UBound(xData)
                ' The same volts as frmAnalog's column headings.
                xData(j) = 0.3125F * j
                Select Case engineData.analogInputType(index)
                    Case ANALOG_INPUT_TYPE_FUEL
                        yData(j) = EcuUnitsToPercent(CUShort(Math.Max(0, engineData.analogInputArray(index, j))))
                    Case ANALOG_INPUT_TYPE_IGNITION
                        yData(j) = EcuUnitsToAngle(engineData.analogInputArray(index, j))
                    Case ANALOG_INPUT_TYPE_WB_SENSOR
                        yData(j) = EcuUnitsToLambda(engineData.analogInputArray(index, j))
                    Case Else
                        yData(j) = 0
                End Select
            Next
            graphTitle = "Analog Input #" & (index + 1)
        End If
        PictureBox1.Invalidate()
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim g As Graphics = e.Graphics
        Dim margin As Integer = 40
        Dim w As Integer = PictureBox1.ClientSize.Width - 2 * margin
        Dim h As Integer = PictureBox1.ClientSize.Height - 2 * Font.Height

        If xData Is Nothing OrElse w < 10 OrElse h < 10 Then
            g.DrawString("Select a user or analog input window", Font, Brushes.White, 5, 5)
            Exit Sub
        End If

        Dim xMin As Single = xData(0), xMax As Single = xData(0)
        Dim yMin As Single = yData(0), yMax As Single = yData(0)
        For i As Integer = 1 To UBound(xData)
            xMin = Math.Min(xMin, xData(i))
            xMax = Math.Max(xMax, xData(i))
            yMin = Math.Min(yMin, yData(i))
            yMax = Math.Max(yMax, yData(i))
        Next
        If xMax = xMin Then xMax = xMin + 1
        If yMax = yMin Then
            yMin -= 1
            yMax += 1
        End If

        Dim top As Integer = Font.Height
        g.DrawRectangle(Pens.DimGray, margin, top, w, h)
        g.DrawString(graphTitle, Font, Brushes.White, margin, 0)
        g.DrawString(yMax.ToString("F1"), Font, Brushes.White, 0, top)
        g.DrawString(yMin.ToString("F1"), Font, Brushes.White, 0, top + h - Font.Height)
        g.DrawString(xMin.ToString("F2"), Font, Brushes.White, margin, top + h)
        g.DrawString(xMax.ToString("F2"), Font, Brushes.White, margin + w - 30, top + h)

        Dim points(UBound(xData)) As PointF
        For i As Integer = 0 To UBound(xData)
            points(i) = New PointF(margin + (xData(i) - xMin) / (xMax - xMin) * w, top + h - (yData(i) - yMin) / (yMax - yMin) * h)
            g.FillRectangle(Brushes.Yellow, points(i).X - 2, points(i).Y - 2, 4, 4)
        Next
        If points.Length > 1 Then g.DrawLines(Pens.Lime, points)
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
