Public Class frmGrid

    Private windowNumber As Integer

    ''' <summary>
    ''' One row per channel of every file in rawData; the raw index and column index columns are
    ''' hidden and tell which rawData entry and data row a grid row is.
    ''' </summary>
    Public WithEvents Grid As New MyDataGridView

    Public Sub New()
        InitializeComponent()
        windowNumber = frmGridWindowNumber
        Grid.ColumnCount = MAX_TIME_COLUMN + 1
        Grid.Columns(RAW_INDEX_COLUMN).Visible = False
        Grid.Columns(COLUMN_INDEX_COLUMN).Visible = False
        Grid.ReadOnly = True
        Grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        Grid.Dock = DockStyle.Fill
        Grid.Visible = True
        Controls.Add(Grid)
    End Sub

    Private Sub frmGrid_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmGridWindowNumber
    End Sub

    Private Sub frmGrid_Deactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = WindowState
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' Places the window from saveWindow when it opens and lists every loaded channel.
    ''' </summary>
    Public Sub SetupWindow()
        Dim fileIndex, columnIndex As Integer

        If Not Visible Then
            saveWindow(windowNumber).open = True
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
            WindowState = saveWindow(windowNumber).windowState
        End If
        Grid.Rows.Clear()
        For fileIndex = 0 To currentFileIndex - 1
            With rawData(fileIndex)
                For columnIndex = 1 To UBound(.name)
                    Grid.Rows.Add(.fileNameNoPath, .name(columnIndex), .points, fileIndex, columnIndex, _
                                  Format(.min(columnIndex), .format(columnIndex)), Format(.max(columnIndex), .format(columnIndex)), _
                                  Format(.min(0), .format(0)), Format(.max(0), .format(0)))
                Next
            End With
        Next
        Visible = True
    End Sub

    ''' <summary>
    ''' Plots the selected channels, taken from the top of the grid down, so for a cross plot the
    ''' topmost selected channel is x. A single plot opens one figure per selected channel.
    ''' </summary>
    Public Sub PlotSelected(ByVal plotType As Integer)
        Dim fileIndex As New List(Of Integer)
        Dim columnIndex As New List(Of Integer)
        Dim rowIndex As Integer

        For rowIndex = 0 To Grid.RowCount - 1
            If Grid.Rows(rowIndex).Selected Then
                fileIndex.Add(Grid.Rows(rowIndex).Cells(RAW_INDEX_COLUMN).Value)
                columnIndex.Add(Grid.Rows(rowIndex).Cells(COLUMN_INDEX_COLUMN).Value)
            End If
        Next
        If fileIndex.Count = 0 Or fileIndex.Count > MAX_LINES Or (plotType = PLOT_TYPE_CROSS And fileIndex.Count < 2) Then
            MsgBox("Select 1 to " & MAX_LINES & " channels (at least 2 for a cross plot).", MsgBoxStyle.Exclamation, msgBoxTitle)
            Exit Sub
        End If
        If plotType = PLOT_TYPE_SINGLE Then
            For rowIndex = 0 To fileIndex.Count - 1
                ShowFigure(MakeFigure(plotType, {fileIndex(rowIndex)}, {columnIndex(rowIndex)}))
            Next
        Else
            ShowFigure(MakeFigure(plotType, fileIndex.ToArray(), columnIndex.ToArray()))
        End If
    End Sub

End Class
