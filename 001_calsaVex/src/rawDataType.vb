#Region "Option and Import Statements"
Option Explicit On

#End Region

''' <summary>
''' This structure contains data from a data file.  Usually 
''' data has a list of variable names as the first column and then
''' the data values in columns as a matrix.
''' </summary>
''' <remarks></remarks>
Public Structure rawDataType


    ''' <summary>
    ''' name of the file this data came from
    ''' </summary>
    ''' <remarks></remarks>
    Public fileName As String
    ''' <summary>
    ''' Both names are plain strings, and nothing here keeps them consistent with each other.
    ''' </summary>
    Public fileNameNoPath As String

    ''' <summary>
    ''' array that contains data variable names
    ''' </summary>
    ''' <remarks></remarks>
    Public name() As String

    ''' <summary>
    ''' matrix of data for each variable in the file
    ''' </summary>
    ''' <remarks></remarks>
    Public data(,) As Single

    ''' <summary>
    ''' number of data points
    ''' </summary>
    ''' <remarks></remarks>
    Public points As Long

    ''' <summary>
    ''' min value for each row
    ''' </summary>
    ''' <remarks></remarks>
    Public min() As Single

    ''' <summary>
    ''' max value for each row
    ''' </summary>
    ''' <remarks></remarks>
    Public max() As Single

    ''' <summary>
    ''' string format for each row
    ''' </summary>
    ''' <remarks></remarks>
    Public format() As String


End Structure
