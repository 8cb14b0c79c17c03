''' <summary>
''' Builds a color-setup window in code. Three group boxes hold a column of clickable swatches for
''' screen colors, a column of labels naming each screen entry, and a second swatch column for
''' printer colors. Each panel's Tag is its index into the shared myColors array, so clicking a
''' panel opens a color dialog and writes the chosen color back to that same slot. Window placement
''' and open state are kept in saveWindow slot 2, which SetupWindow reads and which SaveFormPosition
''' and closing write.
''' </summary>
Public Class frmColors

    Private windowNumber As Integer

    Private setupFlag As Boolean

    Private myLabel(14) As Label
    ''' <summary>
    ''' Sized from myColors so there is one swatch per color slot; updateColors relies on the two
    ''' arrays having the same upper bound.
    ''' </summary>
    Private myPanel(myColors.GetUpperBound(0)) As Panel
    Private myFrame(2) As GroupBox

    Private Sub SetupFrame()

        Dim i, j, k, x, y, dy, height As Integer

        dy = 30
        For i = 0 To myFrame.GetUpperBound(0)
            myFrame(i) = New GroupBox
            myFrame(i).Font = New System.Drawing.Font("Arial", fontSize8)
            Me.Controls.Add(myFrame(i))
        Next
        myFrame(0).Text = "Screen"
        myFrame(1).Text = "Parameter"
        myFrame(2).Text = "Printer"

        height = 450

        myFrame(0).Location = New Point(10, 10)
        myFrame(0).Size = New Point(100, height)

        myFrame(1).Location = New Point(120, 10)
        myFrame(1).Size = New Point(130, height)

        myFrame(2).Location = New Point(260, 10)
        myFrame(2).Size = New Point(100, height)

        x = 10
        ' Labels use the same 30-pixel row pitch as the screen swatches, so label i lines up with
        ' panel i across the two frames.
        For i = 0 To myLabel.GetUpperBound(0)
            myLabel(i) = New Label
            myLabel(i).Location = New Point(x, 25 + (dy * i))
            myLabel(i).Font = New System.Drawing.Font("Arial", fontSize8)
            myLabel(i).AutoSize = True
            myFrame(1).Controls.Add(myLabel(i))
        Next

        Button1.Font = New System.Drawing.Font("Arial", fontSize8)
        Button1.Location = New Point(120, 480)
        Button1.Width = 130
        Button1.Text = "Reset Colors"

        myLabel(0).Text = "Cursor A"
        myLabel(1).Text = "Cursor B"
        myLabel(2).Text = "Plot Background"
        myLabel(3).Text = "Plot Axis"
        myLabel(4).Text = "Line #1"
        myLabel(5).Text = "Line #2"
        myLabel(6).Text = "Line #3"
        myLabel(7).Text = "Line #4"
        myLabel(8).Text = "Line #5"
        myLabel(9).Text = "Line #6"
        myLabel(10).Text = "Line #7"
        myLabel(11).Text = "Line #8"
        myLabel(12).Text = "Position Marker (50%)"
        myLabel(13).Text = "Position Marker (50%)"

        x = 10
        ' Panels 0 to 13 go in the Screen frame, with row j at y = 25 + 30*j, so the last one (j =
        ' 13) lands at 415, inside the 450-high frame.
        For j = 0 To 13
            myPanel(j) = New Panel
            myPanel(j).Location = New Point(x + 10, 25 + (dy * j))
            myPanel(j).Size = New Point(40, 20)
            myPanel(j).Tag = j
            myPanel(j).BorderStyle = BorderStyle.FixedSingle
            myFrame(0).Controls.Add(myPanel(j))
            AddHandler myPanel(j).Click, AddressOf myPanelClick
        Next
        ' The remaining slots go in the Printer frame and restart at the top row, so slot 14 is
        ' placed at y = 25 + 30*(14 - 14) = 25.
        For j = 14 To myColors.GetUpperBound(0)
            myPanel(j) = New Panel
            myPanel(j).Location = New Point(x + 10, 25 + (dy * (j - 14)))
            myPanel(j).Size = New Point(40, 20)
            myPanel(j).Tag = j
            myPanel(j).BorderStyle = BorderStyle.FixedSingle
            myFrame(2).Controls.Add(myPanel(j))
            AddHandler myPanel(j).Click, AddressOf myPanelClick
        Next

        ' Every panel must exist before this call, because updateColors touches each index of
        ' myPanel.
        updateColors()

    End Sub

    ''' <summary>
    ''' Copies each myColors entry onto its swatch; it runs after setup and after the reset button
    ''' reloads the colors.
    ''' </summary>
    Public Sub updateColors()
        Dim i As Integer
        For i = 0 To myPanel.GetUpperBound(0)
            myPanel(i).BackColor = myColors(i)
        Next
    End Sub

    Public Sub New()

        setupFlag = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Index of this window's entry in saveWindow; the Activated handler also publishes the
        ' same value to windowWithFocus.
        Me.windowNumber = 2

        Call SetupFrame()

        setupFlag = False
        Me.Text = "Setup Colors"
    End Sub

    Private Sub frmGrid_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 2
    End Sub

    Private Sub frmGrid_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a user close marks the window as not open; other close reasons leave the open flag
        ' as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance stays alive for SetupWindow to show again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' The saved position and the fixed 370 by 550 client size are applied only in the normal
        ' state; the saved window state is applied afterwards.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(370, 550)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are recorded only in the normal state, so a minimized or maximized window does
        ' not overwrite the restore position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub myButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim i As String = CType(sender, Button).Tag
        Dim dlg As New System.Windows.Forms.ColorDialog

        dlg.Color = myPanel(i).BackColor

        dlg.AllowFullOpen = False
        dlg.AnyColor = True
        If (dlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            myColors(i) = dlg.Color
            myPanel(i).BackColor = dlg.Color
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Reloads the colors through SetSystemColors, then repaints every swatch from myColors.
        SetSystemColors()
        updateColors()
    End Sub

    Private Sub myPanelClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim j As Boolean
        ' The Tag holds the panel's index into both myColors and myPanel.
        Dim i As String = CType(sender, Panel).Tag
        Dim dlg As New System.Windows.Forms.ColorDialog
        Dim tmp As New ColorDialog

        j = True
        If Not j Then
            dlg.Color = myPanel(i).BackColor
            dlg.AllowFullOpen = True
            dlg.AnyColor = True
            If (dlg.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                myColors(i) = dlg.Color
                myPanel(i).BackColor = dlg.Color
            End If
        Else
            ' The dialog opens on the panel's current color; only an OK result writes the new
            ' color to both the shared array and the swatch, so cancelling changes nothing.
            tmp.Color = myPanel(i).BackColor
            If (tmp.ShowDialog() = Windows.Forms.DialogResult.OK) Then
                myColors(i) = tmp.Color
                myPanel(i).BackColor = tmp.Color
            End If
        End If
        ' Both dialogs are released whichever way the dialog was closed.
        tmp.Dispose()
        dlg.Dispose()

    End Sub

End Class
