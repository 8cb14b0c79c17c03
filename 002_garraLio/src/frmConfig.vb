' Placeholder until its window is written: only the members its callers use.
Public Class frmConfig
    Inherits System.Windows.Forms.Form

    Public Sub updateMessage()
    End Sub

End Class
