' Placeholder until its window is written: only the members its callers use.
Public Class frmDataAcquisitionSetup
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateAnalogValues()
    End Sub

End Class
