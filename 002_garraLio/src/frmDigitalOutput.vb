' Placeholder until its window is written: only the members its callers use.
Public Class frmDigitalOutput
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateForm()
    End Sub

    Public Sub reBuildCombo(ByVal index As Integer)
    End Sub

End Class
