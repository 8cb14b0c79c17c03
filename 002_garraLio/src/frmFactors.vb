''' <summary>
''' Fuel (window 16) or Ignition (window 17) Compensation Factors: the live factors the unit
''' applies, read with ReadRealFactorsData on each UpdateGraph from the main timer and drawn as
''' bars about zero, in tenths (percent for fuel, degrees for ignition).
''' </summary>
Public Class frmFactors

    ''' <summary>
    ''' Picks this instance's slot in saveWindow and the value it puts in windowWithFocus; New sets
    ''' it once from the type.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Chooses which factor set the paint handler draws. Any value other than FUEL_TYPE is drawn as
    ''' the ignition set.
    ''' </summary>
    Private myType As Integer

    ''' <summary>
    ''' type is FUEL_TYPE or IGNITION_TYPE, as frmMain makes the two instances.
    ''' </summary>
    Public Sub New(ByVal type As Integer)
        InitializeComponent()
        myType = type
        ' Any type other than FUEL_TYPE takes the ignition branch, both for the window slot and
        ' for the title.
        If type = FUEL_TYPE Then
            windowNumber = frmFuelFactorsWindowNumber
            Me.Text = "Fuel Compensation Factors (%)"
        Else
            windowNumber = frmIgnitionFactorsWindowNumber
            Me.Text = "Ignition Compensation Factors (Degrees)"
        End If
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' On deactivate, focus goes back to the main window's number, not to zero.
        windowWithFocus = frmMainWindowNumber
    End Sub

    ''' <summary>
    ''' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so the
    ''' same instance can be shown again by SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; the state is saved for every close.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The saved bounds are applied only while the form is Normal, and before WindowState is
        ' restored, so they become the size it returns to from maximised.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Reads and repaints at once, so the bars are filled in before the next timer tick.
        UpdateGraph()
    End Sub

    Sub SaveFormPosition()
        ' Only Normal bounds are stored, so a minimised or maximised size never overwrites the
        ' saved ones.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Called from the main timer while the window is visible.
    ''' </summary>
    Public Sub UpdateGraph()
        ' When offline, compFactors keeps its last values and they are simply redrawn.
        If ecuOnline Then frmEthernet.ReadRealFactorsData()
        PictureBox1.Invalidate()
    End Sub

    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' One row per factor: its name, a bar from the centre line and its value.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim names() As String
        Dim values() As Single
        With compFactors
            If myType = FUEL_TYPE Then
                names = New String() {"Air Temp", "Coolant Temp", "Cranking", "Accel", "Battery", "Barometer", "MAP", "Lambda STF", "Lambda LTF", _
                                      "User 1", "User 2", "User 3", "User 4", "User 5", "User 6", "User 7", "User 8", "Table Lookup"}
                values = New Single() {.airTempFuelComp, .waterTempFuelComp, .crankingFuelComp, .accelFuelComp, .batteryVoltFuelComp, .barometerFuelComp, .mapFuelComp, .lambdaStf, .lambdaLtf, _
                                       .userFuelComp(0), .userFuelComp(1), .userFuelComp(2), .userFuelComp(3), .userFuelComp(4), .userFuelComp(5), .userFuelComp(6), .userFuelComp(7), .fuelOpenTimeLookup}
            Else
                names = New String() {"Air Temp", "Coolant Temp", "Barometer", "MAP", "Traction Control", _
                                      "User 1", "User 2", "User 3", "User 4", "User 5", "User 6", "User 7", "User 8", "Table Lookup"}
                values = New Single() {.airTempIgnitionComp, .waterTempIgnitionComp, .barometerIgnitionComp, .mapIgnitionComp, .tcIgnitionComp, _
                                       .userIgnitionComp(0), .userIgnitionComp(1), .userIgnitionComp(2), .userIgnitionComp(3), .userIgnitionComp(4), .userIgnitionComp(5), .userIgnitionComp(6), .userIgnitionComp(7), .ignitionAngleLookup}
            End If
        End With

        ' Scale starts at 1, so small values are not stretched to full width. The largest
        ' magnitude fills half the width. For raw 25 and -50, values are 2.5 and -5, so scale is
        ' 5: the -5 bar reaches the full half to the left, and 2.5 reaches half of it.
        Dim scale As Single = 1
        For i As Integer = 0 To UBound(values)
            scale = Math.Max(scale, Math.Abs(values(i) / 10))
        Next
        ' Dividing by the count plus one leaves a spare row of space. Row i is drawn from y = (i +
        ' 0.5) row heights.
        Dim rowHeight As Single = PictureBox1.ClientSize.Height / (values.Length + 1)
        Dim left As Single = 110
        ' 110 pixels are kept for names on the left and 70 for the value text on the right. Half
        ' is the bar room on each side of the centre line.
        Dim half As Single = (PictureBox1.ClientSize.Width - left - 70) / 2
        Dim centre As Single = left + half
        Dim barBrush As New SolidBrush(If(myType = FUEL_TYPE, FuelArrayMarkerColor(0), IgnitionArrayMarkerColor(0)))
        For i As Integer = 0 To UBound(values)
            Dim y As Single = rowHeight * (i + 0.5F)
            Dim value As Single = values(i) / 10
            Dim length As Single = half * value / scale
            e.Graphics.DrawString(names(i), Me.Font, Brushes.Black, 5, y)
            ' Math.Min picks the left edge, so a negative length draws leftward from the centre
            ' while the width stays positive. Bars take 70% of the row height.
            e.Graphics.FillRectangle(barBrush, Math.Min(centre, centre + length), y, Math.Abs(length), rowHeight * 0.7F)
            e.Graphics.DrawString(value.ToString("F1"), Me.Font, Brushes.Black, centre + half + 5, y)
        Next
        e.Graphics.DrawLine(Pens.Black, centre, 0, centre, PictureBox1.ClientSize.Height)
        ' Only the brush made here is disposed. Brushes.Black and Pens.Black are shared system
        ' objects.
        barBrush.Dispose()
    End Sub

End Class
