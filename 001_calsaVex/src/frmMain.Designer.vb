<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.menuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.menuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.menuPlot = New System.Windows.Forms.ToolStripMenuItem
        Me.menuPlotSingle = New System.Windows.Forms.ToolStripMenuItem
        Me.menuPlotMulti = New System.Windows.Forms.ToolStripMenuItem
        Me.menuPlotCross = New System.Windows.Forms.ToolStripMenuItem
        Me.menuPlotOverlay = New System.Windows.Forms.ToolStripMenuItem
        Me.menuView = New System.Windows.Forms.ToolStripMenuItem
        Me.menuGridLines = New System.Windows.Forms.ToolStripMenuItem
        Me.menuColors = New System.Windows.Forms.ToolStripMenuItem
        Me.menuPageSetup = New System.Windows.Forms.ToolStripMenuItem
        Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.menuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuPlot, Me.menuView, Me.menuHelp})
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuOpen, Me.menuExit})
        Me.menuFile.Text = "&File"
        Me.menuOpen.Text = "&Open..."
        Me.menuExit.Text = "E&xit"
        Me.menuPlot.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuPlotSingle, Me.menuPlotMulti, Me.menuPlotCross, Me.menuPlotOverlay})
        Me.menuPlot.Text = "&Plot"
        Me.menuPlotSingle.Text = "&Single"
        Me.menuPlotMulti.Text = "&Multi"
        Me.menuPlotCross.Text = "&Cross"
        Me.menuPlotOverlay.Text = "&Overlay"
        Me.menuView.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuGridLines, Me.menuColors, Me.menuPageSetup})
        Me.menuView.Text = "&View"
        Me.menuGridLines.Checked = True
        Me.menuGridLines.CheckOnClick = True
        Me.menuGridLines.Text = "&Grid Lines"
        Me.menuColors.Text = "&Colors..."
        Me.menuPageSetup.Text = "&Page Setup..."
        Me.menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAbout})
        Me.menuHelp.Text = "&Help"
        Me.menuAbout.Text = "&About..."
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        Me.OpenFileDialog1.Multiselect = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 562)
        Me.Controls.Add(Me.MenuStrip1)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "calsaVex"
        Me.MenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents menuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPlot As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPlotSingle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPlotMulti As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPlotCross As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPlotOverlay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuView As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuGridLines As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuColors As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuPageSetup As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents menuAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
