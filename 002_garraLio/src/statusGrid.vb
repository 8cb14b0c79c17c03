''' <summary>
''' Grid that starts hidden, with row and column headers turned off and selection drawn in the
''' normal cell colours, so a selected cell looks like every other cell.
''' </summary>
Public Class statusGrid
    Inherits System.Windows.Forms.DataGridView
    Sub New()
        ' Starts hidden, so the owner has to set Visible before the grid appears.
        Me.Visible = False
        ' The Cell will be set to edit with the first key stroke
        Me.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
        ' Do not show the edit icon as the cell is set to edit t the on key stroke anyway.
        Me.ShowEditingIcon = False
        ' We will internaly modify data
        Me.ShowRowErrors = False
        Me.ShowCellToolTips = False
        Me.ShowCellErrors = False
        Me.AllowUserToAddRows = False
        Me.AllowUserToDeleteRows = False
        Me.AllowUserToResizeColumns = True
        Me.AllowUserToResizeRows = False
        Me.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        Me.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.EnableHeadersVisualStyles = False
        Me.AutoSize = False
        Me.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        Me.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        Me.MultiSelect = False
        Me.DoubleBuffered = True
        Me.Enabled = True 'this allows clicks before activate
        Me.DefaultCellStyle.BackColor = Color.LightBlue
        Me.DefaultCellStyle.ForeColor = Color.Black
        ' These copy the colours set on the two lines above at this moment. If BackColor or
        ' ForeColor is changed later, the selection colours do not follow it.
        Me.DefaultCellStyle.SelectionBackColor = Me.DefaultCellStyle.BackColor
        Me.DefaultCellStyle.SelectionForeColor = Me.DefaultCellStyle.ForeColor
        Me.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        Me.RowHeadersVisible = False
        Me.ColumnHeadersVisible = False
    End Sub
End Class
