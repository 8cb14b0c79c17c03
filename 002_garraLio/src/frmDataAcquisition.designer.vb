<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataAcquisition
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataAcquisition))
        Me.GetDirectoryButton = New System.Windows.Forms.Button
        Me.GetFileButton = New System.Windows.Forms.Button
        Me.EraseFilesButton = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.List = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.StartButton = New System.Windows.Forms.Button
        Me.BulkButton = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.MyCancelButton = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'GetDirectoryButton
        '
        Me.GetDirectoryButton.Location = New System.Drawing.Point(22, 68)
        Me.GetDirectoryButton.Name = "GetDirectoryButton"
        Me.GetDirectoryButton.Size = New System.Drawing.Size(100, 41)
        Me.GetDirectoryButton.TabIndex = 1
        Me.GetDirectoryButton.Text = "Get Directory"
        Me.GetDirectoryButton.UseVisualStyleBackColor = True
        '
        'GetFileButton
        '
        Me.GetFileButton.Location = New System.Drawing.Point(22, 147)
        Me.GetFileButton.Name = "GetFileButton"
        Me.GetFileButton.Size = New System.Drawing.Size(100, 41)
        Me.GetFileButton.TabIndex = 2
        Me.GetFileButton.Text = "Get File"
        Me.GetFileButton.UseVisualStyleBackColor = True
        '
        'EraseFilesButton
        '
        Me.EraseFilesButton.Location = New System.Drawing.Point(22, 232)
        Me.EraseFilesButton.Name = "EraseFilesButton"
        Me.EraseFilesButton.Size = New System.Drawing.Size(100, 41)
        Me.EraseFilesButton.TabIndex = 3
        Me.EraseFilesButton.Text = "Erase All Files"
        Me.EraseFilesButton.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(232, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(129, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Number Selected (8 max):"
        '
        'List
        '
        Me.List.FormattingEnabled = True
        Me.List.Location = New System.Drawing.Point(146, 68)
        Me.List.Name = "List"
        Me.List.ScrollAlwaysVisible = True
        Me.List.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.List.Size = New System.Drawing.Size(252, 199)
        Me.List.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(143, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Label2"
        '
        'StartButton
        '
        Me.StartButton.Location = New System.Drawing.Point(22, 314)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(100, 40)
        Me.StartButton.TabIndex = 8
        Me.StartButton.Text = "Manual Start"
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'BulkButton
        '
        Me.BulkButton.Location = New System.Drawing.Point(22, 381)
        Me.BulkButton.Name = "BulkButton"
        Me.BulkButton.Size = New System.Drawing.Size(100, 40)
        Me.BulkButton.TabIndex = 9
        Me.BulkButton.Text = "Bulk Erase (68 seconds)"
        Me.BulkButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(175, 303)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Label3"
        '
        'MyCancelButton
        '
        Me.MyCancelButton.Location = New System.Drawing.Point(22, 13)
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.Size = New System.Drawing.Size(75, 23)
        Me.MyCancelButton.TabIndex = 13
        Me.MyCancelButton.Text = "Cancel "
        Me.MyCancelButton.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(565, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Label4"
        '
        'frmDataAcquisition
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(702, 462)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.MyCancelButton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BulkButton)
        Me.Controls.Add(Me.StartButton)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.List)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.EraseFilesButton)
        Me.Controls.Add(Me.GetFileButton)
        Me.Controls.Add(Me.GetDirectoryButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDataAcquisition"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmDataAcquisition"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GetDirectoryButton As System.Windows.Forms.Button
    Friend WithEvents GetFileButton As System.Windows.Forms.Button
    Friend WithEvents EraseFilesButton As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents List As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents StartButton As System.Windows.Forms.Button
    Friend WithEvents BulkButton As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents MyCancelButton As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
