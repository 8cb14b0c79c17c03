' Sets up a DataGridView for showing per-channel file statistics and draws every header cell
' itself. The constructor fixes the grid's look and behaviour: hidden at first, edited by
' keystroke or F2, no adding, deleting or resizing of rows by the user, double-buffered, with an
' Arial 8 font. OnCellFormatting returns at once. OnCellPainting fills and labels the corner cell,
' the row headers and the column headers, and marks each as handled. Only data cells go on to base
' painting.
#Region "Option And Import Statements"
Option Explicit On

#End Region

''' <summary>
''' This control allows for a different layout of the UI
''' 
''' </summary>
''' <remarks></remarks>
Public Class MyDataGridView
    Inherits DataGridView

#Region "Constructors"

    Sub New()
        ' The grid stays hidden until Visible is set to True.
        Visible = False

        'Apperance
        EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ' With the editing pencil, error glyphs and tooltips all turned off, header cells show
        ' only the text drawn in OnCellPainting.
        ShowEditingIcon = False
        ShowRowErrors = False
        ShowCellToolTips = False
        ShowCellErrors = False

        'Behavior
        AllowUserToAddRows = False
        ' Rows can be added or removed only through code, so the numbers in the row headers always
        ' follow the grid's own row order.
        AllowUserToDeleteRows = False
        AllowUserToResizeColumns = True
        AllowUserToResizeRows = False

        'Headers
        ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.EnableResizing
        ' Row headers keep the same width, so the painted row numbers always have a column of the
        ' same size.
        RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        ' With visual styles off, the header cell styles' BackColor is used, and OnCellPainting
        ' fills header cells with that colour.
        EnableHeadersVisualStyles = False

        'Sizing
        AutoSize = False
        ' Rows keep a fixed height and are never resized to fit their content.
        AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        'selection
        MultiSelect = True

        'double buffering
        Me.DoubleBuffered = True
        ' Painting into an off-screen buffer and skipping the separate background erase cuts
        ' flicker when many header cells are repainted.
        MyBase.SetStyle(ControlStyles.DoubleBuffer Or
                        ControlStyles.AllPaintingInWmPaint, True)

        'fonts
        Me.Font = New Font("Arial", 8, FontStyle.Regular)

    End Sub

#End Region

#Region "Methods excluding event handlers"

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' prevent the cell change operation from occuring
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCellFormatting(ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs)
        ' Because MyBase.OnCellFormatting is not called, CellFormatting handlers attached to this
        ' grid are never raised.
        Exit Sub
    End Sub


    ''' <summary>
    ''' Paints the headers for the data grid view
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnCellPainting(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs)

        ' A new brush, pen and StringFormat are made for each header cell painted, and the Finally
        ' block of that branch disposes them. None of them lasts beyond one paint call.
        Dim cellBackColor As SolidBrush
        Dim cellBorderColor As SolidBrush
        Dim cellFontColor As SolidBrush
        Dim cellBorderPen As Pen
        Dim cellFormat As StringFormat

        ' A row index and a column index of -1 both mean the top-left corner cell, which is
        ' labelled "Channel".
        If e.ColumnIndex = -1 And e.RowIndex = -1 Then
            cellBackColor = New SolidBrush(e.CellStyle.BackColor)
            cellBorderColor = New SolidBrush(GridColor)
            cellBorderPen = New Pen(cellBorderColor)
            cellFormat = New StringFormat
            cellFontColor = New SolidBrush(RowHeadersDefaultCellStyle.ForeColor)
            Try
                e.Graphics.FillRectangle(cellBackColor, e.CellBounds)
                ' Cell bounds end one pixel past the last pixel that belongs to the cell. A cell
                ' at Left 0 with Width 40 has Right 40, so its right border is drawn at x 39. Only
                ' the bottom and right edges are drawn; the cells next to it supply the other two.
                e.Graphics.DrawLine(cellBorderPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(cellBorderPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                cellFormat.Alignment = StringAlignment.Center
                cellFormat.LineAlignment = StringAlignment.Center
                e.Graphics.DrawString("Channel", e.CellStyle.Font, cellFontColor, e.CellBounds, cellFormat)
            Finally
                cellBorderPen.Dispose()
                cellBorderColor.Dispose()
                cellBackColor.Dispose()
                cellFontColor.Dispose()
                cellFormat.Dispose()
                ' Handled is set to True even if drawing throws, which stops the grid from
                ' painting its own version over this cell.
                e.Handled = True
            End Try
        End If

        ' Row header cells show the row number counted from one.
        If e.ColumnIndex = -1 And e.RowIndex >= 0 Then
            cellBackColor = New SolidBrush(e.CellStyle.BackColor)
            cellBorderColor = New SolidBrush(GridColor)
            cellBorderPen = New Pen(cellBorderColor)
            cellFormat = New StringFormat
            cellFontColor = New SolidBrush(RowHeadersDefaultCellStyle.ForeColor)
            Try
                e.Graphics.FillRectangle(cellBackColor, e.CellBounds)
                e.Graphics.DrawLine(cellBorderPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(cellBorderPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                cellFormat.Alignment = StringAlignment.Center
                cellFormat.LineAlignment = StringAlignment.Center
                ' Row index 0 is shown as "1", and row index 4 as "5".
                e.Graphics.DrawString(CStr(e.RowIndex + 1), e.CellStyle.Font, cellFontColor, e.CellBounds, cellFormat)
            Finally
                cellBorderPen.Dispose()
                cellBorderColor.Dispose()
                cellBackColor.Dispose()
                cellFontColor.Dispose()
                cellFormat.Dispose()
                e.Handled = True
            End Try
        End If

        ' Column header cells show a caption taken from the column index. Their text colour comes
        ' from the row header style, not the column header style.
        If e.RowIndex = -1 And e.ColumnIndex >= 0 Then
            cellBackColor = New SolidBrush(e.CellStyle.BackColor)
            cellBorderColor = New SolidBrush(GridColor)
            cellBorderPen = New Pen(cellBorderColor)
            cellFormat = New StringFormat
            cellFontColor = New SolidBrush(RowHeadersDefaultCellStyle.ForeColor)
            Try
                e.Graphics.FillRectangle(cellBackColor, e.CellBounds)
                e.Graphics.DrawLine(cellBorderPen, e.CellBounds.Left, e.CellBounds.Bottom - 1, e.CellBounds.Right - 1, e.CellBounds.Bottom - 1)
                e.Graphics.DrawLine(cellBorderPen, e.CellBounds.Right - 1, e.CellBounds.Top, e.CellBounds.Right - 1, e.CellBounds.Bottom)
                cellFormat.Alignment = StringAlignment.Center
                cellFormat.LineAlignment = StringAlignment.Center
                Dim tmp_cellString As String
                ' The first Case whose frmGlobal constant equals the column index sets the
                ' caption. A column index that matches none of the constants shows "Unknown".
                Select Case e.ColumnIndex
                    Case frmGlobal.FILE_NAME_COLUMN
                        tmp_cellString = "File"
                    Case frmGlobal.NAME_COLUMN
                        tmp_cellString = "Name"
                    Case frmGlobal.POINTS_COLUMN
                        tmp_cellString = "Points"
                    Case frmGlobal.MIN_TIME_COLUMN
                        tmp_cellString = "Min Time"
                    Case frmGlobal.MAX_TIME_COLUMN
                        tmp_cellString = "Max Time"
                    Case frmGlobal.MIN_DATA_COLUMN
                        tmp_cellString = "Min Data"
                    Case frmGlobal.MAX_DATA_COLUMN
                        tmp_cellString = "Max Data"
                    Case Else
                        tmp_cellString = "Unknown"
                End Select

                e.Graphics.DrawString(tmp_cellString, e.CellStyle.Font, cellFontColor, e.CellBounds, cellFormat)
            Finally
                cellBorderPen.Dispose()
                cellBorderColor.Dispose()
                cellBackColor.Dispose()
                cellFontColor.Dispose()
                cellFormat.Dispose()
                e.Handled = True
            End Try
        End If

        ' Each header branch sets Handled, so only data cells reach the base painting.
        If Not e.Handled Then
            MyBase.OnCellPainting(e)
        End If

    End Sub

#End Region

End Class
