' Placeholder until its window is written: only the members its callers use.
Public Class frmLight
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

End Class
