' Placeholder until its window is written: only the members its callers use.
Public Class frmDebug
    Inherits System.Windows.Forms.Form

    Public Sub displayString(ByVal text As String, ByVal clear As Boolean)
    End Sub

    Public Sub displaySendBlock(ByVal name As String, ByVal data() As Byte)
    End Sub

    Public Sub displayReceiveBlock(ByVal name As String, ByVal data() As Byte)
    End Sub

End Class
