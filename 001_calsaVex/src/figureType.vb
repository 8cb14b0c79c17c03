' Groups a figure's caption, number and plot type with its array of axes.
#Region "Option And Import Statements"
Option Explicit On
#End Region

Public Structure figureType

    Dim caption As String
    Dim number As Integer
    Dim plotType As Integer
    Dim Axis() As axisType

End Structure
