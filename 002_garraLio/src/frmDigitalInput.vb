' Placeholder until its window is written: only the members its callers use.
Public Class frmDigitalInput
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateForm()
    End Sub

End Class
