' Placeholder until its window is written: only the members its callers use.
Public Class frmDataAcquisitionChannel
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub updateValues()
    End Sub

End Class
