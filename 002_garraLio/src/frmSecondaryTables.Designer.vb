<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSecondaryTables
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSecondaryTables))
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.PrimaryButton = New System.Windows.Forms.Button
        Me.SecondaryButton = New System.Windows.Forms.Button
        Me.CopyButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.Location = New System.Drawing.Point(10, 12)
        Me.StatusLabel.Name = "StatusLabel"
        '
        'PrimaryButton
        '
        Me.PrimaryButton.Location = New System.Drawing.Point(10, 40)
        Me.PrimaryButton.Name = "PrimaryButton"
        Me.PrimaryButton.Size = New System.Drawing.Size(220, 25)
        Me.PrimaryButton.TabIndex = 0
        Me.PrimaryButton.Text = "Use Primary Tables"
        '
        'SecondaryButton
        '
        Me.SecondaryButton.Location = New System.Drawing.Point(10, 72)
        Me.SecondaryButton.Name = "SecondaryButton"
        Me.SecondaryButton.Size = New System.Drawing.Size(220, 25)
        Me.SecondaryButton.TabIndex = 1
        Me.SecondaryButton.Text = "Use Secondary Tables"
        '
        'CopyButton
        '
        Me.CopyButton.Location = New System.Drawing.Point(10, 114)
        Me.CopyButton.Name = "CopyButton"
        Me.CopyButton.Size = New System.Drawing.Size(220, 25)
        Me.CopyButton.TabIndex = 2
        Me.CopyButton.Text = "Copy Tables In Use To The Other Set"
        '
        'frmSecondaryTables
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(240, 150)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.PrimaryButton)
        Me.Controls.Add(Me.SecondaryButton)
        Me.Controls.Add(Me.CopyButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSecondaryTables"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Secondary Tables"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents PrimaryButton As System.Windows.Forms.Button
    Friend WithEvents SecondaryButton As System.Windows.Forms.Button
    Friend WithEvents CopyButton As System.Windows.Forms.Button
End Class
