''' <summary>
''' Lets the user pick the marker, background and tracer colours used by the fuel, ignition and
''' desired-lambda tables, with one swatch button per setting. The constructor creates 17 label and
''' button pairs and tags each button with its index, so one shared click handler can map it to the
''' matching shared colour variable. SetupFrame copies those colours onto the buttons, and MoveFrame
''' lays the pairs out in rows. After a colour changes, the matching Reset routine recomputes grid
''' cell colours or repaints open forms. SetupWindow and the closing handler keep the window's
''' position, state and open flag in its saveWindow slot.
''' </summary>
Public Class frmSystemColors

    ''' <summary>
    ''' Index of this form's slot in saveWindow, fixed at 20 in the constructor and used by every
    ''' position and state save or restore.
    ''' </summary>
    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' An upper bound of 16 gives 17 elements, one per colour setting in SetupFrame; the loops use
    ''' UBound of myLabels for both arrays, so the two must stay the same size.
    ''' </summary>
    Dim myLabels(16) As Label
    Dim myButton(16) As Button

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        windowNumber = 20

        ' Add any initialization after the InitializeComponent() call.
        Dim i As Integer


        For i = 0 To UBound(myLabels)
            myLabels(i) = New Label
            myLabels(i).Visible = True
            myLabels(i).AutoSize = True
            myLabels(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            Me.Controls.Add(myLabels(i))
            myButton(i) = New Button
            myButton(i).Visible = True
            Me.Controls.Add(myButton(i))
            ' store data
            myButton(i).Tag = i
            ' add click event handler
            AddHandler myButton(i).Click, AddressOf myButtonClick
        Next
        Me.Text = "System Colors"
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Marks this form as focused with the same number 20 as its saveWindow slot; deactivation
        ' resets the value to 0.
        windowWithFocus = 20
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user-initiated close marks the window as not open, so a close for any other
        ' reason leaves the flag set; the window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the instance and its controls survive to be shown again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Bounds are applied only while the form is Normal and before the saved state is restored,
        ' so they become the restore size if that state is maximised; SaveFormPosition likewise
        ' records bounds only in the Normal state.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        SetupFrame()
        setupFlag = False
        MoveFrame()
    End Sub

    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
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

    Private Sub SetupFrame()
        myLabels(0).Text = "Fuel Table Mark #1"
        myLabels(1).Text = "Fuel Table Mark #2"
        myLabels(2).Text = "Fuel Table Mark #3"
        myLabels(3).Text = "Fuel Table Mark #4"
        myLabels(4).Text = "Ignition Table Mark #1"
        myLabels(5).Text = "Ignition Table Mark #2"
        myLabels(6).Text = "Ignition Table Mark #3"
        myLabels(7).Text = "Ignition Table Mark #4"
        myLabels(8).Text = "Desired Lambda Table Mark #1"
        myLabels(9).Text = "Desired Lambda Table Mark #2"
        myLabels(10).Text = "Desired Lambda Table Mark #3"
        myLabels(11).Text = "Desired Lambda Table Mark #4"

        myLabels(12).Text = "Fuel Adjustment Background"
        myLabels(13).Text = "Ignition Adjustment BackGround"
        myLabels(14).Text = "Fuel Tracer"
        myLabels(15).Text = "Ignition Tracer"
        myLabels(16).Text = "Desired Lambda Tracer"

        myButton(0).BackColor = FuelArrayMarkerColor(0)
        myButton(1).BackColor = FuelArrayMarkerColor(1)
        myButton(2).BackColor = FuelArrayMarkerColor(2)
        myButton(3).BackColor = FuelArrayMarkerColor(3)
        myButton(4).BackColor = IgnitionArrayMarkerColor(0)
        myButton(5).BackColor = IgnitionArrayMarkerColor(1)
        myButton(6).BackColor = IgnitionArrayMarkerColor(2)
        myButton(7).BackColor = IgnitionArrayMarkerColor(3)
        myButton(8).BackColor = DesiredLambdaArrayMarkerColor(0)
        myButton(9).BackColor = DesiredLambdaArrayMarkerColor(1)
        myButton(10).BackColor = DesiredLambdaArrayMarkerColor(2)
        myButton(11).BackColor = DesiredLambdaArrayMarkerColor(3)

        myButton(12).BackColor = FuelFormsBackGroundColor
        myButton(13).BackColor = IgnitionFormsBackGroundColor
        myButton(14).BackColor = FuelTracerColor
        myButton(15).BackColor = IgnitionTracerColor
        myButton(16).BackColor = DesiredLambdaTracerColor

    End Sub

    Private Sub MoveFrame()
        ' Row i sits at y = 10 + 30*i, with the label 5 pixels lower to line up with its button,
        ' so row 16 is at 490 and the Reset button at 10 + 30*17 = 520, one row below the last.
        Dim x = 10
        Dim y = 10
        Dim dx = 180
        Dim dy = 30
        Dim i As Integer
        For i = 0 To UBound(myLabels)
            myLabels(i).Location = New Point(x, y + dy * i + 5)
            myButton(i).Location = New Point(x + dx, y + dy * i)
        Next
        ResetButton.Location = New Point(10, y + dy * 17)
    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myColor As Color
        ' The constructor's Tag gives the index: 0-3, 4-7 and 8-11 map to marker slots 0-3 of the
        ' fuel, ignition and desired-lambda arrays by subtracting 0, 4 or 8, so button 9 edits
        ' desired-lambda marker 1.
        Dim buttonNumber As Integer = CInt(CType(sender, Button).Tag)
        Select Case buttonNumber
            Case 0, 1, 2, 3
                myColor = FuelArrayMarkerColor(buttonNumber)
            Case 4, 5, 6, 7
                myColor = IgnitionArrayMarkerColor(buttonNumber - 4)
            Case 8, 9, 10, 11
                myColor = DesiredLambdaArrayMarkerColor(buttonNumber - 8)
            Case 12
                myColor = FuelFormsBackGroundColor
            Case 13
                myColor = IgnitionFormsBackGroundColor
            Case 14
                myColor = FuelTracerColor
            Case 15
                myColor = IgnitionTracerColor
            Case 16
                myColor = DesiredLambdaTracerColor
            Case Else
                MsgBox("Invalid button")
        End Select
        Dim myColorDialog As New ColorDialog
        ' The dialog opens on the current colour, and a cancel yields that same colour, so the
        ' comparison below skips every update when nothing new was chosen.
        myColorDialog.Color = myColor
        Dim tmpColor As Color
        If myColorDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            tmpColor = myColorDialog.Color
        Else
            tmpColor = myColor
        End If
        myColorDialog.Dispose()

        ' Only an actual change writes the shared variable and runs the matching reset; SetupFrame
        ' runs either way to refresh the swatches.
        If tmpColor <> myColor Then
            Select Case buttonNumber
                Case 0, 1, 2, 3
                    FuelArrayMarkerColor(buttonNumber) = tmpColor
                    ResetFuelGridColors()
                Case 4, 5, 6, 7
                    IgnitionArrayMarkerColor(buttonNumber - 4) = tmpColor
                    ResetIgnitionGridColors()
                Case 8, 9, 10, 11
                    DesiredLambdaArrayMarkerColor(buttonNumber - 8) = tmpColor
                    ResetLambdaGridColors()
                Case 12
                    FuelFormsBackGroundColor = tmpColor
                    resetFuelFormColors()
                Case 13
                    IgnitionFormsBackGroundColor = tmpColor
                    resetIgnitionFormColors()
                Case 14
                    FuelTracerColor = tmpColor
                    resetTracerColors()
                Case 15
                    IgnitionTracerColor = tmpColor
                    resetTracerColors()
                Case 16
                    DesiredLambdaTracerColor = tmpColor
                    resetTracerColors()
                Case Else
                    MsgBox("Invalid button")
            End Select
            ' From this handler only the first fuel and first ignition markers trigger
            ' updateCompAColors, while the reset button always calls it.
            If buttonNumber = 0 Or buttonNumber = 4 Then
                frmMain.updateCompAColors()
            End If
        End If
        SetupFrame()
    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click

        ' ResetSystemColors runs first, so the swatches and every grid and form are then rebuilt
        ' from the values it leaves in the shared colour variables.
        ResetSystemColors()
        SetupFrame()
        ResetFuelGridColors()
        ResetIgnitionGridColors()
        ResetLambdaGridColors()
        frmMain.updateCompAColors()
        resetFuelFormColors()
        resetIgnitionFormColors()
        resetTracerColors()

    End Sub

    Private Sub ResetFuelGridColors()
        Dim z As Integer = UBound(arrayData.fuel.backgroundColor, 1)
        Dim x As Integer
        Dim n As Integer = UBound(arrayData.fuel.backgroundColor, 2)
        Dim i, j As Integer
        For i = 0 To UBound(arrayData.fuel.backgroundColor, 2)
            For j = 0 To UBound(arrayData.fuel.backgroundColor, 1)
                ' Each 2x2 block of cells shares one extraArray entry: pairs along the second
                ' index i step by one entry, and pairs along the first index j step by n\2 + 1.
                ' With n = 15 that stride is 8, so cell (j=5, i=3) reads entry 3\2 + 5\2*8 = 1 +
                ' 16 = 17.
                x = i \ 2 + j \ 2 * (n \ 2 + 1)
                ' The last argument tells decodeColorIndex which table the colour is for: 1 for
                ' fuel, 2 for ignition, 3 for desired lambda. Each grid is reloaded only if it is
                ' visible.
                arrayData.fuel.backgroundColor(j, i) = decodeColorIndex(engineData.extraArray(x), i, j, 1)
            Next
        Next
        If frmMain.frmFuelGrid.Visible Then frmMain.frmFuelGrid.LoadData()
    End Sub
    Private Sub ResetIgnitionGridColors()
        Dim z As Integer = UBound(arrayData.ignition.backgroundColor, 1)
        Dim x As Integer
        Dim n As Integer = UBound(arrayData.ignition.backgroundColor, 2)
        Dim i, j As Integer
        For i = 0 To n
            For j = 0 To z
                ' Same block mapping as the fuel grid, using this table's own bounds.
                x = i \ 2 + j \ 2 * (n \ 2 + 1)
                arrayData.ignition.backgroundColor(j, i) = decodeColorIndex(engineData.extraArray(x), i, j, 2)
            Next
        Next
        If frmMain.frmIgnitionGrid.Visible Then frmMain.frmIgnitionGrid.LoadData()
    End Sub

    Private Sub ResetLambdaGridColors()
        Dim z As Integer = UBound(arrayData.desiredLambda.backgroundColor, 1)
        Dim x As Integer
        Dim n As Integer = UBound(arrayData.desiredLambda.backgroundColor, 2)
        Dim i, j As Integer
        For i = 0 To n
            For j = 0 To z
                x = i \ 2 + j \ 2 * (n \ 2 + 1)
                arrayData.desiredLambda.backgroundColor(j, i) = decodeColorIndex(engineData.extraArray(x), i, j, 3)
            Next
        Next
        If frmMain.frmDesiredLambdaGrid.Visible Then frmMain.frmDesiredLambdaGrid.LoadData()
    End Sub

    Private Sub resetIgnitionFormColors()

        ' Only visible forms are recoloured; frmCompArray entries 2 and 3 and the ignition grid
        ' take the ignition background.
        If frmMain.frmCompArray(2).Visible Then frmMain.frmCompArray(2).BackColor = IgnitionFormsBackGroundColor
        If frmMain.frmCompArray(3).Visible Then frmMain.frmCompArray(3).BackColor = IgnitionFormsBackGroundColor
        If frmMain.frmIgnitionGrid.Visible Then frmMain.frmIgnitionGrid.BackColor = IgnitionFormsBackGroundColor

    End Sub

    Private Sub resetFuelFormColors()

        ' frmCompArray entries 0 and 1, the fuel grid and the desired-lambda grid all take the
        ' fuel background, so button 12 changes both of those table grids.
        If frmMain.frmCompArray(0).Visible Then frmMain.frmCompArray(0).BackColor = FuelFormsBackGroundColor
        If frmMain.frmCompArray(1).Visible Then frmMain.frmCompArray(1).BackColor = FuelFormsBackGroundColor
        If frmMain.frmFuelGrid.Visible Then frmMain.frmFuelGrid.BackColor = FuelFormsBackGroundColor
        If frmMain.frmDesiredLambdaGrid.Visible Then frmMain.frmDesiredLambdaGrid.BackColor = FuelFormsBackGroundColor
    End Sub

    Private Sub resetTracerColors()

    End Sub

End Class
