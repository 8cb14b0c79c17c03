<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccel))
        Me.DecelFrame = New garraLio.MyFrameBox
        Me.MyTextBox16 = New garraLio.MyTextBox
        Me.MyTextBox15 = New garraLio.MyTextBox
        Me.MyTextBox14 = New garraLio.MyTextBox
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.DecelEnable = New System.Windows.Forms.CheckBox
        Me.AccelFrame = New garraLio.MyFrameBox
        Me.accelTypeLabel = New System.Windows.Forms.Label
        Me.accelTypeCombo = New garraLio.MyComboBox
        Me.MyTextBox13 = New garraLio.MyTextBox
        Me.MyTextBox12 = New garraLio.MyTextBox
        Me.MyTextBox11 = New garraLio.MyTextBox
        Me.MyTextBox10 = New garraLio.MyTextBox
        Me.MyTextBox9 = New garraLio.MyTextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.AccelEnable = New System.Windows.Forms.CheckBox
        Me.IgnStartFrame = New garraLio.MyFrameBox
        Me.MyTextBox17 = New garraLio.MyTextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.MyTextBox8 = New garraLio.MyTextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.IgnStartEnable = New System.Windows.Forms.CheckBox
        Me.FuelStartFrame = New garraLio.MyFrameBox
        Me.MyTextBox7 = New garraLio.MyTextBox
        Me.MyTextBox6 = New garraLio.MyTextBox
        Me.MyTextBox5 = New garraLio.MyTextBox
        Me.MyTextBox4 = New garraLio.MyTextBox
        Me.MyTextBox3 = New garraLio.MyTextBox
        Me.MyTextBox2 = New garraLio.MyTextBox
        Me.MyTextBox1 = New garraLio.MyTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.FuelStartEnable = New System.Windows.Forms.CheckBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.DecelFrame.SuspendLayout()
        Me.AccelFrame.SuspendLayout()
        Me.IgnStartFrame.SuspendLayout()
        Me.FuelStartFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'DecelFrame
        '
        Me.DecelFrame.BorderColor = System.Drawing.Color.Black
        Me.DecelFrame.Controls.Add(Me.MyTextBox16)
        Me.DecelFrame.Controls.Add(Me.MyTextBox15)
        Me.DecelFrame.Controls.Add(Me.MyTextBox14)
        Me.DecelFrame.Controls.Add(Me.Label16)
        Me.DecelFrame.Controls.Add(Me.Label15)
        Me.DecelFrame.Controls.Add(Me.Label14)
        Me.DecelFrame.Controls.Add(Me.DecelEnable)
        Me.DecelFrame.Location = New System.Drawing.Point(399, 291)
        Me.DecelFrame.Name = "DecelFrame"
        Me.DecelFrame.Size = New System.Drawing.Size(259, 166)
        Me.DecelFrame.TabIndex = 3
        Me.DecelFrame.TabStop = False
        Me.DecelFrame.Text = "Decel "
        '
        'MyTextBox16
        '
        Me.MyTextBox16.Location = New System.Drawing.Point(100, 119)
        Me.MyTextBox16.myFormat = "F1"
        Me.MyTextBox16.myMaxValue = 100.0!
        Me.MyTextBox16.myMinValue = 0.0!
        Me.MyTextBox16.myValue = 0.0!
        Me.MyTextBox16.Name = "MyTextBox16"
        Me.MyTextBox16.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox16.TabIndex = 18
        '
        'MyTextBox15
        '
        Me.MyTextBox15.Location = New System.Drawing.Point(104, 83)
        Me.MyTextBox15.myFormat = "F1"
        Me.MyTextBox15.myMaxValue = 100.0!
        Me.MyTextBox15.myMinValue = 0.0!
        Me.MyTextBox15.myValue = 0.0!
        Me.MyTextBox15.Name = "MyTextBox15"
        Me.MyTextBox15.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox15.TabIndex = 17
        '
        'MyTextBox14
        '
        Me.MyTextBox14.Location = New System.Drawing.Point(104, 35)
        Me.MyTextBox14.myFormat = "F1"
        Me.MyTextBox14.myMaxValue = 100.0!
        Me.MyTextBox14.myMinValue = 0.0!
        Me.MyTextBox14.myValue = 0.0!
        Me.MyTextBox14.Name = "MyTextBox14"
        Me.MyTextBox14.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox14.TabIndex = 17
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(53, 116)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(45, 13)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "Label16"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(53, 90)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(45, 13)
        Me.Label15.TabIndex = 4
        Me.Label15.Text = "Label15"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(46, 67)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(45, 13)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "Label14"
        '
        'DecelEnable
        '
        Me.DecelEnable.AutoSize = True
        Me.DecelEnable.Location = New System.Drawing.Point(32, 22)
        Me.DecelEnable.Name = "DecelEnable"
        Me.DecelEnable.Size = New System.Drawing.Size(59, 17)
        Me.DecelEnable.TabIndex = 1
        Me.DecelEnable.Text = "Enable"
        Me.DecelEnable.UseVisualStyleBackColor = True
        '
        'AccelFrame
        '
        Me.AccelFrame.BorderColor = System.Drawing.Color.Black
        Me.AccelFrame.Controls.Add(Me.accelTypeLabel)
        Me.AccelFrame.Controls.Add(Me.accelTypeCombo)
        Me.AccelFrame.Controls.Add(Me.MyTextBox13)
        Me.AccelFrame.Controls.Add(Me.MyTextBox12)
        Me.AccelFrame.Controls.Add(Me.MyTextBox11)
        Me.AccelFrame.Controls.Add(Me.MyTextBox10)
        Me.AccelFrame.Controls.Add(Me.MyTextBox9)
        Me.AccelFrame.Controls.Add(Me.Label13)
        Me.AccelFrame.Controls.Add(Me.Label12)
        Me.AccelFrame.Controls.Add(Me.Label11)
        Me.AccelFrame.Controls.Add(Me.Label10)
        Me.AccelFrame.Controls.Add(Me.Label9)
        Me.AccelFrame.Controls.Add(Me.AccelEnable)
        Me.AccelFrame.Location = New System.Drawing.Point(431, 25)
        Me.AccelFrame.Name = "AccelFrame"
        Me.AccelFrame.Size = New System.Drawing.Size(200, 251)
        Me.AccelFrame.TabIndex = 2
        Me.AccelFrame.TabStop = False
        Me.AccelFrame.Text = "Accel "
        '
        'accelTypeLabel
        '
        Me.accelTypeLabel.AutoSize = True
        Me.accelTypeLabel.Location = New System.Drawing.Point(30, 50)
        Me.accelTypeLabel.Name = "accelTypeLabel"
        Me.accelTypeLabel.Size = New System.Drawing.Size(31, 13)
        Me.accelTypeLabel.TabIndex = 22
        Me.accelTypeLabel.Text = "Type"
        '
        'accelTypeCombo
        '
        Me.accelTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.accelTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.accelTypeCombo.FormattingEnabled = True
        Me.accelTypeCombo.Location = New System.Drawing.Point(87, 20)
        Me.accelTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.Default
        Me.accelTypeCombo.Name = "accelTypeCombo"
        Me.accelTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.accelTypeCombo.TabIndex = 21
        '
        'MyTextBox13
        '
        Me.MyTextBox13.Location = New System.Drawing.Point(87, 190)
        Me.MyTextBox13.myFormat = "F1"
        Me.MyTextBox13.myMaxValue = 100.0!
        Me.MyTextBox13.myMinValue = 0.0!
        Me.MyTextBox13.myValue = 0.0!
        Me.MyTextBox13.Name = "MyTextBox13"
        Me.MyTextBox13.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox13.TabIndex = 20
        '
        'MyTextBox12
        '
        Me.MyTextBox12.Location = New System.Drawing.Point(87, 158)
        Me.MyTextBox12.myFormat = "F1"
        Me.MyTextBox12.myMaxValue = 100.0!
        Me.MyTextBox12.myMinValue = 0.0!
        Me.MyTextBox12.myValue = 0.0!
        Me.MyTextBox12.Name = "MyTextBox12"
        Me.MyTextBox12.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox12.TabIndex = 19
        '
        'MyTextBox11
        '
        Me.MyTextBox11.Location = New System.Drawing.Point(94, 127)
        Me.MyTextBox11.myFormat = "F1"
        Me.MyTextBox11.myMaxValue = 100.0!
        Me.MyTextBox11.myMinValue = 0.0!
        Me.MyTextBox11.myValue = 0.0!
        Me.MyTextBox11.Name = "MyTextBox11"
        Me.MyTextBox11.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox11.TabIndex = 18
        '
        'MyTextBox10
        '
        Me.MyTextBox10.Location = New System.Drawing.Point(94, 97)
        Me.MyTextBox10.myFormat = "F1"
        Me.MyTextBox10.myMaxValue = 100.0!
        Me.MyTextBox10.myMinValue = 0.0!
        Me.MyTextBox10.myValue = 0.0!
        Me.MyTextBox10.Name = "MyTextBox10"
        Me.MyTextBox10.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox10.TabIndex = 17
        '
        'MyTextBox9
        '
        Me.MyTextBox9.Location = New System.Drawing.Point(94, 47)
        Me.MyTextBox9.myFormat = "F1"
        Me.MyTextBox9.myMaxValue = 100.0!
        Me.MyTextBox9.myMinValue = 0.0!
        Me.MyTextBox9.myValue = 0.0!
        Me.MyTextBox9.Name = "MyTextBox9"
        Me.MyTextBox9.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox9.TabIndex = 16
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(36, 190)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(45, 13)
        Me.Label13.TabIndex = 7
        Me.Label13.Text = "Label13"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(36, 158)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(45, 13)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Label12"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(36, 130)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(45, 13)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Label11"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(36, 97)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(45, 13)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "Label10"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(36, 67)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(39, 13)
        Me.Label9.TabIndex = 3
        Me.Label9.Text = "Label9"
        '
        'AccelEnable
        '
        Me.AccelEnable.AutoSize = True
        Me.AccelEnable.Location = New System.Drawing.Point(6, 30)
        Me.AccelEnable.Name = "AccelEnable"
        Me.AccelEnable.Size = New System.Drawing.Size(59, 17)
        Me.AccelEnable.TabIndex = 1
        Me.AccelEnable.Text = "Enable"
        Me.AccelEnable.UseVisualStyleBackColor = True
        '
        'IgnStartFrame
        '
        Me.IgnStartFrame.BorderColor = System.Drawing.Color.Black
        Me.IgnStartFrame.Controls.Add(Me.MyTextBox17)
        Me.IgnStartFrame.Controls.Add(Me.Label17)
        Me.IgnStartFrame.Controls.Add(Me.MyTextBox8)
        Me.IgnStartFrame.Controls.Add(Me.Label8)
        Me.IgnStartFrame.Controls.Add(Me.IgnStartEnable)
        Me.IgnStartFrame.Location = New System.Drawing.Point(72, 344)
        Me.IgnStartFrame.Name = "IgnStartFrame"
        Me.IgnStartFrame.Size = New System.Drawing.Size(200, 135)
        Me.IgnStartFrame.TabIndex = 1
        Me.IgnStartFrame.TabStop = False
        Me.IgnStartFrame.Text = "Starting - Ignition  "
        '
        'MyTextBox17
        '
        Me.MyTextBox17.Location = New System.Drawing.Point(69, 93)
        Me.MyTextBox17.myFormat = "F1"
        Me.MyTextBox17.myMaxValue = 100.0!
        Me.MyTextBox17.myMinValue = 0.0!
        Me.MyTextBox17.myValue = 0.0!
        Me.MyTextBox17.Name = "MyTextBox17"
        Me.MyTextBox17.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox17.TabIndex = 17
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(18, 100)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(45, 13)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Label17"
        '
        'MyTextBox8
        '
        Me.MyTextBox8.Location = New System.Drawing.Point(74, 62)
        Me.MyTextBox8.myFormat = "F1"
        Me.MyTextBox8.myMaxValue = 100.0!
        Me.MyTextBox8.myMinValue = 0.0!
        Me.MyTextBox8.myValue = 0.0!
        Me.MyTextBox8.Name = "MyTextBox8"
        Me.MyTextBox8.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox8.TabIndex = 15
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(18, 65)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(39, 13)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Label8"
        '
        'IgnStartEnable
        '
        Me.IgnStartEnable.AutoSize = True
        Me.IgnStartEnable.Location = New System.Drawing.Point(21, 32)
        Me.IgnStartEnable.Name = "IgnStartEnable"
        Me.IgnStartEnable.Size = New System.Drawing.Size(59, 17)
        Me.IgnStartEnable.TabIndex = 1
        Me.IgnStartEnable.Text = "Enable"
        Me.IgnStartEnable.UseVisualStyleBackColor = True
        '
        'FuelStartFrame
        '
        Me.FuelStartFrame.BorderColor = System.Drawing.Color.Black
        Me.FuelStartFrame.Controls.Add(Me.Label18)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox7)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox6)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox5)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox4)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox3)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox2)
        Me.FuelStartFrame.Controls.Add(Me.MyTextBox1)
        Me.FuelStartFrame.Controls.Add(Me.Label7)
        Me.FuelStartFrame.Controls.Add(Me.Label6)
        Me.FuelStartFrame.Controls.Add(Me.Label5)
        Me.FuelStartFrame.Controls.Add(Me.Label4)
        Me.FuelStartFrame.Controls.Add(Me.Label3)
        Me.FuelStartFrame.Controls.Add(Me.Label2)
        Me.FuelStartFrame.Controls.Add(Me.Label1)
        Me.FuelStartFrame.Controls.Add(Me.FuelStartEnable)
        Me.FuelStartFrame.Location = New System.Drawing.Point(45, 12)
        Me.FuelStartFrame.Name = "FuelStartFrame"
        Me.FuelStartFrame.Size = New System.Drawing.Size(249, 293)
        Me.FuelStartFrame.TabIndex = 0
        Me.FuelStartFrame.TabStop = False
        Me.FuelStartFrame.Text = "Starting - Fuel "
        '
        'MyTextBox7
        '
        Me.MyTextBox7.Location = New System.Drawing.Point(101, 267)
        Me.MyTextBox7.myFormat = "F1"
        Me.MyTextBox7.myMaxValue = 100.0!
        Me.MyTextBox7.myMinValue = 0.0!
        Me.MyTextBox7.myValue = 0.0!
        Me.MyTextBox7.Name = "MyTextBox7"
        Me.MyTextBox7.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox7.TabIndex = 14
        '
        'MyTextBox6
        '
        Me.MyTextBox6.Location = New System.Drawing.Point(101, 244)
        Me.MyTextBox6.myFormat = "F1"
        Me.MyTextBox6.myMaxValue = 100.0!
        Me.MyTextBox6.myMinValue = 0.0!
        Me.MyTextBox6.myValue = 0.0!
        Me.MyTextBox6.Name = "MyTextBox6"
        Me.MyTextBox6.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox6.TabIndex = 13
        '
        'MyTextBox5
        '
        Me.MyTextBox5.Location = New System.Drawing.Point(101, 203)
        Me.MyTextBox5.myFormat = "F1"
        Me.MyTextBox5.myMaxValue = 100.0!
        Me.MyTextBox5.myMinValue = 0.0!
        Me.MyTextBox5.myValue = 0.0!
        Me.MyTextBox5.Name = "MyTextBox5"
        Me.MyTextBox5.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox5.TabIndex = 12
        '
        'MyTextBox4
        '
        Me.MyTextBox4.Location = New System.Drawing.Point(101, 164)
        Me.MyTextBox4.myFormat = "F1"
        Me.MyTextBox4.myMaxValue = 100.0!
        Me.MyTextBox4.myMinValue = 0.0!
        Me.MyTextBox4.myValue = 0.0!
        Me.MyTextBox4.Name = "MyTextBox4"
        Me.MyTextBox4.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox4.TabIndex = 11
        '
        'MyTextBox3
        '
        Me.MyTextBox3.Location = New System.Drawing.Point(101, 136)
        Me.MyTextBox3.myFormat = "F1"
        Me.MyTextBox3.myMaxValue = 100.0!
        Me.MyTextBox3.myMinValue = 0.0!
        Me.MyTextBox3.myValue = 0.0!
        Me.MyTextBox3.Name = "MyTextBox3"
        Me.MyTextBox3.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox3.TabIndex = 10
        '
        'MyTextBox2
        '
        Me.MyTextBox2.Location = New System.Drawing.Point(101, 93)
        Me.MyTextBox2.myFormat = "F1"
        Me.MyTextBox2.myMaxValue = 100.0!
        Me.MyTextBox2.myMinValue = 0.0!
        Me.MyTextBox2.myValue = 0.0!
        Me.MyTextBox2.Name = "MyTextBox2"
        Me.MyTextBox2.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox2.TabIndex = 9
        '
        'MyTextBox1
        '
        Me.MyTextBox1.Location = New System.Drawing.Point(101, 53)
        Me.MyTextBox1.myFormat = "F1"
        Me.MyTextBox1.myMaxValue = 100.0!
        Me.MyTextBox1.myMinValue = 0.0!
        Me.MyTextBox1.myValue = 0.0!
        Me.MyTextBox1.Name = "MyTextBox1"
        Me.MyTextBox1.Size = New System.Drawing.Size(100, 20)
        Me.MyTextBox1.TabIndex = 8
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(18, 251)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(39, 13)
        Me.Label7.TabIndex = 7
        Me.Label7.Text = "Label7"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(18, 223)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Label6"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(18, 190)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(39, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = "Label5"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 164)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Label4"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(18, 139)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Label3"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(18, 100)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Label2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(18, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Label1"
        '
        'FuelStartEnable
        '
        Me.FuelStartEnable.AutoSize = True
        Me.FuelStartEnable.Location = New System.Drawing.Point(21, 19)
        Me.FuelStartEnable.Name = "FuelStartEnable"
        Me.FuelStartEnable.Size = New System.Drawing.Size(59, 17)
        Me.FuelStartEnable.TabIndex = 0
        Me.FuelStartEnable.Text = "Enable"
        Me.FuelStartEnable.UseVisualStyleBackColor = True
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(18, 274)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(45, 13)
        Me.Label18.TabIndex = 15
        Me.Label18.Text = "Label18"
        '
        'frmAccel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(731, 566)
        Me.Controls.Add(Me.DecelFrame)
        Me.Controls.Add(Me.AccelFrame)
        Me.Controls.Add(Me.IgnStartFrame)
        Me.Controls.Add(Me.FuelStartFrame)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAccel"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmAccel"
        Me.DecelFrame.ResumeLayout(False)
        Me.DecelFrame.PerformLayout()
        Me.AccelFrame.ResumeLayout(False)
        Me.AccelFrame.PerformLayout()
        Me.IgnStartFrame.ResumeLayout(False)
        Me.IgnStartFrame.PerformLayout()
        Me.FuelStartFrame.ResumeLayout(False)
        Me.FuelStartFrame.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents FuelStartFrame As garraLio.MyFrameBox
    Friend WithEvents IgnStartFrame As garraLio.MyFrameBox
    Friend WithEvents FuelStartEnable As System.Windows.Forms.CheckBox
    Friend WithEvents IgnStartEnable As System.Windows.Forms.CheckBox
    Friend WithEvents AccelFrame As garraLio.MyFrameBox
    Friend WithEvents AccelEnable As System.Windows.Forms.CheckBox
    Friend WithEvents DecelFrame As garraLio.MyFrameBox
    Friend WithEvents DecelEnable As System.Windows.Forms.CheckBox
    Friend WithEvents MyTextBox7 As garraLio.MyTextBox
    Friend WithEvents MyTextBox6 As garraLio.MyTextBox
    Friend WithEvents MyTextBox5 As garraLio.MyTextBox
    Friend WithEvents MyTextBox4 As garraLio.MyTextBox
    Friend WithEvents MyTextBox3 As garraLio.MyTextBox
    Friend WithEvents MyTextBox2 As garraLio.MyTextBox
    Friend WithEvents MyTextBox1 As garraLio.MyTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MyTextBox16 As garraLio.MyTextBox
    Friend WithEvents MyTextBox15 As garraLio.MyTextBox
    Friend WithEvents MyTextBox14 As garraLio.MyTextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents MyTextBox13 As garraLio.MyTextBox
    Friend WithEvents MyTextBox12 As garraLio.MyTextBox
    Friend WithEvents MyTextBox11 As garraLio.MyTextBox
    Friend WithEvents MyTextBox10 As garraLio.MyTextBox
    Friend WithEvents MyTextBox9 As garraLio.MyTextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents MyTextBox8 As garraLio.MyTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents MyTextBox17 As garraLio.MyTextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents accelTypeCombo As garraLio.MyComboBox
    Friend WithEvents accelTypeLabel As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
End Class
