' Placeholder until its window is written: only the members its callers use.
Public Class frmCompMap
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub setupEnables()
    End Sub

    Public Sub loadData()
    End Sub

End Class
