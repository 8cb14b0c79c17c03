<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBasic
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBasic))
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox
        Me.Grid = New garraLio.MyOtherDataGridView
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.RevLimitBox = New garraLio.MyTextBox
        Me.IdleRpmBox = New garraLio.MyTextBox
        Me.RpmLabel = New System.Windows.Forms.Label
        Me.RowLabel0 = New System.Windows.Forms.Label
        Me.RowLabel1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(10, 10)
        Me.EnableCheckBox.Name = "EnableCheckBox"
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = "Basic Mode Enable"
        '
        'Grid
        '
        Me.Grid.Location = New System.Drawing.Point(130, 40)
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
        Me.RowLabel0.Location = New System.Drawing.Point(10, 66)
        Me.RowLabel0.Name = "RowLabel0"
        Me.RowLabel0.Text = "Fuel Trim (%)"
        '
        'RowLabel1
        '
        Me.RowLabel1.AutoSize = True
        Me.RowLabel1.Location = New System.Drawing.Point(10, 88)
        Me.RowLabel1.Name = "RowLabel1"
        Me.RowLabel1.Text = "Ignition Trim (Deg)"
        Me.Grid.Size = New System.Drawing.Size(230, 68)
        Me.Grid.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 130)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Rev Limit Bump"
        '
        'RevLimitBox
        '
        Me.RevLimitBox.Location = New System.Drawing.Point(150, 127)
        Me.RevLimitBox.myFormat = "F0"
        Me.RevLimitBox.myMaxValue = 255.0!
        Me.RevLimitBox.myMinValue = 0.0!
        Me.RevLimitBox.Name = "RevLimitBox"
        Me.RevLimitBox.Size = New System.Drawing.Size(60, 20)
        Me.RevLimitBox.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 160)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Idle RPM Adder"
        '
        'IdleRpmBox
        '
        Me.IdleRpmBox.Location = New System.Drawing.Point(150, 157)
        Me.IdleRpmBox.myFormat = "F0"
        Me.IdleRpmBox.myMaxValue = 1000.0!
        Me.IdleRpmBox.myMinValue = -1000.0!
        Me.IdleRpmBox.Name = "IdleRpmBox"
        Me.IdleRpmBox.Size = New System.Drawing.Size(60, 20)
        Me.IdleRpmBox.TabIndex = 3
        '
        'RpmLabel
        '
        Me.RpmLabel.AutoSize = True
        Me.RpmLabel.Location = New System.Drawing.Point(10, 190)
        Me.RpmLabel.Name = "RpmLabel"
        '
        'frmBasic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 215)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Controls.Add(Me.Grid)
        Me.Controls.Add(Me.RowLabel0)
        Me.Controls.Add(Me.RowLabel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.RevLimitBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.IdleRpmBox)
        Me.Controls.Add(Me.RpmLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBasic"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Basic Configuration"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RowLabel0 As System.Windows.Forms.Label
    Friend WithEvents RowLabel1 As System.Windows.Forms.Label
    Friend WithEvents Grid As garraLio.MyOtherDataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RevLimitBox As garraLio.MyTextBox
    Friend WithEvents IdleRpmBox As garraLio.MyTextBox
    Friend WithEvents RpmLabel As System.Windows.Forms.Label
End Class
