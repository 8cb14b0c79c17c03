<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPassword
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.MessageLabel = New System.Windows.Forms.Label
        Me.OldBox = New System.Windows.Forms.TextBox
        Me.NewBox = New System.Windows.Forms.TextBox
        Me.ConfirmBox = New System.Windows.Forms.TextBox
        Me.SetButton = New System.Windows.Forms.Button
        Me.ClearButton = New System.Windows.Forms.Button
        Me.CancelButton1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Old Password"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "New Password"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Confirm"
        '
        'OldBox
        '
        Me.OldBox.Location = New System.Drawing.Point(110, 12)
        Me.OldBox.MaxLength = 8
        Me.OldBox.Name = "OldBox"
        Me.OldBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.OldBox.Size = New System.Drawing.Size(130, 20)
        Me.OldBox.TabIndex = 0
        '
        'NewBox
        '
        Me.NewBox.Location = New System.Drawing.Point(110, 42)
        Me.NewBox.MaxLength = 8
        Me.NewBox.Name = "NewBox"
        Me.NewBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.NewBox.Size = New System.Drawing.Size(130, 20)
        Me.NewBox.TabIndex = 1
        '
        'ConfirmBox
        '
        Me.ConfirmBox.Location = New System.Drawing.Point(110, 72)
        Me.ConfirmBox.MaxLength = 8
        Me.ConfirmBox.Name = "ConfirmBox"
        Me.ConfirmBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ConfirmBox.Size = New System.Drawing.Size(130, 20)
        Me.ConfirmBox.TabIndex = 2
        '
        'MessageLabel
        '
        Me.MessageLabel.AutoSize = True
        Me.MessageLabel.Location = New System.Drawing.Point(12, 102)
        Me.MessageLabel.Name = "MessageLabel"
        '
        'SetButton
        '
        Me.SetButton.Location = New System.Drawing.Point(12, 125)
        Me.SetButton.Name = "SetButton"
        Me.SetButton.Size = New System.Drawing.Size(70, 23)
        Me.SetButton.TabIndex = 3
        Me.SetButton.Text = "Set"
        '
        'ClearButton
        '
        Me.ClearButton.Location = New System.Drawing.Point(91, 125)
        Me.ClearButton.Name = "ClearButton"
        Me.ClearButton.Size = New System.Drawing.Size(70, 23)
        Me.ClearButton.TabIndex = 4
        Me.ClearButton.Text = "Clear"
        '
        'CancelButton1
        '
        Me.CancelButton1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton1.Location = New System.Drawing.Point(170, 125)
        Me.CancelButton1.Name = "CancelButton1"
        Me.CancelButton1.Size = New System.Drawing.Size(70, 23)
        Me.CancelButton1.TabIndex = 5
        Me.CancelButton1.Text = "Cancel"
        '
        'frmPassword
        '
        Me.AcceptButton = Me.SetButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelButton1
        Me.ClientSize = New System.Drawing.Size(255, 160)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.OldBox)
        Me.Controls.Add(Me.NewBox)
        Me.Controls.Add(Me.ConfirmBox)
        Me.Controls.Add(Me.MessageLabel)
        Me.Controls.Add(Me.SetButton)
        Me.Controls.Add(Me.ClearButton)
        Me.Controls.Add(Me.CancelButton1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPassword"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Password Protect ECU"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MessageLabel As System.Windows.Forms.Label
    Friend WithEvents OldBox As System.Windows.Forms.TextBox
    Friend WithEvents NewBox As System.Windows.Forms.TextBox
    Friend WithEvents ConfirmBox As System.Windows.Forms.TextBox
    Friend WithEvents SetButton As System.Windows.Forms.Button
    Friend WithEvents ClearButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton1 As System.Windows.Forms.Button
End Class
