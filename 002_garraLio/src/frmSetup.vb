' Placeholder until its window is written: only the members its callers use.
Public Class frmSetup
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub InitRevLimitTab()
    End Sub

    Public Sub InitTabs()
    End Sub

    Public Sub SetupUnits()
    End Sub

    Public Sub setupFuelEnables()
    End Sub

    Public Sub setupIgnitionEnables()
    End Sub

    Public Sub setupStaged()
    End Sub

End Class
