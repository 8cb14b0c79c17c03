' Holds one plot axis: its title, labels and file name, the x and y ranges with tick counts,
' formats, positions and labels, the lines drawn on it, its colours, zoom state, placement box,
' cursors and pan distance.
#Region "Option And Import Statements"
Option Explicit On
#End Region

Public Structure axisType

    Dim title As String
    Dim xLabel As String
    Dim yLabel As String
    Dim fileName As String

    Dim xMin As Single
    Dim xMax As Single
    Dim xDelta As Single
    Dim xTicsNum As Integer
    Dim xTicsFormat As String
    Dim xTicsSize As Single
    ''' <summary>
    ''' These dynamic arrays, like lines and cursor, stay Nothing until they are dimensioned.
    ''' </summary>
    Dim xTicsPosition() As Single
    Dim xTicsLabel() As String

    Dim yMin As Single
    Dim yMax As Single
    Dim yTicsNum As Integer
    Dim yDelta As Single
    Dim yTicsFormat As String
    Dim yTicsSize As Single
    Dim yTicsPosition() As Single
    Dim yTicsLabel() As String

    Dim lines() As lineType
    Dim zoomState As Boolean
    Dim backColor As Color
    Dim lineColor As Color

    Dim top As Single
    Dim left As Single
    Dim height As Single
    Dim width As Single

    Public cursor() As axisCursorType

    Public panDistance As Single

End Structure
