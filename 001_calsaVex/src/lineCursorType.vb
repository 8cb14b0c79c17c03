' Holds one cursor reading on a line: an index and its x and y data.
#Region "Option And Import Statements"
Option Explicit On

#End Region


Public Structure lineCursorType

    Public index As Long
    Public xData As Single
    Public yData As Single


End Structure
