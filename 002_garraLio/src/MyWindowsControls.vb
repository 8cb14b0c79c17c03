''' <summary>
''' The three arrays are Nothing in a new value until they are ReDim'd. Assigning this structure
''' copies only the array references, so both copies share the same arrays.
''' </summary>
Public Structure FactorsDataType
    Public airTempFuelComp As Single
    Public waterTempFuelComp As Single
    Public crankingFuelComp As Single
    Public accelFuelComp As Single
    Public userFuelComp() As Single
    Public batteryVoltFuelComp As Single
    Public mapFuelComp As Single
    Public mapIgnitionComp As Single
    Public airTempIgnitionComp As Single
    Public waterTempIgnitionComp As Single
    Public userIgnitionComp() As Single
    Public fuelOpenTimeLookup As Single
    Public ignitionAngleLookup As Single
    Public barometerFuelComp As Single
    Public barometerIgnitionComp As Single
    Public lambdaStf As Single
    Public lambdaLtf As Single
    Public tcIgnitionComp As Single
    Public cylinderCompFuel() As Single
End Structure

Public Structure RealTimeDataSubType
    Public numBytes As Byte         'Data type (longword, integer, byte, word, unsigned byte
    Public raw As Single            'Raw value received from serial port for current command
    Public cal As Single            'Calibrated value (raw value converted to actual value)
    Public format As String
    Public label As String
    Public cell As cellType
    Public unit As String
End Structure

''' <summary>
''' The raw and calibrated arrays start as Nothing and must be sized before indexing. Copies of this
''' structure share those arrays.
''' </summary>
Public Structure Graph2DType
    Dim xRaw() As Single 'Raw data from controller.
    Dim yRaw() As Single 'Raw data from controller.
    Dim xData() As Single 'Calibrated data converted from controller data.
    Dim yData() As Single 'Calibrated data converted from controller data.

    Dim xMin As Single 'Minimum x axis (column).
    Dim xMax As Single 'Maximum x axis (column).
    Dim yMin As Single 'Minimum y axis (index).
    Dim yMax As Single 'Maximum y axis (index).

    Dim windowLeft As Integer  'The position of the window on the left of the screen.
    Dim windowTop As Integer  'The position of the window on the top of the screen.
    Dim windowHeight As Integer  'The height of the 2DGraph window.
    Dim windowWidth As Integer  'The width of the 2DGraph window.

End Structure
