' Placeholder until its window is written: only the members its callers use.
Public Class frmFactors
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal type As Integer)
        MyBase.New()
    End Sub

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateGraph()
    End Sub

End Class
