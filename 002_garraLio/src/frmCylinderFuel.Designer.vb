<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCylinderFuel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCylinderFuel))
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TypeComboBox = New garraLio.MyComboBox
        Me.InputGrid = New garraLio.MyOtherDataGridView
        Me.Grid = New garraLio.MyOtherDataGridView
        Me.SuspendLayout()
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.AutoSize = True
        Me.EnableCheckBox.Location = New System.Drawing.Point(10, 12)
        Me.EnableCheckBox.Name = "EnableCheckBox"
        Me.EnableCheckBox.TabIndex = 0
        Me.EnableCheckBox.Text = "Enable"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(120, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Input"
        '
        'TypeComboBox
        '
        Me.TypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox.Location = New System.Drawing.Point(160, 10)
        Me.TypeComboBox.Name = "TypeComboBox"
        Me.TypeComboBox.Size = New System.Drawing.Size(80, 21)
        Me.TypeComboBox.TabIndex = 1
        '
        'InputGrid
        '
        Me.InputGrid.ColumnHeadersVisible = False
        Me.InputGrid.Location = New System.Drawing.Point(10, 62)
        Me.InputGrid.Name = "InputGrid"
        Me.InputGrid.RowHeadersVisible = False
        Me.InputGrid.RowTemplate.Height = 22
        Me.InputGrid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.InputGrid.Size = New System.Drawing.Size(73, 91)
        Me.InputGrid.TabIndex = 2
        '
        'Grid
        '
        Me.Grid.ColumnHeadersHeight = 22
        Me.Grid.Location = New System.Drawing.Point(90, 40)
        Me.Grid.MyTypeFlag = CType(0, Byte)
        Me.Grid.MyUnitFlag = CType(100, Byte)
        Me.Grid.Name = "Grid"
        Me.Grid.RowHeadersWidth = 40
        Me.Grid.RowTemplate.Height = 22
        Me.Grid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.Grid.Size = New System.Drawing.Size(459, 113)
        Me.Grid.TabIndex = 3
        '
        'frmCylinderFuel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 165)
        Me.Controls.Add(Me.EnableCheckBox)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TypeComboBox)
        Me.Controls.Add(Me.InputGrid)
        Me.Controls.Add(Me.Grid)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCylinderFuel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Cylinder Compensation - Fuel"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TypeComboBox As garraLio.MyComboBox
    Friend WithEvents InputGrid As garraLio.MyOtherDataGridView
    Friend WithEvents Grid As garraLio.MyOtherDataGridView
End Class
