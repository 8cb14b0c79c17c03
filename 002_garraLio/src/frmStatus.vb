' Placeholder until its window is written: only the members its callers use.
Public Class frmStatus
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateValues()
    End Sub

End Class
