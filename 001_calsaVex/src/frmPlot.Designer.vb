<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlot
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlot))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.menuZoomIn = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomOut = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuZoomOutPrevious = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuReset = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuSwapCursors = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuResetCursors = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.menuPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuPrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.menuCopyToClipboard = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument()
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog()
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog()
        Me.PrintDialog1 = New System.Windows.Forms.PrintDialog()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuZoomIn, Me.menuZoomOut, Me.menuZoomOutPrevious, Me.menuReset, Me.menuSwapCursors, Me.menuResetCursors, Me.ToolStripSeparator1, Me.menuPrint, Me.menuPrintPreview, Me.menuCopyToClipboard, Me.ToolStripSeparator2})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(211, 236)
        '
        'menuZoomIn
        '
        Me.menuZoomIn.Name = "menuZoomIn"
        Me.menuZoomIn.Size = New System.Drawing.Size(210, 22)
        Me.menuZoomIn.Text = "Zoom In"
        '
        'menuZoomOut
        '
        Me.menuZoomOut.Name = "menuZoomOut"
        Me.menuZoomOut.Size = New System.Drawing.Size(210, 22)
        Me.menuZoomOut.Text = "Zoom Out"
        '
        'menuZoomOutPrevious
        '
        Me.menuZoomOutPrevious.Name = "menuZoomOutPrevious"
        Me.menuZoomOutPrevious.Size = New System.Drawing.Size(210, 22)
        Me.menuZoomOutPrevious.Text = "Zoom Out Previous"
        '
        'menuReset
        '
        Me.menuReset.Name = "menuReset"
        Me.menuReset.Size = New System.Drawing.Size(210, 22)
        Me.menuReset.Text = "Reset Zoom"
        '
        'menuSwapCursors
        '
        Me.menuSwapCursors.Name = "menuSwapCursors"
        Me.menuSwapCursors.Size = New System.Drawing.Size(210, 22)
        Me.menuSwapCursors.Text = "Swap Cursor Focus"
        '
        'menuResetCursors
        '
        Me.menuResetCursors.Name = "menuResetCursors"
        Me.menuResetCursors.Size = New System.Drawing.Size(210, 22)
        Me.menuResetCursors.Text = "Reset Cursors"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(207, 6)
        '
        'menuPrint
        '
        Me.menuPrint.Name = "menuPrint"
        Me.menuPrint.Size = New System.Drawing.Size(210, 22)
        Me.menuPrint.Text = "Print"
        '
        'menuPrintPreview
        '
        Me.menuPrintPreview.Name = "menuPrintPreview"
        Me.menuPrintPreview.Size = New System.Drawing.Size(210, 22)
        Me.menuPrintPreview.Text = "Print Preview"
        '
        'menuCopyToClipboard
        '
        Me.menuCopyToClipboard.Name = "menuCopyToClipboard"
        Me.menuCopyToClipboard.Size = New System.Drawing.Size(210, 22)
        Me.menuCopyToClipboard.Text = "Copy Figure To Clipboard"
        '
        'PrintDocument1
        '
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.Visible = False
        '
        'PrintDialog1
        '
        Me.PrintDialog1.UseEXDialog = True
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(207, 6)
        '
        'frmPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(529, 504)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPlot"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmPlot"
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents menuZoomIn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZoomOut As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuReset As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents menuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintDialog1 As System.Windows.Forms.PrintDialog
    Friend WithEvents menuCopyToClipboard As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuZoomOutPrevious As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuSwapCursors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuResetCursors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
End Class
