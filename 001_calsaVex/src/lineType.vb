' Holds one plotted line: its labels and file name, its data and screen coordinate arrays, its
' colour, and its start and end indexes with earlier ones kept for zooming.
#Region "Option And Import Statements"
Option Explicit On
#End Region

Public Structure lineType

    Dim yLabel As String
    Dim xlabel As String
    Dim fileName As String

    Dim xData() As Single
    Dim yData() As Single
    Dim xScreen() As Single
    Dim yScreen() As Single

    Dim a As Integer
    Dim LineColor As Color

    Dim xStartIndex As Long
    Dim xEndIndex As Long
    Dim zoomPreviousIndex As Integer
    ''' <summary>
    ''' These arrays stay Nothing until they are dimensioned.
    ''' </summary>
    Dim xStartIndexPrevious() As Long
    Dim xEndIndexPrevious() As Long

    Dim xMaxZoom As Single
    Dim xMinZoom As Single
    Dim yMaxZoom As Single
    Dim yMinZoom As Single

    Dim xFormat As String
    Dim yFormat As String

End Structure
