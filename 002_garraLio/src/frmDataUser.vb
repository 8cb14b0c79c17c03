''' <summary>
''' Window 33: the live user inputs, the eight analog channels and the four frequency channels, each
''' under the name the user gave it, in the units of its own scale and offset (userValue).
''' </summary>
Public Class frmDataUser

    Private windowNumber As Integer

    Public Grid As statusGrid

    Private setupFlag As Boolean = True

    Sub New()
        MyBase.New()
        InitializeComponent()
        windowNumber = 33

        Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Text = "User Data"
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

        If setupFlag Then
            Grid = New statusGrid
            Grid.Font = Font
            Grid.ReadOnly = True
            Grid.ScrollBars = ScrollBars.None
            Grid.ColumnCount = 12
            Grid.RowCount = 2
            ' Row 0 holds the names and row 1 the values below them.
            Grid.Rows(0).DefaultCellStyle.BackColor = backColorLabel
            Grid.Rows(0).DefaultCellStyle.ForeColor = foreColorLabel
            Grid.Rows(1).DefaultCellStyle.BackColor = backColorData
            Grid.Rows(1).DefaultCellStyle.ForeColor = foreColorData
            For row As Integer = 0 To 1
                Grid.Rows(row).DefaultCellStyle.SelectionBackColor = Grid.Rows(row).DefaultCellStyle.BackColor
                Grid.Rows(row).DefaultCellStyle.SelectionForeColor = Grid.Rows(row).DefaultCellStyle.ForeColor
            Next
            For col As Integer = 0 To Grid.ColumnCount - 1
                Grid.Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next
            Controls.Add(Grid)
            Grid.Visible = True
            setupFlag = False
        End If
        moveGrid()
        Visible = True

        ' The names are reloaded on every call, as frmDigitalNames may have changed them.
        For i As Integer = 0 To 7
            Grid(i, 0).Value = Trim(engineData.analogChannelName(i).nameString)
        Next
        For i As Integer = 0 To 3
            Grid(8 + i, 0).Value = Trim(engineData.frequencyChannelName(i).nameString)
        Next
        UpdateDataGrid()
    End Sub

    Private Sub moveGrid()
        If setupFlag Then Exit Sub
        Grid.Location = New Point(0, 0)
        Grid.Size = ClientSize
        For col As Integer = 0 To Grid.ColumnCount - 1
            Grid.Columns(col).Width = Math.Max(10, ClientSize.Width \ Grid.ColumnCount)
        Next
        For row As Integer = 0 To Grid.RowCount - 1
            Grid.Rows(row).Height = Math.Max(10, ClientSize.Height \ Grid.RowCount)
        Next
    End Sub

    ''' <summary>
    ''' Called by the main timer with the values CalUserData worked out from the last packet.
    ''' </summary>
    Public Sub UpdateDataGrid()
        If setupFlag Then Exit Sub
        For i As Integer = 0 To 7
            Grid(i, 1).Value = realTimeData.userAnalog(i).userValue.ToString("F2")
        Next
        For i As Integer = 0 To 3
            Grid(8 + i, 1).Value = realTimeData.digitalInputFrequency(i).userValue.ToString("F1")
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
        moveGrid()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
End Class
