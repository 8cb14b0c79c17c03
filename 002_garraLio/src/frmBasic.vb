' Placeholder until its window is written: only the members its callers use.
Public Class frmBasic
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub updateRpm()
    End Sub

End Class
