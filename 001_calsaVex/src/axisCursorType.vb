#Region "Option And Import Statements"
Option Explicit On

#End Region

''' <summary>
''' The index, xData, yData and validData arrays are references, so a copy of this structure shares
''' them with the original.
''' </summary>
Public Structure axisCursorType


    ''' <summary>
    ''' this is a flag that only sets true when a zoom operation has taken place
    ''' and only set false when a pan or mouse move has occured.
    ''' </summary>
    ''' <remarks></remarks>
    Public needToScaleFlag As Boolean


    ''' <summary>
    ''' this flag is used to signal that a cursor jump occured and that the 
    ''' coordinates for the cursor need to be updated
    ''' </summary>
    ''' <remarks>this is a kludge due to using two variables to handle
    ''' data that should be in a single structure</remarks>
    Public needToUpdateCursorIndexFlag As Boolean


    ''' <summary>
    ''' screen coordinates of the cursor
    ''' </summary>
    ''' <remarks></remarks>
    Public xScreen As Single
    ''' <summary>
    ''' The screen position is stored apart from the data arrays, so the two can disagree until they
    ''' are updated.
    ''' </summary>
    Public yScreen As Single

    ''' <summary>
    ''' contains the color of the lines associated with this cursor
    ''' </summary>
    ''' <remarks></remarks>
    Public lineColor As Color

    ''' <summary>
    ''' holds the current array index and data values of the cursor and
    ''' whether or not the data is valid.
    ''' </summary>
    ''' <remarks></remarks>
    Public index() As Long
    Public xData() As Single
    Public yData() As Single

    ''' <summary>
    ''' describes whether the data is valid
    ''' </summary>
    ''' <remarks></remarks>
    Public validData() As Boolean

    ''' <summary>
    ''' this index points to the line that gets used as a reference to start
    ''' all other lines from.  it is used during a cursor drag operation
    ''' </summary>
    ''' <remarks></remarks>
    Public indexOfLineUsed As Integer

End Structure
