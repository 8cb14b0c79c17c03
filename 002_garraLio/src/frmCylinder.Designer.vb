<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCylinder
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCylinder))
    Me.MyFrameBox2 = New garraLio.MyFrameBox
    Me.Label17 = New System.Windows.Forms.Label
    Me.MyTextBox16 = New garraLio.MyTextBox
    Me.MyTextBox15 = New garraLio.MyTextBox
    Me.MyTextBox14 = New garraLio.MyTextBox
    Me.MyTextBox13 = New garraLio.MyTextBox
    Me.MyTextBox12 = New garraLio.MyTextBox
    Me.MyTextBox11 = New garraLio.MyTextBox
    Me.MyTextBox10 = New garraLio.MyTextBox
    Me.MyTextBox9 = New garraLio.MyTextBox
    Me.Label16 = New System.Windows.Forms.Label
    Me.Label15 = New System.Windows.Forms.Label
    Me.Label14 = New System.Windows.Forms.Label
    Me.Label13 = New System.Windows.Forms.Label
    Me.Label12 = New System.Windows.Forms.Label
    Me.Label11 = New System.Windows.Forms.Label
    Me.Label10 = New System.Windows.Forms.Label
    Me.Label9 = New System.Windows.Forms.Label
    Me.MyFrameBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'MyFrameBox2
    '
    Me.MyFrameBox2.BorderColor = System.Drawing.Color.Black
    Me.MyFrameBox2.Controls.Add(Me.Label17)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox16)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox15)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox14)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox13)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox12)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox11)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox10)
    Me.MyFrameBox2.Controls.Add(Me.MyTextBox9)
    Me.MyFrameBox2.Controls.Add(Me.Label16)
    Me.MyFrameBox2.Controls.Add(Me.Label15)
    Me.MyFrameBox2.Controls.Add(Me.Label14)
    Me.MyFrameBox2.Controls.Add(Me.Label13)
    Me.MyFrameBox2.Controls.Add(Me.Label12)
    Me.MyFrameBox2.Controls.Add(Me.Label11)
    Me.MyFrameBox2.Controls.Add(Me.Label10)
    Me.MyFrameBox2.Controls.Add(Me.Label9)
    Me.MyFrameBox2.Location = New System.Drawing.Point(230, 24)
    Me.MyFrameBox2.Name = "MyFrameBox2"
    Me.MyFrameBox2.Size = New System.Drawing.Size(200, 322)
    Me.MyFrameBox2.TabIndex = 1
    Me.MyFrameBox2.TabStop = False
    Me.MyFrameBox2.Text = "MyFrameBox2"
    '
    'Label17
    '
    Me.Label17.AutoSize = True
    Me.Label17.Location = New System.Drawing.Point(25, 38)
    Me.Label17.Name = "Label17"
    Me.Label17.Size = New System.Drawing.Size(45, 13)
    Me.Label17.TabIndex = 18
    Me.Label17.Text = "Label17"
    '
    'MyTextBox16
    '
    Me.MyTextBox16.Location = New System.Drawing.Point(118, 237)
    Me.MyTextBox16.myFormat = "F1"
    Me.MyTextBox16.myMaxValue = 100.0!
    Me.MyTextBox16.myMinValue = 0.0!
    Me.MyTextBox16.myValue = 0.0!
    Me.MyTextBox16.Name = "MyTextBox16"
    Me.MyTextBox16.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox16.TabIndex = 17
    Me.MyTextBox16.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox15
    '
    Me.MyTextBox15.Location = New System.Drawing.Point(118, 203)
    Me.MyTextBox15.myFormat = "F1"
    Me.MyTextBox15.myMaxValue = 100.0!
    Me.MyTextBox15.myMinValue = 0.0!
    Me.MyTextBox15.myValue = 0.0!
    Me.MyTextBox15.Name = "MyTextBox15"
    Me.MyTextBox15.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox15.TabIndex = 16
    Me.MyTextBox15.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox14
    '
    Me.MyTextBox14.Location = New System.Drawing.Point(118, 177)
    Me.MyTextBox14.myFormat = "F1"
    Me.MyTextBox14.myMaxValue = 100.0!
    Me.MyTextBox14.myMinValue = 0.0!
    Me.MyTextBox14.myValue = 0.0!
    Me.MyTextBox14.Name = "MyTextBox14"
    Me.MyTextBox14.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox14.TabIndex = 15
    Me.MyTextBox14.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox13
    '
    Me.MyTextBox13.Location = New System.Drawing.Point(118, 151)
    Me.MyTextBox13.myFormat = "F1"
    Me.MyTextBox13.myMaxValue = 100.0!
    Me.MyTextBox13.myMinValue = 0.0!
    Me.MyTextBox13.myValue = 0.0!
    Me.MyTextBox13.Name = "MyTextBox13"
    Me.MyTextBox13.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox13.TabIndex = 14
    Me.MyTextBox13.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox12
    '
    Me.MyTextBox12.Location = New System.Drawing.Point(118, 114)
    Me.MyTextBox12.myFormat = "F1"
    Me.MyTextBox12.myMaxValue = 100.0!
    Me.MyTextBox12.myMinValue = 0.0!
    Me.MyTextBox12.myValue = 0.0!
    Me.MyTextBox12.Name = "MyTextBox12"
    Me.MyTextBox12.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox12.TabIndex = 13
    Me.MyTextBox12.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox11
    '
    Me.MyTextBox11.Location = New System.Drawing.Point(118, 81)
    Me.MyTextBox11.myFormat = "F1"
    Me.MyTextBox11.myMaxValue = 100.0!
    Me.MyTextBox11.myMinValue = 0.0!
    Me.MyTextBox11.myValue = 0.0!
    Me.MyTextBox11.Name = "MyTextBox11"
    Me.MyTextBox11.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox11.TabIndex = 12
    Me.MyTextBox11.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox10
    '
    Me.MyTextBox10.Location = New System.Drawing.Point(118, 45)
    Me.MyTextBox10.myFormat = "F1"
    Me.MyTextBox10.myMaxValue = 100.0!
    Me.MyTextBox10.myMinValue = 0.0!
    Me.MyTextBox10.myValue = 0.0!
    Me.MyTextBox10.Name = "MyTextBox10"
    Me.MyTextBox10.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox10.TabIndex = 11
    Me.MyTextBox10.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'MyTextBox9
    '
    Me.MyTextBox9.Location = New System.Drawing.Point(118, 19)
    Me.MyTextBox9.myFormat = "F1"
    Me.MyTextBox9.myMaxValue = 100.0!
    Me.MyTextBox9.myMinValue = 0.0!
    Me.MyTextBox9.myValue = 0.0!
    Me.MyTextBox9.Name = "MyTextBox9"
    Me.MyTextBox9.Size = New System.Drawing.Size(50, 20)
    Me.MyTextBox9.TabIndex = 10
    Me.MyTextBox9.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
    '
    'Label16
    '
    Me.Label16.AutoSize = True
    Me.Label16.Location = New System.Drawing.Point(26, 279)
    Me.Label16.Name = "Label16"
    Me.Label16.Size = New System.Drawing.Size(45, 13)
    Me.Label16.TabIndex = 9
    Me.Label16.Text = "Label16"
    '
    'Label15
    '
    Me.Label15.AutoSize = True
    Me.Label15.Location = New System.Drawing.Point(26, 257)
    Me.Label15.Name = "Label15"
    Me.Label15.Size = New System.Drawing.Size(45, 13)
    Me.Label15.TabIndex = 8
    Me.Label15.Text = "Label15"
    '
    'Label14
    '
    Me.Label14.AutoSize = True
    Me.Label14.Location = New System.Drawing.Point(26, 226)
    Me.Label14.Name = "Label14"
    Me.Label14.Size = New System.Drawing.Size(45, 13)
    Me.Label14.TabIndex = 7
    Me.Label14.Text = "Label14"
    '
    'Label13
    '
    Me.Label13.AutoSize = True
    Me.Label13.Location = New System.Drawing.Point(26, 202)
    Me.Label13.Name = "Label13"
    Me.Label13.Size = New System.Drawing.Size(45, 13)
    Me.Label13.TabIndex = 6
    Me.Label13.Text = "Label13"
    '
    'Label12
    '
    Me.Label12.AutoSize = True
    Me.Label12.Location = New System.Drawing.Point(26, 169)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(45, 13)
    Me.Label12.TabIndex = 5
    Me.Label12.Text = "Label12"
    '
    'Label11
    '
    Me.Label11.AutoSize = True
    Me.Label11.Location = New System.Drawing.Point(26, 140)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(45, 13)
    Me.Label11.TabIndex = 4
    Me.Label11.Text = "Label11"
    '
    'Label10
    '
    Me.Label10.AutoSize = True
    Me.Label10.Location = New System.Drawing.Point(26, 102)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(45, 13)
    Me.Label10.TabIndex = 3
    Me.Label10.Text = "Label10"
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Location = New System.Drawing.Point(26, 72)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(39, 13)
    Me.Label9.TabIndex = 2
    Me.Label9.Text = "Label9"
    '
    'frmCylinder
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(532, 430)
    Me.Controls.Add(Me.MyFrameBox2)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.HelpButton = True
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmCylinder"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "frmCylinder"
    Me.MyFrameBox2.ResumeLayout(False)
    Me.MyFrameBox2.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents MyFrameBox2 As MyFrameBox
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents Label16 As System.Windows.Forms.Label
  Friend WithEvents Label15 As System.Windows.Forms.Label
  Friend WithEvents MyTextBox16 As MyTextBox
  Friend WithEvents MyTextBox15 As MyTextBox
  Friend WithEvents MyTextBox14 As MyTextBox
  Friend WithEvents MyTextBox13 As MyTextBox
  Friend WithEvents MyTextBox12 As MyTextBox
  Friend WithEvents MyTextBox11 As MyTextBox
  Friend WithEvents MyTextBox10 As MyTextBox
  Friend WithEvents MyTextBox9 As MyTextBox
  Friend WithEvents Label17 As System.Windows.Forms.Label
End Class
