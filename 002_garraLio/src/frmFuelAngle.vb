' Placeholder until its window is written: only the members its callers use.
Public Class frmFuelAngle
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multValue As Single)
    End Sub

    Public Sub Smooth()
    End Sub

    Public Sub setupGridMenuStrip()
    End Sub

    Public Sub setupGrids()
    End Sub

    Public Sub updateValues()
    End Sub

End Class
