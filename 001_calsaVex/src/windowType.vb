' Stores a window's position, size, open flag and window state.
#Region "Option And Import Statements"
Option Explicit On
#End Region

Public Structure windowType

    Dim top As Integer
    Dim left As Integer
    Dim width As Integer
    Dim height As Integer
    Dim open As Boolean
    Dim windowState As Integer

End Structure
