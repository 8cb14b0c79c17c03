' Placeholder until its window is written: only the members its callers use.
Public Class frmDataUser
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateDataGrid()
    End Sub

End Class
