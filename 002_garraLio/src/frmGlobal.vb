Imports System.Drawing
Imports System.Net

''' <summary>
''' Members of a VB Module are all Shared and reachable from any file in the namespace without
''' qualification, so there is one copy of each value for the whole program and a change made by one
''' window is seen by every other.
''' </summary>
Partial Module frmGlobal

    '============================================================
    'GLOBAL PROGRAM VERSION INFO
    '============================================================
    Public Const versionMajor As Integer = 3      'main version number
    Public Const versionMinor As Integer = 3     'minor version number
    Public Const versionBuild As Integer = 13
    Public Const versionBuildSub As Integer = 0
    ''' <summary>
    ''' Built from the version constants above by InitData.
    ''' </summary>
    Public versionString As String

    ''' <summary>
    ''' These are bare file names with no directory.
    ''' </summary>
    Public Const HELP_FILE_NAME_PDF As String = "pe3Manual.pdf"
    Public Const HELP_FILE_WIRE_DIAGRAM As String = "pe3WireDiagram.pdf"
    Public Const HELP_FILE_NAME_CHM As String = "pe3MonitorHelp.chm"
    Public helpFileExists As Boolean             'true if f1 help file exists in startup directory

    '============================================================
    '============================================================
    Public CFG_FILE_NAME As Object = "garraLio.cfg"

    ''' <summary>
    ''' Typed As Object, so the value is boxed when stored and converted at run time when used. It
    ''' is given its value in the declaration.
    ''' </summary>
    Public fontSize8 As Object = 8.0F
    Public fontSize9 As Object = 9.0F
    Public fontSize10 As Object = 10.0F
    Public fontSize12 As Object = 12.0F

    ''' <summary>
    ''' As Object, like the font sizes above, so it is converted late wherever it is used.
    ''' </summary>
    Public LabelToTextBoxOffset As Object = 3 'standard x offset from a label to a text box

    '============================================================
    'CONSTANTS
    '============================================================
    Public Const PI As Double = 3.14159

    'data array version, major number
    Public Const PED_FILE_VERSION_MAJOR As Integer = 3
    'data array version, minor number
    Public Const PED_FILE_VERSION_MINOR As Integer = 1


    '============================================================
    'GLOBAL VARIABLES
    '============================================================

    'SUPER USER FLAG
    Public superUserFlag As Boolean
    Public experimentalUserFlag As Boolean

    'TRACTION CONTROL ENABLE FLAG
    Public tractionControlEnableFlag As Boolean

    'sizes for fuel and ignition tables
    Public SMALL_TABLE_RPM_INDEX_MAX As Object = 12   'number of rpm index in small fuel and ignition table
    ''' <summary>
    ''' The small table keeps every other rpm and load point of the full table (0 To 12 of 0 To
    ''' 24 and 0 To 25), so the small-table bounds are 12.
    ''' </summary>
    Public SMALL_TABLE_LOAD_INDEX_MAX As Object = 12  'number arrayData.load compare index in small fuel and ignition table

    Public RPM_INDEX_MAX As Object = 24 'number of rpm index in fuel and ignition table
    Public LOAD_INDEX_MAX As Object = 25   'number arrayData.load compare index in fuel and ignition table

    'current main array
    Public myArray(15) As Byte


    Public myDegChar As Object = ChrW(&HB0)
    Public myOhmsChar As Object = ChrW(&H3A9)

    'fuel and Ignition array data type
    '(calibration array data)
    '
    'FuelArray()
    '64, (rev index) 0 - high rpm   (fuel array version 1)
    '32, (load index) 0 - high load

    'fuel and ignition arrays second version
    '(calibration array data)
    '
    'main array data
    'FuelArray(64,32)     'fuel table (400 - 2000) (IgnitionArray(64,32) is similar)
    'FuelArrayTps(64,9)
    'IgnitionArrayTps(64,9)
    'RpmIndex8Byte(7), LagrangeIndex8Byte(7), StartAdc16Byte(31)
    'YAdc8Byte(31)
    'RpmIndex(64), LagrangeIndex(64), XAdc(32)
    'coolantArray(64), tpsArray(9)
    'psiIndex(32)
    'baroArray(32), rpmArray(64)

    'secondary main array data
    'fuelArraySecondary(255)
    'rpmIndexSecondary(15), xAdcSecondary(15)
    'StartAdc16ByteSecondary(15), YAdc8ByteSecondary(15)
    'coolantArraySecondary(15)

    Public arrayData As arrayDataType

    'real time data for display, etc.
    Public realTimeData As RealTimeDataType

    'system wide engine data used for to update real time data display
    Public engineData As engineDataType

    'revLimitArray data
    '(calibration array data)
    '
    'RevLimitArray(32)  16 = cut fuel, 128 = flat shift, 64 = shift delay
    Public maxRpmArray() As UInt16
    ''' <summary>
    ''' UInt16, so each entry holds 0 to 65535. A negative value or anything above 65535 raises
    ''' OverflowException on conversion.
    ''' </summary>
    Public numberOfTachPulsesArray() As UInt16

#Region "COMBO BOX INDEXES"


    'for the bits used to indicate the type of map used for
    'the load parameter (processor 2)
    Public LOAD_TYPE_MAP As Object = 0
    ''' <summary>
    ''' LOAD_TYPE_MAP and this value, like every As Object type value in this module, are variables
    ''' rather than Const. They are given their value in the declaration, can be reassigned at run time, and
    ''' comparisons with them are resolved late, at run time.
    ''' </summary>
    Public LOAD_TYPE_TPS As Object = 1
    'load control (psi/kpa/percent)
    Public loadControlArray() As String

    'V2
    'for the bits used to indicate reference frame
    Public REFERENCE_FRAME_ERROR As Object = 0
    Public REFERENCE_FRAME_REVOLUTION As Object = 1
    Public REFERENCE_FRAME_CYCLE As Object = 2

    'for the bits used to indicate the type of map used for
    'the user defined input map (map_sensor_type)
    Public MAP_SENSOR_TYPE_NONE As Object = 0
    Public MAP_SENSOR_TYPE_USER_DEFINED As Object = 1
    Public MAP_SENSOR_TYPE_1_ATM As Object = 2
    Public MAP_SENSOR_TYPE_2_ATM As Object = 3
    Public MAP_SENSOR_TYPE_3_ATM As Object = 4
    Public MAP_SENSOR_TYPE_YAMAHA_1 As Object = 5
    Public MAP_SENSOR_TYPE_YAHAHA_2 As Object = 6
    Public MAP_SENSOR_TYPE_KAWASAKI_1 As Object = 7
    Public mapSensorArray() As String

    Public tpsSensorArray() As String

    'temperature sensor type
    'for the bits used to specify sensor type for the temperature 
    'sensors.  
    'THESE NUMBERS MUST MATCH THE DEFINES in the P2!!!
    ' so far all the numbers look like relative to the cans...
    Public tempSensorArray() As String
    Public triggerSensorTypeArray() As String
    Public syncSensorTypeArray() As String

    'sync sensor type
    Public Const SYNC_SENSOR_NOT_USED As Integer = 0
    Public Const SYNC_SENSOR_TWO_WIRE As Integer = 1
    Public Const SYNC_SENSOR_HALL As Integer = 2
    Public Const SYNC_SENSOR_OPPOSITE As Integer = 3

    'trigger sensor type
    Public Const TRIGGER_SENSOR_TWO_WIRE As Integer = 0
    ''' <summary>
    ''' Trigger types start at 0 with a real sensor, whereas for sync sensors 0 means not used. A
    ''' trigger type left at zero therefore selects two-wire.
    ''' </summary>
    Public Const TRIGGER_SENSOR_HALL As Integer = 1

    'temp sensor type
    Public Const TEMP_SENSOR_TYPE_NONE As Integer = 0
    ''' <summary>
    ''' Temperature sensor types run 0 to 10, eleven values. NONE is 0, which matches an Integer
    ''' that has never been set.
    ''' </summary>
    Public Const TEMP_SENSOR_TYPE_USER As Integer = 1
    Public Const TEMP_SENSOR_TYPE_GM_1 As Integer = 2
    Public Const TEMP_SENSOR_TYPE_GM_2 As Integer = 3
    Public Const TEMP_SENSOR_TYPE_GM_3 As Integer = 4
    Public Const TEMP_SENSOR_TYPE_HONDA_1 As Integer = 5
    Public Const TEMP_SENSOR_TYPE_HONDA_2 As Integer = 6
    Public Const TEMP_SENSOR_TYPE_YAMAHA_1 As Integer = 7
    Public Const TEMP_SENSOR_TYPE_YAMAHA_2 As Integer = 8
    Public Const TEMP_SENSOR_TYPE_KAWASAKI_1 As Integer = 9
    Public Const TEMP_SENSOR_TYPE_KAWASAKI_2 As Integer = 10

    'designated array number for the standard sensors
    'used in prop/cal/ime/etc.
    'system specific temp sensor is pwm index 0-7
    Public Const AIR_TEMP_SENSOR_ARRAY_NUMBER As Integer = 0
    ''' <summary>
    ''' The standard temperature sensors take array numbers 0 to 3.
    ''' </summary>
    Public Const WATER_TEMP_SENSOR_ARRAY_NUMBER As Integer = 1
    Public Const USER_1_TEMP_SENSOR_ARRAY_NUMBER As Integer = 2
    Public Const USER_2_TEMP_SENSOR_ARRAY_NUMBER As Integer = 3

    'cylinder type (number of cylinders)
    Public CYLINDER_TYPE_1 As Object = 0
    Public CYLINDER_TYPE_2 As Object = 1
    Public CYLINDER_TYPE_3 As Object = 2
    Public CYLINDER_TYPE_4 As Object = 3
    Public CYLINDER_TYPE_5 As Object = 4
    Public CYLINDER_TYPE_6 As Object = 5
    Public CYLINDER_TYPE_8 As Object = 6

    Public numberOfCylindersArray() As UInt16

    Public CRANK_WHEEL_TYPE_2_0 As Object = 0
    Public CRANK_WHEEL_TYPE_3_0 As Object = 1
    Public CRANK_WHEEL_TYPE_4_0 As Object = 2
    Public CRANK_WHEEL_TYPE_8_0 As Object = 3
    Public CRANK_WHEEL_TYPE_12_0 As Object = 4
    Public CRANK_WHEEL_TYPE_12_1 As Object = 5
    Public CRANK_WHEEL_TYPE_18_PLUS_1 As Object = 6
    Public CRANK_WHEEL_TYPE_24_0 As Object = 7
    Public CRANK_WHEEL_TYPE_24_1 As Object = 8
    Public CRANK_WHEEL_TYPE_24_2 As Object = 9
    Public CRANK_WHEEL_TYPE_24_PLUS_1 As Object = 10
    Public CRANK_WHEEL_TYPE_30_2 As Object = 11
    Public CRANK_WHEEL_TYPE_32_2 As Object = 12
    Public CRANK_WHEEL_TYPE_36_2 As Object = 13
    Public CRANK_WHEEL_TYPE_60_0 As Object = 14
    Public CRANK_WHEEL_TYPE_MERC As Object = 15
    Public CRANK_WHEEL_TYPE_SUBARU As Object = 16
    Public CRANK_WHEEL_TYPE_36_1 As Object = 17
    Public CRANK_WHEEL_TYPE_9_0 As Object = 18
    Public CRANK_WHEEL_TYPE_21_3 As Object = 19
    Public triggerWheelTypeArray() As String

    Public CAM_WHEEL_TYPE_1 As Object = 0
    Public CAM_WHEEL_TYPE_HONDA_Y As Object = 1
    Public CAM_WHEEL_TYPE_SUBARU As Object = 2
    Public syncPulsesArray() As String

    'fuel system type
    Public FUEL_SYSTEM_TYPE_NONE As Object = 0
    Public FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL As Object = 1
    Public FUEL_SYSTEM_TYPE_THROTTLE_BODY As Object = 2
    Public FUEL_SYSTEM_TYPE_SEQUENTIAL As Object = 3
    Public FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL As Object = 4
    Public injectionTypeArray() As String        'fuel system type is using injectors
    Public openTimeRangeArray() As String

    'ignition system type
    Public IGNITION_SYSTEM_TYPE_NONE As Object = 0
    Public IGNITION_SYSTEM_TYPE_DISTRIBUTOR As Object = 1
    Public IGNITION_SYSTEM_TYPE_WASTED_SPARK As Object = 2
    Public IGNITION_SYSTEM_TYPE_SEQUENTIAL As Object = 3
    Public ignitionTypeArray() As String

    'temperature type
    Public Const TEMPERATURE_TYPE_F As Integer = 0   'fahrenheit
    ''' <summary>
    ''' 0 is Fahrenheit, so a temperature type never set reads as Fahrenheit. The pressure type in
    ''' the same way defaults to PSI.
    ''' </summary>
    Public Const TEMPERATURE_TYPE_C As Integer = 1   'celsius
    Public systemTemperatureTypeArray() As String

    'pressure type
    Public Const PRESSURE_TYPE_PSI As Integer = 0
    Public Const PRESSURE_TYPE_KPA As Integer = 1
    Public systemPressureTypeArray() As String

    Public lambdaDisplayTypeArray() As String
    ''' <summary>
    ''' Neither constant has an As clause. 0 selects lambda, so an unset display type shows lambda
    ''' rather than AFR.
    ''' </summary>
    Public Const DISPLAY_LAMBDA = 0  ' display type lambda
    Public Const DISPLAY_AFR = 1     ' display type afr

    'closed loop lambda settings: the label and text box index in frmLambda
    Public Const LAMBDA_ZERO As Integer = 0
    Public Const LAMBDA_FIVE As Integer = 1
    Public Const LAMBDA_ONE As Integer = 2
    Public Const LAMBDA_RES_TIME As Integer = 3
    Public Const LAMBDA_TRANSPORT_DELAY As Integer = 4
    Public Const LAMBDA_STF_STEP As Integer = 5
    Public Const LAMBDA_MAX_STF As Integer = 6
    Public Const LAMBDA_STF_DEADBAND As Integer = 7
    Public Const LAMBDA_MAX_LTF As Integer = 8
    Public Const LAMBDA_STF_EVENT As Integer = 9
    Public Const LAMBDA_LTF_STEP As Integer = 10
    Public Const LAMBDA_DEADBAND As Integer = 11
    Public Const LAMBDA_MAX_TPS_RATE As Integer = 12
    Public Const LAMBDA_MIN_CLT As Integer = 13
    Public Const LAMBDA_RPM_DEADBAND As Integer = 14
    Public Const LAMBDA_LOAD_DEADBAND As Integer = 15
    Public Const LAMBDA_STARTUP_DELAY As Integer = 16
    Public Const LAMBDA_LOW_OOR_VOLTS As Integer = 17
    Public Const LAMBDA_HIGH_OOR_VOLTS As Integer = 18
    Public Const LAMBDA_MIN_LOAD As Integer = 19
    Public Const LAMBDA_MAX_LOAD As Integer = 20
    Public Const LAMBDA_MIN_RPM As Integer = 21
    Public Const LAMBDA_MAX_RPM As Integer = 22

    'digital input types
    Public DIGITAL_INPUT_TYPE_OFF As Object = 0
    Public DIGITAL_INPUT_TYPE_CUT_FUEL As Object = 1
    Public DIGITAL_INPUT_TYPE_CUT_IGNITION As Object = 2
    Public DIGITAL_INPUT_TYPE_CUT_ENGINE As Object = 3
    Public DIGITAL_INPUT_TYPE_SECONDARY_REV_LIMIT_ENABLE As Object = 4
    Public DIGITAL_INPUT_TYPE_IDLE_BUMP As Object = 5
    Public DIGITAL_INPUT_TYPE_SECONDARY_ARRAY As Object = 6
    Public DIGITAL_INPUT_TYPE_DISABLE_LAMBDA As Object = 7
    Public DIGITAL_INPUT_TYPE_SHIFT_CUT As Object = 8
    Public DIGITAL_INPUT_TYPE_TRACTION_CONTROL As Object = 9
    Public DIGITAL_INPUT_TYPE_FIXED_ADVANCE As Object = 10
    Public DIGITAL_INPUT_TYPE_CLOSE_IAC As Object = 11
    Public DIGITAL_INPUT_TYPE_FREQUENCY As Object = 12
    Public digitalInputTypeArray() As String


    'filter types
    Public filterTypeArray() As String

    'analog input array
    Public analogInputTypeArray() As String

    'charge method type
    Public chargeMethodTypeArray() As String

    'barametric array
    Public baroChannelArray() As String
    Public lambdaSensorTypeArray() As String
    Public lambdaSensorChannelArray() As String
    Public pwmFrequencyArray() As Single
    ''' <summary>
    ''' Barometer channels number analog inputs from 2 (analog 1 is 2, analog 8 is 9) because 1 is
    ''' the MAP sensor. The analog cut channels below number analog 1 as 1, so a value from one list
    ''' cannot be used in the other.
    ''' </summary>
    Public Const BAROMETER_CHANNEL_NONE As Integer = 0
    Public Const BAROMETER_CHANNEL_MAP As Integer = 1
    Public Const BAROMETER_CHANNEL_ANALOG_1 As Integer = 2
    Public Const BAROMETER_CHANNEL_ANALOG_2 As Integer = 3
    Public Const BAROMETER_CHANNEL_ANALOG_3 As Integer = 4
    Public Const BAROMETER_CHANNEL_ANALOG_4 As Integer = 5
    Public Const BAROMETER_CHANNEL_ANALOG_5 As Integer = 6
    Public Const BAROMETER_CHANNEL_ANALOG_6 As Integer = 7
    Public Const BAROMETER_CHANNEL_ANALOG_7 As Integer = 8
    Public Const BAROMETER_CHANNEL_ANALOG_8 As Integer = 9

    'engine types (even fire, odd fire, etc.)
    Public Const ENGINE_TYPE_EVEN As Integer = 0
    ''' <summary>
    ''' Only two engine types, 0 and 1, with even fire as the default value.
    ''' </summary>
    Public Const ENGINE_TYPE_ODD As Integer = 1
    Public engineTypeArray() As String

    'type
    Public Const ANALOG_CUT_TYPE_OFF As Integer = 0
    Public Const ANALOG_CUT_TYPE_FUEL As Integer = 1
    Public Const ANALOG_CUT_TYPE_IGNITION As Integer = 2
    ''' <summary>
    ''' Fuel and ignition together is 3, the same value as FUEL Or IGNITION (1 Or 2).
    ''' </summary>
    Public Const ANALOG_CUT_TYPE_FUEL_AND_IGNITION As Integer = 3
    Public analogCutTypeArray() As String

    'channels
    Public Const ANALOG_CUT_CHANNEL_NONE As Integer = 0
    ''' <summary>
    ''' Analog cut channels run 0 to 16, seventeen in all. Analog inputs 1 to 8 keep their own
    ''' number, the four temperatures take 9 to 12 and the frequencies take 13 to 16.
    ''' </summary>
    Public Const ANALOG_CUT_CHANNEL_ANALOG_1 As Integer = 1
    Public Const ANALOG_CUT_CHANNEL_ANALOG_2 As Integer = 2
    Public Const ANALOG_CUT_CHANNEL_ANALOG_3 As Integer = 3
    Public Const ANALOG_CUT_CHANNEL_ANALOG_4 As Integer = 4
    Public Const ANALOG_CUT_CHANNEL_ANALOG_5 As Integer = 5
    Public Const ANALOG_CUT_CHANNEL_ANALOG_6 As Integer = 6
    Public Const ANALOG_CUT_CHANNEL_ANALOG_7 As Integer = 7
    Public Const ANALOG_CUT_CHANNEL_ANALOG_8 As Integer = 8
    Public Const ANALOG_CUT_CHANNEL_AIR_TEMP As Integer = 9
    Public Const ANALOG_CUT_CHANNEL_WATER_TEMP As Integer = 10
    Public Const ANALOG_CUT_CHANNEL_USER_1_TEMP As Integer = 11
    Public Const ANALOG_CUT_CHANNEL_USER_2_TEMP As Integer = 12
    Public Const ANALOG_CUT_CHANNEL_FREQ_1 As Integer = 13
    Public Const ANALOG_CUT_CHANNEL_FREQ_2 As Integer = 14
    Public Const ANALOG_CUT_CHANNEL_FREQ_3 As Integer = 15
    Public Const ANALOG_CUT_CHANNEL_FREQ_4 As Integer = 16
    Public analogCutChannelArray() As String

    'digital output types
    Public digitalOutputTypeArray() As String
    Public DIGITAL_OUTPUT_TYPE_OFF As Object = 0
    Public DIGITAL_OUTPUT_TYPE_AIR As Object = 1
    Public DIGITAL_OUTPUT_TYPE_WATER As Object = 2
    Public DIGITAL_OUTPUT_TYPE_RPM As Object = 3
    Public DIGITAL_OUTPUT_TYPE_MAP As Object = 4
    Public DIGITAL_OUTPUT_TYPE_TPS As Object = 5
    Public DIGITAL_OUTPUT_TYPE_FUEL_PUMP As Object = 6
    Public DIGITAL_OUTPUT_TYPE_TACH As Object = 7
    Public DIGITAL_OUTPUT_TYPE_INFO_LIGHT As Object = 8
    Public DIGITAL_OUTPUT_TYPE_ANALOG_1 As Object = 9
    Public DIGITAL_OUTPUT_TYPE_ANALOG_2 As Object = 10
    Public DIGITAL_OUTPUT_TYPE_ANALOG_3 As Object = 11
    Public DIGITAL_OUTPUT_TYPE_ANALOG_4 As Object = 12
    Public DIGITAL_OUTPUT_TYPE_ANALOG_5 As Object = 13
    Public DIGITAL_OUTPUT_TYPE_ANALOG_6 As Object = 14
    Public DIGITAL_OUTPUT_TYPE_ANALOG_7 As Object = 15
    Public DIGITAL_OUTPUT_TYPE_ANALOG_8 As Object = 16
    Public DIGITAL_OUTPUT_TYPE_USER_TEMP_1 As Object = 17
    Public DIGITAL_OUTPUT_TYPE_USER_TEMP_2 As Object = 18
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1 As Object = 19
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_2 As Object = 20
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_3 As Object = 21
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_4 As Object = 22
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_5 As Object = 23
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_6 As Object = 24
    Public DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_7 As Object = 25
    Public DIGITAL_OUTPUT_TYPE_ALWAYS_ON As Object = 26
    Public DIGITAL_OUTPUT_TYPE_STARTER As Object = 27
    Public DIGITAL_OUTPUT_TYPE_COOLANT_LIGHT As Object = 28
    Public DIGITAL_OUTPUT_TYPE_FUEL_LIGHT As Object = 29
    Public DIGITAL_OUTPUT_TYPE_ENGINE_LIGHT As Object = 30
    Public DIGITAL_OUTPUT_TYPE_STEPPER As Object = 200
    Public DIGITAL_OUTPUT_TYPE_IDLE_PWM As Object = 201
    Public DIGITAL_OUTPUT_TYPE_TABLE_PWM As Object = 202
    Public DIGITAL_OUTPUT_TYPE_NOT_USABLE As Object = 203
    Public DIGITAL_OUTPUT_TYPE_REVERSE_LIGHT As Object = 204
    Public DIGITAL_OUTPUT_TYPE_STAR As Object = 205

    'digital input types is the arrays above

    Public DIGITAL_INPUT_TYPE_SPEED As Object = 200
    Public DIGITAL_INPUT_TYPE_STARTER As Object = 201
    Public DIGITAL_INPUT_TYPE_CLUTCH As Object = 202
    Public DIGITAL_INPUT_TYPE_NOT_USABLE As Object = 203
    'analog input types
    Public ANALOG_INPUT_TYPE_OFF As Object = 0
    Public ANALOG_INPUT_TYPE_FUEL As Object = 1
    Public ANALOG_INPUT_TYPE_IGNITION As Object = 2
    Public ANALOG_INPUT_TYPE_WB_SENSOR As Object = 3
    Public ANALOG_INPUT_TYPE_NB_SENSOR As Object = 4
    Public ANALOG_INPUT_TYPE_FUEL_SENDER As Object = 200
    Public ANALOG_INPUT_TYPE_TILT_SENSOR As Object = 201
    Public ANALOG_INPUT_TYPE_VOLTAGE As Object = 202


    'pulse width modulator types
    Public pwmTypeArray() As String
    Public PWM_TYPE_RPM As Object = 0
    Public PWM_TYPE_TPS As Object = 1
    Public PWM_TYPE_MAP As Object = 2
    Public PWM_TYPE_AIR_TEMP As Object = 3
    Public PWM_TYPE_WATER_TEMP As Object = 4
    Public PWM_TYPE_BATTERY_VOLT As Object = 5
    Public PWM_TYPE_ANALOG_1 As Object = 6
    Public PWM_TYPE_ANALOG_2 As Object = 7
    Public PWM_TYPE_ANALOG_3 As Object = 8
    Public PWM_TYPE_ANALOG_4 As Object = 9
    Public PWM_TYPE_ANALOG_5 As Object = 10
    Public PWM_TYPE_ANALOG_6 As Object = 11
    Public PWM_TYPE_ANALOG_7 As Object = 12
    Public PWM_TYPE_ANALOG_8 As Object = 13
    Public PWM_TYPE_USER_1_TEMP As Object = 14
    Public PWM_TYPE_USER_2_TEMP As Object = 15
    Public PWM_TYPE_FREQ_1 As Object = 16
    Public PWM_TYPE_FREQ_2 As Object = 17
    Public PWM_TYPE_FREQ_3 As Object = 18
    Public PWM_TYPE_FREQ_4 As Object = 19


    'user channel types 
    Public USER_CHANNEL_NONE As Object = 0
    Public USER_CHANNEL_TPS As Object = 1
    Public USER_CHANNEL_IAC_POSITION As Object = 2
    Public USER_CHANNEL_ANALOG_1 As Object = 3
    Public USER_CHANNEL_ANALOG_2 As Object = 4
    Public USER_CHANNEL_ANALOG_3 As Object = 5
    Public USER_CHANNEL_ANALOG_4 As Object = 6
    Public USER_CHANNEL_ANALOG_5 As Object = 7
    Public USER_CHANNEL_ANALOG_6 As Object = 8
    Public USER_CHANNEL_ANALOG_7 As Object = 9
    Public USER_CHANNEL_ANALOG_8 As Object = 10
    Public USER_CHANNEL_USER_TEMP_1 As Object = 11
    Public USER_CHANNEL_USER_TEMP_2 As Object = 12
    Public USER_CHANNEL_PWM_DUTY_1 As Object = 13
    Public USER_CHANNEL_PWM_DUTY_2 As Object = 14
    Public USER_CHANNEL_PWM_DUTY_3 As Object = 15
    Public USER_CHANNEL_PWM_DUTY_4 As Object = 16
    Public USER_CHANNEL_PWM_DUTY_5 As Object = 17
    Public USER_CHANNEL_PWM_DUTY_6 As Object = 18
    Public USER_CHANNEL_PWM_DUTY_7 As Object = 19
    Public USER_CHANNEL_PWM_DUTY_8 As Object = 20
    Public USER_CHANNEL_FREQUENCY_1 As Object = 21
    Public USER_CHANNEL_FREQUENCY_2 As Object = 22
    Public USER_CHANNEL_FREQUENCY_3 As Object = 23
    Public USER_CHANNEL_FREQUENCY_4 As Object = 24

    'idle air control (iac) pwm arrays
    Public IAC_TYPE_PWM_0 As Object = 0
    Public IAC_TYPE_PWM_1 As Object = 1
    Public IAC_TYPE_PWM_2 As Object = 2
    Public IAC_TYPE_PWM_3 As Object = 3
    Public IAC_TYPE_PWM_4 As Object = 4
    Public IAC_TYPE_PWM_5 As Object = 5
    Public IAC_TYPE_PWM_6 As Object = 6
    Public IAC_TYPE_PWM_7 As Object = 7
    Public IAC_TYPE_STEPPER As Object = 8
    Public IAC_TYPE_STAR As Object = 9

    'iac dynamic control strategy model
    Public IAC_MODE_AUTO As Object = 0
    Public IAC_MODE_MANUAL As Object = 1
    Public iacModeTypeArray() As String

    'iac manual control direction command
    Public IAC_SPEED_INCREASE As Object = 0
    Public IAC_SPEED_DECREASE As Object = 1
    Public iacOutputTypeArray() As String
    Public iacDirectionTypeArray() As String

    Public USER_TYPE_MODIFY_FUEL As Object = 0
    Public USER_TYPE_MODIFY_IGNITION As Object = 1
    Public userInputTypeArray() As String

    Public userInputChannelArray() As String
    Public userInputChannelArrayShort() As String

#End Region


    '    shift light array
    '255 - 64 - middle pt    (starts on 64)  0 - flash rate
    '64 - 32 - red             (starts on 32) 0 - off
    '32 - 0 - yellow           (starts on 0) 0 - off
    ' rev limit 
    'RPM_REV_LIMIT_INDEX = 255, START_REV_LIMIT_INDEX = 64
    'REV_LIMIT_INDEX = 32

    Public Const INFO_LIGHT_INJECTOR_OC As Integer = 0
    ''' <summary>
    ''' Nine info light positions, 0 to 8.
    ''' </summary>
    Public Const INFO_LIGHT_COIL_OC As Integer = 1
    Public Const INFO_LIGHT_DIGITAL_OC As Integer = 2
    Public Const INFO_LIGHT_AIR_RANGE As Integer = 3
    Public Const INFO_LIGHT_WATER_RANGE As Integer = 4
    Public Const INFO_LIGHT_TPS_RANGE As Integer = 5
    Public Const INFO_LIGHT_MAP_RANGE As Integer = 6
    Public Const INFO_LIGHT_BAROMETER_RANGE As Integer = 7
    Public Const INFO_LIGHT_DATA_ACQ_RUNNING As Integer = 8
    Public infoLightArray() As String

    'user configuration array data
    'UserConfigArray(200)

    'to indicate if ecu config array, ecu live date array, or logged
    'data array is used in summary or detailed data displays
    'configA
    'liveA
    'logA

    'data acquistiopn array data
    'logA()

    'hard copy of eprom array data
    ' arrayHC()

    'hard copy of P2 EEPROM array data
    ' arrayP2HC()

    'difference factor array(16)
    'D - Digital Input (cut fuel)
    'R - rpm
    'T - tps
    'M - map
    'A - air temp
    'W - water temp

    '    actions (RDDdddd dddaaaaa)
    '    0 - no action (ignore)  
    '    1 - toggle
    '    2 - enable  
    '    3 - disable 
    '    4 - add to existing
    '    5 - subtract from existing
    '    6 - multiply with existing
    '    7 - divide existing by factor 
    '    8 - end of 16 factors, else contine


    Public Const READ_ALL_DATA As Integer = 0
    ''' <summary>
    ''' Read modes and file types use the same numbers for the same content: 0 all, 1 fuel, 2
    ''' ignition, 3 desired lambda.
    ''' </summary>
    Public Const READ_FUEL_TABLE_ONLY As Integer = 1
    Public Const READ_IGNITION_TABLE_ONLY As Integer = 2
    Public Const READ_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3

    ''' <summary>
    ''' Keep this numbering identical to the READ_ values above.
    ''' </summary>
    Public Const FILE_TYPE_ALL_DATA As Integer = 0
    Public Const FILE_TYPE_FUEL_TABLE_ONLY As Integer = 1
    Public Const FILE_TYPE_IGNITION_TABLE_ONLY As Integer = 2
    Public Const FILE_TYPE_DESIRED_LAMBDA_TABLE_ONLY As Integer = 3


    'air and water temp compensation
    Public Const AIR_TEMP_COMP_FUEL As Integer = 0
    ''' <summary>
    ''' Four compensation slots, 0 to 3: fuel uses the two lowest, ignition the two highest.
    ''' </summary>
    Public Const WATER_TEMP_COMP_FUEL As Integer = 1
    Public Const AIR_TEMP_COMP_IGNITION As Integer = 2
    Public Const WATER_TEMP_COMP_IGNITION As Integer = 3


    'traction control frequency type
    Public tcFrequencyTypeArray() As String

    'traction control type
    Public TC_CHANNEL_OFF As Object = 0
    Public TC_CHANNEL_1 As Object = 1
    Public TC_CHANNEL_2 As Object = 2
    Public TC_CHANNEL_3 As Object = 3
    Public TC_CHANNEL_4 As Object = 4

    Public tcTypeArray() As String
    Public TC_TYPE_RATE As Object = 0
    Public TC_TYPE_SLIP As Object = 1

    'traction control desired type
    Public tcDesiredTypeArray() As String
    Public TC_DESIRED_TYPE_RPM As Object = 0
    Public TC_DESIRED_TYPE_TPS As Object = 1
    Public TC_DESIRED_TYPE_MAP As Object = 2
    Public TC_DESIRED_TYPE_DRIVEN_WHEEL As Object = 3
    Public TC_DESIRED_TYPE_NON_DRIVEN_WHEEL As Object = 4
    Public TC_DESIRED_TYPE_ANALOG_1 As Object = 5
    Public TC_DESIRED_TYPE_ANALOG_2 As Object = 6
    Public TC_DESIRED_TYPE_ANALOG_3 As Object = 7
    Public TC_DESIRED_TYPE_ANALOG_4 As Object = 8
    Public TC_DESIRED_TYPE_ANALOG_5 As Object = 9
    Public TC_DESIRED_TYPE_ANALOG_6 As Object = 10
    Public TC_DESIRED_TYPE_ANALOG_7 As Object = 11
    Public TC_DESIRED_TYPE_ANALOG_8 As Object = 12

    'individual cylinder compensation
    'cylinder comp type
    Public CYLINDER_COMP_FUEL_TYPE_RPM As Object = 0
    Public CYLINDER_COMP_FUEL_TYPE_TPS As Object = 1
    Public CYLINDER_COMP_FUEL_TYPE_MAP As Object = 2
    Public cylinderCompFuelTypeArray() As String

    ' data acquisition start condtion array
    Public dataAcqStartConditionArray() As String

    'DATA_ACQ_START_CONDITION_ARRAY

    Public DATA_ACQ_START_CONDITION_NOTHING As Object = 0
    Public DATA_ACQ_START_CONDITION_RPM As Object = 1
    Public DATA_ACQ_START_CONDITION_TPS As Object = 2
    Public DATA_ACQ_START_CONDITION_MAP As Object = 3
    Public DATA_ACQ_START_CONDITION_AIR As Object = 4
    Public DATA_ACQ_START_CONDITION_WATER As Object = 5
    Public DATA_ACQ_START_CONDITION_ANALOG_1 As Object = 6
    Public DATA_ACQ_START_CONDITION_ANALOG_2 As Object = 7
    Public DATA_ACQ_START_CONDITION_ANALOG_3 As Object = 8
    Public DATA_ACQ_START_CONDITION_ANALOG_4 As Object = 9
    Public DATA_ACQ_START_CONDITION_ANALOG_5 As Object = 10
    Public DATA_ACQ_START_CONDITION_ANALOG_6 As Object = 11
    Public DATA_ACQ_START_CONDITION_ANALOG_7 As Object = 12
    Public DATA_ACQ_START_CONDITION_ANALOG_8 As Object = 13
    Public DATA_ACQ_START_CONDITION_FREQ_1 As Object = 14
    Public DATA_ACQ_START_CONDITION_FREQ_2 As Object = 15
    Public DATA_ACQ_START_CONDITION_FREQ_3 As Object = 16
    Public DATA_ACQ_START_CONDITION_FREQ_4 As Object = 17

    'ethernet timeout
    Public ethernetTimeOutArray() As String
    Public ethernetTimeOutValue As Integer = 1000

    'indicators for the types of arrays in the listboxes
    'in map editor
    Public Const FUEL_TABLE_TITLE_STRING As String = "Fuel Table (ms)"
    Public Const IGNITION_TABLE_TITLE_STRING As String = "Ignition Table (deg)"
    Public Const DESIRED_LAMBDA_TABLE_TITLE_STRING As String = "Desired Lambda Table"

    Public Const LOAD_TYPE_MAP_PSI_STRING As String = "MAP Psi"
    Public Const LOAD_TYPE_MAP_KPA_STRING As String = "MAP Kpa"
    Public Const LOAD_TYPE_TPS_STRING As String = "TPS Percent"

    'comm port var
    Public Const PORT_LOCAL = 2
    Public Const PORT_NETWORK = 1
    ''' <summary>
    ''' NOT_DEFINED is 0, the default of a numeric field, so a port value never assigned reads as
    ''' not defined. NETWORK is 1 and LOCAL is 2, not the other way round.
    ''' </summary>
    Public Const PORT_NOT_DEFINED = 0


    'to store the current board id 
    Public boardId As Byte
    ''' <summary>
    ''' Zero is also the default of a Byte, so boardId reads as a failure until a real id is stored.
    ''' </summary>
    Public Const BOARD_ID_FAILURE As Integer = 0     ' not a know board id
    Public Const BOARD_ID_REV_3 As Integer = 1       ' rev 3 thru rev 3.x
    Public Const BOARD_ID_REV_4 As Integer = 2       ' rev 4 thru rev4.x
    ''' <summary>
    ''' Board ids are not in revision order: rev 2 is 10, while rev 3 is 1 and rev 4 is 2. Compare
    ''' ids for equality only, never with &lt; or &gt; to rank boards.
    ''' </summary>
    Public Const BOARD_ID_REV_2 As Integer = 10      ' rev 2 thru rev 2.4
    Public Const BOARD_ID_UNKNOWN As Integer = 15

    'model type
    Public Const MODEL_TYPE_NOT_SPECIFIED = 0
    ''' <summary>
    ''' Model types run 0 to 3, and 0 means no model is specified.
    ''' </summary>
    Public Const MODEL_TYPE_YFZ450 = 1
    Public Const MODEL_TYPE_KFX450 = 2
    Public Const MODEL_TYPE_LTR450 = 3
    Public modelTypeArray() As String

    'to store the current hardware id (boot loader version number)
    Public hardwareId As Byte
    'hardware id
    Public Const HARDWARE_ID_STANDARD As Integer = 0
    Public Const HARDWARE_ID_ONE_CYLINDER_SPECIAL As Integer = 1
    Public Const HARDWARE_ID_ONE_CYLINDER As Integer = 2
    Public Const HARDWARE_ID_TWO_CYLINDER As Integer = 3
    Public Const HARDWARE_ID_TWO_CYLINDER_SPECIAL As Integer = 4
    Public Const HARDWARE_ID_SMART_COIL As Integer = 5
    Public Const HARDWARE_ID_SPECIAL As Integer = 15
    ''' <summary>
    ''' 255 is the largest value a Byte can hold, so hardwareId can carry every id listed here,
    ''' including this one.
    ''' </summary>
    Public Const HARDWARE_ID_OFFLINE As Integer = 255

    'smart add flag
    Public smartAddFlag As Boolean

    ''' <summary>
    ''' A Byte, so only 0 to 255 can be stored. Assigning a larger number raises OverflowException
    ''' under default checking.
    ''' </summary>
    Public myIpPort As Byte
    ''' <summary>
    ''' UInt16 holds 0 to 65535, while the Short below holds -32768 to 32767 and so can take a
    ''' negative advance.
    ''' </summary>
    Public diagnosticDigitalOutputOnTime As UInt16
    Public diagnosticFixedAdvance As Short

    'diagnostic: fixed advance enable
    Public diagnosticFixedAdvanceEnable As Byte
    'diagnostic disable injector
    Public diagnosticDisableInjector As Byte
    'diagnostic disable coil
    Public diagnosticDisableCoil As Byte
    'diagnostic fire injector
    'firing injector will reset the ecu (watchdog time out)
    Public diagnosticFireInjector As Byte
    'diagnostic fire coil
    Public diagnosticFireCoil As Byte
    'diagnostic fire digital 1
    Public diagnosticFireDigital1 As Byte
    'diagnostic fire digital 2
    Public diagnosticFireDigital2 As Byte

    'default color for labels, data, etc.
    Public foreColorLabel As Color
    Public backColorLabel As Color
    Public foreColorData As Color
    Public backColorData As Color
    Public foreColorDataError As Color
    Public backColorDataError As Color
    Public foreColorDataWarning As Color
    Public backColorDataWarning As Color
    Public foreColorDataInfo As Color
    Public backColorDataInfo As Color

    ''' <summary>
    ''' Color arrays are Nothing until sized, so indexing them before then throws
    ''' NullReferenceException.
    ''' </summary>
    Public FuelArrayMarkerColor() As Color
    Public IgnitionArrayMarkerColor() As Color
    Public DesiredLambdaArrayMarkerColor() As Color

    'number of regular windows
    Public Const NUMBER_OF_WINDOWS As Integer = 70

    'window number
    Public Const frmMainWindowNumber As Integer = 0
    Public Const frmFuelWindowNumber As Integer = 1
    Public Const frmIgnitionWindowNumber As Integer = 2
    Public Const frmDataWindowNumber As Integer = 3
    Public Const frmSetupWindowNumber As Integer = 4
    Public Const frm3dFuelPlotWindowNumber As Integer = 5
    Public Const frm3dIgnitionPlotWindowNumber As Integer = 6
    Public Const frmOutputDiagnosticsWindowNumber As Integer = 7
    Public Const frmTriggerDiagnosticsWindowNumber As Integer = 8
    Public Const frmCompWindowNumber As Integer = 9
    Public Const frmAccelWindowNumber As Integer = 10
    Public Const frmCylinderWindowNumber As Integer = 11
    Public Const frmLightWindowNumber As Integer = 12
    Public Const frmDigitalInputWindowNumber As Integer = 13
    Public Const frmDigitalOutputWindowNumber As Integer = 14
    Public Const frmTablesWindowNumber As Integer = 15
    Public Const frmFuelFactorsWindowNumber As Integer = 16
    Public Const frmIgnitionFactorsWindowNumber As Integer = 17
    Public Const frmStatusWindowNumber As Integer = 18
    Public Const frmDesiredLambdaWindowNumber As Integer = 19
    Public Const frmSystemColorsWindowNumber As Integer = 20
    Public Const frmDataAcquisitionWindowNumber As Integer = 21
    Public Const frmInputDiagnosticsWindowNumber As Integer = 22
    Public Const frmIacWindowNumber As Integer = 23
    Public Const frmYfzWindowNumber As Integer = 24
    Public Const frmLambdaWindowNumber As Integer = 25
    Public Const frmRealTimePlotWindowNumber As Integer = 26
    Public Const frmLambdaArrayWindowNumber As Integer = 27
    Public Const frm3dLambdaDesiredWindowNumber As Integer = 28
    Public Const frm3dLambdaCorrectionWindowNumber As Integer = 29
    Public Const frmDataAcquisitionChannelWindowNumber As Integer = 30
    Public Const frmBrowserHelpFileWindowNumber As Integer = 31
    Public Const frmSensorWindowNUmber As Integer = 32
    Public Const frmDataUserWindowNumber As Integer = 33
    Public Const frmDataAcquisitionSetupWindowNumber As Integer = 34
    Public Const frmPeakAndHoldWindowNumber As Integer = 35
    Public Const frmBasicWindowNumber As Integer = 36
    Public Const frmPwm0WindowNumber As Integer = 37
    Public Const frmPwm1WindowNumber As Integer = 38
    Public Const frmPwm2WindowNumber As Integer = 39
    Public Const frmPwm3WindowNumber As Integer = 40
    Public Const frmPwm4WindowNumber As Integer = 41
    Public Const frmPwm5WindowNumber As Integer = 42
    Public Const frmPwm6WindowNumber As Integer = 43
    Public Const frmPwm7WindowNumber As Integer = 44
    Public Const frmNotesWindowNumber As Integer = 45
    Public Const frmCompA0WindowNumber As Integer = 46
    Public Const frmCompA1WindowNumber As Integer = 47
    Public Const frmCompA2WindowNumber As Integer = 48
    Public Const frmCompA3WindowNumber As Integer = 49
    Public Const frmFuelAngleWindowNumber As Integer = 50
    Public Const frmBrowserWireDiagramWindowNumber As Integer = 51
    Public Const frmAnalog1WindowNumber As Integer = 52
    Public Const frmTractionControlWindowNumber As Integer = 53
    Public Const frmSecondaryTablesWindowNumber As Integer = 54
    Public Const frmExtraWindowNumber As Integer = 55
    Public Const frm2dGraphWindowNumber As Integer = 56
    Public Const frm3dGraphWindowNumber As Integer = 57
    Public Const frmEthernetSetupWindowNumber As Integer = 58
    Public Const frmCompMapWindowNumber As Integer = 59
    Public Const frmUser0WindowNumber As Integer = 60
    Public Const frmUser1WindowNumber As Integer = 61
    Public Const frmUser2WindowNumber As Integer = 62
    Public Const frmUser3WindowNumber As Integer = 63
    Public Const frmUser4WindowNumber As Integer = 64
    Public Const frmUser5WindowNumber As Integer = 65
    Public Const frmUser6WindowNumber As Integer = 66
    Public Const frmUser7WindowNumber As Integer = 67
    Public Const frmCylinderFuelWindowNumber As Integer = 68
    ''' <summary>
    ''' The highest window number is 69, one below NUMBER_OF_WINDOWS (70). A new window would take
    ''' 70, and the count has to be raised with it, or anything sized or looped by that count leaves
    ''' the new window out.
    ''' </summary>
    Public Const frmDigitalNamesWindowNumber As Integer = 69


    'digital factor array
    'for colors
    'AddSubFactor(255) = (D - Digital Input (cut fuel)
    '                  R - rpm
    '                  T - tps
    '                  M - map
    '                  A - air temp
    '                  W - water temp) as singles
    Public AddSubFactor() As Single
    Public MultDivideFactor() As Single

    'map compensation window integer flag
    '0 - close window
    '1 - open window
    Public mapCompWindowFocusFlag As Byte

    'type of array to be edited - used in frmTables and frmArray2d
    Public Const FUEL_TYPE As Integer = 1
    ''' <summary>
    ''' Array types start at 1 with FUEL_TYPE, so an Integer left at its default of 0 matches none
    ''' of them.
    ''' </summary>
    Public Const IGNITION_TYPE As Integer = 2
    Public Const LAMBDA_DESIRED_TYPE As Integer = 3
    Public Const LAMBDA_CORRECTION_TYPE As Integer = 4
    Public Const GRAPH_TYPE As Integer = 5

    'type of factor array action
    Public Const AddIndex As Integer = 1
    ''' <summary>
    ''' Add to divide run 1 to 4 here, unlike the 4 to 7 action codes in the factor note above. The
    ''' two numberings cannot stand in for each other.
    ''' </summary>
    Public Const SubtractIndex As Integer = 2
    Public Const MultiplyIndex As Integer = 3
    Public Const DivideIndex As Integer = 4

    'window class
    'saveWindow(0 to NUMBER_OF_WINDOWS)
    Public saveWindow() As windowType

    Public useFuelOrIgnitionArrayFlag As Boolean

    'override paint flag
    Public OverridePaintFlag As Boolean 'when true, wm_setredraw will be set to false and the current file and isn't saved with the new file name

    'window with current focus
    Public windowWithFocus As Integer

    'flag used to clear variables for form load due to the tcl error
    'when the forms are disposed, it causes a tcl error
    'when true the Form_disposed does not execute any code
    'it is set true in currentSaveFileName() and the currentlyOpenDataAcquisitionFile() functions
    Public overrideDisposeFlag As Boolean   'set to rue to override dispose code; false allows dispose code to run

    'to store the start up directory
    Public startUpDirectory As String     'directory which contains the executable file

    'to store the ini directory
    Public iniDirectory As String

    'to store the current file name and path
    Public currentSaveFilename As String

    'firmware file name
    Public firmwareUpdateFileName As String

    Public mainWindowLabel As String
    Public msgBoxTitle As String
    Public dataWindowLabel As String
    Public setupWindowLabel As String

    Public ecuOnline As Boolean
    Public ecuOnlineOld As Boolean
    Public ecuUpdateCodeFlag As Boolean
    Public overRideEcuOnlineFlag As Boolean

    'pass word flag
    Public passwordValidFlag As Boolean

    'display graph form references
    Public frm3DFuelPlot As frm3dPlot
    ''' <summary>
    ''' Each frm3dPlot reference is Nothing until a plot is created. Check for Nothing before using
    ''' one.
    ''' </summary>
    Public frm3DIgnitionPlot As frm3dPlot
    Public frm3DLambdaDesired As frm3dPlot
    Public frm3DLambdaCorrection As frm3dPlot
    Public frm3dGraph As frm3dPlot

    ' trigger and cam diagnostics
    Public triggerDiagnosticsSampleTime As Single
    Public triggerDiagnosticsTmpArray() As Byte
    ''' <summary>
    ''' Each diagnostics array is Nothing until sized. The rpm array holds UInt16 values, and every
    ''' other one holds bytes from 0 to 255.
    ''' </summary>
    Public triggerDiagnosticsArrayCrank() As Byte
    Public triggerDiagnosticsArrayCam() As Byte
    Public triggerDiagnosticsArrayInjector() As Byte
    Public triggerDiagnosticsArrayCoil() As Byte
    Public triggerDiagnosticsArrayStatus() As Byte
    Public triggerDiagnosticsArrayTooth() As Byte
    Public triggerDiagnosticArrayRpm() As UInt16
    Public triggerDiagnosticsCount As Integer

    Public compFactors As FactorsDataType

    ' p1 status (np and p2)
    Public Const SYSTEM_STATUS_BOOT_BIT As Integer = &H1
    Public Const SYSTEM_STATUS_P2_FOUND_BIT As Integer = &H2
    ''' <summary>
    ''' Each status value is a single bit, so several can be set at once and each is tested with And
    ''' against zero. &amp;H20 is listed out of numeric order. The bits used here are 1, 2, 4, 8,
    ''' &amp;H10, &amp;H20 and &amp;H80.
    ''' </summary>
    Public Const SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT As Integer = &H20
    Public Const SYSTEM_STATUS_ARRAY_SWAP_BIT As Integer = &H4
    Public Const SYSTEM_STATUS_SECONDARY_ARRAY_BIT As Integer = &H8
    Public Const SYSTEM_STATUS_FUEL_CLIP_BIT As Integer = &H10
    Public Const SYSTEM_STATUS_P2_OVERCURRENT As Integer = &H80

    ' p2 status
    Public Const P2_SYSTEM_STATUS_VALID_CONFIG_BIT As Integer = &H1
    ''' <summary>
    ''' The four P2 checks take the lowest four bits, so a status with all four set has &amp;HF in
    ''' its low nibble.
    ''' </summary>
    Public Const P2_SYSTEM_STATUS_VALID_COMMAND_BIT As Integer = &H2
    Public Const P2_SYSTEM_STATUS_VALID_STATE_BIT As Integer = &H4
    Public Const P2_SYSTEM_STATUS_VALID_CRANK_BIT As Integer = &H8

    'engine status bits
    Public Const REV_LIMIT_PRIMARY_BIT As Integer = &H1
    Public Const REV_LIMIT_SECONDARY_BIT As Integer = &H2
    Public Const DIGITAL_INPUTS_BIT As Integer = &H4
    Public Const DECEL_BIT As Integer = &H8
    Public Const MONITOR_BIT As Integer = &H10
    Public Const MIN_OPEN_TIME_BIT As Integer = &H20
    Public Const STOP_ENGINE_BIT As Integer = &H40
    Public Const FLOOD_CLEAR_BIT As Integer = &H80
    ''' <summary>
    ''' &amp;H100 is the first engine status bit that no longer fits in a Byte.
    ''' </summary>
    Public Const REV_LIMIT_BOOST_BIT As Integer = &H100
    Public Const ANALOG_CUT_1_BIT As Integer = &H200
    Public Const ANALOG_CUT_2_BIT As Integer = &H400
    Public Const ANALOG_CUT_3_BIT As Integer = &H800
    Public Const ANALOG_CUT_4_BIT As Integer = &H1000
    ''' <summary>
    ''' Engine status bits run up to &amp;H2000, the fourteenth bit, so the value they are tested
    ''' against needs at least 16 bits. A Byte would lose every flag from REV_LIMIT_BOOST_BIT up.
    ''' </summary>
    Public Const MODEL_CUT_BIT As Integer = &H2000

    'detailed status 1 bits
    Public Const EVERY_OTHER_REV_BIT As Integer = &H1
    Public Const IGNITION_CLIPPED_HIGH_BIT As Integer = &H40
    Public Const IGNITION_CLIPPED_LOW_BIT As Integer = &H80

    'lambda control status bits
    Public Const LAMBDA_CONTROL_WATER_TEMP_BIT As Integer = &H1
    Public Const LAMBDA_CONTROL_TPS_RATE_BIT As Integer = &H2
    Public Const LAMBDA_CONTROL_ACCEL_BIT As Integer = &H4
    Public Const LAMBDA_CONTROL_STARTUP_BIT As Integer = &H8
    Public Const LAMBDA_CONTROL_CRANKING_BIT As Integer = &H10
    Public Const LAMBDA_CONTROL_FUEL_DISABLE_BIT As Integer = &H20
    Public Const LAMBDA_CONTROL_USER_BIT As Integer = &H40
    Public Const LAMBDA_CONTROL_DIGITAL_INPUT_BIT As Integer = &H80
    'lambda control status bits
    Public Const LAMBDA_CONTROL_SENSOR_LOW_BIT As Integer = &H1
    ''' <summary>
    ''' Both lambda control groups reuse &amp;H1 to &amp;H8 with different meanings: &amp;H1 is
    ''' WATER_TEMP above and SENSOR_LOW here, &amp;H2 is TPS_RATE above and SENSOR_HIGH here. Test
    ''' each group only against its own status value.
    ''' </summary>
    Public Const LAMBDA_CONTROL_SENSOR_HIGH_BIT As Integer = &H2
    Public Const LAMBDA_CONTROL_LOAD_RANGE_BIT As Integer = &H4
    Public Const LAMBDA_CONTROL_RPM_RANGE_BIT As Integer = &H8

    'p2 clipped bits
    Public OTHER_OPEN_TIME_CLIP_BIT As Object = &H10
    Public OTHER_CHARGE_TIME_CLIP_BIT As Object = &H20


    'used as a counter to check & modify on the frame missed loss
    'the counter is incremented based on the number of frames the remote is
    'ahead of the eom.  when 2.5 frames equal one second.
    Public frameMissedCount As Single

    'to indicate a change in the data or table data
    '(greater than or less than keys for example)
    Public dataChangedFlag As Boolean
    ''' <summary>
    ''' Holding the earlier value of dataChangedFlag alongside it lets a change be found by
    ''' comparing the two.
    ''' </summary>
    Public dataChangedFlagOld As Boolean   'used to repaint the fuel and ignition tables

    ' data acquisition specific data array information
    'current file data access array start
    Public dataAcquisitionDirectory() As UInt16
    Public dataAcquisitionPage() As Byte
    'current file number
    Public dataAcquisitionFileNumber As Byte
    'analog configuration
    Public dataAcquisitionAnalogName() As analogNameType
    Public dataAcquisitionAnalogOffset() As analogCalType
    Public dataAcquisitionAnalogScale() As analogCalType

    'frequency configuration
    Public dataAcquisitionFrequencyName() As analogNameType
    Public dataAcquisitionFrequencyScale() As analogCalType

    'user channel
    Public dataAcquisitionUserChannel() As Byte
    Public dataAcquisitionUserType() As Byte

    'lambda display type
    Public dataAcquisitionLambdaDisplayType As Byte

    'lambda stoichiometric values
    Public dataAcquisitionLambdaPrimaryStochRatio As Single
    Public dataAcquisitionLambdaSecondaryStochRatio As Single

    'secondary tables in use flag (if true, the swap indicator will be displayed)
    Public dataAcquisitionUseSecondaryTables As Byte

    'number of channels configured display flags (added for common file loader)
    Public dataAcquisitionAnalogEnable As Byte
    Public dataAcquisitionFrequencyEnable As Byte

    'data save list
    Public dataAcquisitionSaveList() As Byte

    'psi / kpa display type preference
    Public dataAcquisitionPressureType As Byte


    'F / C display type preference
    Public dataAcquisitionTemperatureType As Byte

    'list count
    Public dataAcquisitionListCount As Byte

    'status and event
    Public dataAcquisitionSfmStatus As Byte
    Public dataAcquisitionEvent As Byte

    'time stamping data
    Public dataAcquisitionTimeOld As Single
    Public dataAcquisitionTime As Single
    Public dataAcquisitionTcntOld As Single
    Public dataAcquisitionTcnt As Single

    'file start and file end pointers
    ' end pointer is the first empty position after valid data date, same as file start
    ' is file is empty
    Public dataAcquisitionFileStart() As UInt16
    ''' <summary>
    ''' End minus start gives the number of valid positions, because end is the first empty one. For
    ''' example, start 100 and end 150 hold 50 positions, and equal values mean an empty file.
    ''' UInt16 limits both pointers to 0 through 65535.
    ''' </summary>
    Public dataAcquisitionFileEnd() As UInt16
    'rum number which broke barrier, start at 7000 and then increase
    'for value of half value of data point
    Public Const MAX_RPM As Integer = 30000

    'ime windows
    Public ONLINE_COLOR As Color
    Public OFFLINE_COLOR As Color
    Public DISABLE_COLOR As Color

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'REAL TIME DATA ARRAY
    '(used to store real time data values for the various fields on each window)
    '(this real time screen data is read out from the P1 processor)
    ' UNITS ARE DEFINED IN THE REAL TIME DATA UPDATE FUNCTION
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


    Public zoomAxisFuel As Single
    ''' <summary>
    ''' There are five zoom and rotation sets, fuel, ignition, desired lambda, lambda correction and
    ''' graph, with the same names as the five frm3dPlot references above.
    ''' </summary>
    Public zoomFrameFuel As Single
    Public xRotationAngleFuel As Single
    Public yRotationAngleFuel As Single
    Public zRotationAngleFuel As Single

    Public zoomAxisIgnition As Single
    Public zoomFrameIgnition As Single
    Public xRotationAngleIgnition As Single
    Public yRotationAngleIgnition As Single
    Public zRotationAngleIgnition As Single

    Public zoomAxisLambdaDesired As Single
    Public zoomFrameLambdaDesired As Single
    Public xRotationAngleLambdaDesired As Single
    Public yRotationAngleLambdaDesired As Single
    Public zRotationAngleLambdaDesired As Single

    Public zoomAxisLambdaCorrection As Single
    Public zoomFrameLambdaCorrection As Single
    Public xRotationAngleLambdaCorrection As Single
    Public yRotationAngleLambdaCorrection As Single
    Public zRotationAngleLambdaCorrection As Single

    Public zoomAxisGraph As Single
    Public zoomFrameGraph As Single
    Public xRotationAngleGraph As Single
    Public yRotationAngleGraph As Single
    Public zRotationAngleGraph As Single

    'to store the code version x.x.x for p1 and p2 (b.b.b)
    Public p1VersionMajor As Byte
    ''' <summary>
    ''' Each version part is a Byte, so a single part can only range from 0 to 255.
    ''' </summary>
    Public p1VersionMinor As Byte
    Public p1VersionBuild As Byte
    Public p1VersionBuildSub As Byte
    Public p2VersionMajor As Byte
    Public p2VersionMinor As Byte
    Public p2VersionBuild As Byte
    Public p2VersionBuildSub As Byte
    Public p1VersionString As String
    Public p2VersionString As String

    'real time plot channel
    Public realTimePlotChannel() As Short
    ''' <summary>
    ''' Min and max are Single, while the channel numbers are Short.
    ''' </summary>
    Public realTimePlotMax() As Single
    Public realTimePlotMin() As Single

    'boot loader mode flag
    'if both boot an update loader are in the pe3 processor
    'program
    Public bootLoadModeFlag As Boolean

    'incorrect version mode flag
    'used to prompt the user to load the correct version of software with a message box
    Public incorrectVersionModeFlag As Boolean

    'mac address
    Public myMacAddress As String

    'my ip address
    Public myIpAddress As String

    'tach picture box index
    Public tachImageIndex As Short

    'use help file flag
    ' false = use help url; true = use help file
    Public useHelpFileFlag As Boolean

    ' factor index for opening / closing the factor forms
    Public frmFuelFactorsIndex As Short
    Public frmIgnitionFactorsIndex As Short

    ' temperature
    Public temperatureArray() As Short

    'tracer colors
    Public FuelFormsBackGroundColor As Color
    Public IgnitionFormsBackGroundColor As Color

    Public FuelTracerColor As Color
    Public IgnitionTracerColor As Color
    Public DesiredLambdaTracerColor As Color

    'tracer enable
    Public FuelTracerEnable As Boolean
    Public IgnitionTracerEnable As Boolean
    Public DesiredLambdaTracerEnable As Boolean

    'config error
    Public configErrorString As String
    Public configErrorStringOld As String

    'secondary arrays
    Public usingSecondaryTablesFlag As Boolean

    'secondary arrays action indexes
    Public Const SWAPPED_ARRAY_ACTION_SWAP As Integer = 1

    'number of coils and injectors
    Public numberOfCoilsAndInjectors As Integer

    'to allow time to save the data - stop the update until
    'this counter gets to 0.  (counter gets reset to REAL_TIME_WRITE_INACTIVE_TIMEOUT
    'after a write.
    Public realTimeDataCounter As Byte

    'indicate that next frame is a valid real time data
    'request frame
    Public waitingOnRealTimeDataFlag As Boolean

    'advanced mode. when not in advanced mode you can only access the basic screens and a few status 
    'and information screens, such as the setup menu.
    'the IAC window will popup even when you're in the basic window...since it contains information
    'that's useful regardless of the window you're in
    Public basicModeFlag As Boolean

    'contains the text data for the getPasswordForm form
    Public getPasswordText As String

    'flag to indicate when its ok to search for errors on the configuration
    'file.  This is set to false until everything is loaded when the program
    'starts up.
    Public okToCheckForErrorsFlag As Boolean

    'array with the possible host ip addresses
    Public myIPHost As IPHostEntry

    'undo and redo buffer
    Public undoFuelArrayCounter As Byte
    ''' <summary>
    ''' The counter is a Byte, so it can address at most 256 positions (0 to 255). With VB's default
    ''' overflow checking, stepping it past 255 or below 0 raises OverflowException instead of
    ''' wrapping.
    ''' </summary>
    Public undoFuelArrayFlag() As Boolean
    ''' <summary>
    ''' Nothing until it is sized with ReDim. ReDim Preserve can only change the last of the three
    ''' ranks, so resizing any other rank discards the saved contents.
    ''' </summary>
    Public undoFuelArray(,,) As Byte

    ''' <summary>
    ''' Same rules as the fuel undo buffer: Byte counter, Nothing until ReDim, Preserve limited to
    ''' the last rank.
    ''' </summary>
    Public undoIgnitionArrayCounter As Byte
    Public undoIgnitionArrayFlag() As Boolean
    Public undoIgnitionArray(,,) As Byte

    Public undoLambdaArrayCounter As Byte
    ''' <summary>
    ''' Same rules as the fuel undo buffer: Byte counter, Nothing until ReDim, Preserve limited to
    ''' the last rank.
    ''' </summary>
    Public undoLambdaArrayFlag() As Boolean
    Public undoLambdaArray(,,) As Byte

    ''' <summary>
    ''' Win32 message 0x000B. Sent with wParam False, the target window stops redrawing. It stays
    ''' frozen until the message is sent again with True, and it usually needs invalidating
    ''' afterwards to show the changes.
    ''' </summary>
    Public Const WM_SETREDRAW As Integer = &HB

End Module
