''' <summary>
''' Each name maps to a fixed number that callers pass on. Changing a value changes what every user
''' of that name refers to, so leave existing values as they are.
''' </summary>
Module helpId

    ''' <summary>
    ''' Values do not follow declaration order and the range has gaps, for example 10006 and 10021,
    ''' so no number can be worked out from a constant's position.
    ''' </summary>
    Public Const HELP_ID_LegalDisclaimer As Integer = 10002
    ''' <summary>
    ''' The first block, with EngineControlBasics below, uses 10001 to 10005 except 10004. 10004 is
    ''' AbbreviationsAndDefinitions in the next block, so finding a value means scanning the whole
    ''' module, not one block.
    ''' </summary>
    Public Const HELP_ID_UpdatesToTheManual As Integer = 10003
    ''' <summary>
    ''' 10014 sits next to 10013 and 10015, but those two are declared at the very end of the
    ''' module, so numbers that are close in value can be far apart in the file.
    ''' </summary>
    Public Const HELP_ID_Warning As Integer = 10014
    ''' <summary>
    ''' No two constants share a value. Give any new constant a number not already used here.
    ''' </summary>
    Public Const HELP_ID_EngineControlBasics As Integer = 10001
    ''' <summary>
    ''' These are Const members of a Module, so any code in the project can use them without
    ''' qualification. The compiler copies the value into each caller, so code built separately
    ''' keeps the old number until it is rebuilt.
    ''' </summary>
    Public Const HELP_ID_AbbreviationsAndDefinitions As Integer = 10004
    Public Const HELP_ID_OverviewOfEngineManagement As Integer = 10005
    ''' <summary>
    ''' From here the values jump from 10016 to 10134, 10138 and 10139. Values above 10115 are
    ''' scattered among the older numbers, so a block cannot be assumed to cover one continuous
    ''' range.
    ''' </summary>
    Public Const HELP_ID_EngineControlHardware As Integer = 10016
    Public Const HELP_ID_HardwreDiagram As Integer = 10134
    Public Const HELP_ID_EngineReferenceFrame As Integer = 10138
    Public Const HELP_ID_LoadCalculationMethods As Integer = 10139
    Public Const HELP_ID_FuelMetering As Integer = 10007
    Public Const HELP_ID_IgnitionControl As Integer = 10008
    ''' <summary>
    ''' TableInterpolation (10126) follows FuelMetering 10007 and IgnitionControl 10008, not its
    ''' numeric neighbours 10125 and 10127, which are declared elsewhere.
    ''' </summary>
    Public Const HELP_ID_TableInterpolation As Integer = 10126
    Public Const HELP_ID_WiringTheEDGE As Integer = 10009
    Public Const HELP_ID_ConnectingPowerToTheEDGE As Integer = 10019
    Public Const HELP_ID_ConnectingSensorsToTheEDGE As Integer = 10020
    Public Const HELP_ID_WiringDigitalInputs As Integer = 10026
    Public Const HELP_ID_ConnectingInjectors As Integer = 10023
    ''' <summary>
    ''' Each value from 10130 to 10133 that appears here follows the entry whose name it shares:
    ''' 10130 after ConnectingInjectors, 10132 after ConnectingIgnitionCoils and 10133 after
    ''' UsingAnIdleControlMotor. 10131 is not assigned in this module.
    ''' </summary>
    Public Const HELP_ID_ExampleWireDiagramsForInjectors As Integer = 10130
    Public Const HELP_ID_ConnectingIgnitionCoils As Integer = 10024
    Public Const HELP_ID_WiringExamplesForIgnitionCoils As Integer = 10132
    Public Const HELP_ID_ControllingAuxilaryDevicesWithDigitalOutputs As Integer = 10124
    Public Const HELP_ID_UsingAnIdleControlMotor As Integer = 10125
    Public Const HELP_ID_WiringExamplesForIdleControlMotors As Integer = 10133
    Public Const HELP_ID_UsingAnExternalTachometer As Integer = 10025
    ''' <summary>
    ''' 10034 is the only value used between 10028 and 10038.
    ''' </summary>
    Public Const HELP_ID_WiringAndUsingACANDevice As Integer = 10034
    Public Const HELP_ID_TuuningTheSystem As Integer = 10011
    Public Const HELP_ID_EstablishingCommunicationWithTheEDGE As Integer = 10018
    Public Const HELP_ID_EngineDataHeader As Integer = 10027
    ''' <summary>
    ''' 10135 and 10136 appear nowhere in this module, so 10137 is not the next value after 10134.
    ''' </summary>
    Public Const HELP_ID_ChangingAndModifyingParameters As Integer = 10137
    ''' <summary>
    ''' From here on, each drop-down menu constant is followed by the constants for its items. Keep
    ''' new items inside their menu's group.
    ''' </summary>
    Public Const HELP_ID_FileDropDownMenu As Integer = 10056
    Public Const HELP_ID_Open As Integer = 10057
    Public Const HELP_ID_OpenFuelTable As Integer = 10058
    Public Const HELP_ID_OpenIgnitionTable As Integer = 10059
    Public Const HELP_ID_Save As Integer = 10060
    ''' <summary>
    ''' The File menu items run 10057 to 10061, but Import uses 10116. A range check such as 10057
    ''' to 10061 would therefore miss Import, so test the named constants instead.
    ''' </summary>
    Public Const HELP_ID_Export As Integer = 10061
    Public Const HELP_ID_Import As Integer = 10116
    Public Const HELP_ID_EngineDropDownMenu As Integer = 10062
    Public Const HELP_ID_FindECU As Integer = 10063
    Public Const HELP_ID_QuickFindECU As Integer = 10064
    ''' <summary>
    ''' SetupEngine1 and SetupEngine are separate constants with different values, 10117 and 10065.
    ''' Choose the one matching the caller, not the one that sounds closer.
    ''' </summary>
    Public Const HELP_ID_SetupEngine1 As Integer = 10117
    Public Const HELP_ID_SetupEngine As Integer = 10065
    ''' <summary>
    ''' The Engine menu items are 10063 to 10065, then five tab entries at 10118 to 10122 placed
    ''' after the two setup constants, then 10066 to 10071 again.
    ''' </summary>
    Public Const HELP_ID_FuelTab As Integer = 10118
    Public Const HELP_ID_IgnitionTab As Integer = 10119
    Public Const HELP_ID_EnablesTab As Integer = 10120
    Public Const HELP_ID_DefineTDCTab As Integer = 10121
    Public Const HELP_ID_RevLimitTab As Integer = 10122
    Public Const HELP_ID_SetupSensors As Integer = 10066
    Public Const HELP_ID_SetupUserData As Integer = 10067
    Public Const HELP_ID_SetupDigitalNames As Integer = 10068
    Public Const HELP_ID_SetupTables As Integer = 10069
    Public Const HELP_ID_InfoLightConfig As Integer = 10070
    Public Const HELP_ID_StopEngine As Integer = 10071
    ''' <summary>
    ''' The menu constants for Diagnostics, Tuning, Data Acquisition and Help are 10073 to 10076,
    ''' yet each heads its own group in a different part of the file. 10072 is not assigned here.
    ''' </summary>
    Public Const HELP_ID_DiagnosticsDropDownMenu As Integer = 10073
    Public Const HELP_ID_Output As Integer = 10077
    Public Const HELP_ID_Input As Integer = 10078
    Public Const HELP_ID_TriggerSync As Integer = 10079
    Public Const HELP_ID_Injector As Integer = 10080
    Public Const HELP_ID_SystemStatus As Integer = 10081
    Public Const HELP_ID_TuningDropDownMenu As Integer = 10074
    ''' <summary>
    ''' Tuning items rise one by one from 10091 to 10115. The exceptions are 10127 and 10128, placed
    ''' after DigitalOutputs (10106).
    ''' </summary>
    Public Const HELP_ID_FuelTable As Integer = 10091
    Public Const HELP_ID_FuelAngle As Integer = 10092
    Public Const HELP_ID_IgnitionTable As Integer = 10093
    Public Const HELP_ID_TargetLambdaTable As Integer = 10094
    Public Const HELP_ID_LongTermFactorTable As Integer = 10095
    Public Const HELP_ID_ClosedLoopLambdaControl As Integer = 10096
    Public Const HELP_ID_AirTempCompensationFuel As Integer = 10097
    Public Const HELP_ID_CoolantTempCompensationFuel As Integer = 10098
    Public Const HELP_ID_CylinderCompensationFuel As Integer = 10099
    Public Const HELP_ID_AirTempCompensationIgnition As Integer = 10100
    Public Const HELP_ID_CoolantTempCompensationIgnition As Integer = 10101
    Public Const HELP_ID_CylinderCompensationIgnition As Integer = 10102
    Public Const HELP_ID_MAPCompensation As Integer = 10103
    Public Const HELP_ID_BatteryBarometerCompensation As Integer = 10104
    Public Const HELP_ID_StartingAccelDecelCompensation As Integer = 10105
    Public Const HELP_ID_DigitalOutputs As Integer = 10106
    ''' <summary>
    ''' These two values sit between 10106 and 10107 in the file but are numbered 10127 and 10128,
    ''' well outside the Tuning run.
    ''' </summary>
    Public Const HELP_ID_OnOffControl As Integer = 10127
    Public Const HELP_ID_TableBasedPWM As Integer = 10128
    Public Const HELP_ID_IdleAirControl As Integer = 10107
    Public Const HELP_ID_UserInputsModifyFuelIgnition As Integer = 10108
    Public Const HELP_ID_UserInputsCutFuelIgnition As Integer = 10109
    Public Const HELP_ID_DigitalInputs As Integer = 10110
    Public Const HELP_ID_TractionControl As Integer = 10111
    Public Const HELP_ID_SecondaryTables As Integer = 10112
    Public Const HELP_ID_ECUNotes As Integer = 10113
    Public Const HELP_ID_SaveSettingsToECU As Integer = 10114
    Public Const HELP_ID_PasswordProtectECU As Integer = 10115
    Public Const HELP_ID_DisplayDropDownMenu As Integer = 10041
    ''' <summary>
    ''' EngineDataHeader1 (10042) is distinct from EngineDataHeader (10027) above; they are not
    ''' interchangeable.
    ''' </summary>
    Public Const HELP_ID_EngineDataHeader1 As Integer = 10042
    ''' <summary>
    ''' AdditionalDisplayScreens (10040) is one less than the Display menu constant above it. The
    ''' Display group skips 10044 to 10046, so 3DFuelPlot at 10043 is followed by 10047.
    ''' </summary>
    Public Const HELP_ID_AdditionalDisplayScreens As Integer = 10040
    Public Const HELP_ID_3DFuelPlot As Integer = 10043
    Public Const HELP_ID_2DParameterPlot As Integer = 10047
    Public Const HELP_ID_3DParameterPlot As Integer = 10048
    Public Const HELP_ID_RealTimePlot As Integer = 10049
    Public Const HELP_ID_FuelCompensationFactors As Integer = 10050
    Public Const HELP_ID_IgnitionCompensationFactors As Integer = 10051
    Public Const HELP_ID_SystemColors As Integer = 10052
    Public Const HELP_ID_ResetWindowPosition As Integer = 10053
    Public Const HELP_ID_CloseAllWindows As Integer = 10054
    Public Const HELP_ID_CopyDisplayToClipboard As Integer = 10055
    Public Const HELP_ID_DataAcquisitionDropDownMenu As Integer = 10075
    ''' <summary>
    ''' Data Acquisition has only these two items, 10082 and 10083, which directly follow
    ''' Diagnostics' 10077 to 10081 in value.
    ''' </summary>
    Public Const HELP_ID_ChannelSelection As Integer = 10082
    Public Const HELP_ID_SetupAndControl As Integer = 10083
    Public Const HELP_ID_HelpDropDownMenu As Integer = 10076
    ''' <summary>
    ''' Help items 10084 to 10090 are consecutive and in declaration order, the only menu group here
    ''' whose items form one unbroken run.
    ''' </summary>
    Public Const HELP_ID_Manual As Integer = 10084
    Public Const HELP_ID_WireDiagram As Integer = 10085
    Public Const HELP_ID_About As Integer = 10086
    Public Const HELP_ID_SystemInfo As Integer = 10087
    Public Const HELP_ID_UpdateFirmware As Integer = 10088
    Public Const HELP_ID_ECUDiagnosticReset As Integer = 10089
    Public Const HELP_ID_EthernetSetup As Integer = 10090
    ''' <summary>
    ''' The last six constants return to the low range, using 10010, 10012, 10013, 10015, 10017 and
    ''' 10039. Their numbers therefore do not show which group they belong to.
    ''' </summary>
    Public Const HELP_ID_MonitorHotkeys As Integer = 10017
    Public Const HELP_ID_InstallingTheHardware As Integer = 10010
    Public Const HELP_ID_TuningProcecdureAndStartingForTheFirstTime As Integer = 10012
    Public Const HELP_ID_TheEDGETechnicalSpecifications As Integer = 10013
    Public Const HELP_ID_TheEDGEWiringDiagram As Integer = 10039
    Public Const HELP_ID_FrequentlyAskedQuestions As Integer = 10015

End Module
