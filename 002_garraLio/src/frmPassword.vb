' Placeholder until its window is written: only the members its callers use.
Public Class frmPassword
    Inherits System.Windows.Forms.Form

End Class
