#Region "Option And Import Statements"

Option Explicit On
#End Region

''' <summary>
''' A new instance has all margins and sizes at 0 and both flags False until they are assigned.
''' </summary>
Public Structure printerType

    ''' <summary>
    ''' page margins
    ''' </summary>
    ''' <remarks></remarks>
    Public marginLeft As Single
    Public marginTop As Single
    Public marginRight As Single
    Public marginBottom As Single

    ''' <summary>
    ''' landscape flag
    ''' </summary>
    ''' <remarks></remarks>
    Public landscapeFlag As Boolean

    ''' <summary>
    ''' aspect factor
    ''' </summary>
    ''' <remarks></remarks>
    Public aspectFlag As Boolean

    ''' <summary>
    ''' width of the page in inches
    ''' </summary>
    ''' <remarks></remarks>
    Public width As Single

    ''' <summary>
    ''' height of the page in inches
    ''' </summary>
    ''' <remarks></remarks>
    Public height As Single


End Structure
