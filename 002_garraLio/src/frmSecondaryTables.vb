' Placeholder until its window is written: only the members its callers use.
Public Class frmSecondaryTables
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub setupEnables()
    End Sub

End Class
