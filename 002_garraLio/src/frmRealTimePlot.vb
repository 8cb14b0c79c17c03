' Placeholder until its window is written: only the members its callers use.
Public Class frmRealTimePlot
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub updateRealTimeData()
    End Sub

End Class
