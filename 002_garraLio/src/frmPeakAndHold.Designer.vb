<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPeakAndHold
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPeakAndHold))
        Me.Grid = New garraLio.MyOtherDataGridView
        Me.AdaptiveCheckBox = New System.Windows.Forms.CheckBox
        Me.RowLabel0 = New System.Windows.Forms.Label
        Me.RowLabel1 = New System.Windows.Forms.Label
        Me.RowLabel2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.Location = New System.Drawing.Point(110, 35)
        Me.Grid.ColumnHeadersHeight = 22
        Me.Grid.MyTypeFlag = CType(100, Byte)
        Me.Grid.MyUnitFlag = CType(100, Byte)
        Me.Grid.Name = "Grid"
        Me.Grid.RowHeadersVisible = False
        Me.Grid.RowTemplate.Height = 22
        Me.Grid.ScrollBars = System.Windows.Forms.ScrollBars.None
        '
        'RowLabel0
        '
        Me.RowLabel0.AutoSize = True
        Me.RowLabel0.Location = New System.Drawing.Point(10, 61)
        Me.RowLabel0.Name = "RowLabel0"
        Me.RowLabel0.Text = "Peak Duty (%)"
        '
        'RowLabel1
        '
        Me.RowLabel1.AutoSize = True
        Me.RowLabel1.Location = New System.Drawing.Point(10, 83)
        Me.RowLabel1.Name = "RowLabel1"
        Me.RowLabel1.Text = "Delay"
        '
        'RowLabel2
        '
        Me.RowLabel2.AutoSize = True
        Me.RowLabel2.Location = New System.Drawing.Point(10, 105)
        Me.RowLabel2.Name = "RowLabel2"
        Me.RowLabel2.Text = "Flyback"
        Me.Grid.Size = New System.Drawing.Size(395, 90)
        Me.Grid.TabIndex = 1
        '
        'AdaptiveCheckBox
        '
        Me.AdaptiveCheckBox.AutoSize = True
        Me.AdaptiveCheckBox.Location = New System.Drawing.Point(10, 10)
        Me.AdaptiveCheckBox.Name = "AdaptiveCheckBox"
        Me.AdaptiveCheckBox.TabIndex = 0
        Me.AdaptiveCheckBox.Text = "Adaptive Peak and Hold"
        '
        'frmPeakAndHold
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 140)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.RowLabel0)
        Me.Controls.Add(Me.RowLabel1)
        Me.Controls.Add(Me.RowLabel2)
        Me.Controls.Add(Me.AdaptiveCheckBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPeakAndHold"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Injector Peak and Hold"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RowLabel0 As System.Windows.Forms.Label
    Friend WithEvents RowLabel1 As System.Windows.Forms.Label
    Friend WithEvents RowLabel2 As System.Windows.Forms.Label
    Friend WithEvents Grid As garraLio.MyOtherDataGridView
    Friend WithEvents AdaptiveCheckBox As System.Windows.Forms.CheckBox
End Class
