' Placeholder until its window is written: only the members its callers use.
Public Class frmComp
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub setupEnables()
    End Sub

    Public Sub Smooth()
    End Sub

    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multValue As Single)
    End Sub

End Class
